Partial Class Properties
    Inherits System.Windows.Forms.Form

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Properties))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.gBox8 = New System.Windows.Forms.GroupBox()
        Me.cbAutoLogin = New System.Windows.Forms.CheckBox()
        Me.cbAutoUpdate = New System.Windows.Forms.CheckBox()
        Me.gBox7 = New System.Windows.Forms.GroupBox()
        Me.cbAutoBackup = New System.Windows.Forms.CheckBox()
        Me.cbAutoSave = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnGetFolder = New System.Windows.Forms.Button()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.gBox6 = New System.Windows.Forms.GroupBox()
        Me.cbEcoPrint = New System.Windows.Forms.CheckBox()
        Me.cboPrinters = New System.Windows.Forms.ComboBox()
        Me.cbDeepScan = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.tbDispKey = New System.Windows.Forms.TextBox()
        Me.lblDispKey = New System.Windows.Forms.Label()
        Me.cbKdNrInTree = New System.Windows.Forms.CheckBox()
        Me.gBox9 = New System.Windows.Forms.GroupBox()
        Me.cbOnlyNoInPName = New System.Windows.Forms.CheckBox()
        Me.cbkeepMetaDraw = New System.Windows.Forms.CheckBox()
        Me.cbSepNames = New System.Windows.Forms.CheckBox()
        Me.lblLogMode = New System.Windows.Forms.Label()
        Me.cbLogmode = New System.Windows.Forms.ComboBox()
        Me.cbToolTip = New System.Windows.Forms.CheckBox()
        Me.cbGesIndex = New System.Windows.Forms.CheckBox()
        Me.cbRandomLine = New System.Windows.Forms.CheckBox()
        Me.cbShowAllFiles = New System.Windows.Forms.CheckBox()
        Me.cbSmoothmode = New System.Windows.Forms.ComboBox()
        Me.lblSmoothmode = New System.Windows.Forms.Label()
        Me.cbShowTreeviewPerm = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblNumericUpDown1 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.cbDegree = New System.Windows.Forms.ComboBox()
        Me.lblAbstand = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.gbCalibration = New System.Windows.Forms.GroupBox()
        Me.btnCalibration = New System.Windows.Forms.CheckBox()
        Me.gbCalcMeth = New System.Windows.Forms.GroupBox()
        Me.cbCalcMeth = New System.Windows.Forms.ComboBox()
        Me.GBSpacing = New System.Windows.Forms.GroupBox()
        Me.UDSpacingKorr = New System.Windows.Forms.NumericUpDown()
        Me.cbUltraschall = New System.Windows.Forms.CheckBox()
        Me.lblSpacingKorr = New System.Windows.Forms.Label()
        Me.lblSpacingRed = New System.Windows.Forms.Label()
        Me.UDSpacingValueYellow = New System.Windows.Forms.NumericUpDown()
        Me.lblSpacingYellow = New System.Windows.Forms.Label()
        Me.UDSpacingValueRed = New System.Windows.Forms.NumericUpDown()
        Me.gb3D = New System.Windows.Forms.GroupBox()
        Me.cb3DKeySync = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.lblClickSensitivity = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblThickness = New System.Windows.Forms.Label()
        Me.cbSelLine = New System.Windows.Forms.CheckBox()
        Me.ThickNumUD = New System.Windows.Forms.NumericUpDown()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Spalte1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Zuordnung = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.lblddLanguage = New System.Windows.Forms.Label()
        Me.ddLanguage = New System.Windows.Forms.ComboBox()
        Me.tbLanguages = New System.Windows.Forms.TextBox()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.EMail1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbMailProvider = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.cbautoreplyOnImport = New System.Windows.Forms.CheckBox()
        Me.lblAutoMailImport = New System.Windows.Forms.Label()
        Me.UpDownAutoMailImport = New System.Windows.Forms.NumericUpDown()
        Me.cbAutoMailImport = New System.Windows.Forms.CheckBox()
        Me.gBox5 = New System.Windows.Forms.GroupBox()
        Me.cmbTlsSSLVers = New System.Windows.Forms.ComboBox()
        Me.btnIMAPTest = New System.Windows.Forms.Button()
        Me.cbIMAPSSL = New System.Windows.Forms.CheckBox()
        Me.lblIMAPSSL = New System.Windows.Forms.Label()
        Me.txtIMAPPort = New System.Windows.Forms.TextBox()
        Me.txtMailPwd = New System.Windows.Forms.TextBox()
        Me.lblIMAPPort = New System.Windows.Forms.Label()
        Me.lblMailPasswd = New System.Windows.Forms.Label()
        Me.txtIMAPHost = New System.Windows.Forms.TextBox()
        Me.txtMailUser = New System.Windows.Forms.TextBox()
        Me.lblIMAPHost = New System.Windows.Forms.Label()
        Me.lblMailUser = New System.Windows.Forms.Label()
        Me.gbox4 = New System.Windows.Forms.GroupBox()
        Me.btnMailTest = New System.Windows.Forms.Button()
        Me.cbMailSSL = New System.Windows.Forms.CheckBox()
        Me.lblMailSSL = New System.Windows.Forms.Label()
        Me.txtMailPort = New System.Windows.Forms.TextBox()
        Me.lblMailPort = New System.Windows.Forms.Label()
        Me.txtMailHost = New System.Windows.Forms.TextBox()
        Me.lblMailHost = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.hp = New System.Windows.Forms.HelpProvider()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tt1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gBox10 = New System.Windows.Forms.GroupBox()
        Me.cmbHandy = New System.Windows.Forms.ComboBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.gBox8.SuspendLayout()
        Me.gBox7.SuspendLayout()
        Me.gBox6.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.gBox9.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        Me.gbCalibration.SuspendLayout()
        Me.gbCalcMeth.SuspendLayout()
        Me.GBSpacing.SuspendLayout()
        CType(Me.UDSpacingKorr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDSpacingValueYellow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDSpacingValueRed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb3D.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.ThickNumUD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.UpDownAutoMailImport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gBox5.SuspendLayout()
        Me.gbox4.SuspendLayout()
        Me.gBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Location = New System.Drawing.Point(16, 15)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(597, 482)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.gBox10)
        Me.TabPage1.Controls.Add(Me.gBox8)
        Me.TabPage1.Controls.Add(Me.gBox7)
        Me.TabPage1.Controls.Add(Me.gBox6)
        Me.TabPage1.Controls.Add(Me.cbDeepScan)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(589, 453)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'gBox8
        '
        Me.gBox8.Controls.Add(Me.cbAutoLogin)
        Me.gBox8.Controls.Add(Me.cbAutoUpdate)
        Me.gBox8.Location = New System.Drawing.Point(8, 257)
        Me.gBox8.Name = "gBox8"
        Me.gBox8.Size = New System.Drawing.Size(569, 93)
        Me.gBox8.TabIndex = 14
        Me.gBox8.TabStop = False
        '
        'cbAutoLogin
        '
        Me.cbAutoLogin.AutoSize = True
        Me.cbAutoLogin.Location = New System.Drawing.Point(9, 50)
        Me.cbAutoLogin.Name = "cbAutoLogin"
        Me.cbAutoLogin.Size = New System.Drawing.Size(99, 21)
        Me.cbAutoLogin.TabIndex = 13
        Me.cbAutoLogin.Text = "Auto-Login"
        Me.cbAutoLogin.UseVisualStyleBackColor = True
        '
        'cbAutoUpdate
        '
        Me.cbAutoUpdate.AutoSize = True
        Me.cbAutoUpdate.Location = New System.Drawing.Point(9, 22)
        Me.cbAutoUpdate.Margin = New System.Windows.Forms.Padding(4)
        Me.cbAutoUpdate.Name = "cbAutoUpdate"
        Me.cbAutoUpdate.Size = New System.Drawing.Size(124, 21)
        Me.cbAutoUpdate.TabIndex = 12
        Me.cbAutoUpdate.Text = "Autom. Update"
        Me.cbAutoUpdate.UseVisualStyleBackColor = True
        '
        'gBox7
        '
        Me.gBox7.Controls.Add(Me.cbAutoBackup)
        Me.gBox7.Controls.Add(Me.cbAutoSave)
        Me.gBox7.Controls.Add(Me.Label3)
        Me.gBox7.Controls.Add(Me.btnGetFolder)
        Me.gBox7.Controls.Add(Me.TextBox2)
        Me.gBox7.Location = New System.Drawing.Point(8, 141)
        Me.gBox7.Name = "gBox7"
        Me.gBox7.Size = New System.Drawing.Size(569, 110)
        Me.gBox7.TabIndex = 13
        Me.gBox7.TabStop = False
        '
        'cbAutoBackup
        '
        Me.cbAutoBackup.AutoSize = True
        Me.cbAutoBackup.Location = New System.Drawing.Point(322, 22)
        Me.cbAutoBackup.Margin = New System.Windows.Forms.Padding(4)
        Me.cbAutoBackup.Name = "cbAutoBackup"
        Me.cbAutoBackup.Size = New System.Drawing.Size(121, 21)
        Me.cbAutoBackup.TabIndex = 12
        Me.cbAutoBackup.Text = "cbAutoBackup"
        Me.cbAutoBackup.UseVisualStyleBackColor = True
        '
        'cbAutoSave
        '
        Me.cbAutoSave.AutoSize = True
        Me.cbAutoSave.Location = New System.Drawing.Point(9, 22)
        Me.cbAutoSave.Margin = New System.Windows.Forms.Padding(4)
        Me.cbAutoSave.Name = "cbAutoSave"
        Me.cbAutoSave.Size = New System.Drawing.Size(172, 21)
        Me.cbAutoSave.TabIndex = 8
        Me.cbAutoSave.Text = "automatisch speichern"
        Me.cbAutoSave.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 50)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 17)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Datei-Ordner"
        '
        'btnGetFolder
        '
        Me.btnGetFolder.Location = New System.Drawing.Point(501, 63)
        Me.btnGetFolder.Name = "btnGetFolder"
        Me.btnGetFolder.Size = New System.Drawing.Size(63, 38)
        Me.btnGetFolder.TabIndex = 11
        Me.btnGetFolder.Text = "?"
        Me.btnGetFolder.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(7, 71)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(487, 22)
        Me.TextBox2.TabIndex = 10
        '
        'gBox6
        '
        Me.gBox6.Controls.Add(Me.cbEcoPrint)
        Me.gBox6.Controls.Add(Me.cboPrinters)
        Me.gBox6.Location = New System.Drawing.Point(8, 7)
        Me.gBox6.Name = "gBox6"
        Me.gBox6.Size = New System.Drawing.Size(569, 90)
        Me.gBox6.TabIndex = 12
        Me.gBox6.TabStop = False
        '
        'cbEcoPrint
        '
        Me.cbEcoPrint.AutoSize = True
        Me.cbEcoPrint.Location = New System.Drawing.Point(9, 54)
        Me.cbEcoPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.cbEcoPrint.Name = "cbEcoPrint"
        Me.cbEcoPrint.Size = New System.Drawing.Size(171, 21)
        Me.cbEcoPrint.TabIndex = 7
        Me.cbEcoPrint.Text = "Oekonomisch drucken"
        Me.cbEcoPrint.UseVisualStyleBackColor = True
        '
        'cboPrinters
        '
        Me.cboPrinters.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboPrinters.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinters.FormattingEnabled = True
        Me.cboPrinters.Location = New System.Drawing.Point(9, 22)
        Me.cboPrinters.Margin = New System.Windows.Forms.Padding(4)
        Me.cboPrinters.Name = "cboPrinters"
        Me.cboPrinters.Size = New System.Drawing.Size(511, 24)
        Me.cboPrinters.TabIndex = 1
        '
        'cbDeepScan
        '
        Me.cbDeepScan.AutoSize = True
        Me.cbDeepScan.Location = New System.Drawing.Point(17, 113)
        Me.cbDeepScan.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDeepScan.Name = "cbDeepScan"
        Me.cbDeepScan.Size = New System.Drawing.Size(237, 21)
        Me.cbDeepScan.TabIndex = 4
        Me.cbDeepScan.Text = "Unterverzeichnisse durchsuchen"
        Me.cbDeepScan.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.tbDispKey)
        Me.TabPage2.Controls.Add(Me.lblDispKey)
        Me.TabPage2.Controls.Add(Me.cbKdNrInTree)
        Me.TabPage2.Controls.Add(Me.gBox9)
        Me.TabPage2.Controls.Add(Me.cbShowTreeviewPerm)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Size = New System.Drawing.Size(589, 453)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'tbDispKey
        '
        Me.tbDispKey.Location = New System.Drawing.Point(501, 24)
        Me.tbDispKey.Name = "tbDispKey"
        Me.tbDispKey.Size = New System.Drawing.Size(81, 22)
        Me.tbDispKey.TabIndex = 18
        Me.tbDispKey.Text = "tbDispKey"
        '
        'lblDispKey
        '
        Me.lblDispKey.AutoSize = True
        Me.lblDispKey.Location = New System.Drawing.Point(386, 27)
        Me.lblDispKey.Name = "lblDispKey"
        Me.lblDispKey.Size = New System.Drawing.Size(74, 17)
        Me.lblDispKey.TabIndex = 17
        Me.lblDispKey.Text = "lblDispKey"
        '
        'cbKdNrInTree
        '
        Me.cbKdNrInTree.AutoSize = True
        Me.cbKdNrInTree.Location = New System.Drawing.Point(21, 52)
        Me.cbKdNrInTree.Margin = New System.Windows.Forms.Padding(4)
        Me.cbKdNrInTree.Name = "cbKdNrInTree"
        Me.cbKdNrInTree.Size = New System.Drawing.Size(269, 21)
        Me.cbKdNrInTree.TabIndex = 16
        Me.cbKdNrInTree.Text = "Nur Kundenummer im Baum anzeigen"
        Me.cbKdNrInTree.UseVisualStyleBackColor = True
        '
        'gBox9
        '
        Me.gBox9.Controls.Add(Me.cbOnlyNoInPName)
        Me.gBox9.Controls.Add(Me.cbkeepMetaDraw)
        Me.gBox9.Controls.Add(Me.cbSepNames)
        Me.gBox9.Controls.Add(Me.lblLogMode)
        Me.gBox9.Controls.Add(Me.cbLogmode)
        Me.gBox9.Controls.Add(Me.cbToolTip)
        Me.gBox9.Controls.Add(Me.cbGesIndex)
        Me.gBox9.Controls.Add(Me.cbRandomLine)
        Me.gBox9.Controls.Add(Me.cbShowAllFiles)
        Me.gBox9.Controls.Add(Me.cbSmoothmode)
        Me.gBox9.Controls.Add(Me.lblSmoothmode)
        Me.gBox9.Location = New System.Drawing.Point(7, 176)
        Me.gBox9.Name = "gBox9"
        Me.gBox9.Size = New System.Drawing.Size(575, 239)
        Me.gBox9.TabIndex = 15
        Me.gBox9.TabStop = False
        '
        'cbOnlyNoInPName
        '
        Me.cbOnlyNoInPName.AutoSize = True
        Me.cbOnlyNoInPName.Location = New System.Drawing.Point(7, 200)
        Me.cbOnlyNoInPName.Margin = New System.Windows.Forms.Padding(4)
        Me.cbOnlyNoInPName.Name = "cbOnlyNoInPName"
        Me.cbOnlyNoInPName.Size = New System.Drawing.Size(149, 21)
        Me.cbOnlyNoInPName.TabIndex = 20
        Me.cbOnlyNoInPName.Text = "cbOnlyNoInPName"
        Me.cbOnlyNoInPName.UseVisualStyleBackColor = True
        '
        'cbkeepMetaDraw
        '
        Me.cbkeepMetaDraw.AutoSize = True
        Me.cbkeepMetaDraw.Location = New System.Drawing.Point(7, 170)
        Me.cbkeepMetaDraw.Margin = New System.Windows.Forms.Padding(4)
        Me.cbkeepMetaDraw.Name = "cbkeepMetaDraw"
        Me.cbkeepMetaDraw.Size = New System.Drawing.Size(139, 21)
        Me.cbkeepMetaDraw.TabIndex = 19
        Me.cbkeepMetaDraw.Text = "cbkeepMetaDraw"
        Me.cbkeepMetaDraw.UseVisualStyleBackColor = True
        '
        'cbSepNames
        '
        Me.cbSepNames.AutoSize = True
        Me.cbSepNames.Location = New System.Drawing.Point(7, 140)
        Me.cbSepNames.Margin = New System.Windows.Forms.Padding(4)
        Me.cbSepNames.Name = "cbSepNames"
        Me.cbSepNames.Size = New System.Drawing.Size(114, 21)
        Me.cbSepNames.TabIndex = 18
        Me.cbSepNames.Text = "cbSepNames"
        Me.cbSepNames.UseVisualStyleBackColor = True
        '
        'lblLogMode
        '
        Me.lblLogMode.AutoSize = True
        Me.lblLogMode.Location = New System.Drawing.Point(276, 75)
        Me.lblLogMode.Name = "lblLogMode"
        Me.lblLogMode.Size = New System.Drawing.Size(81, 17)
        Me.lblLogMode.TabIndex = 16
        Me.lblLogMode.Text = "lblLogMode"
        '
        'cbLogmode
        '
        Me.cbLogmode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLogmode.FormattingEnabled = True
        Me.cbLogmode.Location = New System.Drawing.Point(279, 97)
        Me.cbLogmode.Name = "cbLogmode"
        Me.cbLogmode.Size = New System.Drawing.Size(272, 24)
        Me.cbLogmode.TabIndex = 17
        '
        'cbToolTip
        '
        Me.cbToolTip.AutoSize = True
        Me.cbToolTip.Location = New System.Drawing.Point(7, 110)
        Me.cbToolTip.Margin = New System.Windows.Forms.Padding(4)
        Me.cbToolTip.Name = "cbToolTip"
        Me.cbToolTip.Size = New System.Drawing.Size(93, 21)
        Me.cbToolTip.TabIndex = 15
        Me.cbToolTip.Text = "cbToolTip"
        Me.cbToolTip.UseVisualStyleBackColor = True
        '
        'cbGesIndex
        '
        Me.cbGesIndex.AutoSize = True
        Me.cbGesIndex.Location = New System.Drawing.Point(7, 20)
        Me.cbGesIndex.Margin = New System.Windows.Forms.Padding(4)
        Me.cbGesIndex.Name = "cbGesIndex"
        Me.cbGesIndex.Size = New System.Drawing.Size(206, 21)
        Me.cbGesIndex.TabIndex = 5
        Me.cbGesIndex.Text = "Nur Gesamt-Index anzeigen"
        Me.cbGesIndex.UseVisualStyleBackColor = True
        '
        'cbRandomLine
        '
        Me.cbRandomLine.AutoSize = True
        Me.cbRandomLine.Location = New System.Drawing.Point(7, 80)
        Me.cbRandomLine.Margin = New System.Windows.Forms.Padding(4)
        Me.cbRandomLine.Name = "cbRandomLine"
        Me.cbRandomLine.Size = New System.Drawing.Size(162, 21)
        Me.cbRandomLine.TabIndex = 14
        Me.cbRandomLine.Text = "zufälliger Testbeginn"
        Me.cbRandomLine.UseVisualStyleBackColor = True
        '
        'cbShowAllFiles
        '
        Me.cbShowAllFiles.AutoSize = True
        Me.cbShowAllFiles.Location = New System.Drawing.Point(7, 50)
        Me.cbShowAllFiles.Margin = New System.Windows.Forms.Padding(4)
        Me.cbShowAllFiles.Name = "cbShowAllFiles"
        Me.cbShowAllFiles.Size = New System.Drawing.Size(192, 21)
        Me.cbShowAllFiles.TabIndex = 6
        Me.cbShowAllFiles.Text = "Alle Messungen anzeigen"
        Me.cbShowAllFiles.UseVisualStyleBackColor = True
        '
        'cbSmoothmode
        '
        Me.cbSmoothmode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSmoothmode.FormattingEnabled = True
        Me.cbSmoothmode.Location = New System.Drawing.Point(279, 38)
        Me.cbSmoothmode.Name = "cbSmoothmode"
        Me.cbSmoothmode.Size = New System.Drawing.Size(272, 24)
        Me.cbSmoothmode.TabIndex = 13
        '
        'lblSmoothmode
        '
        Me.lblSmoothmode.AutoSize = True
        Me.lblSmoothmode.Location = New System.Drawing.Point(276, 18)
        Me.lblSmoothmode.Name = "lblSmoothmode"
        Me.lblSmoothmode.Size = New System.Drawing.Size(110, 17)
        Me.lblSmoothmode.TabIndex = 12
        Me.lblSmoothmode.Text = "SmoothingMode"
        '
        'cbShowTreeviewPerm
        '
        Me.cbShowTreeviewPerm.AutoSize = True
        Me.cbShowTreeviewPerm.Location = New System.Drawing.Point(21, 24)
        Me.cbShowTreeviewPerm.Margin = New System.Windows.Forms.Padding(4)
        Me.cbShowTreeviewPerm.Name = "cbShowTreeviewPerm"
        Me.cbShowTreeviewPerm.Size = New System.Drawing.Size(319, 21)
        Me.cbShowTreeviewPerm.TabIndex = 0
        Me.cbShowTreeviewPerm.Text = "Patienten sollen permanent angezeigt werden"
        Me.cbShowTreeviewPerm.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblNumericUpDown1)
        Me.GroupBox3.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox3.Controls.Add(Me.cbDegree)
        Me.GroupBox3.Controls.Add(Me.lblAbstand)
        Me.GroupBox3.Location = New System.Drawing.Point(7, 80)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(575, 90)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        '
        'lblNumericUpDown1
        '
        Me.lblNumericUpDown1.AutoSize = True
        Me.lblNumericUpDown1.Location = New System.Drawing.Point(90, 23)
        Me.lblNumericUpDown1.Name = "lblNumericUpDown1"
        Me.lblNumericUpDown1.Size = New System.Drawing.Size(135, 17)
        Me.lblNumericUpDown1.TabIndex = 9
        Me.lblNumericUpDown1.Text = "lblNumericUpDown1"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Increment = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NumericUpDown1.Location = New System.Drawing.Point(14, 21)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {26, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(59, 22)
        Me.NumericUpDown1.TabIndex = 8
        Me.NumericUpDown1.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'cbDegree
        '
        Me.cbDegree.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDegree.FormattingEnabled = True
        Me.cbDegree.Location = New System.Drawing.Point(14, 52)
        Me.cbDegree.Name = "cbDegree"
        Me.cbDegree.Size = New System.Drawing.Size(96, 24)
        Me.cbDegree.TabIndex = 0
        '
        'lblAbstand
        '
        Me.lblAbstand.AutoSize = True
        Me.lblAbstand.Location = New System.Drawing.Point(151, 52)
        Me.lblAbstand.Name = "lblAbstand"
        Me.lblAbstand.Size = New System.Drawing.Size(74, 17)
        Me.lblAbstand.TabIndex = 7
        Me.lblAbstand.Text = "lblAbstand"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.gbCalibration)
        Me.TabPage4.Controls.Add(Me.gbCalcMeth)
        Me.TabPage4.Controls.Add(Me.GBSpacing)
        Me.TabPage4.Controls.Add(Me.gb3D)
        Me.TabPage4.Controls.Add(Me.GroupBox1)
        Me.TabPage4.Controls.Add(Me.GroupBox2)
        Me.TabPage4.Location = New System.Drawing.Point(4, 25)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(589, 453)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'gbCalibration
        '
        Me.gbCalibration.Controls.Add(Me.btnCalibration)
        Me.gbCalibration.Location = New System.Drawing.Point(15, 292)
        Me.gbCalibration.Name = "gbCalibration"
        Me.gbCalibration.Size = New System.Drawing.Size(557, 127)
        Me.gbCalibration.TabIndex = 10
        Me.gbCalibration.TabStop = False
        Me.gbCalibration.Text = "gbCalibration"
        '
        'btnCalibration
        '
        Me.btnCalibration.Appearance = System.Windows.Forms.Appearance.Button
        Me.btnCalibration.Location = New System.Drawing.Point(12, 47)
        Me.btnCalibration.Name = "btnCalibration"
        Me.btnCalibration.Size = New System.Drawing.Size(539, 40)
        Me.btnCalibration.TabIndex = 1
        Me.btnCalibration.Text = "btnCalibration"
        Me.btnCalibration.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnCalibration.UseVisualStyleBackColor = True
        '
        'gbCalcMeth
        '
        Me.gbCalcMeth.Controls.Add(Me.cbCalcMeth)
        Me.gbCalcMeth.Location = New System.Drawing.Point(273, 221)
        Me.gbCalcMeth.Name = "gbCalcMeth"
        Me.gbCalcMeth.Size = New System.Drawing.Size(299, 59)
        Me.gbCalcMeth.TabIndex = 9
        Me.gbCalcMeth.TabStop = False
        Me.gbCalcMeth.Text = "gbCalcMeth"
        '
        'cbCalcMeth
        '
        Me.cbCalcMeth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCalcMeth.FormattingEnabled = True
        Me.cbCalcMeth.Location = New System.Drawing.Point(13, 21)
        Me.cbCalcMeth.Name = "cbCalcMeth"
        Me.cbCalcMeth.Size = New System.Drawing.Size(280, 24)
        Me.cbCalcMeth.TabIndex = 15
        '
        'GBSpacing
        '
        Me.GBSpacing.Controls.Add(Me.UDSpacingKorr)
        Me.GBSpacing.Controls.Add(Me.cbUltraschall)
        Me.GBSpacing.Controls.Add(Me.lblSpacingKorr)
        Me.GBSpacing.Controls.Add(Me.lblSpacingRed)
        Me.GBSpacing.Controls.Add(Me.UDSpacingValueYellow)
        Me.GBSpacing.Controls.Add(Me.lblSpacingYellow)
        Me.GBSpacing.Controls.Add(Me.UDSpacingValueRed)
        Me.GBSpacing.Location = New System.Drawing.Point(15, 144)
        Me.GBSpacing.Name = "GBSpacing"
        Me.GBSpacing.Size = New System.Drawing.Size(557, 77)
        Me.GBSpacing.TabIndex = 8
        Me.GBSpacing.TabStop = False
        Me.GBSpacing.Text = "GBSpacing"
        '
        'UDSpacingKorr
        '
        Me.UDSpacingKorr.Location = New System.Drawing.Point(472, 21)
        Me.UDSpacingKorr.Name = "UDSpacingKorr"
        Me.UDSpacingKorr.Size = New System.Drawing.Size(62, 22)
        Me.UDSpacingKorr.TabIndex = 11
        '
        'cbUltraschall
        '
        Me.cbUltraschall.AutoSize = True
        Me.cbUltraschall.Checked = True
        Me.cbUltraschall.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbUltraschall.Location = New System.Drawing.Point(10, 20)
        Me.cbUltraschall.Name = "cbUltraschall"
        Me.cbUltraschall.Size = New System.Drawing.Size(111, 21)
        Me.cbUltraschall.TabIndex = 5
        Me.cbUltraschall.Text = "cbUltraschall"
        Me.cbUltraschall.UseVisualStyleBackColor = True
        '
        'lblSpacingKorr
        '
        Me.lblSpacingKorr.Location = New System.Drawing.Point(313, 19)
        Me.lblSpacingKorr.Name = "lblSpacingKorr"
        Me.lblSpacingKorr.Size = New System.Drawing.Size(150, 21)
        Me.lblSpacingKorr.TabIndex = 10
        Me.lblSpacingKorr.Text = "lblSpacingKorr"
        Me.lblSpacingKorr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSpacingRed
        '
        Me.lblSpacingRed.Location = New System.Drawing.Point(102, 49)
        Me.lblSpacingRed.Name = "lblSpacingRed"
        Me.lblSpacingRed.Size = New System.Drawing.Size(150, 21)
        Me.lblSpacingRed.TabIndex = 8
        Me.lblSpacingRed.Text = "lblSpacingRed"
        Me.lblSpacingRed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UDSpacingValueYellow
        '
        Me.UDSpacingValueYellow.Location = New System.Drawing.Point(470, 50)
        Me.UDSpacingValueYellow.Name = "UDSpacingValueYellow"
        Me.UDSpacingValueYellow.Size = New System.Drawing.Size(64, 22)
        Me.UDSpacingValueYellow.TabIndex = 7
        '
        'lblSpacingYellow
        '
        Me.lblSpacingYellow.Location = New System.Drawing.Point(313, 50)
        Me.lblSpacingYellow.Name = "lblSpacingYellow"
        Me.lblSpacingYellow.Size = New System.Drawing.Size(150, 21)
        Me.lblSpacingYellow.TabIndex = 9
        Me.lblSpacingYellow.Text = "lblSpacingYellow"
        Me.lblSpacingYellow.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UDSpacingValueRed
        '
        Me.UDSpacingValueRed.Location = New System.Drawing.Point(258, 49)
        Me.UDSpacingValueRed.Name = "UDSpacingValueRed"
        Me.UDSpacingValueRed.Size = New System.Drawing.Size(49, 22)
        Me.UDSpacingValueRed.TabIndex = 6
        '
        'gb3D
        '
        Me.gb3D.Controls.Add(Me.cb3DKeySync)
        Me.gb3D.Location = New System.Drawing.Point(15, 221)
        Me.gb3D.Name = "gb3D"
        Me.gb3D.Size = New System.Drawing.Size(240, 59)
        Me.gb3D.TabIndex = 7
        Me.gb3D.TabStop = False
        Me.gb3D.Text = "gb3D"
        '
        'cb3DKeySync
        '
        Me.cb3DKeySync.AutoSize = True
        Me.cb3DKeySync.Location = New System.Drawing.Point(10, 21)
        Me.cb3DKeySync.Name = "cb3DKeySync"
        Me.cb3DKeySync.Size = New System.Drawing.Size(118, 21)
        Me.cb3DKeySync.TabIndex = 0
        Me.cb3DKeySync.Text = "cb3DKeySync"
        Me.cb3DKeySync.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TrackBar1)
        Me.GroupBox1.Controls.Add(Me.lblClickSensitivity)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 59)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(557, 79)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'TrackBar1
        '
        Me.TrackBar1.BackColor = System.Drawing.SystemColors.Window
        Me.TrackBar1.Location = New System.Drawing.Point(212, 17)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(339, 56)
        Me.TrackBar1.TabIndex = 3
        Me.TrackBar1.TickFrequency = 10
        Me.TrackBar1.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.TrackBar1.Value = 50
        '
        'lblClickSensitivity
        '
        Me.lblClickSensitivity.Location = New System.Drawing.Point(9, 23)
        Me.lblClickSensitivity.Name = "lblClickSensitivity"
        Me.lblClickSensitivity.Size = New System.Drawing.Size(208, 46)
        Me.lblClickSensitivity.TabIndex = 4
        Me.lblClickSensitivity.Text = "lblClickSensitivity"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblThickness)
        Me.GroupBox2.Controls.Add(Me.cbSelLine)
        Me.GroupBox2.Controls.Add(Me.ThickNumUD)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(557, 50)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        '
        'lblThickness
        '
        Me.lblThickness.Location = New System.Drawing.Point(268, 18)
        Me.lblThickness.Name = "lblThickness"
        Me.lblThickness.Size = New System.Drawing.Size(181, 17)
        Me.lblThickness.TabIndex = 2
        Me.lblThickness.Text = "Thickness:"
        Me.lblThickness.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbSelLine
        '
        Me.cbSelLine.AutoSize = True
        Me.cbSelLine.Location = New System.Drawing.Point(12, 16)
        Me.cbSelLine.Name = "cbSelLine"
        Me.cbSelLine.Size = New System.Drawing.Size(100, 21)
        Me.cbSelLine.TabIndex = 0
        Me.cbSelLine.Text = "Select Line"
        Me.cbSelLine.UseVisualStyleBackColor = True
        '
        'ThickNumUD
        '
        Me.ThickNumUD.Location = New System.Drawing.Point(472, 16)
        Me.ThickNumUD.Maximum = New Decimal(New Integer() {25, 0, 0, 0})
        Me.ThickNumUD.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ThickNumUD.Name = "ThickNumUD"
        Me.ThickNumUD.Size = New System.Drawing.Size(62, 22)
        Me.ThickNumUD.TabIndex = 1
        Me.ThickNumUD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.DataGridView1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(589, 453)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Spalte1, Me.Zuordnung})
        Me.DataGridView1.Location = New System.Drawing.Point(17, 21)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowTemplate.Height = 24
        Me.DataGridView1.Size = New System.Drawing.Size(556, 159)
        Me.DataGridView1.TabIndex = 0
        '
        'Spalte1
        '
        Me.Spalte1.HeaderText = "Feld"
        Me.Spalte1.Name = "Spalte1"
        '
        'Zuordnung
        '
        Me.Zuordnung.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.Zuordnung.HeaderText = "Zuordnung"
        Me.Zuordnung.Name = "Zuordnung"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.lblddLanguage)
        Me.TabPage5.Controls.Add(Me.ddLanguage)
        Me.TabPage5.Controls.Add(Me.tbLanguages)
        Me.TabPage5.Location = New System.Drawing.Point(4, 25)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(589, 453)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'lblddLanguage
        '
        Me.lblddLanguage.AutoSize = True
        Me.lblddLanguage.Location = New System.Drawing.Point(15, 7)
        Me.lblddLanguage.Name = "lblddLanguage"
        Me.lblddLanguage.Size = New System.Drawing.Size(102, 17)
        Me.lblddLanguage.TabIndex = 6
        Me.lblddLanguage.Text = "lblddLanguage"
        '
        'ddLanguage
        '
        Me.ddLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddLanguage.FormattingEnabled = True
        Me.ddLanguage.Location = New System.Drawing.Point(202, 3)
        Me.ddLanguage.Name = "ddLanguage"
        Me.ddLanguage.Size = New System.Drawing.Size(375, 24)
        Me.ddLanguage.TabIndex = 5
        '
        'tbLanguages
        '
        Me.tbLanguages.AcceptsReturn = True
        Me.tbLanguages.AcceptsTab = True
        Me.tbLanguages.Location = New System.Drawing.Point(0, 33)
        Me.tbLanguages.Multiline = True
        Me.tbLanguages.Name = "tbLanguages"
        Me.tbLanguages.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbLanguages.Size = New System.Drawing.Size(577, 232)
        Me.tbLanguages.TabIndex = 0
        Me.tbLanguages.WordWrap = False
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.Label2)
        Me.TabPage6.Controls.Add(Me.EMail1)
        Me.TabPage6.Controls.Add(Me.Label5)
        Me.TabPage6.Controls.Add(Me.cbMailProvider)
        Me.TabPage6.Controls.Add(Me.GroupBox4)
        Me.TabPage6.Controls.Add(Me.gBox5)
        Me.TabPage6.Controls.Add(Me.gbox4)
        Me.TabPage6.Location = New System.Drawing.Point(4, 25)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(589, 453)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 14)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 17)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "E-Mail"
        '
        'EMail1
        '
        Me.EMail1.Location = New System.Drawing.Point(7, 35)
        Me.EMail1.Margin = New System.Windows.Forms.Padding(4)
        Me.EMail1.Name = "EMail1"
        Me.EMail1.Size = New System.Drawing.Size(573, 22)
        Me.EMail1.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 77)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 17)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Provider:"
        '
        'cbMailProvider
        '
        Me.cbMailProvider.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cbMailProvider.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbMailProvider.FormattingEnabled = True
        Me.cbMailProvider.Location = New System.Drawing.Point(95, 74)
        Me.cbMailProvider.Name = "cbMailProvider"
        Me.cbMailProvider.Size = New System.Drawing.Size(487, 24)
        Me.cbMailProvider.TabIndex = 2
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cbautoreplyOnImport)
        Me.GroupBox4.Controls.Add(Me.lblAutoMailImport)
        Me.GroupBox4.Controls.Add(Me.UpDownAutoMailImport)
        Me.GroupBox4.Controls.Add(Me.cbAutoMailImport)
        Me.GroupBox4.Location = New System.Drawing.Point(9, 350)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(573, 97)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        '
        'cbautoreplyOnImport
        '
        Me.cbautoreplyOnImport.AutoSize = True
        Me.cbautoreplyOnImport.Location = New System.Drawing.Point(20, 48)
        Me.cbautoreplyOnImport.Name = "cbautoreplyOnImport"
        Me.cbautoreplyOnImport.Size = New System.Drawing.Size(162, 21)
        Me.cbautoreplyOnImport.TabIndex = 16
        Me.cbautoreplyOnImport.Text = "cbautoreplyOnImport"
        Me.cbautoreplyOnImport.UseVisualStyleBackColor = True
        '
        'lblAutoMailImport
        '
        Me.lblAutoMailImport.AutoSize = True
        Me.lblAutoMailImport.Location = New System.Drawing.Point(424, 21)
        Me.lblAutoMailImport.Name = "lblAutoMailImport"
        Me.lblAutoMailImport.Size = New System.Drawing.Size(57, 17)
        Me.lblAutoMailImport.TabIndex = 15
        Me.lblAutoMailImport.Text = "minutes"
        '
        'UpDownAutoMailImport
        '
        Me.UpDownAutoMailImport.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.UpDownAutoMailImport.Location = New System.Drawing.Point(312, 20)
        Me.UpDownAutoMailImport.Maximum = New Decimal(New Integer() {290, 0, 0, 0})
        Me.UpDownAutoMailImport.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.UpDownAutoMailImport.Name = "UpDownAutoMailImport"
        Me.UpDownAutoMailImport.Size = New System.Drawing.Size(93, 22)
        Me.UpDownAutoMailImport.TabIndex = 14
        Me.UpDownAutoMailImport.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'cbAutoMailImport
        '
        Me.cbAutoMailImport.AutoSize = True
        Me.cbAutoMailImport.Location = New System.Drawing.Point(20, 21)
        Me.cbAutoMailImport.Name = "cbAutoMailImport"
        Me.cbAutoMailImport.Size = New System.Drawing.Size(138, 21)
        Me.cbAutoMailImport.TabIndex = 13
        Me.cbAutoMailImport.Text = "cbAutoMailImport"
        Me.cbAutoMailImport.UseVisualStyleBackColor = True
        '
        'gBox5
        '
        Me.gBox5.Controls.Add(Me.cmbTlsSSLVers)
        Me.gBox5.Controls.Add(Me.btnIMAPTest)
        Me.gBox5.Controls.Add(Me.cbIMAPSSL)
        Me.gBox5.Controls.Add(Me.lblIMAPSSL)
        Me.gBox5.Controls.Add(Me.txtIMAPPort)
        Me.gBox5.Controls.Add(Me.txtMailPwd)
        Me.gBox5.Controls.Add(Me.lblIMAPPort)
        Me.gBox5.Controls.Add(Me.lblMailPasswd)
        Me.gBox5.Controls.Add(Me.txtIMAPHost)
        Me.gBox5.Controls.Add(Me.txtMailUser)
        Me.gBox5.Controls.Add(Me.lblIMAPHost)
        Me.gBox5.Controls.Add(Me.lblMailUser)
        Me.gBox5.Location = New System.Drawing.Point(9, 104)
        Me.gBox5.Name = "gBox5"
        Me.gBox5.Size = New System.Drawing.Size(573, 129)
        Me.gBox5.TabIndex = 1
        Me.gBox5.TabStop = False
        Me.gBox5.Text = "E-Mail-Empfang (IMAP)"
        '
        'cmbTlsSSLVers
        '
        Me.cmbTlsSSLVers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTlsSSLVers.FormattingEnabled = True
        Me.cmbTlsSSLVers.Location = New System.Drawing.Point(153, 92)
        Me.cmbTlsSSLVers.Name = "cmbTlsSSLVers"
        Me.cmbTlsSSLVers.Size = New System.Drawing.Size(139, 24)
        Me.cmbTlsSSLVers.TabIndex = 12
        '
        'btnIMAPTest
        '
        Me.btnIMAPTest.Location = New System.Drawing.Point(313, 85)
        Me.btnIMAPTest.Name = "btnIMAPTest"
        Me.btnIMAPTest.Size = New System.Drawing.Size(251, 38)
        Me.btnIMAPTest.TabIndex = 11
        Me.btnIMAPTest.Text = "btnIMAPTest"
        Me.btnIMAPTest.UseVisualStyleBackColor = True
        '
        'cbIMAPSSL
        '
        Me.cbIMAPSSL.AutoSize = True
        Me.cbIMAPSSL.Location = New System.Drawing.Point(114, 96)
        Me.cbIMAPSSL.Name = "cbIMAPSSL"
        Me.cbIMAPSSL.Size = New System.Drawing.Size(18, 17)
        Me.cbIMAPSSL.TabIndex = 7
        Me.cbIMAPSSL.UseVisualStyleBackColor = True
        '
        'lblIMAPSSL
        '
        Me.lblIMAPSSL.AutoSize = True
        Me.lblIMAPSSL.Location = New System.Drawing.Point(17, 96)
        Me.lblIMAPSSL.Name = "lblIMAPSSL"
        Me.lblIMAPSSL.Size = New System.Drawing.Size(68, 17)
        Me.lblIMAPSSL.TabIndex = 10
        Me.lblIMAPSSL.Text = "SSL/TLS:"
        '
        'txtIMAPPort
        '
        Me.txtIMAPPort.Location = New System.Drawing.Point(458, 25)
        Me.txtIMAPPort.Name = "txtIMAPPort"
        Me.txtIMAPPort.Size = New System.Drawing.Size(106, 22)
        Me.txtIMAPPort.TabIndex = 4
        '
        'txtMailPwd
        '
        Me.txtMailPwd.Location = New System.Drawing.Point(458, 56)
        Me.txtMailPwd.Name = "txtMailPwd"
        Me.txtMailPwd.Size = New System.Drawing.Size(106, 22)
        Me.txtMailPwd.TabIndex = 6
        '
        'lblIMAPPort
        '
        Me.lblIMAPPort.AutoSize = True
        Me.lblIMAPPort.Location = New System.Drawing.Point(367, 28)
        Me.lblIMAPPort.Name = "lblIMAPPort"
        Me.lblIMAPPort.Size = New System.Drawing.Size(38, 17)
        Me.lblIMAPPort.TabIndex = 6
        Me.lblIMAPPort.Text = "Port:"
        '
        'lblMailPasswd
        '
        Me.lblMailPasswd.AutoSize = True
        Me.lblMailPasswd.Location = New System.Drawing.Point(367, 59)
        Me.lblMailPasswd.Name = "lblMailPasswd"
        Me.lblMailPasswd.Size = New System.Drawing.Size(73, 17)
        Me.lblMailPasswd.TabIndex = 8
        Me.lblMailPasswd.Text = "Password:"
        '
        'txtIMAPHost
        '
        Me.txtIMAPHost.Location = New System.Drawing.Point(132, 23)
        Me.txtIMAPHost.Name = "txtIMAPHost"
        Me.txtIMAPHost.Size = New System.Drawing.Size(216, 22)
        Me.txtIMAPHost.TabIndex = 3
        '
        'txtMailUser
        '
        Me.txtMailUser.Location = New System.Drawing.Point(132, 56)
        Me.txtMailUser.Name = "txtMailUser"
        Me.txtMailUser.Size = New System.Drawing.Size(216, 22)
        Me.txtMailUser.TabIndex = 5
        '
        'lblIMAPHost
        '
        Me.lblIMAPHost.AutoSize = True
        Me.lblIMAPHost.Location = New System.Drawing.Point(17, 28)
        Me.lblIMAPHost.Name = "lblIMAPHost"
        Me.lblIMAPHost.Size = New System.Drawing.Size(41, 17)
        Me.lblIMAPHost.TabIndex = 4
        Me.lblIMAPHost.Text = "Host:"
        '
        'lblMailUser
        '
        Me.lblMailUser.AutoSize = True
        Me.lblMailUser.Location = New System.Drawing.Point(17, 59)
        Me.lblMailUser.Name = "lblMailUser"
        Me.lblMailUser.Size = New System.Drawing.Size(42, 17)
        Me.lblMailUser.TabIndex = 6
        Me.lblMailUser.Text = "User:"
        '
        'gbox4
        '
        Me.gbox4.Controls.Add(Me.btnMailTest)
        Me.gbox4.Controls.Add(Me.cbMailSSL)
        Me.gbox4.Controls.Add(Me.lblMailSSL)
        Me.gbox4.Controls.Add(Me.txtMailPort)
        Me.gbox4.Controls.Add(Me.lblMailPort)
        Me.gbox4.Controls.Add(Me.txtMailHost)
        Me.gbox4.Controls.Add(Me.lblMailHost)
        Me.gbox4.Location = New System.Drawing.Point(9, 245)
        Me.gbox4.Name = "gbox4"
        Me.gbox4.Size = New System.Drawing.Size(574, 99)
        Me.gbox4.TabIndex = 0
        Me.gbox4.TabStop = False
        Me.gbox4.Text = "E-Mail-Versand (SMTP)"
        '
        'btnMailTest
        '
        Me.btnMailTest.Location = New System.Drawing.Point(313, 56)
        Me.btnMailTest.Name = "btnMailTest"
        Me.btnMailTest.Size = New System.Drawing.Size(251, 37)
        Me.btnMailTest.TabIndex = 12
        Me.btnMailTest.Text = "btnMailTest"
        Me.btnMailTest.UseVisualStyleBackColor = True
        '
        'cbMailSSL
        '
        Me.cbMailSSL.AutoSize = True
        Me.cbMailSSL.Location = New System.Drawing.Point(114, 66)
        Me.cbMailSSL.Name = "cbMailSSL"
        Me.cbMailSSL.Size = New System.Drawing.Size(18, 17)
        Me.cbMailSSL.TabIndex = 10
        Me.cbMailSSL.UseVisualStyleBackColor = True
        '
        'lblMailSSL
        '
        Me.lblMailSSL.AutoSize = True
        Me.lblMailSSL.Location = New System.Drawing.Point(17, 66)
        Me.lblMailSSL.Name = "lblMailSSL"
        Me.lblMailSSL.Size = New System.Drawing.Size(68, 17)
        Me.lblMailSSL.TabIndex = 4
        Me.lblMailSSL.Text = "SSL/TLS:"
        '
        'txtMailPort
        '
        Me.txtMailPort.Location = New System.Drawing.Point(458, 26)
        Me.txtMailPort.Name = "txtMailPort"
        Me.txtMailPort.Size = New System.Drawing.Size(106, 22)
        Me.txtMailPort.TabIndex = 9
        '
        'lblMailPort
        '
        Me.lblMailPort.AutoSize = True
        Me.lblMailPort.Location = New System.Drawing.Point(367, 29)
        Me.lblMailPort.Name = "lblMailPort"
        Me.lblMailPort.Size = New System.Drawing.Size(38, 17)
        Me.lblMailPort.TabIndex = 2
        Me.lblMailPort.Text = "Port:"
        '
        'txtMailHost
        '
        Me.txtMailHost.Location = New System.Drawing.Point(132, 26)
        Me.txtMailHost.Name = "txtMailHost"
        Me.txtMailHost.Size = New System.Drawing.Size(216, 22)
        Me.txtMailHost.TabIndex = 8
        '
        'lblMailHost
        '
        Me.lblMailHost.AutoSize = True
        Me.lblMailHost.Location = New System.Drawing.Point(17, 29)
        Me.lblMailHost.Name = "lblMailHost"
        Me.lblMailHost.Size = New System.Drawing.Size(41, 17)
        Me.lblMailHost.TabIndex = 0
        Me.lblMailHost.Text = "Host:"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(373, 505)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(240, 38)
        Me.btnOK.TabIndex = 14
        Me.btnOK.Text = "Ok"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'gBox10
        '
        Me.gBox10.Controls.Add(Me.cmbHandy)
        Me.gBox10.Location = New System.Drawing.Point(8, 365)
        Me.gBox10.Name = "gBox10"
        Me.gBox10.Size = New System.Drawing.Size(570, 60)
        Me.gBox10.TabIndex = 15
        Me.gBox10.TabStop = False
        Me.gBox10.Text = "gBox10"
        '
        'cmbHandy
        '
        Me.cmbHandy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHandy.FormattingEnabled = True
        Me.cmbHandy.Location = New System.Drawing.Point(10, 21)
        Me.cmbHandy.Name = "cmbHandy"
        Me.cmbHandy.Size = New System.Drawing.Size(542, 24)
        Me.cmbHandy.TabIndex = 0
        '
        'Properties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(626, 556)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Properties"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Properties"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.gBox8.ResumeLayout(False)
        Me.gBox8.PerformLayout()
        Me.gBox7.ResumeLayout(False)
        Me.gBox7.PerformLayout()
        Me.gBox6.ResumeLayout(False)
        Me.gBox6.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.gBox9.ResumeLayout(False)
        Me.gBox9.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.gbCalibration.ResumeLayout(False)
        Me.gbCalcMeth.ResumeLayout(False)
        Me.GBSpacing.ResumeLayout(False)
        Me.GBSpacing.PerformLayout()
        CType(Me.UDSpacingKorr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDSpacingValueYellow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDSpacingValueRed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb3D.ResumeLayout(False)
        Me.gb3D.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.ThickNumUD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.UpDownAutoMailImport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gBox5.ResumeLayout(False)
        Me.gBox5.PerformLayout()
        Me.gbox4.ResumeLayout(False)
        Me.gbox4.PerformLayout()
        Me.gBox10.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
