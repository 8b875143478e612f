' Prints the Amsler grid pages, wires the picture box's mouse, drag and paint events to shared
' helpers, keeps the eye and inversion check boxes in step, tests points against an ellipse, and
' opens saved grids from the patient tree. PicB1_Paint rebuilds Picb1Bitmap on every repaint, and
' PrintDocument1_PrintPage prints whatever that bitmap holds on each call. Each PrintPage call
' advances Printer_AktPage and sets RA/LA, CheckBox1 and CheckBox2 for that page. It then runs one
' of the CalculateAmsler variants for the status text, and restores the check boxes and ShowIndex
' before returning. Handlers that change state first return early while kontextHilfe is True or a
' redraw is active (bRedrawActiv).
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Environment
Imports System.IO.Compression
Imports System.Runtime.InteropServices.Marshal
Imports System.Web
Imports System.Security.Permissions
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports WebCam_Capture
Imports WindowsApplication1.BasicFunc
Imports System.Threading
Imports WindowsApplication1.ModLANLETRA
Imports WindowsApplication1.clsBitmaps
Imports WindowsApplication1.ModLANLETRAToGDT
Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form



#Region "_PrintClick und Paint"

    ' Das PrintPage Ereignis wird für jede Seite aufgerufen,
    ' Solange - bis  "e.HasMorePages = False" gesetzt wird
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' With On Error GoTo plus Resume Next, a failing statement is logged and the next one
        ' still runs, so one bad draw call does not abort the page. Err.Erl reports the numeric
        ' label (10, 20, …) of the failing statement, which is why the statements carry labels.
        On Error GoTo ErrorHandler
        WriteLog("Do Form1_PrintDocument1_PrintPage: from: " + sender.ToString, 1100, 0, 0, True)

        ' Pages switch CheckBox1, CheckBox2 and RA to pick the eye and view, so the user's
        ' settings are saved here and written back after the page is drawn.
        Dim olddirektPrint As Boolean, oldMacusanalyse As Boolean
        Dim blRA As Boolean
        ' Stays False when Picb1Bitmap is Nothing, and the block after the restore then sets
        ' e.Cancel and disposes PrintDocument1; HasMorePages is never set in that case, so the job
        ' ends.
        Dim blPaintPrint As Boolean
        Dim intHalfPictureLenght As Integer
        Dim startpoint As Integer
        Dim lLine As Integer
        Dim strPatientLine As String
        Dim sFormStatus As String
        Dim LI As Integer 'Line Increment, Variable for Y-printposition
        Dim intFent As Integer
        Dim Headerline1 As String
        Dim blIndex As Boolean
        Dim intRand As Integer
        Dim MyMarginLeft As Integer
        Dim Font_Arial As String
        Dim Font_Arial_Bold As String
        Dim drawFormat As StringFormat
        Dim oldShowIndex As Boolean
        Dim Sx As Rectangle
        ' Fonts start as Nothing so the IsNot Nothing checks before disposal hold even if creating
        ' a font fails under Resume Next.
        Dim fntTitle As System.Drawing.Font = Nothing
        Dim fntText As System.Drawing.Font = Nothing
        Dim fntBold As System.Drawing.Font = Nothing

10:     olddirektPrint = Me.CheckBox2.Checked
20:     blRA = False
30:     startpoint = 0
40:     lLine = 0
50:     intFent = 0
60:     oldMacusanalyse = Me.CheckBox1.Checked
70:     Font_Arial = "Arial"
80:     Font_Arial_Bold = "Arial Bold"
        fntTitle = New System.Drawing.Font(Font_Arial, 14, FontStyle.Bold)
        fntText = New System.Drawing.Font(Font_Arial, 10)
        fntBold = New System.Drawing.Font(Font_Arial, 10, FontStyle.Bold)
90:     MyMarginLeft = 75
100:    strPatientLine = ""
110:    LI = 30
120:    drawFormat = New StringFormat

        ' Aktuelles Datum übernehmen
