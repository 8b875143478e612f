<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Grafik3D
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Grafik3D))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerKeyDown = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Save3DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Print3DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Save3DToolStripMenuItem, Me.Print3DToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(153, 74)
        '
        'Save3DToolStripMenuItem
        '
        Me.Save3DToolStripMenuItem.Name = "Save3DToolStripMenuItem"
        Me.Save3DToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.Save3DToolStripMenuItem.Text = "Save3D"
        '
        'Print3DToolStripMenuItem
        '
        Me.Print3DToolStripMenuItem.Name = "Print3DToolStripMenuItem"
        Me.Print3DToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.Print3DToolStripMenuItem.Text = "Print3D"
        '
        'Grafik3D
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(845, 500)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Grafik3D"
        Me.Text = "Grafik3D"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TimerKeyDown As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Save3DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Print3DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
