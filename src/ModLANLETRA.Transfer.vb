' Sends one patient measurement to a recipient in encrypted form, sets up and publishes the local
' RSA key pair, and moves the program's data folder while re-encrypting its data files. Sending
' saves the current patient under a one-time random key, has SavePwd write that key together with
' the recipient's public key, and joins both parts into a ".RSA" file that goes out by HTTP post,
' SMTP or the local mail client. Moving the folder sends each data file through copyfileLANLETRA,
' which loads it under one key and saves it under another. All of these swap the shared global
' aesKey (and sendMail2Professional also HasChanged) and then put the earlier value back, so
' LoadFile and SaveFile see whichever key is current at the moment of the call.
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports WebCam_Capture
Imports System.Drawing.Imaging
Imports Microsoft.Win32

Partial Module ModLANLETRA



    Public Sub sendMail2Professional(ByRef frm As Form1, MsgBoxO As Form, Optional sendviaMellano As Boolean = False, Optional displayedLabel As Label = Nothing)
        ' The caller's key is kept here so it can be put back right after the save and again in
        ' Finally, whichever path is taken.
        Dim tmpAesKey() As Byte = aesKey
        Dim curChanged As Boolean
        Dim DoClose As Boolean = False
        Dim SNDmailadd As String = ""

        ' HasChanged is forced to True for the save below, and this saved value is restored after
        ' the Try block.
        curChanged = HasChanged
        If IsNothing(displayedLabel) Then
            DoClose = True

        End If
        Try
            ' The LastReceiver ini entry only pre-fills the dialog; if the global DrMailAddress
            ' already holds a valid address, that address is used and no dialog is shown.
            Dim DrMailAdd As String

10:         DrMailAdd = CStr(BasicFunc.ReadFromIniFile(localinifile, "System", "LastReceiver", "", IniRetVal.Text, "", 0))

20:         If clsNetwork.IsEmail(DrMailAddress) Then

30:             DrMailAdd = DrMailAddress
            Else

40:             Dim dlg As New frmMailAddr()
50:             frmMailAddr.MailAddRet = DrMailAdd

60:             If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The dialog returns the address through the shared member
                    ' frmMailAddr.MailAddRet, not through the dlg instance.
                    DrMailAdd = frmMailAddr.MailAddRet
                Else
                    ' Cancelling leaves an empty address, so the Length check below skips
                    ' everything and shows no message.
                    DrMailAdd = ""

                End If

            End If

            ' A non-empty address that fails IsEmail leads to the St(76) message; only a valid one
            ' is stored as LastReceiver and used to fetch a public key.
            If DrMailAdd.Length > 0 Then

70:             If clsNetwork.IsEmail(DrMailAdd) Then

80:                 BasicFunc.ScreenMousePointer(frm, MousePointer.hourglass)
90:                 BasicFunc.WriteToIniFile(localinifile, "System", "LastReceiver", DrMailAdd, 3, False, "", 0)

100:                Dim pk As String = GetPubKey(DrMailAdd)

110:                If pk.Length > 0 Then
                        ' The random password from GenRandomBig(15) becomes, as ASCII bytes, the
                        ' aesKey for this one SaveFile call, and the same password is later passed
                        ' with pk to SavePwd.
                        Dim pwd As String

120:                    pwd = clsCrypto.GenRandomBig(15)

                        ' Any file already at the path from GetSaveFileName is deleted first, so
                        ' the save always starts from an empty target.
                        Dim newfile As String

130:                    newfile = GetSaveFileName()
140:                    BasicFunc.Kill_(newfile, 3, True)
150:                    aesKey = BasicFunc.TextString2ByteArray(pwd, CodePages.ASCII)
160:                    HasChanged = True
170:                    If SaveFile(frm, frm.cmbPatient.Text, newfile, False, False, "", True, "", True) Then
180:                        aesKey = tmpAesKey
                            Dim pwdFileName As String
                            ' AssembleFiles joins the data file and the .pwd file into newfile &
                            ' ".RSA"; only when it returns True are the two parts deleted and the
                            ' .RSA file sent.
                            Dim res As Boolean