130:    If HasChanged Then exDate = ""
140:    If exDate = "" Then exDate = DateTime.Today

        ' Drucker Konfigurationsparameter übernehmen
160:    intRand = 0
170:    oldShowIndex = ShowIndex
180:    ShowIndex = True
190:    Sx = e.PageBounds
200:    drawFormat.LineAlignment = StringAlignment.Center

210:    sFormStatus = ""
220:    Headerline1 = ""
230:    blPaintPrint = False
240:    vFett = False
250:    hFett = False   ' Fett geschriebene Sehstörung

260:    blRA = Me.RA.Checked
270:    If EcoPrint Then
280:        olddirektPrint = Me.CheckBox2.Checked
290:        Me.CheckBox2.Checked = True
        End If

300:    Printer_AktPage += 1

310:    If Not (Picb1Bitmap Is Nothing) Then
            ' bitmap Object (= aktuelles Bild) liegt vor.
            Dim strText2Print As String, strInversLine As String, Headerline2 As String
            ' Layout example: paper width 827 with left and right margins of 100 gives intRand =
            ' 627 and a centre of CInt(100 + 313.5) = 414. MussGTInt then receives 414 − 313 = 101
            ' as the image's left edge. The image is drawn intRand wide and high, so it always
            ' fits between the margins.
            Dim ptMargin As Point
            ' Printer_AktPage is raised before this block on every call, so it counts calls. Page
            ' 1 is the right-eye grid, page 2 the left-eye grid, and pages 3 and 4 repeat them
            ' with CheckBox1 set. Under EcoPrint, CheckBox2 stays forced on, and the note line
            ' becomes St(219) when the eye's stored inversion state differs. Otherwise CheckBox2
            ' takes the stored state; each change to it runs CheckBox2_CheckedChanged and inverts
            ' the fix-button images.
            Dim r2 As Rectangle

320:        ptMargin = New Point(e.MarginBounds.Left, e.MarginBounds.Top)
330:        r2 = New Rectangle(ptMargin.X, ptMargin.Y, Picb1Bitmap.Width + 100, Picb1Bitmap.Height + 100)

350:        strInversLine = St(218)
360:        Headerline2 = ""

            ' Variablen zur Berechnung der Bildposition auf dem Papier
370:        CheckBox1.Checked = False

380:        intRand = PrintDocument1.PrinterSettings.DefaultPageSettings.PaperSize.Width _
                                - PrintDocument1.PrinterSettings.DefaultPageSettings.Margins.Left _
                                - PrintDocument1.PrinterSettings.DefaultPageSettings.Margins.Right

            ' Variable berechnen, um die Kontrolle horizontal in der Mitte zu positionieren
390:        intHalfPictureLenght = CInt(PrintDocument1.PrinterSettings.DefaultPageSettings.Margins.Left _
                    + Int(intRand) / 2)
400:        startpoint = intHalfPictureLenght

410:        intFent = MussGTInt(intHalfPictureLenght - Int(intRand / 2), 10, False)

420:        If Printer_AktPage = 1 Then
                ' Amsler RA
430:            strPatientLine = St(21)
440:            Headerline2 = St(333)
450:            Me.RA.Checked = True
460:            Me.CheckBox1.Checked = False
470:            If EcoPrint Then
480:                If CurrentInversStateRA <> Me.CheckBox2.Checked Then strInversLine = St(219)
                Else
490:                Me.CheckBox2.Checked = CurrentInversStateRA
                End If

            End If
500:        If Printer_AktPage = 2 Then
                ' Amsler LA
510:            strPatientLine = St(20)
520:            Headerline2 = St(333)
530:            Me.LA.Checked = True
540:            Me.CheckBox1.Checked = False
550:            If EcoPrint Then
560:                If CurrentInversStateLA <> Me.CheckBox2.Checked Then strInversLine = St(219)
                Else
570:                Me.CheckBox2.Checked = CurrentInversStateLA
                End If
            End If
580:        If Printer_AktPage = 3 Then
                ' Macusanalyse Ergebnisse RA
