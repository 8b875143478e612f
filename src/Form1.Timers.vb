' Runs the form's periodic housekeeping on each Timer5min tick and handles the file-watcher, menu
' and eye-swap events that feed it. The watcher callbacks only raise flags such as
' NetTreeviewHasChanged, and the next tick acts on them by reloading the tree under the network
' lock or pushing local tree changes out. On every fifth tick the handler registers this host in
' the network ini, decides mastership from that same Hosts section and refreshes the encrypted
' patient-name list. The patient dialog handler stops both timers while it runs, so the tick never
' overlaps the modal dialog.
Imports System.Net.Mail
Imports cap = WebCam_Capture
Imports System.Security.Cryptography
Imports System.Threading
Imports System.ComponentModel
Imports System.IO


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The numbered lines exist for On Error GoTo, so that Err.Erl in the handler reports the last
    ''' label reached. The timer disables itself while it works and is re-enabled only on the path
    ''' through L0, so ticks cannot stack.
    ''' </summary>
    Private Sub Timer5min_Tick(sender As Object, e As EventArgs) Handles Timer5min.Tick
        On Error GoTo L1

        ' These guards exit before the timer is disabled, so the timer keeps running and the whole
        ' tick is simply tried again on the next interval.
        If TreeviewIsUpdating Then Exit Sub
        If bDrawScotom Then Exit Sub
        If MacufixTestActive Then Exit Sub

10:     Timer5min.Enabled = False

        ' ErrorRetry is initialised only here; Resume L0 jumps past this line, so the retry count
        ' survives across the retries within one tick.
        Dim ErrorCode As Integer = 0
        Dim ErrorDescription As String
        Dim ErrorLine As Integer
        Dim ErrorSource As String = ""
        Dim ErrorRetry As Integer = 0
        DisplayTime()
        TreeView1.EndUpdate()

        ' Treeview Change shit FROM other machine
20:     If NetTreeviewHasChanged Then
30:         If Not lockNetTreeviewIsTrue() Then
35:
40:             TreeviewLoad(TreeView1, TreeViewBackupFile, aesKey, ImageList1, mellanoFont, mellanoFont.Height * 1.25, True)
            End If
            ' The flag is cleared even when another machine held the lock and the reload was
            ' skipped, so that change is only picked up again when watchlog raises the flag anew.
            NetTreeviewHasChanged = False
        End If

        ' Treeview Change shit TO other machine
        If TreeviewHasChanged Then
50:         If Not dontunlockTVlock Then unlockNetTreeview(TreeView1, ImageList1, 20)
        End If

        'Autosave
60:     If AutoSave And HasChanged Then
            ' The save only happens when AutoSave is on and HasChanged is set, and it goes to the
            ' file name built from the current cmbPatient text.
            Check2SaveFile(GetProfSaveFileName(Me, False, cmbPatient.Text, Nothing), True, True, cmbPatient.Text)
        End If

70:     If ToolStripProgressBar1.Value = ToolStripProgressBar1.Maximum Then ToolStripProgressBar1.Value = ToolStripProgressBar1.Minimum
        ' Timer5 counts completed passes, and the block below runs when Timer5 Mod 5 = 4. For
        ' example, it runs when Timer5 reaches 4, then 9, then 14, so it fires once every five
        ' ticks.
        Timer5 = Timer5 + 1

80:     If Timer5 Mod 5 = 4 Then
            ' Check License
90:         If Not lCheckDone Then lCheckDone = clsUpdate.CheckLicence(pingURL, "11.key", "Serial1", True)

            ' Am I master?
            ' Treeview writemode incl checkin
100:        ImMaster = AmIMaster()
110:        If Not ignoreNetwork Then
                ' ImMaster is computed before this write. The Hosts entry keyed by this machine's
                ' hashed serial is the same section that AmIMaster inspects on the next cycle.
                WriteLog("Form1.Timer5min writetoinifile " & NETini & ": Host", 900)
120:            WriteToIniFile(NETini, "Hosts", cvtBase642Hex(SerialHash), NetDateTime)
                WriteLog("Form1.Timer5min GetNetTimeAsync " & NETini & ": Host", 900)
                ' set ntptime every 5 min
130:            GetNetTimeAsync()

            End If
140:
150:        If ImMaster Then
            End If

155:        If Patienten Is Nothing Then
157:            If TView.Count > 1 Then
160:                GetAllPatientenNamen2Thread()
                End If
165:        ElseIf Not FileEx(PatNamesFile) Or Patienten.Count + 1 < TView.Count Then
167:            If TView.Count > 1 Then
170:                GetAllPatientenNamen2Thread()
                End If
            End If

180:        Patienten = GetTextFile2Array(PatNamesFile, 8, clsCrypto.Byte2Txt(aesKey))
            ' Patienten has just been reread and decrypted from PatNamesFile. The thread started
            ' above asks for that file to be rebuilt when Patienten was Nothing, when the file was
            ' missing, or when Patienten.Count + 1 < TView.Count (for example 8 + 1 < 10). In
            ' every case the thread is only started while TView holds more than one entry.
            clrTextArray(Patienten)
            ' Rebuilds the search combo from the freshly loaded name list, with an empty filter.
            fillcmbSuchtext("")

190:        If Not Check4Treeview() Then
200:
210:
220:
230:
            End If

        End If

240:    If Timer5 Mod autoMailImportTime = 1 Then
250:        If autoMailImport Then getAutoAKFMail()
        End If

        'updatecheck
260:    If autoUpdate Then UpdateHandling(Me)

270:    UpdateToolStripMenuItem.Enabled = Not UpdateInProgress

' Retry target for error 55 (file already open). Jumping here skips all of the work above, so only
' the disk-space check, the log reorganisation and the timer re-enable run.
L0:
280:    freeOnLogDisc = GetDriveFreeSpace(Left_(EigeneDateienPfad, 2), "MB")
290:    reorgLogFiles()

300:    Timer5min.Enabled = True
        Exit Sub
' Error 55 is retried up to 10 times with a 200 ms pause between tries. Any other error, or an
' 11th error 55, is logged.
L1:     ' Error Handler

320:    ErrorCode = Err.Number
322:    ErrorDescription = Err.Description
324:    ErrorLine = Err.Erl

330:    If ErrorCode = 55 And ErrorRetry < 10 Then
340:        ErrorRetry = ErrorRetry + 1
350:        Pause2(200)
360:        Resume L0
        End If
        WriteLog("Form1.Timer5min: " & ErrorDescription, logmode, ErrorCode, ErrorLine)
        ' Resume Next continues with the statement after the one that failed. The rest of the
        ' tick, including Timer5min.Enabled = True, still runs.
        Resume Next

    End Sub


    ''' <summary>
    ''' The AutoMailImportActive file acts as a busy marker. The import thread is started only when
    ''' the marker is absent, and the marker is written with the current user before the thread
    ''' starts, so further calls start nothing while it exists.
    ''' </summary>
    Private Sub getAutoAKFMail()
        Try
            If Not FileEx(AutoMailImportActive) Then
