Partial Module ModLANLETRA
    ''' <summary>Threads of readImpMsgThread: show the vendor's important message for the licence kind, if any.</summary>
    Public Sub readImpMsgStd()
        readImpMsg("std")
    End Sub

    Public Sub readImpMsgPro()
        readImpMsg("pro")
    End Sub

    Private Sub readImpMsg(ByVal msgExt As String)
        Try
            ' The message box must not keep the program alive at its end.
            Threading.Thread.CurrentThread.IsBackground = True
            Dim msg As String = clsUpdate.ReadImportantMessage(ImportantMsgURL & msgExt)
            ' Shown on the main window's thread: Mono's Windows Forms does not take windows from a second thread.
            Dim main As Form = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
            If msg.Length > 0 AndAlso main IsNot Nothing Then main.BeginInvoke(Sub() MsgBox_(mellanoFontMSG, msg, main, MessageBoxButtons.OK, " ", MessageBoxIcon.Information, 0))
        Catch ex As Exception
            WriteLog("ModLANLETRA.readImpMsg" & msgExt & ": " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Module
