Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class clsNetwork
    ' Set by the ping tests (InternetTester); read by IsInetAvail and IsConnectionAvailable.
    Public Shared InetAvail As Boolean = False

    ' The IMAP session opened by IMAPLogin and used by SendIMAPCmd.
    Private Shared imapClient As TcpClient
    Private Shared imapStream As Stream
    ' The last literal ({n} octets) received by SendIMAPCmd, e.g. a fetched message.
    Private Shared imapLiteral As String = ""

    ' Streams held open by fileLock, so other stations cannot write the file.
    Private Shared lockedFiles As New Dictionary(Of String, FileStream)(StringComparer.OrdinalIgnoreCase)

#Region "HTTP"
    ''' <summary>
    ''' Fetches url, stores it in saveAs (or in the temp folder under the remote file name) and returns
    ''' the local path; the text goes into content. On failure it returns "ERROR: " and the reason, and
    ''' content is empty.
    ''' </summary>
    Public Shared Function GetHttpFile(ByVal url As String, ByVal noCache As Boolean, ByRef content As String, ByVal timeout As Integer, ByVal saveAs As String) As String
        BasicFunc.WriteLog("Do clsNetwork.GetHttpFile: " & url, 1100, 0, 0, True)
        Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            req.Timeout = timeout
            req.ReadWriteTimeout = timeout
            If noCache Then req.CachePolicy = New Cache.HttpRequestCachePolicy(Cache.HttpRequestCacheLevel.NoCacheNoStore)
            Dim data() As Byte
            Using resp As WebResponse = req.GetResponse(), rs As Stream = resp.GetResponseStream(), ms As New MemoryStream()
                rs.CopyTo(ms)
                data = ms.ToArray()
            End Using
            If saveAs.Length = 0 Then
                Dim name As String = Path.GetFileName(New Uri(url).LocalPath)
                If name.Length = 0 Then name = New Uri(url).Host
                saveAs = Path.Combine(BasicFunc.TempDir, name)
            End If
            File.WriteAllBytes(saveAs, data)
            content = Encoding.UTF8.GetString(data)
            Return saveAs
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.GetHttpFile: " & url & vbNewLine & ex.Message, 900, 0, 0, True)
            content = ""
            Return "ERROR: " & ex.Message
        End Try
    End Function

    ''' <summary>Posts form data; strRet gets the reply. True when the server answered.</summary>
    Public Shared Function httpPost(ByVal url As String, ByVal postData As String, ByRef strRet As String) As Boolean
        BasicFunc.WriteLog("Do clsNetwork.httpPost: " & url, 1100, 0, 0, True)
        Try
            Using wc As New WebClient()
                wc.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
                strRet = wc.UploadString(url, "POST", postData)
            End Using
            Return True
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.httpPost: " & url & vbNewLine & ex.Message, 900, 0, 0, True)
            strRet = "ERROR: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uploads a file as multipart form field "file" and returns the reply; a failure returns a text
    ''' containing "false". Asynchronous uploads return "" at once.
    ''' </summary>
    Public Shared Function PostHttpFile(ByVal url As String, ByVal fileName As String, ByVal method As String, ByVal asynchron As Boolean) As String
        BasicFunc.WriteLog("Do clsNetwork.PostHttpFile: " & url & " " & fileName, 1100, 0, 0, True)
        If asynchron Then
            Dim thr As New Threading.Thread(Sub() PostHttpFile(url, fileName, method, False))
            thr.IsBackground = True
            thr.Start()
            Return ""
        End If
        Try
            Using wc As New WebClient()
                Return Encoding.UTF8.GetString(wc.UploadFile(url, method, fileName))
            End Using
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.PostHttpFile: " & url & vbNewLine & ex.Message, logmode, 0, 0, True)
            Return "false: " & ex.Message
        End Try
    End Function

    ''' <summary>Downloads url to target; returns target, or "" when the download failed.</summary>
    Public Shared Function DownloadFile(ByVal url As String, ByVal target As String) As String
        BasicFunc.WriteLog("Do clsNetwork.DownloadFile: " & url, 1100, 0, 0, True)
        Try
            ' On a worker thread, given up after the usual 100 s: under Mono a request from the window's timer
            ' was seen to wait for ever, and with it the window.
            Dim wc As New WebClient()
            If Not Task.Run(Sub() wc.DownloadFile(url, target)).Wait(100000) Then
                wc.CancelAsync()
                Throw New WebException("timeout", WebExceptionStatus.Timeout)
            End If
            wc.Dispose()
            Return target
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.DownloadFile: " & url & vbNewLine & ex.Message, 900, 0, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>Size of the remote file in bytes (HEAD request); 0 when unknown.</summary>
    Public Shared Function GetINetFileSize(ByVal url As String) As Long
        Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            req.Method = "HEAD"
            Using resp As WebResponse = req.GetResponse()
                Return Math.Max(resp.ContentLength, 0)
            End Using
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.GetINetFileSize: " & url & vbNewLine & ex.Message, 900, 0, 0, True)
            Return 0
        End Try
    End Function
#End Region

#Region "Internet"
    ''' <summary>Pings the vendor host now, unless an earlier test already found it (neuPruefen False).</summary>
    Public Shared Function AvailInternetSync(ByVal neuPruefen As Boolean) As Boolean
        If Not neuPruefen AndAlso InetAvail Then Return True
        InetAvail = New InternetTester().Test(pingURL, 3000)
        BasicFunc.WriteLog("Internet (avail./sync): " & InetAvail, 900, 0, 0, True)
        Return InetAvail
    End Function

    ''' <summary>Starts a ping of the vendor host; its reply sets InetAvail later.</summary>
    Public Shared Sub AvailInternetASync()
        Try
            Call New InternetTester().TestAsync(pingURL, 3000)
        Catch ex As Exception
            ' A ping still pending rejects a second one; its reply sets InetAvail.
            BasicFunc.WriteLog("clsNetwork.AvailInternetASync: " & ex.Message, 900, 0, 0, True)
        End Try
    End Sub

    Public Shared Function IsInetAvail() As Boolean
        Return AvailInternetSync(False)
    End Function

    ''' <summary>True: tests now. False: returns the last result and starts a new test in the background.</summary>
    Public Shared Function IsConnectionAvailable(ByVal neuPruefen As Boolean) As Boolean
        If neuPruefen Then Return AvailInternetSync(True)
        AvailInternetASync()
        Return InetAvail
    End Function
