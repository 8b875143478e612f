''' <summary>
''' Opens a notepad on its own STA thread (startNotepadThread): FiNa, when not blank, is the file
''' it shows.
''' </summary>
Public Class ClassStartNotepadThread
    Public FiNa As String = ""
    Public NotePadUse As Integer = 0

    Public Sub startnotepad()
        Try
            Dim np As New frmNotepad
            np.NotepadUse = NotePadUse
            If FiNa.Trim.Length > 0 Then np.npFileName = FiNa
            np.ShowDialog()
            np.Dispose()
        Catch ex As Exception
            WriteLog("ClassStartNotepadThread.startnotepad: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Class
