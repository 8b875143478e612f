' Rebuilds or restores the main form's patient tree, resets the form to a blank examination, and
' handles window events such as keys, drag and drop, activation and closing. UpdateTreeViewFast
' loads the tree from TreeViewBackupFile with aesKey. It falls back to UpdateTreeView, the full
' rebuild, when that file is missing, fails to load, the "CTRL" winkey is held, the tree has
' changed or an error occurs. The full rebuild scans two file sets while the TreeviewIsUpdating
' and UpdateTreeviewActive flags and a network tree lock are held, then calls initPatient.
' NoRuningLANLETRA checks host timestamps in NETini, and FormClosing stores window geometry and
' asks about unsaved work.
Imports WindowsApplication1.ModLANLETRA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' F4 through F12 match empty Case branches and drop through to Return True, so these keys
    ''' count as handled and never reach the base class or the focused control. Every other key goes
    ''' to the base implementation.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.F4
            Case Keys.F5
            Case Keys.F6
            Case Keys.F7
            Case Keys.F8
            Case Keys.F9
            Case Keys.F10
            Case Keys.F11
            Case Keys.F12
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
        ' Only F4 to F12 reach this line; returning True marks the key as consumed.
        Return True
    End Function

    ''' <summary>
    ''' The backup path is used only when the backup file exists, WinKey(True) is not "CTRL" and
    ''' TreeviewHasChanged is False. TreeviewLoad signals failure with a non-empty string. Node
    ''' height is the font height times 1.25, so a 16 px font gives 20 px rows.
    ''' </summary>
    Sub UpdateTreeViewFast()
        On Error GoTo ErrorHandler
10:     Dim existingWinkey As String = WinKey(True)
20:     Dim ret As String = ""
30:     ScreenMousePointer(Me, MousePointer.hourglass)
40:     If (FileEx(TreeViewBackupFile, False) And existingWinkey <> "CTRL" And Not TreeviewHasChanged) Then
50:         ret = TreeviewLoad(TreeView1, TreeViewBackupFile, aesKey,
                               ImageList1, mellanoFont, mellanoFont.Height * 1.25, True)
60:         If ret.Length > 0 Then
62:             WriteLog("Form1.UpdateTreeViewFast: error in TreeViewload (erl: 50)" + vbNewLine +
                                   "try UpdateTreeView(True)", logmode, 0, 0, True)
64:             UpdateTreeView(True, True, True)
                ' The full rebuild sets up the sorter, the combo boxes and the pointer itself, so
                ' the rest of this method is skipped.
                Exit Sub
            End If
70:         TreeView1.TreeViewNodeSorter = New NodeSorter
80:         TreeView1.Refresh()
90:         GetTViewData(ToolStripProgressBar1, ToolStripStatusLabel1)
100:        fillcmbPatient("")
110:        fillcmbSuchtext("")
        Else
120:        UpdateTreeView(True, True, True)
        End If
130:    ToolStripProgressBar1.Value = ToolStripProgressBar1.Minimum
140:    MaskPatName = ReadFromIniFile(iniFile, "View", "MaskPatName", "False", IniRetVal.Logisch, "", 0)
150:    UseKdNrInTree = ReadFromIniFile(iniFile, "View", "KdNrInTree", "False", IniRetVal.Logisch, "", 0)
160:    ScreenMousePointer(Me, MousePointer.normal)
        ' Focus returns to the form only after the pointer is back to normal.
        Me.Focus()
        Exit Sub
' Any error in the fast path is logged with Erl, the label of the failing line. A full rebuild
' then follows so the tree is not left half loaded.
ErrorHandler:
        WriteLog("Form1.UpdateTreeViewFast: " & Err.Description, logmode, Err.Number, Erl, True)
        UpdateTreeView(True, True, True)
    End Sub

    ''' <summary>
    ''' refresh clears the existing nodes before the scan. CheckForUnreadableFiles is passed on to
    ''' loadnCheckPatient. With checkForWinkey False the winkey is not read, existingWinkey stays
    ''' empty, and GetTViewData always runs.
    ''' </summary>
    Sub UpdateTreeView(ByVal refresh As Boolean, Optional CheckForUnreadableFiles As Boolean = True,
                       Optional checkForWinkey As Boolean = True)
        ' The handler uses Resume Next, so a failing step is logged and the rebuild carries on.
        ' The closing steps (flags, unlock, timer, pointer) still run after a failure.
        On Error GoTo ErrorHandler
        WriteLog("do UpdateTreeView: ", 1100, 0, 0, True)
