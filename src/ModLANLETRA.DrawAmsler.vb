' Draws an Amsler grid from stored Bezier control points onto the shared surface mygraphics, then
' recalculates and shows the result values. DrawAmsler clears the surface and draws the focus
' point and one horizontal and one vertical curve per cell through DrawBezierCurve, or plain
' straight lines while a scotoma is being traced and moved. It then overlays the scotoma ellipses
' from either scotoma or scotoma_Meta, the traced outline, the calibration markers and a
' watermark, and finally calls CalculateAmsler. CalculateAmsler picks one of three calculation
' routines by CalcMethod, writes the text into the label and stores the values per eye. State
' shared through module variables includes the pens, the PointP buffer, ZoomFaktorAmsler and the
' redraw flag bRedrawActiv. Every routine logs errors with its numeric line labels and mostly
' resumes at the next statement.
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Drawing.Text
Imports System.Math

Partial Module ModLANLETRA

    ''' <summary>
    ''' Zeichnet die Amsler's
    ''' </summary>
    ''' <param name="frm">Parameter-Objekt</param>
    ''' <param name="Pic">Grafik-Fenster</param>
    ''' <param name="tv">Das Treeview</param>
    Public Sub DrawAmsler(ByRef frm As Form1, ByVal Pic As PictureBox, Form1_cbHori_Checked As Boolean, Form1_cbVert_Checked As Boolean, Form1_CheckBox1_Checked As Boolean, ByRef tv As TreeView, Optional ByVal RefreshPic As Boolean = False)
        ' Any runtime error jumps to ErrorHandler; the numeric labels on the lines below are what
        ' Erl reports there, so the log shows the step that failed.
        On Error GoTo ErrorHandler
        '1. Variablen definieren
        WriteLog("Do ModLANLETRA.DrawAmsler", 2000, 0, 0, True)
        ' The flag stays set while drawing and is cleared at the early exit below and at the
        ' normal end.
        bRedrawActiv = True

        Dim j0 As Integer = 0   'Laufvariable
        Dim myLength As Single = 0 'Längen des Fokuspunkts 1 bis 600 in Pixel Wird umgerechnet in MaxDiopt und MaxArcMin
        Dim i0 As Integer   'Laufvariable
        Dim i As Integer = 0   'Laufvariable
        Dim j As Integer   'Laufvariable
        Dim myPen As Pen
        Dim myPenFat As Pen
        Dim myP0 As Point  'Punkte der Linien
        Dim myP1 As Point
        Dim X1 As Single
        Dim Y1 As Single
        Dim LineLen As Single  ' Liniendistanz
        Dim x2 As Single
        Dim y2 As Single
        Dim errNr As Integer
        Dim Faktor As Integer
        Dim ZoomDrawVert As Integer
        Dim ZoomDrawHori As Integer
        Dim mythick As Single
        j = 0
        Faktor = 0
        ZoomDrawHori = 0
        ZoomDrawVert = 0
        errNr = 0
        Y1 = 0
        X1 = 0
        x2 = 0
        y2 = 0
        ' PointP is a shared four-point buffer (indices 0 to 3), allocated once and overwritten
        ' for every curve.
        If PointP Is Nothing Then ReDim PointP(3)
        LineLen = 0
        '2. Checks und Initialisierungen
        mythick = normThickness
        i0 = 0

        ' The X of the first control point of field (1,1) is used as the width of one cell, and
        ' zero means the grid has not been laid out. If that width times AnzFelder is more than
        ' AnzFelder/2 pixels away from AFeldDim, the size is recomputed. Example: AnzFelder 20,
        ' AFeldDim 400, X 21 gives 420 > 410, so AFeldBreite becomes 21.5, AFeldDim becomes 430
        ' and the zoom is recalculated.
        If AmslerBezierFeldH(1, 1, 0).X <> 0 Then
            If AmslerBezierFeldH(1, 1, 0).X * AnzFelder > AFeldDim + AnzFelder / 2 Or AmslerBezierFeldH(1, 1, 0).X * AnzFelder < AFeldDim - AnzFelder / 2 Then
                AFeldBreite = AmslerBezierFeldH(1, 1, 0).X + 0.5 'Feldgröße in Double
                AFeldDim = CInt(AFeldBreite * AnzFelder) 'Feldgroesse im Modus 2 in Integer (Pixel)
                CalcAmslerZoom(frm)
            End If
        Else
            ' Nothing has been drawn yet, so the previous picture stays on screen.
            bRedrawActiv = False
            WriteLog("ModLANLETRA.DrawAmsler: AmslerBezierFeldH(1,1,0).x = 0 ", logmode, 0, 0, True)
            Exit Sub
        End If
        ' Columns of both scotoma arrays as used below: 0 and 1 centre X/Y, 2 width, 3 height, 4
        ' rotation in degrees, all in unzoomed pixels.
        For i0 = 0 To scotomaMax - 1
