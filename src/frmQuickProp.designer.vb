<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQuickProp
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MyGroupBox1 = New WindowsApplication1.myGroupBox()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblClickSens = New System.Windows.Forms.Label()
        Me.MyGroupBox1.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyGroupBox1
        '
        Me.MyGroupBox1.Controls.Add(Me.lblClickSens)
        Me.MyGroupBox1.Controls.Add(Me.TrackBar1)
        Me.MyGroupBox1.Controls.Add(Me.btnOK)
        Me.MyGroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyGroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.MyGroupBox1.gpBorderColor = System.Drawing.Color.Black
        Me.MyGroupBox1.Name = "MyGroupBox1"
        Me.MyGroupBox1.Size = New System.Drawing.Size(467, 130)
        Me.MyGroupBox1.TabIndex = 5
        Me.MyGroupBox1.TabStop = False
        Me.MyGroupBox1.Text = "MyGroupBox1"
        '
        'TrackBar1
        '
        Me.TrackBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TrackBar1.Location = New System.Drawing.Point(3, 18)
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(461, 56)
        Me.TrackBar1.TabIndex = 5
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(311, 95)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(153, 32)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblClickSens
        '
        Me.lblClickSens.AutoSize = True
        Me.lblClickSens.Location = New System.Drawing.Point(13, 95)
        Me.lblClickSens.Name = "lblClickSens"
        Me.lblClickSens.Size = New System.Drawing.Size(83, 17)
        Me.lblClickSens.TabIndex = 6
        Me.lblClickSens.Text = "lblClickSens"
        '
        'frmQuickProp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 130)
        Me.Controls.Add(Me.MyGroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmQuickProp"
        Me.Text = "frmQuickProp"
        Me.MyGroupBox1.ResumeLayout(False)
        Me.MyGroupBox1.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MyGroupBox1 As WindowsApplication1.myGroupBox
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblClickSens As System.Windows.Forms.Label
End Class
