Imports System.Reflection

' Through the started program: the trend graph, the 3D view, the OCT viewer, the reports. The exams they read are
' saved by the program's own SaveFile (behind the licence: AvailFunct(0) is set by the test and put back).
<Collection("Program")>
Public Class EvaluationJobTests

    Private Shared ReadOnly Spool As String = "/var/spool/cups-pdf"

    Private Shared Sub Handler(frm As Form1, name As String, ParamArray args() As Object)
        GetType(Form1).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Sub

    ' Saves one exam per date for the patient (the grid as the program holds it) and returns the patient's
    ' tree node.
    Private Shared Function SaveExams(frm As Form1, patient As String, ParamArray daysAgo() As Integer) As TreeNode
        Dim oldPat As String = frm.cmbPatient.Text, oldRemark As String = frm.RTB1.Text
        Try
            ModLANLETRA.AvailFunct(0) = True
            For k As Integer = 0 To daysAgo.Length - 1
                chgCmbPatname(frm, patient)
                Dim d As Date = Date.Today.AddDays(-daysAgo(k)).AddHours(10)
                Dim fiNa As String = GetProfSaveFileName(frm, True, patient, d)
                Assert.True(SaveFile(frm, patient, fiNa, True, True, "", True, d.ToString(), False))
            Next
        Finally
            ModLANLETRA.AvailFunct(0) = False
            HasChanged = False
            saveActive = False
            chgCmbPatname(frm, oldPat)
            frm.RTB1.Text = oldRemark
        End Try
        Return frm.TreeView1.Nodes.Cast(Of TreeNode).First(Function(n) n.Nodes.Cast(Of TreeNode).Any(Function(c) CStr(c.Tag).StartsWith(patient & "_")))
    End Function

    ' Selects the node as a click on it does (the tree's MouseUp sets the context menu's items).
    Private Shared Sub SelectNode(frm As Form1, node As TreeNode)
        frm.TreeView1.SelectedNode = node
        Handler(frm, "TreeView1_MouseUp", frm.TreeView1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
    End Sub

    ' Saves the patient's exams, selects the patient and opens the trend graph from the context menu's "evaluate".
    Private Shared Function EvaluatePatient(frm As Form1, patient As String, ParamArray daysAgo() As Integer) As Grafik
        Return OnUi(Function()
                        SelectNode(frm, SaveExams(frm, patient, daysAgo))
                        Dim tooFew As Windows.Forms.Timer = AnswerDialog("frmDialog", Sub(f) f.Close())
                        frm.PatientenAuswertenToolStripMenuItem.PerformClick()
                        tooFew.Stop()
                        Return Application.OpenForms.OfType(Of Grafik)().FirstOrDefault()
                    End Function)
    End Function

    ' Answers the next modal dialog of the given type through the given action, on the UI thread.
    Private Shared Function AnswerDialog(typeName As String, answer As Action(Of Form)) As Windows.Forms.Timer
        Dim t As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.Modal AndAlso f.GetType().Name.Contains(typeName) Then
                                       t.Stop()
                                       answer(f)
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ' cups-pdf names every job's file alike and overwrites it: the first file written since the job is copied at once.
    Private Shared Function NewPdf(since As Date) As String
        For i As Integer = 1 To 300
            Dim pdf As String = Directory.GetFiles(Spool, "*.pdf", SearchOption.AllDirectories).FirstOrDefault(Function(f) File.GetLastWriteTimeUtc(f) >= since)
            If pdf IsNot Nothing Then
                Threading.Thread.Sleep(700)
                Dim copy As String = Path.GetTempFileName()
                File.Copy(pdf, copy, True)
                Return copy
            End If
            Threading.Thread.Sleep(200)
        Next
        Return Nothing
    End Function

    ' Runs a poppler tool on the PDF: its text (pdftotext) or its first page as an image (pdftoppm, 150 dpi).
    Private Shared Function Poppler(tool As String, args As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim o As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o
        End Using
    End Function

    Private Shared Function PdfPage(pdf As String) As Bitmap
        Poppler("pdftoppm", "-r 150 -png -singlefile """ & pdf & """ """ & pdf & """")
        Return New Bitmap(pdf & ".png")
    End Function

    ' Counts the page's pixels of which the test holds.
    Private Shared Function Pixels(page As Bitmap, test As Func(Of Color, Boolean)) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To page.Width - 1
            For y As Integer = 0 To page.Height - 1
                If test(page.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    ' The patient's context menu "evaluate" gathers the exams of the tree (entries with St(46)/St(47) and
    ' St(97)), fits the trends and opens the graph, which prints through the print dialog to the PDF printer.
    <Fact>
    Public Sub TrendGraphOpensForThePatientsExamsAndPrints()
        Dim frm = ProgramStart.Window()
        Dim before As Date = Date.UtcNow.AddSeconds(-1)
        Dim g As Grafik = Nothing
        Try
            g = EvaluatePatient(frm, "Trend, Tina", 90, 60, 30)
            Assert.NotNull(g)
            Assert.Equal(3, g.xDatum.Length)
            Assert.Equal(3, g.RAMeta.Length)

            ProgramStart.KeepDialogs = True
            OnUi(Sub()
                     AnswerDialog("", Sub(f)
                                          f.DialogResult = DialogResult.OK
                                          f.Close()
                                      End Sub)
                     g.PrintToolStripMenuItem.PerformClick()
                 End Sub)
            ProgramStart.KeepDialogs = False
            ' The page shows the graph the window shows: its dark labels, the right eye's blue curve and legend.
            Dim page As Bitmap = PdfPage(NewPdf(before))
            Assert.True(Pixels(page, Function(c) c.GetBrightness() < 0.4) > 100, "dark")
            Assert.True(Pixels(page, Function(c) c.B > 180 AndAlso c.R < 100 AndAlso c.G < 100) > 100, "blue")
        Finally
            ProgramStart.KeepDialogs = False
            If g IsNot Nothing Then OnUi(Sub() g.Close())
        End Try
    End Sub

    ' The trend over years: exams more than four years apart put the axis in months; both lie on it, so the left eye's
    ' red scotoma line runs from the first exam to the last, across the plot's right half.
    <Fact>
    Public Sub TrendGraphOverYearsDrawsTheCurve()
        Dim frm = ProgramStart.Window()
        Dim g As Grafik = Nothing
        Try
            g = EvaluatePatient(frm, "Jahre, Jana", 2000, 30)
            Assert.NotNull(g)
            Dim shot As Bitmap = OnUi(Function()
                                          g.PB1.Refresh()
                                          Return New Bitmap(g.Picb1Bitmap)
                                      End Function)
            Dim n As Integer = 0
            For x As Integer = shot.Width \ 2 To shot.Width * 9 \ 10
                For y As Integer = 0 To shot.Height * 3 \ 4
                    Dim c As Color = shot.GetPixel(x, y)
                    If c.R > 180 AndAlso c.G < 140 AndAlso c.B < 140 Then n += 1
                Next
            Next
            Assert.True(n > 100, "red line: " & n)
        Finally
            If g IsNot Nothing Then OnUi(Sub() g.Close())
        End Try
    End Sub

    ' View > Refresh reads all exam files again; each exam's right-eye line keeps the values of its own file
    ' (it got those of the file read next), so Evaluate patient plots the same trend as before. The grid's horizontal
    ' lines are bent more at each exam, and another patient's exam is read after them.
    <Fact>
    Public Sub RefreshKeepsEachExamsValuesForTheTrend()
        Dim frm = ProgramStart.Window()
        Dim lines = Function() frm.TreeView1.Nodes.Cast(Of TreeNode).Where(Function(p) p.Text.StartsWith("Kurve, ")).SelectMany(Function(p) p.Nodes.Cast(Of TreeNode)).
                               Select(Function(x) x.FullPath & Span(x.Nodes.Cast(Of TreeNode).First(Function(l) l.Text.StartsWith(St(46) & dDelim)).Text, St(121))).OrderBy(Function(t) t).ToList()
        Dim trend = Function() As Double()
                        SelectNode(frm, frm.TreeView1.Nodes.Cast(Of TreeNode).First(Function(p) p.Text = "Kurve, Karl"))
                        frm.PatientenAuswertenToolStripMenuItem.PerformClick()
                        Dim g As Grafik = Application.OpenForms.OfType(Of Grafik)().Last()
                        g.Close()
                        Return g.RAMeta
                    End Function
        Try
            Dim before = OnUi(Function()
                                  ModLANLETRA.AvailFunct(0) = True
                                  For Each k As Integer In {1, 2, 3, 4}
                                      Dim pat As String = If(k < 4, "Kurve, Karl", "Kurve, Klara"), d As Date = Date.Today.AddDays(10 * k - 45).AddHours(10)
                                      frm.initPatient(False, pat)
                                      frm.cbVert.Checked = False
                                      For t As Integer = 1 To 2 * k
                                          GetType(Control).GetMethod("OnMouseWheel", BindingFlags.Instance Or BindingFlags.NonPublic) _
                                              .Invoke(frm.PicB1, {New MouseEventArgs(MouseButtons.None, 1, CInt(5.3 * AFeldBreite), AmslerBezierFeldH(5, 3, 1).Y, -120)})
                                      Next
                                      Assert.True(SaveFile(frm, pat, GetProfSaveFileName(frm, True, pat, d), True, True, "", True, d.ToString(), False))
                                  Next
                                  Return {lines(), trend()}
                              End Function)
            Assert.Equal(3, CType(before(1), Double()).Distinct().Count())
            Dim after = OnUi(Function()
                                 frm.ListeNeuAufbauenToolStripMenuItem.PerformClick()
                                 Return {lines(), trend()}
                             End Function)
            Assert.Equal(before, after)
        Finally
            OnUi(Sub()
                     ModLANLETRA.AvailFunct(0) = False
                     HasChanged = False
                     chgCmbPatname(frm, "")
                 End Sub)
        End Try
    End Sub

    ' The 3D view needs WPF, which Mono lacks. The menu item and the tree's "open" end in the program's
    ' own error handling instead of an exception out of the click; "open" still loads the exam first.
    <Fact>
    Public Sub View3DFailsIntoTheProgramsErrorHandling()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim answered As Boolean = False
                 frm.Grafik3DToolStripMenuItem.PerformClick()
                 Assert.DoesNotContain("Grafik3D", Application.OpenForms.Cast(Of Form).Select(Function(f) f.GetType().Name))

                 Dim pat As TreeNode = SaveExams(frm, "Raum, Rolf", 20)
                 Dim entry As TreeNode = pat.Nodes(0).Nodes(0)
                 SelectNode(frm, entry)
                 LastLoadFiNa = ""
                 ProgramStart.KeepDialogs = True
                 AnswerDialog("frmDialog", Sub(f)
                                               answered = True
                                               f.Close()
                                           End Sub)
                 frm.FeldLadenToolStripMenuItem.PerformClick()
                 ProgramStart.KeepDialogs = False
                 Assert.True(answered, "the program's own error message")
                 Assert.EndsWith(CStr(pat.Nodes(0).Tag), LastLoadFiNa)
                 Assert.DoesNotContain("Grafik3D", Application.OpenForms.Cast(Of Form).Select(Function(f) f.GetType().Name))
             End Sub)
        ProgramStart.KeepDialogs = False
    End Sub

    ' The reports list the patients from the tree; the list prints through frmPrintStart to the PDF
    ' printer. Not seen since the cutoff (a month back): the patient last seen 60 days ago, not today's.
    <Fact>
    Public Sub ReportsListPatientsAndPrint()
        Dim frm = ProgramStart.Window()
        Dim before As Date = Date.UtcNow.AddSeconds(-1)
        Dim rep As frmReports = Nothing
        Try
            rep = OnUi(Function()
                           SaveExams(frm, "Alt, Anna", 70, 60)
                           SaveExams(frm, "Neu, Nora", 0)
                           frm.NotseenToolStripMenuItem.PerformClick()
                           Dim r As frmReports = Application.OpenForms.OfType(Of frmReports)().First()
                           Application.DoEvents()
                           r.btnExec.PerformClick()
                           Return r
                       End Function)
            Dim rows As List(Of String()) = OnUi(Function() rep.LView1.Items.Cast(Of ListViewItem).Select(Function(i) {i.Text, i.SubItems(1).Text}).ToList())

            ProgramStart.KeepDialogs = True
            OnUi(Sub()
                     AnswerDialog("frmPrintStart", Sub(f)
                                                      Dim ps As frmPrintStart = CType(f, frmPrintStart)
                                                      ps.cboPrinters.SelectedItem = "PDF"
                                                      ps.btnPrint.PerformClick()
                                                  End Sub)
                     rep.btnPrint.PerformClick()
                 End Sub)
            ProgramStart.KeepDialogs = False
            Dim printed As String = Poppler("pdftotext", "-layout """ & NewPdf(before) & """ -")

            Assert.Contains(rows, Function(r) r(0).Contains("Anna"))
            Assert.DoesNotContain(rows, Function(r) CDate(r(1)).Date = Date.Today)
            ' The printed list holds the rows the window lists: each name with its date on one line.
            Assert.All(rows, Sub(r) Assert.Matches(r(0) & " +" & CDate(r(1)).ToString("dd.MM.yyyy"), printed))
        Finally
            ProgramStart.KeepDialogs = False
            If rep IsNot Nothing Then OnUi(Sub() rep.Close())
        End Try
    End Sub
    ' A level-2 tree entry opens the OCT viewer; with nothing stored for it the viewer asks for a file at
    ' once, keeps an encrypted copy beside the data, shows it and prints it; another image added in its
    ' place takes the place of the first one's working copy; opened again it shows the stored copy.
    <Fact>
    Public Sub OctViewerAddsShowsAndPrintsAnImage()
        Dim frm = ProgramStart.Window()
        Dim png As String = Path.Combine(Path.GetTempPath(), "oct_" & Guid.NewGuid.ToString("N") & ".png")
        Dim png2 As String = Path.Combine(Path.GetTempPath(), "oct2_" & Guid.NewGuid.ToString("N") & ".png")
        Using b As New Bitmap(60, 40)
            Graphics.FromImage(b).Clear(Color.Red)
            b.Save(png, Imaging.ImageFormat.Png)
            b.Save(png2, Imaging.ImageFormat.Png)
        End Using
        ' Bytes after the picture's end, chosen so that its encrypted copy holds the block separator "=|="
        ' inside the block (as a larger image does now and then).
        Dim key As Byte() = OnUi(Function() aesKey), data As Byte() = File.ReadAllBytes(png)
        For seed As Integer = 0 To 100000
            Dim tail(59999) As Byte
            Call New Random(seed).NextBytes(tail)
            Dim picture As Byte() = data.Concat(tail).ToArray()
            Dim c As Byte() = clsCrypto.EncryptStringToBytes_Aes(System.Text.Encoding.GetEncoding(1252).GetString(picture), key)
            If Enumerable.Range(1, c.Length - 3).Any(Function(i) i Mod 16 <> 0 AndAlso c(i) = 61 AndAlso c(i + 1) = 124 AndAlso c(i + 2) = 61) Then
                File.WriteAllBytes(png, picture)
                Exit For
            End If
        Next
        ' the file dialog: its name typed in, Open clicked
        Dim pick = Function(fileName As String) AnswerDialog("DialogForm", Sub(f)
                                                                                Dim fd As Object = f.GetType().GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
                                                                                CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(fd), ComboBox).Text = fileName
                                                                                CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(fd), Button).PerformClick()
                                                                            End Sub)
        Dim before As Date = Date.UtcNow.AddSeconds(-1)
        Try
            OnUi(Sub()
                     SelectNode(frm, SaveExams(frm, "Optik, Otto", 5).Nodes(0).Nodes(0))
                     ' A first open, its file dialog cancelled: the redraw after it writes the evaluated values
                     ' into the entry's text, of which the image's key is made.
                     frm.OCTAnzeigenToolStripMenuItem.PerformClick()
                     ProgramStart.KeepDialogs = True
                     pick(png)
                     frm.OCTAnzeigenToolStripMenuItem.PerformClick()
                     Dim v As Viewer = Application.OpenForms.OfType(Of Viewer)().Last()
                     Assert.NotNull(v.PB1.Image)
                     v.DruckenToolStripMenuItem.PerformClick()
                     Dim workingCopy As String = Path.Combine(MyDocFolder.Replace("\", "/"), "OCTs", Path.GetFileName(png) & ".png")
                     Assert.True(File.Exists(workingCopy))
                     pick(png2)
                     v.NeuesOCTHinzufügenToolStripMenuItem.PerformClick()
                     ProgramStart.KeepDialogs = False
                     Assert.False(File.Exists(workingCopy))
                     v.Close()
                     frm.OCTAnzeigenToolStripMenuItem.PerformClick()
                     v = Application.OpenForms.OfType(Of Viewer)().Last()
                     Assert.Equal(60, v.PB1.Image.Width)
                     v.Close()
                 End Sub)
        Finally
            ProgramStart.KeepDialogs = False
        End Try
        ' The page holds the added image: its red.
        Assert.True(Pixels(PdfPage(NewPdf(before)), Function(c) c.R > 200 AndAlso c.G < 60 AndAlso c.B < 60) > 1000)
    End Sub
End Class