100:
            If scotoma(i0, 2) < 1 Then scotoma(i0, 2) = 1  'jede Breite min 1, damit darunter gezeichnet werden kann
110:
            If scotoma(i0, 3) < 1 Then scotoma(i0, 3) = 1  'jede Höhe   min 1, damit drunter gezeichnet werden kann
120:
            If scotoma_Meta(i0, 2) < 1 Then scotoma_Meta(i0, 2) = 1
130:
            If scotoma_Meta(i0, 3) < 1 Then scotoma_Meta(i0, 3) = 1
        Next

        '3. Zeichnung vorbereiten
140:
        ' The pens are rebuilt with the current colour and thickness, and the old ones are
        ' disposed first to free their GDI handles.
        If myBezPen IsNot Nothing Then myBezPen.Dispose()
        myBezPen = New Pen(focol, mythick)
150:
        myBezPen.Width = mythick
160:
        If myBezPenFat IsNot Nothing Then myBezPenFat.Dispose()
        myBezPenFat = New Pen(focol, SelLineThick)
170:
        myPen = New Pen(focol, 1)  'Zeichenstift eindicken
180:
        mygraphics.Clear(bkcol)  'Zeichenfläche löschen
190:
        mygraphics.SmoothingMode = SmoothMode  'Weichzeichnen erlauben
200:
        ' The grid is square: one edge is AFeldDim times the zoom, e.g. 400 * 1.5 = 600 pixels.
        ZoomDrawVert = CInt(AFeldDim * ZoomFaktorAmsler)
        ZoomDrawHori = ZoomDrawVert
210:
        mygraphics.DrawRectangle(myPen, 0, 0, ZoomDrawHori, ZoomDrawVert)
220:
        X1 = CSng(AmslerBezierFeldH(1, 1, 0).X * AnzFelder * ZoomFaktorAmsler / 2)
222:
        ' The grid centre serves as both X and Y of the focus point because the grid is square.
        X1 = CSng(AFeldDim / 2 * ZoomFaktorAmsler)
225:
        If disableFocusPoint = False Then
            ' Draws 21 concentric circles with diameters of 0 to 10 unzoomed pixels in steps of
            ' 0.5. After the loop myLength holds the largest diameter (10 * zoom), which the
            ' calibration marker reuses; with the focus point disabled it stays 0.
            For j0 = 0 To 100 Step 5
230:
                myLength = CSng(j0 / 10 * ZoomFaktorAmsler)
240:
                mygraphics.DrawEllipse(myPen, X1 - myLength / 2, X1 - myLength / 2, myLength, myLength) 'Zeichnen Fokuspunkt
            Next
        End If
        Faktor = 1
250:
        ' One cell's spacing in zoomed pixels, rounded to roundFact decimals, e.g. 400 / 20 * 1 *
        ' 1.5 = 30.
        LineLen = CSng(Round(AFeldDim / AnzFelder * Faktor * ZoomFaktorAmsler, roundFact))  ' Liniendistanz

        ' The straight-line fallback is taken only when bDrawScotom and bMoveScotom are both set
        ' and keepMetaDraw is not.
        If bDrawScotom = False Or bMoveScotom = False Or keepMetaDraw Then
            'Neuzeichnung wenn kein Scotom am Definieren ist oder Scotom nicht verschoben wird oder meta Refresh
            For i = 0 To AnzFelder - 1  'Zeilenindex
                ' Each element (j, i, 0..3) holds start point, two control points and end point in
                ' the order DrawBezier expects; row i and column j give one horizontal and one
                ' vertical segment per cell.
                For j = 0 To AnzFelder - 1 'Spalteindex
260:
                    mythick = normThickness
270:
                    ' SelHori and LastEditLineH are 1-based, hence the -1. Either a highlighted
                    ' selection or the last edited line, while horizontal lines are shown, gets
                    ' SelLineThick.
                    If i = SelHori - 1 Then