#End Region

#Region "Mail"
    Public Shared Function IsEmail(ByVal address As String) As Boolean
        If address Is Nothing Then Return False
        Return Regex.IsMatch(Trim(address), "^[^@\s<>(),;:""]+@[A-Za-z0-9]([A-Za-z0-9\-]*[A-Za-z0-9])?(\.[A-Za-z0-9]([A-Za-z0-9\-]*[A-Za-z0-9])?)+$")
    End Function

    ''' <summary>
    ''' Sends a mail over SMTP (STARTTLS when ssl). Returns "" when sent, otherwise the error text.
    ''' Recipients may be lists separated by "," or ";".
    ''' </summary>
    Public Shared Function SendMailext(ByVal mailFrom As String, ByVal mailTo As String, ByVal mailCC As String, ByVal mailBCC As String,
                                       ByVal subject As String, ByVal body As String, ByVal attachments() As String,
                                       ByVal host As String, ByVal port As Integer, ByVal user As String, ByVal pwd As String,
                                       ByVal ssl As Boolean, Optional ByVal timeout As Integer = 30000) As String
        BasicFunc.WriteLog("Do clsNetwork.SendMailext: " & mailTo & " via " & host, 1100, 0, 0, True)
        Try
            ' Mono's MailMessage.Dispose leaves the attachments' files open; the collection's Dispose closes them.
            Using msg As New MailMessage(), files As AttachmentCollection = msg.Attachments
                msg.From = New MailAddress(mailFrom)
                For Each a As String In Split(Replace(mailTo, ";", ","), ",")
                    If Trim(a).Length > 0 Then msg.To.Add(Trim(a))
                Next
                For Each a As String In Split(Replace(mailCC, ";", ","), ",")
                    If Trim(a).Length > 0 Then msg.CC.Add(Trim(a))
                Next
                For Each a As String In Split(Replace(mailBCC, ";", ","), ",")
                    If Trim(a).Length > 0 Then msg.Bcc.Add(Trim(a))
                Next
                msg.Subject = subject
                msg.Body = body
                msg.BodyEncoding = New UTF8Encoding(False)
                If attachments IsNot Nothing Then
                    For Each f As String In attachments
                        If Not String.IsNullOrEmpty(f) Then msg.Attachments.Add(New Attachment(f))
                    Next
                End If
                Using smtp As New SmtpClient(host, port)
                    smtp.EnableSsl = ssl
                    smtp.Timeout = timeout
                    If user.Length > 0 Then smtp.Credentials = New NetworkCredential(user, pwd)
                    smtp.Send(msg)
                End Using
            End Using
            Return ""
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.SendMailext: " & ex.Message, logmode, 0, 0, True)
            Return ex.Message & If(ex.InnerException Is Nothing, "", " " & ex.InnerException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Connects to the IMAP server (ssl: TLS from the start, or STARTTLS when tlsVers is 1) and logs in
    ''' as tag a001. Returns the greeting and the server's replies; the session stays open for SendIMAPCmd.
    ''' </summary>
    Public Shared Function IMAPLogin(ByVal host As String, ByVal port As Integer, ByVal user As String, ByVal pwd As String,
                                     ByVal ssl As Boolean, ByVal tlsVers As Integer, Optional ByVal timeout As Integer = 20000) As String
        BasicFunc.WriteLog("Do clsNetwork.IMAPLogin: " & host & ":" & port, 1100, 0, 0, True)
        Dim answer As String = ""
        Try
            IMAPClose()
            imapClient = New TcpClient()
            imapClient.ReceiveTimeout = timeout
            imapClient.SendTimeout = timeout
            imapClient.Connect(host, port)
            imapStream = imapClient.GetStream()
            If ssl And tlsVers <> 1 Then imapStream = IMAPStartTls(host)
            answer = IMAPReadLine()
            If ssl And tlsVers = 1 Then
                answer &= vbCrLf & SendIMAPCmd("a000 STARTTLS")
                imapStream = IMAPStartTls(host)
            End If
            answer &= vbCrLf & SendIMAPCmd("a001 LOGIN " & IMAPQuote(user) & " " & IMAPQuote(pwd))
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.IMAPLogin: " & ex.Message, logmode, 0, 0, True)
            answer &= vbCrLf & "Error: " & ex.Message
        End Try
        Return answer
    End Function

    ''' <summary>Sends one tagged command on the open session and returns the reply up to the tagged line.</summary>
    Public Shared Function SendIMAPCmd(ByVal cmd As String) As String
        Dim tag As String = Split(cmd, " ")(0)
        Dim b() As Byte = Encoding.UTF8.GetBytes(cmd & vbCrLf)
        imapStream.Write(b, 0, b.Length)
        imapStream.Flush()
        Dim sb As New StringBuilder()
        Do
            Dim line As String = IMAPReadLine()
            sb.Append(line).Append(vbCrLf)
            Dim lit As Match = Regex.Match(line, "\{(\d+)\}$")
            If lit.Success Then
                imapLiteral = IMAPReadBytes(CInt(lit.Groups(1).Value))
                sb.Append(imapLiteral)
            End If
            If line.StartsWith(tag & " ", StringComparison.OrdinalIgnoreCase) Then Exit Do
        Loop
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Fetches the unread messages of INBOX and returns each whole message (headers and MIME parts,
    ''' CRLF lines). Messages holding an exam (.akf.RSA) are marked as read. On failure the first entry
    ''' holds "Error: " and the reason.
    ''' </summary>
    Public Shared Function GetMailextIMAP(ByVal host As String, ByVal port As Integer, ByVal user As String, ByVal pwd As String,
                                          ByVal ssl As Boolean, ByVal tlsVers As Integer, ByVal timeout As Integer,
                                          ByVal pb As ToolStripProgressBar, ByVal tssl As ToolStripStatusLabel) As String()
        BasicFunc.WriteLog("Do clsNetwork.GetMailextIMAP: " & host & ":" & port, 1100, 0, 0, True)
        Dim mails As New List(Of String)
        Try
            Dim answer As String = IMAPLogin(host, port, user, pwd, ssl, tlsVers, timeout)
            If InStr(answer, "a001 OK", CompareMethod.Text) = 0 Then Throw New Exception(Trim(Mid(answer, InStr(answer, vbCrLf) + 2)))
            answer = SendIMAPCmd("a002 SELECT INBOX")
            If InStr(answer, "a002 OK", CompareMethod.Text) = 0 Then Throw New Exception(answer)
            answer = SendIMAPCmd("a003 UID SEARCH UNSEEN")
            Dim uids As New List(Of String)
            For Each line As String In Split(answer, vbCrLf)
                If line.StartsWith("* SEARCH", StringComparison.OrdinalIgnoreCase) Then
                    uids.AddRange(Split(Trim(Mid(line, 9)), " ").Where(Function(u) u.Length > 0))
                End If
            Next
            If pb IsNot Nothing Then pb.Minimum = 0 : pb.Maximum = Math.Max(uids.Count, 1) : pb.Value = 0
            Dim tagNo As Integer = 4
            For Each uid As String In uids
                If tssl IsNot Nothing Then tssl.Text = "IMAP " & (uids.IndexOf(uid) + 1) & "/" & uids.Count
                If pb IsNot Nothing Then pb.Value = uids.IndexOf(uid) + 1
                If pb IsNot Nothing Or tssl IsNot Nothing Then Application.DoEvents()
                imapLiteral = ""
                SendIMAPCmd("a" & Format(tagNo, "000") & " UID FETCH " & uid & " BODY.PEEK[]")
                tagNo += 1
                Dim msg As String = imapLiteral
                mails.Add(msg)
                If InStr(msg, ".akf.rsa", CompareMethod.Text) > 0 Then
                    SendIMAPCmd("a" & Format(tagNo, "000") & " UID STORE " & uid & " +FLAGS (\Seen)")
                    tagNo += 1
                End If
            Next
            SendIMAPCmd("a" & Format(tagNo, "000") & " LOGOUT")
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.GetMailextIMAP: " & ex.Message, logmode, 0, 0, True)
            mails.Insert(0, "Error: " & ex.Message)
        Finally
            IMAPClose()
        End Try
        Return mails.ToArray()
    End Function

    Private Shared Function IMAPStartTls(ByVal host As String) As Stream
        Dim s As New SslStream(imapClient.GetStream(), False)
        s.AuthenticateAsClient(host)
        Return s
    End Function

    Private Shared Function IMAPQuote(ByVal s As String) As String
        Return """" & Replace(Replace(s, "\", "\\"), """", "\""") & """"
    End Function

    Private Shared Function IMAPReadLine() As String
        Dim ms As New MemoryStream()
        Do
            Dim b As Integer = imapStream.ReadByte()
            If b < 0 Then Exit Do
            If b = 10 Then Exit Do
            If b <> 13 Then ms.WriteByte(CByte(b))
        Loop
        Return Encoding.UTF8.GetString(ms.ToArray())
    End Function

    Private Shared Function IMAPReadBytes(ByVal count As Integer) As String
        Dim buf(count - 1) As Byte
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = imapStream.Read(buf, got, count - got)
            If n <= 0 Then Exit While
            got += n
        End While
        Return Encoding.UTF8.GetString(buf, 0, got)
    End Function

    Private Shared Sub IMAPClose()
        Try
            If imapStream IsNot Nothing Then imapStream.Close()
            If imapClient IsNot Nothing Then imapClient.Close()
        Catch
        End Try
        imapStream = Nothing
        imapClient = Nothing
    End Sub