190:                        pwdFileName = newfile & ".pwd"
200:                        SavePwd(pwdFileName, pk, pwd)
210:                        res = AssembleFiles(newfile, pwdFileName, newfile & ".RSA")

220:                        If res Then
                                BasicFunc.ScreenMousePointer(frm, MousePointer.hourglass)
230:                            If BasicFunc.FileEx(newfile, False) Then BasicFunc.Kill_(newfile, 3, True)
240:                            newfile &= ".RSA"
250:                            BasicFunc.Kill_(pwdFileName, 3, True)
260:                            If DrMailAddress = St(131) Then DrMailAddress = DrMailAdd
                                ' There are three delivery routes: with sendviaMellano the file is
                                ' posted to smtpURL; otherwise, when MyMailHostChecked is set in
                                ' the ini, it is sent over SMTP; otherwise CreateEmail passes it
                                ' to the local mail client.
                                BasicFunc.ScreenMousePointer(frm, MousePointer.hourglass)

270:                            If sendviaMellano Then
280:                                Dim greetFil As String = MyDocFolder + Format(Now, "yyyyMMddHHmm") + "_" + Replace(DrMailAdd, "@", "_at_") & ".akf.RSA"
                                    Dim txt As String
290:                                BasicFunc.MoveFile(newfile, greetFil, False, False, 1)
300:                                txt = clsNetwork.PostHttpFile(smtpURL & "?email=" & MyMailAddress, greetFil, "POST", False)
310:                                If InStr(txt, "false", CompareMethod.Text) > 0 Then
320:                                    BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, St(76) & vbCrLf & """" & DrMailAdd & """", MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
                                    Else
330:                                    BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, St(176) & vbCrLf & """" & DrMailAdd & """", MsgBoxO, MessageBoxButtons.OK, St(65), MessageBoxIcon.Asterisk, 0)

                                    End If
340:                                BasicFunc.Kill_(greetFil, 3, True)
                                Else

350:                                If CBool(BasicFunc.ReadFromIniFile(localinifile, "System", "MyMailHostChecked", "0", IniRetVal.Logisch, "", 0)) Then
360:                                    Dim att(0) As String
370:                                    att(0) = newfile

380:                                    SNDmailadd = clsNetwork.SendMailext(Replace(MyMailAddress, "_at_", "@"), DrMailAdd, "", "", "Encrypted akf", "Please find attached my measurement..." & vbCrLf & "Best Regards" & vbCrLf & Replace(MyMailAddress, "_at_", "@"), att, MyMailHost, MyMailPort, MyMailUser, MyMailPwd, MyMailSSL, 30000)
                                        ' SendMailext returns an empty string on success; any
                                        ' other text is shown as the error after St(76).
                                        If SNDmailadd.Length = 0 Then
                                            BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, St(176) & vbCrLf & DrMailAdd, MsgBoxO, MessageBoxButtons.OK, St(65), MessageBoxIcon.Asterisk, 0)
                                        Else
                                            BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, St(76) & vbCrLf & SNDmailadd, MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
                                        End If
                                    Else
