' Needs the stand-ins of stubs/start.sh (vendor web server, practice mail server).
<Collection("Program")>
Public Class CommsJobTests
    Private Const MailHost As String = "mail.praxis.example"
    Private Const Practice As String = "praxis@praxis.example"

    ' Runs start on the program's thread while a timer of the test answers the modal windows: drive gets each
    ' new modal window once and returns True when it handled it; any other is cancelled. The timer keeps
    ' answering until done holds (checked on the program's thread) or a minute has passed.
    Private Shared Sub WithDialogs(start As Action, drive As Func(Of Form, Boolean), Optional done As Func(Of Boolean) = Nothing)
        Dim seen As New HashSet(Of Form)
        Dim t As Timer = Nothing
        ProgramStart.KeepDialogs = True
        Try
            OnUi(Sub()
                     t = New Timer With {.Interval = 300}
                     AddHandler t.Tick, Sub()
                                            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                If f.Modal AndAlso f.Visible AndAlso seen.Add(f) Then
                                                    ' Posted, so the tick ends and still answers the windows that drive opens.
                                                    f.BeginInvoke(Sub()
                                                                      If Not drive(f) Then
                                                                          f.DialogResult = DialogResult.Cancel
                                                                          f.Close()
                                                                      End If
                                                                      ' A window shown again (the same instance) is answered again.
                                                                      If Not f.Visible Then seen.Remove(f)
                                                                  End Sub)
                                                End If
                                            Next
                                        End Sub
                     t.Start()
                 End Sub)
            OnUi(start)
            Dim until As Date = Now.AddMinutes(1)
            While done IsNot Nothing AndAlso Not OnUi(done) AndAlso Now < until
                Threading.Thread.Sleep(300)
            End While
        Finally
            OnUi(Sub() t.Stop())
            ProgramStart.KeepDialogs = False
        End Try
    End Sub

    ' Answers the settings dialog as a user does: the mail tab filled in with the practice account, its two
    ' test buttons, OK. The titles of the other windows go into messages.
    Private Shared Function MailTab(f As Form, messages As List(Of String)) As Boolean
        Dim p As Properties = TryCast(f, Properties)
        If p Is Nothing Then
            messages.Add(f.Text)
            Return False
        End If
        p.TabControl1.SelectedIndex = 5
        p.EMail1.Text = Practice
        p.ValidateChildren()
        p.txtIMAPHost.Text = MailHost
        p.txtIMAPPort.Text = "993"
        p.txtMailUser.Text = Practice
        p.txtMailPwd.Text = "praxis-pw"
        p.cbIMAPSSL.Checked = True
        p.cmbTlsSSLVers.SelectedIndex = 2
        p.txtMailHost.Text = MailHost
        p.txtMailPort.Text = "25"
        p.cbMailSSL.Checked = True
        p.btnIMAPTest.PerformClick()
        p.btnMailTest.PerformClick()
        p.btnOK.PerformClick()
        Return True
    End Function

    ' Einstellungen opens the settings dialog; the mail tab filled in as a user does, its two test buttons
    ' reach the stand-in mail server, and OK writes the ini keys that ReadIniValues reads back.
    <Fact>
    Public Sub SettingsDialogTestsTheMailServerAndWritesTheKeysReadIniValuesReads()
        Dim frm As Form1 = ProgramStart.Window()
        Dim messages As New List(Of String)
        WithDialogs(Sub() frm.EinstellungenToolStripMenuItem.PerformClick(), Function(f) MailTab(f, messages))
        Assert.Contains(St(275), messages)
        Assert.Contains(St(276), messages)
        OnUi(Sub()
                 Assert.True(CBool(ReadFromIniFile(localinifile, "System", "MyIMAPHostChecked", "False", IniRetVal.Logisch)))
                 Assert.True(CBool(ReadFromIniFile(localinifile, "System", "MyMailHostChecked", "False", IniRetVal.Logisch)))
                 MyMailHost = "" : MyIMAPHost = "" : MyMailUser = "" : MyMailPwd = "" : MyIMAPTlsSSLVers = 0 : MyMailAddress = ""
                 ReadIniValues()
                 Assert.Equal(MailHost, MyMailHost)
                 Assert.Equal(MailHost, MyIMAPHost)
                 Assert.Equal(993, MyIMAPPort)
                 Assert.Equal(Practice, MyMailUser)
                 Assert.Equal("praxis-pw", MyMailPwd)
                 Assert.Equal(2, MyIMAPTlsSSLVers)
                 Assert.Equal(Practice, Replace(MyMailAddress, "_at_", "@"))
             End Sub)
        ' The address entered publishes the practice's public key on the vendor server.
        Assert.Contains("RSAKeyValue", OnUi(Function() GetPubKey(Practice)))
    End Sub

    ' Once the mail tab of Settings is filled in and tested, Send exam is enabled (no restart). Two
    ' exams sent to a professional in a row (the address typed into frmMailAddr, the receiver's public key from
    ' the vendor server, SMTP) both arrive whole: Fetch mail stores them, and ImportMess decrypts each with the
    ' receiver's private key. The practice sends to itself, so one program is both sides. An invalid address
    ' first gets its note whole on the screen; the patient's history, as the patient file shows it, keeps its entry.
    <Fact>
    Public Sub TwoExamsSentAfterTheMailSetupArriveAndAreImported()
        Dim frm As Form1 = ProgramStart.Window()
        Dim patient As String = "Kuhn" & Guid.NewGuid().ToString("N").Substring(0, 6) & ", Eva"
        Dim messages As New List(Of String)
        Dim notesOffScreen As New List(Of Rectangle)
        ' Saving an exam (SaveFile) is behind the licence.
        ModLANLETRA.AvailFunct(0) = True
        Try
            OnUi(Sub()
                     WriteToIniFile(localinifile, "System", "MyMailHostChecked", "False")
                     frm.MailToToolStripMenuItem.Enabled = False
                     DrMailAddress = ""
                     Dim pd As StammPatDataStrk = initStammPatData()
                     pd.NachName = Split(patient, ",")(0) : pd.Vorname = "Eva" : SaveMasterData(pd)
                     saveRTBHistory(pd.KdNr, New RichTextBox With {.Text = "Glaukom seit 2019"}.Rtf)
                 End Sub)
            WithDialogs(Sub() frm.EinstellungenToolStripMenuItem.PerformClick(), Function(f) MailTab(f, New List(Of String)))
            Assert.True(OnUi(Function() frm.MailToToolStripMenuItem.Enabled))
            For i As Integer = 1 To 2
                Dim blind As Integer = 30 + i
                WithDialogs(Sub()
                                redimAmslerField(AnzFelder)
                                scotomaLA(0, 0) = 100 : scotomaLA(0, 2) = blind : scotomaLA(0, 4) = 15
                                frm.cmbPatient.Text = patient
                                frm.MailToToolStripMenuItem.PerformClick()
                                ' The sent file is released at once, as the next send writes it again (Mono's
                                ' garbage collector would release it only some time later).
                                File.Open(GetSaveFileName() & ".RSA", FileMode.Open, FileAccess.Write).Dispose()
                            End Sub,
                            Function(f)
                                Dim m As frmMailAddr = TryCast(f, frmMailAddr)
                                If m Is Nothing Then
                                    messages.Add(f.Text & ": " & frmDialog.Message)
                                    If Not Screen.FromControl(f).WorkingArea.Contains(f.Bounds) Then notesOffScreen.Add(f.Bounds)
                                    Return False
                                End If
                                m.cmbAddr.Text = "arzt@augenarzt"
                                m.btnOk.PerformClick()
                                m.cmbAddr.Text = Practice
                                m.btnOk.PerformClick()
                                Return True
                            End Function)
            Next
            Assert.Equal(2, messages.Where(Function(s) s.StartsWith(St(65) & ": " & St(176))).Count())
            Assert.Equal(2, messages.Where(Function(s) s = St(39) & ": " & St(132)).Count())
            Assert.Empty(notesOffScreen)
            WithModal(Of StammPat)(Sub() frm.PatAnlegenToolStripMenuItem.PerformClick(),
                                   Sub(sp)
                                       sp.AktualisierenToolStripMenuItem.PerformClick()
                                       Assert.True(FindnSelectNode(sp.TreeView1, patient))
                                       Assert.Contains("Glaukom seit 2019", sp.rtbHistory.Text)
                                       sp.Close()
                                   End Sub)
            Dim before As String() = OnUi(Function() GetSubFiles(MyDocFolder, "*.RSA", 0, True, False))

            ' Fetch mail stores both attachments; the import list names the patient from the file, as here.
            Threading.Thread.Sleep(3000)
            OnUi(Sub() frm.PatientenMailHolenToolStripMenuItem.PerformClick())
            Dim rsa As String() = OnUi(Function() GetSubFiles(MyDocFolder, "*.RSA", 0, True, False).Where(Function(f) f IsNot Nothing AndAlso Not before.Contains(f) AndAlso GetPatNameFromMeasurement(f).Contains(Split(patient, ",")(0))).ToArray())
            Assert.Equal(2, rsa.Length)
            ' The fetch showed each whole mail in the status bar: the window still draws, no paint ended in the red cross.
            Dim shot As Bitmap = OnUi(Function()
                                          frm.Refresh()
                                          Dim r As Rectangle = frm.RectangleToScreen(frm.ClientRectangle)
                                          Dim b As New Bitmap(r.Width, r.Height)
                                          Graphics.FromImage(b).CopyFromScreen(r.Location, Point.Empty, r.Size)
                                          Return b
                                      End Function)
            Assert.DoesNotContain(Color.Red.ToArgb(), From x In Enumerable.Range(0, shot.Width) From y In Enumerable.Range(0, shot.Height) Select shot.GetPixel(x, y).ToArgb())
            Dim blinds As New List(Of Integer)
            For Each f As String In rsa
                Assert.Contains("_praxis_at_praxis.example", f)
                OnUi(Sub() redimAmslerField(AnzFelder))
                Assert.True(OnUi(Function() frm.ImportMess(f, patient, Practice)))
                Assert.False(File.Exists(f))
                OnUi(Sub()
                         Assert.Equal(100, scotomaLA(0, 0))
                         blinds.Add(scotomaLA(0, 2))
                         Assert.StartsWith(MyDocFolder, LastLoadFiNa)
                     End Sub)
            Next
            Assert.Equal({31, 32}, blinds.OrderBy(Function(b) b))
        Finally
            ModLANLETRA.AvailFunct(0) = False
        End Try
    End Sub

    ' Update (menu) finds the newer version.txt on the vendor server; after Yes, frmDownloadFile loads the
    ' setup file, which carries no signature: it is refused with a message and deleted.
    <Fact>
    Public Sub UnsignedUpdateIsRefusedAndDeleted()
        Dim frm As Form1 = ProgramStart.Window()
        Dim setup As String = Path.Combine(GetSpecialFolder(CSIDLS.CSIDL_DOWNLOADS, False, False), "LANLETRA-Setup.exe")
        Dim messages As New List(Of String)
        Dim asked As Boolean = False
        WithDialogs(Sub() frm.UpdateToolStripMenuItem.PerformClick(),
                    Function(f)
                        If TypeOf f Is frmDialog Then
                            messages.Add(frmDialog.Message)
                            Return False
                        End If
                        asked = True
                        f.DialogResult = DialogResult.Yes
                        Return True
                    End Function,
                    Function() messages.Count > 0 AndAlso Not Application.OpenForms.OfType(Of frmDownloadFile)().Any())
        Assert.True(asked)
        Assert.Equal({St(319)}, messages)
        Assert.False(File.Exists(setup))
    End Sub

    ' Help > Help index with no manual in the data folder loads the manual from the vendor server
    ' (frmDownloadFile) and puts it into the data folder, where the next click opens it.
    <Fact>
    Public Sub HelpIndexLoadsTheManualIntoTheDataFolder()
        Dim frm As Form1 = ProgramStart.Window()
        Dim manual As String = MyDocFolder & "LANLETRA-Professional" & help_ext & ".pdf"
        Dim oldBrowser As String = Environment.GetEnvironmentVariable("BROWSER")
        Kill_(manual, 3, True)
        Try
            ' xdg-open hands the opened PDF to BROWSER when no viewer is installed.
            Environment.SetEnvironmentVariable("BROWSER", "true")
            WithDialogs(Sub() frm.HelpIndexToolStripMenuItem.PerformClick(), Function(f) TypeOf f Is frmDownloadFile)
            Assert.True(FileEx(manual))
            Assert.StartsWith("%PDF", Text.Encoding.ASCII.GetString(GetFileBinary(manual)))
        Finally
            Environment.SetEnvironmentVariable("BROWSER", oldBrowser)
            Kill_(manual, 3, True)
        End Try
    End Sub

    ' The first unread mail of a mailbox on the stand-in server whose text (base64 parts decoded) holds needle:
    ' the mail followed by that decoded part; waited for up to 30 seconds.
    Private Shared Function MailWith(user As String, pwd As String, needle As String) As String
        For i As Integer = 1 To 30
            For Each m As String In clsNetwork.GetMailextIMAP(MailHost, 993, user, pwd, True, 2, 20000, Nothing, Nothing)
                For Each part As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(m, "\r\n\r\n([A-Za-z0-9+/=\r\n]{4,})")
                    Try
                        Dim decoded As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(part.Groups(1).Value))
                        If decoded.Contains(needle) Then Return m & decoded
                    Catch ex As FormatException
                    End Try
                Next
            Next
            Threading.Thread.Sleep(1000)
        Next
        Return Nothing
    End Function

    ' Sets the program's mail settings to the practice account, as the settings dialog stores them.
    Private Shared Sub PracticeMailSettings()
        MyMailHost = MailHost : MyMailPort = 25 : MyMailSSL = True
        MyMailUser = Practice : MyMailPwd = "praxis-pw"
        MyMailAddress = Replace(Practice, "@", "_at_")
        WriteToIniFile(localinifile, "System", "MyMailHostChecked", "True")
    End Sub

    ' EMail with a patient selected whose master data holds an address: with no template yet, the notepad
    ' makes one (TemplateMailCom); the template filled with the patient's values is shown again, and OK sends it
    ' over SMTP into the patient's mailbox.
    <Fact>
    Public Sub MailToThePatientArrivesWithTheTemplateFilledIn()
        Dim frm As Form1 = ProgramStart.Window()
        Dim token As String = Guid.NewGuid().ToString("N")
        Dim node As TreeNode = Nothing
        Dim messages As New List(Of String)
        Try
            OnUi(Sub()
                     PracticeMailSettings()
                     WriteToIniFile(iniFile, "System", "TemplateMailCom", "")
                     Dim m As StammPatDataStrk = initStammPatData()
                     m.NachName = "Post" : m.Vorname = "Paula" : m.EMail = "patient@patient.example"
                     SaveMasterData(m, True)
                     node = frm.TreeView1.Nodes.Add("Post, Paula")
                     node.Tag = getMasterDataKdNr("Post", "Paula", True)
                     frm.TreeView1.SelectedNode = node
                 End Sub)
            WithDialogs(Sub() frm.EMailToolStripMenuItem.PerformClick(),
                        Function(f)
                            Dim np As frmNotepad = TryCast(f, frmNotepad)
                            If np Is Nothing Then
                                messages.Add(frmDialog.Message)
                                Return False
                            End If
                            If np.NotepadUse = 4 Then np.RTB1.Text = "Guten Tag %name%, " & token
                            np.btnOK.PerformClick()
                            Return True
                        End Function)
            Assert.Contains(St(4), messages)
            Assert.Contains("Guten Tag Paula Post", MailWith("patient@patient.example", "patient-pw", token))
        Finally
            OnUi(Sub() If node IsNot Nothing Then node.Remove())
        End Try
    End Sub

    ' Fehlermeldung with the mail server checked: the text written in the notepad goes over SMTP to the
    ' support ticket address, with the program's log file attached.
    <Fact>
    Public Sub BugReportArrivesAtTheTicketAddressWithTheLog()
        Dim frm As Form1 = ProgramStart.Window()
        Dim token As String = Guid.NewGuid().ToString("N")
        OnUi(Sub() PracticeMailSettings())
        WithDialogs(Sub() frm.FehlermeldungToolStripMenuItem.PerformClick(),
                    Function(f)
                        Dim np As frmNotepad = TryCast(f, frmNotepad)
                        If np Is Nothing Then Return False
                        np.RTB1.Text = token
                        np.btnOK.PerformClick()
                        Return True
                    End Function)
        Dim mail As String = MailWith("ticket@support.example", "ticket-pw", token)
        Assert.Contains("Subject: Ticket", mail)
        Assert.Contains(Path.GetFileName(OnUi(Function() LogFileName)), mail)
    End Sub

    ' Automatic import: with autoMailImport and autoreplyOnImport on (as ReadIniValues reads them), the
    ' window's Timer5min tick fetches the exam a patient mailed to the practice and opens the import list; the
    ' exam imported there is filed, and the patient (master data address) gets the reply template (Templates
    ' menu) filled in.
    <Fact>
    Public Sub TimerImportsTheMailedExamAndRepliesToTheSender()
        Dim frm As Form1 = ProgramStart.Window()
        Dim token As String = Guid.NewGuid().ToString("N")
        Dim sender As String = "patient@patient.example"
        Dim surname As String = "Roth" & token.Substring(0, 6)
        Dim imported As Boolean = False
        ModLANLETRA.AvailFunct(0) = True
        Try
            WithDialogs(Sub() frm.PatReplyMailToolStripMenuItem.PerformClick(),
                        Function(f)
                            Dim np As frmNotepad = TryCast(f, frmNotepad)
                            If np IsNot Nothing Then np.RTB1.Text = "Erhalten, %name%: " & token : np.btnOK.PerformClick()
                            Return np IsNot Nothing
                        End Function)
            ' The patient's program sends the exam (encrypted with the practice's public key) from the patient's account.
            WithDialogs(Sub()
                            WriteToIniFile(localinifile, "System", "autoMailImport", "True")
                            WriteToIniFile(localinifile, "System", "autoreplyOnImport", "True")
                            ReadIniValues()
                            PracticeMailSettings()
                            MyIMAPHost = MailHost : MyIMAPPort = 993 : MyIMAPSSL = True : MyIMAPTlsSSLVers = 2
                            MyMailAddress = Practice
                            PublicPrivateKeyHandling()
                            Dim m As StammPatDataStrk = initStammPatData()
                            m.NachName = surname : m.Vorname = "Rita" : m.EMail = sender
                            SaveMasterData(m, True)
                            redimAmslerField(AnzFelder)
                            frm.cmbPatient.Text = surname & ", Rita"
                            MyMailAddress = Replace(sender, "@", "_at_") : MyMailUser = sender : MyMailPwd = "patient-pw"
                            DrMailAddress = Practice
                            sendMail2Professional(frm, frm)
                            PracticeMailSettings()
                        End Sub, Function(f) False)
            Threading.Thread.Sleep(3000)
            WithDialogs(Sub()
                            Timer5 = 0
                            GetType(Form1).GetMethod("Timer5min_Tick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {frm.Timer5min, EventArgs.Empty})
                        End Sub,
                        Function(f)
                            Dim imp As ImportPatMess = TryCast(f, ImportPatMess)
                            If imp Is Nothing Then Return False
                            For Each it As ListViewItem In imp.LView1.Items
                                it.Checked = it.SubItems(1).Text.Contains(surname)
                            Next
                            imp.btnImport.PerformClick()
                            imported = imp.LView1.Items.Cast(Of ListViewItem)().Any(Function(it) it.SubItems(1).Text.Contains(surname) AndAlso it.BackColor = OKBackCol)
                            imp.Close()
                            Return True
                        End Function,
                        Function() imported)
            Assert.True(imported)
            Assert.Contains("Erhalten, Rita " & surname & ": " & token, MailWith(sender, "patient-pw", token))
        Finally
            OnUi(Sub()
                     WriteToIniFile(localinifile, "System", "autoMailImport", "False")
                     WriteToIniFile(localinifile, "System", "autoreplyOnImport", "False")
                     autoMailImport = False : autoreplyOnImport = False : DrMailAddress = ""
                 End Sub)
            ModLANLETRA.AvailFunct(0) = False
        End Try
    End Sub
End Class
