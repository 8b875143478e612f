Imports System.Reflection

' Through the started program: the mouse on PicB1 (its handlers run as Windows Forms raises the
' events), cmdNull, the eye buttons, the EyeSwap and CopyValues menus, and the result line lblValues.
<Collection("Program")>
Public Class GridJobTests

    ' Raises a mouse event of PicB1 through the control's own On... method, so Form1's handlers run.
    Private Shared Sub Maus(frm As Form1, was As String, x As Integer, y As Integer, Optional delta As Integer = 0)
        Dim knopf As MouseButtons = If(was = "MouseWheel", MouseButtons.None, MouseButtons.Left)
        GetType(Control).GetMethod("On" & was, BindingFlags.Instance Or BindingFlags.NonPublic) _
            .Invoke(frm.PicB1, {New MouseEventArgs(knopf, 1, x, y, delta)})
    End Sub

    ' A click as the user makes it: press, release, click.
    Private Shared Sub Klick(frm As Form1, x As Integer, y As Integer)
        Maus(frm, "MouseDown", x, y)
        Maus(frm, "MouseUp", x, y)
        Maus(frm, "MouseClick", x, y)
    End Sub

    ' A new exam in the metamorphopsia mode (tab 1) with only the horizontal lines; the lock the start
    ' leaves (notChangeable) is put back by Done.
    Private Shared Function NewExam(frm As Form1) As Boolean
        Dim wasLocked As Boolean = notChangeable
        frm.myTabButton(0).PerformClick()
        frm.initPatient(False, "")
        frm.cbVert.Checked = False
        Return wasLocked
    End Function

    Private Shared Sub Done(frm As Form1, wasLocked As Boolean)
        ModLANLETRA.AvailFunct(0) = False
        frm.RA.Checked = True
        frm.cbVert.Checked = True
        frm.initPatient(False, "")
        HasChanged = False
        setnotChangeable(wasLocked, frm)
    End Sub

    ' The wheel and a click bend the line segment under the pointer (the wheel reaches PicB1 itself,
    ' as on a current system); cmdNull straightens it; a freehand loop becomes a metamorphopsia ellipse.
    <Fact>
    Public Sub MouseMarksAndBendsTheGridAndResetStraightensIt()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim wasLocked As Boolean = NewExam(frm)
                 Try
                     Dim b As Double = AFeldBreite
                     ' Wheel over segment 6 of line 4, then a click just below segment 11 of line 4.
                     Dim y4 As Integer = AmslerBezierFeldH(10, 3, 1).Y
                     Maus(frm, "MouseWheel", CInt(5.3 * b), y4, -120)
                     Assert.NotEqual(y4, AmslerBezierFeldH(5, 3, 1).Y)
                     Klick(frm, CInt(10.3 * b), y4 + CInt(b / 3))
                     Assert.True(AmslerBezierFeldH(10, 3, 1).Y > y4)
                     Assert.Equal(y4, AmslerBezierFeldH(1, 3, 1).Y)

                     frm.cmdNull.PerformClick()
                     Assert.Equal(y4, AmslerBezierFeldH(10, 3, 1).Y)
                     Assert.Equal(y4, AmslerBezierFeldH(5, 3, 1).Y)

                     ' Calibration: with the menu on, a click on the grid sets the mouse offsets; the second
                     ' menu click ends it and stores them.
                     frm.CalibrationToolStripMenuItem.PerformClick()
                     Klick(frm, 300, 310)
                     Assert.Equal(CInt(frm.PicB1.Height / 2) - 300, MouseCalibX)
                     frm.CalibrationToolStripMenuItem.PerformClick()
                     Assert.False(CalibrationMode)
                     Assert.Equal(MouseCalibX & "," & MouseCalibY, ReadFromIniFile(localinifile, "System", "MouseCalibration", "", IniRetVal.Text))

                     ' On the straight grid a freehand loop becomes a metamorphopsia ellipse.
                     Maus(frm, "MouseDown", 140, 100)
                     For w As Integer = 0 To 360 Step 20
                         Maus(frm, "MouseMove", CInt(100 + 40 * Math.Cos(w * Math.PI / 180)), CInt(100 + 25 * Math.Sin(w * Math.PI / 180)))
                     Next
                     Maus(frm, "MouseUp", 140, 100)
                     Assert.InRange(scotoma_Meta(scotomaCur_Meta, 0), 95, 105)
                     Assert.InRange(scotoma_Meta(scotomaCur_Meta, 2), 70, 90)
                     Assert.InRange(scotoma_Meta(scotomaCur_Meta, 3), 40, 60)

                     ' Dragging the ellipse moves it; no second one is drawn.
                     Dim cur As Integer = scotomaCur_Meta
                     Maus(frm, "MouseDown", 100, 100)
                     Maus(frm, "MouseMove", 130, 110)
                     Maus(frm, "MouseUp", 130, 110)
                     Assert.Equal(CInt(130 / ZoomFaktorAmsler), scotoma_Meta(cur, 0))
                     Assert.Equal(cur + 1, GetScotoma1stFree(scotoma_Meta))
                 Finally
                     MouseCalibX = 0 : MouseCalibY = 0
                     Done(frm, wasLocked)
                 End Try
             End Sub)
    End Sub

    ' The result line follows [System] CalcMethod (values behind the licence); the
    ' eye buttons keep each eye's grid, EyeSwap exchanges them, CopyValues puts a tree entry's values on
    ' the clipboard.
    <Fact>
    Public Sub ResultsPerMethodEyesSwapAndClipboard()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim wasLocked As Boolean = NewExam(frm)
                 Dim oldMethod As Integer = CalcMethod, oldSuch As String = frm.cmbSuchtext.Text
                 Dim pat As TreeNode = Nothing
                 Try
                     Dim b As Double = AFeldBreite
                     Dim y10 As Integer = AmslerBezierFeldH(10, 9, 1).Y
                     For i As Integer = 1 To 5
                         Klick(frm, CInt(10.3 * b), y10 + CInt(b / 3))
                     Next
                     CalcMethod = 0
                     ModLANLETRA.AvailFunct(0) = True
                     CalculateAmsler(frm, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, frm.TreeView1)
                     Dim wert1 As Double = GetMessWert(frm.lblValues.Text, 0)
                     Assert.True(wert1 > 0, frm.lblValues.Text)
                     CalcMethod = 2
                     CalculateAmsler(frm, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, frm.TreeView1)
                     Assert.NotEqual(wert1, GetMessWert(frm.lblValues.Text, 0))

                     ' Right eye bent; the left eye starts straight and the right comes back bent.
                     Dim bent As Integer = AmslerBezierFeldH(10, 9, 1).Y
                     frm.LA.Checked = True
                     Assert.Equal(y10, AmslerBezierFeldH(10, 9, 1).Y)
                     frm.RA.Checked = True
                     Assert.Equal(bent, AmslerBezierFeldH(10, 9, 1).Y)
                     frm.EyeSwapToolStripMenuItem.PerformClick()
                     Assert.Equal(y10, AmslerBezierFeldH(10, 9, 1).Y)
                     Assert.Equal(bent, AmslerBezierFeldHlA(10, 9, 1).Y)

                     pat = frm.TreeView1.Nodes.Add("Kopierer, Karl")
                     Dim eye As TreeNode = pat.Nodes.Add("15.12.2026").Nodes.Add(St(46) & dDelim & St(26) & DelimDP & St(97) & DelimDP & "0.123")
                     frm.cmbSuchtext.Text = "Kopierer, Karl"
                     frm.TreeView1.SelectedNode = eye
                     Clipboard.Clear()
                     frm.CopyValuesToolStripMenuItem.PerformClick()
                     Assert.Equal("Kopierer, Karl" & vbTab & "15.12.2026" & vbTab & St(46) & vbTab & "0.123", Clipboard.GetText())
                 Finally
                     If pat IsNot Nothing Then pat.Remove()
                     frm.cmbSuchtext.Text = oldSuch
                     CalcMethod = oldMethod
                     Done(frm, wasLocked)
                 End Try
             End Sub)
    End Sub

    ' The right button on the grid opens its context menu, whose items are named in words (one showed its
    ' internal name, MoveScotMark).
    <Fact>
    Public Sub GridContextMenuNamesItsItemsInWords()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic) _
                     .Invoke(frm.PicB1, {New MouseEventArgs(MouseButtons.Right, 1, 100, 100, 0)})
                 Try
                     Assert.True(frm.ContextMenuStripPicB1.Visible)
                     Assert.All(frm.ContextMenuStripPicB1.Items.OfType(Of ToolStripMenuItem)(), Sub(i) Assert.Matches("^[A-Z][a-z]+( [a-z]+)+$", i.Text))
                 Finally
                     frm.ContextMenuStripPicB1.Close()
                 End Try
             End Sub)
    End Sub

    ' Raises a key of the main window as Windows Forms does, so Form1_KeyUp runs.
    Private Shared Sub Taste(frm As Form1, k As Keys)
        GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, {New KeyEventArgs(k)})
    End Sub

    ' Ctrl+A marks the whole field, the trackbar (shown on touch screens) turns that ellipse, Delete
    ' removes it, PageDown bends the line under the pointer; inverted colours follow the eye; the click
    ' sensitivity set in frmQuickProp (Tools menu) is the value the click code reads and the key the start reads.
    <Fact>
    Public Sub KeysTrackBarInvertedColoursAndClickSensitivity()
        Dim frm = ProgramStart.Window()
        OnUi(Sub()
                 Dim wasLocked As Boolean = NewExam(frm)
                 Dim oldSens As Single = ClickSensitivity, oldSpeed As Double = getMouseSpeed(), oldPos As Point = Cursor.Position
                 Dim oldIni As String = ReadFromIniFile(localinifile, "System", "ClickSensitivity", "", IniRetVal.Text)
                 Dim back As Color = bkcol
                 Dim tb As frmTrackBar = Nothing
                 Try
                     Dim cur As Integer = scotomaCur_Meta
                     Taste(frm, Keys.Control Or Keys.A)
                     Assert.Equal(AFeldDim, scotoma_Meta(cur, 2))
                     scotoma_Meta(cur, 4) = 170
                     frm.ShowTrackBarWin()
                     tb = Application.OpenForms.OfType(Of frmTrackBar)().Single()
                     ' The window sits right of the grid's middle, where the slider turns the other way:
                     ' 170 + 30 wraps to -160.
                     Dim tbMaus = Sub(was As String) GetType(frmTrackBar).GetMethod("TrackBar1_" & was, BindingFlags.Instance Or BindingFlags.NonPublic) _
                                     .Invoke(tb, {tb.TrackBar1, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
                     tbMaus("MouseDown")
                     tb.TrackBar1.Value = -30
                     GetType(TrackBar).GetMethod("OnScroll", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tb.TrackBar1, {EventArgs.Empty})
                     tbMaus("MouseUp")
                     Assert.Equal(-160, scotoma_Meta(cur, 4))
                     Taste(frm, Keys.Delete)
                     Assert.Equal(0, scotoma_Meta(cur, 2))

                     Dim before As Point() = AmslerBezierFeldH.Cast(Of Point)().ToArray()
                     Cursor.Position = frm.PicB1.PointToScreen(New Point(frm.PicB1.Width \ 2, frm.PicB1.Height \ 2))
                     Taste(frm, Keys.PageDown)
                     Assert.False(before.SequenceEqual(AmslerBezierFeldH.Cast(Of Point)()))

                     frm.CheckBox2.Checked = True
                     Assert.True(CurrentInversStateRA)
                     frm.LA.Checked = True
                     Assert.False(frm.CheckBox2.Checked)
                     Assert.Equal(back, frm.PicB1.BackColor)
                     frm.RA.Checked = True
                     Assert.True(frm.CheckBox2.Checked)
                     Assert.NotEqual(back, frm.PicB1.BackColor)

                     frm.MnuClickSensitivityToolStripMenuItem.PerformClick()
                     Dim q As frmQuickProp = Application.OpenForms.OfType(Of frmQuickProp)().Single()
                     q.TrackBar1.Value = 40
                     q.btnOK.PerformClick()
                     Assert.Equal(0.4F, ClickSensitivity)
                     Assert.Equal("40", ReadFromIniFile(localinifile, "System", "ClickSensitivity", "", IniRetVal.Text))
                     Assert.Empty(Application.OpenForms.OfType(Of frmQuickProp)())
                 Finally
                     If tb IsNot Nothing Then tb.Dispose()
                     For Each q As frmQuickProp In Application.OpenForms.OfType(Of frmQuickProp)().ToList()
                         q.Close()
                     Next
                     ClickSensitivity = oldSens
                     setMouseSpeed(oldSpeed)
                     WriteToIniFile(localinifile, "System", "ClickSensitivity", oldIni, 3, oldIni.Length = 0, "", 0)
                     Cursor.Position = oldPos
                     InitScotomaField(frm, scotoma_Meta, -1)
                     Done(frm, wasLocked)
                 End Try
             End Sub)
    End Sub

End Class
