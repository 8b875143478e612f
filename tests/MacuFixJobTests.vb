Imports System.Reflection

' Through the started program: the MacuFix tab with its standard cards, the test run
' (btnStart, its timers, the answer buttons), the .ak1 saved and loaded back; the viewing distance shown
' while cbWatchDistance watches the sensor stand-in; the webcam menu item the code keeps disabled.
<Collection("Program")>
Public Class MacuFixJobTests
    Private Const DistFile As String = "/var/lib/lanletra-stubs/devices/distance_mm"

    Private Shared Sub Handler(frm As Form1, name As String, ParamArray args() As Object)
        GetType(Form1).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Sub

    Private Shared Function MfFiles(folder As String, muster As String) As List(Of String)
        Return GetSubFiles(folder, muster, 0, True, False).ToList()
    End Function

    ' Standard card makes the card set, the MacuFix tab shows the run's controls; btnStart starts a
    ' run, a right answer, a card left to the interval timer and a wrong answer are recorded, btnStart
    ' ends it and saves the .ak1, which loads back with the same answers.
    <Fact>
    Public Sub MacuFixTabRunSavesAnAk1ThatLoadsBack()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim oldMode As Integer = PrgMode, oldPat As String = frm.cmbPatient.Text
                 Dim oldFelder As Integer = AnzFelder
                 Dim cardDir As String = MyDocFolder & macuFolder1
                 Dim cardsBefore = MfFiles(cardDir, "*.jpg"), ak1Before = MfFiles(macufix1datafolder, "*.ak1")
                 Try
                     ' A small grid keeps the card making short (it changes every field twice).
                     AnzFelder = 10 : AFeldBreite = AFeldDim / AnzFelder : redimAmslerField(AnzFelder)
                     For klasse As Integer = 1 To 5
                         Handler(frm, "createStandardAmsler", klasse, False, True, True)
                     Next
                     HasChanged = False                        ' as the Ctrl batch of Standard card does
                     Assert.Equal(5, MfFiles(cardDir, "Klasse_*.jpg").Except(cardsBefore).Count())
                     ' The first card set of cmbFormat; the combo offers it from the next start on.
                     MfusedFolder = macuFolder1
                     getGraphicsMacuFix(frm)

                     frm.myTabButton(2).PerformClick()
                     Assert.Equal(3, PrgMode)
                     Assert.True(frm.btnStart.Visible And myMacuFixButtons(0).Visible)
                     chgCmbPatname(frm, "Fixmann, Karla")
                     frm.RA.Checked = True

                     Handler(frm, "btnStart_Click", frm.btnStart, EventArgs.Empty)
                     Assert.Equal(St(260), frm.btnStart.Text)
                     Assert.True(frm.Timer1macufix.Enabled And frm.Timer1Ablaufmacufix.Enabled)
                     Threading.Thread.Sleep(60)
                     Handler(frm, "Timer1Ablaufmacufix_Tick", frm.Timer1Ablaufmacufix, EventArgs.Empty)
                     Assert.True(MfproBarTimer.Value > 0)
                     For Each richtig As Boolean In {True, False}
                         If Not richtig Then Handler(frm, "Timer1macufix_Tick", frm.Timer1macufix, EventArgs.Empty)
                         Dim c As Integer = MfCardcounter
                         Dim i As Integer = Enumerable.Range(0, maxButtons).First(Function(b) (MfCard_Klassen(c, b) = MfErgebnis_Klassen(c)) = richtig)
                         myMacuFixButtons(i).PerformClick()
                     Next
                     Assert.Equal(3, MfCardcounter)                        ' the fourth card is on screen
                     Handler(frm, "btnStart_Click", frm.btnStart, EventArgs.Empty)
                     Assert.Equal(St(374), frm.btnStart.Text)
                     Assert.False(frm.Timer1macufix.Enabled)

                     Dim ak1 = MfFiles(macufix1datafolder, "*.ak1").Except(ak1Before).ToList()
                     Assert.Single(ak1)
                     Dim saved As String = frm.lblValues.Text
                     MfCardcounter = 0 : Array.Clear(MfErgebnisse, 0, MfErgebnisse.Length) : frm.lblValues.Text = ""
                     ' File - Open hands an .ak1 to Check2Macufix, which loads it with loadFile.
                     Assert.True(loadFile(frm, ak1(0)))
                     Assert.Equal(3, MfCardcounter)
                     Assert.Equal({CByte(MfResCor), CByte(MfResNo), CByte(MfResErr)}, MfErgebnisse.Take(3).ToArray())
                     Assert.Equal(saved, frm.lblValues.Text)
                     Assert.Equal("Fixmann, Karla", frm.cmbPatient.Text)
                 Finally
                     frm.Timer1macufix.Enabled = False : frm.Timer1Ablaufmacufix.Enabled = False
                     HasChangedMacuFix = False
                     For Each f In MfFiles(cardDir, "*.jpg").Except(cardsBefore).Concat(MfFiles(macufix1datafolder, "*.ak1").Except(ak1Before))
                         IO.File.Delete(f)
                     Next
                     AnzFelder = oldFelder : AFeldBreite = AFeldDim / AnzFelder : redimAmslerField(AnzFelder)
                     initAmslerBezier(frm, -1, -1, 0, True)
                     HasChanged = False
                     chgCmbPatname(frm, oldPat)
                     If oldMode <> PrgMode Then frm.myTabButton(oldMode - 1).PerformClick()
                 End Try
             End Sub)
    End Sub

    ' With the sensor allowed in the settings, the View menu's distance item checks cbWatchDistance;
    ' each TimerReadDist tick shows the reading against the distance the grid needs (calcDistance): the
    ' bar at half for the right distance, the status text and the colour of the values.
    <Fact>
    Public Sub DistanceDisplayFollowsTheSensor()
        Dim frm = ProgramStart.Window()
        Dim oldMm As String = IO.File.ReadAllText(DistFile)
        ' Each Timer10sec tick enables the menu item from [System] DevComPort, which the device search it starts
        ' writes: a tick before the first search has written it disables the item until the next tick.
        For i As Integer = 1 To 30
            If CBool(ReadFromIniFile(localinifile, "System", "DevComPort", "false", IniRetVal.Logisch, "", 0)) AndAlso OnUi(Function() frm.MNUDistanceToolStripMenuItem.Enabled) Then Exit For
            Threading.Thread.Sleep(1000)
        Next
        OnUi(Sub()
                 Dim oldWatch As Boolean = bWatchDistance
                 Try
                     bWatchDistance = True                 ' settings: use the distance sensor
                     Dim ziel As Double = Val(calcDistance(True))
                     Assert.True(ziel > 0)
                     If Not bDistincm Then ziel *= cm1Zoll  ' the stand-in's value is in mm
                     frm.MNUDistanceToolStripMenuItem.PerformClick()
                     Assert.True(frm.cbWatchDistance.Checked And frm.TimerReadDist.Enabled)
                     For Each t In {Tuple.Create(1.0, 50, St(127)), Tuple.Create(2.0, 100, St(128)), Tuple.Create(0.5, 25, St(129))}
                         IO.File.WriteAllText(DistFile, CStr(CInt(ziel * t.Item1 * 10)))
                         Handler(frm, "TimerReadDist_Tick", frm.TimerReadDist, EventArgs.Empty)
                         Assert.Equal(t.Item2, frm.ToolStripProgressBar1.Value)
                         Assert.Equal(t.Item3, frm.ToolStripStatusLabel1.Text)
                         Assert.Equal(If(t.Item1 = 1.0, OKBackCol, Color.Red), frm.lblValues.BackColor)
                     Next
                     Assert.True(frm.TimerReadDist.Enabled)
                     frm.MNUDistanceToolStripMenuItem.PerformClick()
                     Assert.False(frm.cbWatchDistance.Checked Or frm.TimerReadDist.Enabled)
                 Finally
                     frm.cbWatchDistance.Checked = False
                     bWatchDistance = oldWatch
                     IO.File.WriteAllText(DistFile, oldMm)
                 End Try
             End Sub)
    End Sub

    ' The webcam item stays disabled; its handler opens the (empty) Eyetracking window without a fault.
    <Fact>
    Public Sub WebcamItemStaysDisabledAndItsWindowOpens()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Assert.False(frm.WebCamToolStripMenuItem.Enabled)
                 Handler(frm, "WebCamToolStripMenuItem_Click", frm.WebCamToolStripMenuItem, EventArgs.Empty)
                 Dim cam As Form = Application.OpenForms.OfType(Of Eyetracking)().Single()
                 Assert.True(cam.Visible)
                 cam.Close()
             End Sub)
    End Sub
End Class