10:             PutTextFile(AutoMailImportActive, CurrentUser)
                Dim THREAD1 As New System.Threading.Thread(AddressOf getMailAsAKF_autothread)
                THREAD1.Start()
            End If

        Catch ex As Exception
            WriteLog("Form1.getAutoAKFMail: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl())
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the stored left-eye (lA) and right-eye (rA) grid and scotoma data through the d
    ''' buffers. It first stores the working arrays into the slot of the checked eye, then performs
    ''' the three-way swap, then loads the checked eye's slot back, recalculates and redraws. The
    ''' copy count assumes (UBound+1)² × 4 elements; for example, UBound 20 gives 21·21·4 = 1764. If
    ''' an array is shaped differently, Array.Copy throws, and the function logs the error and
    ''' returns False.
    ''' </summary>
    Private Function SwapEyes() As Boolean
        SwapEyes = False
        Try
            If LA.Checked Then
10:             Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
20:             Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)
30:             Array.Copy(scotoma, scotomaLA, scotoma.Length)
40:             Array.Copy(scotoma_Meta, scotomaLA_Meta, scotoma_Meta.Length)
            End If
            If RA.Checked Then
100:            Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
110:            Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)
120:            Array.Copy(scotoma, scotomaRA, scotoma.Length)
130:            Array.Copy(scotoma_Meta, scotomaRA_Meta, scotoma_Meta.Length)
            End If

