''' <summary>
''' A small popup that sets click sensitivity with a 0–100 slider and sits just above the mouse
''' pointer, plus a group box that paints its own coloured double border. Moving the slider calls
''' setMouseSpeed at once as a preview. OK stores the value as a 0–1 fraction in ClickSensitivity,
''' writes it to the local ini file and closes. Closing by any route applies the speed from
''' ClickSensitivity again, so a preview that was not confirmed is undone.
''' </summary>
Public Class frmQuickProp

    Sub New()
        InitializeComponent()

        SetLanguage()


        TrackBar1.Minimum = 0
        TrackBar1.Maximum = 100
        TrackBar1.TickFrequency = 10

        ' ClickSensitivity is a fraction, so 0.35 becomes 35 on the slider.
        TrackBar1.Value = ClickSensitivity * 100
        ' Value is already 0 after Minimum is set, so assigning 0 raises no ValueChanged; the
        ' handler is called directly to fill the label and apply the speed.
        If TrackBar1.Value = 0 Then TrackBar1_ValueChanged(TrackBar1, EventArgs.Empty)

    End Sub
    Private Sub frmQuickProp_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Uses the stored value, not the slider, so 0.5 gives 50 / 5 = 10.
        setMouseSpeed(ClickSensitivity * 100 / 5)
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ClickSensitivity = TrackBar1.Value / 100
        WriteToIniFile(localinifile, "System", "ClickSensitivity", ClickSensitivity * 100, 3, False, "", 0)
        setMouseSpeed(ClickSensitivity * 100 / 5)

        Close()

    End Sub
    Private Sub SetLanguage()

        Me.btnOK.Text = St(65)
        btnOK.Font = app4eyesFont

        Me.ToolTip1.SetToolTip(Me.TrackBar1, Sh(149))

        Me.MyGroupBox1.Text = St(126)
        MyGroupBox1.Font = app4eyesFontBold
        MyGroupBox1.gpBorderColor = Color.Orange

        Me.lblClickSens.Font = app4eyesFontBold
        Me.lblClickSens.Text = ""


        ' Besides mirroring the layout, this gives each top-level control the regular font,
        ' replacing the bold fonts set above.
        If right2left Then

            Me.RightToLeft = Windows.Forms.RightToLeft.Yes

            For Each ctl As Control In Me.Controls
                ctl.RightToLeft = Windows.Forms.RightToLeft.Yes
                ctl.Font = app4eyesFont
            Next
        End If

    End Sub
    Private Sub frmQuickProp_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Running the Shown logic here moves the form back to the pointer each time it is
        ' activated again.
        frmQuickProp_Shown(sender, e)
    End Sub
    Private Sub frmQuickProp_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        Dim MousePos As Point = Control.MousePosition

        ' The form's bottom edge lands on the pointer, centred horizontally on it.
        Me.Top = MousePos.Y - Me.Height

        Me.Left = MousePos.X - CInt(Me.Width / 2)

        Me.TopMost = True

    End Sub
    Private Sub TrackBar1_ValueChanged(sender As Object, e As System.EventArgs) Handles TrackBar1.ValueChanged

        Me.lblClickSens.Text = St(126) & DelimDP & TrackBar1.Value & " %"

        ' Dividing by 5 maps 0–100 onto 0–20, so 35 gives 7.
        setMouseSpeed(TrackBar1.Value / 5)

    End Sub

End Class

Public Class myGroupBox
    Inherits GroupBox

    Private borderColor As Color = System.Drawing.Color.Black

    Public Sub New()
    End Sub

    Public Property gpBorderColor() As Color
        Get
            Return borderColor
        End Get
        Set(ByVal value As Color)
            borderColor = value

        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim tSize As Size = TextRenderer.MeasureText(Me.Text, Me.Font)
        Dim borderRect As Rectangle = Me.ClientRectangle
        ' The border starts half a caption height down, so the caption sits across the top line.
        borderRect.Y = borderRect.Y + (tSize.Height / 2)
        borderRect.Height = borderRect.Height - (tSize.Height / 2)
        ControlPaint.DrawBorder(e.Graphics, borderRect, borderColor, ButtonBorderStyle.Solid)
        ' A second rectangle inset by one pixel on each side makes the border two pixels thick.
        borderRect.Y = borderRect.Y + 1
        borderRect.Height = borderRect.Height - 2
        borderRect.X = borderRect.X + 1
        borderRect.Width = borderRect.Width - 2
        ControlPaint.DrawBorder(e.Graphics, borderRect, borderColor, ButtonBorderStyle.Solid)
        Dim textRect As Rectangle = Me.ClientRectangle
        textRect.X = textRect.X + 6
        textRect.Width = tSize.Width
        textRect.Height = tSize.Height
        ' The background fill hides the border behind the caption, which starts 6 pixels from the
        ' left.
        Using backBrush As New SolidBrush(Me.BackColor)
            e.Graphics.FillRectangle(backBrush, textRect)
        End Using
        Using foreBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(Me.Text, Me.Font, foreBrush, textRect)
        End Using
    End Sub

End Class