400:                                    BasicFunc.CreateEmail(DrMailAdd, "Encrypted akf", "Im Anhang finden Sie die Datei" & vbCrLf & newfile, newfile, False)
                                    End If
                                End If
                            End If

                        End If
                    Else
                        ' With no public key found for the recipient, nothing is saved or sent.
                        BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, St(197), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
                    End If
                Else
                    BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, St(76), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)

                End If
            End If

        Catch ex As Exception
            ' Exceptions are only logged, so the user gets no message on this path.
            BasicFunc.WriteLog("ModLANLETRA.sendMail2Professional: " & ex.StackTrace & vbCrLf & ex.Message, BasicFunc.logmode, ex.HResult, Err.Erl, True)
        Finally
            ' Runs after success, after an early exit and after an exception, so the global key
            ' and the cursor are always reset.
            aesKey = tmpAesKey
            BasicFunc.ScreenMousePointer(frm, MousePointer.normal)
        End Try
        ' The Catch block does not rethrow, so this line is reached after every outcome of the Try
        ' block.
        HasChanged = curChanged
    End Sub
    ''' <summary>
    ''' Makes sure a key pair exists. If either key file is missing, a new pair is made, the public
    ''' key is written as plain text, and the private key is AES-encrypted under the current aesKey
    ''' and stored as Base64. Otherwise both keys are read back from their files.
    ''' </summary>
    Public Sub PublicPrivateKeyHandling()

        ' Any error jumps to L0, which logs it and skips the public-key upload.
        On Error GoTo L0

        Dim pub_key As String = ""
        Dim priv_key As String = ""

10:     If Not BasicFunc.FileEx(PublicKeyFile, False) Or Not BasicFunc.FileEx(PrivateKeyFile, False) Then

20:         crypt.RSACreateKeyPair(priv_key, pub_key, 0)

30:         BasicFunc.PutTextFile(PublicKeyFile, pub_key, False, 0, False, "")
40:         Dim encstr As String = System.Convert.ToBase64String(clsCrypto.EncryptStringToBytes_Aes(priv_key, aesKey, 256))
50:         BasicFunc.PutTextFile(PrivateKeyFile, encstr, False, 0, False, "")
        Else
60:         pub_key = BasicFunc.GetTextFile(PublicKeyFile, 8, True, vbCrLf)
70:         Dim tdata As Byte() = Convert.FromBase64String(BasicFunc.GetTextFile(PrivateKeyFile, 8, True, vbCrLf))
80:         priv_key = clsCrypto.DecryptStringFromBytes_Aes(tdata, aesKey, 256)
90:         If priv_key = "" Then
100:            BasicFunc.Kill_(PrivateKeyFile, 3, True)
                ' An empty result means the stored private key cannot be opened with the current
                ' aesKey. Deleting the file makes the check at label 10 fail, so the jump creates
                ' a new pair and overwrites the public key as well, instead of looping.
                GoTo 10
            End If
        End If
110:    If Len(MyMailAddress) > 0 Then

120:        If BasicFunc.PutTextFile(BasicFunc.TempDir & MyMailAddress, pub_key, False, 0, False, "") = 0 Then
130:            If FileLen(BasicFunc.TempDir & MyMailAddress) > 0 Then
140:                clsNetwork.PostHttpFile(uploadURL, BasicFunc.TempDir & MyMailAddress, "POST", True)
150:                clsNetwork.PostHttpFile(uploadURLbck, BasicFunc.TempDir & MyMailAddress, "POST", True)
160:                BasicFunc.WriteToIniFile(NETini, "MailAddresses", BasicFunc.cvtBase642Hex(SerialHash), MyMailAddress, 3, False, "", 0)

                End If

            End If

        End If
        ' When MyMailAddress is set, the public key has by now been written to a temp file named
        ' after that address, posted to both uploadURL and uploadURLbck, and recorded in NETini
        ' under the hex form of SerialHash. A PutTextFile result of 0 is what allows the upload.
        Exit Sub
L0:
        ' The numeric labels in this method let Err.Erl report which step, 10 to 160, failed.
        BasicFunc.WriteLog("ModLANLETRA.PublicPrivateKeyHandling: " & Err.Description, 0, Err.Number, Err.Erl, True)
    End Sub
    ''' <summary>
    ''' Walks every file under fromFolder and builds its target by appending the part of its path
    ''' after fromFolder to toFolder. An existing target gets handling by file type: AccFile text is
    ''' written into it, and a key file already in toFolder is kept while the source copy is
    ''' deleted. A missing target gets a move, except for the excluded ini, login, language and
    ''' tresor files.
    ''' </summary>
    Function MoveLANLETRADataFolder(ByRef frm As Form1, fromFolder As String, toFolder As String, aesCommonKey As Byte(), MsgBoxO As Form) As Boolean
        ' An error stops the loop, is logged, and returns False; files handled before that point
        ' stay where they were moved.
        On Error GoTo L0
        Dim success As Boolean = True

        Dim newFiList() As String

