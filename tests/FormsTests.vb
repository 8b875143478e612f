' Checks the notepad form (frmNotepad) in three uses (encrypted history file, input box, mail
' template), RTF2HTML's plain-text conversion, and that the resources load. The notepad tests set
' NotepadUse and the file or text fields first, then call Show, and expect the text to be loaded
' once Show returns. Tests that change shared state (HistoryFolder, aesKey, iniFile) point it at a
' fresh temp folder and restore it in Finally.
Imports System.Reflection

Public Class FormsTests

    ' The mail body is the plain text of the notepad's RTF.
    <Fact>
    Public Sub Rtf2Html_plain_strips_markup()
        Dim r As New RTF2HTML
        r.rtf = "{\rtf1\ansi Hello \b World\b0\par}"
        ' TrimEnd allows for a trailing line break that the closing \par may leave.
        Assert.Equal("Hello World", r.plain.TrimEnd())
        ' Input that is not RTF comes back as it stands, and Nothing yields an empty string.
        r.rtf = "not rtf"
        Assert.Equal("not rtf", r.plain)
        r.rtf = Nothing
        Assert.Equal("", r.plain)
    End Sub

    ' The patient history written by saveRTBHistory opens decrypted in the notepad, and what
    ' the notepad saves is read back by loadRTBHistory.
    <Fact>
    Public Sub Notepad_history_roundtrip_encrypted()
        ' The trailing separator matters because the paths below are built by plain concatenation,
        ' as in dir & "4711.rtf".
        Dim dir As String = Path.Combine(Path.GetTempPath(), "np_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Dim oldFolder As String = HistoryFolder, oldKey() As Byte = aesKey
        HistoryFolder = dir
        ' A fixed 32-byte key (bytes 1 to 32) lets this test encrypt and read back without
        ' depending on the program's own key.
        aesKey = Enumerable.Range(1, 32).Select(Function(i) CByte(i)).ToArray()
        Try
            Dim rt As New RichTextBox
            rt.Text = "first visit"
            Assert.True(saveRTBHistory("4711", rt.Rtf))
            ' The folder is never created by the test, so saveRTBHistory must create it, and the
            ' plain text must not appear in the file.
            Assert.DoesNotContain("first visit", File.ReadAllText(dir & "4711.rtf"))

            Dim np As New frmNotepad
            ' With EncryptedFiles and npEncrypting set, the notepad decrypts on Show and encrypts
            ' again when OK saves.
            np.NotepadUse = NotePadUses.EncryptedFiles
            np.npFileName = dir & "4711.rtf"
            np.npEncrypting = True
            np.Show()
            Assert.Contains("first visit", np.RTB1.Text)
            np.RTB1.AppendText(vbLf & "second visit")
            np.btnOK.PerformClick()

            Assert.DoesNotContain("second visit", File.ReadAllText(dir & "4711.rtf"))
            Dim back As New RTF2HTML
            back.rtf = loadRTBHistory("4711")
            Assert.Contains("second visit", back.plain)
        Finally
            HistoryFolder = oldFolder : aesKey = oldKey
            ' The Exists check covers a failure before anything was saved, when the folder does
            ' not exist.
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    ' Form1 (remark), PatientCommunication, bug report: only OK keeps NotepadUse 99 and hands the
    ' text back; closing otherwise returns nothing.
    <Fact>
    Public Sub Notepad_inputbox_returns_text_only_on_OK()
        Dim np As New frmNotepad
        np.NotepadUse = NotePadUses.InputBox
        np.NotepadText = "my text"
        np.Show()
        np.btnOK.PerformClick()
        ' 99 marks an input box closed with OK; a plain Close leaves 0, as the second half checks.
        Assert.Equal(99, np.NotepadUse)
        Assert.Equal("my text", frmNotepad.NotepadText)
        Assert.Contains("my text", frmNotepad.NotepadRTFReturn)

        ' NotepadText and NotepadRTFReturn are read through the class, so they are shared. The RTF
        ' is copied here because closing np2 without OK empties it.
        Dim given As String = frmNotepad.NotepadRTFReturn
        Dim np2 As New frmNotepad
        np2.NotepadUse = NotePadUses.InputBox
        np2.NotepadRTFinput = given
        np2.Show()
        Assert.Contains("my text", np2.RTB1.Text)
        np2.Close()
        Assert.Equal(0, np2.NotepadUse)
        Assert.Equal("", frmNotepad.NotepadRTFReturn)
    End Sub

    ' A mail template saved in the notepad is found again through [System] TemplateMailCom.
    <Fact>
    Public Sub Notepad_mail_template_is_saved_and_registered()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "npt_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dir)
        Dim oldIni As String = iniFile
        ' Redirecting iniFile makes the template registration land in the temp ini, read back
        ' through [System] TemplateMailCom.
        iniFile = dir & "LANLETRA.ini"
        Try
            Dim np As New frmNotepad
            np.NotepadUse = NotePadUses.EMailTemplate
            np.npFileName = dir & "TplMailCom.rtf"
            np.Show()
            np.RTB1.Text = "Dear patient"
            np.btnOK.PerformClick()
            Dim tpl As String = ReadFromIniFile(iniFile, "System", "TemplateMailCom", "")
            Assert.Equal(dir & "TplMailCom.rtf", tpl)
            Dim r As New RTF2HTML
            r.rtf = GetTextFile(tpl)
            Assert.Equal("Dear patient", r.plain.TrimEnd())
        Finally
            iniFile = oldIni
            Directory.Delete(dir, True)
        End Try
    End Sub

    ' The start and every dialog: all images, icons and strings of My.Resources and the form resources
    ' that the designers load are there.
    <Fact>
    Public Sub Resources_all_load()
        Dim resType As Type = GetType(frmNotepad).Assembly.GetType("WindowsApplication1.My.Resources.Resources")
        For Each p As PropertyInfo In resType.GetProperties(BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public)
            ' Only Bitmap, Icon and String properties are checked; other resource types are
            ' skipped.
            If p.PropertyType Is GetType(Bitmap) Or p.PropertyType Is GetType(Icon) Or p.PropertyType Is GetType(String) Then
                Assert.True(p.GetValue(Nothing) IsNot Nothing, p.Name)
            End If
        Next
        For Each t As Type In {GetType(Grafik), GetType(ImportPatMess), GetType(Properties), GetType(Serials), GetType(StammPat), GetType(Viewer),
                               GetType(addData), GetType(frmCalibrate), GetType(frmDownloadFile), GetType(frmMailAddr), GetType(frmParameter), GetType(frmReports)}
            ' Each listed form's resources must yield an Icon for "$this.Icon", which its designer
            ' loads.
            Assert.True(TypeOf New System.ComponentModel.ComponentResourceManager(t).GetObject("$this.Icon") Is Icon, t.Name)
        Next
        ' Two non-icon images are checked by name: StammPat's ImageList1.Image1 and frmLogin's
        ' LogoPictureBox.Image.
        Dim rm As New System.ComponentModel.ComponentResourceManager(GetType(StammPat))
        Assert.True(TypeOf rm.GetObject("ImageList1.Image1") Is Image)
        Assert.True(TypeOf New System.ComponentModel.ComponentResourceManager(GetType(frmLogin)).GetObject("LogoPictureBox.Image") Is Image)
    End Sub
End Class