280:
                        If hFett Then mythick = SelLineThick
                    End If
                    If LastEditLineH > 0 Then
                        If Form1_cbHori_Checked Then
290:
                            If i = LastEditLineH - 1 Then
300:
                                mythick = SelLineThick
                            End If
                        End If
                    End If

400:
                    ' Zoomed coordinates are rounded to whole pixels by CInt, which rounds halves
                    ' to the even number.
                    PointP(0).X = CInt(AmslerBezierFeldH(j, i, 0).X * ZoomFaktorAmsler)
410:
                    PointP(0).Y = CInt(AmslerBezierFeldH(j, i, 0).Y * ZoomFaktorAmsler)
420:
                    PointP(1).X = CInt(AmslerBezierFeldH(j, i, 1).X * ZoomFaktorAmsler)
430:
                    PointP(1).Y = CInt(AmslerBezierFeldH(j, i, 1).Y * ZoomFaktorAmsler)
440:
                    PointP(2).X = CInt(AmslerBezierFeldH(j, i, 2).X * ZoomFaktorAmsler)
450:
                    PointP(2).Y = CInt(AmslerBezierFeldH(j, i, 2).Y * ZoomFaktorAmsler)
460:
                    PointP(3).X = CInt(AmslerBezierFeldH(j, i, 3).X * ZoomFaktorAmsler)
470:
                    PointP(3).Y = CInt(AmslerBezierFeldH(j, i, 3).Y * ZoomFaktorAmsler)
480:                ' zeichnet die Amsler's
                    ' DrawBezierCurve only tells normal from non-normal thickness, so any mythick
                    ' other than normThickness draws with the fat pen.
                    If Form1_cbHori_Checked Then DrawBezierCurve(mygraphics, PointP, 7, mythick)

500:
                    mythick = normThickness
510:
                    If i = SelVert - 1 Then
520:
                        If vFett Then mythick = SelLineThick
                    End If
530:
                    If LastEditLineV > 0 Then
540:
                        If Form1_cbVert_Checked Then
550:
                            If i = LastEditLineV - 1 Then
560:
                                mythick = SelLineThick
                            End If
                        End If
                    End If
600:
                    PointP(0).X = CInt(AmslerBezierFeldV(j, i, 0).X * ZoomFaktorAmsler)
610:
                    PointP(0).Y = CInt(AmslerBezierFeldV(j, i, 0).Y * ZoomFaktorAmsler)
620:
                    PointP(1).X = CInt(AmslerBezierFeldV(j, i, 1).X * ZoomFaktorAmsler)
630:
                    PointP(1).Y = CInt(AmslerBezierFeldV(j, i, 1).Y * ZoomFaktorAmsler)
640:
                    PointP(2).X = CInt(AmslerBezierFeldV(j, i, 2).X * ZoomFaktorAmsler)
650:
                    PointP(2).Y = CInt(AmslerBezierFeldV(j, i, 2).Y * ZoomFaktorAmsler)
660:
                    PointP(3).X = CInt(AmslerBezierFeldV(j, i, 3).X * ZoomFaktorAmsler)
670:
                    PointP(3).Y = CInt(AmslerBezierFeldV(j, i, 3).Y * ZoomFaktorAmsler)
680:                ' zeichnet die Amsler's
                    If Form1_cbVert_Checked Then
690:
                        DrawBezierCurve(mygraphics, PointP, 7, mythick)
                    End If
                    ' Setting Abbruch ends both loops after the current cell, leaving a partly
                    ' drawn grid.
                    If Abbruch Then Exit For
                Next
                If Abbruch Then Exit For
            Next

        Else
700:
            ' Fast path: AnzFelder lines per direction at multiples of the cell width; the same X1
            ' is used as the X of the vertical line and the Y of the horizontal one. Example: j0 =
            ' 3, AFeldBreite 20, zoom 1.5 gives 90.
            For j0 = 1 To AnzFelder 'AnzFelder in Vert und Hori
710:            'Grid neu zeichnen
                X1 = CSng(j0 * AFeldBreite * ZoomFaktorAmsler)
720:
                Y1 = CSng(AFeldDim * ZoomFaktorAmsler)
730:
                mygraphics.DrawLine(myPen, X1, CInt(1), X1, Y1)   'Vertikal zeichnen
