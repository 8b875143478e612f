' Turns cursor position and key presses over the grid picture box into edits of the Bezier point
' arrays AmslerBezierFeldV and AmslerBezierFeldH, and sizes the main form and that picture box; it
' also holds an image cut-and-draw helper and the update check. CtrlKeyWheel converts the cursor's
' screen position into line indices through GetMouseLine, passes them to ChgAmslerFeldWerteSub and
' moves the cursor with SetCursorPos. Grid geometry is shared through module state such as
' AFeldBreite and AnzFelder. calcMainFormSize computes WorkScreenHeight and AFeldDim, which
' chgPicSize then reads.
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Drawing.Imaging

Partial Module ModLANLETRA




    ''' <summary>
    ''' Page keys change the value of the line under the cursor. Arrow keys move the cursor a whole
    ''' cell across lines, or along a line by a step of 10 times ClickSensitivity passed through
    ''' MussGTInt. Hori and verti start as offsets from the form's corner, become line indices
    ''' through GetMouseLine and are then made zero-based.
    ''' </summary>
    Public Sub CtrlKeyWheel(ByRef frm As Form1, ByVal k As Keys, ByVal MausPos As Point, ByRef e As KeyEventArgs)
        On Error GoTo ErrorHandler
10:     Dim bHandled As Boolean = False
20:     Dim sx As Integer = MausPos.X
30:     Dim sy As Integer = MausPos.Y
40:     Dim Zeile As Integer = 0
        Dim Hori As Integer
        Dim verti As Integer
50:     verti = MausPos.Y - frm.Top
60:     Hori = MausPos.X - frm.Left
70:     GetMouseLine(frm, Hori, verti)
80:     Hori = Hori - 1
        verti = verti - 1

        ' In vertical mode sx snaps to the nearest column centre: with AFeldBreite 20, frm.Left
        ' 100 and PicB1.Left 10, sx 157 gives Int((157 - 110 + 10) / 20) = 2 and sx becomes 2 * 20
        ' + 10 + 100 = 150.
        If frm.cbVert.Checked Then
110:        Zeile = Int((sx - (frm.Left + frm.PicB1.Left) + (AFeldBreite / 2)) / AFeldBreite)
120:        sx = Zeile * AFeldBreite + (AFeldBreite / 2) + frm.Left
            Select Case k
                Case kPageUp
130:                ChgAmslerFeldWerteSub(frm, -1, verti, Hori)
140:                bHandled = True
                Case kPageDown
150:                ChgAmslerFeldWerteSub(frm, +1, verti, Hori)
160:                bHandled = True
                Case kLeft
170:                bHandled = True
180:                sx = sx - AFeldBreite
                Case kRight
190:                bHandled = True
200:                sx = sx + AFeldBreite
                Case kUp
210:                bHandled = True
220:                sy = sy - MussGTInt(10 * ClickSensitivity, 1, False)
                Case kDown
230:                bHandled = True
240:                sy = sy + MussGTInt(10 * ClickSensitivity, 1, False)
            End Select
        Else
260:        Zeile = Int((sy - (frm.Top + frm.PicB1.Top)) / AFeldBreite)
280:        sy = (Zeile + 1) * AFeldBreite + (AFeldBreite / 4) + frm.Top
            ' In horizontal mode sy was snapped a quarter cell below the end of its row:
            ' AFeldBreite 20, frm.Top 50, PicB1.Top 30 and sy 127 give Int(47 / 20) = 2, and sy
            ' becomes 3 * 20 + 5 + 50 = 115.
            Select Case k
                Case kPageDown
300:                bHandled = True
310:                ChgAmslerFeldWerteSub(frm, 1, verti, Hori)
                Case kPageUp
320:                bHandled = True
330:                ChgAmslerFeldWerteSub(frm, -1, verti, Hori)
                Case kRight
340:                bHandled = True
350:                sx = sx + MussGTInt(10 * ClickSensitivity, 1, False)
                Case kLeft
