Imports System.Reflection
Imports System.Threading

' Through the started program: patient master data (StammPat from the menu), finding a
' patient (the encrypted name cache and the search box), the patient tree (rebuild and hiding an exam)
' and the backup. Jobs behind the licence set AvailFunct(0) themselves and put it back.
<Collection("Program")>
Public Class PatientsJobTests

    Private Shared Sub Handler(frm As Object, name As String, ParamArray args() As Object)
        frm.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Sub

    ' Saves one exam of the patient as the program does (it joins the tree and the record store).
    Private Shared Function SaveExam(frm As Form1, patName As String) As String
        Dim fiNa As String = GetProfSaveFileName(frm, True, patName, Date.MinValue)
        chgCmbPatname(frm, patName)
        LastSaveFiNa = ""
        Assert.True(SaveFile(frm, patName, fiNa, True, True, "", True, "", False))
        Return fiNa
    End Function

    Private Shared Sub Reset(frm As Form1)
        ModLANLETRA.AvailFunct(0) = False
        HasChanged = False
        saveActive = False
        LastSaveFiNa = ""
        chgCmbPatname(frm, "")
    End Sub

    ' File > New patient opens the patient file; a new record typed in after "New" is saved with a
    ' number when the window closes, and opening the file again shows it.
    <Fact>
    Public Sub NewPatientFromTheMenuIsSavedWithANumber()
        Dim frm = ProgramStart.Window()
        OnUi(Sub() frm.TreeView1.SelectedNode = Nothing)
        WithModal(Of StammPat)(Sub() frm.NeuerPatientToolStripMenuItem.PerformClick(),
                               Sub(sp)
                                   sp.btnNew.PerformClick()
                                   sp.tbNachname.Text = "Neumann"
                                   sp.tbVorname.Text = "Nora"
                                   sp.tbEMail.Text = "nora@patient.example"
                                   sp.btnOk.PerformClick()
                                   sp.Close()
                               End Sub)
        Dim m As StammPatDataStrk = GetMasterData("", "Neumann", "Nora")
        Assert.NotEqual("", m.KdNr)
        Assert.Equal("nora@patient.example", m.EMail)
        Assert.DoesNotContain("Neumann", File.ReadAllText(StammDatenFile))
        WithModal(Of StammPat)(Sub() frm.NeuerPatientToolStripMenuItem.PerformClick(),
                               Sub(sp)
                                   Assert.True(FindnSelectNode(sp.TreeView1, "Neumann, Nora"))
                                   Assert.Equal(m.KdNr, sp.lblKdNr.Text)
                                   Assert.Equal("Nora", sp.tbVorname.Text)
                                   sp.Close()
                               End Sub)
    End Sub

    ' With no patient selected: File > New patient opens an empty record even when the patient file last
    ' showed another patient, so the name typed in becomes a new patient and the other one keeps its data.
    <Fact>
    Public Sub NewPatientWithoutSelectionLeavesTheLastShownPatient()
        Dim frm = ProgramStart.Window()
        Dim a As StammPatDataStrk = initStammPatData()
        OnUi(Sub()
                 a.NachName = "Alt" : a.Vorname = "Anna" : a.Strasse = "Altweg 1" : SaveMasterData(a)
             End Sub)
        WithModal(Of StammPat)(Sub() frm.PatAnlegenToolStripMenuItem.PerformClick(),
                               Sub(sp)
                                   sp.AktualisierenToolStripMenuItem.PerformClick()
                                   Assert.True(FindnSelectNode(sp.TreeView1, "Alt, Anna"))
                                   sp.Close()
                               End Sub)
        OnUi(Sub() frm.TreeView1.SelectedNode = Nothing)
        WithModal(Of StammPat)(Sub() frm.NeuerPatientToolStripMenuItem.PerformClick(),
                               Sub(sp)
                                   Assert.Equal("", sp.tbNachname.Text)
                                   sp.tbNachname.Text = "Neu"
                                   sp.tbVorname.Text = "Nina"
                                   sp.btnOk.PerformClick()
                                   sp.Close()
                               End Sub)
        Dim old As StammPatDataStrk = GetMasterData(a.KdNr, "", "")
        Assert.Equal("Alt", old.NachName)
        Assert.Equal("Altweg 1", old.Strasse)
        Assert.NotEqual("", GetMasterData("", "Neu", "Nina").KdNr)
        Assert.NotEqual(a.KdNr, GetMasterData("", "Neu", "Nina").KdNr)
    End Sub

    ' The name cache written by GetAllPatientenNamen (on its thread) is encrypted, fills the
    ' search list, and Enter in the search box or a name picked from its list selects the patient in the tree.
    <Fact>
    Public Sub NameCacheIsEncryptedAndTheSearchBoxFindsThePatient()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Try
                     ModLANLETRA.AvailFunct(0) = True
                     SaveExam(frm, "Sucher, Anna")
                     SaveExam(frm, "Sucher, Bernd")
                     SaveExam(frm, "Zeisig, Carla")
                     frm.ListeNeuAufbauenToolStripMenuItem.PerformClick()
                 Finally
                     Reset(frm)
                 End Try
             End Sub)
        OnUi(Sub() Kill_(PatNamesFile, 3, True))
        OnUi(Sub() frm.GetAllPatientenNamen2Thread())
        For i As Integer = 1 To 50
            If File.Exists(PatNamesFile) Then Exit For
            Thread.Sleep(200)
        Next
        Thread.Sleep(500)
        Assert.DoesNotContain("Zeisig", File.ReadAllText(PatNamesFile))
        OnUi(Sub()
                 Patienten = Nothing
                 frm.fillcmbSuchtext("")
                 Assert.Contains("Zeisig, Carla", Patienten)
                 Assert.Contains("Zeisig, Carla", PatientenStringCol.Cast(Of String))
                 frm.cmbSuchtext.Text = "Zeisig"
                 Handler(frm, "cmbSuchtext_KeyUp", frm.cmbSuchtext, New KeyEventArgs(Keys.Enter))
                 Dim found As TreeNode = frm.TreeView1.SelectedNode
                 Assert.Equal("Zeisig, Carla", found.Text)
                 ' The found patient is the patient of the next exam, and his row is drawn with his name
                 ' (it was drawn in the back colour on the back colour).
                 Assert.Equal("Zeisig, Carla", frm.cmbPatient.Text)
                 Using bmp As New Bitmap(200, 20), g As Graphics = Graphics.FromImage(bmp)
                     g.Clear(frm.TreeView1.BackColor)
                     Handler(frm, "TreeView1_DrawNode", frm.TreeView1, New DrawTreeNodeEventArgs(g, found, New Rectangle(0, 0, 120, 20), TreeNodeStates.Selected))
                     Assert.NotEqual(frm.TreeView1.BackColor.ToArgb, bmp.GetPixel(5, 10).ToArgb)
                 End Using
                 ' A name picked from the search box's list is chosen as Enter chooses it.
                 frm.cmbSuchtext.SelectedIndex = frm.cmbSuchtext.Items.IndexOf("Sucher, Bernd")
                 Assert.Equal("Sucher, Bernd", frm.TreeView1.SelectedNode.Text)
                 Assert.Equal("Sucher, Bernd", frm.cmbPatient.Text)
                 frm.cmbSuchtext.Text = ""
             End Sub)
    End Sub

    ' View > Refresh rebuilds the tree from the exam files (each exam node tagged with its file name
    ' relative to the data folder, as the openers join it: MyDocFolder & Tag); an exam hidden from the
    ' menu leaves the tree at once (the tree lock reloads the tree first) and stays out after a rebuild;
    ' while another user of the domain holds the tree lock, Refresh leaves the tree and his lock alone.
    <Fact>
    Public Sub TreeRebuildsFromTheExamFilesAndHidesAnExam()
        Dim frm = ProgramStart.Window()
        Dim fiNa As String = ""
        OnUi(Sub()
                 ModLANLETRA.AvailFunct(0) = True
                 fiNa = SaveExam(frm, "Baumann, Berta")
                 SaveExam(frm, "Baumann, Bruno")
                 frm.TreeView1.Nodes.Clear()
                 frm.ListeNeuAufbauenToolStripMenuItem.PerformClick()
             End Sub)
        Try
            Assert.Contains("Baumann, Berta", OnUi(Function() frm.TreeView1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList()))
            Dim exam As TreeNode = OnUi(Function() frm.TreeView1.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Baumann, Berta").
                                                   Nodes.Cast(Of TreeNode).First(Function(n) fiNa.EndsWith(CStr(n.Tag))))
            Assert.Equal("Baumann, Berta_" & Now.ToString("yyyy-MM-dd") & stdFileExt, CStr(exam.Tag))
            OnUi(Sub() frm.TreeView1.SelectedNode = exam)
            WithModal(Of Form)(Sub() frm.HideMessToolStripMenuItem.PerformClick(),
                               Sub(dlg)
                                   dlg.DialogResult = DialogResult.OK
                                   dlg.Close()
                               End Sub)
            OnUi(Sub()
                     Assert.DoesNotContain(frm.TreeView1.Nodes.Cast(Of TreeNode), Function(n) n.Text = "Baumann, Berta")
                     frm.ListeNeuAufbauenToolStripMenuItem.PerformClick()
                     Assert.DoesNotContain(frm.TreeView1.Nodes.Cast(Of TreeNode), Function(n) n.Text = "Baumann, Berta")
                     Assert.Contains(frm.TreeView1.Nodes.Cast(Of TreeNode), Function(n) n.Text = "Baumann, Bruno")

                     ' Another user of this domain takes the tree lock at his station.
                     Dim thisUser As String = CurrentUserAndHost
                     CurrentUserAndHost = Environment.UserDomainName & "\anderer"
                     lockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
                     CurrentUserAndHost = thisUser
                     frm.ListeNeuAufbauenToolStripMenuItem.PerformClick()
                     Assert.Equal(Environment.UserDomainName & "\anderer", GetTextFile(TreeViewLockFile))
                     Kill_(TreeViewLockFile)
                     dontunlockTVlock = False
                 End Sub)
        Finally
            OnUi(Sub() Reset(frm))
        End Try
    End Sub

    ' Holds a key down on the display (xdotool) as the user does, so the program's WinKey sees it.
    Private Shared Sub Key(frm As Form1, upDown As String, k As String)
        Dim w As Long = OnUi(Function() frm.Handle.ToInt64())
        Process.Start(New ProcessStartInfo("xdotool", upDown & " --window " & w & " " & k) With {.UseShellExecute = False}).WaitForExit()
        Thread.Sleep(500)
    End Sub

    ' Ctrl+click on the right eye's line of one exam and the left eye's line of another fills the flicker
    ' list; Flicker switches the mode on, PageDown opens each exam with its eye in turn, and Flicker again
    ' ends the mode and takes the marks out of the tree.
    <Fact>
    Public Sub CtrlClickedEyesFlickerWithPageDown()
        Dim frm = ProgramStart.Window()
        Dim older As String = "", newer As String = ""
        Dim lines As TreeNode() = OnUi(Function()
                                           ModLANLETRA.AvailFunct(0) = True
                                           chgCmbPatname(frm, "Flimmer, Flora")
                                           older = GetProfSaveFileName(frm, True, "Flimmer, Flora", Date.Today.AddDays(-7).AddHours(9))
                                           Assert.True(SaveFile(frm, "Flimmer, Flora", older, True, True, "", True, Date.Today.AddDays(-7).AddHours(9).ToString(), False))
                                           newer = SaveExam(frm, "Flimmer, Flora")
                                           Dim pat As TreeNode = frm.TreeView1.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Flimmer, Flora")
                                           Dim exam = Function(f As String) pat.Nodes.Cast(Of TreeNode).First(Function(n) f.EndsWith(CStr(n.Tag)))
                                           Return {exam(older).Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(St(46) & dDelim)),
                                                   exam(newer).Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(St(47) & dDelim))}
                                       End Function)
        Try
            Key(frm, "keydown", "ctrl")
            OnUi(Sub()
                     For Each l As TreeNode In lines
                         frm.TreeView1.SelectedNode = l
                         Handler(frm, "TreeView1_MouseUp", frm.TreeView1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
                     Next
                 End Sub)
            Key(frm, "keyup", "ctrl")
            OnUi(Sub()
                     Assert.Equal(2, frm.TreeView2.Nodes.Count)
                     Assert.Equal(TreeviewSelectCol, lines(0).BackColor)
                     frm.FlickerToolStripMenuItem.PerformClick()
                     Assert.True(FlickerMode)
                     Handler(frm, "Form1_KeyUp", frm, New KeyEventArgs(Keys.Next))
                     Assert.Equal(older, LastLoadFiNa)
                     Assert.True(frm.RA.Checked)
                     Handler(frm, "Form1_KeyUp", frm, New KeyEventArgs(Keys.Next))
                     Assert.Equal(newer, LastLoadFiNa)
                     Assert.True(frm.LA.Checked)
                     frm.FlickerToolStripMenuItem.PerformClick()
                     Assert.False(FlickerMode)
                     Assert.Equal(0, frm.TreeView2.Nodes.Count)
                     Assert.NotEqual(TreeviewSelectCol, lines(0).BackColor)
                 End Sub)
        Finally
            Key(frm, "keyup", "ctrl")
            OnUi(Sub()
                     FlickerMode = False
                     frm.TreeView2.Nodes.Clear()
                     Reset(frm)
                 End Sub)
        End Try
    End Sub

    ' File > Backup writes the data archive into the folder chosen in the dialog and notes the
    ' folder and the date for the next automatic backup and the reminder (a folder that is gone gives
    ' no "complete"); File > Restore brings back from it a file deleted since.
    <Fact>
    Public Sub BackupMenuWritesTheDataArchiveAndRestoreBringsItBack()
        Dim frm = ProgramStart.Window()
        Dim bak As String = Path.Combine(Path.GetTempPath(), "bak_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(bak)
        Dim marker As String = Path.Combine(OnUi(Function() MyDocFolder).Replace("\", "/"), "restore-check.txt")
        File.WriteAllText(marker, "x")
        OnUi(Sub() WriteToIniFile(iniFile, "System", "BackupPath", bak, 3, False, "", 0))
        WithModal(Of Form)(Sub() frm.DatensicherungToolStripMenuItem.PerformClick(),
                           Sub(dlg)
                               ' the folder dialog comes up at the stored folder; OK takes it
                               dlg.DialogResult = DialogResult.OK
                               dlg.Close()
                           End Sub)
        Dim zips() As String = Directory.GetFiles(bak, "LANLETRA-Backup_DATA_*.zip")
        Assert.Single(zips)
        Assert.Contains("LANLETRA.ini", System.Text.Encoding.UTF8.GetString(File.ReadAllBytes(zips(0))))
        Assert.Equal(Now.Date, CDate(ReadFromIniFile(iniFile, "System", "BackupLastDate", "", IniRetVal.Text)).Date)
        Assert.Equal(OnUi(Function() St(252)), frmDialog.Message)

        ' The stored folder is gone (its drive taken away): no archive can be written, and the backup is
        ' not reported as complete.
        OnUi(Sub() WriteToIniFile(iniFile, "System", "BackupPath", bak & "_weg", 3, False, "", 0))
        WithModal(Of Form)(Sub() frm.DatensicherungToolStripMenuItem.PerformClick(),
                           Sub(dlg)
                               dlg.DialogResult = DialogResult.OK
                               dlg.Close()
                           End Sub)
        Assert.Equal(OnUi(Function() St(41)), frmDialog.Message)

        ' Restore: Yes to the question, the backup folder in the folder dialog, OK to the message. The restart
        ' that follows can't be done in the test runner's domain (it has no entry assembly) and is logged.
        File.Delete(marker)
        ProgramStart.KeepDialogs = True
        Try
            OnUi(Sub()
                     Dim t As New Windows.Forms.Timer With {.Interval = 300}
                     AddHandler t.Tick, Sub()
                                            Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                            If TypeOf dlg Is frmDialog OrElse dlg?.GetType().Name = "MessageBoxForm" Then
                                                dlg.DialogResult = DialogResult.Yes
                                            ElseIf dlg IsNot Nothing Then
                                                CType(dlg.GetType().GetField("owner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(dlg), FolderBrowserDialog).SelectedPath = bak
                                                dlg.DialogResult = DialogResult.OK
                                            End If
                                        End Sub
                     t.Start()
                     frm.RestoreToolStripMenuItem.PerformClick()
                     t.Stop()
                 End Sub)
        Finally
            ProgramStart.KeepDialogs = False
            forcePrgEnd = False
        End Try
        Assert.True(File.Exists(marker))
    End Sub

    ' A patient of the master data chosen in the search box (name and Enter) is the patient of a
    ' new exam, which frees the grid the start leaves locked; his exam is saved under his name when the
    ' next patient is chosen (autosave). Two exams for two new patients land in two files under their
    ' names, each in the tree under its patient, and no record under the combo's hint appears.
    <Fact>
    Public Sub ChosenPatientsGetTheirOwnExams()
        Dim frm = ProgramStart.Window()
        Dim pats() As String = {"Mustermann, Max", "Beispiel, Berta", "Mustermann, Max"}
        Try
            OnUi(Sub()
                     GetNamesFromStamm(pats(0)) : GetNamesFromStamm(pats(1))
                     ModLANLETRA.AvailFunct(0) = True
                     setnotChangeable(True, frm)
                     HasChanged = False
                 End Sub)
            For Each pat As String In pats
                OnUi(Sub()
                         frm.cmbSuchtext.Text = pat
                         Handler(frm, "cmbSuchtext_KeyUp", frm.cmbSuchtext, New KeyEventArgs(Keys.Enter))
                         Assert.Equal(pat, frm.cmbPatient.Text)
                         Assert.True(frm.cmdNull.Enabled AndAlso frm.btnStart.Enabled AndAlso Not notChangeable)
                         GetType(Control).GetMethod("OnMouseWheel", BindingFlags.Instance Or BindingFlags.NonPublic) _
                             .Invoke(frm.PicB1, {New MouseEventArgs(MouseButtons.None, 1, CInt(5.3 * AFeldBreite), AmslerBezierFeldH(5, 3, 1).Y, -120)})
                         Assert.True(HasChanged)
                     End Sub)
            Next
            For Each pat As String In pats.Take(2)
                Assert.True(File.Exists(OnUi(Function() GetProfSaveFileName(frm, True, pat, Date.MinValue))), pat)
                Assert.Contains(pat, OnUi(Function() frm.TreeView1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList()))
            Next
            Assert.Equal("", OnUi(Function() getMasterDataKdNr(St(74), "", True)))
        Finally
            OnUi(Sub()
                     Reset(frm)
                     frm.cmbSuchtext.Text = ""
                 End Sub)
        End Try
    End Sub

    ' In the patient file opened from Master data > Patient file, an edit of only the phone or only the
    ' mobile number is written by Save, a changed street takes the old one's place in the tree, one of only the history by switching to another patient; New starts
    ' with an empty history.
    <Fact>
    Public Sub PhoneMobileAndHistoryEditsAreSaved()
        Dim frm = ProgramStart.Window()
        Dim a As StammPatDataStrk = initStammPatData(), b As StammPatDataStrk = initStammPatData()
        OnUi(Sub()
                 a.NachName = "Telefon" : a.Vorname = "Tina" : a.Strasse = "Altweg 1" : SaveMasterData(a)
                 b.NachName = "Wechsel" : b.Vorname = "Willi" : SaveMasterData(b)
             End Sub)
        WithModal(Of StammPat)(Sub() frm.PatAnlegenToolStripMenuItem.PerformClick(),
                               Sub(sp)
                                   sp.AktualisierenToolStripMenuItem.PerformClick()
                                   Assert.True(FindnSelectNode(sp.TreeView1, "Telefon, Tina"))
                                   sp.tbTel.Text = "030 1234"
                                   sp.btnOk.PerformClick()
                                   Assert.Equal("030 1234", GetMasterData(a.KdNr, "", "").Tel)
                                   sp.tbMobile.Text = "0170 5678"
                                   sp.btnOk.PerformClick()
                                   Assert.Equal("0170 5678", GetMasterData(a.KdNr, "", "").Mobile)
                                   sp.tbStrasse.Text = "Neuweg 2"
                                   sp.btnOk.PerformClick()
                                   Assert.True(FindnSelectNode(sp.TreeView1, "Telefon, Tina"))
                                   Dim lines = sp.TreeView1.SelectedNode.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)
                                   Assert.Contains("Neuweg 2", lines)
                                   Assert.DoesNotContain("Altweg 1", lines)
                                   sp.rtbHistory.Text = "Glaukom seit 2019"
                                   Assert.True(FindnSelectNode(sp.TreeView1, "Wechsel, Willi"))
                                   Assert.Contains("Glaukom seit 2019", loadRTBHistory(a.KdNr))
                                   Assert.DoesNotContain("Glaukom", sp.rtbHistory.Text)
                                   Assert.True(FindnSelectNode(sp.TreeView1, "Telefon, Tina"))
                                   Assert.Contains("Glaukom", sp.rtbHistory.Text)
                                   sp.btnNew.PerformClick()
                                   Assert.Equal("", sp.rtbHistory.Text)
                                   sp.Close()
                               End Sub)
    End Sub

    ' Window sizes: the patient file opens the first time at a size that shows its buttons below the group
    ' boxes, and opens again where and as large as it was closed. The main window's place and width, set by
    ' the start's sizing (calcMainFormSize) from the stored value, are what its close (answered No) stores.
    <Fact>
    Public Sub WindowsOpenAsTheyWereLeft()
        Dim frm = ProgramStart.Window()
        Dim was As Rectangle
        OnUi(Sub() WriteToIniFile(localinifile, "PatRecord", "WinSize", "", 3, True))
        WithModal(Of StammPat)(Sub() frm.PatAnlegenToolStripMenuItem.PerformClick(),
                               Sub(sp)
                                   Assert.True(sp.TableLayoutPanel1.Top >= sp.gb3.Bottom)
                                   sp.Bounds = New Rectangle(70, 40, 1320, 660)
                                   For i As Integer = 1 To 10
                                       Application.DoEvents()
                                       Thread.Sleep(100)
                                   Next
                                   was = sp.Bounds
                                   sp.Close()
                               End Sub)
        Assert.Equal(New Size(1320, 660), was.Size)
        WithModal(Of StammPat)(Sub() frm.PatAnlegenToolStripMenuItem.PerformClick(),
                               Sub(sp)
                                   Assert.Equal(was, sp.Bounds)
                                   sp.Close()
                               End Sub)
        Dim before As String = OnUi(Function() frm.Top & "," & frm.Left & "," & frm.Width & "," & frm.Height)
        Dim stored As String = "60,50,1400," & OnUi(Function() frm.Height)
        Try
            OnUi(Sub()
                     WriteToIniFile(localinifile, "MainWin", "WinSize", stored)
                     calcMainFormSize(frm, True)
                 End Sub)
            Thread.Sleep(1500)
            WithModal(Of Form)(Sub() frm.Close(), Sub(dlg) dlg.DialogResult = DialogResult.No)
            Assert.Equal(stored, OnUi(Function() ReadFromIniFile(localinifile, "MainWin", "WinSize", "")))
        Finally
            OnUi(Sub()
                     WriteToIniFile(localinifile, "MainWin", "WinSize", before)
                     calcMainFormSize(frm, True)
                 End Sub)
        End Try
    End Sub

End Class