740:
                mygraphics.DrawLine(myPen, CInt(1), X1, Y1, X1)   'Horizont zeichnen
            Next
        End If
750:
        ' The brush uses the background colour, so filling an ellipse blanks the grid lines under
        ' it.
        Dim myBrush As New SolidBrush(bkcol)

        ' Patient scotomas are drawn when the parameter flag is set and nothing is being traced;
        ' otherwise the meta set is drawn further down, and only when both line directions are
        ' shown.
        If Form1_CheckBox1_Checked And bDrawScotom = False Then
            For i0 = 0 To scotomaMax - 1
                ' Entries whose width + height is 4 or less count as empty; after the clamp above,
                ' an unused entry has at least 1 + 1 = 2.
                If scotoma(i0, 2) + scotoma(i0, 3) > 4 Then  'solange Element nicht leer
780:
                    ' The bounding box's top-left is the centre minus half the size, zoomed and
                    ' truncated. Example: centre (200,150), size 40x20, zoom 1.5 gives X1 =
                    ' Int(180 * 1.5) = 270 and Y1 = Int(140 * 1.5) = 210.
                    X1 = CSng(Int((scotoma(i0, 0) - scotoma(i0, 2) / 2) * ZoomFaktorAmsler)) 'Verschiebung auf links oben ohne Dimensionen
790:
                    Y1 = CSng(Int((scotoma(i0, 1) - scotoma(i0, 3) / 2) * ZoomFaktorAmsler))
                    myPen.Dispose()
800:
                    ' The currently selected scotoma is outlined with a 2-pixel pen and all others
                    ' with 1 pixel; the previous pen is disposed before the new one is assigned.
                    If i0 = scotomaCur Then
810:
                        myPen = New Pen(focol, 2)
                    Else
820:
                        myPen = New Pen(focol, 1)
                    End If
830:
                    x2 = CSng(scotoma(i0, 2) * ZoomFaktorAmsler)  'Breite
840:
                    y2 = CSng(scotoma(i0, 3) * ZoomFaktorAmsler)  'Höhe
850:
                    If x2 > 1 Or y2 > 1 Then 'Groesse kleiner 1 unzulässig
860:
                        ' The transform is reset so that rotations of earlier ellipses do not add
                        ' up. Then, with Append, it moves the centre to the origin, rotates by
                        ' column 4 and moves back, so the ellipse turns about its own centre.
                        mygraphics.ResetTransform()
870:
                        mygraphics.TranslateTransform(CSng(-scotoma(i0, 0) * ZoomFaktorAmsler), CSng(-scotoma(i0, 1) * ZoomFaktorAmsler), Drawing2D.MatrixOrder.Append) 'in Rotationszentrum übertragen
880:
                        mygraphics.RotateTransform(scotoma(i0, 4) + 0, Drawing2D.MatrixOrder.Append) 'rotieren
890:
                        mygraphics.TranslateTransform(CSng(scotoma(i0, 0) * ZoomFaktorAmsler), CSng(scotoma(i0, 1) * ZoomFaktorAmsler), Drawing2D.MatrixOrder.Append) 'zurücktransferieren
900:
                        mygraphics.DrawEllipse(myPen, X1, Y1, x2, y2)
910:
                        If frm.CheckBox1.Checked Then
920:
                            ' The fill uses the zoomed size truncated to Integer and paints over
                            ' the inner part of the outline just drawn.
                            mygraphics.FillEllipse(myBrush, New Rectangle(CInt(X1), CInt(Y1), CInt(scotoma(i0, 2) * ZoomFaktorAmsler), CInt(scotoma(i0, 3) * ZoomFaktorAmsler)))
                        End If
                    End If
                End If
            Next
        End If
        If Form1_CheckBox1_Checked = False And bDrawScotom = False Then
            If frm.cbHori.Checked And frm.cbVert.Checked Then
                For i0 = 0 To scotomaMax - 1
                    If scotoma_Meta(i0, 2) + scotoma_Meta(i0, 3) > 4 Then  'solange Element nicht leer
1000:
                        X1 = CSng(Int((scotoma_Meta(i0, 0) - scotoma_Meta(i0, 2) / 2) * ZoomFaktorAmsler)) 'Verschiebung auf links oben ohne Dimensionen
1010:
                        Y1 = CSng(Int((scotoma_Meta(i0, 1) - scotoma_Meta(i0, 3) / 2) * ZoomFaktorAmsler))
                        myPen.Dispose()
                        If i0 = scotomaCur_Meta Then
