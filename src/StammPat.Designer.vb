<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StammPat
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StammPat))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.tbEMail = New System.Windows.Forms.MaskedTextBox()
        Me.lblEMail = New System.Windows.Forms.Label()
        Me.cbTitle = New System.Windows.Forms.ComboBox()
        Me.cbSalut = New System.Windows.Forms.ComboBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblSalut = New System.Windows.Forms.Label()
        Me.cbSex = New System.Windows.Forms.ComboBox()
        Me.tbBDay = New System.Windows.Forms.MaskedTextBox()
        Me.lblSex = New System.Windows.Forms.Label()
        Me.lblBDay = New System.Windows.Forms.Label()
        Me.tbNachname = New System.Windows.Forms.TextBox()
        Me.tbVorname = New System.Windows.Forms.TextBox()
        Me.lblPatPreName = New System.Windows.Forms.Label()
        Me.lblPatName = New System.Windows.Forms.Label()
        Me.gb2 = New System.Windows.Forms.GroupBox()
        Me.tbMobile = New System.Windows.Forms.TextBox()
        Me.tbTel = New System.Windows.Forms.TextBox()
        Me.lblMobile = New System.Windows.Forms.Label()
        Me.lblTel = New System.Windows.Forms.Label()
        Me.tbOrt = New System.Windows.Forms.TextBox()
        Me.tbPlz = New System.Windows.Forms.TextBox()
        Me.lblPlzOrt = New System.Windows.Forms.Label()
        Me.tbStrasse = New System.Windows.Forms.TextBox()
        Me.lblStrasse = New System.Windows.Forms.Label()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnNew = New System.Windows.Forms.Button()
        Me.hp = New System.Windows.Forms.HelpProvider()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AktualisierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeletePatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.FindToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WeitersuchenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbHistory = New System.Windows.Forms.GroupBox()
        Me.rtbHistory = New System.Windows.Forms.RichTextBox()
        Me.lblKdNr = New System.Windows.Forms.Label()
        Me.lblKdNrDesc = New System.Windows.Forms.Label()
        Me.cbDeleted = New System.Windows.Forms.CheckBox()
        Me.gb3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gb1.SuspendLayout()
        Me.gb2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.gbHistory.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 111.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnOk, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnRemove, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(463, 495)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(327, 36)
        Me.TableLayoutPanel1.TabIndex = 15
        '
        'btnOk
        '
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOk.Location = New System.Drawing.Point(9, 4)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(89, 28)
        Me.btnOk.TabIndex = 7
        Me.btnOk.Text = "btnOk"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(117, 4)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(89, 28)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "btnCancel"
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(219, 3)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(88, 30)
        Me.btnRemove.TabIndex = 9
        Me.btnRemove.Text = "delete"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'gb1
        '
        Me.gb1.Controls.Add(Me.tbEMail)
        Me.gb1.Controls.Add(Me.lblEMail)
        Me.gb1.Controls.Add(Me.cbTitle)
        Me.gb1.Controls.Add(Me.cbSalut)
        Me.gb1.Controls.Add(Me.lblTitle)
        Me.gb1.Controls.Add(Me.lblSalut)
        Me.gb1.Controls.Add(Me.cbSex)
        Me.gb1.Controls.Add(Me.tbBDay)
        Me.gb1.Controls.Add(Me.lblSex)
        Me.gb1.Controls.Add(Me.lblBDay)
        Me.gb1.Controls.Add(Me.tbNachname)
        Me.gb1.Controls.Add(Me.tbVorname)
        Me.gb1.Controls.Add(Me.lblPatPreName)
        Me.gb1.Controls.Add(Me.lblPatName)
        Me.gb1.Location = New System.Drawing.Point(251, 47)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(540, 210)
        Me.gb1.TabIndex = 17
        Me.gb1.TabStop = False
        '
        'tbEMail
        '
        Me.tbEMail.Location = New System.Drawing.Point(113, 177)
        Me.tbEMail.Name = "tbEMail"
        Me.tbEMail.Size = New System.Drawing.Size(412, 22)
        Me.tbEMail.TabIndex = 19
        '
        'lblEMail
        '
        Me.lblEMail.Location = New System.Drawing.Point(6, 177)
        Me.lblEMail.Name = "lblEMail"
        Me.lblEMail.Size = New System.Drawing.Size(101, 21)
        Me.lblEMail.TabIndex = 18
        Me.lblEMail.Text = "Label1"
        '
        'cbTitle
        '
        Me.cbTitle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTitle.FormattingEnabled = True
        Me.cbTitle.Location = New System.Drawing.Point(360, 15)
        Me.cbTitle.Name = "cbTitle"
        Me.cbTitle.Size = New System.Drawing.Size(165, 24)
        Me.cbTitle.TabIndex = 17
        '
        'cbSalut
        '
        Me.cbSalut.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSalut.FormattingEnabled = True
        Me.cbSalut.Location = New System.Drawing.Point(113, 15)
        Me.cbSalut.Name = "cbSalut"
        Me.cbSalut.Size = New System.Drawing.Size(165, 24)
        Me.cbSalut.TabIndex = 16
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(294, 18)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(101, 21)
        Me.lblTitle.TabIndex = 15
        Me.lblTitle.Text = "Label1"
        '
        'lblSalut
        '
        Me.lblSalut.Location = New System.Drawing.Point(6, 18)
        Me.lblSalut.Name = "lblSalut"
        Me.lblSalut.Size = New System.Drawing.Size(101, 21)
        Me.lblSalut.TabIndex = 14
        Me.lblSalut.Text = "Label1"
        '
        'cbSex
        '
        Me.cbSex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSex.FormattingEnabled = True
        Me.cbSex.Location = New System.Drawing.Point(113, 140)
        Me.cbSex.Name = "cbSex"
        Me.cbSex.Size = New System.Drawing.Size(165, 24)
        Me.cbSex.TabIndex = 3
        '
        'tbBDay
        '
        Me.tbBDay.Location = New System.Drawing.Point(113, 111)
        Me.tbBDay.Name = "tbBDay"
        Me.tbBDay.Size = New System.Drawing.Size(165, 22)
        Me.tbBDay.TabIndex = 2
        '
        'lblSex
        '
        Me.lblSex.Location = New System.Drawing.Point(6, 140)
        Me.lblSex.Name = "lblSex"
        Me.lblSex.Size = New System.Drawing.Size(101, 21)
        Me.lblSex.TabIndex = 13
        Me.lblSex.Text = "Label1"
        '
        'lblBDay
        '
        Me.lblBDay.Location = New System.Drawing.Point(6, 114)
        Me.lblBDay.Name = "lblBDay"
        Me.lblBDay.Size = New System.Drawing.Size(101, 21)
        Me.lblBDay.TabIndex = 12
        Me.lblBDay.Text = "Label1"
        '
        'tbNachname
        '
        Me.tbNachname.Location = New System.Drawing.Point(113, 54)
        Me.tbNachname.Name = "tbNachname"
        Me.tbNachname.Size = New System.Drawing.Size(412, 22)
        Me.tbNachname.TabIndex = 0
        '
        'tbVorname
        '
        Me.tbVorname.Location = New System.Drawing.Point(113, 81)
        Me.tbVorname.Name = "tbVorname"
        Me.tbVorname.Size = New System.Drawing.Size(412, 22)
        Me.tbVorname.TabIndex = 1
        '
        'lblPatPreName
        '
        Me.lblPatPreName.Location = New System.Drawing.Point(6, 84)
        Me.lblPatPreName.Name = "lblPatPreName"
        Me.lblPatPreName.Size = New System.Drawing.Size(101, 21)
        Me.lblPatPreName.TabIndex = 11
        Me.lblPatPreName.Text = "Label1"
        '
        'lblPatName
        '
        Me.lblPatName.Location = New System.Drawing.Point(6, 57)
        Me.lblPatName.Name = "lblPatName"
        Me.lblPatName.Size = New System.Drawing.Size(101, 21)
        Me.lblPatName.TabIndex = 10
        Me.lblPatName.Text = "Label1"
        '
        'gb2
        '
        Me.gb2.Controls.Add(Me.tbMobile)
        Me.gb2.Controls.Add(Me.tbTel)
        Me.gb2.Controls.Add(Me.lblMobile)
        Me.gb2.Controls.Add(Me.lblTel)
        Me.gb2.Controls.Add(Me.tbOrt)
        Me.gb2.Controls.Add(Me.tbPlz)
        Me.gb2.Controls.Add(Me.lblPlzOrt)
        Me.gb2.Controls.Add(Me.tbStrasse)
        Me.gb2.Controls.Add(Me.lblStrasse)
        Me.gb2.Location = New System.Drawing.Point(250, 263)
        Me.gb2.Name = "gb2"
        Me.gb2.Size = New System.Drawing.Size(540, 159)
        Me.gb2.TabIndex = 16
        Me.gb2.TabStop = False
        '
        'tbMobile
        '
        Me.tbMobile.Location = New System.Drawing.Point(113, 114)
        Me.tbMobile.Name = "tbMobile"
        Me.tbMobile.Size = New System.Drawing.Size(412, 22)
        Me.tbMobile.TabIndex = 19
        '
        'tbTel
        '
        Me.tbTel.Location = New System.Drawing.Point(113, 82)
        Me.tbTel.Name = "tbTel"
        Me.tbTel.Size = New System.Drawing.Size(412, 22)
        Me.tbTel.TabIndex = 18
        '
        'lblMobile
        '
        Me.lblMobile.Location = New System.Drawing.Point(7, 117)
        Me.lblMobile.Name = "lblMobile"
        Me.lblMobile.Size = New System.Drawing.Size(101, 21)
        Me.lblMobile.TabIndex = 17
        Me.lblMobile.Text = "Label1"
        '
        'lblTel
        '
        Me.lblTel.Location = New System.Drawing.Point(7, 85)
        Me.lblTel.Name = "lblTel"
        Me.lblTel.Size = New System.Drawing.Size(101, 21)
        Me.lblTel.TabIndex = 16
        Me.lblTel.Text = "lblTel"
        '
        'tbOrt
        '
        Me.tbOrt.Location = New System.Drawing.Point(218, 47)
        Me.tbOrt.Name = "tbOrt"
        Me.tbOrt.Size = New System.Drawing.Size(307, 22)
        Me.tbOrt.TabIndex = 6
        '
        'tbPlz
        '
        Me.tbPlz.Location = New System.Drawing.Point(113, 47)
        Me.tbPlz.Name = "tbPlz"
        Me.tbPlz.Size = New System.Drawing.Size(90, 22)
        Me.tbPlz.TabIndex = 5
        '
        'lblPlzOrt
        '
        Me.lblPlzOrt.Location = New System.Drawing.Point(6, 50)
        Me.lblPlzOrt.Name = "lblPlzOrt"
        Me.lblPlzOrt.Size = New System.Drawing.Size(101, 21)
        Me.lblPlzOrt.TabIndex = 15
        Me.lblPlzOrt.Text = "lblPlzOrt"
        '
        'tbStrasse
        '
        Me.tbStrasse.Location = New System.Drawing.Point(113, 15)
        Me.tbStrasse.Name = "tbStrasse"
        Me.tbStrasse.Size = New System.Drawing.Size(412, 22)
        Me.tbStrasse.TabIndex = 4
        '
        'lblStrasse
        '
        Me.lblStrasse.Location = New System.Drawing.Point(6, 18)
        Me.lblStrasse.Name = "lblStrasse"
        Me.lblStrasse.Size = New System.Drawing.Size(101, 21)
        Me.lblStrasse.TabIndex = 14
        Me.lblStrasse.Text = "lblStrasse"
        '
        'TreeView1
        '
        Me.TreeView1.ImageIndex = 0
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Location = New System.Drawing.Point(12, 12)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedImageIndex = 0
        Me.TreeView1.Size = New System.Drawing.Size(218, 485)
        Me.TreeView1.TabIndex = 9
        '
        'ImageList1
        '
        Me.ImageList1.Images.AddRange(New System.Drawing.Image() {CType(resources.GetObject("ImageList1.Image0"), System.Drawing.Image), CType(resources.GetObject("ImageList1.Image1"), System.Drawing.Image)})
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "nusrmgr_cpl_Ico14_ico_Ico1.ico")
        Me.ImageList1.Images.SetKeyName(1, "keymgr_dll_Ico7_ico_Ico1.ico")
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(250, 499)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(85, 32)
        Me.btnNew.TabIndex = 18
        Me.btnNew.Text = "new"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AktualisierenToolStripMenuItem, Me.ToolStripMenuItem1, Me.SaveToolStripMenuItem, Me.DeletePatToolStripMenuItem, Me.ToolStripMenuItem2, Me.FindToolStripMenuItem, Me.WeitersuchenToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(189, 136)
        '
        'AktualisierenToolStripMenuItem
        '
        Me.AktualisierenToolStripMenuItem.Name = "AktualisierenToolStripMenuItem"
        Me.AktualisierenToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.AktualisierenToolStripMenuItem.Size = New System.Drawing.Size(188, 24)
        Me.AktualisierenToolStripMenuItem.Text = "Aktualisieren"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(185, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(188, 24)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'DeletePatToolStripMenuItem
        '
        Me.DeletePatToolStripMenuItem.Name = "DeletePatToolStripMenuItem"
        Me.DeletePatToolStripMenuItem.Size = New System.Drawing.Size(188, 24)
        Me.DeletePatToolStripMenuItem.Text = "DeletePat"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(185, 6)
        '
        'FindToolStripMenuItem
        '
        Me.FindToolStripMenuItem.Name = "FindToolStripMenuItem"
        Me.FindToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.FindToolStripMenuItem.Size = New System.Drawing.Size(188, 24)
        Me.FindToolStripMenuItem.Text = "find"
        '
        'WeitersuchenToolStripMenuItem
        '
        Me.WeitersuchenToolStripMenuItem.Name = "WeitersuchenToolStripMenuItem"
        Me.WeitersuchenToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.WeitersuchenToolStripMenuItem.Size = New System.Drawing.Size(188, 24)
        Me.WeitersuchenToolStripMenuItem.Text = "weitersuchen"
        '
        'gbHistory
        '
        Me.gbHistory.Controls.Add(Me.rtbHistory)
        Me.gbHistory.Location = New System.Drawing.Point(797, 12)
        Me.gbHistory.Name = "gbHistory"
        Me.gbHistory.Size = New System.Drawing.Size(458, 489)
        Me.gbHistory.TabIndex = 21
        Me.gbHistory.TabStop = False
        Me.gbHistory.Text = "gbHistory"
        '
        'rtbHistory
        '
        Me.rtbHistory.Location = New System.Drawing.Point(7, 21)
        Me.rtbHistory.Name = "rtbHistory"
        Me.rtbHistory.Size = New System.Drawing.Size(445, 462)
        Me.rtbHistory.TabIndex = 20
        Me.rtbHistory.Text = ""
        '
        'lblKdNr
        '
        Me.lblKdNr.Location = New System.Drawing.Point(361, 23)
        Me.lblKdNr.Name = "lblKdNr"
        Me.lblKdNr.Size = New System.Drawing.Size(101, 21)
        Me.lblKdNr.TabIndex = 22
        Me.lblKdNr.Text = "lblKdNr"
        '
        'lblKdNrDesc
        '
        Me.lblKdNrDesc.Location = New System.Drawing.Point(257, 23)
        Me.lblKdNrDesc.Name = "lblKdNrDesc"
        Me.lblKdNrDesc.Size = New System.Drawing.Size(101, 21)
        Me.lblKdNrDesc.TabIndex = 23
        Me.lblKdNrDesc.Text = "lblKdNrDesc"
        '
        'cbDeleted
        '
        Me.cbDeleted.AutoSize = True
        Me.cbDeleted.Location = New System.Drawing.Point(377, 410)
        Me.cbDeleted.Name = "cbDeleted"
        Me.cbDeleted.Size = New System.Drawing.Size(94, 21)
        Me.cbDeleted.TabIndex = 24
        Me.cbDeleted.Text = "cbDeleted"
        Me.cbDeleted.UseVisualStyleBackColor = True
        Me.cbDeleted.Visible = False
        '
        'gb3
        '
        Me.gb3.Location = New System.Drawing.Point(250, 438)
        Me.gb3.Name = "gb3"
        Me.gb3.Size = New System.Drawing.Size(540, 45)
        Me.gb3.TabIndex = 25
        Me.gb3.TabStop = False
        '
        'StammPat
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(1268, 542)
        Me.Controls.Add(Me.gb3)
        Me.Controls.Add(Me.cbDeleted)
        Me.Controls.Add(Me.lblKdNrDesc)
        Me.Controls.Add(Me.lblKdNr)
        Me.Controls.Add(Me.gbHistory)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.gb2)
        Me.Controls.Add(Me.gb1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StammPat"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "StammPat"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gb1.ResumeLayout(False)
        Me.gb1.PerformLayout()
        Me.gb2.ResumeLayout(False)
        Me.gb2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.gbHistory.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblPatName As System.Windows.Forms.Label
    Friend WithEvents lblPatPreName As System.Windows.Forms.Label
    Friend WithEvents tbNachname As System.Windows.Forms.TextBox
    Friend WithEvents tbVorname As System.Windows.Forms.TextBox
    Friend WithEvents lblSex As System.Windows.Forms.Label
    Friend WithEvents lblBDay As System.Windows.Forms.Label
    Friend WithEvents tbBDay As System.Windows.Forms.MaskedTextBox
    Friend WithEvents cbSex As System.Windows.Forms.ComboBox
    Friend WithEvents gb2 As System.Windows.Forms.GroupBox
    Friend WithEvents tbOrt As System.Windows.Forms.TextBox
    Friend WithEvents tbPlz As System.Windows.Forms.TextBox
    Friend WithEvents lblPlzOrt As System.Windows.Forms.Label
    Friend WithEvents tbStrasse As System.Windows.Forms.TextBox
    Friend WithEvents lblStrasse As System.Windows.Forms.Label
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents cbTitle As System.Windows.Forms.ComboBox
    Friend WithEvents cbSalut As System.Windows.Forms.ComboBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblSalut As System.Windows.Forms.Label
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents hp As System.Windows.Forms.HelpProvider
    Friend WithEvents tbEMail As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblEMail As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AktualisierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gbHistory As System.Windows.Forms.GroupBox
    Friend WithEvents rtbHistory As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WeitersuchenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblKdNr As System.Windows.Forms.Label
    Friend WithEvents DeletePatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblKdNrDesc As System.Windows.Forms.Label
    Friend WithEvents cbDeleted As System.Windows.Forms.CheckBox
    Friend WithEvents tbMobile As System.Windows.Forms.TextBox
    Friend WithEvents tbTel As System.Windows.Forms.TextBox
    Friend WithEvents lblMobile As System.Windows.Forms.Label
    Friend WithEvents lblTel As System.Windows.Forms.Label
    Friend WithEvents gb3 As System.Windows.Forms.GroupBox
End Class
