<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmReports
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReports))
        Me.btnExec = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.mBx1 = New System.Windows.Forms.MaskedTextBox()
        Me.LView1 = New System.Windows.Forms.ListView()
        Me.hp = New System.Windows.Forms.HelpProvider()
        Me.tt1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.btnMail = New System.Windows.Forms.Button()
        Me.btnNotepad = New System.Windows.Forms.Button()
        Me.rtb1 = New System.Windows.Forms.RichTextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AlleMarkierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarkierungenUmkehrenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleMitMailMarkierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnExec
        '
        Me.btnExec.Location = New System.Drawing.Point(816, 110)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(231, 43)
        Me.btnExec.TabIndex = 0
        Me.btnExec.Text = "btnExec"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(815, 442)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(230, 36)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(815, 181)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(230, 40)
        Me.btnPrint.TabIndex = 2
        Me.btnPrint.Text = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'mBx1
        '
        Me.mBx1.Font = New System.Drawing.Font("Arial Narrow", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mBx1.Location = New System.Drawing.Point(818, 40)
        Me.mBx1.Mask = "00/00/0000"
        Me.mBx1.Name = "mBx1"
        Me.mBx1.Size = New System.Drawing.Size(229, 28)
        Me.mBx1.TabIndex = 4
        Me.mBx1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.mBx1.ValidatingType = GetType(Date)
        '
        'LView1
        '
        Me.LView1.CheckBoxes = True
        Me.LView1.FullRowSelect = True
        Me.LView1.GridLines = True
        Me.LView1.Location = New System.Drawing.Point(12, 12)
        Me.LView1.Name = "LView1"
        Me.LView1.Size = New System.Drawing.Size(788, 465)
        Me.LView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.LView1.TabIndex = 5
        Me.LView1.UseCompatibleStateImageBehavior = False
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.CustomFormat = "ddd. dd.MM.yyyy"
        Me.DateTimePicker1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker1.Location = New System.Drawing.Point(816, 12)
        Me.DateTimePicker1.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(230, 28)
        Me.DateTimePicker1.TabIndex = 6
        '
        'btnMail
        '
        Me.btnMail.Location = New System.Drawing.Point(815, 248)
        Me.btnMail.Name = "btnMail"
        Me.btnMail.Size = New System.Drawing.Size(230, 40)
        Me.btnMail.TabIndex = 7
        Me.btnMail.Text = "btnMail"
        Me.btnMail.UseVisualStyleBackColor = True
        '
        'btnNotepad
        '
        Me.btnNotepad.Location = New System.Drawing.Point(815, 315)
        Me.btnNotepad.Name = "btnNotepad"
        Me.btnNotepad.Size = New System.Drawing.Size(230, 40)
        Me.btnNotepad.TabIndex = 8
        Me.btnNotepad.Text = "btnNotepad"
        Me.btnNotepad.UseVisualStyleBackColor = True
        '
        'rtb1
        '
        Me.rtb1.Location = New System.Drawing.Point(822, 380)
        Me.rtb1.Name = "rtb1"
        Me.rtb1.Size = New System.Drawing.Size(61, 38)
        Me.rtb1.TabIndex = 9
        Me.rtb1.Text = ""
        Me.rtb1.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AlleMarkierenToolStripMenuItem, Me.MarkierungenUmkehrenToolStripMenuItem, Me.AlleMitMailMarkierenToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(239, 76)
        '
        'AlleMarkierenToolStripMenuItem
        '
        Me.AlleMarkierenToolStripMenuItem.Name = "AlleMarkierenToolStripMenuItem"
        Me.AlleMarkierenToolStripMenuItem.Size = New System.Drawing.Size(238, 24)
        Me.AlleMarkierenToolStripMenuItem.Text = "Alle markieren"
        '
        'MarkierungenUmkehrenToolStripMenuItem
        '
        Me.MarkierungenUmkehrenToolStripMenuItem.Name = "MarkierungenUmkehrenToolStripMenuItem"
        Me.MarkierungenUmkehrenToolStripMenuItem.Size = New System.Drawing.Size(238, 24)
        Me.MarkierungenUmkehrenToolStripMenuItem.Text = "Markierungen umkehren"
        '
        'AlleMitMailMarkierenToolStripMenuItem
        '
        Me.AlleMitMailMarkierenToolStripMenuItem.Name = "AlleMitMailMarkierenToolStripMenuItem"
        Me.AlleMitMailMarkierenToolStripMenuItem.Size = New System.Drawing.Size(238, 24)
        Me.AlleMitMailMarkierenToolStripMenuItem.Text = "alle mit Mail markieren"
        '
        'frmReports
        '
        Me.AcceptButton = Me.btnExec
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1058, 489)
        Me.Controls.Add(Me.rtb1)
        Me.Controls.Add(Me.btnNotepad)
        Me.Controls.Add(Me.btnMail)
        Me.Controls.Add(Me.DateTimePicker1)
        Me.Controls.Add(Me.LView1)
        Me.Controls.Add(Me.mBx1)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnExec)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmReports"
        Me.Opacity = 0.8R
        Me.Text = "frmReports"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnExec As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnPrint As Button
    Friend WithEvents mBx1 As MaskedTextBox
    Friend WithEvents LView1 As ListView
    Friend WithEvents hp As HelpProvider
    Friend WithEvents tt1 As ToolTip
    Friend WithEvents DateTimePicker1 As DateTimePicker
    Friend WithEvents btnMail As Button
    Friend WithEvents btnNotepad As Button
    Friend WithEvents rtb1 As RichTextBox
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents AlleMarkierenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MarkierungenUmkehrenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AlleMitMailMarkierenToolStripMenuItem As ToolStripMenuItem
End Class