1020:
                            myPen = New Pen(focol, 2)
                        Else
1030:
                            myPen = New Pen(focol, 1)
                        End If
1040:
                        x2 = CSng(scotoma_Meta(i0, 2) * ZoomFaktorAmsler)  'Breite
1050:
                        y2 = CSng(scotoma_Meta(i0, 3) * ZoomFaktorAmsler)  'Höhe
                        If x2 > 1 Or y2 > 1 Then 'Groesse kleiner 1 unzulässig
1060:
                            mygraphics.ResetTransform()
1070:
                            mygraphics.TranslateTransform(CSng(-scotoma_Meta(i0, 0) * ZoomFaktorAmsler), CSng(-scotoma_Meta(i0, 1) * ZoomFaktorAmsler), Drawing2D.MatrixOrder.Append) 'in Rotationszentrum übertragen
1080:
                            mygraphics.RotateTransform(scotoma_Meta(i0, 4) + 0, Drawing2D.MatrixOrder.Append) 'rotieren
1090:
                            mygraphics.TranslateTransform(CSng(scotoma_Meta(i0, 0) * ZoomFaktorAmsler), CSng(scotoma_Meta(i0, 1) * ZoomFaktorAmsler), Drawing2D.MatrixOrder.Append) 'zurücktransferieren
1100:
                            mygraphics.DrawEllipse(myPen, X1, Y1, x2, y2)
                            If frm.CheckBox1.Checked Then
1110:
                                mygraphics.FillEllipse(myBrush, New Rectangle(CInt(X1), CInt(Y1), CInt(scotoma_Meta(i0, 2) * ZoomFaktorAmsler), CInt(scotoma_Meta(i0, 3) * ZoomFaktorAmsler)))
                            End If
                        End If
                    End If

                Next
            End If
        End If
        ' Later drawing (traced outline, calibration, watermark) must not inherit the last
        ' ellipse's rotation.
        mygraphics.ResetTransform()


        ' While tracing, consecutive points of scotmanuell are joined, so n points give n-1
        ' segments; with fewer than two points nothing is drawn.
        If bDrawScotom Then
            myPen.Dispose()
1200:
            myPen = New Pen(bkcol, 2)
1210:
            myPenFat = New Pen(focol, 2)
1220:
            mygraphics.ResetTransform()
            For j0 = 1 To iDrawScotomCount - 1
1230:
                myP0.X = CInt(scotmanuell(j0 - 1).X * ZoomFaktorAmsler)
1240:
                myP0.Y = CInt(scotmanuell(j0 - 1).Y * ZoomFaktorAmsler)
1250:
                myP1.X = CInt(scotmanuell(j0).X * ZoomFaktorAmsler)
1260:
                myP1.Y = CInt(scotmanuell(j0).Y * ZoomFaktorAmsler)
                mygraphics.DrawLine(myPenFat, myP0, myP1)

            Next
            myPenFat.Dispose()

        End If

        ' The reference marker uses CalibReferenzPunkt.X for both coordinates and the focus-circle
        ' diameter left in myLength, centred on that value. The second marker is drawn only when
        ' both coordinates of CalibP2 are positive, with its top-left at CalibP2.
        If CalibrationMode = True Then
1280:
            mygraphics.SmoothingMode = SmoothMode  'Weichzeichnen erlauben
            Dim help As Integer
1290:
            help = CInt(Int(CalibReferenzPunkt.X - myLength / 2))
1300:
            mygraphics.DrawEllipse(CalibPen, help, help, myLength, myLength) 'Zeichnen Fokuspunkt
1310:
            mygraphics.FillEllipse(CalibBrush, help, help, myLength, myLength)
1320:
            If CalibP2.X > 0 And CalibP2.Y > 0 Then
1330:
                mygraphics.DrawEllipse(CalibPen, CalibP2.X, CalibP2.Y, CalibPointD, CalibPointD) 'Zeichnen Fokuspunkt
1340:
                mygraphics.FillEllipse(CalibBrush, CalibP2.X, CalibP2.Y, CalibPointD, CalibPointD)
            End If
        End If

        ' If St(328) has fewer than 20 characters, a fixed repeated text replaces it. The font
        ' then shrinks from 40 in steps of 2 until the measured width plus 20 fits the picture, or
        ' size 8 is reached, so at most 16 steps.
        If AvailFunct(0) = False Then       'wenn Free-Version

