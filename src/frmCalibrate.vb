' Lets the user measure a mouse offset: a square picture box shows a center dot and a grid, and a
' left-click's distance from that dot is stored in MouseCalibX and MouseCalibY. All drawing goes
' through DrawPoint into an off-screen bitmap whose Graphics the Paint handler creates, so Paint
' must run before any resize or click redraw. OK writes the offset to an ini file, closing writes
' the window bounds, and a track bar sets the form's opacity.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class frmCalibrate

    Private mygraphics As Graphics
    Private PicCalBitmap As Bitmap
    ''' <summary>
    ''' Center of the picture box, recomputed by each DrawPoint call; MouseUp measures clicks from
    ''' it.
    ''' </summary>
    Private ReferenzPunkt As New Point()
    Private thickness As Integer = 1
    Private myPen As Pen = New Pen(focol, thickness)
    Private pointd As Integer = 15
    ''' <summary>
    ''' Top-left of the click marker; negative values mean no marker, since DrawPoint draws it only
    ''' when both coordinates are above zero.
    ''' </summary>
    Private P2 As Point
    ''' <summary>
    ''' Form that was active when this form was constructed; used as the owner of the OK message
    ''' box.
    ''' </summary>
    Private MsgBoxO As System.Windows.Forms.Form

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetWinSizePos(Me, "Calibration", "WinSize", "10,10,560,440", False)
        pbCalibration.BackColor = bkcol

        P2.X = -5
        P2.Y = -5

        TrackBar1.Minimum = 10
        TrackBar1.Maximum = 100
        TrackBar1.Value = 90
        TrackBar1.TickFrequency = 10

        Me.Opacity = TrackBar1.Value / 100

        SetLanguage()

        MsgBoxO = Form.ActiveForm
        ToolTip1.AutomaticDelay = ttAutomaticDelay
        ToolTip1.AutoPopDelay = ttAutoPopDelay
    End Sub

    ''' <summary>
    ''' Keeps the picture box square, 120 pixels shorter than the form, and clears the marker
    ''' because old click coordinates no longer fit the new center. Redraws only when visible, as
    ''' mygraphics comes from the Paint handler.
    ''' </summary>
    Public Sub FormResize()
        pbCalibration.Top = 1
        pbCalibration.Left = 1
        pbCalibration.Height = Me.Height - 120
        pbCalibration.Width = pbCalibration.Height
        P2.X = -5
        P2.Y = -5


        btnOk.Top = pbCalibration.Top + pbCalibration.Height + 20
        btnCancel.Top = btnOk.Top
        TrackBar1.Top = btnOk.Top
        If Me.Visible Then
            DrawPoint(pbCalibration)
            pbCalibration.Refresh()
        End If
    End Sub

    Private Sub pbCalibration_MouseHover(sender As Object, e As System.EventArgs) Handles pbCalibration.MouseHover
        If showtooltipps Then
            ToolTip1.Show(St(146), Me)
        End If
    End Sub


    Private Sub pbCalibration_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pbCalibration.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' pointd / 2 is 7.5 under VB division, so the result is rounded into the Integer; cx,
            ' cy is the top-left of the 15-pixel marker centered on the click.
            Dim cx As Integer = e.X - pointd / 2
            Dim cy As Integer = e.Y - pointd / 2
            ' Adding 7.5 back gives the click's distance from the center, with the X sign flipped.
            ' With center 150 and a click at X 150, cx is 142 and the X offset is 0.5, so a click
            ' on the dot gives about zero.
            MouseCalibX = (((cx - ReferenzPunkt.X) + pointd / 2) * -1)
            MouseCalibY = (((cy - ReferenzPunkt.Y) + pointd / 2) * 1) 'hier keine strecke ziehen

            P2.X = cx
            P2.Y = cy
            DrawPoint(pbCalibration)
            pbCalibration.Refresh()
        End If
    End Sub

    Private Sub pbCalibration_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pbCalibration.Paint
        If mygraphics IsNot Nothing Then mygraphics.Dispose()
        mygraphics = pbCalibration.CreateGraphics()
        mygraphics.SmoothingMode = SmoothMode
        If PicCalBitmap IsNot Nothing Then PicCalBitmap.Dispose()
        PicCalBitmap = Nothing
        ' Makes a bitmap compatible with the screen Graphics, then switches mygraphics to draw
        ' into that bitmap, which is copied to the control in one call.
        PicCalBitmap = New Bitmap(pbCalibration.Width, pbCalibration.Height, mygraphics)
        mygraphics.Dispose()
        mygraphics = Graphics.FromImage(PicCalBitmap)
        DrawPoint(pbCalibration)
        If PicCalBitmap IsNot Nothing Then
            e.Graphics.DrawImage(PicCalBitmap, 0, 0)
        End If
    End Sub


    Private Sub btnOk_Click(sender As Object, e As System.EventArgs) Handles btnOk.Click
        Dim Antwort As MsgBoxResult
        ' When the local ini differs from the main one, the user chooses: Yes stores the offset in
        ' the main file and writes an empty local entry; No stores it only locally.
        If localinifile <> iniFile Then
            Antwort = MsgBox_(mellanoFontMSG, St(16) & vbLf & "x: " & MouseCalibX & " / y: " & MouseCalibY & vbLf & St(17), MsgBoxO, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question, 0)
            If Antwort = MsgBoxResult.Yes Then
                WriteToIniFile(iniFile, "System", "MouseCalibration", MouseCalibX & "," & MouseCalibY, 3L, False, "", 0)
                WriteToIniFile(localinifile, "System", "MouseCalibration", "", 3L, True, "", 0)
            Else
                WriteToIniFile(localinifile, "System", "MouseCalibration", MouseCalibX & "," & MouseCalibY, 3L, False, "", 0)
            End If
        Else
            Antwort = MsgBox_(mellanoFontMSG, St(16) & vbLf & "x: " & MouseCalibX & " / y: " & MouseCalibY, MsgBoxO, MessageBoxButtons.OK, " ", MessageBoxIcon.Question, 0)
            WriteToIniFile(localinifile, "System", "MouseCalibration", MouseCalibX & "," & MouseCalibY, 3L, False, "", 0)
        End If
        Me.Close()
    End Sub

    Private Sub frmCalibrate_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Saved under the same section and key that the constructor passes to SetWinSizePos, in
        ' the same four-number form as its default.
        Dim winsizestring As String = Top & "," & Left & "," & Width & "," & Height
        WriteToIniFile(localinifile, "Calibration", "WinSize", winsizestring, 3L, False, "", 0)
    End Sub

    Private Sub frmCalibrate_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        myPen.Dispose()
    End Sub

    Private Sub frmCalibrate_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        FormResize()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
        mygraphics = Nothing
        PicCalBitmap = Nothing
        Me.Close()
    End Sub

    Private Sub TrackBar1_Scroll(sender As Object, e As System.EventArgs) Handles TrackBar1.Scroll
        Me.Opacity = TrackBar1.Value / 100
    End Sub

    Private Sub DrawPoint(ByVal pb As PictureBox)
        Dim d As Integer = 10
        Dim i As Integer = 0
        Dim PenPoint As SolidBrush = New SolidBrush(focol)
        Dim origin As Integer
        Dim centerpoint As Integer = 0

        ' Both coordinates come from the height because FormResize keeps the box square.
        ReferenzPunkt.X = pb.Height / 2
        ReferenzPunkt.Y = ReferenzPunkt.X
        origin = 0
        mygraphics.Clear(bkcol)
        mygraphics.SmoothingMode = SmoothMode
        origin = Int(ReferenzPunkt.X - d / 2)
        mygraphics.DrawEllipse(myPen, origin, origin, d, d)
        mygraphics.FillEllipse(PenPoint, origin, origin, d, d)

        If P2.X > 0 And P2.Y > 0 Then
            mygraphics.DrawEllipse(myPen, P2.X, P2.Y, pointd, pointd)
            mygraphics.FillEllipse(PenPoint, P2.X, P2.Y, pointd, pointd)
        End If


        For i = 0 To AnzFelder + 1
            ' Lines step by AFeldBreite from the center of the dot. With AnzFelder 8 and
            ' AFeldBreite 20, i from 0 to 9 gives offsets -100 to +80; each offset yields one
            ' vertical and one horizontal line.
            centerpoint = (i - 1 - (AnzFelder / 2)) * AFeldBreite + origin + d / 2
            mygraphics.DrawLine(myPen, centerpoint, 0, centerpoint, pb.Height)
            mygraphics.DrawLine(myPen, 0, centerpoint, pb.Width, centerpoint)
        Next
        PenPoint.Dispose()
    End Sub

    Private Sub SetLanguage()
        ' Resume Next keeps one failing text lookup from stopping the remaining captions.
        On Error Resume Next
        Dim s As Integer = 0
        r2lControls(Me)
        btnOk.Text = St(65)
        hp.SetHelpString(btnOk, Sh(65))
        ToolTip1.SetToolTip(btnOk, Sh(65))
        hp.SetShowHelp(btnOk, True)

        btnCancel.Text = St(69)
        hp.SetHelpString(btnCancel, Sh(69))
        ToolTip1.SetToolTip(btnCancel, Sh(69))
        hp.SetShowHelp(btnCancel, True)

        hp.SetHelpString(pbCalibration, Sh(146))
        ToolTip1.SetToolTip(pbCalibration, Sh(146))
        hp.SetShowHelp(pbCalibration, True)

        Me.Text = St(266)
        If showtooltipps = False Then
            ToolTip1.RemoveAll()
        End If
    End Sub

End Class
