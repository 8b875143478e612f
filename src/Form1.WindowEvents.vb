' Handles the main window's lifecycle and layout. On close, it saves view settings to ini files,
' releases locks, detaches the folder watcher and prunes logs, then ends the process.
' ShowFlickerFile loads the file stored on the current TreeView2 node and checks the matching side
' radio button. Key, mouse and resize events go to shared handlers or to PicB1's own handlers, and
' OS-version checks decide which wheel and mouse-up events pass through. redrawControls places
' controls relative to PicB1 and cmdSave, so PicB1's size, set in Form1Resize, has to be in place
' before it runs.
Imports System.Data.Odbc
Imports System.Threading
Imports mshtml
Imports BasicFunc
Imports BasicFunc.BasicFunc
Imports WebcamCapture
Imports clsCrypto

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "MainForm & Load"


    ''' <summary>
    ''' Runs during shutdown. Abbruch and escKey are set and both timers are disabled before any
    ''' settings are written. Each numbered label lets Err.Erl report the failing step in the catch
    ''' log. Log files are pruned only when their total size, rounded to whole GiB, is above one and
    ''' freeOnLogDisc is below two.
    ''' </summary>
    Private Sub ClosingGarbageCollection()
        ' First sums the log file bytes, then holds that total in GiB. Because the variable is a
        ' Long, the division result is rounded: 1.4 GiB becomes 1, which does not prune, while 1.6
        ' GiB becomes 2, which does.
        Dim n As Long = 0
        ' Any exception stops the remaining cleanup at once, so later steps such as handler
        ' removal and log pruning are skipped for that run.
        Try
10:         Abbruch = True
20:         Timer5min.Enabled = False
30:         Timer10sec.Enabled = False
40:         PutTViewData(ToolStripProgressBar1, Nothing)
50:         Abbruch = True
60:         escKey = True
70:         WriteToIniFile(localinifile, "View", "LastInversStat", CStr(LastInversStat), 3, False, "", 0)
80:         WriteToIniFile(localinifile, "Spacing", "Watch", CStr(cbWatchDistance.Checked), 3, False, "", 0)

90:         WriteToIniFile(ChatFileIni, "Members", CurrentUserAndHost, "offline", 3, False, "", 0)
92:         WriteToIniFile(localinifile, "System", "PrgMode", CStr(PrgMode), 3, False, "", 0)
100:        unlockMeasureFile(LastLoadFiNA)
110:        If NoRuningLANLETRA() Then
120:            unlockNetTreeview(TreeView1, ImageList1, 20)
            End If
130:        WriteToIniFile(NETini, "Hosts", cvtBase642Hex(SerialHash), "", 3, True, "", 0)


140:        If Not (TreeView1.SelectedNode Is Nothing) Then
150:            Dim ppName As String = SpanS(TreeView1.SelectedNode.FullPath, TreeView1.PathSeparator, CompareMethod.Binary, 1, False)
160:            If ppName.Length > 0 Then
170:                WriteToIniFile(localinifile, "View", "LastPat", ppName, 3, False, Byte2Txt(aesKey), 0)
                End If
            End If

180:        Kill_(TempDir & MyMailAddress, 3, True)
200:        Kill_(Treeini, 3, True)

210:        RemoveHandler watchfolder.Renamed, AddressOf logrename
220:        RemoveHandler watchfolder.Deleted, AddressOf watchlog
230:        RemoveHandler watchfolder.Created, AddressOf watchlog
240:        RemoveHandler watchfolder.Changed, AddressOf watchlog

