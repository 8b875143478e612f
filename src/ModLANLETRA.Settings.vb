' Loads the program's settings from two INI files into module-wide variables and provides helpers
' for reloading the last file, hashing text, filling template placeholders, updating the patient
' combo box, listing network hosts and running backups. ReadIniValues reads each value with a
' default, so a missing key leaves a usable value. Keys read from iniFile are shared values, while
' localinifile holds values for this machine. The backup prompt in checkLastBackup leads into
' BackupAll, which passes the folder the user picks to backItUp.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Security.Permissions
Imports System.Web.HttpUtility
Imports WindowsApplication1.clsCrypto
Imports WindowsApplication1.DataBase

Partial Module ModLANLETRA












    Public Sub ReadIniValues()

        ' With Resume Next, a statement that raises an error is logged and skipped, and loading
        ' goes on with the next statement. The variable it was assigning keeps its earlier value,
        ' so one bad entry never stops the rest of the settings from loading.
        On Error GoTo StartErr


        ShowTreeviewPerm = CBool(ReadFromIniFile(localinifile, "View", "PermTreeView", "False", IniRetVal.Logisch))

        tidyTreeView = CBool(ReadFromIniFile(localinifile, "View", "tidyTreeView", "True", IniRetVal.Logisch))

        EcoPrint = CBool(ReadFromIniFile(localinifile, "View", "EcoPrint", "False", IniRetVal.Logisch))

        MyMailAddress = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "MyMail", "", IniRetVal.eMailString)))
        MyMailHost = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "MyMailHost", "", IniRetVal.Text)))
        MyMailPort = CInt(ReadFromIniFile(localinifile, "System", "MyMailPort", "25", IniRetVal.ZahlInt))
        MyIMAPHost = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "MyIMAPHost", "", IniRetVal.Text)))
        MyIMAPPort = CInt(ReadFromIniFile(localinifile, "System", "MyIMAPPort", "993", IniRetVal.ZahlInt))

        MyMailUser = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "MyMailUser", "", IniRetVal.Text)))
        ' The password is read with an extra argument built from aesKey as UTF-8 text, so its
        ' stored form and its in-memory form can differ.
        MyMailPwd = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "MyMailPwd", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8))))

        MyMailSSL = CBool(ReadFromIniFile(localinifile, "System", "MyMailSSL", "True", IniRetVal.Logisch))
        MyIMAPSSL = CBool(ReadFromIniFile(localinifile, "System", "MyIMAPSSL", "True", IniRetVal.Logisch))

        MyIMAPTlsSSLVers = CInt(ReadFromIniFile(localinifile, "System", "MyIMAPTlsSSLVers", "1", IniRetVal.ZahlInt))

        ' get printer from local ini
        SelPrinter = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "Printer", "", IniRetVal.Text)))
        ' An empty Printer entry falls back to the system default printer, so SelPrinter is only
        ' empty if GetDefaultPrinter returns an empty name.
        If SelPrinter.Length = 0 Then
            SelPrinter = GetDefaultPrinter()
        End If

        AutoSave = CBool(ReadFromIniFile(localinifile, "System", "AutoSave", "True", IniRetVal.Logisch))
        AutoSave = True
        AutoBackup = CBool(ReadFromIniFile(localinifile, "System", "AutoBackup", "false", IniRetVal.Logisch))

        inclsub = CBool(ReadFromIniFile(iniFile, "View", "InclSub", "False", IniRetVal.Logisch))
        ShowGesIndex = CBool(ReadFromIniFile(localinifile, "View", "GesIndex", "False", IniRetVal.Logisch))
        ShowAllFiles = CBool(ReadFromIniFile(localinifile, "View", "ShowAllinTree", "False", IniRetVal.Logisch))

        SelLineBehave = CBool(ReadFromIniFile(localinifile, "View", "SelectALine", "False", IniRetVal.Logisch))
        SelLineThick = CSng(ReadFromIniFile(localinifile, "View", "SelectLineThickness", "1", IniRetVal.ZahlInt))
        autoUpdate = CBool(ReadFromIniFile(localinifile, "System", "AutoUpdate", "True", IniRetVal.Logisch))

        ' The stored value is a percentage scaled to a fraction. For example, 50 gives 0.5, and
        ' the mouse speed passed on is 0.5*100/5 = 10. The default -1 is not above zero, so it
        ' takes the else branch and gets 0.1 without calling setMouseSpeed.
        ClickSensitivity = CInt(ReadFromIniFile(localinifile, "System", "ClickSensitivity", "-1", IniRetVal.ZahlInt)) / 100
        If ClickSensitivity > 0 Then
            setMouseSpeed(CInt(ClickSensitivity * 100 / 5))
        Else
            ClickSensitivity = 0.1
        End If
        ' The settings' "use the distance sensor" (Properties: [Spacing] Automatic) lets cbWatchDistance start the watch.
        bWatchDistance = CBool(ReadFromIniFile(localinifile, "Spacing", "Automatic", "False", IniRetVal.Logisch))
        bAutoSpacing = CBool(ReadFromIniFile(localinifile, "Spacing", "Automatic", "False", IniRetVal.Logisch))
        SpacingTolYellow = CInt(ReadFromIniFile(localinifile, "Spacing", "SpacingYellow", "30", IniRetVal.ZahlInt))
        SpacingTolRed = CInt(ReadFromIniFile(localinifile, "Spacing", "SpacingRed", "50", IniRetVal.ZahlInt))
        SpacingKorr = CInt(ReadFromIniFile(localinifile, "Spacing", "SpacingCorr", "0", IniRetVal.ZahlInt))

        AmslerDegree = CDbl(ReadFromIniFile(localinifile, "View", "AmslerDegree", "1", IniRetVal.ZahlDouble))

        ' A zero degree would make tanXdeg zero, so it is replaced by 0.5 first. The default 1
        ' gives tan(1°) ≈ 0.01746, and 0.5 gives about 0.00873.
        Select Case AmslerDegree
            Case 0.0#
                AmslerDegree = 0.5
        End Select
        tanXdeg = Math.Tan(AmslerDegree * pi / 180)

        Dim i As Integer

        Dim shCaption As String
        ' Keys are numbered with four digits, so i = 7 reads Field0007 and Type0007. Every slot
        ' below maxAddFields is reset to either the stored text or an empty string, which means no
        ' entry from an earlier load survives.
        For i = 0 To maxAddFields - 1
            shCaption = cvtNothingStr(CStr(ReadFromIniFile(iniFile, "Data", "Field" & Format(CInt(i), "000#"), "", IniRetVal.Text)))
            If shCaption.Length > 0 Then
                addData1(i) = shCaption
            Else
                addData1(i) = ""
            End If
            shCaption = cvtNothingStr(CStr(ReadFromIniFile(iniFile, "Data", "Type" & Format(CInt(i), "000#"), "", IniRetVal.Text)))
            If shCaption.Length > 0 Then
                addData2(i) = shCaption
            Else
                addData2(i) = ""
            End If

        Next i
        SmoothMode = getAliasingMode(cvtNothingStr(CStr(ReadFromIniFile(localinifile, "View", "SmoothMode", SmoothingMode.HighQuality.ToString, IniRetVal.Text))))

        randomLineType = CBool(ReadFromIniFile(localinifile, "Studies", "cbRandomLine", "1", IniRetVal.Logisch))

        ' The number of "|" separators in St(302) sets the upper bound. It is both the default
        ' CalcMethod and the upper limit passed to mussINInt, with 0 as the lower limit.
        CalcMax = CInt(CountCharInStr(St(302), "|"))
        CalcMethod = CInt(ReadFromIniFile(iniFile, "System", "CalcMethod", CStr(CalcMax), IniRetVal.ZahlInt))
        CalcMethod = CInt(mussINInt(CalcMethod, 0, CalcMax))

        ignoreNetwork = CBool(ReadFromIniFile(localinifile, "NetWork", "ignoreNet", ignoreNetworkDefault, IniRetVal.Logisch))

        LastInversStat = CInt(ReadFromIniFile(localinifile, "View", "LastInversStat", "0", IniRetVal.ZahlInt))

        autoMailImport = CBool(ReadFromIniFile(localinifile, "System", "autoMailImport", "False", IniRetVal.Logisch))
        showtooltipps = CBool(ReadFromIniFile(localinifile, "View", "Tooltipp", "True", IniRetVal.Logisch))

        WinOpacity = CDbl(ReadFromIniFile(localinifile, "View", "Opacity", "98", IniRetVal.ZahlDouble))
        ' The percentage goes through MussGTInt and mussINInt with the bounds 10 and 100, then is
        ' divided by 100 to give a fraction, so the default 98 becomes 0.98.
        WinOpacity = mussINInt(MussGTInt(CLng(WinOpacity), 10, False), 10, 100) / 100

        seperateName = CBool(ReadFromIniFile(localinifile, "System", "sepNames", "True", IniRetVal.Logisch))
        OnlyNoInPName = CBool(ReadFromIniFile(localinifile, "System", "onlyNumbersinPatientName", "False", IniRetVal.Logisch))

        keepMetaDraw = CBool(ReadFromIniFile(localinifile, "System", "keepMetaOnDraw", "false", IniRetVal.Logisch))

        Dim tmpStr, arrTemp() As String
        tmpStr = ""
        arrTemp = Split(tmpStr, ",")
        MouseCalibX = 0
        MouseCalibY = 0

        ' The shared file is read first, and only when it is a different file from the local one.
        ' A non-empty local entry then overwrites the result. "12" gives X = 12 and Y = 0, while
        ' "12,-3" gives X = 12 and Y = -3, and any values after the second are ignored.
        If iniFile <> localinifile Then
            tmpStr = cvtNothingStr(CStr(ReadFromIniFile(iniFile, "System", "MouseCalibration", "", IniRetVal.Text)))
            If tmpStr.Length > 0 Then
                arrTemp = Split(tmpStr, ",")
                If UBound(arrTemp) = 0 Then
                    MouseCalibX = CInt(Val_(arrTemp(0)))
                    MouseCalibY = 0
                ElseIf UBound(arrTemp) > 0 Then
                    MouseCalibX = CInt(Val_(arrTemp(0)))
                    MouseCalibY = CInt(Val_(arrTemp(1)))
                End If
            End If
        End If
        tmpStr = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "MouseCalibration", "", IniRetVal.Text)))
        If tmpStr.Length > 0 Then
            arrTemp = Split(tmpStr, ",")
            If UBound(arrTemp) = 0 Then
                MouseCalibX = CInt(Val_(arrTemp(0)))
                MouseCalibY = 0
            ElseIf UBound(arrTemp) > 0 Then
                MouseCalibX = CInt(Val_(arrTemp(0)))
                MouseCalibY = CInt(Val_(arrTemp(1)))
            End If
        End If
        Dim tmpStr2 As String = ""
        LineCalibX = 0
        LineCalibY = 0


        If iniFile <> localinifile Then
            tmpStr2 = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "LineCalibration", "", IniRetVal.Text)))
            If tmpStr2.Length > 0 Then
                arrTemp = Split(tmpStr2, ",")
                If UBound(arrTemp) = 0 Then
                    LineCalibX = CInt(Val_(arrTemp(0)))
                    LineCalibY = 0
                ElseIf UBound(arrTemp) > 0 Then
                    LineCalibX = CInt(Val_(arrTemp(0)))
                    LineCalibY = CInt(Val_(arrTemp(1)))
                End If
            End If
        End If
        tmpStr2 = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "System", "LineCalibration", "", IniRetVal.Text)))
        If tmpStr2.Length > 0 Then
            arrTemp = Split(tmpStr2, ",")
            If UBound(arrTemp) = 0 Then
                LineCalibX = CInt(Val_(arrTemp(0)))
                LineCalibY = 0
            ElseIf UBound(arrTemp) > 0 Then
                LineCalibX = CInt(Val_(arrTemp(0)))
                LineCalibY = CInt(Val_(arrTemp(1)))
            End If
        End If

        immedPatStamm = CBool(ReadFromIniFile(localinifile, "System", "ImmedPatMaster", "False", IniRetVal.Text))
        allowDoubleMode = CBool(ReadFromIniFile(localinifile, "System", "AllowDoubleMode", "False", IniRetVal.Text))

        sBackupPath = cvtNothingStr(CStr(ReadFromIniFile(iniFile, "System", "BackupPath", "", IniRetVal.Text)))

        autoMailImportTime = CInt(mussINInt(CLng(ReadFromIniFile(localinifile, "System", "AutoMailImportTime", "5", IniRetVal.ZahlInt)), 5, 290))

        UseKdNrInTree = CBool(ReadFromIniFile(iniFile, "View", "KdNrInTree", "false", IniRetVal.Logisch))

        DisplayKey = CStr(ReadFromIniFile(iniFile, "View", "DisplayKey", "CTRL", IniRetVal.Text))

        ShowIndex = CBool(ReadFromIniFile(localinifile, "View", "ShowIndex", "true", IniRetVal.Logisch))

        autoreplyOnImport = CBool(ReadFromIniFile(localinifile, "System", "autoreplyOnImport", "false", IniRetVal.Text))

        disableFocusPoint = CBool(ReadFromIniFile(iniFile, "View", "disableFocusPoint", "false", IniRetVal.Text))
        CardDelay = CInt(mussINInt(CLng(ReadFromIniFile(localinifile, "MacuFix1", "AutoMailImportTime", "1000", IniRetVal.ZahlInt)), 100, 30000))

        HandyPort = CStr(ReadFromIniFile(localinifile, "System", "mobilePort", "", IniRetVal.Text))

        PrgMode = CInt(ReadFromIniFile(localinifile, "System", "PrgMode", CStr(1), IniRetVal.ZahlInt))


        minimalMacufixRuns = CInt(ReadFromIniFile(iniFile, "MacuFix1", "minimalRuns", "30", IniRetVal.Text))
        ' The stored order only replaces TVSortOrder when it has more than two commas, meaning at
        ' least four entries. Something like "1,2,3" leaves the previous TVSortOrder untouched.
        ' Each entry is trimmed, so "1, 2, 3, 4" yields "1","2","3","4".
        Dim tmpSorting As String = CStr(ReadFromIniFile(iniFile, "System", "TreeviewSortOrder", "1,2,3,4", IniRetVal.Text))
        If CountCharInStr(tmpSorting, ",") > 2 Then
            TVSortOrder = Split(tmpSorting, ",")
            For i = 0 To UBound(TVSortOrder)
                TVSortOrder(i) = TVSortOrder(i).Trim
            Next
        End If

        Exit Sub