1400:
            Dim rec As New Rectangle(25, CInt(frm.PicB1.Height / 4), frm.PicB1.Width - 25, frm.PicB1.Height)
1410:
            Dim ff As Integer = 40
1420:
            Dim myfont As New System.Drawing.Font("Century Gothic", ff)
1430:
            If St(328).Length < 20 Then St(328) = "TESTVERSION" & vbNewLine & "TESTVERSION" & vbNewLine & "TESTVERSION" & vbNewLine & "TESTVERSION" & vbNewLine & "TESTVERSION" & vbNewLine
1440:
            Dim sz As Size = TextRenderer.MeasureText(St(328), myfont)
1450:
            Do Until sz.Width + 20 <= frm.PicB1.Width Or ff <= 8
1460:
                ff -= 2
                myfont.Dispose()
1470:
                myfont = New Font("Century Gothic", ff)
1480:
                sz = TextRenderer.MeasureText(St(328), myfont)
            Loop
            ' Using disposes the last font; each font replaced inside the loop was disposed there.
            Using myfont
1500:
                TextRenderer.DrawText(mygraphics, St(328), myfont, rec, Color.LightGray)
            End Using
        End If
        myBrush.Dispose()
        myPen.Dispose()
        '7. letzte Einstellungen
1600:
        ' Eye code: 0 none, 1 left, 2 right; if both boxes are checked, left wins because it is
        ' assigned last.
        Dim WelchesAuge As Integer = 0
1610:
        If frm.RA.Checked Then WelchesAuge = 2
1620:
        If frm.LA.Checked Then WelchesAuge = 1

        'bei der Erstbelegung Files Malen kann Calculate einen GDI Fehler auslösen (Out of Memory)
        'Check bei Free Version: In Funktion ist Abfrage ob Free Version, erst dann Berechnung
1630:
        ' Runs on every redraw with onlyCalculation and calcAll off, so the value label is
        ' refreshed each time.
        CalculateAmsler(frm, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, tv, False, False, WelchesAuge)
1640:
        If RefreshPic Then Pic.Refresh()
1650:
        bRedrawActiv = False
        Exit Sub

' Error 91 (object not set) also logs the loaded file and the current row and column. Error 9
' (index out of range) with arrays smaller than AnzFelder shrinks AnzFelder to the array size and
' leaves the sub, so the next redraw stays within bounds. Other errors resume at the next
' statement unless Abbruch is set, in which case the sub ends.
ErrorHandler:
        errNr = Err.Number
        WriteLog("modLANLETRA.DrawAmsler: " & Err.Description, logmode, Err.Number, Erl, True)
        If errNr = 91 Then WriteLog(" Datei: " & LastLoadFiNa & vbNewLine & " zeile: " & i & " spalte: " & j, logmode, 0, 0, True)
        If Abbruch = False Then
            If errNr = 9 Then
                If UBound(AmslerBezierFeldH) + 1 < AnzFelder Then
                    WriteLog("Error in AnzFelder > Ubound(Field): " & AnzFelder & " > " & UBound(AmslerBezierFeldH), 0, 0, 0, True)
                    AnzFelder = UBound(AmslerBezierFeldH) + 1
                    Exit Sub
                End If
            End If
            Resume Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while a scotoma is traced or moved. In program modes 1 and 2 the chosen routine
    ''' returns the label text and fills k by reference, and k becomes the label's Tag. Mode 3 shows
    ''' a class result instead. Finally k is stored for the selected eye and the tree node is
    ''' relabelled.
    ''' </summary>
    Public Sub CalculateAmsler(ByRef frm As Form1, ByRef AmslerBezierFeldH(,,) As Point, ByRef AmslerBezierFeldV(,,) As Point, ByVal scotoma(,) As Integer, ByVal scotomaMeta(,) As Integer, TV As TreeView, Optional ByVal onlyCalculation As Boolean = False, Optional ByVal calcAll As Boolean = False, Optional WelchesAuge As Integer = 0)
        On Error GoTo ErrorHandler
10:
        If bDrawScotom Or bMoveScotom Then Exit Sub
