Imports System.Reflection

' Through the started program: save (cmdSave), open (loadnCheckPatient), print (cmdPrint to the
' CUPS PDF printer) and the JPEG export (its two menu items). Jobs behind the licence set AvailFunct(0) themselves.
<Collection("Program")>
Public Class ExamJobTests

    Private Shared Sub Handler(frm As Form1, name As String, ParamArray args() As Object)
        GetType(Form1).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Sub

    ' The exam the program holds is put back after each test: patient, remark, flags.
    Private Shared Sub Restore(frm As Form1, oldPat As String, oldRemark As String)
        ModLANLETRA.AvailFunct(0) = False
        HasChanged = False
        saveActive = False
        LastSaveFiNa = ""
        chgCmbPatname(frm, oldPat)
        frm.RTB1.Text = oldRemark
    End Sub

    <Fact>
    Public Sub SaveButtonWritesExamAccountingAndHistory()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim oldPat As String = frm.cmbPatient.Text, oldRemark As String = frm.RTB1.Text
                 Try
                     ModLANLETRA.AvailFunct(0) = True
                     LastSaveFiNa = ""
                     chgCmbPatname(frm, "Sichter, Jana")
                     frm.RTB1.Text = "Bemerkung J5"
                     HasChanged = True
                     Dim fiNa As String = GetProfSaveFileName(frm, True, "Sichter, Jana", Date.MinValue)
                     Dim count0 As Integer = CInt(ReadFromIniFile(iniFile, "Accounting", "SaveCount", "0", IniRetVal.ZahlLong, "", 0))

                     Handler(frm, "cmdSave_Click", frm.cmdSave, EventArgs.Empty)

                     Assert.True(FileEx(fiNa, False), fiNa)
                     Assert.Equal(fiNa, LastSaveFiNa)
                     Assert.False(HasChanged)
                     Assert.Equal(count0 + 1, CInt(ReadFromIniFile(iniFile, "Accounting", "SaveCount", "0", IniRetVal.ZahlLong, "", 0)))
                     frm.RTB2.Rtf = loadRTBHistory(getMasterDataKdNr("Sichter", "Jana", True))
                     Assert.Contains("Bemerkung J5", frm.RTB2.Text)
                 Finally
                     Restore(frm, oldPat, oldRemark)
                 End Try
             End Sub)
    End Sub

    ' Without the licence a changed exam is not saved, and the save does not retry itself without end
    ' (it did, into a stack overflow, when the program closed with HasChanged set).
    <Fact>
    Public Sub SaveWithoutLicenceWritesNothingAndReturns()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim oldPat As String = frm.cmbPatient.Text, oldRemark As String = frm.RTB1.Text
                 Try
                     chgCmbPatname(frm, "Ohnelizenz, Olaf")
                     HasChanged = True
                     Dim fiNa As String = GetProfSaveFileName(frm, True, "Ohnelizenz, Olaf", Date.MinValue)

                     Assert.False(Check2SaveFile("", True, True, ""))
                     Assert.False(FileEx(fiNa, False))
                 Finally
                     Restore(frm, oldPat, oldRemark)
                 End Try
             End Sub)
    End Sub

    ' The routine that cmdOpen, a tree node and the command line hand the file to (cmdOpen itself ends in
    ' redrawControls, whose tree repaint does not settle under Mono yet).
    <Fact>
    Public Sub OpenedExamIsLoadedAndEnteredInTheTree()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim oldPat As String = frm.cmbPatient.Text, oldRemark As String = frm.RTB1.Text
                 Try
                     ModLANLETRA.AvailFunct(0) = True
                     chgCmbPatname(frm, "Oeffner, Otto")
                     frm.RTB1.Text = "Bemerkung J6"
                     Dim fiNa As String = GetProfSaveFileName(frm, True, "Oeffner, Otto", Date.MinValue)
                     Assert.True(SaveFile(frm, "Oeffner, Otto", fiNa, True, False, "", True, "", False))
                     chgCmbPatname(frm, "")
                     frm.RTB1.Text = ""

                     Assert.False(loadnCheckPatient(fiNa, True, "", False))

                     Assert.Equal("Oeffner, Otto", frm.cmbPatient.Text)
                     Assert.Equal("Bemerkung J6", frm.RTB1.Text.Trim)
                     Assert.Contains(frm.TreeView1.Nodes.Cast(Of TreeNode), Function(p) p.Text = "Oeffner, Otto")
                 Finally
                     Restore(frm, oldPat, oldRemark)
                 End Try
             End Sub)
    End Sub

    ' Reads the PDF that cups-pdf leaves in /var/spool/cups-pdf for the job cmdPrint sends to the printer "PDF".
    <Fact>
    Public Sub PrintButtonPrintsFourPagesToThePdfPrinter()
        Dim frm = ProgramStart.Window()
        Dim spool As String = "/var/spool/cups-pdf"
        Dim since As Date = Now.AddSeconds(-1)
        Dim oldPrinter As String = SelPrinter
        OnUi(Sub()
                 Try
                     ModLANLETRA.AvailFunct(0) = True
                     HasChanged = False
                     SelPrinter = "PDF"
                     Handler(frm, "cmdPrint_Click", frm.cmdPrint, EventArgs.Empty)
                 Finally
                     ModLANLETRA.AvailFunct(0) = False
                     SelPrinter = oldPrinter
                 End Try
             End Sub)
        Dim pdf As String = Nothing
        For i As Integer = 1 To 120
            pdf = Directory.GetFiles(spool, "*.pdf", SearchOption.AllDirectories).FirstOrDefault(Function(f) File.GetLastWriteTime(f) >= since)
            If pdf IsNot Nothing Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(pdf)
        Threading.Thread.Sleep(2000)
        Dim content As String = System.Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(pdf))
        Assert.Equal(4, System.Text.RegularExpressions.Regex.Matches(content, "/Type\s*/Page\b").Count)
    End Sub

    ' The export item's Save dialog answered as a user does: the path typed into its name box, then Save.
    ' Returns the JPEGs written into the folder, each checked to be a picture of the grid's size with lines on it (more than one colour along its diagonal).
    Private Shared Function Export(item As ToolStripMenuItem, name As String) As String()
        Dim frm = ProgramStart.Window()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "examjpg_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        WithModal(Of Form)(Sub() item.PerformClick(),
                           Sub(dlg)
                               Dim all As New List(Of Control) From {dlg}, i As Integer = 0
                               Do While i < all.Count
                                   all.AddRange(all(i).Controls.Cast(Of Control)) : i += 1
                               Loop
                               all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox)).Text = Path.Combine(dir, name)
                               dlg.AcceptButton.PerformClick()
                           End Sub)
        Dim jpgs() As String = Directory.GetFiles(dir, "*.jpg")
        Dim size As Size = OnUi(Function() frm.PicB1.Size)
        For Each j As String In jpgs
            Using bmp As New Bitmap(j)
                Assert.Equal(Imaging.ImageFormat.Jpeg.Guid, bmp.RawFormat.Guid)
                Assert.Equal(size, bmp.Size)
                Dim colours As New HashSet(Of Integer)
                For x As Integer = 0 To bmp.Width - 1
                    colours.Add(bmp.GetPixel(x, x).ToArgb() And &HF0F0F0)
                Next
                Assert.True(colours.Count > 1, j)
            End Using
        Next
        Return jpgs.OrderBy(Function(f) f).ToArray()
    End Function

    ' The Tools menu's "Current exam" writes one JPEG per eye beside the chosen name: a line bent by clicks
    ' in the right eye's grid makes its picture differ from the left eye's.
    <Fact>
    Public Sub CurrentExamMenuWritesOneJpegPerEye()
        Dim frm = ProgramStart.Window()
        Dim wasLocked As Boolean = notChangeable
        Try
            OnUi(Sub()
                     frm.myTabButton(0).PerformClick()
                     frm.initPatient(False, "")
                     frm.cbVert.Checked = False
                     Dim e As New MouseEventArgs(MouseButtons.Left, 1, CInt(10.3 * AFeldBreite), AmslerBezierFeldH(10, 9, 1).Y + CInt(AFeldBreite / 3), 0)
                     For i As Integer = 1 To 5
                         For Each m In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                             GetType(Control).GetMethod(m, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm.PicB1, {e})
                         Next
                     Next
                 End Sub)
            Dim jpgs() As String = Export(frm.CurMeasureToolStripMenuItem, "Muster.jpg")
            Assert.Equal({"Muster" & St(46) & ".jpg", "Muster" & St(47) & ".jpg"}.OrderBy(Function(f) f), jpgs.Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Assert.NotEqual(File.ReadAllBytes(jpgs(0)), File.ReadAllBytes(jpgs(1)))
        Finally
            OnUi(Sub()
                     frm.RA.Checked = True
                     frm.cbVert.Checked = True
                     frm.initPatient(False, "")
                     HasChanged = False
                     setnotChangeable(wasLocked, frm)
                 End Sub)
        End Try
    End Sub

    ' The grid's context item writes the grid as the chosen file, in the chosen folder.
    <Fact>
    Public Sub GridContextItemWritesTheJpegWhereChosen()
        Dim frm = ProgramStart.Window()
        Assert.Equal({"Gitter.jpg"}, Export(frm.ToolStripMenuItem21, "Gitter.jpg").Select(Function(f) Path.GetFileName(f)))
    End Sub

End Class