590:            strPatientLine = St(21)
600:            Headerline2 = St(3)
610:            Me.RA.Checked = True
620:            Me.CheckBox1.Checked = True
630:            If EcoPrint Then
640:                If CurrentInversStateRA <> Me.CheckBox2.Checked Then strInversLine = St(219)
                Else
650:                Me.CheckBox2.Checked = CurrentInversStateRA
                End If
            End If
660:        If Printer_AktPage = 4 Then
                ' Macusanalyse Ergebnisse LA
670:            strPatientLine = St(20)
680:            Headerline2 = St(3)
690:            Me.LA.Checked = True
700:            Me.CheckBox1.Checked = True
710:            If EcoPrint Then
720:                If CurrentInversStateLA <> Me.CheckBox2.Checked Then strInversLine = St(219)
                Else
730:                Me.CheckBox2.Checked = CurrentInversStateLA
                End If
            End If

740:        e.HasMorePages = True
750:        blIndex = True
            ' CalcMethod 0 uses CalculateAmsler_1 and 1 uses CalculateAmsler_2; any other value
            ' uses CalculateAmsler_3, which is the only one passed False as the ninth argument.
            ' The returned string is printed as the status block under the image.
            Select Case CalcMethod
                Case 0
760:                sFormStatus = CalculateAmsler_1(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, "", Me.cbHori.Checked, Me.cbVert.Checked, Me.CheckBox1.Checked, True, blIndex, Printer_AktPage, Headerline1, False)
                Case 1
770:                sFormStatus = CalculateAmsler_2(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, "", Me.cbHori.Checked, Me.cbVert.Checked, Me.CheckBox1.Checked, True, blIndex, Printer_AktPage, Headerline1, False)
                Case Else
780:                sFormStatus = CalculateAmsler_3(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, "", Me.cbHori.Checked, Me.cbVert.Checked, Me.CheckBox1.Checked, False, blIndex, Printer_AktPage, Headerline1, False)
            End Select

790:        If EcoPrint Then
800:            If GetMessWert(sFormStatus, 0) + GetMessWert(sFormStatus, 4) > 0 Then blPaintPrint = True
            Else
810:            blPaintPrint = True
            End If
820:        blPaintPrint = True

            ' Print the Pictures, Headline, Table
            Select Case Printer_AktPage
                ' Vertical layout with LI = 30 and intRand = 627: the image starts at y 90, the
                ' second header at 727, the status at 772 and the remark title at 817, or at 932
                ' when blIndex is still True after the calculation. The page number sits 100 and
                ' 150 units in from the page's right and bottom bounds.
                Case 1, 2, 3, 4
900:                If blPaintPrint Then
                        ' Print Head enter letter AMSLER in form
910:                    e.Graphics.DrawString(Left_(MyStdTitle, InStr(MyStdTitle, "®")) _
                            , fntTitle, System.Drawing.Brushes.Black _
                            , startpoint - 190, 1 + LI, drawFormat)

920:                    e.Graphics.DrawString(strPatientLine + " " + St(130) + " " + exDate, fntText _
                            , System.Drawing.Brushes.Black, startpoint - 180, 25 + LI, drawFormat)
930:                    e.Graphics.DrawString(St(24) + " " + cmbPatient.Text, fntBold, System.Drawing.Brushes.Black, MyMarginLeft, 40 + LI)
940:                    e.Graphics.DrawImage(Picb1Bitmap, intFent, 60 + LI, intRand, intRand) ' Bild plott

950:                    lLine = 70 + 1 * intRand + LI
960:                    e.Graphics.DrawString(Headerline2, fntText, System.Drawing.Brushes.Black, MyMarginLeft, lLine)

970:                    lLine += 45
980:                    e.Graphics.DrawString(sFormStatus, fntText, System.Drawing.Brushes.Black, MyMarginLeft, lLine)
990:                    lLine += 45
                        ' Legende
1000:                   If blIndex Then lLine += 115

