' Gathers helpers for the main form and its patient data. They compute Amsler results for the left
' and right eye and join the current patient values, add formatted patient names to the patient
' list, and fetch public keys by e-mail with a backup server and an ini-file cache. They also
' clear stored lock times and delete empty measure files under MyDocFolder, and build dated save
' file names. All of them rely on module-level settings such as MyDocFolder, stdFileExt, NETini
' and myPubKeyFile.
Imports System.IO
Imports System.Management
Imports System.Web
Imports Microsoft.Win32
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Reflection

Partial Module ModLANLETRA

    '-----------

    Public Function Calculate2Amsler(ByRef frm As Form1, ByRef tv As TreeView, bRetNurTexte As Boolean, Optional refreshPic As Boolean = False) As String
        ' Runs the left eye (side 1) and then the right eye (side 2) through CalculateAmsler, each
        ' with its own field and scotoma data. The returned text is not an error message: it is
        ' the current patient values for indexes 0 and 1 joined by MyDeli.
        Dim errTxt As String = ""

        '----------links----------
        CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, tv, bRetNurTexte, False, 1)
        '----------rechts---------
        CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, tv, bRetNurTexte, False, 2)

        errTxt = getCurrentPatValues(0) & MyDeli & getCurrentPatValues(1)
        Return errTxt
    End Function
    Sub cmbPatAdd(ByRef frm As Form1, ByVal strName As String)
        Try
            WriteLog("Do ModLANLETRA.cmbPatAdd", 1100, 0, 0, True)
            ' The name is normalized before both the lookup and the insert, so the list holds the
            ' formatted form and differently typed spellings of one name can match the same entry.
            Dim name As String = formatNameText(strName, 0)
            Dim index As Integer
            Dim stamm As StammPatDataStrk = GetNamesFromStamm(name)
            index = frm.cmbPatient.FindStringExact(name)
            ' FindStringExact matches the whole name, so only an existing entry with the same
            ' name counts as present and is not added again.
            If index < 0 And name.Length > 0 Then
                frm.cmbPatient.Items.Add(name) 'add new patient if not exist
                ' The patient master data is flagged as changed only when an entry was actually
                ' added.
                StammPat.DatahasChanged = True
            End If
        Catch ex As System.Exception
            WriteLog("ModLANLETRA.cmbPatAdd: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        Finally
            WriteLog("Done ModLANLETRA.cmbPatAdd", 1100, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' An empty address returns an empty string without any network call.
    ''' </summary>
    Public Function GetPubKey(Email As String) As String
        Dim strRet As String = ""
        If Email.Length > 0 Then
            Dim myPubKeydownload As String = ""
            myPubKeydownload = clsNetwork.GetHttpFile(UrlPubKeys & Email, False, "", 5000, "")
            ' The backup server is tried only when the primary download produced a file with no
            ' text. If no file came back at all, the key cached in the ini file is returned
            ' instead.
            If FileEx(myPubKeydownload, False) Then
                strRet = GetTextFile(myPubKeydownload, 8, True, vbCrLf)
                If strRet.Length = 0 Then
                    'try the backup server
                    myPubKeydownload = clsNetwork.GetHttpFile(UrlPubKeysBck & Email, False, "", 5000, "")
                    If FileEx(myPubKeydownload, False) Then
                        strRet = GetTextFile(myPubKeydownload, 8, True, vbCrLf)
                        If strRet.Length > 0 Then
                            ' Each key that is read successfully is cached under the e-mail
                            ' section, so later offline calls can fall back to it.
                            WriteToIniFile(myPubKeyFile, Email, "PubKey", strRet, 3, False, "", 0)
                        End If
                    End If
                Else
                    WriteToIniFile(myPubKeyFile, Email, "PubKey", strRet, 3, False, "", 0)
                End If
            Else
                strRet = ReadFromIniFile(myPubKeyFile, Email, "PubKey", "", IniRetVal.Text, "", 0)
            End If
        End If
        Return strRet
    End Function

    ''' <summary>
    ''' Files whose stored lock time is set, other than "none" or "01.01.1900", get unlocked.
    ''' Zero-length files are deleted. Entries ending in "\" are skipped as folders.
    ''' </summary>
    Public Function cleanMeasureFileLocks(Optional PrgBar As ToolStripProgressBar = Nothing, Optional PrgLabel As ToolStripLabel = Nothing) As Boolean
        On Error GoTo L0
        WriteLog("ModLANLETRA.cleanMeasureFileLocks: start", 1100, 0, 0, True)
        Dim ret As Boolean = False
        Dim CurrentUserAndHost As String = ModLANLETRA.CurrentUserAndHost
        Dim SerningNumberHex As String = cvtBase642Hex(ModLANLETRA.SerialHash)
        Dim filesIn As String() = GetSubFiles(MyDocFolder, "*" & stdFileExt, 1, True, True)
        ' No file list at all counts as success. After a full pass the function returns ret, which
        ' keeps its initial False.
        If filesIn Is Nothing Then Return True
        Dim OldPrgText As String = ""
        If PrgLabel IsNot Nothing Then
            OldPrgText = PrgLabel.Text
            PrgLabel.Text = "Clean measure file locks..."
        End If
        Dim pdfNameOrg As String = ""
        Dim strLockTime As String = ""
        Dim i As Integer = 0
        ' The progress range runs from 1 to the file count, so index i shows as i+1. For example,
        ' 5 files give UBound 4 and a maximum of 5.
        If PrgBar IsNot Nothing Then
10:         PrgBar.Minimum = 1
20:         PrgBar.Maximum = UBound(filesIn) + 1
        End If
30:     For i = 0 To UBound(filesIn)
35:         Application.DoEvents()
37:         If Right_(filesIn(i), 1) <> "\" Then '	this is a file :)
40:             pdfNameOrg = GetFileName(filesIn(i), True, "\", False, 0)

50:             strLockTime = ReadFromIniFile(NETini, "Lock Time", pdfNameOrg, "", IniRetVal.Text, "", 0)
60:             If strLockTime = "none" Then strLockTime = ""
70:             If strLockTime = "01.01.1900" Then strLockTime = ""

80:             If strLockTime.Length > 0 Then
90:                 unlockMeasureFile(filesIn(i))
                End If
                If PrgBar IsNot Nothing Then
100:                PrgBar.Value = i + 1
                End If
110:            If FileLen(filesIn(i)) = 0 Then
120:                If Kill_(filesIn(i), 3, True) Then
130:                    WriteLog("cleanMeasureFileLocks: file killed due to length = 0: " & vbNewLine & "  " & filesIn(i), logmode, 0, 0, True)
                    End If
                End If
            End If
        Next

        If PrgBar IsNot Nothing Then
150:        PrgBar.Value = PrgBar.Minimum
        End If
        If PrgLabel IsNot Nothing Then PrgLabel.Text = OldPrgText
        WriteLog("ModLANLETRA.cleanMeasureFileLocks: done", 900, 0, 0, True)
        Return ret
' Logs the numbered label of the failing line through Erl. Resume Next then continues with the
' following statement, so one failing file does not stop the loop.
L0:     WriteLog("modLANLETRA.cleanMeasureFileLocks: " & Err().Description, logmode, Err().Number, Err().Erl, True)
        Resume Next
    End Function


    Function GetProfSaveFileName(ByRef frm As Form1, Optional ohnelfdNr As Boolean = False, Optional PatName As String = "", Optional datum As Date = Nothing) As String
        Dim strReturn As String = MyDocFolder
        Dim strDatum As String = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00")
        ' Nothing leaves datum at the Date default, which keeps today's date.
        If Not datum = Nothing Then strDatum = datum.ToString("yyyy-MM-dd")
        If PatName.Length = 0 Then
            strReturn = strReturn & frm.cmbPatient.Text & "_" & strDatum & stdFileExt
        Else
            strReturn = strReturn & PatName & "_" & strDatum & stdFileExt
        End If
        If Not ohnelfdNr Then
            ' Unless ohnelfdNr is set, an existing file name is passed to AddLfdNr2Filename with
            ' "_" as separator. With ohnelfdNr set, the name is returned even if the file exists.
            If FileEx(strReturn, False) Then strReturn = AddLfdNr2Filename(strReturn, 3, 1, "_", "")
        End If
        Return strReturn
    End Function

    Function GetSaveFileName() As String
        ' No separator is added between MyDocFolderLocal and the date. Unlike GetProfSaveFileName,
        ' this name is never checked for an existing file.
        Dim FileName As String = MyDocFolderLocal & Format(Date.Now, "yyyyMMdd")
        If MyMailAddress.Length > 0 Then
            FileName = FileName & "_" & MyMailAddress & stdFileExt
        Else
            ' Without a mail address, the Windows user name from GetUserInfo names the file.
            FileName = FileName & "_" & clsNetwork.GetUserInfo(USER_Infos.BenutzerName) & stdFileExt
        End If
        Return FileName
    End Function


End Module
