' Applies the settings dialog when OK is pressed: btnOK_Click first checks both mail port fields
' with PortTextIsValid, then copies each control into its global setting and writes it to the
' local ini file or to the ini file in the document folder. Changing the document folder asks for
' the password of the key file found in the new folder and moves the data before the new folder's
' ini values are loaded. At the end, the ini values are read again, all six tab change flags are
' cleared and the form closes. Properties_Resize lays out the controls again through formResize
' each time the window size changes.
Imports System.Drawing.Printing

Partial Public Class Properties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order of the steps matters: the language decision reads the ini value before anything is
    ''' written, and the data folder is handled before OCTini and NETini, because both paths are
    ''' built from MyDocFolder.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        ' Because errhand ends with Resume Next, a failing step is logged with its line label and
        ' the save continues with the next statement, so one bad setting does not stop the rest
        ' from being stored.
        On Error GoTo errhand

10:     MsgBoxO = Form.ActiveForm
        ' Both ports are checked before the hourglass is shown and before any write, so an invalid
        ' port leaves every setting unchanged and reopens the mail tab with the bad field focused.
        ' This also keeps the later CInt calls on these fields from failing.
        If Not PortTextIsValid(txtMailPort.Text) Then
            TabControl1.SelectedTab = TabPage6
            txtMailPort.Focus()
            Exit Sub
        End If
        ' The IMAP port gets the same check, so the mail port is always reported first when both
        ' are invalid.
        If Not PortTextIsValid(txtIMAPPort.Text) Then
            TabControl1.SelectedTab = TabPage6
            txtIMAPPort.Focus()
            Exit Sub
        End If
20:     ScreenMousePointer(Me, MousePointer.hourglass)

        ' setNewLanguage starts True and is cleared when the ini language plus the selected name
        ' is already an entry of AvailLanguages, or when the user declines the prompt.
        Dim setNewLanguage, ignoreIt, uiEnabled, LanguageHasChanged As Boolean
        Dim thisLanguage, versLanguage As String
        Dim counter As Int32
        ' counter is reused by the language search, the language write loop and the grid loop.
        counter = 0

30:     thisLanguage = ReadFromIniFile(localinifile, "View", "Language", "automatic",,, 0)
40:     versLanguage = thisLanguage & dataDelim & ddLanguage.SelectedItem.ToString
50:     If thisLanguage = "automatic" And ddLanguage.SelectedIndex = 0 Then
            ' With "automatic" in the ini file and the first dropdown entry selected, only
            ' "automatic" is searched for. Otherwise the search string is the ini value, dataDelim
            ' and the selected name joined together.
            versLanguage = thisLanguage
        End If

60:     setNewLanguage = True
70:     LanguageHasChanged = False
80:     For counter = 0 To UBound(AvailLanguages)
90:         If InStr(AvailLanguages(counter), versLanguage) > 0 Then
100:            setNewLanguage = False
                ' InStr finds the search string anywhere inside an entry, and the first entry that
                ' contains it ends the search.
                Exit For
            End If
        Next

110:    If thisLanguage = "" Then
            ' An empty ini language is replaced by St(169) only for the getFontDirection lookup
            ' below. right2left is saved and restored around that lookup, so it changes only while
            ' the prompt is shown.
            thisLanguage = St(169)
        End If

120:    If setNewLanguage Then
130:        ignoreIt = right2left
140:        right2left = getFontDirection(LanguagesPath & "Languages.xml", thisLanguage)

150:        If MsgBox_(mellanoFontMSG, St(400), Me, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question) <> MsgBoxResult.Yes Then
160:            setNewLanguage = False
            End If
170:        right2left = ignoreIt
        End If

        ' Printer
180:    SelPrinter = cboPrinters.SelectedItem.ToString()

        ' EMail
190:    If MyMailAddress <> Replace(EMail1.Text, "@", at) Then
200:        PublicPrivateKeyHandling()
        End If
210:    MyMailAddress = Replace(EMail1.Text, "@", at)
220:    WriteToIniFile(localinifile, "System", "MyMail", MyMailAddress,,,, 0)

230:    inclsub = cbDeepScan.Checked
240:    WriteToIniFile(iniFile, "View", "InclSub", cvtBool2String(inclsub),,,, 0)

250:    ShowTreeviewPerm = cbShowTreeviewPerm.Checked
260:    If Not ShowTreeviewPerm Then
270:        ShowIndex = False
        End If
