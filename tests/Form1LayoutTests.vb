Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization

Public Class Form1LayoutTests

    ' Speichern has no handler of its own: it must run the save handler of cmdSave.
    <Fact>
    Public Sub SpeichernMenuRunsTheSaveHandler()
        ' Form1's constructor is the whole start-up, so the form is taken without it; the
        ' WithEvents property joins the Handles clauses when an item is assigned.
        Dim frm As Object = FormatterServices.GetUninitializedObject(GetType(Form1))
        GC.SuppressFinalize(frm)
        Dim item As New ToolStripMenuItem
        GetType(Form1).GetProperty("SpeichernToolStripMenuItem", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(frm, item)

        Dim events = CType(GetType(Component).GetProperty("Events", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(item), EventHandlerList)
        Dim names As New List(Of String)
        For Each key In GetType(ToolStripItem).GetFields(BindingFlags.Static Or BindingFlags.NonPublic).Where(Function(fi) fi.FieldType Is GetType(Object))
            Dim d As [Delegate] = events(key.GetValue(Nothing))
            If d IsNot Nothing Then names.AddRange(d.GetInvocationList().Select(Function(h) h.Method.Name))
        Next
        Assert.Contains("cmdSave_Click", names)
    End Sub

End Class
