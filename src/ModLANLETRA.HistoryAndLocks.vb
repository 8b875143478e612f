' Reads the masterdata text file, whose records sit under bracketed keys, and turns it into arrays
' of records or display names through GetMasterData, calling Application.DoEvents inside its
' loops. StammPatSetValue copies one named value into a StammPatDataStrk field. History text is
' AES-encrypted with aesKey into one file per key in HistoryFolder and read back the same way. The
' tree view is shared through TreeViewLockFile: lockNetTreeview takes the lock and
' unlockNetTreeview saves the tree and deletes the file, so the two are called as a pair. Measure
' files are locked through entries in NETini and clsNetwork.
Imports System.Management
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.Mail
Partial Module ModLANLETRA


    ''' <summary>
    ''' Collects every undeleted record. Each one is read twice, first by key to check the deleted
    ''' flag and then by last and first name to fill the rest. ret grows after every record, so a
    ''' successful result ends with one unfilled slot. With background True the progress bar is left
    ''' alone, but the status label still changes.
    ''' </summary>
    Public Function GetAllMasterdata(maxNumber As Integer, Optional background As Boolean = False) As StammPatDataStrk()
        Dim ret(0) As StammPatDataStrk
        Dim stammstrk As StammPatDataStrk
        ' Saved so Finally can restore the label.
        Dim CurStaticStatus As String = Form1.ToolStripStatusLabel1.Text
        Dim StammTxt As String
        Dim KDNr As String, cnt As Integer, stammlst As String
        Dim Trennstr As String
        Dim idx As Integer
        ' Text before the first line starting with '[' is cut off. Each pass reads the key between
        ' '[' and ']' and removes the first case-insensitive match of '[key]' plus the text up to
        ' the next '['. Keys without a positive numeric value are dropped without a lookup.
        Try
            Form1.ToolStripStatusLabel1.Text = "Get all masterdata ..."
            WriteLog("Do ModLANLETRA.GetAllMasterdata")
10:         stammstrk = initStammPatData()
20:         StammTxt = GetTextFile(StammDatenFile)
30:         If StammTxt Is Nothing Then
40:             ret(0) = stammstrk
                Exit Try
            End If
50:         idx = 0
60:         cnt = 0
70:         StammTxt = Mid_(StammTxt, InStr(StammTxt, vbLf & "["))
80:         KDNr = ""
90:         stammlst = ""
100:        If background = False Then
110:            Form1.ToolStripProgressBar1.Minimum = 0
120:            Form1.ToolStripProgressBar1.Maximum = maxNumber
            End If
130:        While InStr(StammTxt, vbLf & "[") > 0 And StammTxt.Length > 0
140:            KDNr = GetPartStr(StammTxt, "[", "]")
150:            If Val_(KDNr) > 0 Then
160:                stammstrk = GetMasterData(KDNr, "", "")
170:                If stammstrk.deleted = False Then
180:                    stammstrk = GetMasterData("", stammstrk.NachName, stammstrk.Vorname) 'read rest of data
190:                    ret(cnt) = stammstrk
200:                    cnt += 1
210:                    ReDim Preserve ret(cnt)
                    End If
220:                If background = False Then
230:                    If CInt(cnt / 2) > Form1.ToolStripProgressBar1.Maximum Then
                            ' The bar shows cnt / 2 and grows past its maximum: maxNumber 100 and
                            ' cnt 202 give 101, so Maximum becomes 111.
                            Form1.ToolStripProgressBar1.Maximum = CInt(cnt / 2) + 10

                        End If
240:                    Form1.ToolStripProgressBar1.Value = cnt / 2
                    End If
                End If
250:            Trennstr = "[" & KDNr & "]"
260:            Trennstr = Trennstr & GetPartStr(StammTxt, "]", "[")
270:            StammTxt = Replace(StammTxt, Trennstr, "", 1, 1, CompareMethod.Text)
280:            Application.DoEvents()
            End While
        Catch ex As Exception
            WriteLog("modLANLETRA.GetAllMasterdata: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl)
            ' The caller gets Nothing, not a partial array.
            ret = Nothing
        Finally
            Form1.ToolStripStatusLabel1.Text = CurStaticStatus
            WriteLog("Done ModLANLETRA.GetAllMasterdata")
        End Try
        Return ret
    End Function
    'Holt alle Namen aus der StammDatenFile
    Public Function GetStammDataNames(pb As ToolStripProgressBar) As String()
        ' Through ender and Resume Next, a failing statement is logged and skipped, so a partly
        ' filled array can still be returned.
        On Error GoTo ender
        WriteLog("Do ModLANLETRA.GetStammDataNames")
1:      Dim sRet(0) As String
2:      Dim sArr() As String
        Dim i As Integer
        Dim stamp As StammPatDataStrk

        Dim Trenner As String
        Dim StammTxt As String

3:      StammTxt = GetTextFile(StammDatenFile)
10:     StammTxt = GetPartStr(StammTxt, "[Keys]", "[", , , , True)
20:     Trenner = vbCrLf

30:     If InStr(StammTxt, Trenner) = 0 Then
40:         Trenner = vbCr
50:         If InStr(StammTxt, Trenner) = 0 Then
60:             Trenner = vbLf
70:             If InStr(StammTxt, Trenner) = 0 Then
                    ' With no line break the section is at most one line, and the one-element
                    ' array returns unassigned.
                    Return sRet
                End If
            End If
        End If

80:     sArr = Split(StammTxt, Trenner)
        ' The [Keys] section is split on the first separator found among CRLF, CR and LF, and each
        ' 'key=value' line is reduced to its value. That value is the GetMasterData key, and the
        ' result is the getName name at the same index. Empty lines give ''.
        i = 0
90:     ReDim sRet(UBound(sArr))

110:    For i = 0 To UBound(sArr)
120:        sRet(i) = ""
130:        If InStr(sArr(i), "=") > 0 Then sArr(i) = Mid_(sArr(i), InStr(sArr(i), "=") + 1)
            Application.DoEvents()
        Next

140:    pb.Minimum = 0
150:    pb.Maximum = UBound(sArr)
160:    For i = 0 To UBound(sArr)
170:        pb.Value = i
180:        If sArr(i).Length > 0 Then
190:            stamp = GetMasterData(sArr(i), "", "")
200:            sRet(i) = getName(stamp.NachName, stamp.Vorname)
            End If
            Application.DoEvents()
        Next
        pb.Value = 0
        WriteLog("Done ModLANLETRA.GetStammDataNames")
        Return sRet
ender:
        WriteLog("ModLANLETRA.GetStammDataNames: " & Err.Description, logmode, Err.Number, Err.Erl)
        Resume Next
    End Function

    ''' <summary>
    ''' Assigns wert to the field named by itm, ignoring case, and ignores unknown names. And binds
    ''' tighter than Or, so each test reads (writeIfEmpty And field empty) Or not writeIfEmpty. With
    ''' writeIfEmpty True, a field holding 'X' keeps it.
    ''' </summary>
    Public Sub StammPatSetValue(ByRef ret As StammPatDataStrk, itm As String, wert As String, Optional writeIfEmpty As Boolean = False)
        WriteLog("Do ModLANLETRA.StammPatSetValue")
        On Error GoTo ender
10:     itm = LCase(itm)
        Select Case itm
            ' Any wert other than 'true', in any case, clears the flag.
            Case "deleted", "delete" 'case delete...
20:             ret.deleted = False
30:             If LCase(wert) = "true" Then ret.deleted = True
            Case "kdnr", "key"
40:             If writeIfEmpty = True And cvtNothingStr(ret.KdNr) = "" Or writeIfEmpty = False Then
50:                 ret.KdNr = wert
                End If
            Case "nachname"
60:             If writeIfEmpty = True And cvtNothingStr(ret.NachName) = "" Or writeIfEmpty = False Then
70:                 ret.NachName = wert
                End If
            Case "vorname"
80:             If writeIfEmpty = True And cvtNothingStr(ret.Vorname) = "" Or writeIfEmpty = False Then
90:                 ret.Vorname = wert
                End If
            Case "bday"
100:            If writeIfEmpty = True And cvtNothingStr(ret.BDay) = "" Or writeIfEmpty = False Then
110:                ret.BDay = wert
                End If
            Case "sex"
120:            If writeIfEmpty = True And cvtNothingStr(ret.Sex) = "" Or writeIfEmpty = False Then
130:                ret.Sex = wert
                End If
            Case "strasse"
140:            If writeIfEmpty = True And cvtNothingStr(ret.Strasse) = "" Or writeIfEmpty = False Then
150:                ret.Strasse = wert
                End If
            Case "plz"
160:            If writeIfEmpty = True And cvtNothingStr(ret.Plz) = "" Or writeIfEmpty = False Then
170:                ret.Plz = wert
                End If
            Case "ort"
180:            If writeIfEmpty = True And cvtNothingStr(ret.Ort) = "" Or writeIfEmpty = False Then
190:                ret.Ort = wert
                End If
            Case "salut"
200:            If writeIfEmpty = True And cvtNothingStr(ret.Salutation) = "" Or writeIfEmpty = False Then
210:                ret.Salutation = wert
                End If
            Case "title"
220:            If writeIfEmpty = True And cvtNothingStr(ret.Title) = "" Or writeIfEmpty = False Then
230:                ret.Title = wert
                End If
            Case "email"
240:            If writeIfEmpty = True And cvtNothingStr(ret.EMail) = "" Or writeIfEmpty = False Then
250:                ret.EMail = wert
                End If
            Case "mobile"
260:            If writeIfEmpty = True And cvtNothingStr(ret.Mobile) = "" Or writeIfEmpty = False Then
270:                ret.Mobile = wert
                End If
            Case "tel"
280:            If writeIfEmpty = True And cvtNothingStr(ret.Tel) = "" Or writeIfEmpty = False Then
290:                ret.Tel = wert
                End If
            ' The test is always true, so reminderlevel is always overwritten.
            Case "remlevel"
300:            If writeIfEmpty = True Or writeIfEmpty = False Then
310:                ret.reminderlevel = wert
                End If
        End Select
        Exit Sub
ender:
        WriteLog("ModLANLETRA.StammpatSetValue: " & Err.Description, logmode, Err.Number, Err.Erl)
        Resume Next
    End Sub


    ''' <summary>
    ''' The encrypted string goes as bytes to HistoryFolder &amp; Kdnr &amp; '.rtf'. No separator is
    ''' added, so HistoryFolder must end with one. Empty text returns True and leaves any existing
    ''' file untouched. Exceptions are logged and give False.
    ''' </summary>
    Public Function saveRTBHistory(Kdnr As String, TextRTF As String) As Boolean
        Dim ok As Boolean = False

        If TextRTF.Length = 0 Then saveRTBHistory = True : Exit Function
        Try

            Dim Base64Tx As String = clsCrypto.EncryptAESString2String(TextRTF, aesKey)
            If Not FolderEx(HistoryFolder) Then
                CreateDir(HistoryFolder)
            End If
            ok = PutFileBinary(HistoryFolder & Kdnr & ".rtf", TextString2ByteArray(Base64Tx))
            Return ok
        Catch ex As Exception
            WriteLog("ModLANLETRA.saveRTBHistory: " & Err.Description, 0)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An empty key, a missing file, a Nothing read and any exception all give '' without logging.
    ''' A failure therefore looks like empty history.
    ''' </summary>
    Public Function loadRTBHistory(Kdnr As String) As String
        Dim tmpHist() As Byte
        Dim Base64Tx As String
        Dim ret As String = ""

        If Kdnr.Length = 0 Then Return ""
        Dim FiNa As String = HistoryFolder & Kdnr & ".rtf"
        Try
            If FileEx(FiNa) = True Then
                tmpHist = GetFileBinary(FiNa)
                If Not IsNothing(tmpHist) Then
                    Base64Tx = ByteArray2TextString(tmpHist)
                    ret = clsCrypto.DecryptAESString2String(Base64Tx, aesKey)
                End If
            End If
            Return ret
        Catch ex As Exception
            Return ""
        End Try
    End Function

    '***Section Badewanne********************
    '//////////Lock NetTreeview/////////////////
    Public Function lockNetTreeviewIsMe(Optional FiNa As String = "") As Boolean
        Dim ret As String
        Try
            ' Without network use, every caller counts as the holder.
            If ignoreNetwork = True Then
                Return True
            End If
            Dim iniret2 As String
            ' Without a name, the content of TreeViewLockFile is compared with CurrentUserAndHost,
            ' and an empty file means no holder. With a name, the owner from
            ' clsNetwork.GetFileOwner is compared instead.
            If FiNa.Length = 0 Then
                iniret2 = GetTextFile(TreeViewLockFile)
                If iniret2.Length = 0 Then Return False
                ' The lock file holds domain and user of the session that wrote it.
                If iniret2 = CurrentUserAndHost Then Return True
                Return False
            End If
            ret = clsNetwork.GetFileOwner(FiNa)
            If ret = CurrentUserAndHost Then Return True
            Return False
        Catch ex As Exception
            WriteLog("ModLANLETRA.lockNettreeviewIsMe: " & ex.StackTrace & vbNewLine & ex.Message, logmode)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' If this session already holds the lock, it returns True without reloading. Otherwise it
    ''' waits about 1003 ms per try while the lock file exists and gives False after Versuche tries,
    ''' about 20 seconds by default. Then it loads the tree from the backup, writes
    ''' CurrentUserAndHost into the lock file and calls GetTViewData.
    ''' </summary>
    Public Function lockNetTreeview(ByRef tv As TreeView, ByRef il As ImageList, Optional Versuche As Integer = 20) As Boolean
        Dim zähler As Integer
        ' Declared outside the Try so the error log can report the number of waits.
        zähler = 0
        If ignoreNetwork = True Then
            Return True
        End If
        Try
            Dim ret As Boolean
10:         ret = False
15:         tv.BeginUpdate()
20:         dontunlockTVlock = True
30:         If ignoreNetwork = True Then
                Return True
            End If
40:         If lockNetTreeviewIsMe() = True Then
                Return True
            End If
50:         While FileEx(TreeViewLockFile) = True

60:             Pause2(1000 + 3)
70:             zähler = zähler + 1
80:             If zähler = Versuche Then
                    Return False
                End If
            End While
90:         TreeviewLoad(tv, TreeViewBackupFile, aesKey, il, app4eyesFont, app4eyesFont.Height * 1.25)
100:        PutTextFile(TreeViewLockFile, CurrentUserAndHost)
110:        GetTViewData(Nothing, Nothing)
            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.lockNetTreeview: (Versuche): " & zähler & vbNewLine & " " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl)
            Return False
        Finally
            ' Finally also runs on every early Return, so BeginUpdate is always matched.
            tv.EndUpdate()
        End Try
    End Function
    ''' <summary>
    ''' With ignoreNetwork, this only saves. Otherwise, on each of up to Versuche passes, a lock
    ''' file owned by this session triggers a save and PutTViewData, and the file is deleted 100 ms
    ''' later. A foreign lock is re-checked after 200 ms. A missing file counts as success without
    ''' saving.
    ''' </summary>
    Public Function unlockNetTreeview(ByRef tv As TreeView, ByRef il As ImageList, Optional Versuche As Integer = 20) As Boolean
        On Error GoTo ender
        Dim local_counter As Integer = 0
        Dim ret2 As Boolean = False
10:     If ignoreNetwork = True Then
20:         TreeviewSave(tv, TreeViewBackupFile, aesKey, il)
30:         PutTViewData(Nothing, Nothing)
            Return True
        End If
40:     For local_counter = 1 To Versuche
50:         If FileEx(TreeViewLockFile) = True Then
60:             If lockNetTreeviewIsMe() = True Then
70:                 TreeviewSave(tv, TreeViewBackupFile, aesKey, il)
80:                 PutTViewData(Nothing, Nothing)
90:                 Pause2(100)
100:                If Kill_(TreeViewLockFile) = True Then
                        ret2 = True
                    Else
                        ret2 = False
                    End If

                End If   'Ende der wanne
110:            Pause2(200)
            Else 'file gibt es nicht
                ret2 = True
            End If
120:        If ret2 = True Then Exit For
        Next
130:    If ret2 = False Then
140:        dontunlockTVlock = False
        End If
        ' dontunlockTVlock is cleared only when the release failed.
        Return ret2
' Resume Next skips only the failing statement, so a failed save still goes on to delete the lock
' file.
ender:
        WriteLog("ModLANLETRA.unlockNetTreeview: " & Err.Description, logmode, Err.Number, Err.Erl)
        Resume Next
    End Function
    '***End Of Section Badewanne********************
    '//////////Lock Measurefile/////////////////
    Public Function lockMeasureFile(FiNa As String) As Boolean
        ' Stays False when ignoreNetwork is True.
        Dim ret As Boolean = False

        Try
10:         If ignoreNetwork = False Then
20:             Dim MeasureFileLastModified = File.GetLastWriteTime(FiNa)
                ' Only a file written today gets NETini entries keyed by its name: the hex
                ' SerialHash, the time, and domain and user. After that, clsNetwork.fileLock runs
                ' and its result is unused. An older file gives True with no entries.
                If isSameDay(MeasureFileLastModified, Now.Date) Then
30:                 ret = WriteToIniFile(NETini, "Files", GetFileName(FiNa), cvtBase642Hex(SerialHash))
40:                 If ret = True Then
50:                     ret = WriteToIniFile(NETini, "Lock Time", GetFileName(FiNa), Now())
60:                     ret = WriteToIniFile(NETini, "Locked by", GetFileName(FiNa), System.Environment.UserDomainName.ToString + "\" + System.Environment.UserName.ToString())
70:                     If ret = True Then
                            clsNetwork.fileLock(FiNa)
                        End If
                    End If
                Else
80:                 ret = True
                End If
            End If
        Catch ex As Exception
            ret = False
            WriteLog("ModLANLETRA.lockMeasureFile: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' With a name, this blanks the three NETini entries and returns clsNetwork.fileUnLock's
    ''' result. With an empty name, it returns False.
    ''' </summary>
    Public Function unlockMeasureFile(FiNa As String) As Boolean
        Dim ret As Boolean = False
        Dim Tx As String
10:     Dim localFileName As String = GetFileName(FiNa)
        ' For an empty name, each [Files] line holding this machine's hex SerialHash becomes
        ' MyDocFolder plus Span's text. Every existing path is then passed back here with a name,
        ' so the recursion is one level deep.
        Dim fl() As String
        Dim i As Integer
        Try
20:         If ignoreNetwork = False Then

30:             If FiNa.Length = 0 Then
40:                 Tx = GetTextFile(NETini)
50:                 Tx = GetPartStr(Tx, "[Files]", "[", , , , True)
60:                 fl = Split(Tx, vbNewLine)

70:                 i = 0
80:                 For i = 0 To UBound(fl)
90:                     If InStr(fl(i), cvtBase642Hex(SerialHash)) > 0 Then
100:                        fl(i) = MyDocFolder & Span(fl(i), "=", , 0)
                        End If
                    Next
110:                For i = 0 To UBound(fl)
120:                    If InStr(fl(i), MyDocFolder) > 0 Then
130:                        If FileEx(fl(i)) = True Then
140:                            unlockMeasureFile(fl(i))
                            End If
                        End If
                    Next

                Else
150:                ret = WriteToIniFile(NETini, "Files", localFileName, "", , True)
160:                WriteToIniFile(NETini, "Lock Time", localFileName, "", , True)
170:                WriteToIniFile(NETini, "Locked by", localFileName, "", , True)
                    ret = clsNetwork.fileUnLock(FiNa)
                End If


            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.unlockMeasureFile: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl)
            ret = False
        End Try
        Return ret

    End Function

End Module