280:    Form1.TreeView1.Refresh()

290:    WriteToIniFile(localinifile, "View", "PermTreeView", cvtBool2String(ShowTreeviewPerm),,,, 0)

300:    AutoSave = cbAutoSave.Checked
310:    WriteToIniFile(localinifile, "System", "AutoSave", cvtBool2String(AutoSave),,,, 0)

320:    AutoBackup = cbAutoBackup.Checked
330:    WriteToIniFile(localinifile, "System", "AutoBackup", cvtBool2String(AutoBackup),,,, 0)

340:    TextBox2.Text = AddSlash(TextBox2.Text)

        ' tempAesKey becomes either the key taken from the key file in the new folder or the
        ' current aesKey. MoveLANLETRADataFolder receives it.
        Dim tempAesKey() As Byte
350:    If MyDocFolder <> TextBox2.Text Then

360:        If FolderEx(TextBox2.Text) Then
370:            LanguageHasChanged = True

390:            If FileEx(AddSlash(TextBox2.Text) & "Tresor.aes") Then
400:                howToUseLoginFrm = loginas.chgDatafolder
                    ' The login form runs in chgDatafolder mode, and typedinPwd is read after it
                    ' closes.
                    frmLogin.ShowDialog()
                    frmLogin = Nothing
410:                tempAesKey = TextString2ByteArray(typedinPwd, codepg)
420:                Dim t = clsCrypto.DecryptAES(GetFileBinary(TextBox2.Text & "Tresor.aes"), tempAesKey)
                    ' The decrypted text, as UTF8 bytes, replaces the key made from the typed
                    ' password.
                    tempAesKey = TextString2ByteArray(t, CodePages.UTF8)
430:                If tempAesKey.Length = 0 Then
                        ' An empty key clears typedinPwd. The move is then skipped, message
                        ' St(267) is shown and TextBox2 goes back to the old folder.
                        typedinPwd = ""
                    End If
                Else
440:                tempAesKey = aesKey
450:                typedinPwd = ByteArray2TextString(aesKey, 1)
                End If
460:            If typedinPwd.Length > 0 Then
470:                If MoveLANLETRADataFolder(Form1, MyDocFolder, TextBox2.Text, tempAesKey, Me) Then
480:                    WriteToIniFile(localinifile, "System", "DocFolder", TextBox2.Text,,,, 0)
490:                    MyDocFolder = TextBox2.Text
500:                    ignoreNetwork = False
510:                    WriteToIniFile(localinifile, "NetWork", "ignoreNet", "False",,,, 0)
520:                    aesKey = TextString2ByteArray(typedinPwd, codepg)
530:                    tempAesKey = CreateSHA256Hash(aesKey)
540:                    wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", REG_BINARY, ArbeiteMit.Schreiben, ByteArray2TextString(tempAesKey, 1, codepg))
                    Else
550:                    TextBox2.Text = MyDocFolder

                    End If

                Else
560:                MsgBox_(mellanoFontMSG, St(267), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information)
570:                TextBox2.Text = MyDocFolder
                End If
580:            iniFile = MyDocFolder & "LANLETRA.ini"
590:            initAmslerFieldDim()
600:            setFilesNFolder()
610:            ReadIniValues()
620:            form1_UpdateTreeviewFast = True

630:            WriteToIniFile(iniFile, "System", "BackupNet", "true",,,, 0)

            Else
640:            MsgBox_(mellanoFontMSG, St(279), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information)
650:            TextBox2.Text = MyDocFolder

            End If
        End If

660:    OCTini = MyDocFolder & "OCT.ini"
670:    NETini = MyDocFolder & "Net.ini"

680:    autoUpdate = cbAutoUpdate.Checked
690:    WriteToIniFile(localinifile, "System", "AutoUpdate", cvtBool2String(autoUpdate),,,, 0)
700:    If Not autoUpdate Then
710:        UpdateInProgress = False
720:        Form1.UpdateToolStripMenuItem.Enabled = True
        End If

730:    WriteToIniFile(localinifile, "System", "Printer", cboPrinters.Text,,,, 0)
740:    SelPrinter = cboPrinters.Text
750:    EcoPrint = cbEcoPrint.Checked
760:    WriteToIniFile(localinifile, "View", "EcoPrint", cvtBool2String(EcoPrint),,,, 0)

        ' EMail