360:                bHandled = True
370:                sx = sx - MussGTInt(10 * ClickSensitivity, 1, False)
                Case kUp
380:                bHandled = True
390:                sy = sy - AFeldBreite
                Case kDown
400:                bHandled = True
410:                sy = sy + AFeldBreite
            End Select
        End If
        ' Only matched keys move the cursor; SuppressKeyPress also stops the KeyPress event, and
        ' other keys reach the form untouched.
        If bHandled = True Then
500:        SetCursorPos(sx, sy)
510:        e.SuppressKeyPress = True
520:        e.Handled = True
        End If

        Exit Sub
' Err.Erl reports the numeric label of the failing statement, which is why the statements carry
' labels; Resume Next continues with the statement after it.
ErrorHandler:
        WriteLog("modLANLETRA.CtrlKeyWheel: " & Err.Description, logmode, Err.Number, Err.Erl)
        Resume Next
    End Sub

    ''' <summary>
    ''' Results come back through the ByRef parameters; the return value is only set to 0. Each
    ''' offset matches the band of half a cell around a multiple of AFeldBreite, so with AFeldBreite
    ''' 20 a Verti of 47 falls in (30, 50] and gives 2; offsets under half a cell give 1 and those
    ''' past the last band give 0.
    ''' </summary>
    Public Function GetMouseLine(ByRef frm As Form1, ByRef Hori As Integer, ByRef Verti As Integer) As Integer
        On Error GoTo ErrorHandler
        WriteLog("Do ModLANLETRA.GetMouseLine", 1100)
        Dim i As Integer = 0
        Dim HoriRel As Integer
        Dim VertiRel As Integer

        ' HoriRel comes from the vertical offset and VertiRel from the horizontal one. Vertical
        ' mode then swaps them, reducing HoriRel by one, and adds LineCalibX and LineCalibY;
        ' horizontal mode only adds LineCalibY to HoriRel and LineCalibX to VertiRel. The results
        ' also go to LastY and LastX.
        HoriRel = 0
        VertiRel = 0


10:     GetMouseLine = 0
20:     If Hori < AFeldBreite / 2 Then
            VertiRel = 1
        End If
30:     If Verti < AFeldBreite / 2 Then
            HoriRel = 1
        End If
40:     For i = 1 To AnzFelder
50:         If Verti > (AFeldBreite * i) - (AFeldBreite / 2) And Verti <= (AFeldBreite * i) + (AFeldBreite / 2) Then
60:             HoriRel = i
            End If
70:         If Hori > (AFeldBreite * i) - (AFeldBreite / 2) And Hori <= (AFeldBreite * i) + (AFeldBreite / 2) Then
80:             VertiRel = i
            End If
        Next
90:     If frm.cbVert.Checked Then
            'Auswahl Feld, Zeile & Wert bestimmen
100:        Hori = HoriRel - 1
120:        HoriRel = VertiRel + LineCalibX
130:        VertiRel = Hori + LineCalibY
        End If

140:    If frm.cbHori.Checked Then
150:        HoriRel = HoriRel - 0 + LineCalibY
160:        VertiRel = VertiRel + LineCalibX
        End If
170:    Hori = HoriRel
180:    Verti = VertiRel

190:    LastY = Hori
200:    LastX = Verti

        Exit Function
ErrorHandler:
        WriteLog("ModLANLETRA.GetMouseLine: " & Err.Description, logmode, Err.Number, Err.Erl)
        Resume Next
    End Function


    ''' <summary>
    ''' Moves one point of a grid line: x picks the segment, y the line and z the point; xy 0 edits
    ''' X and 1 edits Y, while vh 0 selects AmslerBezierFeldV and 1 selects AmslerBezierFeldH, each
    ''' only while its checkbox is ticked. Out-of-range indices or a zero change do nothing, and a
    ''' relative step of plus or minus one is doubled.
    ''' </summary>
    Public Sub ChgAmslerFeldWerte(ByRef frm As Form1, ByVal chgVal As Integer, ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal xy As Integer, ByVal vh As Integer, Optional ChgValAbsolute As Boolean = False)
        On Error GoTo ErrorHandler
        WriteLog("Do ModLANLETRA_ChgAmslerFeldWerte", 1100)
