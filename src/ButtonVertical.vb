''' <summary>
''' The program-mode tab button: a Button that draws VerticalText turned by TextRotateAngle
''' (270 reads bottom-up) in TextFont and TextColor, centred.
''' </summary>
Public Class ButtonVertical
    Inherits Button

    ''' <summary>
    ''' The default of 270 degrees turns the text a quarter turn so that it reads bottom-up. Each
    ''' setter below calls Invalidate, so any change repaints the button at once.
    ''' </summary>
    Private mTextRotateAngle As Single = 270
    Private mVerticalText As String = ""
    Private mTextColor As Brush = Brushes.Black
    ''' <summary>
    ''' Nothing here makes TextFont fall back to the button's own Font, so a Font set later on the
    ''' button still applies.
    ''' </summary>
    Private mTextFont As Font = Nothing

    Public Property TextRotateAngle As Single
        Get
            Return mTextRotateAngle
        End Get
        Set(value As Single)
            mTextRotateAngle = value
            Invalidate()
        End Set
    End Property

    Public Property VerticalText As String
        Get
            Return mVerticalText
        End Get
        Set(value As String)
            mVerticalText = value
            Invalidate()
        End Set
    End Property

    Public Property TextColor As Brush
        Get
            Return mTextColor
        End Get
        Set(value As Brush)
            mTextColor = value
            Invalidate()
        End Set
    End Property

    Public Property TextFont As Font
        Get
            If IsNothing(mTextFont) Then Return Font
            Return mTextFont
        End Get
        Set(value As Font)
            mTextFont = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
        MyBase.OnPaint(pevent)
        Try
            ' Empty text leaves only the normal button drawing done by MyBase.OnPaint.
            If String.IsNullOrEmpty(mVerticalText) Then Return
            Dim g As Graphics = pevent.Graphics
            ' The saved state is restored after drawing, so later painting on the same Graphics is
            ' not turned.
            Dim state As Drawing2D.GraphicsState = g.Save()
            ' The origin moves to the centre so the rotation turns around the middle. For a 30x120
            ' button that is 15,60, and centred drawing at 0,0 then centres the text there.
            g.TranslateTransform(Width / 2.0F, Height / 2.0F)
            g.RotateTransform(mTextRotateAngle)
            Using sf As New StringFormat()
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                g.DrawString(mVerticalText, TextFont, mTextColor, 0, 0, sf)
            End Using
            g.Restore(state)
        Catch ex As Exception
            ' A paint error is logged instead of being thrown out of the paint handler.
            WriteLog("ButtonVertical.OnPaint: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Class
