' Keeps the main form's patient search lists, patient combo box, distance-sensor display and
' several menu commands in step with the patient tree. fillcmbSuchtext loads the patient name
' array once, then mirrors it into cmbSuchtext and into PatientenStringCol, which also serves as
' Text2's autocomplete source. The distance checkbox, its menu item and TimerReadDist share
' bUseDistance, sDistComPort and the progress bar. Timer10sec periodically rereads settings and
' starts background threads for device and network checks. Most menu handlers return at once while
' kontextHilfe is set. The rich text box handlers swap a hint text in and out around focus
' changes.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Management
Imports System.Threading
Imports System.Timers
Imports System.Xml.Serialization
Imports System.IO.Compression
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports WindowsApplication1.BasicFunc


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the search combo and the autocomplete collection from the cached patient array. The
    ''' On Error handler logs the failing numbered label and resumes at the next statement, so the
    ''' routine always runs on to restore the status text.
    ''' </summary>
    Public Sub fillcmbSuchtext(wer As String)
        On Error GoTo err_
        Dim II As Integer = 0

        ' Saved here and put back before Exit Sub; after an error, Resume Next still reaches that
        ' restore.
        Dim txtsave As String = ToolStripStatusLabel1.Text
        ToolStripStatusLabel1.Text = "fill search text ..."
        ' The array is loaded only while Patienten is Nothing, so once it is filled it stays
        ' cached across calls and later calls only rebuild the lists.
        If Patienten Is Nothing Then
10:
            Patienten = BasicFunc.GetTextFile2Array(PatNamesFile, 8, clsCrypto.Byte2Txt(aesKey))
20:
            clrTextArray(Patienten)
        End If
        If Not Patienten Is Nothing Then
30:
            ' Text2's autocomplete is bound to the same collection object that is cleared and
            ' refilled below, so it always shows the current contents without being assigned
            ' again.
            Text2.AutoCompleteCustomSource = PatientenStringCol
40:
            Text2.AutoCompleteMode = AutoCompleteMode.None
50:
            Text2.AutoCompleteSource = AutoCompleteSource.CustomSource

            ' The rebuild runs only when the counts differ. Empty entries are skipped below, so an
            ' array holding any empty string never matches. Example: 5 entries with one empty give
            ' a collection of 4; the next call sees 4 <> 5 and rebuilds again.
            If PatientenStringCol.Count <> Patienten.Count Then
55:
60:
                cmbSuchtext.Items.Clear()

70:
                PatientenStringCol.Clear()

80:
                ToolStripProgressBar1.Minimum = 0
90:
                ' Maximum equals the entry count and Value is set to II + 1, so the bar reaches
                ' Maximum on the last entry and never exceeds it.
                ToolStripProgressBar1.Maximum = Patienten.Count
                For II = 0 To Patienten.Count - 1
100:
                    ToolStripProgressBar1.Value = II + 1
110:
                    If Patienten(II).Length > 0 Then
120:
                        cmbSuchtext.Items.Add(Patienten(II))
130:
                        PatientenStringCol.Add(Patienten(II))
                    End If
                    ' Message pumping is throttled. With 100 entries, CInt(100 / 10) = 10, so
                    ' DoEvents runs at II = 0, 10, …, 90 and at 96–99 (II > 95). The outer check
                    ' keeps the Mod divisor from being 0, which would happen for fewer than 5
                    ' entries. Note that Or evaluates both sides. DoEvents lets other UI events
                    ' run while the lists are only partly filled.
                    If Patienten.Count > 10 Then
140:
                        If II Mod CInt(Patienten.Count / 10) = 0 Or II > Patienten.Count - 5 Then
                            Application.DoEvents()
                        End If
                    End If
                Next
150:
                ToolStripProgressBar1.Value = ToolStripProgressBar1.Minimum

160:
                ' fillText2 is called again only when Text2 holds text that differs from St(115),
                ' so the rebuilt list is followed by a refill only for an entered search.
                If Text2.Text.Length > 0 And Text2.Text <> St(115) Then
170:
                    fillText2()
                End If
            End If
        End If
        ToolStripStatusLabel1.Text = txtsave
        Exit Sub
err_:
        ' Err.Erl reports the nearest numbered label before the failing statement; the labels
        ' 10–170 exist so the log can place the error.
        WriteLog("Form1.fillcmbSuchtext: " + Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next

    End Sub

    Private Sub MailToToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MailToToolStripMenuItem.Click
        ' While kontextHilfe is set, this and the other guarded menu handlers return without
        ' acting.
        If kontextHilfe Then Exit Sub
        sendMail2Professional(Me, MsgBoxO, False, Nothing)

    End Sub
    Private Sub cmbPatient_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbPatient.DrawItem
        Dim col1 As Color
        Dim col2 As Color
        ' The composite St(235) + DelimNames + St(236) passed here is the same text that
        ' cmbPatient_Validating treats as "no patient".
        BasicFunc.ComboBoxColor(cmbPatient, sender, e, col1, col2, St(235) + DelimNames + St(236))

    End Sub
    Private Sub cmbPatient_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbPatient.KeyUp
        Dim X, Y As Integer

        X = Control.MousePosition.X
        Y = Control.MousePosition.Y
        ' Keys typed in the combo are handed on to the form-wide key handler.
        Form1_KeyUp(sender, e)

    End Sub
    Private Sub cmbPatient_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmbPatient.MouseWheel
        ' Only when lWinOs is below 10000000 is the wheel event marked handled, which stops the
        ' combo from changing its own selection, and passed to the form's wheel handler. The cast
        ' relies on e being a HandledMouseEventArgs at run time.
        If lWinOs < 10000000 Then
            Dim Castedobject As HandledMouseEventArgs = e
            Castedobject.Handled = True
            Form1_MouseWheel(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Selects the tree node for the patient in the combo. The search is skipped when the selected
    ''' node's full path already contains the combo text, because InStr returns 0 only when it does
    ''' not. Example: with the path "X\Smith, John\Y" and the text "Smith, John", nothing is
    ''' searched.
    ''' </summary>
    Private Sub cmbPatient_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles cmbPatient.SelectedValueChanged
        Dim ex As Exception
        Dim errLine As Integer
        Try
            errLine = 10
            If cmbPatient.Text.Length > 0 Then
                errLine = 20
                If Not IsNothing(TreeView1.SelectedNode) Then
                    errLine = 30
                    If InStr(TreeView1.SelectedNode.FullPath, cmbPatient.Text) = 0 Then
                        errLine = 40
                        FindnSelectNode(TreeView1, cmbPatient.Text, False, CompareMethod.Text, 0, False)
                    End If
                Else
                    errLine = 50
                    FindnSelectNode(TreeView1, cmbPatient.Text, False, CompareMethod.Text, 0, False)
                End If
            End If

        Catch ex
            WriteLog("cmbPatient_SelectedValueChanged: " & ex.Message, logmode, ex.HResult, Err.Erl, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the combo loses focus. The entered name is normalised and written back. If the
    ''' name is not found in master data and immedPatStamm is set, the patient dialog opens preset
    ''' for a new record, and the tree is reloaded if the dialog reports changes.
    ''' </summary>
    Private Sub cmbPatient_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmbPatient.Validating
        Dim ex As Exception
        Dim errLine As Integer
        Try
            Dim lastIdx As Integer
            Dim arrTmp() As String
            Dim found As Boolean
            Dim i As Integer
            Dim StammPatData, StammPatData2 As StammPatDataStrk
            Dim PatStamm As StammPat

            Dim keyCode As String
            errLine = 10
            lastIdx = 0
            errLine = 20
            keyCode = cmbPatient.Text

            errLine = 30
            StammPatData = initStammPatData

            errLine = 40
            If keyCode.Length = 0 Then
                'nothing entered ?
                errLine = 50
                ' With an empty combo, the patient selected in the tree supplies the name, so
                ' validation works on that patient.
                StammPatData = GetTreeviewSelectedPatient()
                errLine = 60
                keyCode = ModLANLETRA.getName(StammPatData.NachName, StammPatData.Vorname)
                errLine = 70
                If keyCode.Length > 0 Then cmbPatient.Text = keyCode
            End If
            errLine = 80
            found = False
            errLine = 90
            arrTmp = Nothing
            errLine = 100
            StammPatData2 = initStammPatData
            errLine = 110
            ' The formatted name is shown back in the combo, so the user sees the same text that
            ' is split and checked below.
            keyCode = formatNameText(keyCode, 3)
            errLine = 120
            If keyCode.Length > 0 Then cmbPatient.Text = keyCode
            errLine = 130
            ' The surname comes before the comma and the first name after it. "Smith, John" gives
            ' "Smith" and " John", which is trimmed to "John". Without a comma only NachName is
            ' set, and any parts after the second are ignored.
            arrTmp = Split(keyCode, ",")

            errLine = 140
            'If a New patient must be created .....
            If keyCode.Length > 0 And keyCode <> St(235) + DelimNames + St(236) Then
                errLine = 150
                StammPatData2.NachName = Trim(arrTmp(0))
                errLine = 160
                If UBound(arrTmp) > 0 Then StammPatData2.Vorname = Trim(arrTmp(1))

                errLine = 170
                ' The dialog is offered only when MasterDataEx returns False for these names and
                ' immedPatStamm allows it.
                If Not MasterDataEx(StammPatData2) Then
                    errLine = 180
                    If immedPatStamm Then
                        errLine = 190
                        PatStamm = New StammPat
                        errLine = 200
                        ' The flags and names are set before ShowDialog. The dialog is modal, so
                        ' everything read afterwards reflects what happened inside it.
                        StammPat.NeuAnlegen = True
                        errLine = 210
                        StammPat.tNName = StammPatData2.NachName
                        errLine = 220
                        StammPat.tVName = StammPatData2.Vorname

                        errLine = 230
                        StammPat.DatahasChanged = False
                        errLine = 240
                        PatStamm.ShowDialog(Me)
                        errLine = 250
                        ' The flag is cleared after the refresh so a later dialog starts from
                        ' False. UpdateTreeView reloads the tree so a new patient appears at once.
                        If StammPat.SomeDatahasChanged Then
                            errLine = 260
                            UpdateTreeView(True, True, True)
                            errLine = 270
                            StammPat.SomeDatahasChanged = False
                        End If
                    End If
                End If
            End If


        Catch ex
            WriteLog("Form1.cmbPatient_Validating: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the 3D graphic window titled with the selected node's path. Each path part is followed
    ''' by MinusDelim, so "P\Q" gives "P" &amp; MinusDelim &amp; "Q" &amp; MinusDelim; St(21) and/or
    ''' St(20) are appended for the RA and LA options.
    ''' </summary>
    Private Sub Grafik3DToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles Grafik3DToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Try
            Dim arrTmp() As String
            GetAsyncKeyState_(VK_ESCAPE)
            GetAsyncKeyState_(VK_ESCAPE)
            ScreenMousePointer(Me, MousePointer.hourglass)
            ' f is typed as Object, so Text and noKeyCtrl are resolved late, at run time, and a
            ' missing member fails only when that line runs, inside this Try.
            Dim f As Object = NewGrafik3D()
            Dim I As Integer = 0
            If Not IsNothing(TreeView1.SelectedNode) Then
                arrTmp = Split(TreeView1.SelectedNode.FullPath.ToString, "\")

                f.Text = ""
                For I = 0 To UBound(arrTmp)
                    f.Text = f.Text & arrTmp(I) & MinusDelim
                Next

                If Me.RA.Checked Then f.Text &= St(21)
                If Me.LA.Checked Then f.Text &= St(20)
            End If
            ' noKeyCtrl is True only while Show runs and is cleared straight afterwards.
            f.noKeyCtrl = True
            f.Show()
            f.noKeyCtrl = False
            ScreenMousePointer(Me, MousePointer.normal)
        Catch ex As Exception
            WriteLog("Form1.Grafik3DToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl, True)
            ' The cursor is reset here as well, so a failure does not leave the hourglass showing.
            ScreenMousePointer(Me, MousePointer.normal)
        End Try

    End Sub

    ' Grafik3D needs WPF: built in its own method, a missing WPF fails this call inside the callers' Try.
    Private Function NewGrafik3D() As Object
        Return New Grafik3D
    End Function

    ''' <summary>
    ''' Application.Run blocks the calling thread until this window closes, so it only suits a
    ''' thread of its own.
    ''' </summary>
    Private Sub StartGrafik3dThread()
        Dim Grafik3D1 As New Grafik3D

        Application.Run(Grafik3D1)
    End Sub

    ''' <summary>
    ''' Dispatcher.Run keeps a WPF message loop running on the calling thread after Show, and it
    ''' blocks that thread in the same way.
    ''' </summary>
    Private Sub ThreadStartingPoint()
        Dim Grafik3D1 As New Grafik3D

        Grafik3D1.Show()
        System.Windows.Threading.Dispatcher.Run()
    End Sub
    Private Sub WebCamToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles WebCamToolStripMenuItem.Click

        If kontextHilfe Then Exit Sub

        Eyetracking.Show()
    End Sub
    Private Sub EyeSwapToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EyeSwapToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        ' When SwapEyes reports failure, an exclamation message box is shown and nothing else
        ' changes.
        If Not SwapEyes() Then BasicFunc.MsgBox_(app4eyesFontMSG, "Error", MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
    End Sub
    Private Sub HelpIndexToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles HelpIndexToolStripMenuItem.Click

        ' If the manual PDF is missing, it is downloaded and then copied from the Downloads folder
        ' under the file name taken from the download URL (the part after the last "/"). That
        ' branch does not open the file; a later click finds it and opens it.
        If FileEx(MyDocFolder & "LANLETRA-Professional" & help_ext & ".pdf", False) = False Then
            DownloadProfManual(Me)
            Dim dwnfolder As String = GetSpecialFolder(BasicFunc.CSIDLS.CSIDL_DOWNLOADS, False, False)
            CopyFile(dwnfolder & GetFileName(frmDownloadFile.DownloadFileURL, True, "/", False, 0), MyDocFolder & "LANLETRA-Professional" & help_ext & ".pdf", False, False, False, False, Nothing)
        Else
            clsUpdate.Execute(MyDocFolder & "LANLETRA-Professional" & help_ext & ".pdf")
        End If
    End Sub
    Private Sub StatisticsRToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles StatisticsRToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub

        Dim tt As Int32 = 0

    End Sub
    ''' <summary>
    ''' bUseDistance becomes True only when both the checkbox and bWatchDistance are set, and only
    ''' then is the reading timer started. Unchecking stops the timer and resets the label colour,
    ''' progress bar and status text. The menu item mirrors the box in both cases.
    ''' </summary>
    Private Sub cbWatchDistance_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbWatchDistance.CheckedChanged
        Dim dMinimum As Integer
        Dim ex As Exception
        Dim errLine As Integer
        If kontextHilfe Then Exit Sub
        Try
            errLine = 10
            bUseDistance = False
            errLine = 20
            If cbWatchDistance.Checked Then
                errLine = 30
                If bWatchDistance Then bUseDistance = True
                errLine = 40
                If bUseDistance = True Then
                    TimerReadDist.Enabled = True
                End If
            Else
                errLine = 100
                TimerReadDist.Enabled = False
                errLine = 110
                lblValues.BackColor = Me.BackColor
                errLine = 120
                lblValues.Refresh()
                errLine = 130
                ToolStripProgressBar1.Value = ToolStripProgressBar1.Minimum
                errLine = 140
                ToolStripStatusLabel1.Text = ""
            End If
            errLine = 150
            MNUDistanceToolStripMenuItem.Checked = cbWatchDistance.Checked
            errLine = 160
            If cbWatchDistance.Checked = False Then lblValues.BackColor = Me.BackColor

        Catch ex
            WriteLog("Form1.Grafik3DToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl, True)

        End Try

    End Sub


    ''' <summary>
    ''' Reads the sensor once per tick and shows the distance against the target from calcDistance.
    ''' The timer is off while a reading is taken and is switched on again at the end only if the
    ''' box is still checked, so ticks cannot overlap. An exception skips that step and leaves the
    ''' timer off.
    ''' </summary>
    Private Sub TimerReadDist_Tick(sender As System.Object, e As System.EventArgs) Handles TimerReadDist.Tick
        Dim pd As Integer
        Dim dist, calcdist As Double
        Dim bret As Boolean
        Dim ex As Exception
        Dim errLine As Integer
        ' This exit happens before the timer is disabled, so ticks keep coming and reading resumes
        ' when the tree update ends.
        If TreeviewIsUpdating Then Exit Sub
        Try
            errLine = 10
            TimerReadDist.Enabled = False
            errLine = 20
            lblValues.BackColor = Me.BackColor
            errLine = 30
            dist = 0
            errLine = 40
            calcdist = 0
            errLine = 50
            pd = 0
            errLine = 60
            If cbWatchDistance.Checked Then
                errLine = 70
                ToolStripProgressBar1.Minimum = 0

                errLine = 80
                ToolStripProgressBar1.Maximum = 100

                errLine = 90
                ' A port is looked up only while none is known. The next check reads sDistComPort
                ' again, so a port found here is used in this tick only if the lookup updated that
                ' field.
                If sDistComPort.Length = 0 Then
                    bret = clsUSB.GetDEVComPort(sDistComPort)
                End If
                errLine = 100
                If sDistComPort.Length > 0 Then
                    errLine = 110
                    dist = clsUSB.GetDistance(sDistComPort, 5) + SpacingKorr / 10
                    errLine = 120
                    ' Val takes the leading number of the returned text and gives 0 when there is
                    ' none.
                    calcdist = Val(calcDistance(True))
                    errLine = 130
                    ' The corrected value is at or below SpacingKorr / 10 only when the raw
                    ' reading was zero or negative. That case is taken as a device fault, so the
                    ' sensor is probed again.
                    If dist <= (SpacingKorr / 10) Then
                        'USB device error? 
                        'no .. perhaps not conected?
                        cbWatchDistance.Enabled = clsUSB.isDistanceDevAvail(sDistComPort, 1)
                    End If
                    errLine = 140
                    MNUDistanceToolStripMenuItem.Enabled = cbWatchDistance.Enabled

                    errLine = 150
                    ' If bWatchDistance is off, the box is unchecked. That fires its
                    ' CheckedChanged handler, which also stops the timer.
                    If bWatchDistance Then
                        errLine = 160
                        ' The target distance maps to the middle of the bar. With calcdist 40 and
                        ' dist 40, pd is 50; with dist 100 it is 125 and is clamped to 100. If
                        ' calcdist is 0 the quotient is infinite, CInt throws, and the Catch
                        ' leaves the timer off.
                        pd = CInt((dist / (calcdist * 2)) * 100)

                        errLine = 170
                        If pd > ToolStripProgressBar1.Maximum Then
                            pd = ToolStripProgressBar1.Maximum
                        End If

                        errLine = 180
                        If pd < ToolStripProgressBar1.Minimum Then
                            pd = ToolStripProgressBar1.Minimum
                        End If
                        errLine = 190
                        ToolStripProgressBar1.Value = pd
                        errLine = 200
                        ' St(128) is shown when the reading is past the target and St(129)
                        ' otherwise; inside the OK band below, St(127) replaces either one.
                        If calcdist < dist Then
                            errLine = 210
                            ToolStripStatusLabel1.Text = St(128)
                        Else
                            errLine = 220
                            ToolStripStatusLabel1.Text = St(129)
                        End If

                        errLine = 230
                        ' Both bands are open intervals around calcdist. Example: with calcdist
                        ' 40, SpacingTolYellow 20 and SpacingTolRed 50, a reading of 41 is OK, 44
                        ' gets AttBackCol and 46 stays red. A reading exactly on a limit counts as
                        ' outside.
                        If calcdist + SpacingTolYellow / 10 > dist And calcdist - SpacingTolYellow / 10 < dist Then
                            errLine = 240
                            lblValues.BackColor = OKBackCol
                            errLine = 250
                            ToolStripStatusLabel1.Text = St(127)
                        Else
                            errLine = 260
                            lblValues.BackColor = Color.Red
                            errLine = 270
                            If calcdist + SpacingTolRed / 10 > dist And calcdist - SpacingTolRed / 10 < dist Then
                                errLine = 280
                                lblValues.BackColor = AttBackCol
                            End If
                        End If
                    Else
                        errLine = 400
                        cbWatchDistance.Checked = False
                        errLine = 410
                        lblValues.BackColor = Me.BackColor
                    End If
                End If
            End If
            errLine = 500
            If cbWatchDistance.Checked Then TimerReadDist.Enabled = True
        Catch ex
            WriteLog("Form1.Grafik3DToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl, True)
        End Try
    End Sub

    ''' <summary>
    ''' Periodic housekeeping: re-enables the distance controls from the ini file and starts a
    ''' device search thread when no port is known. It then switches the internet-dependent menu
    ''' items and starts a network drive check thread. The timer is disabled while this runs and
    ''' enabled again at the end.
    ''' </summary>
    Private Sub Timer10sec_Tick(sender As System.Object, e As System.EventArgs) Handles Timer10sec.Tick
        Dim bret As Boolean
        Dim errline As Integer = 10
        ' These exits come before the timer is disabled, so it keeps ticking and tries again on
        ' the next tick.
        If TreeviewIsUpdating Then Exit Sub
        errline = 20
        If bDrawScotom Then Exit Sub


        errline = 25
        cbWatchDistance.Enabled = ReadFromIniFile(localinifile, "System", "DevComPort", "false", IniRetVal.Logisch, "", 0)


        errline = 30
        Timer10sec.Enabled = False

        errline = 40
        ' Clearing the port while watching is off makes the next test true, so a device search
        ' thread is started on every tick in that state.
        If bWatchDistance = False Then sDistComPort = ""

        errline = 50
        If sDistComPort.Length = 0 Then
            Try
                errline = 60
                ' The thread is started and the tick does not wait for it, so thrDistGetDev runs
                ' alongside the UI.
                Dim thrDistGetDevice As New Threading.Thread(AddressOf thrDistGetDev)

                errline = 100
                thrDistGetDevice.Start()
            Catch ex As Exception
                WriteLog("Amsler.Timer10sec.Tick: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl, True)
            End Try

        End If
        errline = 120
        MNUDistanceToolStripMenuItem.Enabled = cbWatchDistance.Enabled
        errline = 130
        cbWatchDistance.Refresh()

        errline = 140
        If clsNetwork.IsConnectionAvailable(False) Then
            errline = 150
            WizardToolStripMenuItem.Enabled = True
            errline = 160
            HelpInternetToolStripMenuItem.Enabled = True
        Else
            errline = 170
            WizardToolStripMenuItem.Enabled = False
            errline = 180
            HelpInternetToolStripMenuItem.Enabled = False
        End If

        Try
            errline = 200
            ' A new thread is created on every tick that gets this far; the tick does not wait for
            ' it either.
            Dim thrChkNetDrv As New Threading.Thread(AddressOf thrCheckNetworkDrv)

            errline = 270
            thrChkNetDrv.Start()

        Catch ex As Exception
            WriteLog("Amsler.Timer10sec.Tick: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
        End Try

        Timer10sec.Enabled = True
    End Sub

    Private Sub MNUDistanceToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MNUDistanceToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Try
            ' Setting Checked fires cbWatchDistance_CheckedChanged, which starts or stops the
            ' timer and mirrors the menu item before the next lines run.
            cbWatchDistance.Checked = Not cbWatchDistance.Checked
            MNUDistanceToolStripMenuItem.Checked = cbWatchDistance.Checked
            If cbWatchDistance.Checked = False Then lblValues.BackColor = Me.BackColor
        Catch ex As Exception
            WriteLog("Form1.MNUDistanceToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)

        End Try

    End Sub
    ''' <summary>
    ''' After confirmation, hides the patient of the selected level 1 or level 2 node. The MD5 of
    ''' the level 1 node's Tag file name is stored under "Hide" in Hideini, and the node is then
    ''' removed from the tree. Root nodes (level 0) are left alone.
    ''' </summary>
    Private Sub HideMessToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles HideMessToolStripMenuItem.Click

        Dim I As Integer
        Dim ex As Exception
        Dim chk As String
        Dim xmlTmp As String
        Dim level As Integer
        Dim hidenode As TreeNode
        Dim arrTmp() As String
        Dim arrPath As String
        Try
            I = 0
            chk = ""
            xmlTmp = ""
            level = 0
            hidenode = Nothing
            If Not IsNothing(TreeView1.SelectedNode) Then
                ' The confirmation shows at most the first two path parts, each followed by a line
                ' feed.
                arrTmp = Split(TreeView1.SelectedNode.FullPath, TreeView1.PathSeparator)
                arrPath = ""
                For I = 0 To UBound(arrTmp)
                    If I < 2 Then
                        arrPath = arrPath & arrTmp(I) & vbLf
                    End If
                Next
                Select Case MsgBox_(app4eyesFontMSG, St(378) & vbLf & vbLf & arrPath, Me, MessageBoxButtons.OKCancel, St(135), MessageBoxIcon.Question, 0)
                    Case vbOK
                        level = TreeView1.SelectedNode.Level
                        If level > 0 Then
                            lockNetTreeview(TreeView1, ImageList1, 20)
                            If level = 1 Then
                                If Not TreeView1.SelectedNode.Tag Is Nothing Then
                                    chk = TreeView1.SelectedNode.Tag.ToString
                                    chk = GetFileName(chk, True, "\", False, 0)
                                    xmlTmp = md5Str(chk)
                                End If
                            End If
                            If level = 2 Then
                                ' For a level 2 node the key is taken from the parent's Tag, so
                                ' both levels hide the same level 1 entry.
                                If Not TreeView1.SelectedNode.Tag Is Nothing Then
                                    chk = TreeView1.SelectedNode.Parent.Tag.ToString
                                    chk = GetFileName(chk, True, "\", False, 0)
                                    xmlTmp = md5Str(chk)
                                End If
                            End If
                            If chk.Length > 0 Then
                                ' The tree is changed only when the ini write succeeds, so the
                                ' tree and the hide list stay consistent.
                                If WriteToIniFile(Hideini, "Hide", xmlTmp, "1", 3, False, "", 0) Then
                                    If level = 1 Or level = 2 Then
                                        If level = 2 Then
                                            TreeView1.SelectedNode = TreeView1.SelectedNode.Parent
                                        End If
                                        ' Children are removed from the last index down, so the
                                        ' indices of the remaining children do not shift during
                                        ' the loop.
                                        For I = TreeView1.SelectedNode.Nodes.Count - 1 To 0 Step -1
                                            TreeView1.SelectedNode.Nodes.Item(I).Remove()
                                        Next
                                        hidenode = TreeView1.SelectedNode
                                        ' The parent is selected before the node is removed, and
                                        ' that root node is removed too once it has no children
                                        ' left.
                                        TreeView1.SelectedNode = TreeView1.SelectedNode.Parent
                                        hidenode.Remove()
                                        If TreeView1.SelectedNode.Nodes.Count = 0 Then
                                            TreeView1.SelectedNode.Remove()
                                        End If
                                    End If
                                End If
                            End If
                            ' The tree is unlocked on every path through level > 0 that ends
                            ' without an exception.
                            unlockNetTreeview(TreeView1, ImageList1, 20)
                        End If
                End Select
            End If
        Catch ex
            WriteLog("Form1.HideMessToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub
    Private Sub FlickerContextMenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FlickerContextMenToolStripMenuItem.Click
        FlickerToolStripMenuItem_Click(sender, e)

    End Sub
    ''' <summary>
    ''' Toggles flicker mode. Turning it off clears TreeView2 and resets the tree colours. Turning
    ''' it on needs at least one node in TreeView2; otherwise an information message is shown. On
    ''' Error Resume Next lets the two menu check marks be synced at the end even after a failure.
    ''' </summary>
    Private Sub FlickerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FlickerToolStripMenuItem.Click
        Dim II As Integer
        On Error Resume Next
        If kontextHilfe Then Exit Sub

        If FlickerMode Then
            If TreeView2.Nodes.Count > 0 Then
                TreeView2.Nodes.Clear()
                SetTreeBackColRecursive(Me, TreeView1, II, TreeviewSelectCol, TreeviewNormalCol)
            End If
            FlickerMode = False
        Else
            If TreeView2.Nodes.Count > 0 Then
                FlickerMode = True
                ' flickerPointer is reset each time flicker mode starts.
                flickerPointer = -1
            Else
                BasicFunc.MsgBox_(app4eyesFontMSG, St(297), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
                FlickerMode = False
            End If
        End If
        FlickerToolStripMenuItem.Checked = FlickerMode
        FlickerContextMenToolStripMenuItem.Checked = FlickerMode

    End Sub

    Private Sub NotseenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NotseenToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Dim ex As Exception
        Try
            Dim frmreps As New frmReports
            ' ReportNo picks which report the window shows: 1, 2 or 3 from these three handlers.
            ' Setting the variable to Nothing only drops the local reference; the shown form stays
            ' open.
            frmreps.ReportNo = 1
            frmreps.Show()
            frmreps = Nothing
        Catch ex
            WriteLog("Form1.NotseenToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)

        End Try
    End Sub
    Private Sub NegTrendToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NegTrendToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Dim ex As Exception
        Try
            Dim frmreps As New frmReports
            frmreps.ReportNo = 2
            frmreps.Show()
            frmreps = Nothing
        Catch ex
            WriteLog("Form1.NegTrendToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    Private Sub InvitationToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InvitationToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Dim ex As Exception
        Try
            Dim frmreps As New frmReports
            frmreps.ReportNo = 3
            frmreps.Show()
            frmreps = Nothing
        Catch ex
            WriteLog("Form1.InvitationToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)

        End Try
    End Sub

    ''' <summary>
    ''' St(25) acts as a hint text. It is cleared when the box gets focus and put back in
    ''' colHintText when the box loses focus empty. RTBTxtChanged is False exactly while the text is
    ''' being replaced.
    ''' </summary>
    Private Sub RTB1_GotFocus(sender As System.Object, e As System.EventArgs) Handles RTB1.GotFocus
        Dim ex As Exception
        Try
            RTB1.ForeColor = colText
            If RTB1.Text = St(25) Then
                RTBTxtChanged = False
                RTB1.Text = ""
                RTB1.ForeColor = colText
                RTBTxtChanged = True
            End If
        Catch ex
            WriteLog("Form1.RTB1_GotFocus: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    Private Sub RTB1_KeyUp(sender As Object, e As KeyEventArgs) Handles RTB1.KeyUp
        Form1_KeyUp(sender, e)
        ' HasChanged is set only for real input, not for the hint text. Nothing here sets it back
        ' to False.
        If RTB1.Text.Length > 0 And RTB1.Text <> St(25) Then
            HasChanged = True
        End If
    End Sub
    Private Sub RTB1_LostFocus(sender As System.Object, e As System.EventArgs) Handles RTB1.LostFocus
        Dim ex As Exception
        Try
            RTB1.ForeColor = colText
            If RTB1.Text = "" Then
                RTBTxtChanged = False
                RTB1.ForeColor = colHintText
                RTB1.Text = St(25)
                RTBTxtChanged = True
            End If
        Catch ex
            WriteLog("Form1.RTB1_LostFocus: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

End Class
