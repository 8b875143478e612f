Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PicB1 = New System.Windows.Forms.PictureBox()
        Me.lblValues = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.RTB1 = New System.Windows.Forms.RichTextBox()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.cbHori = New System.Windows.Forms.CheckBox()
        Me.cbVert = New System.Windows.Forms.CheckBox()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.cmdNull = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RA = New System.Windows.Forms.RadioButton()
        Me.LA = New System.Windows.Forms.RadioButton()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FeldLadenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FeldSpeichernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.AlleAuffächernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleReduzierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.PatientenAuswertenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpeichernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnzeigenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.DruckenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AktualisierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AuswertungenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatientenAuswertenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EinstellungenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ProgrammBeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.chgPasswordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.AusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NeuerPatientToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatientenMailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnbekannteDateienToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Text2 = New System.Windows.Forms.TextBox()
        Me.lblInfo1 = New System.Windows.Forms.Label()
        Me.FileInfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpandToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DatensicherungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.RestoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HilfeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ÜberUnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OCTAnzeigenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.DruckenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatientenlisteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatientenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmbPatient = New System.Windows.Forms.ComboBox()
        Me.AddDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AccountingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.WizardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CsHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hp = New System.Windows.Forms.HelpProvider()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddDataToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer5min = New System.Windows.Forms.Timer(Me.components)
        Me.AnsichtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelLineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.UpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StammDatenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatAnlegenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MailToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WebCamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolDatenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EyeSwapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpIndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatisticsRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Grafik3DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbWatchDistance = New System.Windows.Forms.CheckBox()
        Me.TimerReadDist = New System.Windows.Forms.Timer(Me.components)
        Me.Timer10sec = New System.Windows.Forms.Timer(Me.components)
        Me.MNUDistanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideMessToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TreeView2 = New System.Windows.Forms.TreeView()
        Me.FlickerContextMenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlickerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotseenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NegTrendToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TicketSysToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RTB2 = New System.Windows.Forms.RichTextBox()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripSeparator()
        Me.ListeNeuAufbauenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripSeparator()
        Me.FehlermeldungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatientenMailHolenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InvitationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyValuesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripSeparator()
        Me.PBLogoMellano = New System.Windows.Forms.PictureBox()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripSeparator()
        Me.CurMeasureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotepadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatAkteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CalcCompleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CalibrationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStripPicB1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetDateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnhideExamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PutSerialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FAQToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatHistoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommunicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EMailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SMSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripSeparator()
        Me.TemplatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatientenMailToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SMSToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.gemessenTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AboutComputerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetupWizardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem23 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpInternetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpVideosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpDSGVOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem24 = New System.Windows.Forms.ToolStripSeparator()
        Me.PatReplyMailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveScotMarkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmbSuchtext = New System.Windows.Forms.ComboBox()
        Me.MnuClickSensitivityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StandardCardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TreeView3 = New System.Windows.Forms.TreeView()
        Me.ChatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem25 = New System.Windows.Forms.ToolStripSeparator()
        Me.Timer1macufix = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1Ablaufmacufix = New System.Windows.Forms.Timer(Me.components)
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.Docum = New System.Drawing.Printing.PrintDocument()
        Me.PrnPreview = New System.Windows.Forms.PrintPreviewDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStripPicB1.SuspendLayout()
        CType(Me.PicB1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PBLogoMellano, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem, Me.StammDatenToolStripMenuItem, Me.AuswertungenToolStripMenuItem, Me.AnsichtToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.CommunicationToolStripMenuItem, Me.HilfeToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Size = New System.Drawing.Size(1010, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NeuerPatientToolStripMenuItem, Me.AnzeigenToolStripMenuItem, Me.SpeichernToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripMenuItem4, Me.DruckenToolStripMenuItem, Me.ToolStripMenuItem7, Me.ImportToolStripMenuItem, Me.ExportToolStripMenuItem, Me.ToolStripMenuItem8, Me.DatensicherungToolStripMenuItem, Me.RestoreToolStripMenuItem, Me.ToolStripMenuItem3, Me.EinstellungenToolStripMenuItem, Me.ToolStripMenuItem5, Me.ProgrammBeendenToolStripMenuItem})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        '
        'NeuerPatientToolStripMenuItem
        '
        Me.NeuerPatientToolStripMenuItem.Name = "NeuerPatientToolStripMenuItem"
        '
        'AnzeigenToolStripMenuItem
        '
        Me.AnzeigenToolStripMenuItem.Name = "AnzeigenToolStripMenuItem"
        '
        'SpeichernToolStripMenuItem
        '
        Me.SpeichernToolStripMenuItem.Name = "SpeichernToolStripMenuItem"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'DruckenToolStripMenuItem
        '
        Me.DruckenToolStripMenuItem.Name = "DruckenToolStripMenuItem"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        '
        'ImportToolStripMenuItem
        '
        Me.ImportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PatientenMailToolStripMenuItem, Me.UnbekannteDateienToolStripMenuItem})
        Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
        '
        'PatientenMailToolStripMenuItem
        '
        Me.PatientenMailToolStripMenuItem.Name = "PatientenMailToolStripMenuItem"
        '
        'UnbekannteDateienToolStripMenuItem
        '
        Me.UnbekannteDateienToolStripMenuItem.Name = "UnbekannteDateienToolStripMenuItem"
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PatientenToolStripMenuItem})
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        '
        'PatientenToolStripMenuItem
        '
        Me.PatientenToolStripMenuItem.Name = "PatientenToolStripMenuItem"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'DatensicherungToolStripMenuItem
        '
        Me.DatensicherungToolStripMenuItem.Name = "DatensicherungToolStripMenuItem"
        '
        'RestoreToolStripMenuItem
        '
        Me.RestoreToolStripMenuItem.Name = "RestoreToolStripMenuItem"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'EinstellungenToolStripMenuItem
        '
        Me.EinstellungenToolStripMenuItem.Name = "EinstellungenToolStripMenuItem"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        '
        'ProgrammBeendenToolStripMenuItem
        '
        Me.ProgrammBeendenToolStripMenuItem.Name = "ProgrammBeendenToolStripMenuItem"
        '
        'StammDatenToolStripMenuItem
        '
        Me.StammDatenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PatAnlegenToolStripMenuItem, Me.PatHistoryToolStripMenuItem})
        Me.StammDatenToolStripMenuItem.Name = "StammDatenToolStripMenuItem"
        '
        'PatAnlegenToolStripMenuItem
        '
        Me.PatAnlegenToolStripMenuItem.Name = "PatAnlegenToolStripMenuItem"
        '
        'PatHistoryToolStripMenuItem
        '
        Me.PatHistoryToolStripMenuItem.Name = "PatHistoryToolStripMenuItem"
        '
        'AuswertungenToolStripMenuItem
        '
        Me.AuswertungenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PatientenAuswertenToolStripMenuItem1, Me.ToolStripMenuItem13, Me.AddDataToolStripMenuItem1, Me.Grafik3DToolStripMenuItem, Me.StatisticsRToolStripMenuItem, Me.ToolStripMenuItem10, Me.PatientenlisteToolStripMenuItem, Me.ToolStripMenuItem16, Me.ReportsToolStripMenuItem})
        Me.AuswertungenToolStripMenuItem.Name = "AuswertungenToolStripMenuItem"
        '
        'PatientenAuswertenToolStripMenuItem1
        '
        Me.PatientenAuswertenToolStripMenuItem1.Name = "PatientenAuswertenToolStripMenuItem1"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        '
        'AddDataToolStripMenuItem1
        '
        Me.AddDataToolStripMenuItem1.Name = "AddDataToolStripMenuItem1"
        '
        'Grafik3DToolStripMenuItem
        '
        Me.Grafik3DToolStripMenuItem.Name = "Grafik3DToolStripMenuItem"
        '
        'StatisticsRToolStripMenuItem
        '
        Me.StatisticsRToolStripMenuItem.Name = "StatisticsRToolStripMenuItem"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        '
        'PatientenlisteToolStripMenuItem
        '
        Me.PatientenlisteToolStripMenuItem.Name = "PatientenlisteToolStripMenuItem"
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NotseenToolStripMenuItem, Me.NegTrendToolStripMenuItem, Me.InvitationToolStripMenuItem})
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        '
        'NotseenToolStripMenuItem
        '
        Me.NotseenToolStripMenuItem.Name = "NotseenToolStripMenuItem"
        '
        'NegTrendToolStripMenuItem
        '
        Me.NegTrendToolStripMenuItem.Name = "NegTrendToolStripMenuItem"
        '
        'InvitationToolStripMenuItem
        '
        Me.InvitationToolStripMenuItem.Name = "InvitationToolStripMenuItem"
        '
        'AnsichtToolStripMenuItem
        '
        Me.AnsichtToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AktualisierenToolStripMenuItem, Me.AusblendenToolStripMenuItem, Me.ExpandToolStripMenuItem, Me.FileInfoToolStripMenuItem, Me.ToolStripMenuItem12, Me.SelLineToolStripMenuItem, Me.FlickerToolStripMenuItem, Me.MNUDistanceToolStripMenuItem})
        Me.AnsichtToolStripMenuItem.Name = "AnsichtToolStripMenuItem"
        '
        'AktualisierenToolStripMenuItem
        '
        Me.AktualisierenToolStripMenuItem.Name = "AktualisierenToolStripMenuItem"
        '
        'AusblendenToolStripMenuItem
        '
        Me.AusblendenToolStripMenuItem.Name = "AusblendenToolStripMenuItem"
        '
        'ExpandToolStripMenuItem
        '
        Me.ExpandToolStripMenuItem.Text = "Expand"
        Me.ExpandToolStripMenuItem.Name = "ExpandToolStripMenuItem"
        '
        'FileInfoToolStripMenuItem
        '
        Me.FileInfoToolStripMenuItem.Name = "FileInfoToolStripMenuItem"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        '
        'SelLineToolStripMenuItem
        '
        Me.SelLineToolStripMenuItem.Name = "SelLineToolStripMenuItem"
        '
        'FlickerToolStripMenuItem
        '
        Me.FlickerToolStripMenuItem.Name = "FlickerToolStripMenuItem"
        '
        'MNUDistanceToolStripMenuItem
        '
        Me.MNUDistanceToolStripMenuItem.Name = "MNUDistanceToolStripMenuItem"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetupWizardToolStripMenuItem, Me.chgPasswordToolStripMenuItem, Me.ToolStripMenuItem6, Me.CalibrationToolStripMenuItem, Me.MnuClickSensitivityToolStripMenuItem, Me.StandardCardToolStripMenuItem, Me.WebCamToolStripMenuItem, Me.ToolStripMenuItem11, Me.ToolDatenToolStripMenuItem, Me.NotepadToolStripMenuItem, Me.ToolStripMenuItem20, Me.UpdateToolStripMenuItem, Me.PutSerialToolStripMenuItem, Me.ToolStripMenuItem15, Me.AccountingToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        '
        'SetupWizardToolStripMenuItem
        '
        Me.SetupWizardToolStripMenuItem.Name = "SetupWizardToolStripMenuItem"
        '
        'chgPasswordToolStripMenuItem
        '
        Me.chgPasswordToolStripMenuItem.Name = "chgPasswordToolStripMenuItem"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        '
        'CalibrationToolStripMenuItem
        '
        Me.CalibrationToolStripMenuItem.Name = "CalibrationToolStripMenuItem"
        '
        'MnuClickSensitivityToolStripMenuItem
        '
        Me.MnuClickSensitivityToolStripMenuItem.Name = "MnuClickSensitivityToolStripMenuItem"
        '
        'StandardCardToolStripMenuItem
        '
        Me.StandardCardToolStripMenuItem.Name = "StandardCardToolStripMenuItem"
        '
        'WebCamToolStripMenuItem
        '
        Me.WebCamToolStripMenuItem.Name = "WebCamToolStripMenuItem"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'ToolDatenToolStripMenuItem
        '
        Me.ToolDatenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EyeSwapToolStripMenuItem, Me.CurMeasureToolStripMenuItem, Me.SetDateToolStripMenuItem, Me.UnhideExamToolStripMenuItem})
        Me.ToolDatenToolStripMenuItem.Name = "ToolDatenToolStripMenuItem"
        '
        'EyeSwapToolStripMenuItem
        '
        Me.EyeSwapToolStripMenuItem.Name = "EyeSwapToolStripMenuItem"
        '
        'CurMeasureToolStripMenuItem
        '
        Me.CurMeasureToolStripMenuItem.Name = "CurMeasureToolStripMenuItem"
        '
        'SetDateToolStripMenuItem
        '
        Me.SetDateToolStripMenuItem.Name = "SetDateToolStripMenuItem"
        '
        'UnhideExamToolStripMenuItem
        '
        Me.UnhideExamToolStripMenuItem.Name = "UnhideExamToolStripMenuItem"
        '
        'NotepadToolStripMenuItem
        '
        Me.NotepadToolStripMenuItem.Name = "NotepadToolStripMenuItem"
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        '
        'UpdateToolStripMenuItem
        '
        Me.UpdateToolStripMenuItem.Name = "UpdateToolStripMenuItem"
        '
        'PutSerialToolStripMenuItem
        '
        Me.PutSerialToolStripMenuItem.Name = "PutSerialToolStripMenuItem"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        '
        'AccountingToolStripMenuItem
        '
        Me.AccountingToolStripMenuItem.Name = "AccountingToolStripMenuItem"
        '
        'CommunicationToolStripMenuItem
        '
        Me.CommunicationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MailToToolStripMenuItem, Me.EMailToolStripMenuItem, Me.SMSToolStripMenuItem, Me.ToolStripMenuItem22, Me.PatientenMailHolenToolStripMenuItem, Me.ToolStripMenuItem14, Me.TemplatesToolStripMenuItem, Me.ToolStripMenuItem25, Me.ChatToolStripMenuItem})
        Me.CommunicationToolStripMenuItem.Name = "CommunicationToolStripMenuItem"
        '
        'MailToToolStripMenuItem
        '
        Me.MailToToolStripMenuItem.Name = "MailToToolStripMenuItem"
        '
        'EMailToolStripMenuItem
        '
        Me.EMailToolStripMenuItem.Name = "EMailToolStripMenuItem"
        '
        'SMSToolStripMenuItem
        '
        Me.SMSToolStripMenuItem.Name = "SMSToolStripMenuItem"
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        '
        'PatientenMailHolenToolStripMenuItem
        '
        Me.PatientenMailHolenToolStripMenuItem.Name = "PatientenMailHolenToolStripMenuItem"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        '
        'TemplatesToolStripMenuItem
        '
        Me.TemplatesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PatientenMailToolStripMenuItem1, Me.SMSToolStripMenuItem1, Me.PatReplyMailToolStripMenuItem})
        Me.TemplatesToolStripMenuItem.Name = "TemplatesToolStripMenuItem"
        '
        'PatientenMailToolStripMenuItem1
        '
        Me.PatientenMailToolStripMenuItem1.Name = "PatientenMailToolStripMenuItem1"
        '
        'SMSToolStripMenuItem1
        '
        Me.SMSToolStripMenuItem1.Name = "SMSToolStripMenuItem1"
        '
        'PatReplyMailToolStripMenuItem
        '
        Me.PatReplyMailToolStripMenuItem.Name = "PatReplyMailToolStripMenuItem"
        '
        'ToolStripMenuItem25
        '
        Me.ToolStripMenuItem25.Name = "ToolStripMenuItem25"
        '
        'ChatToolStripMenuItem
        '
        Me.ChatToolStripMenuItem.Name = "ChatToolStripMenuItem"
        '
        'HilfeToolStripMenuItem
        '
        Me.HilfeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpIndexToolStripMenuItem, Me.CsHelpToolStripMenuItem, Me.DownloadManualToolStripMenuItem, Me.HelpInternetToolStripMenuItem, Me.ToolStripMenuItem23, Me.FehlermeldungToolStripMenuItem, Me.AboutComputerToolStripMenuItem, Me.ToolStripMenuItem24, Me.ÜberUnsToolStripMenuItem})
        Me.HilfeToolStripMenuItem.Name = "HilfeToolStripMenuItem"
        '
        'HelpIndexToolStripMenuItem
        '
        Me.HelpIndexToolStripMenuItem.Name = "HelpIndexToolStripMenuItem"
        '
        'CsHelpToolStripMenuItem
        '
        Me.CsHelpToolStripMenuItem.Name = "CsHelpToolStripMenuItem"
        '
        'DownloadManualToolStripMenuItem
        '
        Me.DownloadManualToolStripMenuItem.Name = "DownloadManualToolStripMenuItem"
        '
        'HelpInternetToolStripMenuItem
        '
        Me.HelpInternetToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WizardToolStripMenuItem, Me.FAQToolStripMenuItem, Me.TicketSysToolStripMenuItem, Me.HelpVideosToolStripMenuItem, Me.HelpDSGVOToolStripMenuItem})
        Me.HelpInternetToolStripMenuItem.Name = "HelpInternetToolStripMenuItem"
        '
        'WizardToolStripMenuItem
        '
        Me.WizardToolStripMenuItem.Name = "WizardToolStripMenuItem"
        '
        'FAQToolStripMenuItem
        '
        Me.FAQToolStripMenuItem.Name = "FAQToolStripMenuItem"
        '
        'TicketSysToolStripMenuItem
        '
        Me.TicketSysToolStripMenuItem.Name = "TicketSysToolStripMenuItem"
        '
        'HelpVideosToolStripMenuItem
        '
        Me.HelpVideosToolStripMenuItem.Name = "HelpVideosToolStripMenuItem"
        '
        'HelpDSGVOToolStripMenuItem
        '
        Me.HelpDSGVOToolStripMenuItem.Name = "HelpDSGVOToolStripMenuItem"
        '
        'ToolStripMenuItem23
        '
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        '
        'FehlermeldungToolStripMenuItem
        '
        Me.FehlermeldungToolStripMenuItem.Name = "FehlermeldungToolStripMenuItem"
        '
        'AboutComputerToolStripMenuItem
        '
        Me.AboutComputerToolStripMenuItem.Name = "AboutComputerToolStripMenuItem"
        '
        'ToolStripMenuItem24
        '
        Me.ToolStripMenuItem24.Name = "ToolStripMenuItem24"
        '
        'ÜberUnsToolStripMenuItem
        '
        Me.ÜberUnsToolStripMenuItem.Name = "ÜberUnsToolStripMenuItem"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 590)
        Me.StatusStrip1.Size = New System.Drawing.Size(1010, 22)
        Me.StatusStrip1.TabIndex = 30
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(742, 17)
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(150, 16)
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(100, 17)
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FeldLadenToolStripMenuItem, Me.FeldSpeichernToolStripMenuItem, Me.DruckenToolStripMenuItem1, Me.ToolStripMenuItem1, Me.AlleAuffächernToolStripMenuItem, Me.AlleReduzierenToolStripMenuItem, Me.ListeNeuAufbauenToolStripMenuItem, Me.ToolStripMenuItem2, Me.PatientenAuswertenToolStripMenuItem, Me.OCTAnzeigenToolStripMenuItem, Me.AddDataToolStripMenuItem, Me.ToolStripMenuItem9, Me.FlickerContextMenToolStripMenuItem, Me.HideMessToolStripMenuItem, Me.ToolStripMenuItem17, Me.PatAkteToolStripMenuItem})
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(220, 320)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'FeldLadenToolStripMenuItem
        '
        Me.FeldLadenToolStripMenuItem.Name = "FeldLadenToolStripMenuItem"
        '
        'FeldSpeichernToolStripMenuItem
        '
        Me.FeldSpeichernToolStripMenuItem.Name = "FeldSpeichernToolStripMenuItem"
        '
        'DruckenToolStripMenuItem1
        '
        Me.DruckenToolStripMenuItem1.Name = "DruckenToolStripMenuItem1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'AlleAuffächernToolStripMenuItem
        '
        Me.AlleAuffächernToolStripMenuItem.Name = "AlleAuffächernToolStripMenuItem"
        '
        'AlleReduzierenToolStripMenuItem
        '
        Me.AlleReduzierenToolStripMenuItem.Name = "AlleReduzierenToolStripMenuItem"
        '
        'ListeNeuAufbauenToolStripMenuItem
        '
        Me.ListeNeuAufbauenToolStripMenuItem.Name = "ListeNeuAufbauenToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        '
        'PatientenAuswertenToolStripMenuItem
        '
        Me.PatientenAuswertenToolStripMenuItem.Name = "PatientenAuswertenToolStripMenuItem"
        '
        'OCTAnzeigenToolStripMenuItem
        '
        Me.OCTAnzeigenToolStripMenuItem.Name = "OCTAnzeigenToolStripMenuItem"
        '
        'AddDataToolStripMenuItem
        '
        Me.AddDataToolStripMenuItem.Name = "AddDataToolStripMenuItem"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        '
        'FlickerContextMenToolStripMenuItem
        '
        Me.FlickerContextMenToolStripMenuItem.Name = "FlickerContextMenToolStripMenuItem"
        '
        'HideMessToolStripMenuItem
        '
        Me.HideMessToolStripMenuItem.Name = "HideMessToolStripMenuItem"
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        '
        'PatAkteToolStripMenuItem
        '
        Me.PatAkteToolStripMenuItem.Name = "PatAkteToolStripMenuItem"
        '
        'ContextMenuStripPicB1
        '
        Me.ContextMenuStripPicB1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyValuesToolStripMenuItem, Me.CalcCompleteToolStripMenuItem, Me.ToolStripMenuItem18, Me.ToolStripMenuItem21, Me.ToolStripMenuItem19, Me.MoveScotMarkToolStripMenuItem})
        Me.ContextMenuStripPicB1.Size = New System.Drawing.Size(220, 120)
        Me.ContextMenuStripPicB1.Name = "ContextMenuStripPicB1"
        '
        'CopyValuesToolStripMenuItem
        '
        Me.CopyValuesToolStripMenuItem.Name = "CopyValuesToolStripMenuItem"
        '
        'CalcCompleteToolStripMenuItem
        '
        Me.CalcCompleteToolStripMenuItem.Name = "CalcCompleteToolStripMenuItem"
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        '
        'MoveScotMarkToolStripMenuItem
        '
        Me.MoveScotMarkToolStripMenuItem.Name = "MoveScotMarkToolStripMenuItem"
        '
        'cmbSuchtext
        '
        Me.cmbSuchtext.Location = New System.Drawing.Point(813, 24)
        Me.cmbSuchtext.Size = New System.Drawing.Size(185, 24)
        Me.cmbSuchtext.TabIndex = 18
        Me.cmbSuchtext.Name = "cmbSuchtext"
        '
        'Text2
        '
        Me.Text2.Visible = False
        Me.Text2.Location = New System.Drawing.Point(813, 24)
        Me.Text2.Size = New System.Drawing.Size(185, 24)
        Me.Text2.TabIndex = 19
        Me.Text2.Name = "Text2"
        '
        'TreeView1
        '
        Me.TreeView1.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Location = New System.Drawing.Point(813, 80)
        Me.TreeView1.Size = New System.Drawing.Size(185, 414)
        Me.TreeView1.TabIndex = 21
        Me.TreeView1.Name = "TreeView1"
        '
        'Text1
        '
        Me.Text1.Location = New System.Drawing.Point(813, 498)
        Me.Text1.Size = New System.Drawing.Size(185, 22)
        Me.Text1.TabIndex = 22
        Me.Text1.Name = "Text1"
        '
        'cmbPatient
        '
        Me.cmbPatient.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbPatient.Location = New System.Drawing.Point(813, 52)
        Me.cmbPatient.Size = New System.Drawing.Size(185, 24)
        Me.cmbPatient.TabIndex = 20
        Me.cmbPatient.Name = "cmbPatient"
        '
        'lblInfo1
        '
        Me.lblInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblInfo1.Location = New System.Drawing.Point(603, 402)
        Me.lblInfo1.Size = New System.Drawing.Size(200, 22)
        Me.lblInfo1.TabIndex = 16
        Me.lblInfo1.Name = "lblInfo1"
        '
        'PicB1
        '
        Me.PicB1.AllowDrop = True
        Me.PicB1.BackColor = System.Drawing.Color.White
        Me.PicB1.Location = New System.Drawing.Point(32, 24)
        Me.PicB1.Size = New System.Drawing.Size(561, 561)
        Me.PicB1.TabIndex = 1
        Me.PicB1.TabStop = False
        Me.PicB1.Name = "PicB1"
        '
        'RTB1
        '
        Me.RTB1.Text = ""
        Me.RTB1.Location = New System.Drawing.Point(813, 525)
        Me.RTB1.Size = New System.Drawing.Size(185, 60)
        Me.RTB1.TabIndex = 23
        Me.RTB1.Name = "RTB1"
        '
        'lblValues
        '
        Me.lblValues.Location = New System.Drawing.Point(603, 286)
        Me.lblValues.Size = New System.Drawing.Size(200, 110)
        Me.lblValues.TabIndex = 15
        Me.lblValues.Name = "lblValues"
        '
        'cmdOpen
        '
        Me.cmdOpen.UseVisualStyleBackColor = True
        Me.cmdOpen.Location = New System.Drawing.Point(603, 64)
        Me.cmdOpen.Size = New System.Drawing.Size(96, 30)
        Me.cmdOpen.TabIndex = 3
        Me.cmdOpen.Name = "cmdOpen"
        '
        'cmdSave
        '
        Me.cmdSave.UseVisualStyleBackColor = True
        Me.cmdSave.Location = New System.Drawing.Point(603, 24)
        Me.cmdSave.Size = New System.Drawing.Size(200, 30)
        Me.cmdSave.TabIndex = 2
        Me.cmdSave.Name = "cmdSave"
        '
        'cmdPrint
        '
        Me.cmdPrint.UseVisualStyleBackColor = True
        Me.cmdPrint.Location = New System.Drawing.Point(707, 64)
        Me.cmdPrint.Size = New System.Drawing.Size(96, 30)
        Me.cmdPrint.TabIndex = 4
        Me.cmdPrint.Name = "cmdPrint"
        '
        'cmdNull
        '
        Me.cmdNull.UseVisualStyleBackColor = True
        Me.cmdNull.Location = New System.Drawing.Point(603, 248)
        Me.cmdNull.Size = New System.Drawing.Size(200, 30)
        Me.cmdNull.TabIndex = 14
        Me.cmdNull.Name = "cmdNull"
        '
        'CheckBox1
        '
        Me.CheckBox1.UseVisualStyleBackColor = True
        Me.CheckBox1.Location = New System.Drawing.Point(707, 102)
        Me.CheckBox1.Size = New System.Drawing.Size(96, 30)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Name = "CheckBox1"
        '
        'CheckBox2
        '
        Me.CheckBox2.UseVisualStyleBackColor = True
        Me.CheckBox2.Location = New System.Drawing.Point(707, 102)
        Me.CheckBox2.Size = New System.Drawing.Size(96, 30)
        Me.CheckBox2.TabIndex = 6
        Me.CheckBox2.Name = "CheckBox2"
        '
        'cbHori
        '
        Me.cbHori.UseVisualStyleBackColor = True
        Me.cbHori.Location = New System.Drawing.Point(603, 140)
        Me.cbHori.Size = New System.Drawing.Size(200, 24)
        Me.cbHori.TabIndex = 8
        Me.cbHori.Name = "cbHori"
        '
        'cbVert
        '
        Me.cbVert.UseVisualStyleBackColor = True
        Me.cbVert.Location = New System.Drawing.Point(603, 166)
        Me.cbVert.Size = New System.Drawing.Size(200, 24)
        Me.cbVert.TabIndex = 10
        Me.cbVert.Name = "cbVert"
        '
        'cbWatchDistance
        '
        Me.cbWatchDistance.UseVisualStyleBackColor = True
        Me.cbWatchDistance.Location = New System.Drawing.Point(603, 192)
        Me.cbWatchDistance.Size = New System.Drawing.Size(200, 24)
        Me.cbWatchDistance.TabIndex = 11
        Me.cbWatchDistance.Name = "cbWatchDistance"
        '
        'RA
        '
        Me.RA.UseVisualStyleBackColor = True
        Me.RA.Location = New System.Drawing.Point(603, 218)
        Me.RA.Size = New System.Drawing.Size(96, 24)
        Me.RA.TabIndex = 12
        Me.RA.Name = "RA"
        '
        'LA
        '
        Me.LA.UseVisualStyleBackColor = True
        Me.LA.Location = New System.Drawing.Point(707, 218)
        Me.LA.Size = New System.Drawing.Size(96, 24)
        Me.LA.TabIndex = 13
        Me.LA.Name = "LA"
        '
        'cmbFormat
        '
        Me.cmbFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.Visible = False
        Me.cmbFormat.Location = New System.Drawing.Point(603, 140)
        Me.cmbFormat.Size = New System.Drawing.Size(200, 24)
        Me.cmbFormat.TabIndex = 9
        Me.cmbFormat.Name = "cmbFormat"
        '
        'btnStart
        '
        Me.btnStart.UseVisualStyleBackColor = True
        Me.btnStart.Visible = False
        Me.btnStart.Location = New System.Drawing.Point(603, 102)
        Me.btnStart.Size = New System.Drawing.Size(96, 30)
        Me.btnStart.TabIndex = 7
        Me.btnStart.Name = "btnStart"
        '
        'PBLogoMellano
        '
        Me.PBLogoMellano.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PBLogoMellano.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PBLogoMellano.Location = New System.Drawing.Point(603, 525)
        Me.PBLogoMellano.Size = New System.Drawing.Size(200, 60)
        Me.PBLogoMellano.TabIndex = 17
        Me.PBLogoMellano.TabStop = False
        Me.PBLogoMellano.Name = "PBLogoMellano"
        '
        'TreeView2
        '
        Me.TreeView2.Location = New System.Drawing.Point(813, 80)
        Me.TreeView2.Size = New System.Drawing.Size(121, 97)
        Me.TreeView2.TabIndex = 29
        Me.TreeView2.Visible = False
        Me.TreeView2.Name = "TreeView2"
        '
        'TreeView3
        '
        Me.TreeView3.Location = New System.Drawing.Point(813, 80)
        Me.TreeView3.Size = New System.Drawing.Size(121, 97)
        Me.TreeView3.TabIndex = 29
        Me.TreeView3.Visible = False
        Me.TreeView3.Name = "TreeView3"
        '
        'RTB2
        '
        Me.RTB2.Location = New System.Drawing.Point(813, 525)
        Me.RTB2.Size = New System.Drawing.Size(100, 40)
        Me.RTB2.TabIndex = 29
        Me.RTB2.Text = ""
        Me.RTB2.Visible = False
        Me.RTB2.Name = "RTB2"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "akf"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = ""
        '
        'BackgroundWorker1
        '
        '
        'PrintDocument1
        '
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Document = Me.PrintDocument1
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        '
        'ToolTip1
        '
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'FolderBrowserDialog1
        '
        '
        'hp
        '
        '
        'Timer5min
        '
        Me.Timer5min.Interval = 60000
        '
        'TimerReadDist
        '
        Me.TimerReadDist.Interval = 1000
        '
        'Timer10sec
        '
        Me.Timer10sec.Enabled = True
        Me.Timer10sec.Interval = 10000
        '
        'gemessenTimer
        '
        Me.gemessenTimer.Interval = 1000
        '
        'Timer1macufix
        '
        Me.Timer1macufix.Interval = 30000
        '
        'Timer1Ablaufmacufix
        '
        Me.Timer1Ablaufmacufix.Interval = 100
        '
        'Docum
        '
        '
        'PrnPreview
        '
        Me.PrnPreview.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrnPreview.Document = Me.Docum
        Me.PrnPreview.Name = "PrnPreview"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1010, 612)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmbSuchtext)
        Me.Controls.Add(Me.Text2)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.cmbPatient)
        Me.Controls.Add(Me.lblInfo1)
        Me.Controls.Add(Me.PicB1)
        Me.Controls.Add(Me.RTB1)
        Me.Controls.Add(Me.lblValues)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdNull)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.cbHori)
        Me.Controls.Add(Me.cbVert)
        Me.Controls.Add(Me.cbWatchDistance)
        Me.Controls.Add(Me.RA)
        Me.Controls.Add(Me.LA)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.PBLogoMellano)
        Me.Controls.Add(Me.TreeView2)
        Me.Controls.Add(Me.TreeView3)
        Me.Controls.Add(Me.RTB2)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(700, 380)
        Me.Name = "Form1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip1.PerformLayout()
        Me.ContextMenuStripPicB1.ResumeLayout(False)
        Me.ContextMenuStripPicB1.PerformLayout()
        CType(Me.PicB1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PBLogoMellano, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
