' Form1 handlers for the notes box, several menu items, dropped files and the import of encrypted
' exam messages from mail. The mail path runs in order: GetAKFfromMail pulls raw messages through
' GetPatientMail, cuts the base64 attachment out of each ".akf.rsa" message and writes it into
' MyDocFolder, named after the file and the sender. ImportPatientenMail runs after those files are
' written. ImportMess decrypts one such file and saves it for a patient. The shared aesKey field
' is swapped for a per-message key and always restored afterwards, and lockNetTreeview is paired
' with unlockNetTreeview in Finally blocks.
Option Explicit On
Option Infer On
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml.XPath
Imports System.Drawing.Color
Imports System.Drawing.Imaging
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens frmNotepad modally with the current RTF and the patient name as title. NotepadUse = 99
    ''' marks the editing mode, and the dialog still holding 99 on return is taken as acceptance.
    ''' </summary>
    Private Sub RTB1_MouseUp(sender As Object, e As MouseEventArgs) Handles RTB1.MouseUp
        ' While kontextHilfe is set the click does nothing, like the other handlers that check it.
        If kontextHilfe Then Return
        If Not notChangeable Then
            Dim frmN = New frmNotepad
            frmN.NotepadUse = 99
            frmN.NotepadTitleText = cmbPatient.Text
            frmN.NotepadRTFinput = RTB1.Rtf
            frmN.RTB1.ForeColor = colText
            frmN.ShowDialog()
            If frmN.NotepadUse = 99 Then
                ' The returned text is read from NotepadRTFReturn through the frmNotepad type
                ' name, not from the frmN instance. HasChanged then marks the record as modified.
                RTB1.Rtf = frmNotepad.NotepadRTFReturn
                HasChanged = True
            End If

        Else
            ' When notChangeable is set the notes stay read-only and only the info message St(329)
            ' is shown.
            BasicFunc.MsgBox_(mellanoFontMSG, St(329), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Information, 0)
            Return
        End If
    End Sub

    Private Sub RTB1_TextChanged(sender As Object, e As EventArgs) Handles RTB1.TextChanged
        Try
            ' The placeholder text St(25) is drawn in the hint colour so it is not mistaken for
            ' real notes.
            If RTB1.Text = St(25) Then
                RTB1.ForeColor = colHintText
            Else
                RTB1.ForeColor = colText
            End If
            ' The save button is only touched while RTBTxtChanged is set and HasChanged is False.
            ' Both branches then leave it disabled: AutoSave sets False directly, and otherwise it
            ' is set to HasChanged, which is False here.
            If RTBTxtChanged Then
                If Not HasChanged Then
                    If AutoSave Then
                        cmdSave.Enabled = False
                    Else
                        cmdSave.Enabled = HasChanged
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are logged with their stack trace and swallowed, so a failing recolour never
            ' interrupts typing.
            WriteLog("Form1.RTB1_TextChanged: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub

    Private Sub TicketSysToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles TicketSysToolStripMenuItem.Click
        ' Both help menu items hand their configured URL to clsUpdate.Execute.
        clsUpdate.Execute(TicketsystemURL)
    End Sub

    Private Sub FAQToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FAQToolStripMenuItem.Click
        clsUpdate.Execute(FAQsystemURL)
    End Sub


    Private Sub ListeNeuAufbauenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ListeNeuAufbauenToolStripMenuItem.Click, AktualisierenToolStripMenuItem.Click
        If kontextHilfe Then Return
        ' Rebuilding is refused with message St(387) while lockNetTreeviewIsTrue reports the tree
        ' as locked. Otherwise the tree is rebuilt with all three UpdateTreeView flags set.
        If lockNetTreeviewIsTrue() Then
            BasicFunc.MsgBox_(mellanoFontMSG, St(387) + vbNewLine, Me, MessageBoxButtons.OK, St(94), MessageBoxIcon.Information, 0)
        Else
            UpdateTreeView(True, True, True)
        End If


    End Sub

    Private Sub PatientenMailHolenToolStripMenuItem_Click(sender As System.Object, e As EventArgs) Handles PatientenMailHolenToolStripMenuItem.Click
        If kontextHilfe Then Return
        ' Attachments are fetched first (False means a manual, not automatic, fetch), and only
        ' then is ImportPatientenMail run. The hourglass cursor covers both steps.
        ScreenMousePointer(Me, MousePointer.hourglass)
        GetAKFfromMail(False)
        ImportPatientenMail()
        ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    ''' <summary>
    ''' Handles files dropped on the form: files arrives as Object and must hold a String array. The
    ''' user logs in through frmLogin so that typedinPwd can unlock "Tresor.aes" in the folder of
    ''' the first dropped file.
    ''' </summary>
    Sub DragDropEvent(ByVal files As Object)
        Try
            Dim fileslist As String() = CType(files, String())
            Dim modifierkey As String
            ' The modifier key is read before the login dialog opens, so the CTRL state at drop
            ' time decides between opening a single file and copying all of them.
            modifierkey = BasicFunc.WinKey(True)
            Dim Count As Integer = 0
            Dim DecVec As Byte() = Nothing

            howToUseLoginFrm = loginas.chgDatafolder
            frmLogin.ShowDialog()
            frmLogin = Nothing

            ' The typed password becomes the key bytes for decrypting the Tresor.aes file next to
            ' the dropped files.
            DecVec = BasicFunc.TextString2ByteArray(typedinPwd, codepg)

            If BasicFunc.FileEx(GetPath(fileslist(0), True, "\") & "Tresor.aes", False) Then
                Dim TestDecString As String = clsCrypto.DecryptAES(BasicFunc.GetFileBinary(GetPath(fileslist(0), True, "\") & "Tresor.aes"), DecVec, 256)
                ' The decrypted Tresor text, not the password, becomes the key passed to every
                ' copy. An empty result also clears typedinPwd.
                DecVec = BasicFunc.TextString2ByteArray(TestDecString, CodePages.UTF8)
                If DecVec.Length = 0 Then typedinPwd = ""

                If UBound(fileslist) >= 0 Then

                    ' With CTRL held, only the first dropped file is opened through loadFile.
                    ' Nothing is copied.
                    If modifierkey = "CTRL" Then
                        loadFile(Me, fileslist(0), 0, "", "", False)
                    Else

                        lockNetTreeview(TreeView1, ImageList1, 20)


                        ' aesKey is restored after each copyfileLANLETRA call, so every file
                        ' starts from the same key whatever the previous copy left in the field.
                        Dim savedAesKey As Byte() = aesKey
                        For Count = 0 To UBound(fileslist)
                            ToolStripProgressBar1.Minimum = 0
                            ' The bar runs from 0 to the last index. For example, 3 files give
                            ' Maximum 2 and the values 0, 1 and 2.
                            ToolStripProgressBar1.Maximum = UBound(fileslist)
                            ToolStripProgressBar1.Value = Count
                            copyfileLANLETRA(Me, fileslist(Count), MyDocFolder & GetFileName(fileslist(Count), True, "\", False, 0), DecVec, aesKey)
                            aesKey = savedAesKey
                        Next
                        ' Assigning a new NodeSorter re-sorts the tree so the copied files appear
                        ' in order.
                        TreeView1.TreeViewNodeSorter = New ModLANLETRA.NodeSorter
                        TreeView1.Refresh()
                    End If
                End If

            Else
                ' Without Tresor.aes beside the dropped files, nothing is copied and message
                ' St(41) is shown.
                BasicFunc.MsgBox_(mellanoFontMSG, St(41), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
            End If

        Catch ex As Exception
            WriteLog("Form1.DragDropEvent: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        Finally
            ' The Finally block always resets the bar, unlocks the tree and restores the cursor,
            ' also on the paths that never locked the tree.
            ToolStripProgressBar1.Value = 0
            unlockNetTreeview(TreeView1, ImageList1, 20)
            ScreenMousePointer(Me, MousePointer.normal)
        End Try
    End Sub

    ''' <summary>
    ''' import a received message
    ''' </summary>
    ''' <param name="FiNa">passed file name should include absolute path</param>
    ''' <param name="PatName">name of patient like [PatName] without [PatNr], in Winows all incompatible chars to filename were replaced by !</param>
    ''' <param name="FromEmail">email-address of sender</param>
    Function ImportMess(ByVal FiNa As String, ByVal PatName As String, ByVal FromEmail As String) As Boolean

        Dim Temp() As Byte
        Dim Amess() As Byte = Nothing
        Dim NodeCount As Integer = 0

        Dim CryptOutput As String = ""
        Dim AKF_Text_ As String = ""
        ' Keeps the session key. The message key replaces aesKey only for the load step, and the
        ' Finally block puts this value back on every path.
        Dim savedAesKey As Byte() = aesKey
        Dim POS_Start As Integer = -1
        Dim Cryptbytes As Byte() = Nothing
        Dim Zeit As Date
        Dim Erstellungszeit As Date = Now()
        Dim Zugriffszeit As Date = Now()
        Dim Schreibzeit As Date = Now()
        Dim DateiEndung As String = ""
        Dim PatInfo As String = ""

        Dim studyInfo = initStammPatData()


        ' Keeps the received file's path, because FiNa is later reassigned to the new save name
        ' and the original must still be deleted after a successful save.
        Dim file_to_open As String = FiNa

        Try
            lockNetTreeview(TreeView1, ImageList1, 20)

            DateiEndung = GetFileName(FiNa, False, "\", False, 0)
            ' The part of the file name that Span cuts at "_" is taken as a time stamp when it is
            ' exactly 12 characters long.
            DateiEndung = Span(DateiEndung, "_", CompareMethod.Binary, 0L, False, True, 1L)

            If DateiEndung.Length = 12 Then
                ' The 12 digits are read as year (1–4), month (5–6), day (7–8), hour (9–10) and
                ' minute (11–12). They are rebuilt as "DD.MM.YYYY hh:mm" for CDate, which parses
                ' with the current culture.
                PatInfo = Mid_(DateiEndung, 7, 2) & "." & Mid_(DateiEndung, 5, 2) & "." & Left_(DateiEndung, 4) & " " & Mid_(DateiEndung, 9, 2) & ":" & Mid_(DateiEndung, 11, 2)
                Zeit = CDate(PatInfo)
                Erstellungszeit = Zeit
                Zugriffszeit = Zeit
                Schreibzeit = Zeit
            Else
                ' Without a time stamp in the name, the file system times are used for all three
                ' dates.
                Erstellungszeit = System.IO.File.GetCreationTime(FiNa)
                Zugriffszeit = System.IO.File.GetLastAccessTime(FiNa)
                Schreibzeit = System.IO.File.GetLastWriteTime(FiNa)
            End If

            Temp = BasicFunc.GetFileBinary(FiNa)
            ' NodeCount starts as the index of the last byte of the received file.
            NodeCount = Temp.Length - 1
            Dim privatKey_binary As Byte() = System.Convert.FromBase64String(BasicFunc.GetTextFile(PrivateKeyFile, 8, True, vbNewLine))
            ' The private key file holds base64 text encrypted with the session aesKey. It is
            ' decrypted into the RSA private key string used below.
            Dim EnCryptPrivKey As String = clsCrypto.DecryptStringFromBytes_Aes(privatKey_binary, aesKey, 256)
            REM verschlüsselte Nachricht gefunden
            If GetFileExt(FiNa, True, False) = ".rsa" Then
                ' For ".rsa" files, RSAAttached supplies the offset where the RSA-encrypted key
                ' block starts. For any other extension POS_Start stays -1.
                POS_Start = RSAAttached(Temp)
            End If

            REM unverschlüsselte oder geeignete Nachricht gefunden
            If GetFileExt(FiNa, True, False) = ".pwd" Then
                ' A ".pwd" file gets 0. The decryption branch below needs POS_Start > 0, so such a
                ' file is not imported here and the result stays False.
                POS_Start = 0
            End If

            REM verschlüsselte Nachricht gefunden
            If POS_Start > 0 Then
                ScreenMousePointer(Me, MousePointer.hourglass)
                ' The key block runs from POS_Start to the end of the file. For example, a
                ' 1000-byte file with POS_Start 900 gives NodeCount 999, so 100 bytes (indexes
                ' 900–999) are copied.
                Cryptbytes = New Byte(NodeCount - POS_Start + 1 - 1) {}
                NodeCount = NodeCount - POS_Start + 1
                Array.Copy(Temp, POS_Start, Cryptbytes, 0, NodeCount)
                REM passenden CryptKey finden
                CryptOutput = ByteArray2TextString(Cryptbytes, 1, CodePages._Default)
                ' Any "===" is reduced to "==" before the text is handed to RSA decryption.
                CryptOutput = Replace(CryptOutput, "===", "==")
                AKF_Text_ = crypt.RSADecryptMessage(CryptOutput, EnCryptPrivKey, clsCrypto.EncFromOS.Java)
                ' The decrypted text is the message's AES key. An empty result means no matching
                ' private key, and ImportMess is False.
                If AKF_Text_.Length > 0 Then
                    ScreenMousePointer(Me, MousePointer.hourglass)
                    ' From here aesKey holds the message key, so calls that read the field see it
                    ' until it is restored before SaveFile.
                    aesKey = TextString2ByteArray(AKF_Text_, codepg)
                    Dim arrFileAsByte() As Byte = GetFileBinary(FiNa)

                    ' EncFrom decides how many bytes before the key block are dropped. With
                    ' POS_Start 900, EncFrom 2 keeps 890 bytes and EncFrom 1 keeps 885. Any other
                    ' value leaves Amess Nothing, so nothing is saved.
                    If EncFrom = 2 Then
                        ReDim Amess(POS_Start - 11) 'ohne Zufallsbytes am Ende: POS_Start - 10 
                        Array.Copy(arrFileAsByte, 0, Amess, 0, POS_Start - 10)
                    End If
                    If EncFrom = 1 Then
                        ReDim Amess(POS_Start - 16) 'ohne Zufallsbytes am Ende: POS_Start - 10
                        Array.Copy(arrFileAsByte, 0, Amess, 0, POS_Start - 15)
                    End If
                    If Not IsNothing(Amess) Then
                        ' The message part is written under a new name built from the patient name
                        ' and the creation time.
                        FiNa = GetProfSaveFileName(Me, False, PatName, Erstellungszeit)
                        PutFileBinary(FiNa, Amess, True)

                        ScreenMousePointer(Me, MousePointer.hourglass)
                        ' A True from loadnCheckPatient makes the import fail. Otherwise the
                        ' session key is restored before SaveFile, so the record is stored under
                        ' the user's own key.
                        If loadnCheckPatient(FiNa, False, PatName, False) Then
                            ImportMess = False
                        Else
                            ScreenMousePointer(Me, MousePointer.hourglass)
                            aesKey = savedAesKey
                            If SaveFile(Me, cmbPatient.Text, FiNa, True, True, PatName, False, CStr(Erstellungszeit), False) Then
                                ImportMess = True
                                ' The received file is deleted only after SaveFile has succeeded.
                                Kill_(file_to_open, 3, True)
                            Else
                                ImportMess = False
                            End If
                        End If
                    End If
                    Amess = Nothing
                    ' The auto-reply goes out whenever a key was recovered, whether or not saving
                    ' succeeded. It is addressed through the master data of the patient now in
                    ' cmbPatient.
                    If autoreplyOnImport Then autoreply(GetMasterData(splitName(cmbPatient.Text, True).KdNr, "", ""))
                Else
                    ImportMess = False
                End If
            End If
        Catch ex As Exception
            ' Exit Try still runs the Finally block, so aesKey is restored after any failure.
            WriteLog("error in ModLANLETRA.ImportAllMess: " & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, 0, True)
            ImportMess = False
            Exit Try
        Finally
            aesKey = savedAesKey
        End Try

        Try
            ScreenMousePointer(Me, MousePointer.normal)
            ' After a successful import the patient is selected. If MasterDataEx finds no master
            ' data for the name and sender address, StammPat opens prefilled to create a new
            ' entry.
            If ImportMess Then
            Dim tmpname As String = PatName
            tmpname = formatNameText(tmpname, 3)
            If tmpname.Length > 0 Then cmbPatient.Text = tmpname
            studyInfo = splitName(tmpname, True)
            studyInfo.EMail = FromEmail
            If Not MasterDataEx(studyInfo) Then
                StammPat.DatahasChanged = False
                StammPat.tNName = cvtNothingStr(studyInfo.NachName)
                StammPat.tVName = cvtNothingStr(studyInfo.Vorname)
                StammPat.tEMail = cvtNothingStr(studyInfo.EMail)
                StammPat.NeuAnlegen = True
                StammPat.ShowDialog(Me)
            End If
            End If

            ScreenMousePointer(Me, MousePointer.hourglass)
        Catch ex As Exception
            WriteLog("Form1.ImportMess: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)

        Finally
            ' The tree lock taken at the start is released here on every path.
            unlockNetTreeview(TreeView1, ImageList1, 20)
            ScreenMousePointer(Me, MousePointer.normal)
        End Try


        ' If no branch assigned ImportMess, it returns the Boolean default, False.
        Return ImportMess
    End Function

    Function GetAKFfromMail(automatisch As Boolean) As Boolean
        ScreenMousePointer(Me, MousePointer.hourglass)
        Dim GetAkf As String() = Nothing
        ' The function's result is only ever assigned False. Callers learn about stored files
        ' through MyDocFolder, not through this value.
        GetAKFfromMail = False

        ' Each element holds one raw mail text, headers included. The status label is passed in so
        ' progress can be shown.
        GetAkf = GetPatientMail(Me, automatisch, ToolStripStatusLabel1)


        Dim tmp As String = ToolStripStatusLabel1.Text
        ToolStripStatusLabel1.Text = "Get exam from eMail ..."

        If Not IsNothing(GetAkf) AndAlso UBound(GetAkf) >= 0 Then
            Dim NameStart As Integer = 0
            Dim ContentEncoding As String = ""
            Dim ContentDisposition As String = ""
            Dim FileContent As String = ""
            Dim FileNameToStore As String = ""
            Dim SourceFrom As String = ""
            Dim TmpStr As String = ""
            Dim FileNameGet As String = ""
            Dim binByte As Byte() = Nothing

            ' A first element containing "Error" aborts only when more elements follow. A
            ' single-element result is scanned like a normal message.
            If InStr(GetAkf(0), "Error", CompareMethod.Text) > 0 Then
                If UBound(GetAkf) > 0 Then
                    ToolStripStatusLabel1.Text = GetAkf(0)
                    Return False
                End If
            End If

            Try

                ToolStripProgressBar1.Minimum = 0
                ToolStripProgressBar1.Maximum = UBound(GetAkf)


                For Nr As Integer = 0 To UBound(GetAkf)
                    ToolStripStatusLabel1.Text = GetAkf(Nr)
                    ToolStripProgressBar1.Value = Nr
                    Application.DoEvents()
                    ' Only messages whose text contains ".akf.rsa" anywhere (case-insensitive) are
                    ' processed. All others are skipped.
                    If InStr(GetAkf(Nr), ".akf.rsa", CompareMethod.Text) > 0 Then
                        SourceFrom = ""
                        ' The sender is taken from the reply-to header, searched with CRLF or with
                        ' bare LF line ends. If that is empty, the from header is used, cut at the
                        ' next LF.
                        If InStr(GetAkf(Nr), vbNewLine) > 0 Then
                            SourceFrom = Trim(GetPartStr(GetAkf(Nr), vbNewLine & "reply-to:", vbNewLine, True, False, False, True, 1L, False, False, False))
                        Else
                            SourceFrom = Trim(GetPartStr(GetAkf(Nr), vbLf & "reply-to:", vbLf, True, False, False, True, 1L, False, False, False))
                        End If
                        If SourceFrom.Length = 0 Then
                            SourceFrom = Mid_(GetAkf(Nr), InStr(GetAkf(Nr), "from:", CompareMethod.Text), 0)
                            SourceFrom = SpanS(SourceFrom, vbLf, CompareMethod.Binary, 1L, False)
                        End If
                        SourceFrom = Replace(SourceFrom, "from: ", "", 1, -1, CompareMethod.Text)
                        SourceFrom = Replace(SourceFrom, "from:", "", 1, -1, CompareMethod.Text)
                        SourceFrom = Replace(SourceFrom, vbLf, "", 1, -1, CompareMethod.Text)
                        SourceFrom = Replace(SourceFrom, vbCr, "", 1, -1, CompareMethod.Text)
                        SourceFrom = Trim(SourceFrom)
                        ' An address in angle brackets is reduced to its inner part, so "Name <x>"
                        ' becomes "x".
                        If InStr(SourceFrom, "<", CompareMethod.Binary) > 0 And InStr(SourceFrom, ">", CompareMethod.Binary) Then
                            SourceFrom = GetPartStr(SourceFrom, "<", ">", True, False, False, True, 1L, False, False, False)
                        End If

                        FileNameGet = GetPartStr(GetAkf(Nr), "filename=", ";", True, False, False, True, 1L, False, False, False)
                        FileNameGet = Replace(FileNameGet, Chr(34), "")
                        FileNameGet = Replace(FileNameGet, "'", "")
                        ' The attachment name is read from filename= up to ";", stripped of quotes
                        ' and then cut at "_" by Span.
                        FileNameGet = Span(FileNameGet, "_", CompareMethod.Binary, 0L, False, True, 1L)
                        NameStart = InStr(GetAkf(Nr), "name=", CompareMethod.Text)
                        ' Steps back from the first "name=" to the blank line before it, which is
                        ' the start of the attachment's header block. The header and body searches
                        ' begin there.
                        NameStart = InStrRev(GetAkf(Nr), vbNewLine & vbNewLine, NameStart)

                        ContentEncoding = GetPartStr(GetAkf(Nr), "Content-Transfer-Encoding:", vbNewLine, True, False, False, True, NameStart, False, False, False)
                        ContentDisposition = GetPartStr(GetAkf(Nr), "Content-Disposition:", vbNewLine, True, False, False, True, NameStart, False, False, False)

                        ' Moves from one blank-line-delimited block to the next. It keeps going
                        ' while a block is not empty and either has "-----" at characters 4–8 (a
                        ' boundary line) or is only a blank line, and it stops at the first real
                        ' content block or at an empty result.
                        Do
                            NameStart = InStr(NameStart + 1, GetAkf(Nr), vbNewLine & vbNewLine)
                            TmpStr = GetPartStr(GetAkf(Nr), vbNewLine & vbNewLine, vbNewLine & vbNewLine, True, False, True, True, NameStart, False, False, False)
                            FileContent = TmpStr

                        Loop While Not (FileContent.Length = 0 Or Not Mid_(FileContent, 4, 5) = "-----" And Not FileContent = vbNewLine & vbNewLine)

                        If FileContent.Length > 0 Then
                            ' The base64 body ends at the first line that starts with "---", the
                            ' next MIME boundary.
                            If InStr(FileContent, vbNewLine & "---", CompareMethod.Binary) > 0 Then
                                FileContent = Left_(FileContent, InStr(FileContent, vbNewLine & "---") - 1)
                            End If

                            binByte = Base642Byte(FileContent)
                            ' A file is only written when both a sender and decoded bytes exist.
                            If SourceFrom.Length > 0 And binByte.Length > 0 Then
                                SourceFrom = Replace(SourceFrom, "@", "_at_")
                                ' "@" becomes "_at_", and ToFileNamePart replaces invalid
                                ' characters. An existing name gets a running number from
                                ' AddLfdNr2Filename, so earlier downloads are never overwritten.
                                FileNameToStore = MyDocFolder & ToFileNamePart(FileNameGet) & "_" & ToFileNamePart(SourceFrom) & ".akf.RSA"
                                If FileEx(FileNameToStore, False) Then
                                    FileNameToStore = AddLfdNr2Filename(FileNameToStore, 3, 1, "_", "")
                                End If

                                PutFileBinary(FileNameToStore, binByte, True)
                            End If
                        End If
                    End If
                Next

                ' The AutoMailImportActive marker file is removed once all messages have been
                ' scanned.
                If FileEx(AutoMailImportActive, False) Then Kill_(AutoMailImportActive, 3, True)
                ToolStripProgressBar1.Value = ToolStripProgressBar1.Minimum

            Catch ex As Exception
                WriteLog("Form1.GetAKFfromMail: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
                GetAKFfromMail = False
                Exit Try

            Finally
                ToolStripStatusLabel1.Text = ""
            End Try
        End If

        ' The label text saved before the scan is restored after the Finally block has cleared it.
        ToolStripStatusLabel1.Text = tmp
        ScreenMousePointer(Me, MousePointer.normal)
    End Function

    ''' <summary>
    ''' Replaces each character that Path.GetInvalidFileNameChars reports with "!". For example, on
    ''' Windows "x:y" becomes "x!y". Valid text comes back unchanged.
    ''' </summary>
    Private Shared Function ToFileNamePart(ByVal value As String) As String
        Dim sb As New StringBuilder(value)
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
            sb.Replace(c, "!"c)
        Next
        Return sb.ToString()
    End Function

    Private Sub CopyValuesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyValuesToolStripMenuItem.Click
        ' Values are copied only while the patient selection is visible.
        If isSelPatVisible(Me) Then GetValues2Clipboard(TreeView1)
    End Sub

    Private Sub TreeView1_Validated(sender As Object, e As EventArgs) Handles TreeView1.Validated
        Try
            ' After tree changes, the tree lock is released unless dontunlockTVlock asks to keep
            ' it, and the change flag is cleared either way.
            If TreeviewHasChanged Then
                If Not dontunlockTVlock Then
                    unlockNetTreeview(TreeView1, ImageList1, 20)
                End If
                TreeviewHasChanged = False

            End If
        Catch ex As Exception
            WriteLog("Form1.TreeView1_Validated: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub CurMeasureToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CurMeasureToolStripMenuItem.Click
        If kontextHilfe Then Return
        Try
            ' Saves the current measurement as a JPEG at a path the user picks. saveAKFjpg is
            ' called with AKFsymbol.NotSet, and a cancelled dialog does nothing.
            Dim TreeDiaShot As New Windows.Forms.SaveFileDialog()
            TreeDiaShot.Filter = "jpeg-Grafik (*.jpg)|*.jpg|All files (*.*)|*.*"
            TreeDiaShot.Title = St(226)
            TreeDiaShot.CheckPathExists = True
            Dim tmpFi As String
            If TreeDiaShot.ShowDialog() = Windows.Forms.DialogResult.OK Then
                tmpFi = TreeDiaShot.FileName
                If tmpFi.Length > 0 Then saveAKFjpg(tmpFi, AKFsymbol.NotSet)
            End If
        Catch ex As Exception
            WriteLog("Form1.CurMeasureToolStripMenuItem_Click: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub NotepadToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NotepadToolStripMenuItem.Click
        If kontextHilfe Then Return
        Dim modifierkey As String
        modifierkey = BasicFunc.WinKey(True)
        ' Only the result of the second WinKey call decides the branch.
        modifierkey = BasicFunc.WinKey(True)

        ' With CTRL, the ini, log, master data and account files each open in their own notepad
        ' thread, 100 ms apart. The local ini file is only opened when it differs from iniFile.
        If modifierkey = "CTRL" Then
            If localinifile <> iniFile Then
                startNotepadThread(10, localinifile)
                BasicFunc.Pause2(100)
            End If
            startNotepadThread(10, iniFile)
            BasicFunc.Pause2(100)
            startNotepadThread(10, BasicFunc.LogFileName)
            BasicFunc.Pause2(100)
            startNotepadThread(10, StammDatenFile)
            BasicFunc.Pause2(100)
            startNotepadThread(10, AccFile)
        Else
            ' Without CTRL a single notepad in mode 99 opens with a blank argument.
            startNotepadThread(99, " ")
            BasicFunc.Pause2(100)
        End If

    End Sub

    Private Sub PBLogoMellano_Click(sender As System.Object, e As System.EventArgs) Handles PBLogoMellano.Click
        Dim vURL As String = mellanoURL
        ' Clicking the logo opens the configured web address through clsUpdate.Execute.
        clsUpdate.Execute(vURL)
    End Sub

    ''' <summary>
    ''' These KeyUp handlers pass the key to Form1_KeyUp so form shortcuts keep working while a
    ''' control has focus, then give the focus back to the form.
    ''' </summary>
    Private Sub cbHori_Keyup(sender As Object, e As KeyEventArgs) Handles cbHori.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when attached with AddHandler.
    ''' </summary>
    Private Sub cbMark_Keyup(sender As Object, e As KeyEventArgs)
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub cbVert_Keyup(sender As Object, e As KeyEventArgs) Handles cbVert.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub cbWatchDistance_Keyup(sender As Object, e As KeyEventArgs) Handles cbWatchDistance.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub CheckBox1_Keyup(sender As Object, e As KeyEventArgs) Handles CheckBox1.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub CheckBox2_Keyup(sender As Object, e As KeyEventArgs) Handles CheckBox2.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub cmdNull_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmdNull.KeyPress
        ' Any key press on cmdNull moves the focus to the patient box.
        cmbPatient.Focus()

    End Sub

    Private Sub cmdNull_KeyUp(sender As Object, e As KeyEventArgs) Handles cmdNull.KeyUp
        Form1_KeyUp(sender, e)
        ' Focus returns to the form unless CTRL is still held, so CTRL combinations can continue
        ' on cmdNull.
        If BasicFunc.WinKey(True) <> "CTRL" Then Me.Focus()
    End Sub

    Private Sub cmdOpen_Keyup(sender As Object, e As KeyEventArgs) Handles cmdOpen.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub cmdPrint_Keyup(sender As Object, e As KeyEventArgs) Handles cmdPrint.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub cmdSave_Keyup(sender As Object, e As KeyEventArgs) Handles cmdSave.KeyUp
        Form1_KeyUp(sender, e)
        Me.Focus()
    End Sub

    Private Sub LA_Keyup(sender As Object, e As KeyEventArgs) Handles LA.KeyUp
        ' Keys on LA and RA are suppressed and not forwarded to Form1_KeyUp. The focus simply
        ' returns to the form.
        e.SuppressKeyPress = True
        Me.Focus()
    End Sub

    Private Sub RA_Keyup(sender As Object, e As KeyEventArgs) Handles RA.KeyUp
        e.SuppressKeyPress = True
        Me.Focus()
    End Sub
End Class
