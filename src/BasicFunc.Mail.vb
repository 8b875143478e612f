Partial Public Module BasicFunc
    ''' <summary>
    ''' Opens a prepared e-mail in the user's mail program (mailto:). An attachment is passed as the
    ''' "attachment" field, which the common mail programs take up.
    ''' </summary>
    Public Function CreateEmail(ByVal mailTo As String, ByVal subject As String, ByVal body As String, Optional ByVal attachment As String = "", Optional ByVal html As Boolean = False) As Boolean
        Try
            Dim uri As String = "mailto:" & mailTo & "?subject=" & System.Uri.EscapeDataString(subject) & "&body=" & System.Uri.EscapeDataString(body)
            If attachment.Length > 0 Then uri &= "&attachment=" & System.Uri.EscapeDataString(attachment)
            clsUpdate.Execute(uri)
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.CreateEmail: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>True when host answers a ping.</summary>
    Public Function GetPing(ByVal host As String) As Boolean
        Return New clsNetwork.InternetTester().Test(host, 3000)
    End Function

    Public Function IsEmail(ByVal address As String) As Boolean
        Return clsNetwork.IsEmail(address)
    End Function
End Module