10:     Timer5min.Enabled = False
20:     If HasChanged Then
30:         Check2SaveFile("", True, False, "")
        End If
        ' Tick count at start; the difference is reported at the end through ticks2Sec and
        ' labelled as minutes.
        Dim startTick As Integer = GetTickCount
        Dim idx As Integer = 0, j As Integer = 0
        Dim fina As String = "", lastfiltername As String = ""
        Dim isHidden As Boolean = False
        Dim titlestring1 As String = Me.Text
        Dim Parent As TreeNode = Nothing
        Dim it As Integer = 1
        Dim anz As Integer = 0
        Dim akfile As String = ""
        Dim skipped As Boolean = False
        Dim crypter As clsCrypto = New clsCrypto
        Dim hintString As String = "", existingWinkey As String = ""
        ' PrgMode and the status text are saved here and restored at the end, because the two
        ' scans set PrgMode to 1 and then 3.
        Dim savePrgMode As Integer = PrgMode, savetext As String = ToolStripStatusLabel1.Text

40:     If checkForWinkey Then
50:         existingWinkey = WinKey(False)
        End If
60:     If lockNetTreeviewIsTrue() Then
            ' When the network tree lock is already held, the rebuild is skipped. The five-minute
            ' timer, disabled at the start, has to be turned back on before leaving.
            Timer5min.Enabled = True
            ScreenMousePointer(Me, MousePointer.normal)
            Exit Sub
        End If
70:     MaskPatName = ReadFromIniFile(iniFile, "View", "MaskPatName", "False", IniRetVal.Logisch, "", 0)
80:     UseKdNrInTree = ReadFromIniFile(iniFile, "View", "KdNrInTree", "False", IniRetVal.Logisch, "", 0)
90:     TreeviewIsUpdating = True
        ' ReDim TView sizes from the upper bound. For example, 11 files give anz = 10 and
        ' TView(0 To 18); a single file gives anz = 0 and TView(0 To 0). The progress bar maximum
        ' is anz + 1, while j runs 0 To anz.
        If AvailFunct(0) Then
100:        ScreenMousePointer(Me, MousePointer.hourglass)
            ' PrgMode 1 marks the measurement-file scan that follows.
            ToolStripStatusLabel1.Text = "Update treeview ..."
            PrgMode = 1
110:        UpdateTreeviewActive = True
120:        lockNetTreeview(TreeView1, ImageList1, 20)
130:        TreeView1.ImageList = ImageList1
140:        TreeView1.Scrollable = True
150:        If refresh Then
160:            TreeView1.Nodes.Clear()
170:            TreeView1.ImageIndex = 0
180:            TreeView1.TreeViewNodeSorter = Nothing
190:            TreeView1.Refresh()
            End If
200:        ReDim UpdateFinas(0)
210:        UpdateFinas = GetSubFiles(MyDocFolder, "*.akf", inclsub, True, False)
220:        anz = UBound(UpdateFinas)
230:        ToolStripProgressBar1.Minimum = 0
240:        ToolStripProgressBar1.Maximum = anz + 1
250:        redrawControls()
260:        If anz >= 0 Then
270:            ReDim TView(Math.Max(anz - 1, 0) * 2)
280:            TViewLastrec = 0
290:            TView(0) = initTViewData("", "01.01.1900", 0, 0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "")
300:            If existingWinkey <> "CTRL" Then
310:                GetTViewData(Nothing, Nothing)
                Else
320:                Kill_(ModLANLETRA.PatDBFile, 3, True)
                End If
                ' Drawing is re-enabled before BeginUpdate, which holds back repaints until
                ' EndUpdate.
                dontTreeviewDraw = False
324:            TreeView1.BeginUpdate()
330:            For j = 0 To anz
340:                ToolStripProgressBar1.Value = j
345:                DisplayTime()
350:                If Len(UpdateFinas(j)) > 0 Then
360:                    If isMeasureFileLocked(UpdateFinas(j)).Length = 0 Then
                            ' A file that isMeasureFileLocked reports as unlocked (empty result)
                            ' is passed to unlockMeasureFile before it is read.
                            unlockMeasureFile(UpdateFinas(j))
                        End If