770:    MyMailHost = txtMailHost.Text
780:    WriteToIniFile(localinifile, "System", "MyMailHost", MyMailHost,,,, 0)
790:    MyMailPort = CInt(txtMailPort.Text)
800:    WriteToIniFile(localinifile, "System", "MyMailPort", CStr(MyMailPort),,,, 0)
810:    MyMailUser = txtMailUser.Text
820:    WriteToIniFile(localinifile, "System", "MyMailUser", MyMailUser,,,, 0)
830:    MyMailPwd = txtMailPwd.Text
840:    WriteToIniFile(localinifile, "System", "MyMailPwd", MyMailPwd,,, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
850:    MyMailSSL = cbMailSSL.Checked
860:    WriteToIniFile(localinifile, "System", "MyMailSSL", CStr(cbMailSSL.Checked),,,, 0)
870:    MyIMAPHost = txtIMAPHost.Text
880:    WriteToIniFile(localinifile, "System", "MyIMAPHost", MyIMAPHost,,,, 0)
890:    MyIMAPPort = CInt(txtIMAPPort.Text)
900:    WriteToIniFile(localinifile, "System", "MyIMAPPort", CStr(MyIMAPPort),,,, 0)
910:    MyIMAPSSL = cbIMAPSSL.Checked
920:    WriteToIniFile(localinifile, "System", "MyIMAPSSL", CStr(cbIMAPSSL.Checked),,,, 0)
930:    MyIMAPTlsSSLVers = cmbTlsSSLVers.SelectedIndex
940:    WriteToIniFile(localinifile, "System", "MyIMAPTlsSSLVers", CStr(cmbTlsSSLVers.SelectedIndex),,,, 0)

950:    DisplayKey = tbDispKey.Text.ToString
960:    WriteToIniFile(iniFile, "View", "DisplayKey", tbDispKey.Text.ToString,,,, 0)

1000:   If setNewLanguage Then

1010:       If ddLanguage.SelectedIndex >= 0 Then

1020:           If ddLanguage.SelectedIndex = 0 Then
1030:               WriteToIniFile(localinifile, "View", "Language", "",, True,, 0)
                Else
1040:               For counter = 0 To UBound(AvailLanguages)
1050:                   If InStr(AvailLanguages(counter), ddLanguage.SelectedItem.ToString) > 0 Then
1060:                       WriteToIniFile(localinifile, "View", "Language", Span(AvailLanguages(counter), dataDelim,,,,, 1),,,, 0)
                            ' Only the first entry that contains the selected name is written, so
                            ' a later entry with the same name is never used.
                            Exit For
                        End If
                    Next
                End If
1070:           logmode = 990
1080:           GetLanguage(St, Sh, Me)
1090:           SetLanguage()
1100:           Me.Enabled = False
1110:           Form1.Form1_SetLanguage()
1120:           Form1.UpdateTreeView(True, True, False)
1130:           Me.Enabled = True
            End If
        End If

1140:   If Not oldMaxAnz = NumericUpDown1.Value Then
1150:       Dim setNewValueFor3D As Integer = 1  'g.A. beibehalten

1160:       Select Case setNewValueFor3D
                ' setNewValueFor3D is fixed at 1, so whenever the line count differs from
                ' oldMaxAnz it is always written and the field dimensions are set up again.
                Case 1
1170:               WriteToIniFile(localinifile, "View", "AmslerLines", CStr(NumericUpDown1.Value),,,, 0)
1180:               initAmslerFieldDim()
            End Select

        End If

1190:   ShowGesIndex = cbGesIndex.Checked
1200:   WriteToIniFile(localinifile, "View", "GesIndex", cvtBool2String(ShowGesIndex),,,, 0)

1210:   ShowAllFiles = cbShowAllFiles.Checked
1220:   WriteToIniFile(localinifile, "View", "ShowAllinTree", cvtBool2String(ShowAllFiles),,,, 0)

1230:   SelLineBehave = cbSelLine.Checked
1240:   WriteToIniFile(localinifile, "View", "SelectALine", cvtBool2String(SelLineBehave),,,, 0)
1250:   SelLineThick = ThickNumUD.Value
1260:   WriteToIniFile(localinifile, "View", "SelectLineThickness", CStr(SelLineThick),,,, 0)

1270:   ClickSensitivity = TrackBar1.Value / 100
1280:   WriteToIniFile(localinifile, "System", "ClickSensitivity", CStr(ClickSensitivity * 100),,,, 0)

1290:   WriteToIniFile(localinifile, "System", "AutoLogin", CStr(cbAutoLogin.Checked),,,, 0)
1300:   If cbAutoLogin.CheckState = False And FileEx(AutoLoginFile) Then
            ' The unchecked state compares equal to False, so the stored auto-login file is
            ' deleted only when the box is cleared and the file exists.
            Kill_(AutoLoginFile)
        End If

1310:   WriteToIniFile(localinifile, "View", "AmslerDegree", CStr(cbDegree.SelectedIndex),,,, 0)
1320:   AmslerDegree = Val_(cbDegree.SelectedItem.ToString)

1330:   cb3DKeySyncVal = cb3DKeySync.Checked
1340:   WriteToIniFile(localinifile, "Grafik3D", "cb3DKeySyncVal", cvtBool2String(cb3DKeySync.Checked),,,, 0)


1350:   bAutoSpacing = cbUltraschall.Checked
1360:   WriteToIniFile(localinifile, "Spacing", "Automatic", cvtBool2String(bAutoSpacing),,,, 0)

1370:   WriteToIniFile(localinifile, "Spacing", "SpacingYellow", CStr(UDSpacingValueYellow.Value),,,, 0)
1380:   WriteToIniFile(localinifile, "Spacing", "SpacingRed", CStr(UDSpacingValueRed.Value),,,, 0)
1390:   WriteToIniFile(localinifile, "Spacing", "SpacingCorr", CStr(UDSpacingKorr.Value),,,, 0)
1400:   WriteToIniFile(localinifile, "View", "SmoothMode", cbSmoothmode.Items(cbSmoothmode.SelectedIndex).ToString,,,, 0)
1410:   SmoothMode = getAliasingMode(cbSmoothmode.Items(cbSmoothmode.SelectedIndex).ToString)
1420:   autoMailImport = cbAutoMailImport.Checked
1430:   WriteToIniFile(localinifile, "System", "autoMailImport", cvtBool2String(autoMailImport),,,, 0)
1440:   autoMailImportTime = CInt(UpDownAutoMailImport.Value)
1450:   WriteToIniFile(localinifile, "System", "AutoMailImportTime", CStr(autoMailImportTime),,,, 0)
1460:   autoreplyOnImport = cbautoreplyOnImport.Checked
1470:   WriteToIniFile(localinifile, "System", "autoreplyOnImport", CStr(autoreplyOnImport),,,, 0)
1480:   randomLineType = cbRandomLine.Checked

1490:   If cbCalcMeth.SelectedIndex = cbCalcMeth.Items.Count - 1 Then
1500:       WriteToIniFile(iniFile, "System", "CalcMethod", "",, True,, 0)
        Else
1510:       WriteToIniFile(iniFile, "System", "CalcMethod", CStr(cbCalcMeth.SelectedIndex),,,, 0)
        End If
1520:   CalcMethod = Val_(CStr(cbCalcMeth.SelectedIndex))
1530:   Dim oldUseKd = UseKdNrInTree
1540:   UseKdNrInTree = cbKdNrInTree.Checked
1550:   WriteToIniFile(iniFile, "View", "KdNrInTree", cvtBool2String(UseKdNrInTree),,,, 0)
1560:   If CalcMethodOld <> CalcMethod Or Not oldUseKd = UseKdNrInTree Then
1570:       Kill_(PatDBFile)
1580:       Form1.UpdateTreeView(True, True, True)
        End If

1590:   If showtooltipps <> cbToolTip.Checked Then
1600:       showtooltipps = cbToolTip.Checked
1610:       Form1.Form1_SetLanguage()
        End If
1620:   WriteToIniFile(localinifile, "View", "Tooltipp", cvtBool2String(showtooltipps),,,, 0)


1630:   seperateName = cbSepNames.Checked
1640:   WriteToIniFile(localinifile, "System", "sepNames", cvtBool2String(seperateName),,,, 0)

1650:   OnlyNoInPName = cbOnlyNoInPName.Checked
1660:   WriteToIniFile(localinifile, "System", "onlyNumbersinPatientName", cvtBool2String(OnlyNoInPName),,,, 0)

1670:   keepMetaDraw = cbkeepMetaDraw.Checked
1680:   WriteToIniFile(localinifile, "System", "keepMetaOnDraw", cvtBool2String(keepMetaDraw),,,, 0)
        ' With nothing selected in cmbHandy, HandyPort and its ini value keep their previous
        ' values.
        If cmbHandy.SelectedItem IsNot Nothing Then
1681:       HandyPort = cmbHandy.SelectedItem.ToString
1682:       WriteToIniFile(localinifile, "System", "mobilePort", HandyPort,,,, 0)
        End If
1690:   If Tab3hasChanged Then

            ' counter2 starts at 0 and advances only for rows that have a field name. Rows A,
            ' empty, B are therefore stored as field indexes 0 and 1, with no gap.
            Dim counter2 As Integer
1710:       For counter = 0 To DataGridView1.Rows.Count - 1

1720:           If Not DataGridView1.Rows(counter).Cells(0).Value = Nothing Then
1730:               WriteToIniFile(iniFile, "Data", "Field" & Format(counter2, "000#"), DataGridView1.Rows(counter).Cells(0).Value,,,, 0)

1740:               If DataGridView1.Rows(counter).Cells(1).Value.length = 0 Then
                        ' An empty type cell is set to the text caption and then stored as type 2.
                        DataGridView1.Rows(counter).Cells(1).Value = St(186)  ' text als Default
                    End If

1750:               Select Case DataGridView1.Rows(counter).Cells(1).Value

                        ' The three captions are the ones DataGridView1_RowEnter offers. St(185)
                        ' maps to 1, St(186) to 2 and St(187) to 3. A value matching none of them
                        ' writes no Type key for that index.
                        Case St(185) '"Numeric Up/Down"
1760:                       WriteToIniFile(iniFile, "Data", "Type" & Format(counter2, "000#"), "1",,,, 0)

                        ' A text field is stored as type 2, which is also what an empty type cell
                        ' becomes.
                        Case St(186) ' Text
1770:                       WriteToIniFile(iniFile, "Data", "Type" & Format(counter2, "000#"), "2",,,, 0)

                        ' A combobox field is stored as type 3.
                        Case St(187) '"Combobox"
1780:                       WriteToIniFile(iniFile, "Data", "Type" & Format(counter2, "000#"), "3",,,, 0)

                    End Select
1790:               counter2 += 1

                End If

            Next

            ' dH alle weiteren Einträge löschen
1800:       For counter = counter2 To maxAddFields
1810:           WriteToIniFile(iniFile, "Data", "Field" & Format(counter, "000#"), "",, True,, 0)
1820:           WriteToIniFile(iniFile, "Data", "Type" & Format(counter, "000#"), "",, True,, 0)
            Next

        End If

1830:   If gesIndexChanged Then
1840:       Me.Enabled = False
1850:       Form1.Form1_SetLanguage()
1860:       Me.Enabled = True
        End If

1910:   ReadIniValues()


1920:   Tab1hasChanged = False
1930:   Tab2hasChanged = False
1940:   Tab3hasChanged = False
1950:   Tab4hasChanged = False
1960:   Tab5hasChanged = False
1970:   Tab6hasChanged = False

1980:   checkEmail1()
1990:   Me.Close()
        ' A normal run leaves here so that the error handler below does not run.
        Exit Sub
' Erl reports the last numeric label reached, so the log names the step that failed.
errhand:
        ' The log entry carries the label reached, the error number and its description.
        WriteLog("Properties.btnOk_Click: " & Err.Description, logmode, Err.Number, Erl, True)
        ' The mouse pointer is set back to normal here, before the save goes on after the failed
        ' step.
        ScreenMousePointer(Me, MousePointer.normal)
        ' The save continues after the failed statement instead of stopping.
        Resume Next
    End Sub

    ''' <summary>
    ''' A port text is valid when CInt converts it. "587" passes, while "" or "abc" fail, as does a
    ''' number too large for an Integer. No range is checked, so 0 or 70000 also pass.
    ''' </summary>
    Private Function PortTextIsValid(text As String) As Boolean
        Try
            ' A failed conversion throws and lands in Catch, which makes the result False.
            Dim p As Integer = CInt(text)
            Return True
        Catch
            ' Any conversion error gives False, so the caller can select the mail tab and focus
            ' the field.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' formResize catches and logs its own errors, so a failed layout step does not stop a resize.
    ''' </summary>
    Private Sub Properties_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' The layout is recomputed from the current form width and height on every size change.
        formResize()
    End Sub

End Class