StartErr:
        WriteLog("ModLANLETRA.ReadIniValues: " & Err.Description, logmode, Err.Number)
        Resume Next
    End Sub

    Public Function reloadFile(ByRef frm As Form1, FiNa As String) As Boolean
        ' LastLoadFiNa is cleared before the call, so loadFile runs with no last-loaded name
        ' recorded while it reloads that same file.
        Dim shStr As String = LastLoadFiNa
        LastLoadFiNa = ""
        reloadFile = loadFile(frm, shStr, 0, "", "", False)
    End Function

    Public Function md5Str(wert As String) As String
        ' The MD5 digest bytes are turned into text and then into a hex string, so equal input
        ' strings always give the same hex result.
        md5Str = txt2hex(Byte2Txt(CreateMD5Hash(TextString2ByteArray(wert))))
    End Function

    Public Function replTemplateValues(oldtxt As String, sd As StammPatDataStrk) As String
        Dim newtxt As String = ""

        ' Every placeholder is matched without regard to case, so %Name% and %NAME% are filled as
        ' well.
        newtxt = Replace(oldtxt, "%salut%", sd.Salutation, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%salutation%", sd.Salutation, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%prename%", sd.Vorname, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%surname%", sd.NachName, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%name%", sd.Vorname & " " & sd.NachName, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%title%", sd.Title, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%no%", sd.KdNr, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%bday%", sd.BDay, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%gender%", sd.Sex, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%street%", sd.Strasse, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%city%", sd.Ort, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%email%", sd.EMail, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%mobile%", sd.Mobile, , , CompareMethod.Text)
        newtxt = Replace(newtxt, "%tel%", sd.Tel, , , CompareMethod.Text)

        ' Empty fields leave runs of spaces behind. For example, "Dear %title% %surname%" with an
        ' empty title becomes "Dear  X", which collapses to "Dear X". The loop repeats until no
        ' double space remains, so four spaces shrink to two and then to one.
        While InStr(newtxt, "  ") > 0
            newtxt = Replace(newtxt, "  ", " ")
        End While

        replTemplateValues = newtxt

    End Function


    Public Sub chgCmbPatname(ByRef frm As Form1, toStr As String)

        '## first change combo:
        WriteLog("Do ModLANLETRA.chgCmbPatname", 1100)
        ' An empty name changes nothing in the combo box, and only the two log lines are written.
        If toStr.Length > 0 Then

            ' A name that is missing from the list is added first, so selecting it afterwards can
            ' succeed.
            If frm.cmbPatient.FindStringExact(toStr) = -1 Then
                cmbPatAdd(frm, toStr)
            End If
            frm.cmbPatient.SelectedItem = toStr
            ' Mono's sorted combo keeps its selected index when the new name is inserted at it, so the
            ' assignment above found the index unchanged and left the old name shown: select afresh.
            If frm.cmbPatient.Text <> toStr AndAlso Equals(frm.cmbPatient.SelectedItem, toStr) Then frm.cmbPatient.SelectedIndex = -1 : frm.cmbPatient.SelectedItem = toStr
        End If
        WriteLog("Done ModLANLETRA.chgCmbPatname", 1100)

    End Sub

    Public Function getLANLETRAHosts() As String()
        Try
            Dim lineArr() As String, tmpStr As String
            Dim found As Boolean
            Dim lfdNr As Integer = wHeiAdd
            ' The text between the [Members] header and the next "[" is split into lines and
            ' sorted, so callers receive the member lines in sorted order. Any exception is logged
            ' and Nothing is returned, so callers must check for Nothing before using the array.
            tmpStr = GetTextFile(ChatFileIni, 8, True)
            lfdNr = 60
            found = False
            lfdNr = 70
            tmpStr = GetPartStr(tmpStr, "[Members]", "[")
            lfdNr = 80
            lineArr = Split(tmpStr, vbCrLf)
            lfdNr = 85

            Call QuickSort(lineArr, 0, UBound(lineArr))
            lfdNr = 90
            getLANLETRAHosts = lineArr

        Catch ex As Exception
            WriteLog("ModLANLETRA.getLANLETRAHosts: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err.Erl)
            getLANLETRAHosts = Nothing
        End Try
    End Function

    Public Sub checkLastBackup(ByRef frm As Form1, MsgBoxO As Form, Optional howManyDays As Integer = 14)

        ' The prompt only appears when BackupNet reads "false" in any letter case. A missing
        ' BackupLastDate defaults to the current time, which gives 0 days and no prompt.
        If LCase(cvtNothingStr(CStr(ReadFromIniFile(iniFile, "System", "BackupNet", "false", IniRetVal.Text)))) = "false" Then
            Dim shStr As String = CStr(ReadFromIniFile(iniFile, "System", "BackupLastDate", Now.ToString, IniRetVal.Text))
            Dim shDate As Date = CDate(shStr)
            Dim anz As Integer
            Dim msgBoxAnswer As Integer
            msgBoxAnswer = 0
            anz = CInt(DateDiff(DateInterval.Day, shDate, Now))
            ' With the default of 14, a backup made 15 days ago triggers the question, and %var%
            ' in St(19) becomes " 15 ". Only a Yes answer starts BackupAll.
            If anz > howManyDays Then
                msgBoxAnswer = CInt(MsgBox_(mellanoFontMSG, Replace(St(19), "%var%", " " & cvtNothingStr(CStr(anz)) & " "), MsgBoxO,
                                            MessageBoxButtons.YesNo, St(29), MessageBoxIcon.Question))
                If msgBoxAnswer = MsgBoxResult.Yes Then
                    BackupAll(frm)
                End If
            End If
        End If
    End Sub

    Public Sub BackupAll(ByRef frm As Form1)
        Dim Fd As FolderBrowserDialog = New FolderBrowserDialog
        ' A stored BackupPath preselects that folder in the dialog, and an empty one leaves the
        ' dialog's own starting folder.
        Dim Ablagepfad As String = cvtNothingStr(CStr(ReadFromIniFile(iniFile, "System", "BackupPath", "", IniRetVal.Text)))
        If Ablagepfad.Length > 0 Then
            Fd.SelectedPath = Ablagepfad
        End If

        Fd.Description = St(152) 'select folder to save backup at
        If Fd.ShowDialog() = DialogResult.OK Then

            ' backItUp's Boolean result picks between the success message and the failure message.
            ' Cancelling the dialog skips both messages.
            If backItUp(frm, Fd.SelectedPath.ToString) Then
                MsgBox_(mellanoFontMSG, St(252), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk)
            Else
                MsgBox_(mellanoFontMSG, St(41), frm, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

End Module