1010:                   strText2Print = SplitText(Me.RTB1.Text, 90)

                        ' The Bemerkungstext on the next line
1020:                   e.Graphics.DrawString(St(25), fntBold, System.Drawing.Brushes.Black, MyMarginLeft, lLine)
1030:                   lLine += 15

1040:                   If strText2Print <> St(25) Then
1050:                       e.Graphics.DrawString(strInversLine, fntText, System.Drawing.Brushes.Black, MyMarginLeft, lLine)
1060:                       lLine += 15
1070:                       e.Graphics.DrawString(strText2Print, fntText, System.Drawing.Brushes.Black, MyMarginLeft, lLine)
                        Else
1080:                       e.Graphics.DrawString(strInversLine, fntText, System.Drawing.Brushes.Black, MyMarginLeft, lLine)
                        End If
                        ' Seitenzahl
1090:                   e.Graphics.DrawString(St(345) & DelimDP & Printer_AktPage, fntText _
                            , System.Drawing.Brushes.Black, Sx.Width - Sx.X - 100, Sx.Height - Sx.Y - 150)

                    End If

                ' Compact layout with only the date line at y 15, the image at y 80 and the page
                ' number. It needs Printer_AktPage to be 5 or 6 after the increment, while
                ' HasMorePages is cleared once the counter reaches 4.
                Case 5, 6
1100:               If blPaintPrint Then
1110:                   e.Graphics.DrawString(strPatientLine + " " + St(130) + DelimDP + exDate, fntText _
                          , System.Drawing.Brushes.Black, startpoint - 170, 15)
1120:                   e.Graphics.DrawImage(Picb1Bitmap, intFent, 80, intRand, intRand) ' Bild plott
1130:                   e.Graphics.DrawString(St(345) & DelimDP & Printer_AktPage, fntText _
                             , System.Drawing.Brushes.Black, Sx.Width - Sx.X - 100, Sx.Height - Sx.Y - 150)

                    End If

            End Select

1140:       If Printer_AktPage >= 4 Then e.HasMorePages = False
        End If

1150:   Me.CheckBox1.Checked = oldMacusanalyse
1160:   If olddirektPrint <> Me.CheckBox2.Checked Then
1170:       Me.CheckBox2.Checked = olddirektPrint
        End If
1180:   If blRA <> Me.RA.Checked Then
1190:       Me.RA.Checked = blRA
        End If
1200:   ShowIndex = oldShowIndex

1210:   If Not e.HasMorePages Then ScreenMousePointer(Me, MousePointer.normal)

1220:   If blPaintPrint = False Then
1230:       e.Cancel = True
1240:       PrintDocument1.Dispose()
        End If
        ' Fonts are released on every path out of the page, including the cancelled one, because
        ' this runs after the state restore and before Exit Sub.
        If fntTitle IsNot Nothing Then fntTitle.Dispose()
        If fntText IsNot Nothing Then fntText.Dispose()
        If fntBold IsNot Nothing Then fntBold.Dispose()

        Exit Sub