210:        Array.Copy(AmslerBezierFeldHlA, AmslerBezierFeldHd, (UBound(AmslerBezierFeldHlA) + 1) * (UBound(AmslerBezierFeldHlA) + 1) * 4)
220:        Array.Copy(AmslerBezierFeldVlA, AmslerBezierFeldVd, (UBound(AmslerBezierFeldVlA) + 1) * (UBound(AmslerBezierFeldVlA) + 1) * 4)
230:        Array.Copy(scotomaLA, scotomad, scotomaLA.Length)
240:        Array.Copy(scotomaLA_Meta, scotomad_Meta, scotomaLA_Meta.Length)
250:        Array.Copy(AmslerBezierFeldHrA, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldHrA) + 1) * (UBound(AmslerBezierFeldHrA) + 1) * 4)
260:        Array.Copy(AmslerBezierFeldVrA, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldVrA) + 1) * (UBound(AmslerBezierFeldVrA) + 1) * 4)
270:        Array.Copy(scotomaRA, scotomaLA, scotomaRA.Length)
280:        Array.Copy(scotomaRA_Meta, scotomaLA_Meta, scotomaRA_Meta.Length)
290:        Array.Copy(AmslerBezierFeldHd, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldHd) + 1) * (UBound(AmslerBezierFeldHd) + 1) * 4)
300:        Array.Copy(AmslerBezierFeldVd, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldVd) + 1) * (UBound(AmslerBezierFeldVd) + 1) * 4)
310:        Array.Copy(scotomad, scotomaRA, scotomad.Length)
320:        Array.Copy(scotomad_Meta, scotomaRA_Meta, scotomad_Meta.Length)

            ' After the swap, the checked eye's slot holds the other eye's former data, and that
            ' data becomes the working set passed to CalculateAmsler.
            If LA.Checked Then
