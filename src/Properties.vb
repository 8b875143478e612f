' Designer-managed part of the Properties settings form: the Dispose override that releases the
' components container, the control fields wired with WithEvents, and form-level state variables.
' Disposal releases the container's components only on explicit disposal, and the base form's
' disposal runs in every case.
Imports System.Drawing.Imaging
Imports System.Net.Mail
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Properties
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even when releasing the components
        ' throws.
        Try
            ' When disposing is False the call comes from finalization, so the managed components
            ' container is left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the form's code attach to these controls' events.
    ''' </summary>
    Friend WithEvents cbSepNames As System.Windows.Forms.CheckBox
    Friend WithEvents cbkeepMetaDraw As System.Windows.Forms.CheckBox
    Friend WithEvents cbKdNrInTree As System.Windows.Forms.CheckBox
    Friend WithEvents lblNumericUpDown1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbOnlyNoInPName As System.Windows.Forms.CheckBox
    Friend WithEvents tbDispKey As System.Windows.Forms.TextBox
    Friend WithEvents lblDispKey As System.Windows.Forms.Label
    Friend WithEvents cbautoreplyOnImport As System.Windows.Forms.CheckBox
    Friend WithEvents gBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbHandy As System.Windows.Forms.ComboBox

#Region "Variablen"
    Dim oldMaxAnz As Integer
    Dim newMaxAnz As Integer
    Dim mygraphics As Graphics
    Dim PicCalBitmap As Bitmap
    Dim MsgBoxO As Form
    Const mitSprachanpassung As Boolean = False
    ''' <summary>
    ''' Shared, so one value is kept for every Properties instance and can be read without a form
    ''' instance.
    ''' </summary>
    Public Shared propertyTab As Integer
#End Region

End Class
