Imports System.Reflection
Imports System.Threading

<Collection("Program")>
Public Class StartJobTests

    ' Runs work with BROWSER set to a script that records what xdg-open hands to the browser; returns it.
    Private Shared Function OpenedInBrowser(work As Action) As String
        Dim rec As String = Path.Combine(Path.GetTempPath(), "browser_" & Guid.NewGuid.ToString("N"))
        File.WriteAllText(rec & ".sh", "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & rec & ".tmp"" && mv """ & rec & ".tmp"" """ & rec & """" & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x """ & rec & ".sh""") With {.UseShellExecute = False}).WaitForExit()
        Dim oldBrowser As String = Environment.GetEnvironmentVariable("BROWSER")
        Environment.SetEnvironmentVariable("BROWSER", rec & ".sh")
        Try
            work()
            For i As Integer = 1 To 75
                If File.Exists(rec) Then Return File.ReadAllText(rec)
                Thread.Sleep(200)
            Next
            Return ""
        Finally
            Environment.SetEnvironmentVariable("BROWSER", oldBrowser)
            File.Delete(rec & ".sh") : File.Delete(rec)
        End Try
    End Function

    Private Shared Function DialogsSince(n As Integer) As List(Of String)
        SyncLock ProgramStart.ClosedDialogs
            Return ProgramStart.ClosedDialogs.Skip(n).ToList()
        End SyncLock
    End Function

    Private Shared Function DialogCount() As Integer
        SyncLock ProgramStart.ClosedDialogs
            Return ProgramStart.ClosedDialogs.Count
        End SyncLock
    End Function

    ' Tools > PutSerial (open while unlicensed) shows the licence dialog with the machine code; a
    ' voucher typed in goes to the licence server, which refuses it: the refusal is shown and the
    ' program stays unlicensed.
    <Fact>
    Public Sub PutSerialShowsMachineCodeAndTheServerRefusesTheVoucher()
        Dim frm = ProgramStart.Window()
        Assert.True(OnUi(Function() frm.PutSerialToolStripMenuItem.Enabled))
        Dim n As Integer = DialogCount()
        WithModal(Of Serials)(Sub() frm.PutSerialToolStripMenuItem.PerformClick(),
                              Sub(dlg)
                                  Assert.Equal(SerialHash, Serials_Text)
                                  Assert.Equal(SerialHash, dlg.TextBox1.Text)
                                  dlg.TextBox1.Text = "QWERT-ZUIOP-ASDFG-HJKLY-XCVBN"
                                  dlg.BeginInvoke(Sub() dlg.Button2.PerformClick())
                              End Sub)
        Assert.False(AvailFunct(0))
        Assert.Contains(DialogsSince(n), Function(d) d.EndsWith(": " & St(39)))
    End Sub

    ' With the machine code in the dialog, its button orders a key by mail: the mail program gets
    ' a mail to the vendor whose text (the vendor's invoice template) carries the machine code.
    <Fact>
    Public Sub LicenceDialogOrdersAKeyByMailWithTheMachineCode()
        Dim frm = ProgramStart.Window()
        Dim opened As String = OpenedInBrowser(Sub() WithModal(Of Serials)(Sub() frm.PutSerialToolStripMenuItem.PerformClick(),
                                                                            Sub(dlg)
                                                                                dlg.TextBox1.Text = SerialHash
                                                                                dlg.Button2.PerformClick()
                                                                            End Sub))
        Assert.StartsWith("mailto:postmaster@vendor.example?subject=Freischaltcode&body=", opened)
        Assert.Contains(Uri.EscapeDataString(SerialHash), opened)
        Assert.False(AvailFunct(0))
    End Sub

    ' Tools > Setup wizard opens the wizard on its second page, which brings up the settings
    ' dialog on its tab for that page; Back to the first page asks nothing (a Cancel there ended
    ' the program).
    <Fact>
    Public Sub SetupWizardMenuOpensTheWizardWithItsSettingsPage()
        Dim frm = ProgramStart.Window()
        Dim wizardPage As Integer = -1, n As Integer = DialogCount()
        WithModal(Of Properties)(Sub() frm.SetupWizardToolStripMenuItem.PerformClick(),
                                 Sub(props)
                                     wizardPage = frmSetup.curPageNo
                                     Dim wizard As frmSetup = Application.OpenForms.OfType(Of frmSetup)().First(Function(f) f.Visible)
                                     props.Close()
                                     wizard.BeginInvoke(Sub() wizard.btnback.PerformClick())
                                 End Sub)
        Assert.Equal(1, wizardPage)
        Assert.Equal(0, frmSetup.curPageNo)
        Assert.All(DialogsSince(n), Sub(d) Assert.StartsWith("frmSetup", d))
        Assert.Equal(1, Properties.propertyTab)
        Assert.False(OnUi(Function() Application.OpenForms.OfType(Of frmSetup)().Any()))
    End Sub

    ' Tools > Change password, cancelled, leaves the program running on (with stopProgram set, its
    ' close would neither ask nor save) and the password and key as they were, whatever an earlier
    ' dialog left; with the old password and the new one typed twice the vault is encrypted anew
    ' with the new password and still holds the data key, the registry keeps the new password's
    ' hash, and no copy of the vault under the old password is left.
    <Fact>
    Public Sub ChangePasswordEncryptsTheVaultWithTheNewPassword()
        Dim frm = ProgramStart.Window()
        Dim subKey As String = "SOFTWARE\mellano\" & MyShortTitle
        Dim oldTresor As String = MyAESTresor, oldKey As Byte() = aesKey
        Dim oldHash As String = wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, ArbeiteMit.Lesen, "")
        Dim hashOf = Function(p As String) ByteArray2TextString(CreateSHA256Hash(TextString2ByteArray(p, codepg)), 1, codepg)
        Try
            MyAESTresor = Path.Combine(Path.GetTempPath(), "vault_" & Guid.NewGuid.ToString("N") & ".aes")
            PutFileBinary(MyAESTresor, clsCrypto.EncryptAES(TextString2ByteArray("datenschluessel", CodePages.UTF8), TextString2ByteArray("alt", CodePages.UTF8), 256), True)
            aesKey = TextString2ByteArray("datenschluessel", CodePages.UTF8)
            wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, ArbeiteMit.Schreiben, hashOf("alt"))
            typedinPwd = "ordner" ' as File > Settings leaves it after a move of the data folder
            WithModal(Of frmLogin)(Sub() frm.chgPasswordToolStripMenuItem.PerformClick(), Sub(dlg) dlg.Cancel.PerformClick())
            Assert.False(stopProgram)
            Assert.Equal(hashOf("alt"), wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, ArbeiteMit.Lesen, ""))
            Assert.Equal(TextString2ByteArray("datenschluessel", CodePages.UTF8), aesKey)
            WithModal(Of frmLogin)(Sub() frm.chgPasswordToolStripMenuItem.PerformClick(),
                                   Sub(dlg)
                                       dlg.PasswordTextBox.Text = "alt"
                                       dlg.PasswordTextBox2.Text = "neu"
                                       dlg.PasswordTextBox3.Text = "neu"
                                       dlg.OK.PerformClick()
                                   End Sub)
            Assert.Equal("datenschluessel", clsCrypto.DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray("neu", CodePages.UTF8), 256))
            Assert.Equal(hashOf("neu"), wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, ArbeiteMit.Lesen, ""))
            Assert.False(FileEx(tmpPwdFile, False))
        Finally
            File.Delete(MyAESTresor)
            MyAESTresor = oldTresor : aesKey = oldKey
            wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, ArbeiteMit.Schreiben, oldHash)
        End Try
    End Sub

    ' File > Settings with a new data folder typed in and English chosen instead of the automatic
    ' language; OK and Yes to the language question: the data files move there (the local ini stays
    ' and keeps DocFolder for the next start), the program works from it, English is stored and the
    ' main window's captions are set anew.
    <Fact>
    Public Sub SettingsMoveTheDataFolderAndSetTheLanguage()
        Dim frm = ProgramStart.Window()
        Dim oldFolder As String = MyDocFolder, oldIni As String = iniFile
        Dim oldDocKey As String = ReadFromIniFile(localinifile, "System", "DocFolder", "", IniRetVal.Text, "", 0)
        Dim oldLang As String = ReadFromIniFile(localinifile, "View", "Language", "", IniRetVal.Text, "", 0)
        Dim newFolder As String = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(newFolder)
        Dim asked As Boolean = False
        Try
            WithModal(Of Properties)(Sub() frm.EinstellungenToolStripMenuItem.PerformClick(),
                                     Sub(dlg)
                                         dlg.TextBox2.Text = newFolder
                                         dlg.ddLanguage.SelectedIndex = 1
                                         frm.EinstellungenToolStripMenuItem.Text = ""
                                         Dim answer As New Windows.Forms.Timer With {.Interval = 300}
                                         AddHandler answer.Tick, Sub()
                                                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x IsNot dlg).ToList()
                                                                         asked = asked Or f.GetType().Name = "MessageBoxForm"
                                                                         f.DialogResult = If(f.GetType().Name = "MessageBoxForm", DialogResult.Yes, DialogResult.Cancel)
                                                                     Next
                                                                 End Sub
                                         answer.Start()
                                         dlg.btnOK.PerformClick()
                                         answer.Stop()
                                     End Sub)
            Assert.True(asked)
            Assert.Equal("english", ReadFromIniFile(localinifile, "View", "Language", "", IniRetVal.Text, "", 0))
            Assert.Equal(St(160), OnUi(Function() frm.EinstellungenToolStripMenuItem.Text))
            Assert.Equal(newFolder, ReadFromIniFile(localinifile, "System", "DocFolder", "", IniRetVal.Text, "", 0))
            Assert.Equal(newFolder, MyDocFolder)
            Assert.Equal(newFolder & "LANLETRA.ini", iniFile)
            Assert.Equal(newFolder & "Net.ini", NETini)
            Assert.True(File.Exists(newFolder & "Public.key") And Not FileEx(oldFolder & "Public.key"))
            Assert.True(FileEx(localinifile))
        Finally
            OnUi(Sub()
                     If MyDocFolder <> oldFolder Then MoveLANLETRADataFolder(frm, MyDocFolder, oldFolder, aesKey, Nothing)
                     MyDocFolder = oldFolder : iniFile = oldIni
                     setFilesNFolder()
                     WriteToIniFile(localinifile, "System", "DocFolder", oldDocKey, 3, oldDocKey = "", "", 0)
                     WriteToIniFile(localinifile, "View", "Language", oldLang, 3, oldLang = "", "", 0)
                 End Sub)
            Directory.Delete(newFolder, True)
        End Try
    End Sub

    ' Help > Help on the Internet > FAQ opens the vendor's FAQ page in the browser.
    <Fact>
    Public Sub FaqMenuOpensTheFaqPageInTheBrowser()
        Dim frm = ProgramStart.Window()
        Dim opened As String = OpenedInBrowser(Sub() OnUi(Sub() frm.FAQToolStripMenuItem.PerformClick()))
        Assert.Equal(FAQsystemURL, opened)
    End Sub

    ' Help > About shows the splash window with its version and an OK button that closes it;
    ' the context help of the eye label shows its help text in the help window.
    <Fact>
    Public Sub AboutShowsTheSplashWithOkAndHelpTextsOpenTheHelpWindow()
        Dim frm = ProgramStart.Window()
        Dim shownOk As Boolean = False
        WithModal(Of SplashScreen1)(Sub() frm.ÜberUnsToolStripMenuItem.PerformClick(),
                                    Sub(splash)
                                        shownOk = splash.btnOk.Visible
                                        splash.btnOk.PerformClick()
                                    End Sub)
        Assert.True(shownOk)
        ' Help > Context help switches the mode on: a click on the eye label then shows its help text.
        Dim n As Integer = DialogCount()
        OnUi(Sub()
                 frm.CsHelpToolStripMenuItem.PerformClick()
                 Assert.True(frm.CsHelpToolStripMenuItem.Checked)
                 GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm.lblInfo1, {EventArgs.Empty})
                 frm.CsHelpToolStripMenuItem.PerformClick()
             End Sub)
        Assert.Contains(DialogsSince(n), Function(d) d.StartsWith("frmWebHelp"))
        Assert.Contains(Sh(199), frmWebHelp.WebHtmlCode)
        Assert.False(kontextHilfe)
    End Sub

    ' A licensed start leaves the splash hidden but open (shown with the main window as owner, hidden for
    ' the first password); Help > About then opens usable: OK closes it and the main window is enabled again.
    <Fact>
    Public Sub AboutAfterTheLicensedStartClosesWithOk()
        Dim frm = ProgramStart.Window()
        Dim splash As SplashScreen1 = OnUi(Function() WindowsApplication1.My.MyProject.Forms.SplashScreen1)
        OnUi(Sub()
                 splash.Show(frm)
                 splash.Hide()
             End Sub)
        WithModal(Of SplashScreen1)(Sub() frm.ÜberUnsToolStripMenuItem.PerformClick(), Sub(s) s.btnOk.PerformClick())
        Assert.Equal(DialogResult.OK, OnUi(Function() splash.DialogResult))
        Assert.True(OnUi(Function() frm.Enabled))
    End Sub

    ' View > Hide hides the patient tree; a double click on the window shows it again.
    <Fact>
    Public Sub HideMenuHidesTheTreeAndADoubleClickShowsIt()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 frm.AusblendenToolStripMenuItem.PerformClick()
                 Assert.False(frm.TreeView1.Visible)
                 GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {EventArgs.Empty})
                 Assert.True(frm.TreeView1.Visible)
             End Sub)
    End Sub

    ' File > Exit asks first, and cancelling keeps the program open. Unlicensed nothing can be
    ' saved, so the exam's changes are dropped without a save prompt; licensed with autosave off
    ' (autosave saves without asking), the save prompt comes and its Cancel neither saves nor closes.
    <Fact>
    Public Sub ExitAsksFirstAndCancelKeepsTheProgramOpen()
        Dim frm = ProgramStart.Window()
        ' With any of these set the close would go through and end the test run.
        Assert.False(stopProgram Or forcePrgEnd Or DontAskForPrgEnd)
        Dim n As Integer = DialogCount()
        Dim oldAutoSave As Boolean = AutoSave
        Try
            HasChanged = True
            OnUi(Sub() frm.ProgrammBeendenToolStripMenuItem.PerformClick())
            Assert.False(HasChanged)
            Assert.True(OnUi(Function() frm.Visible AndAlso frm.Timer5min.Enabled))
            Assert.Equal(1, DialogsSince(n).Count)

            AutoSave = False
            AvailFunct(0) = True
            HasChanged = True
            OnUi(Sub() frm.ProgrammBeendenToolStripMenuItem.PerformClick())
            Assert.True(HasChanged)
            Assert.True(OnUi(Function() frm.Visible))
            Assert.Equal(2, DialogsSince(n).Count)
            Assert.NotEqual("", ReadFromIniFile(localinifile, "MainWin", "WinSize", "", IniRetVal.Text, "", 0))
        Finally
            AvailFunct(0) = False
            HasChanged = False
            AutoSave = oldAutoSave
        End Try
    End Sub

    ' File > Exit, answered Yes, runs the clean-up at close: it stops the timers, marks this station offline in
    ' the chat list, takes it out of the network hosts, stores the program mode and releases in Net.ini the two exams
    ' opened from the tree (node, then File > Open). With a report window open, the question names it and asks
    ' to close, not to save. The test cancels the close after the program's own handler and afterwards puts the
    ' running program back as it was.
    <Fact>
    Public Sub ClosingCleanUpTakesTheStationOffline()
        Dim frm = ProgramStart.Window()
        Dim host As String = cvtBase642Hex(SerialHash)
        Dim timer10 As Boolean = OnUi(Function() frm.Timer10sec.Enabled)
        Dim keepOpen As FormClosingEventHandler = Sub(s, e) e.Cancel = True
        Dim question As String = ""
        Dim answer As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                        If f.GetType().Name = "MessageBoxForm" Then
                                            question = CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
                                            f.DialogResult = DialogResult.Yes
                                        Else
                                            f.DialogResult = DialogResult.Cancel
                                        End If
                                    Next
                                End Sub
        Try
            OnUi(Sub()
                     AvailFunct(0) = True
                     frm.AnzeigenToolStripMenuItem.Enabled = True ' as the licensed start leaves it
                     Dim names() As String = {"Schluss, Anna", "Schluss, Bert"}
                     Dim fiNas() As String = names.Select(Function(n) GetProfSaveFileName(frm, True, n, Date.MinValue)).ToArray
                     For i As Integer = 0 To 1
                         Assert.True(SaveFile(frm, names(i), fiNas(i), True, True, names(i), True, "", False))
                     Next
                     For Each f As String In fiNas
                         FindnSelectNode(frm.TreeView1, GetFileName(f), True)
                         frm.AnzeigenToolStripMenuItem.PerformClick()
                         Assert.Equal(host, ReadFromIniFile(NETini, "Files", GetFileName(f), "", IniRetVal.Text, "", 0))
                     Next
                     AvailFunct(0) = False
                     WriteToIniFile(NETini, "Hosts", host, CStr(Now()), 3, False, "", 0)
                     ProgramStart.KeepDialogs = True
                     AddHandler frm.FormClosing, keepOpen
                     frm.NotseenToolStripMenuItem.PerformClick()
                 End Sub)
            Threading.Thread.Sleep(1000)
            Dim report As Form = OnUi(Function() Application.OpenForms.OfType(Of frmReports)().First())
            OnUi(Sub()
                     answer.Start()
                     frm.ProgrammBeendenToolStripMenuItem.PerformClick()
                 End Sub)
            Assert.Contains(vbLf & OnUi(Function() report.Text) & vbLf, question)
            Assert.DoesNotContain("save", question.ToLower())
            OnUi(Sub() report.Close())
            For Each section As String In {"Files", "Lock Time", "Locked by"}
                Assert.Equal("", ReadFromIniFile(NETini, section, "", "", IniRetVal.Text, "", IniContext.Section).ToString.Trim)
            Next
            Assert.Equal("offline", ReadFromIniFile(ChatFileIni, "Members", CurrentUserAndHost, "", IniRetVal.Text, "", 0))
            Assert.Equal("", ReadFromIniFile(NETini, "Hosts", host, "", IniRetVal.Text, "", 0))
            Assert.Equal(CStr(PrgMode), ReadFromIniFile(localinifile, "System", "PrgMode", "", IniRetVal.Text, "", 0))
            Assert.False(OnUi(Function() frm.Timer5min.Enabled Or frm.Timer10sec.Enabled))
        Finally
            OnUi(Sub()
                     answer.Stop()
                     ProgramStart.KeepDialogs = False
                     RemoveHandler frm.FormClosing, keepOpen
                     AvailFunct(0) = False
                     frm.AnzeigenToolStripMenuItem.Enabled = False
                     Abbruch = False : escKey = False
                     frm.Timer5min.Enabled = True : frm.Timer10sec.Enabled = timer10
                     WriteToIniFile(ChatFileIni, "Members", CurrentUserAndHost, "online", 3, False, "", 0)
                     WriteToIniFile(NETini, "Hosts", host, CStr(Now()), 3, False, "", 0)
                     AddHandler watchfolder.Changed, AddressOf frm.watchlog
                     AddHandler watchfolder.Created, AddressOf frm.watchlog
                     AddHandler watchfolder.Deleted, AddressOf frm.watchlog
                     AddHandler watchfolder.Renamed, AddressOf frm.logrename
                 End Sub)
        End Try
    End Sub
End Class
