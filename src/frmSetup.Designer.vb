<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btnForward = New System.Windows.Forms.Button()
        Me.hp = New System.Windows.Forms.HelpProvider()
        Me.btnback = New System.Windows.Forms.Button()
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.btnManual = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblHeader
        '
        Me.lblHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHeader.Location = New System.Drawing.Point(13, 13)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(830, 28)
        Me.lblHeader.TabIndex = 0
        Me.lblHeader.Text = "lblHeader"
        '
        'lblText
        '
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblText.Location = New System.Drawing.Point(12, 51)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(830, 280)
        Me.lblText.TabIndex = 1
        Me.lblText.Text = "lblText"
        '
        'btnForward
        '
        Me.btnForward.Location = New System.Drawing.Point(648, 355)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(206, 33)
        Me.btnForward.TabIndex = 2
        Me.btnForward.Text = ">>>"
        Me.btnForward.UseVisualStyleBackColor = True
        '
        'btnback
        '
        Me.btnback.Location = New System.Drawing.Point(12, 355)
        Me.btnback.Name = "btnback"
        Me.btnback.Size = New System.Drawing.Size(206, 33)
        Me.btnback.TabIndex = 3
        Me.btnback.Text = "<<<"
        Me.btnback.UseVisualStyleBackColor = True
        '
        'btnEnd
        '
        Me.btnEnd.Location = New System.Drawing.Point(436, 355)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(206, 33)
        Me.btnEnd.TabIndex = 4
        Me.btnEnd.Text = "btnEnd"
        Me.btnEnd.UseVisualStyleBackColor = True
        '
        'btnManual
        '
        Me.btnManual.Location = New System.Drawing.Point(224, 355)
        Me.btnManual.Name = "btnManual"
        Me.btnManual.Size = New System.Drawing.Size(206, 33)
        Me.btnManual.TabIndex = 5
        Me.btnManual.Text = "btnManual"
        Me.btnManual.UseVisualStyleBackColor = True
        '
        'frmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(882, 414)
        Me.Controls.Add(Me.btnManual)
        Me.Controls.Add(Me.btnEnd)
        Me.Controls.Add(Me.btnback)
        Me.Controls.Add(Me.btnForward)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.lblHeader)
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmSetup"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents btnForward As System.Windows.Forms.Button
    Friend WithEvents hp As System.Windows.Forms.HelpProvider
    Friend WithEvents btnback As System.Windows.Forms.Button
    Friend WithEvents btnEnd As System.Windows.Forms.Button
    Friend WithEvents btnManual As System.Windows.Forms.Button
End Class
