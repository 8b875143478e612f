<Collection("Program")>
Public Class StartTests
    ' J1: the program starts unlicensed: the licence dialog is shown, the key server refuses, and the main
    ' window comes up with its texts, the three program-mode tabs and a new data folder with its ini file.
    <Fact>
    Public Sub StartsUnlicensedWithDataFolderTextsAndTabs()
        Dim frm As Form1 = ProgramStart.Window()
        Assert.False(AvailFunct(0))
        Assert.Contains(ProgramStart.ClosedDialogs, Function(d) d.StartsWith("Serials"))
        Assert.EndsWith("LANLETRA-Dateien\", MyDocFolder)
        Assert.True(File.Exists(Path.Combine(MyDocFolder, "LANLETRA.ini")))
        Assert.False(String.IsNullOrEmpty(SerialHash))
        OnUi(Sub()
                 Assert.Equal(St(91), frm.DateiToolStripMenuItem.Text)
                 Assert.Equal(St(43), frm.myTabButton(0).VerticalText)
                 Assert.True(frm.myTabButton.All(Function(b) b IsNot Nothing AndAlso frm.Controls.Contains(b)))
             End Sub)
    End Sub
End Class
