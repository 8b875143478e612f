' Reports whether Caps, Num or Scroll Lock is currently on, taking the key name in any letter
' case.
Partial Public Class frmLogin
    ''' <summary>
    ''' True while the lock key is on: "CAPS", "NUM" or "SCROLL".
    ''' </summary>
    Private Function chkKeysOn(whichKey As String) As Boolean
        Try
            Select Case UCase(whichKey)
                Case "CAPS"
                    Return Control.IsKeyLocked(Keys.CapsLock)
                Case "NUM"
                    Return Control.IsKeyLocked(Keys.NumLock)
                Case "SCROLL"
                    Return Control.IsKeyLocked(Keys.Scroll)
            End Select
        Catch ex As Exception
            WriteLog("frmLogin.chkKeysOn: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        ' Unknown names, and queries that threw and were logged, fall through to False.
        Return False
    End Function
End Class