' Logs and resumes at the statement after the failing one, so the restore and dispose steps that
' follow still run.
ErrorHandler:
        WriteLog("Form1.PrintDocument1_PrintPage: " + Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Print button and both print menu entries share this path; in context-help mode a click only
    ''' shows help and prints nothing.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click, DruckenToolStripMenuItem.Click, DruckenToolStripMenuItem1.Click

        If kontextHilfe = True Then
            Exit Sub
        End If

        printScreen(False)

    End Sub

    ''' <summary>
    ''' Dropping onto the picture box is handled exactly like dropping onto the form.
    ''' </summary>
    Private Sub PicB1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PicB1.DragDrop
        Form1_DragDrop(sender, e)
    End Sub

    Private Sub PicB1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PicB1.DragEnter
        Form1_DragEnter(sender, e)
    End Sub

    ''' <summary>
    ''' Logs the click and the redraw flag, then ignores the click while a redraw is running so it
    ''' cannot act on a half-built grid.
    ''' </summary>
    Private Sub PicB1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseClick
        Dim testS As String = ""
        testS = "do MouseClick from: " + sender.ToString

        testS = testS & "MouseClick bRedrawActiv: " & bRedrawActiv

        WriteLog(testS, 999, 0, 0, True)

        If bRedrawActiv Then Exit Sub
        ' The form, not the picture box, is passed as the first argument.
        PicB1__MouseClick(Me, e)
    End Sub
    Private Sub PicB1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseDown
        PicB1__MouseDown(Me, sender, e)
    End Sub

    Private Sub PicB1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseMove
        PicB1__MouseMove(Me, sender, e)
    End Sub

    ''' <summary>
    ''' Right button opens the picture box menu at Control.MousePosition, which is in screen
    ''' coordinates. Every other button goes to the shared MouseUp handler.
    ''' </summary>
    Private Sub PicB1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseUp

        WriteLog("Do Form1_PicB1_MouseUp: from: " + sender.ToString, 1100, 0, 0, True)

        ' Rechtsklick öffnet das Kontextmenü
        If e.Button = MouseButtons.Right Then
            ContextMenuStripPicB1.Show(Control.MousePosition)
        Else
            PicB1__MouseUp(Me, sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Wheel turns during a redraw are dropped, like clicks, before any resizing is attempted.
    ''' </summary>
    Private Sub PicB1_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicB1.MouseWheel
        WriteLog("Do PicB1_MouseWheel, Value bRedrawActiv: " & bRedrawActiv, 1100, 0, 0, True)
        If bRedrawActiv Then Exit Sub

        ' The wheel is forwarded only when X < PicB1.Width and Y < PicB1.Height, both relative
        ' to the picture box.
        On Error GoTo ErrorHandler

        ' Amsler-Feld, Bildgröße anpassen
10:     WriteLog("Do Form1.PicB1_MouseWheel from:" + sender.ToString, 1100, 0, 0, True)

20:     If e.X < PicB1.Width And e.Y < PicB1.Height Then
30:         CtrlMouseWheel(Me, sender, e)
        End If
        Exit Sub
ErrorHandler:
        WriteLog("Form1.PicB1_MouseWheel: " + Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds the off-screen image on every paint and copies it to the screen. This bitmap is
    ''' also the one PrintPage prints.
    ''' </summary>
    Private Sub PicB1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicB1.Paint

        On Error GoTo ErrorHandler
        WriteLog("Do Form1_PicB1_Paint: from:" + sender.ToString, 1100, 0, 0, True)

        ' The old Graphics and bitmap are disposed before being replaced, so repeated paints do
        ' not pile up GDI handles.
        If mygraphics IsNot Nothing Then mygraphics.Dispose()
10:     mygraphics = Nothing
20:     mygraphics = PicB1.CreateGraphics
30:     mygraphics.SmoothingMode = SmoothMode
40:     e.Graphics.SmoothingMode = SmoothMode

        ' The new bitmap takes the picture box's size and the screen Graphics' resolution.
        ' mygraphics is then rebound to draw into the bitmap rather than the control. A zero width
        ' or height makes the Bitmap constructor throw; the error is logged, Picb1Bitmap stays
        ' Nothing and the final copy is skipped.
        If Picb1Bitmap IsNot Nothing Then Picb1Bitmap.Dispose()
50:     Picb1Bitmap = Nothing
60:     Picb1Bitmap = New Bitmap(PicB1.Width, PicB1.Height, mygraphics)
        mygraphics.Dispose()
70:     mygraphics = Graphics.FromImage(Picb1Bitmap)
80:     DrawAmsler(Me, PicB1, Me.cbHori.Checked, Me.cbVert.Checked, Me.CheckBox1.Checked, TreeView1, False)

90:     If Picb1Bitmap IsNot Nothing Then e.Graphics.DrawImage(Picb1Bitmap, 0, 0)

        Exit Sub
ErrorHandler:
        WriteLog("Form1.PicB1_Paint: " + Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next

    End Sub

    ''' <summary>
    ''' Every change of CheckBox2, including those PrintPage makes and undoes, inverts each
    ''' fix-button image once. Two changes therefore bring the images back to where they started.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        Dim i As Integer

        If kontextHilfe = True Then
            Exit Sub
        End If

        InversColor()

        i = 0
        ' With no button array there is nothing to invert. A zero-length array has UBound −1, so
        ' the loop does not run.
        If myMacuFixButtons Is Nothing Then Exit Sub
        For i = 0 To UBound(myMacuFixButtons)
            With myMacuFixButtons(i)
                ' A new Bitmap copy of the current image is inverted and assigned in place of the
                ' old one.
                myMacuFixButtons(i).BackgroundImage = invertBitmap(New Bitmap(myMacuFixButtons(i).BackgroundImage))
            End With
        Next

    End Sub

    Private Sub cmdNull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNull.Click
        If kontextHilfe = True Then
            Exit Sub
        End If

        cmdNull__Click(Me)
    End Sub


    Private Sub LA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LA.CheckedChanged
        If kontextHilfe = True Then
            Exit Sub
        End If

        LA__CheckedChanged(Me, sender, e)
    End Sub
    ''' <summary>
    ''' Remembers which eye the user picked directly, separate from programmatic changes to Checked.
    ''' </summary>
    Private Sub LA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LA.Click
        LastSelEye = Eye.Left
    End Sub
    ''' <summary>
    ''' Only the right-eye handler starts or stops the measured-time timer, using the current
    ''' CheckBox1 and RA states, before the shared eye-change logic runs.
    ''' </summary>
    Private Sub RA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RA.CheckedChanged

        If kontextHilfe = True Then
            Exit Sub
        End If

        StartStopGemessenTimer(Me, gemessenTimer, True, CheckBox1.Checked, RA.Checked)

        RA__CheckedChanged(Me, sender, e)

    End Sub

    Private Sub RA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RA.Click
        LastSelEye = Eye.Right
    End Sub

    Private Sub Test()


    End Sub

#End Region

    ''' <summary>
    ''' Uses the ellipse equation ((x−cx)/rx)² + ((y−cy)/ry)² ≤ 1, so points on the border count as
    ''' inside. Example: centre (0,0), radius (4,2) and point (2,1) give 4/16 + 1/4 = 0.5, so the
    ''' result is True. The ^ operator works in Double, so no integer division occurs. A zero radius
    ''' component yields Infinity or NaN instead of an error, and the point is reported outside.
    ''' </summary>
    Public Function isInEllipsoid(ByVal punkt As Point, ByVal center As Point, ByVal radius As Point) As Boolean
        On Error GoTo ErrorHandler

        Dim isIn As Boolean = False

        WriteLog("Do Form1_isIneEllipsoid", 1100, 0, 0, True)

10:     isIn = False

        ' Test, ob der Punkt innerhalb der Ellipse liegt: Normalgleichung der Ellipse n.A.:
20:     If ((((punkt.X - center.X) ^ 2) / radius.X ^ 2) + (((punkt.Y - center.Y) ^ 2) / radius.Y ^ 2)) <= 1 Then isIn = True

        isInEllipsoid = isIn
        Exit Function
' Logs and resumes; after a failure isIn keeps False unless the test had already set it.
ErrorHandler:
        WriteLog("Form1.isInEllipsoid: " + Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next

    End Function

#Region "ToolStripMenuItem_Click"

    ''' <summary>
    ''' Opens the tree's selected entry. A level-1 node loads that patient file, and a level-2 node
    ''' loads its parent patient file and shows the chosen grid in a new 3D window. Nodes at other
    ''' levels only toggle the wait cursor.
    ''' </summary>
    Private Sub FeldLadenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FeldLadenToolStripMenuItem.Click


        Dim strBasePatientFile As String = "" ' Patientenakte
        Dim Pos1, anz As Integer
        Dim strPasseq As String = ""
        Dim InitVec As Byte()

        ' Keeps the key reference held before loading; Finally puts it back, so a key read from a
        ' password node is used only during this load.
        InitVec = aesKey

        ' A missing selection (SelectedNode Nothing) or any load exception ends in the message box
        ' and the log, and the cursor is reset there.
        Try
            Dim strKey As String
            Dim f As Object
            Dim strTemp() As String

10:         ScreenMousePointer(Me, MousePointer.hourglass)
20:         If TreeView1.SelectedNode.Level = 1 Then
                ' selected Patient folder
30:             strBasePatientFile = MyDocFolder & TreeView1.SelectedNode.Tag
40:             anz = TreeView1.SelectedNode.Nodes.Count
50:             For Pos1 = 1 To anz
60:                 If InStr(TreeView1.SelectedNode.Nodes(Pos1 - 1).Text, "Password") > 0 Then
70:                     strPasseq = TreeView1.SelectedNode.Nodes(Pos1 - 1).Text

80:                     strKey = Mid(strPasseq, InStr(strPasseq, " = ") + 3)
                        ' Key text is whatever follows " = " in a child node whose text contains
                        ' "Password". For "Password = xyz", InStr gives 9 and Mid starts at 12,
                        ' giving "xyz". When several nodes match, the last one wins.
                        aesKey = BasicFunc.TextString2ByteArray(strKey, BasicFunc.codepg)

                    End If
                Next

90:             If Len(strBasePatientFile) > 0 Then
100:                If Not ModLANLETRA.loadFile(Me, strBasePatientFile, 0, "", "", False) Then
                        ' A failed load raises MeinEvent instead of throwing, so the following
                        ' steps still run.
                        RaiseEvent MeinEvent("Error in LoadFile")
                    End If
                End If
            End If

110:        If TreeView1.SelectedNode.Level = 2 Then
                ' selected Amsler Datei
120:            ScreenMousePointer(Me, MousePointer.hourglass)
130:            strBasePatientFile = MyDocFolder & TreeView1.SelectedNode.Parent.Tag

140:            If Len(strBasePatientFile) > 0 Then
150:                If Not ModLANLETRA.loadFile(Me, strBasePatientFile, 0, "", "", False) Then
                        RaiseEvent MeinEvent("Error in LoadFile")
                    End If
                End If

160:            strBasePatientFile = Trim(Span(TreeView1.SelectedNode.Text, dataDelim, CompareMethod.Binary, 0, False, True, 1))

170:            If strBasePatientFile = St(46) Then
                    ' The eye is chosen by comparing part of the node text, cut at dataDelim, with
                    ' St(46); any other text selects the left eye.
                    RA.Checked = True
                Else
                    ' Each branch sets a radio button's Checked and so runs that button's
                    ' CheckedChanged handler.
                    LA.Checked = True
                End If

180:            f = NewGrafik3D()
190:            strTemp = Split(TreeView1.SelectedNode.FullPath.ToString, "\")

200:            f.Text = ""
210:            If Not MaskPatName Then
220:                For Pos1 = 0 To UBound(strTemp)
230:                    f.Text &= strTemp(Pos1) & MinusDelim
                    Next
                End If
240:            If RA.Checked Then f.Text &= St(21)
250:            If LA.Checked Then f.Text &= St(20)

260:            f.Show()
            End If
270:        ScreenMousePointer(Me, MousePointer.normal)
        Catch ex As Exception
            ' The user sees a generic notice; the details, stack trace included, go only to the
            ' log.
            MsgBox_(app4eyesFontMSG, St(45), Me.MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
            WriteLog("error in Amsler.FeldLadenToolStripMenuItem: " + ex.StackTrace + ControlChars.NewLine + ex.Message, logmode, ex.HResult, Err.Erl, True)
            ScreenMousePointer(Me, MousePointer.normal)
        Finally
            aesKey = InitVec
        End Try

        ' Runs after success or failure, once aesKey is restored, so the controls show the state
        ' after loading.
        redrawControls()
    End Sub

#End Region


End Class
