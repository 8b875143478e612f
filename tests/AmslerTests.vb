Imports System.Reflection

Public Class AmslerTests

    ' 20 lines on 400 pixels: one field = 20 px = 1 degree. Horizontal line 9 lies at y = 200,
    ' the grid centre.
    Private Shared Sub Grid20()
        AnzFelder = 20
        AFeldDim = 400
        AFeldBreite = 20
        AmslerDegree = 1
        ZoomFaktorAmsler = 1
        redimAmslerField(20)
        initAmslerBezier(Nothing, -1, -1, 0, True)
    End Sub

    ' Distinct labels, so GetMessWert finds each value of the result text.
    Private Shared Sub Labels()
        St(26) = "Meta" : St(27) = "End" : St(120) = "Total" : St(121) = "Scot"
        St(210) = "Dist" : St(211) = "Ecc" : St(212) = "Area" : St(260) = "Stop" : St(374) = "Start"
        ShowIndex = True
        ShowGesIndex = False
    End Sub

    Private Shared Function Calc(methode As Integer, Optional mitMeta As Boolean = False) As String
        Dim rkf As String = "", tag As String = ""
        CalcMethod = methode
        Select Case methode
            Case 0
                Return CalculateAmsler_1(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, rkf, True, True, mitMeta, True, False, 0, tag)
            Case 1
                Return CalculateAmsler_2(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, rkf, True, True, mitMeta, True, False, 0, tag)
            Case Else
                Return CalculateAmsler_3(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, rkf, True, True, mitMeta, True, False, 0, tag)
        End Select
    End Function

    ' One horizontal segment bent 8 px down at its middle handles: the drawn curve leaves the
    ' line by 4.5, 6 and 4.5 px at t = 1/4, 1/2, 3/4. A round scotoma of 40 px lies 3 fields
    ' right of the centre.
    Private Shared Sub BendAndScotoma()
        AmslerBezierFeldH(5, 9, 1) = New Point(AmslerBezierFeldH(5, 9, 1).X, 208)
        AmslerBezierFeldH(5, 9, 2) = New Point(AmslerBezierFeldH(5, 9, 2).X, 208)
        scotoma(0, 0) = 260 : scotoma(0, 1) = 200 : scotoma(0, 2) = 40 : scotoma(0, 3) = 40 : scotoma(0, 4) = 0
    End Sub

    <Fact>
    Public Sub StraightGridGivesZeroInEveryMethod()
        Labels()
        Grid20()
        ' DrawAmsler takes a zero first control point as "no grid".
        Assert.Equal(20, AmslerBezierFeldH(1, 1, 0).X)
        For m As Integer = 0 To 2
            Dim txt As String = Calc(m)
            For was As Integer = 0 To 4
                Assert.Equal(0.0, GetMessWert(txt, was))
            Next
        Next
    End Sub

    <Fact>
    Public Sub BentLineAndScotomaGiveEachMethodsValues()
        Labels()
        Grid20()
        BendAndScotoma()
        ' 1: largest deviation 6 px = 0.3 deg, area (4.5 + 6 + 4.5) / 20 * 1/4 = 0.1875 deg².
        Dim t As String = Calc(0)
        Assert.Equal(0.3, GetMessWert(t, 0), 2)
        Assert.Equal(0.3, GetMessWert(t, 1), 2)
        Assert.Equal(0.19, GetMessWert(t, 3), 2)
        Assert.Equal(3.14, GetMessWert(t, 4), 2)          ' pi * 1 * 1 deg²
        ' 2: mean deviation along the bent stretch 0.1875 / 0.75 = 0.25 deg, one field touched.
        t = Calc(1)
        Assert.Equal(0.25, GetMessWert(t, 1), 2)
        Assert.Equal(1.0, GetMessWert(t, 3), 2)
        Assert.Equal(3.14, GetMessWert(t, 4), 2)
        ' 3: weighted by 1 / (1 + eccentricity): the bend about 4.3 deg out weighs 0.034, the
        ' scotoma 3 deg out pi / 4; the bend comes as close as 4.30 deg to fixation.
        t = Calc(2)
        Assert.Equal(0.034, GetMessWert(t, 0), 3)
        Assert.Equal(4.3, GetMessWert(t, 2), 2)
        Assert.Equal(0.785, GetMessWert(t, 4), 3)
        ' Metamorphopsia marks count into the area only when asked.
        scotoma_Meta(0, 0) = 100 : scotoma_Meta(0, 1) = 100 : scotoma_Meta(0, 2) = 40 : scotoma_Meta(0, 3) = 40
        Assert.Equal(0.19, GetMessWert(Calc(0, False), 3), 2)
        Assert.Equal(3.33, GetMessWert(Calc(0, True), 3), 2)
        ' Resetting the bent line (cmdNull: 999 keeps the vertical lines) straightens it again.
        initAmslerBezier(Nothing, 999, 9, 0, False)
        Assert.Equal(0.0, GetMessWert(Calc(0), 1))
        InitScotomaField(Nothing, scotoma, -1)
        InitScotomaField(Nothing, scotoma_Meta, -1)
    End Sub

    <Fact>
    Public Sub ScotomaIsFoundUnderThePointerAndFreeRowsAreReused()
        Grid20()
        scotoma(0, 0) = 100 : scotoma(0, 1) = 100 : scotoma(0, 2) = 80 : scotoma(0, 3) = 20 : scotoma(0, 4) = 90
        ' Turned by 90 degrees the flat ellipse stands upright.
        Assert.Equal(0, GetCurScotoma(Nothing, scotoma, 100, 135))
        Assert.Equal(-1, GetCurScotoma(Nothing, scotoma, 135, 100))
        Assert.Equal(1, GetScotoma1stFree(scotoma))
        InitScotomaField(Nothing, scotoma, 0)
        Assert.Equal(-1, GetCurScotoma(Nothing, scotoma, 100, 100))
        Assert.Equal(0, GetScotoma1stFree(scotoma))
    End Sub

    ' Form1.New runs the whole start-up, so the form is built bare, as in ExamFileTests.
    Private Shared Function BareForm1() As Form1
        Dim frm As Form1 = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Form1)), Form1)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(frm, Nothing)
        GetType(Form1).GetMethod("InitializeComponent", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, Nothing)
        Return frm
    End Function

    <Fact>
    Public Sub EyeSwapExchangesGridsAndScotomasOfBothEyes()
        Labels()
        Grid20()
        Dim frm As Form1 = BareForm1()
        mygraphics = Graphics.FromImage(New Bitmap(420, 420))
        frm.RA.Checked = True
        ' On screen: the right eye with a bent line. Left copy: straight with a scotoma.
        BendAndScotoma()
        Array.Copy(scotoma, scotomaLA, scotoma.Length)
        InitScotomaField(Nothing, scotoma, -1)
        GetType(Form1).GetMethod("SwapEyes", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, Nothing)
        Assert.Equal(208, AmslerBezierFeldHlA(5, 9, 1).Y)
        Assert.Equal(200, AmslerBezierFeldHrA(5, 9, 1).Y)
        Assert.Equal(200, AmslerBezierFeldH(5, 9, 1).Y)
        Assert.Equal(260, scotomaRA(0, 0))
        Assert.Equal(260, scotoma(0, 0))
        Assert.Equal(0, scotomaLA(0, 0))
        initAmslerBezier(Nothing, -1, -1, 0, True)
        HasChanged = False
        mygraphics = Nothing
    End Sub

    <Fact>
    Public Sub RegressionLineThroughKnownPoints()
        Dim a, b, r As Double
        Statistik.LinearRegression({0.0, 1, 2, 3}, {1.0, 3, 5, 7}, a, b, r)
        Assert.Equal(2.0, a, 9) : Assert.Equal(1.0, b, 9) : Assert.Equal(1.0, r, 9)
        LinearRegression({1.0, 2, 3, 4, 5}, {2.0, 4, 5, 4, 5}, a, b, r)
        Assert.Equal(0.6, a, 9) : Assert.Equal(2.2, b, 9) : Assert.Equal(0.7746, r, 4)
        ' All exams on one day: no line (the trend graph then shows St(54)).
        LinearRegression({3.0, 3, 3}, {1.0, 2, 3}, a, b, r)
        Assert.Equal(0.0, a * a + b * b)
    End Sub

    <Fact>
    Public Sub MacuFixResultClassIsTheLowestReliablyRecognisedClass()
        MfImgY = 6
        ReDim MfWelcheWieOft0(6)
        ReDim MfWelcheWieOft1(6)
        Assert.Equal(0, MacufixCalculateresultKlasse())          ' no card shown
        ' class: shown / right  -> 3: 3/1, 4: 5/4 (80 %, below 81), 5: 4/4, 6: 3/3
        MfWelcheWieOft0(3) = 3 : MfWelcheWieOft1(3) = 1
        MfWelcheWieOft0(4) = 5 : MfWelcheWieOft1(4) = 4
        MfWelcheWieOft0(5) = 4 : MfWelcheWieOft1(5) = 4
        MfWelcheWieOft0(6) = 3 : MfWelcheWieOft1(6) = 3
        Assert.Equal(5, MacufixCalculateresultKlasse())
        MfWelcheWieOft1(5) = 0 : MfWelcheWieOft1(6) = 0
        Assert.Equal(6, MacufixCalculateresultKlasse())          ' nothing recognised: highest class
    End Sub

    <Fact>
    Public Sub MacuFixRunMovesTheTestClassAndEndsWithAResult()
        Labels()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "mftest" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dir & "MacuFix1b")
        For k As Integer = 1 To 6
            Using bm As New Bitmap(8, 8)
                bm.SetPixel(0, 0, Color.FromArgb(k * 20, 0, 0))
                bm.Save(dir & "MacuFix1b" & Path.DirectorySeparatorChar & "Klasse_" & Format(k, "00") & "_01.jpg", Imaging.ImageFormat.Jpeg)
            End Using
        Next
        MyDocFolder = dir
        MfusedFolder = "MacuFix1b\"
        macufix1datafolder = dir & "MacuFix1_data\"
        aesKey = System.Text.Encoding.UTF8.GetBytes("macufix-test-key-0123456789abcde")
        MfImgY = 0 : MfImgX = 0
        Dim frm As Form1 = BareForm1()
        addMacuFixControls(frm)
        getGraphicsMacuFix(frm)
        Assert.Equal(6, MfImgY)
        minimalMacufixRuns = 6
        minimalMacufixKorrekt = 3
        MacufixClickStartButton(frm)
        Assert.Equal(St(260), frm.btnStart.Text)
        Assert.Equal(6, CInt(MfErgebnis_Klassen(0)))             ' start: standard 1 + startclassDiff 5
        Dim onClick As MethodInfo = GetType(Button).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        ' Always pick the odd card: the test class steps down 6, 5, 4, 3, 2, 2 and the run ends.
        Dim karten As Integer = 0
        Do While MfCardcounter >= 0 And frm.btnStart.Text = St(260) And karten < 20
            Dim c As Integer = MfCardcounter
            For i As Integer = 0 To UBound(myMacuFixButtons)
                If MfCard_Klassen(c, i) = MfErgebnis_Klassen(c) Then
                    onClick.Invoke(myMacuFixButtons(i), {EventArgs.Empty})
                    Exit For
                End If
            Next
            karten += 1
        Loop
        Assert.Equal(6, karten)
        Assert.Equal(6, MfCardcounter)
        Assert.Equal(2, CInt(MfErgebnis_Klassen(5)))
        Assert.Equal(2, MacufixCalculateresultKlasse())
        Assert.False(frm.Timer1macufix.Enabled)
    End Sub

    <Fact>
    Public Sub PatientValuesAndNames()
        Labels()
        currentPatValues = "" & MyDeli & "" & MyDeli & "Muster, Eva" & MyDeli & "" & MyDeli & ""
        chgCurrentPatValues(1, "rechts", False)
        Assert.Equal("rechts", getCurrentPatValues(1))
        Assert.Equal("Muster, Eva", getCurrentPatValues(2))
        Assert.Equal("", getCurrentPatValues(7))
        chgCurrentPatValues(0, "%INIT%", False)
        Assert.StartsWith(St(26) & DelimDP & St(120), getCurrentPatValues(0))   ' the zero result
        Assert.Equal("Muster, Eva", getName("Muster", "Eva"))
        Assert.Equal("Muster", getName("Muster", ""))
        Dim s As StammPatDataStrk = splitName("  Muster ,Eva ", False)
        Assert.Equal("Muster", s.NachName) : Assert.Equal("Eva", s.Vorname)
        Assert.Equal("Muster, Eva", formatNameText("muster ,  eva", 3))
        Assert.Equal("Mu****, Ev*", MaskAText("Muster, Eva", 2, -1, "*"))
    End Sub

End Class
