<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Grafik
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Grafik))
        Me.PB1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.AnzeigeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RAMeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LAMeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ScToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RAScToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LAScToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MeTrendToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScTrendToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hp = New System.Windows.Forms.HelpProvider()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.PB1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PB1
        '
        Me.PB1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PB1.Location = New System.Drawing.Point(4, 33)
        Me.PB1.Margin = New System.Windows.Forms.Padding(4)
        Me.PB1.Name = "PB1"
        Me.PB1.Size = New System.Drawing.Size(359, 273)
        Me.PB1.TabIndex = 0
        Me.PB1.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.AnzeigeToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(372, 28)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'AnzeigeToolStripMenuItem
        '
        Me.AnzeigeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MeToolStripMenuItem, Me.RAMeToolStripMenuItem, Me.LAMeToolStripMenuItem, Me.ToolStripMenuItem1, Me.ScToolStripMenuItem, Me.RAScToolStripMenuItem, Me.LAScToolStripMenuItem, Me.ToolStripMenuItem2, Me.MeTrendToolStripMenuItem, Me.ScTrendToolStripMenuItem})
        Me.AnzeigeToolStripMenuItem.Name = "AnzeigeToolStripMenuItem"
        Me.AnzeigeToolStripMenuItem.Size = New System.Drawing.Size(110, 24)
        Me.AnzeigeToolStripMenuItem.Text = "2D-Ansichten"
        '
        'MeToolStripMenuItem
        '
        Me.MeToolStripMenuItem.Name = "MeToolStripMenuItem"
        Me.MeToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.MeToolStripMenuItem.Text = "Me"
        '
        'RAMeToolStripMenuItem
        '
        Me.RAMeToolStripMenuItem.Name = "RAMeToolStripMenuItem"
        Me.RAMeToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.RAMeToolStripMenuItem.Text = "RAMe"
        '
        'LAMeToolStripMenuItem
        '
        Me.LAMeToolStripMenuItem.Name = "LAMeToolStripMenuItem"
        Me.LAMeToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.LAMeToolStripMenuItem.Text = "LAMe"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(149, 6)
        '
        'ScToolStripMenuItem
        '
        Me.ScToolStripMenuItem.Name = "ScToolStripMenuItem"
        Me.ScToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.ScToolStripMenuItem.Text = "Sc"
        '
        'RAScToolStripMenuItem
        '
        Me.RAScToolStripMenuItem.Name = "RAScToolStripMenuItem"
        Me.RAScToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.RAScToolStripMenuItem.Text = "RASc"
        '
        'LAScToolStripMenuItem
        '
        Me.LAScToolStripMenuItem.Name = "LAScToolStripMenuItem"
        Me.LAScToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.LAScToolStripMenuItem.Text = "LASc"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(149, 6)
        '
        'MeTrendToolStripMenuItem
        '
        Me.MeTrendToolStripMenuItem.Name = "MeTrendToolStripMenuItem"
        Me.MeTrendToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.MeTrendToolStripMenuItem.Text = "MeTrend"
        '
        'ScTrendToolStripMenuItem
        '
        Me.ScTrendToolStripMenuItem.Name = "ScTrendToolStripMenuItem"
        Me.ScTrendToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.ScTrendToolStripMenuItem.Text = "ScTrend"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrintToolStripMenuItem, Me.ToolStripMenuItem3, Me.CloseToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(44, 24)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.PrintToolStripMenuItem.Text = "Print"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(149, 6)
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'Grafik
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 318)
        Me.Controls.Add(Me.PB1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Grafik"
        Me.Text = "Grafik"
        CType(Me.PB1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PB1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents AnzeigeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RAMeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LAMeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RAScToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LAScToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ScToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MeTrendToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScTrendToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents hp As System.Windows.Forms.HelpProvider
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