10:     newFiList = BasicFunc.GetSubFiles(fromFolder, "*.*", 999, True, False)

        Dim cnt As Integer = 0
        Dim curExt As String = ""
        Dim newfina As String = ""
        ' ActStString holds the AccFile text that is written into the existing target AccFile.
        Dim ActStString As String = ""
        Dim ActLine As String = ""
20:     Dim TmpAESKey As Byte() = aesKey
30:     For cnt = 0 To UBound(newFiList)
            ' GetSubFiles gives the normalized path; in the program's form it matches fromFolder and the file names below.
            newFiList(cnt) = Replace(newFiList(cnt), BasicFunc.GetLongPath(fromFolder), fromFolder)
40:         curExt = BasicFunc.GetExt(newFiList(cnt), True)
50:         newfina = BasicFunc.AddSlash(toFolder, False, "\", True) & Replace(newFiList(cnt), fromFolder, "")
60:         If BasicFunc.FileEx(newfina, False) Then
70:             If curExt = ".txt" Then

80:                 If newFiList(cnt) = AccFile Then
90:                     If BasicFunc.FileEx(newfina, False) Then
100:                        ActStString = BasicFunc.GetTextFile(AccFile, 8, True, vbCrLf)
110:                        BasicFunc.PutTextFile(newfina, ActStString, True, 0, False, "")
                        Else
120:                        BasicFunc.CopyFile(newFiList(cnt), newfina, False, False, False, False, Nothing)
                        End If

                    End If
130:                If newFiList(cnt) = StammDatenFile Then

                    End If
                End If
140:            If curExt = ".ini" Then

150:                If newFiList(cnt) = OCTini Then
                    End If
                    If newFiList(cnt) = Treeini Then
                    End If
                    If newFiList(cnt) = NETini Then
                    End If

                End If
200:            If curExt = ".db" Then
220:                If newFiList(cnt) = TreeViewBackupFile Then
                        Dim anzold As Integer

240:                    anzold = Check4oldMeasurements()
                        ' A positive count from Check4oldMeasurements sets the TreeviewHasChanged
                        ' flag.
                        If anzold > 0 Then
260:                        TreeviewHasChanged = True
                        End If
                    End If

                End If
300:            If curExt = ".aes" Then
                    If newFiList(cnt) = MyAESTresor Then

                    End If

                End If
400:            If curExt = ".key" Then

410:                If newFiList(cnt) = PublicKeyFile Then

420:                    If Not BasicFunc.FileEx(toFolder & BasicFunc.GetFileName(PublicKeyFile, True, "\", False, 0), False) Then
430:                        BasicFunc.MoveFile(newFiList(cnt), newfina, False, True, 1)
                        Else
440:                        If BasicFunc.GetPath(newFiList(cnt), True, "\") = fromFolder Then
450:                            BasicFunc.Kill_(newFiList(cnt), 3, True)
                            End If
                        End If

                    End If
460:                If newFiList(cnt) = PrivateKeyFile Then

470:                    If Not BasicFunc.FileEx(toFolder & BasicFunc.GetFileName(PrivateKeyFile, True, "\", False, 0), False) Then

480:                        BasicFunc.MoveFile(newFiList(cnt), newfina, False, True, 1)
                        Else
490:                        If BasicFunc.GetPath(newFiList(cnt), True, "\") = fromFolder Then

                                ' The source key is deleted only when it lies directly in
                                ' fromFolder, so the key already in toFolder is the one kept.
                                BasicFunc.Kill_(newFiList(cnt), 3, True)
                            End If
                        End If

                    End If

                End If
            Else
600:            If Not (newFiList(cnt) = BasicFunc.iniFile Or BasicFunc.GetFileName(newFiList(cnt), True, "\", False, 0) = "LANLETRA-User.ini" Or newFiList(cnt) = AutoLoginFile Or newFiList(cnt) = tmpLangFile _
                  Or InStr(newFiList(cnt), "tresor-user.aes", CompareMethod.Text) > 1) Then

620:                If newFiList(cnt) = MyAESTresor Then

                        ' MyAESTresor is copied rather than moved, so the source copy stays in
                        ' fromFolder.
                        BasicFunc.CopyFile(newFiList(cnt), newfina, False, True, False, False, Nothing)
                    Else
640:                    If Not curExt = stdFileExt Then
                            ' Data files with stdFileExt are not moved here; the re-encryption
                            ' step below writes them to the target.
                            BasicFunc.MoveFile(newFiList(cnt), newfina, False, True, 1)
                        End If
                    End If
                End If
            End If

            ' This check sits outside the exists/missing branch, so every data file is re-saved
            ' under aesCommonKey whether or not its target already exists.
            If curExt = stdFileExt Then

680:            If copyfileLANLETRA(frm, newFiList(cnt), newfina, aesKey, aesCommonKey) Then
                    ' The source is deleted only when the re-encrypted copy was saved.
                    BasicFunc.Kill_(newFiList(cnt), 3, True)

                End If
700:            aesKey = TmpAESKey
            End If
        Next
720:    BasicFunc.killEmptyFolder(fromFolder, True)
        ' success starts as True and is returned on normal completion.
        Return success
L0:
        BasicFunc.WriteLog("ModLANLETRA.MoveLANLETRADataFolder: " & Err.Description, 0, Err.Number, Err.Erl, True)
        ' After an error, only the log entry tells the caller why False came back.
        Return False

    End Function
    ''' <summary>
    ''' Re-encrypts one data file. It sets aesKey to oldaesKey, loads the file into the form with
    ''' loadFile, switches aesKey to newaeskey, and saves to newFina with SaveFile. The old
    ''' last-write time goes to SaveFile as a string. The form is left holding the loaded record.
    ''' </summary>
    Public Function copyfileLANLETRA(ByRef frm As Form1, oldFiNa As String, newFina As String, oldaesKey As Byte(), newaeskey As Byte()) As Boolean
        copyfileLANLETRA = False

        Try
            ' CStr formats the timestamp in the current culture, and that text is what SaveFile
            ' receives.
            Dim LastWri As String = ""

10:         If BasicFunc.FileEx(oldFiNa, False) Then

20:             LastWri = CStr(File.GetLastWriteTime(oldFiNa))

30:             aesKey = oldaesKey
40:             LastLoadFiNa = ""

50:             loadFile(frm, oldFiNa, 0, "", "", False)

60:             HasChanged = True
70:             aesKey = newaeskey

80:             copyfileLANLETRA = SaveFile(frm, frm.cmbPatient.Text, newFina, False, False, "", False, LastWri, True)

90:             aesKey = oldaesKey
            Else
                ' A missing source gives False, so MoveLANLETRADataFolder does not delete anything
                ' for it.
                Return False

            End If

        Catch ex As Exception
            BasicFunc.WriteLog("ModLANLETRA.copyfileLANLETRA: " & ex.StackTrace & vbCrLf & ex.Message, BasicFunc.logmode, ex.HResult, Err.Erl, True)
            ' After an exception the global aesKey may still be newaeskey. MoveLANLETRADataFolder
            ' resets it after each call.
            copyfileLANLETRA = False
        End Try
    End Function

End Module