10:     If vh = 0 And (frm.cbVert.Checked = False) Then Exit Sub
20:     If vh = 1 And (frm.cbHori.Checked = False) Then Exit Sub
30:     If chgVal = 0 Then Exit Sub

40:     If x < 0 Then Exit Sub
50:     If y < 0 Then Exit Sub
60:     If z < 0 Then Exit Sub
70:     If vh = 0 Then
80:         If x > UBound(AmslerBezierFeldV, 1) Then Exit Sub
90:         If y > UBound(AmslerBezierFeldV, 2) Then Exit Sub
100:        If z > UBound(AmslerBezierFeldV, 3) Then Exit Sub
        Else
110:        If x > UBound(AmslerBezierFeldH, 1) Then Exit Sub
120:        If y > UBound(AmslerBezierFeldH, 2) Then Exit Sub
130:        If z > UBound(AmslerBezierFeldH, 3) Then Exit Sub
        End If
140:    If ChgValAbsolute = False Then
150:        If chgVal = -1 Then chgVal = -2
160:        If chgVal = 1 Then chgVal = 2
        End If
170:    If xy = 0 Then
180:        LastEditLine = y
190:        If vh = 0 Then
200:            If ChgValAbsolute Then
210:                chgVal = (AmslerBezierFeldV(x, y, z).X - ((y + 1) * AFeldBreite) - chgVal) * (-1)
                End If
220:            AmslerBezierFeldV(x, y, z).X += chgVal
230:            AmslerBezierFeldV(x, y, 0).X += chgVal / 2
240:            AmslerBezierFeldV(x, y, 3).X += chgVal / 2

250:            If x > 0 Then AmslerBezierFeldV(x - 1, y, 3).X += chgVal / 2
260:            If x < AnzFelder - 1 Then AmslerBezierFeldV(x + 1, y, 0).X += chgVal / 2
270:            AmslerBezierFeldV(x, y, 2).X = AmslerBezierFeldV(x, y, 1).X
            Else
280:            AmslerBezierFeldH(x, y, z).X += chgVal
            End If
290:        LastEdLineVValue = (AmslerBezierFeldV(x, y, z).X - ((LastEditLine + 1) * AFeldBreite))
            HasChanged = True
310:        If AutoSave Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = HasChanged
            End If
        End If
        ' LastEdLineHValue is negated, so a point above its rest line, at a smaller screen Y,
        ' gives a positive value.
        If xy = 1 Then
320:        LastEditLine = y
            ' Absolute mode turns chgVal into the step that puts the point chgVal pixels past its
            ' rest position (y + 1) * AFeldBreite: AFeldBreite 20, y 2, Y 65 and chgVal 3 give
            ' -(65 - 60 - 3) = -2, so Y ends at 63. End points 0 and 3 and the touching ends of
            ' segments x - 1 and x + 1 move by half the step, and point 2 copies point 1; the X
            ' branch does the same on AmslerBezierFeldV.
            If vh = 0 Then
330:            AmslerBezierFeldV(x, y, z).Y += chgVal
            Else
340:            If ChgValAbsolute Then
350:                chgVal = (AmslerBezierFeldH(x, y, z).Y - ((y + 1) * AFeldBreite) - chgVal) * (-1)
                End If
360:            AmslerBezierFeldH(x, y, z).Y += chgVal
370:            AmslerBezierFeldH(x, y, 0).Y += chgVal / 2
380:            AmslerBezierFeldH(x, y, 3).Y += chgVal / 2