370:                    hintString = GetFileName(UpdateFinas(j), True, "\", False, 0)
                        ' Hidden files are listed in the Hide section of Hideini, keyed by the md5
                        ' of the file name. A non-empty value there skips the file.
                        hintString = md5Str(hintString)
380:                    hintString = ReadFromIniFile(Hideini, "Hide", hintString, "", IniRetVal.Text, "", 0)
390:                    If hintString.Length = 0 Then
400:                        ToolStripStatusLabel1.Text = UpdateFinas(j)
410:                        ToolStripProgressBar1.Value = j
420:                        StatusStrip1.Refresh()
430:                        hintString = ReadFromIniFile(Hideini, "Hide", hintString, "", IniRetVal.Text, "", 0)
440:                        skipped = loadnCheckPatient(UpdateFinas(j), CheckForUnreadableFiles, "", False)
450:                        If RTB1.Text <> St(25) Then
460:                            addPatHistory(Me, cmbPatient.Text, RTB1.Rtf)
                            End If
                        Else
470:                        hintString = hintString
                        End If
                    End If
480:                If Abbruch = True Then escKey = True
490:                If escKey Then Exit For
                    ' Every tenth file, and the last five, get a 100 ms pause. With anz = 100 the
                    ' step is 10, so pauses fall at j = 0, 10, ..., 90 and 96 to 100. The outer
                    ' test keeps Mod away from zero: anz = 4 or 5 gives CInt 0 (0.4, and 0.5
                    ' rounds to even), so no pauses occur at all.
                    If CInt(anz / 10) > 0 Then
500:                    If j Mod CInt(anz / 10) = 0 Or j > anz - 5 Then
                            ' The pause runs inside the BeginUpdate block, between files.
                            Pause2(100)
                        End If
                    End If
                Next
510:            PutTViewData(ToolStripProgressBar1, Nothing)
520:            If Abbruch = False Then
530:                ScreenMousePointer(Me, MousePointer.hourglass)
540:                escKey = False
550:                TreeView1.TreeViewNodeSorter = New NodeSorter
560:                TreeView1.Refresh()
570:                Abbruch = False
                End If
                ' Pairs with the BeginUpdate before the loop; EndUpdate is called again after the
                ' second scan as well.
                TreeView1.EndUpdate()
580:            Call GetAsyncKeyState_(vbKeyEscape)
            End If
590:        PrgMode = 3
600:        UpdateFinas = GetSubFiles(macufix1datafolder, "*.ak1", 0, True, False)
610:        anz = UBound(UpdateFinas)
620:        ToolStripProgressBar1.Minimum = 0
630:        ToolStripProgressBar1.Maximum = anz + 1
            ' Second scan: *.ak1 files in macufix1datafolder, without subfolders. A file is added
            ' only when loadResultMacufix fills MelderName. The node text is St(419) or St(420)
            ' plus dDelim and the result, chosen by whether ergStr equals St(46).
            Dim pat1 As String = ""
            Dim ergStr As String = "", MelderName As String = "", resString As String = ""
            ' The combo boxes are refilled only when this scan finds files.
            If UBound(UpdateFinas) >= 0 Then
638:            TreeView1.BeginUpdate()
                ' anz was reset to this file set's upper bound, so the progress bar runs from 0 to
                ' anz + 1 again.
                For j = 0 To anz
640:                ToolStripProgressBar1.Value = j
                    ' DisplayTime runs once per file, as in the first scan.
                    DisplayTime()
650:                resString = loadResultMacufix(Me, UpdateFinas(j), ergStr, MelderName)
660:                If MelderName.Length > 0 Then
670:                    If ergStr = St(46) Then
680:                        pat1 = St(419) & dDelim & resString
                        Else
690:                        pat1 = St(420) & dDelim & resString
                        End If
700:                    Add2TreeviewMacufix(Me, UpdateFinas(j), pat1, False)
                    End If
                Next
810:            fillcmbPatient("")
820:            fillcmbSuchtext("")
            End If
        End If
830:    PrgMode = savePrgMode
840:    performClick4prgMode()
850:    ScreenMousePointer(Me, MousePointer.hourglass)
860:    TreeviewIsUpdating = False
870:    unlockNetTreeview(TreeView1, ImageList1, 20)
872:    TreeView1.EndUpdate()
        ' With the lock released and updates ended, drawing is re-enabled and the tree repainted.
        dontTreeviewDraw = False
        TreeView1.Refresh()
880:    ToolStripProgressBar1.Value = 0
890:    ToolStripStatusLabel1.Text = ""
900:    cmbPatient.Sorted = True
910:    cmbPatient.Text = St(74)
920:    initPatient(False, "")
930:    UpdateTreeviewActive = False
940:    ScreenMousePointer(Me, MousePointer.normal)
950:    If skipped And Not ShowAllFiles Then
960:        MsgBox_(mellanoFontMSG, St(41), MsgBoxO, MessageBoxButtons.OK, St(42), MessageBoxIcon.Asterisk, 0)
        End If
970:    ScreenMousePointer(Me, MousePointer.hourglass)
980:    startTick = GetTickCount - startTick
982:    ToolStripStatusLabel1.Text = "UpdateTreeView done in: " & ticks2Sec(startTick, 2) & " min"
990:    WriteLog("UpdateTreeView done, duration: " & ticks2Sec(startTick, 2) & " min", 100, 0, 0, True)
991:    ToolStripProgressBar1.Value = ToolStripProgressBar1.Minimum
992:    HasChanged = False
993:    cmdSave.Enabled = HasChanged
994:    Patienten = GetAllPatientenNamen(True, False)
995:    Timer5min.Enabled = True
996:    UpdateFinas = Nothing
        ' The duration stays in the log, while the status label returns to the text it held before
        ' the rebuild.
        ToolStripStatusLabel1.Text = savetext
997:    ScreenMousePointer(Me, MousePointer.normal)
        ' The normal path ends here, so the handler below runs only after an error.
        Exit Sub
ErrorHandler:
        WriteLog("Form1.UpdateTreeView: " & Err.Description, logmode, Err.Number, Erl, True)
        ' Execution continues after the failing statement, so one bad file does not stop the scan.
        Resume Next
    End Sub

    ''' <summary>
    ''' Resets the form to a blank examination. A pending change is auto-saved first, the last
    ''' loaded file is unlocked, and the Amsler grid is re-initialised in modes 0 to 2. With rand
    ''' True and randomLineType set, the horizontal or vertical line mode is picked at random. A
    ''' non-empty cmbPatientText keeps the patient name from being replaced by St(74).
    ''' </summary>
    Sub initPatient(Optional ByVal rand As Boolean = True, Optional cmbPatientText As String = "")
        ' Resume Next in the handler lets the reset carry on past a failing step.
        On Error GoTo ErrorHandler
10:     WriteLog("Do initPatient", 1100, 0, 0, True)
20:     setnotChangeable(False, Me)
40:     cmbPatient.Enabled = False
50:     If AutoSave And HasChanged Then
60:         SaveFile(Me, cmbPatient.Text, GetProfSaveFileName(Me, False, cmbPatient.Text, Date.MinValue), True, True, "", True, "", False)
        End If
        ' The exam so far is saved under its own patient before the given one takes its place.
30:     chgCmbPatname(Me, cmbPatientText)
70:     If LastLoadFiNa.Length > 0 Then
80:         If FileEx(LastLoadFiNa, False) Then
90:             unlockMeasureFile(LastLoadFiNa)
            End If
        End If
100:    LastEditLine = 0
110:    LastEditLineH = 0
120:    LastEditLineV = 0
122:    RTB1.Text = St(25)
130:    CurrentInversStateRA = False
140:    CurrentInversStateLA = False
145:    Text2.Text = St(115)
147:    somethingWrongwithMess = False
150:    calcMainFormSize(Me, False)
160:    If (LastInversStat And 1) Or (LastInversStat And 2) Then CheckBox2.Checked = True
        ' Defaults before the mode-specific reset: both line directions checked and CheckBox2
        ' cleared.
        cbHori.Checked = True
        cbVert.Checked = True
        CheckBox2.Checked = False
        ' Holds the random pick. Only 1 (horizontal) and 2 (vertical) change the check boxes, and
        ' the chosen box gets focus.
        Dim anz As Long
        ' Modes 0 to 2 get the full grid and text reset. Mode 3 only gets change controls enabled
        ' below, and mode 0 gets both.
        If PrgMode = 0 Or PrgMode = 1 Or PrgMode = 2 Then
200:        initAmslerFieldDim(False)
220:        AFeldBreite = AFeldDim / AnzFelder
230:        ZoomFaktorAmsler = 1
240:        SetChangeControls(Me, True)
250:        initAmslerBezier(Me, -1, -1, 0, True)
260:        Text1.Text = St(74)
270:        If cmbPatientText.Length = 0 Then cmbPatient.Text = St(74)
280:        If rand Then
290:            If randomLineType Then
300:                anz = clsCrypto.GenRandomInt(1, 2)
310:                If anz = 1 Then
320:                    cbHori.Checked = True
330:                    cbVert.Checked = False
340:                    cbHori.Focus()
                    End If
350:                If anz = 2 Then
360:                    cbHori.Checked = False
370:                    cbVert.Checked = True
380:                    cbVert.Focus()
                    End If
                End If
            End If
390:        Me.Text = MyStdTitle
400:        ToolStripStatusLabel1.Text = ""
410:        TreeView1.SelectedNode = Nothing
420:        Form1Resize()
430:        saveActive = False
440:        loadActive = False
450:        currentPatValues = "" & MyDeli & "" & MyDeli & cmbPatient.Text & MyDeli & "" & MyDeli & ""
460:        RTBTxtChanged = False
470:        RTB1.Text = St(25)
480:        RTB1.ForeColor = colHintText
490:        RTBTxtChanged = True
500:        LastLoadFiNa = ""
510:        LastLoadFileFormat = AscW(aktuellesFileFormat) - 48
520:        ToolStripStatusLabel1.Text = ""
        End If
        If PrgMode = 0 Or PrgMode = 3 Then
640:        SetChangeControls(Me, True)
        End If
        ' Focus returns to the form once the reset is done.
        Me.Focus()
        Exit Sub
ErrorHandler:
        WriteLog("Form1.initPatient: " & Err.Description, logmode, Err.Number, Erl, True)
        ' Each failing step is logged and skipped, so the remaining fields are still reset.
        Resume Next
    End Sub

    ''' <summary>
    ''' On each activation the mail menu follows the MyMailHostChecked flag in localinifile. The
    ''' mouse speed is set to ClickSensitivity × 100 / 5, so a sensitivity of 3 gives 60.
    ''' </summary>
    Private Sub Form1_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If MailToToolStripMenuItem IsNot Nothing Then
            If CBool(ReadFromIniFile(localinifile, "System", "MyMailHostChecked", "false", IniRetVal.Logisch, "", 0)) = True Then
                MailToToolStripMenuItem.Enabled = True
            Else
                MailToToolStripMenuItem.Enabled = False
            End If
        End If
        Call setMouseSpeed(ClickSensitivity * 100 / 5)
    End Sub

    ''' <summary>
    ''' Double-clicking the form brings back a tree the user hid by hand and restores the menu
    ''' caption.
    ''' </summary>
    Private Sub Form1_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        If TreeviewManualHide Then
            TreeviewManualHide = False
            AusblendenToolStripMenuItem.Text = St(124)
            TreeView1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The FileDrop data, an array of paths, goes straight to DragDropEvent.
    ''' </summary>
    Private Sub Form1_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        Call DragDropEvent(e.Data.GetData(DataFormats.FileDrop))
    End Sub

    ''' <summary>
    ''' Copy is offered only for file drags; other data keeps the default effect of None, so the
    ''' drop is refused.
    ''' </summary>
    Private Sub Form1_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Returns True when no other host listed under [Hosts] in NETini has a timestamp within the
    ''' last five minutes. The entry matching cvtBase642Hex(SerialHash) is skipped. A missing value
    ''' defaults to a 1980 date, which always counts as old. A host seen three minutes ago sets the
    ''' flag, ends the loop, and the negation returns False. An empty section returns True.
    ''' </summary>
    Private Function NoRuningLANLETRA() As Boolean
        On Error GoTo ErrorHandler
10:     Dim returnValue As Boolean = False
20:     Dim idx As Integer
30:     idx = 0
40:     Dim allHosts As String
50:     allHosts = GetTextFile(NETini, 8, True, vbCrLf)
60:     NoRuningLANLETRA = False
70:     allHosts = GetPartStr(allHosts, "[Hosts]", "[", True, False, False, True, 1, False, False, False)
80:     If allHosts.Length > 0 Then
90:         Dim strArray() As String = Split(allHosts, vbNewLine)
100:        For idx = 0 To UBound(strArray)
110:            If strArray(idx).Length > 0 Then
120:                allHosts = SpanS(strArray(idx), "=", CompareMethod.Binary, 1, False)
130:                If allHosts <> cvtBase642Hex(SerialHash) Then
140:                    allHosts = ReadFromIniFile(NETini, "Hosts", allHosts, "01.01.1980 00:00:00", IniRetVal.Text, "", 0)
150:                    Dim d As Date = CDate(allHosts)
160:                    If DateDiff(DateInterval.Minute, d, Date.Now) <= 5 Then NoRuningLANLETRA = True
                    End If
                End If
170:            If NoRuningLANLETRA Then Exit For
            Next
180:        NoRuningLANLETRA = Not NoRuningLANLETRA
        Else
190:        NoRuningLANLETRA = True
        End If
        Exit Function
ErrorHandler:
        WriteLog("Form1.NoRunningLANLETRA: " & Err.Description, logmode, Err.Number, Erl, True)
        ' Any error, such as a value CDate cannot parse, reports another instance as running
        ' (False).
        NoRuningLANLETRA = False
    End Function

    ''' <summary>
    ''' Window geometry is stored only when the form is wider than 500 and taller than 300;
    ''' otherwise it is logged instead. No prompt appears when stopProgram, forcePrgEnd or
    ''' DontAskForPrgEnd is set. When nothing has changed, a Yes/No quit question lists the other
    ''' open windows. When work has changed, AutoSave counts as Yes; otherwise Yes saves, No closes
    ''' without saving, and Cancel keeps the form open.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        WriteLog("Do Form1_FormClosing: from: " & sender.ToString, 1100, 0, 0, True)
        Dim couNt As Integer
        Dim str As String = ""
        Try
10:         couNt = 0
20:         For Each form As Form In My.Application.OpenForms
30:             If couNt > 0 Then
                    ' Every open form except the first entry of OpenForms is listed by title for
                    ' the quit prompt.
                    str = str & form.Text & vbLf
                End If
                ' The counter lets the first form be skipped.
                couNt = couNt + 1
            Next
40:         If Not AvailFunct(0) Then HasChanged = False
50:         Dim Winsiz As String = MussGTInt(Me.Top, 10, False) & "," & MussGTInt(Me.Left, 10, False) & "," & Me.Width & "," & Me.Height
60:         If Me.Width > 500 And Me.Height > 300 Then
70:             WriteToIniFile(localinifile, "MainWin", "WinSize", Winsiz, 3, False, "", 0)
80:             WriteToIniFile(localinifile, "MainWin", "AFeldDim", AFeldDim, 3, False, "", 0)
            Else
                ' Geometry from a window too small to restore is logged and not written.
                WriteLog("Form1_FormClosing.Win_Dim (r1):" & Winsiz, logmode, 0, 0, True)
            End If
90:         If Not stopProgram Then
100:            Dim retval As MsgBoxResult
110:            If forcePrgEnd = False Then
120:                If DontAskForPrgEnd = False Then
130:                    If Not HasChanged Then
140:                        If str.Length > 0 Then
150:                            retval = MsgBox_(mellanoFontMSG, St(28) & vbLf & St(386) & vbLf & str & vbLf & St(409), MsgBoxO,
                                                 MessageBoxButtons.YesNo, St(29), MessageBoxIcon.Question, 0)
                            Else
160:                            retval = MsgBox_(mellanoFontMSG, St(28), MsgBoxO, MessageBoxButtons.YesNo, St(29), MessageBoxIcon.Question, 0)
                            End If
170:                        If retval = vbYes Then
180:                            e.Cancel = False
                            Else
190:                            e.Cancel = True
                            End If
                        Else
200:                        If AutoSave Then
210:                            retval = MsgBoxResult.Yes
                            Else
220:                            retval = MsgBox_(mellanoFontMSG, St(30), MsgBoxO, MessageBoxButtons.YesNoCancel, St(29),
                                                 MessageBoxIcon.Question, 0)
                            End If
230:                        If retval = vbCancel Then
240:                            e.Cancel = True
                            End If
250:                        If retval = vbYes Then
                                ' Saves under the current patient name before closing goes ahead.
                                SaveFile(Me, cmbPatient.Text, "", True, False, "", True, "", False)
                            End If
                        End If
                    End If
                End If
            End If
260:        If Not e.Cancel Then
270:            ClosingGarbageCollection()
            Else
280:            If TouchScreen Then
                    ' On touch screens the track bar window is shown again when closing is
                    ' cancelled.
                    ShowTrackBarWin()
                End If
            End If
400:        Pause(1000)
        Catch ex As Exception
            ' Errors are logged with the stack trace, and closing goes ahead with whatever
            ' e.Cancel already holds.
            WriteLog("Form1.FormClosing: " & ex.StackTrace & vbNewLine &
                     ex.Message, logmode, ex.HResult, Erl, True)
        End Try
    End Sub

End Class