250:        Dim LogList() As String = GetSubFiles(GetPath(LogFileName, False, "\"), "*.log", 9, True, True)
260:        For Each LogFi As String In LogList
270:            n += FileLen(LogFi)
            Next
280:        n = n / 1024 / 1024 / 1024

290:        If n > 1 Then
300:            If freeOnLogDisc < 2 Then
310:                For Each LogFi As String In LogList
320:                    If Val_(BasicFunc.GetFileName(LogFi, False, "\", False, 0), True, True, False) > 0 Then
330:                        Kill_(LogFi, 3, True)
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
            ' Err.Erl gives the last numbered label reached inside the Try block, so the log shows
            ' which cleanup step threw.
            WriteLog("Form1.ClosingGarbage: " & ex.StackTrace & vbCrLf & ex.Message, logmode, Err.Number, Err.Erl, True)
        End Try

    End Sub

    ''' <summary>
    ''' On Error Resume Next lets each step below run even if an earlier one fails, so a failed
    ''' backup does not block restoring the mouse speed or closing wa.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Save Settings
        On Error Resume Next
        If AutoBackup Then backItUp(Me, "")

        ' Restores the system mouse speed saved in merkMouseSpeed, undoing the speed Form1_Resize
        ' sets while the window is in normal state.
        setMouseSpeed(merkMouseSpeed)
        WriteLog("Programmende", 0, 0, 0, True)
        wa.Close()
        checkLastBackup(Me, MsgBoxO, 14)

        ' End ends the process right after Application.Exit, so nothing queued after this point
        ' runs. The window is closed already: no second question when Exit raises FormClosing again
        ' (Mono does so after the reminder's dialogs).
        DontAskForPrgEnd = True
        Application.Exit()
        End
    End Sub
#End Region

#Region "Flickering Diagnose"
    ''' <summary>
    ''' Only acts when no load is in progress. If TreeView2 has nodes, flicker mode is switched on
    ''' and the file named by the node's Tag under MyDocFolder is loaded. If the tree is empty,
    ''' FlickerMode is cleared instead. Either way, both flicker menu items then mirror FlickerMode.
    ''' </summary>
    Public Sub ShowFlickerFile()
        'Flickering Diagnose
        On Error GoTo ende
        ' TimeOutCount and TimeOutMax limit the wait for a running load to 60 polls of 100 ms,
        ' about six seconds.
        Dim TimeOutCount As Integer = 0
        Dim TimeOutMax As Integer = 60
        ' Called only for its side effect; the returned string is not used afterwards.
        Dim DontWork4 As String = WinKey(True) ' macht ein loadactiv - check

10:     If Not loadActive Then
20:         If TreeView2.Nodes.Count > 0 Then

30:             FlickerMode = True
40:             HasChanged = False
50:             Dim InStr() As String = Split(TreeView2.Nodes(flickerPointer).Text, MyDeli)

60:             If Not IsNothing(TreeView2.Nodes(flickerPointer).Tag) Then
70:                 FiNA = MyDocFolder & TreeView2.Nodes(flickerPointer).Tag.ToString
80:                 If Len(FiNA) > 0 Then

90:                     If flickerFina(flickerPointer).Length = 0 Then flickerFina(flickerPointer) = FiNA

100:                    Dim whileCounter As Integer = 0 ' gegen Amok

110:                    While loadActive And (TimeOutCount < TimeOutMax) And (whileCounter < 1000)
120:                        whileCounter += 1
130:                        Pause2(100)
                            ' Processes pending window messages between polls so the form stays
                            ' responsive while it waits.
                            Application.DoEvents()

140:                        TimeOutCount += 1
                        End While

150:                    If whileCounter >= 1000 Then
                            WriteLog("Form1.ShowFlickerFile endless loop detected (FiNa): " & FiNA, logmode, 0, 0, True)

                        End If

160:                    If Not loadFile(Me, FiNA, 0, "", "", False) Then
                            ' A failed load raises MeinEvent with an error text, and the side
                            ' selection after it still runs.
                            RaiseEvent MeinEvent("Error in LoadFile") ' only to throw something
                        End If

                    End If

170:                FiNA = Trim(Span(TreeView2.Nodes(flickerPointer).Text, dataDelim, CompareMethod.Binary, 0, False, True, 1))
180:                If FiNA = St(46) Then
                        ' The field after dataDelim in the node text picks the side: a value equal
                        ' to St(46) checks RA, and anything else, including an empty field, checks
                        ' LA.
                        RA.Checked = True
                    Else
                        LA.Checked = True
                    End If
                End If
            Else
190:            FlickerMode = False
                ' für irgendeinen seltenen fall, wo der node weg aber mode flickred
            End If
200:        FlickerToolStripMenuItem.Checked = FlickerMode
210:        FlickerContextMenToolStripMenuItem.Checked = FlickerMode
        End If
        Exit Sub

' Errors are logged with the numbered label from Err.Erl. Resume Next then continues after the
' failing statement, so the menu check states are still updated.
ende:
        WriteLog("Form1.ShowFlickerFile: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next

    End Sub

#End Region

#Region "Form Geometry"
    ''' <summary>
    ''' Key releases on the form and on PicB1 both go to the shared Form1__KeyUp, together with the
    ''' current mouse position and MsgBoxO.
    ''' </summary>
    Private Sub Form1_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp, PicB1.KeyUp
        Form1__KeyUp(Me, sender, e, MousePosition, MsgBoxO)
    End Sub

    Private Sub Form1_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown

    End Sub

    ''' <summary>
    ''' Delegates to the shared Form1__MouseMove, passing the form itself as the first argument.
    ''' </summary>
    Public Sub Form1_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        Form1__MouseMove(Me, sender, e)
    End Sub

    ''' <summary>
    ''' Form mouse-ups reach PicB1's handler only below the lWinOs threshold, so on higher values a
    ''' wheel-triggered mouse-up is not handled as a click.
    ''' </summary>
    Private Sub Form1_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        ' Bug in Win10 - MouseWheel feuert auch MouseUp ??
        If lWinOs < 10000000 Then
            PicB1_MouseUp(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Wheel events are forwarded to PicB1 only when no redraw is running, lWinOs is below 640000,
    ''' and the pointer lies inside PicB1's width and inside its height minus its top offset.
    ''' MouseFrom is 9 only during the forwarded call and is reset to 0 after it, so
    ''' PicB1_MouseWheel can tell this path from its own events.
    ''' </summary>
    Private Sub Form1_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        If Not bRedrawActiv Then
            WriteLog("Do Form1.MouseWheel, WinOS:" & lWinOs & " from: " & sender.ToString, 1100, 0, 0, True)
            If lWinOs < 640000 Then
                If e.X < PicB1.Width And e.Y < PicB1.Height - PicB1.Top Then
                    WriteLog("Form1.MouseWheel, call PicB1.MouseWheel", 999, 0, 0, True)
                    MouseFrom = 9
                    PicB1_MouseWheel(sender, e)
                    MouseFrom = 0
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Each resize sets StartPosition to Manual, clamps AnzFelder to MaxAnzFelder and turns a
    ''' maximized window back to normal. A normal window then gets the click speed: ClickSensitivity
    ''' 10 gives 10 * 100 / 5 = 200. A minimized window gets merkMouseSpeed back.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize

        Me.StartPosition = FormStartPosition.Manual

        If AnzFelder > MaxAnzFelder Then AnzFelder = MaxAnzFelder

        If WindowState() = FormWindowState.Maximized Then WindowState = FormWindowState.Normal
        If WindowState() = FormWindowState.Normal Then setMouseSpeed(ClickSensitivity * 100 / 5)
        If WindowState() = FormWindowState.Minimized Then setMouseSpeed(merkMouseSpeed)

        ' Resize can fire while the designer is still creating controls; this guard keeps the
        ' width assignments below from reaching a missing TreeView1.
        If TreeView1 Is Nothing Then Exit Sub
        ' Text1, cmbPatient and TreeView1 stretch to the right edge minus winPadding. RTB1 copies
        ' cmbPatient's width instead of computing its own.
        TreeView1.Width = Me.Width - TreeView1.Left - winPadding
        Text1.Width = Me.Width - Text1.Left - winPadding
        cmbPatient.Width = Me.Width - cmbPatient.Left - winPadding
        RTB1.Width = cmbPatient.Width

        TreeView1.Height = StatusStrip1.Top - TreeView1.Top
        initPatient(False, "")
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Layout used while loading, when Form1_Resize may not have run yet. Screen size and distance
    ''' are recalculated first. PicB1 then becomes a square of AFeldDim + 1 below the menu. Only
    ''' after that are the status and controls laid out, because redrawControls positions everything
    ''' from PicB1.
    ''' </summary>
    Private Sub Form1Resize() ' for Loading time, wenn Form1_Resize noch Startet

        ScreenSize(Me)
        calcDistance(False)

        PicB1.Top = MenuStrip1.Height
        PicB1.Width = AFeldDim + 1
        PicB1.Height = AFeldDim + 1
        PicB1.Top = MenuStrip1.Height

        ShowStatus()

        redrawControls()
        Refresh()

        ' The logo keeps its aspect ratio. faktor defaults to 3/4 and otherwise is width / height,
        ' so a 120 x 80 logo given a new height of 60 becomes 60 * 1.5 = 90 wide.
        Dim faktor As Double = 3 / 4
        If PBLogoMellano.Width > 0 Then faktor = PBLogoMellano.Width / PBLogoMellano.Height

        PBLogoMellano.Height = CInt(MussLTInt(StatusStrip1.Top - PBLogoMellano.Top, 60))
        PBLogoMellano.Width = PBLogoMellano.Height * faktor
    End Sub

#End Region

#Region "Controls"
    ''' <summary>
    ''' Colors lblInfo1 with the RA or LA color and text, then appends the mode name for PrgMode 1
    ''' to 3. Any other PrgMode leaves only the side text.
    ''' </summary>
    Public Sub ShowStatus()
        On Error GoTo ende
        WriteLog("Do Form1_ShowStatus", 1100, 0, 0, True)

10:     If RA.Checked Then
20:         lblInfo1.BackColor = RAcolor
30:         lblInfo1.Text = St(21)
        Else
40:         lblInfo1.BackColor = LAColor
50:         lblInfo1.Text = St(20)
        End If

        Select Case PrgMode
            Case 1
60:             lblInfo1.Text = lblInfo1.Text & " / " & St(43)
            Case 2
70:             lblInfo1.Text = lblInfo1.Text & " / " & St(44)
            Case 3
80:             lblInfo1.Text = lblInfo1.Text & " / " & St(366)
        End Select

        Exit Sub

ende:
        WriteLog("Form1.ShowStatus: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Lays out the form from the top left outward. The tab buttons stack down the left edge below
    ''' the menu, PicB1 sits just right of them, cmdSave and cmdOpen sit right of PicB1, and the
    ''' remaining controls chain off those positions. Moving one control therefore shifts every
    ''' control placed from it later.
    ''' </summary>
    Public Sub redrawControls()
        On Error GoTo ende
        WriteLog("Do Form1_redrawControls", 1100, 0, 0, True)

10:     cmdPrint.Enabled = True

20:     If MausAnzahl > 2 Then 'Select in components

        End If

1010:   myTabButton(0).Left = 1
        ' Tab width follows the bold font's height plus 8. Tab heights are fixed at 160 and 150
        ' pixels, and each tab starts where the one above ends.
        myTabButton(0).Top = MenuStrip1.Height
        myTabButton(0).Width = mellanoFontBold.Height + 8
        myTabButton(0).Height = 160


1020:   myTabButton(1).Left = myTabButton(0).Left
        myTabButton(1).Top = myTabButton(0).Top + myTabButton(0).Height + 0
        myTabButton(1).Width = myTabButton(0).Width
        myTabButton(1).Height = 150


1032:   myTabButton(0).FlatStyle = FlatStyle.Flat
1034:   myTabButton(1).FlatStyle = FlatStyle.Flat

1040:   PicB1.Left = myTabButton(0).Left + myTabButton(0).Width + 1


1050:   myTabButton(0).TextFont = mellanoFont
1060:   myTabButton(1).TextFont = mellanoFont

1080:   myTabButton(0).BackColor = licol
1090:   myTabButton(1).BackColor = licol

        ' The third tab is placed and styled only when AvailFunct(2) is set, and its refresh below
        ' uses the same check.
        If AvailFunct(2) Then
1030:       myTabButton(2).Left = myTabButton(0).Left
            myTabButton(2).Top = myTabButton(1).Top + myTabButton(1).Height + 0
            myTabButton(2).Width = myTabButton(1).Width
            myTabButton(2).Height = 150
1036:       myTabButton(2).FlatStyle = FlatStyle.Flat
1070:       myTabButton(2).TextFont = mellanoFont
1100:       myTabButton(2).BackColor = licol
        End If

        ' The tab for the current PrgMode is drawn bold on dark gray. The other tabs keep
        ' mellanoFont on the licol background set just above.
        Select Case PrgMode
            Case 1
1110:           myTabButton(0).TextFont = mellanoFontBold
1120:           myTabButton(0).BackColor = Color.DarkGray

            Case 2
1150:           myTabButton(1).TextFont = mellanoFontBold
1160:           myTabButton(1).BackColor = Color.DarkGray

            Case 3
1210:           myTabButton(2).TextFont = mellanoFontBold
1220:           myTabButton(2).BackColor = Color.DarkGray
        End Select

1250:   myTabButton(0).Refresh()
        myTabButton(1).Refresh()
        If AvailFunct(2) Then myTabButton(2).Refresh()

40:     cmdSave.Top = PicB1.Top
50:     cmdSave.Left = PicB1.Left + PicB1.Width + 10


60:     cmdOpen.Top = cmdSave.Top + cmdSave.Height + 10
70:     cmdOpen.Left = cmdSave.Left

80:     cmdSave.Height = 30
90:     If Me.Width / 5 > 100 Then
100:        cmdSave.Width = Me.Width / 5
        Else
110:        cmdSave.Width = 100
        End If
120:    cmdOpen.Height = cmdSave.Height
130:    cmdOpen.Width = cmdSave.Width / 2 - 4

140:    cmdPrint.Height = cmdSave.Height
150:    cmdPrint.Left = cmdOpen.Left + cmdOpen.Width + 8
160:    cmdPrint.Top = cmdOpen.Top
170:    cmdPrint.Width = cmdOpen.Width

180:    CheckBox1.Width = cmdOpen.Width
182:    CheckBox1.Height = cmdOpen.Height
184:    CheckBox1.Top = cmdOpen.Top + cmdOpen.Height + 8
186:    CheckBox1.Left = cmdPrint.Left

220:    CheckBox2.Width = cmdOpen.Width
222:    CheckBox2.Height = cmdOpen.Height
224:    CheckBox2.Top = cmdOpen.Top + cmdOpen.Height + 8
226:    CheckBox2.Left = cmdPrint.Left

250:    btnStart.Left = cmdOpen.Left
252:    btnStart.Top = CheckBox2.Top
254:    btnStart.Width = cmdOpen.Width
258:    btnStart.Height = CheckBox2.Height


        ' The fixed buttons form a grid over PicB1. Each is half of PicB1's width or height minus
        ' 4. Button ix goes to column CInteger(ix / 2) and row ix Mod 2, offset by 1 from PicB1's
        ' corner.
        bWidth = CInt(PicB1.Width / 2) - 4
        bHeight = CInt(PicB1.Height / 2) - 4
        Dim ix As Integer = 0

        Dim myButton As Button
        Dim btnLeft As Integer
        Dim btnTop As Integer
        ' When myMacuFixButtons is Nothing, the whole grid step is skipped.
        If myMacuFixButtons IsNot Nothing Then
            For ix = 0 To UBound(myMacuFixButtons)

                myButton = myMacuFixButtons(ix)
                myButton.Size = New Size(bWidth, bHeight)
                btnLeft = CInteger(ix / 2) * bWidth + 1 + PicB1.Left
                btnTop = (ix Mod 2) * bWidth + 1 + PicB1.Top
                myButton.Location = New Size(btnLeft, btnTop)

                ' The grid buttons are visible only in mode 3.
                If PrgMode = 3 Then
                    myButton.Visible = True
                Else
                    myButton.Visible = False
                End If
                myButton = Nothing
            Next
        End If
        ' cmbFormat and MfproBarTimer take the rows of cbHori and cbVert, because mode 3 hides
        ' those checkboxes and shows these controls instead.
        cmbFormat.Left = btnStart.Left
        cmbFormat.Top = cbHori.Top
        cmbFormat.Width = cmdSave.Width

        MfproBarTimer.Left = btnStart.Left
        MfproBarTimer.Top = cbVert.Top
        MfproBarTimer.Width = cmdSave.Width
        MfproBarTimer.Height = cmbFormat.Height

260:    If PrgMode = 3 Then
262:        btnStart.Visible = True
            cmbFormat.Visible = True
            MfproBarTimer.Visible = True

            CheckBox2.Visible = True


            cbHori.Visible = False
            cbVert.Visible = False
            cmdNull.Visible = False
            ' Printing is disabled in mode 3 and enabled again in modes 1 and 2. For any other
            ' mode, the visibility set earlier is left unchanged.
            cmdPrint.Enabled = False

        ElseIf PrgMode = 1 Or PrgMode = 2 Then
264:        btnStart.Visible = False
            cmbFormat.Visible = False
            MfproBarTimer.Visible = False

            CheckBox2.Visible = True

            cbHori.Visible = True
            cbVert.Visible = True
            cmdNull.Visible = True

            cmdPrint.Enabled = True
        End If
280:    If Not right2left Then
282:        cbWatchDistance.Left = cmdSave.Left
        End If
284:    cbWatchDistance.Top = cbVert.Top + cbVert.Height + 5

290:    cbHori.Left = cmdSave.Left
300:    cmdNull.Top = cbHori.Top
310:    If cbHori.Width > cbVert.Width Then
320:
        Else
330:
        End If
340:    cmdNull.Left = cmdPrint.Left
350:    cmdNull.Width = cmdPrint.Width
360:    cmdNull.Height = cbVert.Top + cbVert.Height - cmdNull.Top
370:    cbHori.Top = CheckBox1.Top + CheckBox1.Height + 10
380:    cbVert.Left = cmdSave.Left
390:    cbVert.Top = cbHori.Top + cbHori.Height + 5

400:    If right2left Then
410:        cbHori.Left = cmdNull.Left - 15 - cbHori.Width
420:        cbVert.Left = cmdNull.Left - 15 - cbVert.Width
430:        cbWatchDistance.Left = cmdNull.Left - 15 - cbWatchDistance.Width
        End If

440:    RA.Left = cmdSave.Left
450:    RA.Top = cbWatchDistance.Top + cbWatchDistance.Height + 10
460:    LA.Left = RA.Left + RA.Width + 10
470:    LA.Top = RA.Top


480:    cmbPatient.Visible = False
490:    Text1.Visible = False
500:    Text1.Left = cmdSave.Left + cmdSave.Width + 20
510:    Text1.Top = cmdSave.Top
520:    Text1.Width = Me.Width - Text1.Left - winPadding

530:    cmbPatient.Left = cmdSave.Left + cmdSave.Width + 20
540:    cmbPatient.Top = cmdSave.Top
550:    cmbPatient.Width = Me.Width - cmbPatient.Left - winPadding

560:    RTB1.Left = cmbPatient.Left
570:    RTB1.Top = cmdSave.Top
580:    RTB1.Width = cmbPatient.Width
590:    RTB1.Height = (RA.Top + RA.Height) - RTB1.Top
        ' Processes pending messages after the upper controls are placed and before the tree and
        ' status strip are sized. The status strip then splits the form width minus 50 into 3.5/5,
        ' 1/5 and the rest for the progress bar, so a 1050-pixel form gives 700, 200 and 100.
        Application.DoEvents()

600:    Text2.Left = cmdSave.Left
610:    Text2.Top = LA.Top + LA.Height + 5

620:    cmbSuchtext.Left = cmdSave.Left + CInt(TreeView1.Width / 2) + 5
630:    cmbSuchtext.Top = LA.Top + LA.Height + 5

640:    TreeView1.Left = cmdSave.Left
650:    TreeView1.Top = cmbSuchtext.Top + cmbSuchtext.Height + 5
660:    TreeView1.Height = StatusStrip1.Top - TreeView1.Top

670:    TreeView1.Width = cmbPatient.Left + cmbPatient.Width - TreeView1.Left
680:    Text2.Width = TreeView1.Width - 20
690:    cmbSuchtext.Width = CInt(TreeView1.Width / 2) - 5

700:    Text2.AutoSize = False
710:    Text2.Height = cmbSuchtext.Height

720:    ToolStripStatusLabel1.Width = (Me.Width - 50) / 5 * 3.5
730:    ToolStripStatusLabel2.Width = (Me.Width - 50) / 5 * 1
740:    ToolStripStatusLabel2.Text = Now.Date & " | " & Format(Now, "HH:mm")

750:    ToolStripProgressBar1.Width = Me.Width - 50 - ToolStripStatusLabel1.Width - ToolStripStatusLabel2.Width

760:    lblValues.Top = PicB1.Top + PicB1.Height + 5
770:    lblValues.Width = MussGTInt(PicB1.Width - PBLogoMellano.Width - PicB1.Left + PBLogoMellano.Left, 100, False)
780:    lblValues.Height = PBLogoMellano.Height

790:    PBLogoMellano.Left = 10
800:    PBLogoMellano.Top = lblValues.Top

810:    lblValues.Left = PBLogoMellano.Left + PBLogoMellano.Width + 5

815:    CalculateAmsler(Me, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, TreeView1, True, False, 0)
820:    Pause2(100)

830:    Me.Focus()

        Exit Sub

' Err.Erl names the failing step's label, and Resume Next continues with the following statement,
' so one failed placement does not stop the rest of the layout.
ende:   WriteLog("Form1.redrawControls " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

#End Region


End Class