20:
        WriteLog("Do CalculateAmsler (prepare)", 1100, 0, 0, True)
        Dim i As Integer
        Dim mystr As String
        Dim myFaktor As Double = 0
        Dim tmp As Double = 0
        Dim tmp2 As Double = 0
        Dim tmp3 As Double = 0
        Dim tmp4 As Double = 0
        Dim tmp5 As Double = 0
        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim myValue As Double = 0
        Dim ja As Integer
        Dim rkf As String = ""
        Dim users As Double = 0
        Dim gp As Integer = 0
        Dim az1 As Integer
        Dim az2 As Integer
        Dim steps As Integer = 1
        Dim ss As String = ""
        Dim bx1 As Double
        Dim by1 As Double
        Dim br1 As Double
        Dim nr As Integer
        Dim k As String = ""
        '5. Amslerfeld berechnen und ausgeben
90:
        If PrgMode = 1 Or PrgMode = 2 Then
            Select Case CalcMethod
                Case 0
100:
                    frm.lblValues.Text = CalculateAmsler_1(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotomaMeta, rkf, frm.cbHori.Checked, frm.cbVert.Checked, frm.CheckBox1.Checked, onlyCalculation, calcAll, WelchesAuge, k, False)
110:
                    frm.lblValues.Tag = k

                Case 1
                    Dim metaRA As Boolean = False
120:
                    ' metaRA is set only when the meta marker of the given eye is "+"; with eye
                    ' code 0 it stays False.
                    If WelchesAuge = 2 And MetaMarkRA = "+" Then metaRA = True
130:
                    If WelchesAuge = 1 And MetaMarkLA = "+" Then metaRA = True
140:
                    frm.lblValues.Text = CalculateAmsler_2(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotomaMeta, rkf, frm.cbHori.Checked, frm.cbVert.Checked, metaRA, onlyCalculation, calcAll, WelchesAuge, k, False)
150:
                    frm.lblValues.Tag = k
                Case Else

160:
                    frm.lblValues.Text = CalculateAmsler_3(AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotomaMeta, rkf, frm.cbHori.Checked, frm.cbVert.Checked, False, onlyCalculation, calcAll, WelchesAuge, k, False)
170:
                    frm.lblValues.Tag = k
            End Select
        End If

172:
        If PrgMode = 3 Then
174:
            frm.lblValues.Text = St(413) & DelimDP & CStr(MacufixCalculateresultKlasse())
        End If
180:
        If frm.cbWatchDistance.Checked = False Then frm.lblValues.BackColor = frm.BackColor

        ' Without function 0, the part of the label that GetPartStr selects for St(97) up to "|"
        ' is replaced by a zero value, so no measured number is shown.
        If AvailFunct(0) = False Then
190:
            Dim str As String = GetPartStr(frm.lblValues.Text, St(97), "|", True, False, False, False, 1L, False, False, False)
200:
            frm.lblValues.Text = Replace(frm.lblValues.Text, str, ": " & "0" & deciDelim & "000 ")
        End If
210:
        If onlyCalculation = False Then frm.lblValues.Refresh()
        ' Eye code 0 takes the eye from the LA checkbox (index 0 left, 1 otherwise). Codes 1 and 2
        ' map to the same indices via WelchesAuge - 1.
        If WelchesAuge = 0 Then
            If frm.LA.Checked = True Then
230:
                chgCurrentPatValues(0, k, False)
            Else
240:
                chgCurrentPatValues(1, k, False)
            End If
250:
            ' Only a selected level-2 node whose text contains the St(46) or St(47) prefix is
            ' relabelled, with the stored value of index 1 or 0 respectively.
            If IsNothing(TV.SelectedNode) = False Then
260:
                If TV.SelectedNode.Level = 2 Then
270:
                    If InStr(TV.SelectedNode.Text, St(46) & dDelim) > 0 Then
280:
                        TV.SelectedNode.Text = St(46) & dDelim & getCurrentPatValues(1)
                    End If
290:
                    If InStr(TV.SelectedNode.Text, St(47) & dDelim) > 0 Then
300:
                        TV.SelectedNode.Text = St(47) & dDelim & getCurrentPatValues(0)
                    End If

                End If
            End If
        Else
400:
            chgCurrentPatValues(WelchesAuge - 1, k, False)
        End If
410:
        ' Index 2 holds the patient combo text and is written on every call, whatever the eye.
        chgCurrentPatValues(2, frm.cmbPatient.Text, False)
        Exit Sub

