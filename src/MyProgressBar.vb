Imports System.Drawing.Drawing2D

''' <summary>
''' The MacuFix timer bar: a ProgressBar that, with GradientDraw, paints its filled part as a
''' gradient from GradientFromColor to GradientToColor. AlignBackColor paints the empty part in
''' the parent's back colour instead of its own.
''' </summary>
Public Class MyProgressBar
    Inherits ProgressBar

    Private mGradientDraw As Boolean = False
    Public GradientFromColor As Color = Color.Green
    Public GradientToColor As Color = Color.Red
    Public AlignBackColor As Boolean = False

    Public Property GradientDraw As Boolean
        Get
            Return mGradientDraw
        End Get
        Set(value As Boolean)
            If value <> mGradientDraw Then
                mGradientDraw = value
                SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, value)
                Invalidate()
            End If
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Not mGradientDraw Then
            MyBase.OnPaint(e)
            Return
        End If
        Try
            Dim backCol As Color = BackColor
            If AlignBackColor AndAlso Not IsNothing(Parent) Then backCol = Parent.BackColor
            Using b As New SolidBrush(backCol)
                e.Graphics.FillRectangle(b, ClientRectangle)
            End Using
            Dim range As Integer = Maximum - Minimum
            If range > 0 And Width > 0 And Height > 0 Then
                Dim w As Integer = CInt(CLng(Width) * (Value - Minimum) / range)
                If w > 0 Then
                    ' The gradient spans the whole bar, so the colour at the tip tells how far it is.
                    Using gb As New LinearGradientBrush(New Rectangle(0, 0, Width, Height), GradientFromColor, GradientToColor, LinearGradientMode.Horizontal)
                        e.Graphics.FillRectangle(gb, 0, 0, w, Height)
                    End Using
                End If
            End If
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        Catch ex As Exception
            WriteLog("MyProgressBar.OnPaint: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Class