#End Region

#Region "Files and user"
    ''' <summary>Holds the file open for reading only, so other stations cannot change it.</summary>
    Public Shared Sub fileLock(ByVal FiNa As String)
        Try
            SyncLock lockedFiles
                If Not lockedFiles.ContainsKey(FiNa) Then
                    lockedFiles.Add(FiNa, New FileStream(FiNa, FileMode.Open, FileAccess.Read, FileShare.Read))
                End If
            End SyncLock
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.fileLock: " & FiNa & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>Releases this station's lock; True when the file can then be opened, False while it is held elsewhere.</summary>
    Public Shared Function fileUnLock(ByVal FiNa As String) As Boolean
        Try
            SyncLock lockedFiles
                If lockedFiles.ContainsKey(FiNa) Then
                    lockedFiles(FiNa).Close()
                    lockedFiles.Remove(FiNa)
                End If
            End SyncLock
            If File.Exists(FiNa) Then
                Using fs As New FileStream(FiNa, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                End Using
            End If
            Return True
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetwork.fileUnLock: " & FiNa & vbNewLine & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>The account that owns the file.</summary>
    Public Shared Function GetFileOwner(ByVal FiNa As String) As String
        Try
            Return File.GetAccessControl(FiNa).GetOwner(GetType(System.Security.Principal.NTAccount)).ToString()
        Catch ex As PlatformNotSupportedException
            ' Mono on Linux has no ACLs: the owner comes from stat.
            Dim psi As New ProcessStartInfo("stat", "-c %U """ & FiNa & """")
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            Using p As Process = Process.Start(psi)
                Dim owner As String = Trim(p.StandardOutput.ReadToEnd())
                p.WaitForExit()
                Return owner
            End Using
        End Try
    End Function

    Public Shared Function GetUserInfo(ByVal what As USER_Infos) As String
        Select Case what
            Case USER_Infos.BenutzerName
                Return Environment.UserName
        End Select
        Return ""
    End Function
#End Region

End Class

''' <summary>Simple SNTP client.</summary>
Public Class clsNTP
    ''' <summary>Network time (UTC) from the time server; Date.MinValue when there is none.</summary>
    Public Shared Function GetTime(Optional ByVal server As String = "pool.ntp.org") As Date
        Try
            Dim ntpData(47) As Byte
            ntpData(0) = &H1B ' LI 0, version 3, mode 3 (client)
            Using udp As New UdpClient()
                udp.Client.ReceiveTimeout = 3000
                udp.Connect(server, 123)
                udp.Send(ntpData, ntpData.Length)
                Dim ep As New IPEndPoint(IPAddress.Any, 0)
                ntpData = udp.Receive(ep)
            End Using
            ' Transmit timestamp: seconds and fraction since 1900-01-01, big-endian, at offset 40.
            Dim secs As ULong = 0, frac As ULong = 0
            For i As Integer = 0 To 3
                secs = (secs << 8) Or ntpData(40 + i)
                frac = (frac << 8) Or ntpData(44 + i)
            Next
            Dim ms As ULong = secs * 1000UL + (frac * 1000UL) \ &H100000000UL
            Return New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(ms)
        Catch ex As Exception
            BasicFunc.WriteLog("clsNTP.GetTime: " & ex.Message, 900, 0, 0, True)
            Return Date.MinValue
        End Try
    End Function
End Class

''' <summary>Thread body for GetNetTimeAsync: puts the network time into NetDateTime.</summary>
Public Class clsNetTime
    Public Sub start()
        Try
            NetDateTime = GetNetTime()
        Catch ex As Exception
            BasicFunc.WriteLog("clsNetTime.start: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Class
