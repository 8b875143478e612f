Partial Public Class Form1
    ''' <summary>Opens the list of received exams (*.RSA in the data folder) for import.</summary>
    Sub ImportPatientenMail()
        Try
            Dim frmImp As New ImportPatMess
            frmImp.ShowDialog(Me)
        Catch ex As Exception
            WriteLog("Form1.ImportPatientenMail: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Thread of the automatic mail import: fetches the exams on the window's thread and opens the import
    ''' list when new ones arrived. The marker file AutoMailImportActive is removed at the end.
    ''' </summary>
    Sub getMailAsAKF_autothread()
        Try
            Dim before As Integer = GetSubFiles(MyDocFolder, "*.RSA", 0, True, False).Count(Function(f) Not IsNothing(f))
            Me.Invoke(Sub() GetAKFfromMail(True))
            If GetSubFiles(MyDocFolder, "*.RSA", 0, True, False).Count(Function(f) Not IsNothing(f)) > before Then
                Me.Invoke(Sub() ImportPatientenMail())
            End If
        Catch ex As Exception
            WriteLog("Form1.getMailAsAKF_autothread: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        Finally
            If FileEx(AutoMailImportActive, False) Then Kill_(AutoMailImportActive, 3, True)
        End Try
    End Sub

    ''' <summary>Thread of Timer10sec: checks that the data folder (possibly a network drive) is reachable.</summary>
    Sub thrCheckNetworkDrv()
        Try
            If Not IO.Directory.Exists(MyDocFolder) Then
                WriteLog("Form1.thrCheckNetworkDrv: data folder not reachable: " & MyDocFolder, logmode, 0, 0, True)
                Me.Invoke(Sub() ToolStripStatusLabel1.Text = MyDocFolder & " ?")
            End If
        Catch ex As Exception
            WriteLog("Form1.thrCheckNetworkDrv: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ' Fetch mail (GetAKFfromMail) shows each whole mail here: only its first line is kept, as the status bar sized to
    ' thousands of lines can't be drawn under X (the window then showed the red cross); drawing it took long too.
    Private Sub ToolStripStatusLabel1_TextChanged(sender As Object, e As EventArgs) Handles ToolStripStatusLabel1.TextChanged
        If ToolStripStatusLabel1.Text.Contains(vbLf) Then ToolStripStatusLabel1.Text = Split(ToolStripStatusLabel1.Text, vbLf)(0).TrimEnd(vbCr)
    End Sub
End Class