400:            Array.Copy(AmslerBezierFeldHlA, AmslerBezierFeldH, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
410:            Array.Copy(AmslerBezierFeldVlA, AmslerBezierFeldV, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)
420:            Array.Copy(scotomaLA, scotoma, scotoma.Length)
430:            Array.Copy(scotomaLA_Meta, scotoma_Meta, scotoma_Meta.Length)
440:            CalculateAmsler(Me, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, TreeView1, True, False, 2)
            End If
            If RA.Checked Then
500:            Array.Copy(AmslerBezierFeldHrA, AmslerBezierFeldH, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
510:            Array.Copy(AmslerBezierFeldVrA, AmslerBezierFeldV, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)
520:            Array.Copy(scotomaRA, scotoma, scotoma.Length)
530:            Array.Copy(scotomaRA_Meta, scotoma_Meta, scotoma_Meta.Length)
540:            CalculateAmsler(Me, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, TreeView1, True, False, 1)
            End If

600:        DrawAmsler(Me, PicB1, cbHori.Checked, cbVert.Checked, CheckBox1.Checked, TreeView1, True)
610:        HasChanged = True
620:        If AutoSave Then cmdSave.Enabled = False Else cmdSave.Enabled = HasChanged
            ' Marks the document as changed. With AutoSave on, the Save button stays disabled
            ' because the timer saves instead.
            SwapEyes = True
        Catch ex As Exception
            WriteLog("SwapEyes: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl())
            SwapEyes = False
        End Try

    End Function

    ''' <summary>
    ''' Returns True without reading anything when the network is ignored. Otherwise this machine is
    ''' master only if the Hosts section has an upper bound above 1 and the entry at index 1
    ''' contains this machine's hex serial hash. A section with only two entries never yields
    ''' master.
    ''' </summary>
    Private Function AmIMaster() As Boolean
        If ignoreNetwork Then Return True
        Dim isMaster As Boolean
        Try
            Dim lines() As String
            isMaster = False
10:         lines = getiniParagraph(NETini, "Hosts")
20:         If UBound(lines) > 1 Then
30:             If InStr(lines(1), cvtBase642Hex(SerialHash)) > 0 Then
                    isMaster = True
                End If
            End If
            AmIMaster = isMaster
        Catch ex As Exception
            WriteLog("Form1.AmIMaster: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl())
            AmIMaster = False
        End Try
    End Function

    ''' <summary>
    ''' Toggles select-line mode and persists it under View/SelectALine in the local ini. Turning
    ''' the mode off resets both remembered edit lines to 0.
    ''' </summary>
    Private Sub SelLineToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelLineToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Try
10:         SelLineBehave = Not SelLineBehave
20:         WriteToIniFile(localinifile, "View", "SelectALine", cvtBool2String(SelLineBehave))
30:         SelLineToolStripMenuItem.Checked = SelLineBehave
40:         If Not SelLineBehave Then
50:             LastEditLineH = 0
60:             LastEditLineV = 0
            End If
        Catch ex As Exception
            WriteLog("Form1.SelLineToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl())
        End Try

    End Sub

    ''' <summary>
    ''' Runs an update check by hand. autoUpdate is cleared for the duration of the call and
    ''' UpdateInProgress is reset, so UpdateHandling starts fresh with MsgBoxO; the user's
    ''' autoUpdate setting is restored afterwards.
    ''' </summary>
    Private Sub UpdateToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateToolStripMenuItem.Click
        Try
10:         UpdateToolStripMenuItem.Enabled = False
20:         ScreenMousePointer(Me, MousePointer.hourglass)
30:         Dim autoUpdateMem As Boolean = autoUpdate
40:         autoUpdate = False
50:         UpdateInProgress = False
60:         UpdateHandling(MsgBoxO)
70:         autoUpdate = autoUpdateMem

        Catch ex As Exception
            WriteLog("Form1.UpdateToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl())
        End Try
        ' The menu item stays disabled while an update is still in progress; the timer tick
        ' re-enables it later from the same flag.
        If UpdateInProgress = False Then UpdateToolStripMenuItem.Enabled = True
        ScreenMousePointer(Me, MousePointer.normal)

    End Sub


    ''' <summary>
    ''' FileSystemWatcher callback. It never reloads anything itself; it only sets
    ''' NetTreeviewHasChanged for Timer5min_Tick to act on, or collects .akf file names.
    ''' watchlogwaiting keeps a second event from starting another wait loop while one is already
    ''' running.
    ''' </summary>
    Public Sub watchlog(source As Object, e As FileSystemEventArgs)
        Dim i As Integer = 0
        Try
10:         If e.ChangeType = WatcherChangeTypes.Changed Then
20:             If e.FullPath = TreeViewBackupFile Then 'I have a change to treeview
30:                 If watchlogwaiting = False Then
40:                     If Not lockNetTreeviewIsMe("") Then
                            ' When the tree backup changes and this machine does not hold the
                            ' lock, the callback waits up to 100 seconds, one-second steps, for
                            ' the lock file to vanish before flagging the change. If the lock is
                            ' already gone, the flag is set immediately.
                            i = 0
50:                         While FileEx(TreeViewLockFile) And i < 100
60:                             i = i + 1
70:                             watchlogwaiting = True
80:                             Pause2(1000) '1 sec
                            End While
90:                         If i >= 100 Then
                                WriteLog("Form1.watchlog endless loop detected (fileex(TreeviewLockFile)): " & TreeViewLockFile, logmode)
                            End If
100:                        NetTreeviewHasChanged = True
110:                        watchlogwaiting = False
                        End If
                    End If
                End If
                ' Changes to the local chat file start the chat window unless it is already open.
                If e.FullPath = localChatFile Then
                    If Not ChatActive Then StartChat()
                End If
                WriteLog($"File changed: {e.FullPath}", 500)
            End If
            ' Creating Treeini flags a network tree change. While the tree is updating, newly
            ' created .akf paths are appended to UpdateFinas, with case-insensitive
            ' de-duplication.
            If e.ChangeType = WatcherChangeTypes.Created Then
120:            If e.FullPath = Treeini Then
130:                NetTreeviewHasChanged = True
                End If
                WriteLog("File created: " & e.FullPath, 900)
140:            If TreeviewIsUpdating Then
                    If UpdateFinas IsNot Nothing Then
150:                    If GetFileExt(e.FullPath, True, True) = ".akf" Then
160:                        If Not IsStrInArray(e.FullPath, UpdateFinas, CompareMethod.Text) Then
170:                            ReDim Preserve UpdateFinas(0 To UBound(UpdateFinas) + 1)
180:                            UpdateFinas(UBound(UpdateFinas)) = e.FullPath
                            End If
                        End If
                    Else
190:                    WriteLog("Form1.watchlog: UpdateFinas Is Nothing", logmode)
                    End If
                End If
            End If
200:        If e.ChangeType = WatcherChangeTypes.Deleted Then
210:            If e.FullPath = TreeViewLockFile Then
220:                If watchlogwaiting = False Then
230:                    watchlogwaiting = True
240:                    i = 0
250:                    While FileEx(TreeViewLockFile) And i < 1000
260:                        i = i + 1
270:                        Pause2(1000)  '1 sec
                        End While
280:                    If i >= 1000 Then
                            WriteLog("Form1.watchlog wait too long (TreeViewLockFile): " & TreeViewLockFile, logmode)
                        End If
                        ' The wait above allows up to 1000 seconds for a re-created lock file to
                        ' go away. The change is flagged only if the lock file is still gone
                        ' afterwards; otherwise the flag is explicitly cleared.
                        If Not FileEx(e.FullPath) Then
290:                        NetTreeviewHasChanged = True
                        Else
                            NetTreeviewHasChanged = False
                        End If
300:                    watchlogwaiting = False
                    End If
                End If
310:            WriteLog("File deleted: " & e.FullPath, 500)
            End If
        Catch ex As Exception
            WriteLog("logChange: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl())
        End Try

    End Sub

    ''' <summary>
    ''' Renames are only logged and never raise a tree change.
    ''' </summary>
    Public Sub logrename(source As Object, e As System.IO.RenamedEventArgs)
        WriteLog("File renamed: " & vbNewLine & e.OldName & " to " & e.Name, 50)
    End Sub

    ''' <summary>
    ''' Climbs from the selected node (levels 0 to 2) to its level-0 patient node and looks up
    ''' master data by that node's Tag. With no selection, or a node deeper than level 2, it returns
    ''' the initStammPatData default.
    ''' </summary>
    Private Function GetTreeviewSelectedPatient() As StammPatDataStrk

        Dim Treeviewselectednode As String = ""
        Dim treeviewselectednodeTag As String = ""
        Dim pMaster As StammPatDataStrk = initStammPatData()

        If Not IsNothing(TreeView1.SelectedNode) Then
            If TreeView1.SelectedNode.Level = 0 Then
                Treeviewselectednode = TreeView1.SelectedNode.Text
                treeviewselectednodeTag = TreeView1.SelectedNode.Tag.ToString
            ElseIf TreeView1.SelectedNode.Level = 1 Then
                Treeviewselectednode = TreeView1.SelectedNode.Parent.Text
                treeviewselectednodeTag = TreeView1.SelectedNode.Parent.Tag.ToString
            ElseIf TreeView1.SelectedNode.Level = 2 Then
                Treeviewselectednode = TreeView1.SelectedNode.Parent.Parent.Text
                treeviewselectednodeTag = TreeView1.SelectedNode.Parent.Parent.Tag.ToString
            End If
        End If

        ' An empty node text skips the lookup, so the default record is returned.
        If Treeviewselectednode.Length > 0 Then
            pMaster = GetMasterData(treeviewselectednodeTag, "", "")
        End If

        Return pMaster
    End Function

    ''' <summary>
    ''' Opens the patient dialog for the selected patient, or for a new patient when the selection
    ''' has no KdNr. Both timers are stopped first, so no tick reloads the tree under the modal
    ''' dialog. The previous selection and Text2 are restored afterwards.
    ''' </summary>
    Private Sub PatAnlegenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PatAnlegenToolStripMenuItem.Click, NeuerPatientToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Try
10:         Timer10sec.Enabled = False
20:         Timer5min.Enabled = False
            Dim neuname As String = ""
40:         Pause2(100)
50:         ScreenMousePointer(Me, MousePointer.hourglass)
60:         Dim holdText2 = Text2.Text
70:         Dim selNode As TreeNode = TreeView1.SelectedNode()
80:         Dim tPMaster As StammPatDataStrk = GetTreeviewSelectedPatient()

90:         StammPat.tNName = tPMaster.NachName
100:        StammPat.tVName = tPMaster.Vorname
110:        StammPat.DatahasChanged = False

            'PatientenID als Dateiname verwenden
120:        If tPMaster.KdNr.Length > 0 Then
130:            StammPat.tEMail = tPMaster.EMail
140:            StammPat.tKdNr = tPMaster.KdNr
150:            StammPat.NeuAnlegen = False
            Else
200:            StammPat.tEMail = ""
210:            StammPat.NeuAnlegen = True
            End If

220:        StammPat.ShowDialog(Me)
230:        If StammPat.SomeDatahasChanged Then
240:            UpdateTreeView(True, True, True)
250:            StammPat.SomeDatahasChanged = False
            End If
260:        Text2.Text = holdText2
270:        fillcmbPatient(getName(tPMaster.NachName, tPMaster.Vorname))
280:        fillcmbSuchtext(getName(tPMaster.NachName, tPMaster.Vorname))
290:        TreeView1.Focus()
300:        TreeView1.SelectedNode = selNode
310:        ScreenMousePointer(Me, MousePointer.normal)
        Catch ex As Exception
            WriteLog("Amsler.PatAnlegenToolStripMenuItem_Click: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl())
        Finally
            ' The timers are re-enabled here whether or not the dialog succeeded, so both always
            ' end up running after this handler.
            ScreenMousePointer(Me, MousePointer.normal)
            Timer5min.Enabled = True
            Timer10sec.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the combo from the tree when wer is empty or not an exact entry. For example, a name
    ''' already listed leaves the combo untouched.
    ''' </summary>
    Public Sub fillcmbPatient(ByVal wer As String)
        ' From Treeview
        ScreenMousePointer(Me, MousePointer.hourglass)
        If wer.Length = 0 Then
            getPatfromTree(cmbPatient, TreeView1)
            cmbPatient.Sorted = True
        ElseIf cmbPatient.FindStringExact(wer) = -1 Then
            getPatfromTree(cmbPatient, TreeView1)
            cmbPatient.Sorted = True
        End If
        ScreenMousePointer(Me, MousePointer.normal)
    End Sub
End Class
