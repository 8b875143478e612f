#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports WebCam_Capture
Imports System.Data.OleDb
Imports System.Diagnostics
Imports System.Threading
Imports System.ComponentModel
Imports System.Timers
Imports System.Net.Mail
Imports System.Management
Imports Microsoft.Win32

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form still releases its window handle and child
        ' controls even when disposing the component container throws.
        Try
            ' Managed components are released only on an explicit Dispose call. On the finalizer
            ' path (disposing False) they may already be finalized, so they are left alone.
            ' components stays Nothing when the designer created no component that needs a
            ' container, hence the null check.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This runs last and in every case, so the base class tears down the form only after
            ' the container has been released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses. Assigning another instance to one
    ''' of these fields detaches the handlers from the old object and attaches them to the new one.
    ''' Assigning Nothing leaves them unattached.
    ''' </summary>
    Friend WithEvents PicB1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblValues As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents RTB1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents cbHori As System.Windows.Forms.CheckBox
    Friend WithEvents cbVert As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents cmdNull As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents RA As System.Windows.Forms.RadioButton
    Friend WithEvents LA As System.Windows.Forms.RadioButton
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FeldLadenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FeldSpeichernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents AlleAuffächernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlleReduzierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PatientenAuswertenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DateiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpeichernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnzeigenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DruckenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktualisierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AuswertungenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatientenAuswertenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EinstellungenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProgrammBeendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chgPasswordToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AusblendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NeuerPatientToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatientenMailToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnbekannteDateienToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Text2 As System.Windows.Forms.TextBox
    Friend WithEvents lblInfo1 As System.Windows.Forms.Label
    Friend WithEvents FileInfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DatensicherungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RestoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HilfeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ÜberUnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OCTAnzeigenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DruckenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatientenlisteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatientenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbPatient As System.Windows.Forms.ComboBox
    Friend WithEvents AddDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccountingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents WizardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CsHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents hp As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddDataToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The Windows Forms timer is named in full because the imported System.Timers namespace also
    ''' declares a Timer, and a bare Timer would be ambiguous. Its Tick event is raised on the UI
    ''' thread, so handlers may touch controls directly.
    ''' </summary>
    Friend WithEvents Timer5min As System.Windows.Forms.Timer
    Friend WithEvents AnsichtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelLineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StammDatenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatAnlegenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MailToToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WebCamToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolDatenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EyeSwapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpIndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatisticsRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Grafik3DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbWatchDistance As CheckBox
    ''' <summary>
    ''' Fully qualified for the same reason as Timer5min: System.Timers is imported as well.
    ''' </summary>
    Friend WithEvents TimerReadDist As System.Windows.Forms.Timer
    Friend WithEvents Timer10sec As System.Windows.Forms.Timer
    Friend WithEvents MNUDistanceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HideMessToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TreeView2 As TreeView
    Friend WithEvents FlickerContextMenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FlickerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem16 As ToolStripSeparator
    Friend WithEvents ReportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NotseenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NegTrendToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TicketSysToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RTB2 As RichTextBox
    Friend WithEvents SaveAsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem17 As ToolStripSeparator
    Friend WithEvents ListeNeuAufbauenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As ToolStripSeparator
    Friend WithEvents FehlermeldungToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PatientenMailHolenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InvitationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyValuesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem19 As ToolStripSeparator
    Friend WithEvents PBLogoMellano As PictureBox
    Friend WithEvents ToolStripMenuItem20 As ToolStripSeparator
    Friend WithEvents CurMeasureToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NotepadToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PatAkteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DownloadManualToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CalcCompleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CalibrationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuStripPicB1 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem21 As ToolStripMenuItem
    Friend WithEvents SetDateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UnhideExamToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PutSerialToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FAQToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PatHistoryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CommunicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EMailToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SMSToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem22 As ToolStripSeparator
    Friend WithEvents TemplatesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PatientenMailToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents SMSToolStripMenuItem1 As ToolStripMenuItem
    ''' <summary>
    ''' Fully qualified to avoid the clash with System.Timers.Timer; this timer also ticks on the UI
    ''' thread.
    ''' </summary>
    Friend WithEvents gemessenTimer As System.Windows.Forms.Timer
    Friend WithEvents AboutComputerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SetupWizardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem23 As ToolStripSeparator
    Friend WithEvents HelpInternetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpVideosToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpDSGVOToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem24 As ToolStripSeparator
    Friend WithEvents PatReplyMailToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveScotMarkToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents cmbSuchtext As ComboBox
    Friend WithEvents MnuClickSensitivityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StandardCardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel2 As ToolStripStatusLabel
    Friend WithEvents TreeView3 As TreeView
    Friend WithEvents ChatToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem25 As ToolStripSeparator
    ''' <summary>
    ''' Fully qualified like the other form timers, so both MacuFix timers raise Tick on the UI
    ''' thread.
    ''' </summary>
    Friend WithEvents Timer1macufix As System.Windows.Forms.Timer
    Friend WithEvents Timer1Ablaufmacufix As System.Windows.Forms.Timer
    Friend WithEvents cmbFormat As ComboBox
    Friend WithEvents btnStart As Button
    ''' <summary>
    ''' This is a second PrintDocument and preview pair next to PrintDocument1 and
    ''' PrintPreviewDialog1. Each document raises its own PrintPage events, so handlers bound to one
    ''' never fire for the other.
    ''' </summary>
    Friend WithEvents Docum As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrnPreview As System.Windows.Forms.PrintPreviewDialog

#Region "event handling"

    ''' <summary>
    ''' event and needed variables for raising it
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MeinEvent As MeinEventEventHandler

#End Region

#Region "mouse click simulation"

#End Region

#Region "variablen"
    ''' <summary>
    ''' This stays Nothing until a bitmap is assigned. A Bitmap holds GDI resources that only its
    ''' Dispose releases, and the form's Dispose above does not release this field.
    ''' </summary>
    Public Picb1Bitmap As System.Drawing.Bitmap

    ''' <summary>
    ''' These values match the Win32 window messages WM_LBUTTONDOWN (0x201), WM_LBUTTONUP (0x202)
    ''' and WM_LBUTTONDBLCLK (0x203). Comparing against or sending any other value does not produce
    ''' a left click.
    ''' </summary>
    Private Const LButtonDown As Integer = &H201
    Private Const LButtonUp As Integer = &H202
    Private Const LButtonDoubleClick As Integer = &H203
    ''' <summary>
    ''' This holds Nothing until a form is assigned, so callers must check it before showing or
    ''' closing it.
    ''' </summary>
    Private MsgBoxO As Form
#End Region

End Class
