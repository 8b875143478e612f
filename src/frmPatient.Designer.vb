<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPatient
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.cmbPats = New System.Windows.Forms.ComboBox()
        Me.btnCan = New System.Windows.Forms.Button()
        Me.optRA = New System.Windows.Forms.RadioButton()
        Me.optLA = New System.Windows.Forms.RadioButton()
        Me.cmbPatsVornamen = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(12, 105)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(277, 38)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "Button1"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'cmbPats
        '
        Me.cmbPats.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPats.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPats.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPats.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPats.FormattingEnabled = True
        Me.cmbPats.Location = New System.Drawing.Point(12, 21)
        Me.cmbPats.Name = "cmbPats"
        Me.cmbPats.Size = New System.Drawing.Size(423, 27)
        Me.cmbPats.Sorted = True
        Me.cmbPats.TabIndex = 0
        '
        'btnCan
        '
        Me.btnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCan.Location = New System.Drawing.Point(327, 105)
        Me.btnCan.Name = "btnCan"
        Me.btnCan.Size = New System.Drawing.Size(108, 38)
        Me.btnCan.TabIndex = 5
        Me.btnCan.Text = "Button1"
        Me.btnCan.UseVisualStyleBackColor = True
        '
        'optRA
        '
        Me.optRA.AutoSize = True
        Me.optRA.Location = New System.Drawing.Point(12, 65)
        Me.optRA.Name = "optRA"
        Me.optRA.Size = New System.Drawing.Size(68, 21)
        Me.optRA.TabIndex = 2
        Me.optRA.TabStop = True
        Me.optRA.Text = "optRA"
        Me.optRA.UseVisualStyleBackColor = True
        '
        'optLA
        '
        Me.optLA.AutoSize = True
        Me.optLA.Location = New System.Drawing.Point(241, 65)
        Me.optLA.Name = "optLA"
        Me.optLA.Size = New System.Drawing.Size(66, 21)
        Me.optLA.TabIndex = 3
        Me.optLA.TabStop = True
        Me.optLA.Text = "optLA"
        Me.optLA.UseVisualStyleBackColor = True
        '
        'cmbPatsVornamen
        '
        Me.cmbPatsVornamen.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPatsVornamen.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPatsVornamen.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPatsVornamen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPatsVornamen.FormattingEnabled = True
        Me.cmbPatsVornamen.Location = New System.Drawing.Point(225, 31)
        Me.cmbPatsVornamen.Name = "cmbPatsVornamen"
        Me.cmbPatsVornamen.Size = New System.Drawing.Size(423, 27)
        Me.cmbPatsVornamen.Sorted = True
        Me.cmbPatsVornamen.TabIndex = 1
        '
        'frmPatient
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCan
        Me.ClientSize = New System.Drawing.Size(447, 155)
        Me.Controls.Add(Me.cmbPatsVornamen)
        Me.Controls.Add(Me.optLA)
        Me.Controls.Add(Me.optRA)
        Me.Controls.Add(Me.btnCan)
        Me.Controls.Add(Me.cmbPats)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPatient"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As Button
    Friend WithEvents cmbPats As ComboBox
    Friend WithEvents btnCan As Button
    Friend WithEvents optRA As RadioButton
    Friend WithEvents optLA As RadioButton
    Friend WithEvents cmbPatsVornamen As ComboBox
End Class