ErrorHandler:
        ' After logging, execution continues with the next statement, so a failed step can leave
        ' the label partly updated.
        WriteLog("modLANLETRA.CalculateAmsler: " & Err.Description, logmode, Err.Number, Erl, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Zeichnet die Beziererkurven
    ''' </summary>
    ''' <param name="mygr">Grafik-Objekt</param>
    ''' <param name="P">Punkte</param>
    ''' <param name="Steps">Anzahl Schritte</param>
    ''' <param name="thickness">Punktdicke</param>
    Public Sub DrawBezierCurve(ByVal mygr As Graphics, ByVal P() As Point, ByVal Steps As Integer, Optional ByVal thickness As Single = 0.5)
        ' Copies the four points into a local array and draws one cubic Bezier. The pens are
        ' rebuilt with the current colour before the Nothing check, so they are renewed even when
        ' nothing is drawn. The normal pen is used only when thickness equals normThickness
        ' exactly; any other value draws at SelLineThick.
        On Error GoTo ErrorHandler
10:     Dim BezierP(3) As Point
20:     Dim BezierSteps(3) As Single
        If myBezPen IsNot Nothing Then myBezPen.Dispose()
30:     myBezPen = New Pen(focol, thickness)
        If myBezPenFat IsNot Nothing Then myBezPenFat.Dispose()
40:     myBezPenFat = New Pen(focol, SelLineThick)
45:     If P Is Nothing Then Exit Sub

50:     BezierP(0).X = P(0).X
60:     BezierP(0).Y = P(0).Y

70:     BezierP(1).X = P(1).X
80:     BezierP(1).Y = P(1).Y

90:     BezierP(2).X = P(2).X
100:    BezierP(2).Y = P(2).Y

110:    BezierP(3).X = P(3).X
120:    BezierP(3).Y = P(3).Y
130:    mygr.SmoothingMode = SmoothMode
        ' A curve of four equal points (a grid not yet laid out) draws nothing, and Mono's cairo aborts on it.
        If BezierP(0) = BezierP(1) AndAlso BezierP(1) = BezierP(2) AndAlso BezierP(2) = BezierP(3) Then Exit Sub

140:    If thickness = normThickness Then
150:        mygr.DrawBezier(myBezPen, BezierP(0), BezierP(1), BezierP(2), BezierP(3))
        Else
160:        mygr.DrawBezier(myBezPenFat, BezierP(0), BezierP(1), BezierP(2), BezierP(3))
        End If
        Exit Sub

ErrorHandler:
        WriteLog("modLANLETRA.DrawBezierCurve: " & Err.Description, logmode, Err.Number, Erl, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Ändert die Feldwerte
    ''' </summary>
    ''' <param name="frm">Parameter-Objekt</param>
    ''' <param name="add">Faktor</param>
    ''' <param name="v">Vertikale Position, Abstand 0</param>
    ''' <param name="h">Horizontale Position abzüglich 1</param>
    Public Sub ChgAmslerFeldWerteSub(ByRef frm As Form1, add As Integer, v As Integer, h As Integer)
        ' Forwards one wheel step to ChgAmslerFeldWerte with h made 0-based: once with flags 1,1,1
        ' for horizontal lines and once with 1,0,0 for vertical lines. Each call needs its
        ' checkbox, except in calibration mode, where both are always made. v - 0 and v + 0 pass v
        ' unchanged.
        On Error GoTo ErrorHandler
        WriteLog("ModLANLETRA.ChgAmslerFeldWerteSub from PicB1_MouseWheel, add=" & add, 999, 0, 0, True)
10:     If Not CalibrationMode Then
20:         If frm.cbHori.Checked = True Then
30:             ChgAmslerFeldWerte(frm, add, v - 0, h - 1, 1, 1, 1, False)
            End If
40:         If frm.cbVert.Checked = True Then
50:             ChgAmslerFeldWerte(frm, add, v + 0, h - 1, 1, 0, 0, False)
            End If
        Else
60:         ChgAmslerFeldWerte(frm, add, v - 0, h - 1, 1, 1, 1, False)
70:         ChgAmslerFeldWerte(frm, add, v + 0, h - 1, 1, 0, 0, False)
        End If
        Exit Sub

ErrorHandler:
        WriteLog("modLANLETRA.ChgAmslerFeldWerteSub: " & Err.Description, logmode, Err.Number, Erl, True)
        Resume Next
    End Sub

End Module
