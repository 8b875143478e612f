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
            If msg.Length > 0 Then MsgBox_(mellanoFontMSG, msg, Nothing, MessageBoxButtons.OK, " ", MessageBoxIcon.Information, 0)
        Catch ex As Exception
            WriteLog("ModLANLETRA.readImpMsg" & msgExt & ": " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Module