390:            If x > 0 Then AmslerBezierFeldH(x - 1, y, 3).Y += chgVal / 2
400:            If x < AnzFelder - 1 Then AmslerBezierFeldH(x + 1, y, 0).Y += chgVal / 2
410:            AmslerBezierFeldH(x, y, 2).Y = AmslerBezierFeldH(x, y, 1).Y
            End If
450:        LastEdLineHValue = (AmslerBezierFeldH(x, y, z).Y - ((LastEditLine + 1) * AFeldBreite)) * (-1)
460:        HasChanged = True
470:        If AutoSave Then
                frm.cmdSave.Enabled = False
            Else
                frm.cmdSave.Enabled = HasChanged
            End If
        End If
480:    frm.PicB1.Refresh()
        Exit Sub
ErrorHandler:
        WriteLog("ModLANLETRA.ChgAmslerFeldWerte: " & Err.Description, logmode, Err.Number, Err.Erl)
        Resume Next
    End Sub

    ''' <summary>
    ''' Copies source_rect into destination_rect, rotated by angle degrees about that rectangle's
    ''' centre. corners 4 draws a rectangle, 0 an ellipse and other counts a polygon from
    ''' Ellipsen_Punkte, while darkness shifts brightness. Returns False if the source is Nothing, a
    ''' helper fails or anything throws.
    ''' </summary>
    Public Function PicCut(ByVal source_bitmap As Bitmap, _
    ByVal source_rect As Rectangle, ByRef destination_bitmap As Bitmap, _
    ByVal destination_rect As Rectangle, Optional ByVal corners As Integer = 4, _
    Optional ByVal angle As Integer = 0, Optional ByVal start As Integer = 0, Optional ByVal darkness As Double = 0) As Boolean
        Dim center As Point
        Try
            If IsNothing(source_bitmap) Then Return False
            ' With no destination the source is drawn onto itself; temp_bitmap captures the
            ' cut-out before any painting starts.
            If IsNothing(destination_bitmap) Then destination_bitmap = source_bitmap

            ' Adjust and zoom the rectangles.
            If Not Adjust_Rect(source_bitmap, source_rect) Then Return False
            If Not Zoom_Rect(source_rect, destination_rect) Then Return False

            ' Cut the source rectangle out of a bitmap.
            Dim temp_bitmap As New Bitmap(source_rect.Width, source_rect.Height, destination_bitmap.PixelFormat)
            Dim gr_dest As Graphics = Graphics.FromImage(temp_bitmap)
            gr_dest.DrawImage(source_bitmap, 0, 0, source_rect, GraphicsUnit.Pixel)
            gr_dest.Dispose()

            ' Draw the cut rectangle into a rectangle.
            gr_dest = Graphics.FromImage(destination_bitmap)
            gr_dest.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

            Dim cm As Imaging.ColorMatrix
            Dim ia As Imaging.ImageAttributes

            ' Make whatever changes are necessary to make the image fit; if Matrix(0,0)<>Matrix(1,1) then the picture gets stretched/shrinked
            Dim orient_matrix As New Drawing2D.Matrix
            center.X = destination_rect.Left + destination_rect.Width \ 2
            center.Y = destination_rect.Top + destination_rect.Height \ 2
            orient_matrix.RotateAt(angle, center)
            gr_dest.Transform = orient_matrix
            If CInt(corners) <> 4 Then
                Dim gp As New Drawing2D.GraphicsPath
                If corners = 0 Then
                    gp.AddEllipse(destination_rect)
                Else
                    ' Counts outside 3 to 20 make Ellipsen_Punkte return without a polygon, and
                    ' PicCut then returns False.
                    If Not Ellipsen_Punkte(destination_rect, corners, start, gp) Then Return False
                End If

                gr_dest.SetClip(gp)
                gp.Dispose()
            End If

            ia = New Imaging.ImageAttributes
            If darkness <> 0 Then


                ' Color_Matrix adds darkness to each colour channel, so 0.2 lifts red, green and
                ' blue by a fifth of full scale; a requested 0.8 becomes 0.5.
                If darkness < -0.5 Then darkness = -0.5
                If darkness > 0.5 Then darkness = 0.5
                Dim cm_arr As Single()() = New Single(0)() {}
                Color_Matrix(CSng(darkness), cm_arr)
                cm = New Imaging.ColorMatrix(cm_arr)
                ia.SetColorMatrix(cm, Imaging.ColorMatrixFlag.Default, Imaging.ColorAdjustType.Bitmap)
            End If
            If darkness = 0 Then
                gr_dest.DrawImage(temp_bitmap, destination_rect)
            Else
                gr_dest.DrawImage(temp_bitmap, destination_rect, 0, 0, temp_bitmap.Width, temp_bitmap.Height, GraphicsUnit.Pixel, ia)
            End If

            orient_matrix.Dispose()
            gr_dest.Dispose()
            temp_bitmap.Dispose()
            ia.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a closed polygon on the ellipse inscribed in rect, with the first corner at
    ''' StartWinkel degrees. Points lie on a circle of radius Width / 2 with Y scaled by Height /
    ''' Width, so rect 0,0,100,50 with 4 corners from 0 degrees gives (100,25), (50,50), (0,25),
    ''' (50,0). A zero width throws on the integer division and the function returns False.
    ''' </summary>
    Private Function Ellipsen_Punkte(ByVal rect As Rectangle, ByVal Anzahl As Integer, ByVal StartWinkel As Integer, ByRef clip As Drawing2D.GraphicsPath) As Boolean
        Try
            clip.ClearMarkers()
            If Anzahl < 3 Or Anzahl > 20 Then Return Nothing

            Dim points(Anzahl) As Point

            Dim Zaehl As Integer = -1
            Dim i As Integer
            Dim Winkel, WinkelAbstand As Double
            Dim startX, startY As Integer

            WinkelAbstand = 360 / Anzahl * Math.PI / 180
            Winkel = StartWinkel * Math.PI / 180 - WinkelAbstand
            startX = rect.Left + rect.Width \ 2
            startY = rect.Top + rect.Height \ 2

            For i = 1 To Anzahl
                Zaehl = Zaehl + 1
                Winkel = Winkel + WinkelAbstand
                points(Zaehl).X = startX + CInt(rect.Width / 2 * Math.Cos(Winkel))
                points(Zaehl).Y = startY + CInt(rect.Width / 2 * Math.Sin(Winkel)) * rect.Height \ rect.Width
            Next
            ' The extra slot repeats the first point to close the outline.
            points(Anzahl) = points(0)
            clip.AddPolygon(points)
            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.Ellipsen_Punkte: " & ex.StackTrace & vbCrLf & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Searches for a setup only when clsNetwork.IsInetAvail reports a connection and no search is
    ''' running, and with autoUpdate at most once per 30 days. A found update's notes are downloaded
    ''' to TempDir and shown, and Yes opens the download form. The search date is stored only when
    ''' nothing was found.
    ''' </summary>
    Public Sub UpdateHandling(MsgBoxO As Form)
        Try
            If Not clsNetwork.IsInetAvail() Then Exit Sub
            If UpdateInProgress Then Exit Sub
            UpdateInProgress = True
            If autoUpdate Then
                Dim s As String = ReadFromIniFile(iniFile, "System", "UpdateSearch", "01.01.1980", IniRetVal.Text)
                Dim udDate = CDate(s)
                ' A stored date 10 days ago gives 10 and returns early; a future date gives a
                ' negative difference and the search runs.
                If DateDiff(DateInterval.Day, udDate, Date.Now) >= 0 AndAlso DateDiff(DateInterval.Day, udDate, Date.Now) < 30 Then
                    UpdateInProgress = False
                    Exit Sub
                End If
            End If
            setupExe = ""
            Dim version As String = ""
            If clsUpdate.GetUpdate(setupExe, version) Then
                Dim versionPath = TempDir & "version.txt"
                versionPath = clsNetwork.DownloadFile(version, versionPath)
                If MsgBox_(mellanoFontMSG, St(214) & vbLf & vbLf & GetTextFile(versionPath), MsgBoxO, vbYesNo, " ", MessageBoxIcon.Information) = MsgBoxResult.Yes Then
                    frmDownloadFile.DownloadFileURL = setupExe
                    frmDownloadFile.Show()
                End If

                Exit Try
            End If
            If autoUpdate = False Then MsgBox_(mellanoFontMSG, St(215) & vbLf & St(216) & " " & clsUpdate.GetAssemblyVersion(), MsgBoxO, , , MessageBoxIcon.Information)
            WriteToIniFile(iniFile, "System", "UpdateSearch", Date.Now)
        Catch ex As Exception
            WriteLog("ModLANLETRA.UpdateHandling: " & ex.StackTrace & vbCrLf & ex.Message)
        End Try
        ' Placed after the Try block so the flag also clears after an exception.
        UpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Fills cm with a 5 by 5 identity matrix and puts fak in the first three columns of the last
    ''' row, so drawing through it adds fak to red, green and blue and leaves alpha unchanged.
    ''' </summary>
    Private Sub Color_Matrix(ByVal fak As Single, ByRef cm As Single()())
        Try
            ReDim cm(4)
            For i = 0 To 4
                ReDim cm(i)(4)
                cm(i)(i) = 1
            Next
            cm(4)(0) = CSng(fak)
            cm(4)(1) = CSng(fak)
            cm(4)(2) = CSng(fak)
        Catch ex As Exception
            WriteLog("ModLANLETRA.Color_Matrix: " & ex.StackTrace & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' CalcAmslerZoom runs when 90 percent of WorkScreenHeight, rounded down to hundreds, is below
    ''' AFeldDim: WorkScreenHeight 1000 gives 900, so an AFeldDim of 950 triggers it.
    ''' </summary>
    Public Sub chgPicSize(ByRef frm As Form1)
        Try
            If Int(WorkScreenHeight * 0.9 / 100) * 100 < AFeldDim Then
                CalcAmslerZoom(frm)
            End If
            frm.PicB1.Width = AFeldDim * ZoomFaktorAmsler + 1
            frm.PicB1.Height = AFeldDim * ZoomFaktorAmsler + 1

        Catch ex As Exception
            WriteLog("ModLANLETRA.chgPicSize: " & ex.StackTrace & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Places the form on the largest screen. With resize set, the rectangle saved under MainWin is
    ''' reused; a saved width or height under 200 falls back to 95 percent of the screen width or to
    ''' WorkScreenHeight plus gapH, and a top of 0 or a left below 1 centres the form. Every resize
    ''' branch sets LogoAvail, so AFeldDim is then taken again from the new height.
    ''' </summary>
    Public Sub calcMainFormSize(ByRef frm As Form1, resize As Boolean)
        On Error GoTo ErrorHandler
        Dim scaleR As Double                  ' Screen scale ratio
        Dim gapH As Integer                   ' Gap horizontal (w/o logo)
        Dim scrSizeMainWin As Rectangle
        Dim LogoAvail = False
        BiggestScreen = GetBiggestScreen(-2)
        WriteLog("ModLANLETRA.calcMainFormSize.New BiggestScreen: " & BiggestScreen, 900)
        Dim scrSizeAppArea As Rectangle
        scrSizeMainWin = GetWinSizePos("MainWin", "WinSize", "0,0,0,0")

        If resize Then
            If scrSizeMainWin.X <= 0 Or scrSizeMainWin.Y <= 0 Or
                                        scrSizeMainWin.Height = 0 Or scrSizeMainWin.Width = 0 Or
                                        scrSizeMainWin.X > Screen.AllScreens(BiggestScreen).Bounds.Width Or
                                        scrSizeMainWin.Height > Screen.AllScreens(BiggestScreen).Bounds.Height Then
                resize = True
            End If
        End If

        scrSizeAppArea.X = 0
        scrSizeAppArea.Y = 0
        scrSizeAppArea.Width = Screen.AllScreens(BiggestScreen).Bounds.Width
        scrSizeAppArea.Height = Screen.AllScreens(BiggestScreen).Bounds.Height


        If frm.PBLogoMellano.Height = 0 Then LogoAvail = True
        If LogoAvail Then
            frm.Refresh()
            frm.PicB1.Height = frm.StatusStrip1.Top - VERTRES
        End If
        gapH = frm.StatusStrip1.Height + frm.MenuStrip1.Height + frm.lblValues.Height
        ' A 1920 by 1080 largest screen gives scaleR of about 1.78, so a 1080 pixel primary height
        ' yields 1920 less gapH.
        scaleR = Screen.AllScreens(BiggestScreen).Bounds.Width / Screen.AllScreens(BiggestScreen).Bounds.Height
        WorkScreenHeight = CInt(Screen.PrimaryScreen.Bounds.Height * scaleR) - gapH
        If LogoAvail Then WorkScreenHeight = frm.Height

        AFeldDim = GetAFeldDim(frm)
        WriteLog("ModLANLETRA.calcMainFormSize.New AFeldDim: " & AFeldDim, 900)
        If resize Then
            'Width
            WriteLog("ModLANLETRA.calcMainFormSize.New Me.Height: " & frm.Height, 900)
            If scrSizeMainWin.Width < 200 Then
                frm.Width = scrSizeAppArea.Width * 0.95
                LogoAvail = True
            Else
                frm.Width = scrSizeMainWin.Width
                LogoAvail = True
            End If
            WriteLog("ModLANLETRA.calcMainFormSize.New Me.Width: " & frm.Width, 900)

            'Height 
            If scrSizeMainWin.Height < 200 Then
                frm.Height = WorkScreenHeight + gapH
                LogoAvail = True
            Else
                frm.Height = scrSizeMainWin.Height
                LogoAvail = True
            End If
            'Top
            If scrSizeMainWin.Top = 0 Then
                frm.Top = (scrSizeAppArea.Height - frm.Height) / 2
            Else
                frm.Top = scrSizeMainWin.Top
                LogoAvail = True
            End If
            WriteLog("ModLANLETRA.calcMainFormSize.New Me.Top: " & frm.Top, 900)
            'Left
            If scrSizeMainWin.Left < 1 Then
                frm.Left = (scrSizeAppArea.Width - frm.Width) / 2
            Else
                frm.Left = scrSizeMainWin.Left
            End If

        End If
        If LogoAvail Then


            AFeldDim = GetAFeldDim(frm)
            WriteLog("ModLANLETRA.calcMainFormSize.New AFeldDim: " & AFeldDim, 900)

        End If
        MyAFeldDim = AFeldDim
        Exit Sub
' Clearing the saved rectangle lets the remaining checks see zero sizes and fall back to the
' computed defaults.
ErrorHandler:
        WriteLog("ModLANLETRA.calcMainFormSize: " & Err.Description, logmode, Err.Number)
        scrSizeMainWin.X = 0
        scrSizeMainWin.Y = 0
        scrSizeMainWin.Width = 0
        scrSizeMainWin.Height = 0
        Resume Next
    End Sub

    ''' <summary>
    ''' The result is the form height less the bars, the picture box top and the logo term: a height
    ''' of 1000 with bars of 22 and 24, a top of 30 and a logo term of 80 leaves 844.
    ''' </summary>
    Public Function GetAFeldDim(frm As Form1) As Integer
        Dim gapV As Integer
        gapV = frm.StatusStrip1.Height + frm.MenuStrip1.Height + frm.PicB1.Top +
                    MussGTInt(frm.PBLogoMellano.Height, 80)
        Return frm.Height - gapV
    End Function

End Module
