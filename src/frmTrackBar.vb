' Shows a track bar window that rotates the current scotoma entry. A drag changes the angle stored
' in scotoma_Meta relative to the angle remembered at mouse-down, and the picture box on Form1 is
' then redrawn. The window's top, left and height come from shared fields when it is shown. Its
' bounds are written to the ini file on every close attempt.
Imports System.Windows.Forms

Public Class frmTrackBar
    Public Shared winTop As Integer = 1
    Public Shared winLeft As Integer = 1
    Public Shared winHeight As Integer = 500
    Public merkWinkel As Integer = 0
    Public dWinkel As Integer = 0
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Text = ""
    End Sub
    ''' <summary>
    ''' The window size is saved on every close attempt. The close is cancelled unless the owner
    ''' form is closing, Windows is shutting down or the application is exiting.
    ''' </summary>
    Private Sub frmTrackBar_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Bounds are saved as "top,left,width,height", with top and left first passed through
        ' MussGTInt. Errors are logged, and execution continues with the next statement.
        On Error GoTo ErrorHandler
10:     Dim s As String = MussGTInt(Me.Top, 1, False) & "," & MussGTInt(Me.Left, 1, False) & "," & Me.Width & "," & Me.Height
20:     WriteToIniFile(localinifile, "TrackBar", "WinSize", s, 3, False, "", 0)
30:     If e.CloseReason <> System.Windows.Forms.CloseReason.FormOwnerClosing AndAlso e.CloseReason <> System.Windows.Forms.CloseReason.WindowsShutDown AndAlso e.CloseReason <> System.Windows.Forms.CloseReason.ApplicationExitCall Then
40:         e.Cancel = True
        End If
        Exit Sub
ErrorHandler:        WriteLog("frmTrackBar.FormClosing: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub
    Private Sub frmTrackBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        TrackBar1.Top = 10
        ' The track bar fills the form's height minus 60 pixels, starting 10 pixels from the top.
        TrackBar1.Height = Me.Height - 60
    End Sub

    Private Sub frmTrackBar_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Top = winTop
        Me.Left = winLeft
        Me.Height = winHeight

    End Sub

    Private Sub TrackBar1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBar1.MouseDown
        ' The angle is remembered only when columns 2 and 3 of the current scotoma row sum to more
        ' than 2; otherwise a drag starts from 0.
        merkWinkel = 0
        If scotoma_Meta(scotomaCur_Meta, 2) + scotoma_Meta(scotomaCur_Meta, 3) > 2 Then
            merkWinkel = scotoma_Meta(scotomaCur_Meta, 4)
        End If
    End Sub
    Private Sub TrackBar1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBar1.MouseUp
        ' Resetting the bar to 0 makes every drag relative to the angle remembered at the next
        ' mouse-down.
        TrackBar1.Value = 0
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        ' The drag direction is mirrored when this window sits right of the centre of PicB1. The
        ' value is shifted by 180, wrapped, then shifted back. For example, remembered 170 plus 30
        ' gives 380, 380 mod 360 = 20, and the stored angle is -160. Remembered -170 minus 30
        ' gives -20, plus 360 = 340, and the stored angle is 160.
        On Error GoTo ErrorHandler
10:     If scotoma_Meta(scotomaCur_Meta, 2) + scotoma_Meta(scotomaCur_Meta, 3) > 2 Then

20:         If Me.Left > CInt(Form1.Left + Form1.PicB1.Width / 2) Then
30:             dWinkel = merkWinkel - TrackBar1.Value + 180
            Else
40:             dWinkel = merkWinkel + TrackBar1.Value + 180
            End If
50:         If dWinkel < 0 Then
60:             dWinkel = dWinkel + 360
            Else
70:             dWinkel = dWinkel Mod 360
            End If

80:         dWinkel = dWinkel - 180
90:         scotoma_Meta(scotomaCur_Meta, 4) = dWinkel
100:        Form1.PicB1.Refresh()
        End If
        Exit Sub
ErrorHandler:        WriteLog("frmTrackBar.Scroll: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

    Private Sub TrackBar1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Validated

    End Sub
End Class
