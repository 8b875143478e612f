' Needs the stand-ins of stubs/start.sh (vendor web server, practice mail server).
Public Class NetworkTests
    Private Const MailHost As String = "mail.praxis.example"
    Private Const Practice As String = "praxis@praxis.example"

    <Fact>
    Public Sub ExamMailWithAttachmentArrivesByImap()
        ' A fresh GUID marker lets the poll pick out the mail of this run among older mails in the
        ' same mailbox.
        Dim marker As String = Guid.NewGuid().ToString("N")
        Dim att As String = Path.Combine(Path.GetTempPath(), "20261215_" & Practice & ".akf.RSA")
        File.WriteAllBytes(att, New Byte() {1, 2, 3, 4, 5, 6})
        ' An empty string back from SendMailext counts as a successful send.
        Assert.Equal("", clsNetwork.SendMailext(Practice, Practice, "", "", "Encrypted akf " & marker, "exam", New String() {att},
                                                 MailHost, 25, Practice, "praxis-pw", True, 30000))
        Dim found As String = Nothing
        ' Up to 20 polls, 500 ms apart, give delivery about ten seconds; the loop stops at the
        ' first message containing the marker.
        For i As Integer = 1 To 20
            found = clsNetwork.GetMailextIMAP(MailHost, 993, Practice, "praxis-pw", True, 2, 20000, Nothing, Nothing).FirstOrDefault(Function(m) m.Contains(marker))
            If found IsNot Nothing Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(found)
        Assert.Contains(".akf.RSA", found)
        ' The attachment is checked by its Base64 text, so the fetched message must carry the
        ' encoded body and not only the headers.
        Assert.Contains(Convert.ToBase64String(New Byte() {1, 2, 3, 4, 5, 6}), found)
    End Sub

    <Fact>
    Public Sub ImapWrongPasswordGivesError()
        ' A wrong password is expected to come back as a result whose first entry starts with
        ' "Error", not as an exception.
        Dim r As String() = clsNetwork.GetMailextIMAP(MailHost, 143, Practice, "wrong", True, 1, 20000, Nothing, Nothing)
        Assert.StartsWith("Error", r(0))
    End Sub

    <Fact>
    Public Sub LicenceServerRefusesVoucherAndKey()
        Assert.False(clsUpdate.CheckVoucher("1234-5678", "P", Nothing))
        Dim d As String = ""
        Assert.StartsWith("ERROR", clsNetwork.GetHttpFile(UrlAMDDBSerials & "00" & "11.key", True, d, 10000, ""))
    End Sub

    <Fact>
    Public Sub MissingFileGivesError()
        Dim d As String = ""
        Assert.StartsWith("ERROR", clsNetwork.GetHttpFile(UrlAMDDB & "no-such-file.txt", False, d, 10000, ""))
        ' After a failed fetch the ByRef argument d must still be empty.
        Assert.Equal("", d)
    End Sub

    <Fact>
    Public Sub UploadedPublicKeyIsFetchedForTheReceiver()
        Dim addr As String = Guid.NewGuid().ToString("N") & "@augenarzt.example"
        ' The key file is named after the address, with "@" replaced by "_at_".
        Dim keyFile As String = Path.Combine(Path.GetTempPath(), Replace(addr, "@", "_at_"))
        File.WriteAllText(keyFile, "<RSAKeyValue>" & addr & "</RSAKeyValue>")
        myPubKeyFile = Path.Combine(Path.GetTempPath(), "PubKeys.ini")
        Assert.Equal("ok", clsNetwork.PostHttpFile(uploadURL, keyFile, "POST", False))
        ' The fetched key must equal the uploaded text exactly.
        Assert.Equal("<RSAKeyValue>" & addr & "</RSAKeyValue>", GetPubKey(addr))
    End Sub
End Class
