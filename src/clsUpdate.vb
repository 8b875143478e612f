' Checks a remote version file for a newer release, downloads and starts a setup file, fetches an
' optional message text, and gets or checks licence keys and vouchers on remote servers. GetUpdate
' fills the shared Downuri and DownloadSignatur. downloadSetupFile then saves a file to the
' downloads folder and polls its size to drive a ProgressBar, and Execute or ExecuteAndEnd start
' it. The licence methods build a lookup URL from the hex form of SerialHash plus a key-file
' suffix. They try a primary server, then a backup, check the key with RSASignChk against one of
' two public keys, and write the result to the registry under the serial number. Most failures are
' logged and turned into False or an empty string; the argument check in CheckVoucher is the
' exception.
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class clsUpdate
    Private version As String

    ''' <summary>
    ''' Set by GetUpdate to setupLocation joined with the program name passed in, before the version
    ''' file is read.
    ''' </summary>
    Public Shared Downuri As String
    Public Shared LicenseURL As String
    ''' <summary>
    ''' Endpoint that CheckVoucher posts the voucher, the serial hash and the version letter to.
    ''' </summary>
    Public Shared putVoucher As String
    ''' <summary>
    ''' Filled by GetUpdate from the "signatur" key of the version-specific section, converted from
    ''' hex.
    ''' </summary>
    Public Shared DownloadSignatur As String

    ''' <summary>
    ''' Downloads version.txt from setupLocation into the temp folder and reads Version, Changelog
    ''' and URI from the section named MyShortTitle. Returns True only when the remote version is
    ''' strictly greater than the running assembly version. prg is ByRef: on entry it names the
    ''' program used for Downuri, and on return it holds the URI value, or "1" if that key is
    ''' missing. chglogURL receives the changelog entry, or an empty string.
    ''' </summary>
    Public Shared Function GetUpdate(ByRef prg As String, ByRef chglogURL As String) As Boolean
        BasicFunc.WriteLog("Do clsUpdate.GetUpdate: " & prg, 1100, 0, 0, True)
        Dim UpdateVersion As String
        Dim downloadFile As String
        Dim tmpdateiName As String
        Dim ret As Boolean = False
        Dim SectionName As String = ""

        downloadFile = setupLocation & "version.txt"
        Downuri = setupLocation & prg ' Für Update, Download muss weiter unten von Verz. noch prg geholt werden.

        tmpdateiName = BasicFunc.TempDir & "version.txt"
        Try
            tmpdateiName = clsNetwork.DownloadFile(downloadFile, tmpdateiName)
            UpdateVersion = CStr(BasicFunc.ReadFromIniFile(tmpdateiName, MyShortTitle, "Version", "1", IniRetVal.Text, "", 0))
            chglogURL = CStr(BasicFunc.ReadFromIniFile(tmpdateiName, MyShortTitle, "Changelog", "", IniRetVal.Text, "", 0))
            prg = CStr(BasicFunc.ReadFromIniFile(tmpdateiName, MyShortTitle, "URI", "1", IniRetVal.Text, "", 0))
            ' With a non-empty licence string, Version and URI are read again from the section
            ' name produced by cvtGermanUmlaute and replace the values above; Changelog still
            ' comes from the first section.
            If Lizenz.Length > 0 Then
                SectionName = BasicFunc.cvtGermanUmlaute(MyShortTitle)
                UpdateVersion = CStr(BasicFunc.ReadFromIniFile(tmpdateiName, SectionName, "Version", "1", IniRetVal.Text, "", 0))
                prg = CStr(BasicFunc.ReadFromIniFile(tmpdateiName, SectionName, "URI", "1", IniRetVal.Text, "", 0))
            End If
            DownloadSignatur = clsCrypto.hex2txt(CStr(BasicFunc.ReadFromIniFile(tmpdateiName, MyShortTitle & " V" & UpdateVersion, "signatur", "", IniRetVal.Text, "", 0)))

            ' System.Version compares each part as a number, so 1.10.0 is greater than 1.9.0,
            ' which a plain string compare would get wrong. A missing Version key gives the
            ' default "1", which New Version rejects; the Catch then returns False. Equal versions
            ' also return False.
            If New Version(UpdateVersion) > New Version(GetAssemblyVersion()) Then
                ret = True
            Else
                ret = False
            End If

        Catch ex As Exception
            BasicFunc.WriteLog("clsUpdate.GetUpdate: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
            ret = False
        Finally
        End Try
        ' The temp copy is deleted whether or not reading it succeeded.
        BasicFunc.Kill_(tmpdateiName, 3, True)
        Return ret
    End Function

    ''' <summary>
    ''' Starts an asynchronous WebClient download into the user's downloads folder, named after the
    ''' last "/" segment of the URI. It then polls every 500 until the client is idle or the shared
    ''' Abbruch flag is set. Returns the local path on success. On cancel or error it returns an
    ''' empty string, and any partial file is removed below.
    ''' </summary>
    Public Shared Function downloadSetupFile(ByVal dURI As String, ByRef pb As ProgressBar) As String
        BasicFunc.WriteLog("Do clsUpdate.downloadSetupFile: " & dURI, 1100, 0, 0, True)
        Dim downloadedFiName As String = ""
        Dim downClient As New WebClient()
        Dim AktFileName As String = ""
        Dim downLoadSource As Uri = New Uri(dURI)
        Dim GesamtgroesseDateiOnline As Long = 0
        Dim AktDateigroesseDateiDownload As Long = 0
        Dim downloadTargetPath As String

        Try
            downloadTargetPath = BasicFunc.GetSpecialFolder(BasicFunc.CSIDLS.CSIDL_DOWNLOADS, False, False)
            AktFileName = downloadTargetPath & BasicFunc.GetFileName(dURI, True, "/", False, 0)
            ' An older file with the same name is deleted first, so the size checks below only see
            ' bytes from this download.
            BasicFunc.Kill_(AktFileName, 3, True) ' alte Datei löschen
            ' The online size is fetched before starting so the bar's Maximum can be set. If the
            ' size is 0 or less, Maximum keeps whatever value pb already had.
            GesamtgroesseDateiOnline = clsNetwork.GetINetFileSize(dURI)
            downClient.DownloadFileAsync(downLoadSource, AktFileName)
            pb.Minimum = 0
            If GesamtgroesseDateiOnline > 0 Then pb.Maximum = CInt(GesamtgroesseDateiOnline) ' setup.exe Lien ca. 4 MB
            ' This loop runs on the caller's thread until the download ends or Abbruch is set
            ' elsewhere.
            While (downClient.IsBusy) And Not (Abbruch)
                BasicFunc.Pause2(500)
                AktDateigroesseDateiDownload = FileLen(AktFileName)
                ' The value is set only while below Maximum. For example, with Maximum 4000000, a
                ' reading of 4000000 leaves the bar where it was instead of assigning a value at
                ' the limit.
                If AktDateigroesseDateiDownload < pb.Maximum Then pb.Value = CInt(AktDateigroesseDateiDownload)

            End While
            ' Success means only that the file exists after the loop; the WebClient's completion
            ' result is not examined.
            If Not Abbruch Then
                If FileEx(AktFileName, False) Then
                    downloadedFiName = AktFileName
                End If
            Else
                downloadedFiName = "" ' Abbruch
            End If
        Catch ex As Exception
            downloadedFiName = ""
        End Try
        ' ProgressBar löschen / oder ProgressBar auf 0 setzen
        pb.Value = 0
        ' On cancel or failure, the pending transfer is cancelled before the partial file is
        ' deleted, and the client is disposed on every path.
        If downloadedFiName = "" And FileEx(AktFileName, False) Then
            ' evt. Downloading beenden
            ' Evt. File löschen
            downClient.CancelAsync()
            BasicFunc.Kill_(AktFileName, 3, True)
        End If
        downClient.Dispose()

        Return downloadedFiName
    End Function

    ''' <summary>
    ''' Starts FiNa without waiting for it and returns True once Start did not throw. Errors are
    ''' logged and give False.
    ''' </summary>
    Public Shared Function Execute(ByVal FiNa As String) As Boolean
        BasicFunc.WriteLog("Do clsUpdate.Execute: " & FiNa, 1100, 0, 0, True)
        Dim ret As Boolean = False
        Try
            Dim pr As New Process()

            pr.StartInfo.FileName = FiNa
            pr.StartInfo.Arguments = ""
            ' On Unix the path is handed to xdg-open with UseShellExecute off; the quotes keep a
            ' path containing spaces as one argument.
            If Environment.OSVersion.Platform = PlatformID.Unix Then ' Mono opens no files or URLs through the shell: xdg-open does
                pr.StartInfo.FileName = "xdg-open"
                pr.StartInfo.Arguments = """" & FiNa & """"
                pr.StartInfo.UseShellExecute = False
            End If
            pr.Start()
            ret = True

        Catch ex As Exception
            BasicFunc.WriteLog("Form1.Execute: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Starts FiNa, sets the shared forcePrgEnd flag and then calls Application.Exit, so the flag
    ''' is already set while the forms close.
    ''' </summary>
    Public Shared Function ExecuteAndEnd(ByVal FiNa As String) As Boolean
        BasicFunc.WriteLog("Do clsUpdate.ExecuteAndEnd: " & FiNa, 1100, 0, 0, True)
        Dim ret As Boolean = False
        Try
            Dim pr As New Process()

            pr.StartInfo.FileName = FiNa
            pr.StartInfo.Arguments = ""
            pr.Start()
            forcePrgEnd = True
            Application.Exit()
        Catch ex As Exception
            BasicFunc.WriteLog("Form1.ExecuteAndEnd: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
        Return ret
    End Function

    Public Shared Function GetAssemblyVersion() As String
        BasicFunc.WriteLog("Do clsUpdate.GetAssemblyVersion: " & FiNa, 1100, 0, 0, True)
        Dim asmName As System.Reflection.AssemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName()
        Dim AsmVersion As String = asmName.Version.Major.ToString
        AsmVersion &= "." & asmName.Version.Minor.ToString
        AsmVersion &= "." & asmName.Version.Build.ToString

        AsmVersion = asmName.Version.ToString
        Return AsmVersion
    End Function

    ''' <summary>
    ''' Only when an internet connection is reported, downloads MessageURL into the downloads
    ''' folder, reads it as text and deletes the file again. Returns an empty string when offline,
    ''' when the file is missing or on any error.
    ''' </summary>
    Public Shared Function ReadImportantMessage(ByVal MessageURL As String) As String
        BasicFunc.WriteLog("Do clsUpdate.ReadImportantMessage: " & MessageURL, 1100, 0, 0, True)
        Dim MessageText As String = ""
        If clsNetwork.AvailInternetSync(False) Then
            Dim msgClient As New WebClient()
            Dim tmpdateiName As String = ""
            Dim downloadTargetPath As String
            Try
                downloadTargetPath = BasicFunc.GetSpecialFolder(BasicFunc.CSIDLS.CSIDL_DOWNLOADS, False, False)
                tmpdateiName = downloadTargetPath & BasicFunc.GetFileName(MessageURL, True, "/", False, 0)
                BasicFunc.Kill_(tmpdateiName, 3, True) ' alte Datei löschen
                msgClient.DownloadFile(MessageURL, tmpdateiName)
                If FileEx(tmpdateiName, False) Then
                    MessageText = BasicFunc.GetTextFile(tmpdateiName, 8, True, vbNewLine)
                End If
                If FileEx(tmpdateiName, False) Then
                    BasicFunc.Kill_(tmpdateiName, 3, True)  ' Datei löschen
                End If
            Catch ex As Exception
                ' A failure whose message contains "(404)" is logged at level 900, and any other
                ' failure at logmode. Both leave MessageText empty.
                If InStr(ex.Message, "(404)") = 0 Then
                    BasicFunc.WriteLog("ReadImportantMessage: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
                Else
                    BasicFunc.WriteLog("ReadImportantMessage: " & ex.StackTrace & vbNewLine & ex.Message, 900, 0, 0, True)
                End If

                ' eg Exception: handled 02/08/2016 14:26:13 (IndxNo=0, ResNo=0 ) An exception occurred during a WebClient request. (The remote server returned an error: (404) Not Found.)
                MessageText = ""
            End Try
        End If

        Return MessageText
    End Function

    ''' <summary>
    ''' When Lizenz is empty and the licence host answers a ping, fetches the key for SerialHash and
    ''' checks it against the public key chosen by kindOfLicense. It then writes either the key or
    ''' "Licence revoked" to the registry under SerialNo. An empty kindOfLicense raises an error
    ''' that the Catch turns into False.
    ''' </summary>
    Public Shared Function CheckLicence(LicenseURL As String, kindOfLicense As String, SerialNo As String, Optional killdownload As Boolean = False) As Boolean
        BasicFunc.WriteLog("Do clsUpdate.CheckLicence: ", 1100, 0, 0, True)
        Dim ZeilenArray() As String
        Dim strRet As String = ""
        Dim LicenceKey As String = ""
        Dim ret As Boolean
        Dim xPublicKey As String = ""

        ret = False
        Try
            If kindOfLicense.Length = 0 Then
                Err.Raise(9999)
            End If
            ' Only "01.key" and "11.key" select a public key; any other suffix leaves xPublicKey
            ' empty.
            If kindOfLicense = "01.key" Then xPublicKey = xmlPublicKey(0)
            If kindOfLicense = "11.key" Then xPublicKey = xmlPublicKey(1)

            If Lizenz.Length = 0 Then ' LANLETRA studio
                If BasicFunc.GetPing(LicenseURL) Then
                    ' **************************************************************
                    strRet = clsNetwork.GetHttpFile(UrlAMDDBSerials & BasicFunc.cvtBase642Hex(SerialHash) & kindOfLicense, False, "", 1000, "")
                    ' A reply containing "ERROR", in any case, from the primary server triggers
                    ' one request to the backup server.
                    If InStr(strRet, "ERROR", CompareMethod.Text) > 0 Then
                        strRet = clsNetwork.GetHttpFile(UrlAMDDBSerialsBck & BasicFunc.cvtBase642Hex(SerialHash) & kindOfLicense, False, "", 1000, "")
                    End If
                    ' strRet is read as a file path and its first line taken as the key. If that
                    ' line is empty, strRet itself is split, so a reply that carries the key text
                    ' directly still works.
                    ZeilenArray = Split(BasicFunc.GetTextFile(strRet, 8, True, vbNewLine), vbNewLine)
                    ' 20150702, Problem mit LANLETRA.ene (= LANLETRA3.exe) und Funktion der Senkrechtschrift
                    If ZeilenArray(0) = "" Then
                        ZeilenArray = Split(strRet, vbNewLine)
                    End If
                    LicenceKey = ZeilenArray(0)
                    ' When the text before the first ":" is "ERROR", the lookup failed and the
                    ' registry is left unchanged.
                    If BasicFunc.SpanS(LicenceKey, ":", CompareMethod.Binary, 1, False) = "ERROR" Then '  kein Internet o.ä.
                    Else
                        ' The key is stored as hex and converted to Base64 for RSASignChk, which
                        ' gets it together with SerialHash and the chosen public key.
                        If Not clsCrypto.RSASignChk(SerialHash, cvtHex2Base64(LicenceKey), xPublicKey) Then
                            wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & Serials_MyShortTitle, SerialNo, 3, ArbeiteMit.Schreiben, "Licence revoked")
                        Else
                            wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & Serials_MyShortTitle, SerialNo, 3, ArbeiteMit.Schreiben, LicenceKey)
                            ' The first entry of AvailFunct is set only after a key passes the
                            ' check.
                            AvailFunct(0) = True ' Funktion 1 ist aktiviert
                        End If
                    End If

                    ' **************************************************************
                Else
                    ret = False     ' Es besteht keine Onlineverbindung
                End If
            End If     ' --- Beenden der Freischaltung im Offline-Status <<--------------------------------------------

            ret = True
        Catch ex As Exception
            BasicFunc.WriteLog("ClsUpdate.CheckLicense", 0, ex.HResult, CInt(ex.Message), True)
            ret = False
        Finally
            ' With killdownload set, the file named by strRet is deleted in Finally, so it also
            ' goes after an error.
            If killdownload Then BasicFunc.Kill_(strRet, 3, True)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' version must be "P", "S" or "M"; anything else raises error 999 outside any Try, so the
    ''' caller receives it. PrgMode 3 forces "M" after that check. The result depends only on the
    ''' reply text, which the ByRef strRet also hands back to the caller.
    ''' </summary>
    Public Shared Function CheckVoucher(voucherNo As String, version As String, MsgBoxO As Form, Optional ByRef strRet As String = "") As Boolean
        BasicFunc.WriteLog("Do clsUpdate.CheckVoucher: " & LicenseURL, 1100, 0, 0, True)
        If version <> "P" And version <> "S" And version <> "M" Then
            Err.Raise(999)
        End If
        Dim ret As Boolean = False
        If PrgMode = 3 Then version = "M" ' --------------------------- Multischluessel

        BasicFunc.WriteLog("clsUpdate.CheckVoucher: " & vbNewLine &
                           "-  " & voucherNo & vbNewLine &
                           "- V: " & version & vbNewLine &
                           "- S: " & BasicFunc.cvtBase642Hex(SerialHash), 900, 0, 0, True)
        ret = clsNetwork.httpPost(putVoucher,
                                  "&VSerial=" & voucherNo &
                                  "&Serial=" & cvtBase642Hex(SerialHash) &
                                  "&Vers=" & version, strRet)
        BasicFunc.WriteLog("clsUpdate.CheckVoucher (strRet):" & strRet, 900, 0, 0, True)
        ' InStr returns 1 only when "ok" is at the very start. A reply such as "ok 123" gives
        ' True, while " ok" or "not ok" gives False.
        If InStr(strRet, "ok") = 1 Then
            ret = True
        Else
            ret = False
        End If
        Return ret
    End Function

    ''' <summary>
    ''' When d, the previously stored key, is empty or "Licence revoked", fetches a key from the
    ''' primary server, then the backup, cleans it, checks it and stores it. When d is given, it is
    ''' checked directly. Either way, the result is the signature check of the value read back from
    ''' the registry at the end.
    ''' </summary>
    Public Shared Function GetKeyFromServer(d As String, Suffix As String, MailAddr As String, SerialNo As String) As Boolean
        BasicFunc.WriteLog("Do clsUpdate.GetKeyFromServer: " & LicenseURL, 1100, 0, 0, True)
        Dim strRet As String = ""
        Dim xVers As String = ""
        Dim ret As Boolean = False
        Dim xPublicKey As String = ""

        Try
            If Suffix = "01.key" Then xPublicKey = xmlPublicKey(0) : xVers = "&Vers=0"
            If Suffix = "11.key" Then xPublicKey = xmlPublicKey(1) : xVers = "&Vers=1"
            If d.Length = 0 Or d = "Licence revoked" Then
                d = ""
                ' d is cleared before each request, and the code below reads d as the key text the
                ' latest request returned.
                strRet = clsNetwork.GetHttpFile(UrlAMDDBSerials & BasicFunc.cvtBase642Hex(SerialHash) & Suffix, True, d, 10000, "")
                If InStr(strRet, "ERROR", CompareMethod.Text) > 0 Then
                    d = ""
                    strRet = clsNetwork.GetHttpFile(UrlAMDDBSerialsBck & BasicFunc.cvtBase642Hex(SerialHash) & Suffix, True, d, 10000, "")
                    ' A reply mentioning "timeout" retries the backup with 60000 in place of
                    ' 10000.
                    If InStr(strRet, "timeout", CompareMethod.Text) > 0 Then
                        d = ""
                        strRet = clsNetwork.GetHttpFile(UrlAMDDBSerialsBck & BasicFunc.cvtBase642Hex(SerialHash) & Suffix, True, d, 60000, "")
                    End If
                End If
                BasicFunc.WriteLog("clsUpdate.GetKeyFromServer #1: " & vbNewLine & strRet & vbNewLine & d, 900, 0, 0, True)

                If d.Length > 0 Then
                    d = BasicFunc.Span(d, vbNewLine, CompareMethod.Binary, 0, False, True, 1)
                    ' Line breaks are removed and spaces become "+". For example, "ab cd" followed
                    ' by CR LF becomes "ab+cd".
                    d = Replace(d, vbLf, "")
                    d = Replace(d, vbCr, "")
                    d = Replace(d, " ", "+")
                    ' An empty value or one ending in "=" is neither checked nor stored.
                    If Not BasicFunc.Right_(d, 1) = "=" And d.Length > 0 Then
                        If clsCrypto.RSASignChk(SerialHash, cvtHex2Base64(d), xPublicKey) Then
                            BasicFunc.wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & Serials_MyShortTitle, SerialNo, 3, ArbeiteMit.Schreiben, d)
                            ' Once a checked key is written, the downloaded file named by strRet
                            ' is deleted.
                            BasicFunc.Kill_(strRet, 3, True)
                        End If
                    End If
                End If
                ' An "ERROR" reply containing "(404)" is logged at logmode as a possible
                ' revocation; other errors are logged at level 900.
                If SpanS(strRet, ":", CompareMethod.Binary, 1, False) = "ERROR" Then '  kein Internet o.ä.
                    If InStr(strRet, "(404)") > 0 Then
                        BasicFunc.WriteLog("clsUpdate.GetKeyFromServer #2: Error (License revoked ?)", logmode, 0, 0, True)
                    Else
                        BasicFunc.WriteLog("clsUpdate.GetKeyFromServer #2: Error (no Internet?)", 900, 0, 0, True)
                    End If
                Else
                    ' A reply that was no error but whose key fails the check leads to a thread
                    ' that posts SerialHash, the mail address and the hex file name to both serial
                    ' URLs.
                    If Not clsCrypto.RSASignChk(SerialHash, cvtHex2Base64(d), xPublicKey) Then
                        Dim nwT1 As New Threading.Thread(Sub()
                                                             clsNetwork.httpPost(putSerialURL,
                                                              "Serial=" & SerialHash & vbNewLine &
                                                              MailAddr &
                                                              "&File=" & BasicFunc.cvtBase642Hex(SerialHash) & xVers, "")
                                                             clsNetwork.httpPost(putSerialURLbck,
                                                              "Serial=" & SerialHash & vbNewLine &
                                                              MailAddr &
                                                              "&File=" & BasicFunc.cvtBase642Hex(SerialHash) & xVers, "")
                                                         End Sub)
                    End If
                End If
            Else
                ' If the given d fails the check, the stored key is overwritten with an empty
                ' string before the posting thread is built.
                If Not clsCrypto.RSASignChk(SerialHash, cvtHex2Base64(d), xPublicKey) Then
                    wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & Serials_MyShortTitle, SerialNo, 3, ArbeiteMit.Schreiben, "")
                    Dim nwT2 As New Threading.Thread(Sub()
                                                         clsNetwork.httpPost(putSerialURL,
                                                          "Serial=" & SerialHash & vbNewLine &
                                                          MailAddr &
                                                          "&File=" & BasicFunc.cvtBase642Hex(SerialHash) & xVers, "")
                                                         clsNetwork.httpPost(putSerialURLbck,
                                                          "Serial=" & SerialHash & vbNewLine &
                                                          MailAddr &
                                                          "&File=" & BasicFunc.cvtBase642Hex(SerialHash) & xVers, "")
                                                     End Sub)
                Else
                    ' A valid d is posted as the Serial value to both serial URLs on a separate
                    ' thread, so the caller does not wait for either server.
                    Dim nwT0 As New Threading.Thread(Sub()
                                                         clsNetwork.httpPost(putSerialURL,
                                                          "Serial=" & d & vbNewLine &
                                                          MailAddr &
                                                          "&File=" & BasicFunc.cvtBase642Hex(SerialHash) & xVers, "")
                                                         clsNetwork.httpPost(putSerialURLbck,
                                                          "Serial=" & d & vbNewLine &
                                                          MailAddr &
                                                          "&File=" & BasicFunc.cvtBase642Hex(SerialHash) & xVers, "")
                                                     End Sub)
                    nwT0.Start()
                    ret = True
                End If
            End If
            ' The key is read back from the path built from MyShortTitle, so the result reflects
            ' what the registry holds there, whichever branch ran above.
            d = BasicFunc.wrkRegEntry(-2147483647, "SOFTWARE\mellano\" & MyShortTitle, SerialNo, 3, ArbeiteMit.Lesen, "")
            ret = clsCrypto.RSASignChk(SerialHash, cvtHex2Base64(d), xPublicKey)

            BasicFunc.WriteLog("clsUpdate.GetKeyFromServer #3 ret: " & CStr(ret), 900, 0, 0, True)
        Catch ex As Exception
            ' Any exception, including one from the registry read or the check, makes the method
            ' return False.
            BasicFunc.WriteLog("clsUpdate.GetKeyFromServer: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
            ret = False
        Finally
        End Try
        Return ret
    End Function

End Class
