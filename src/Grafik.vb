' Reads the module-level GrafikInformation lines and draws them as a time chart with two vertical
' scales: the RA/LA Meta values (and, when ShowGesIndex is False, their parts 1 to 3) against the
' left scale, and the RA/LA Scotom values against the right scale. The constructor runs
' SetLanguage, which sets menu texts and creates the fonts, then calcGrafik, which fills xDatum,
' the value arrays, maxX and the trend coefficients, then drawGrafik. PB1_Paint later points
' myGraphics at a fresh off-screen bitmap, calls drawGrafik again and copies the bitmap to the
' screen. The menu click handlers only change Checked states and call PB1.Refresh, so drawGrafik
' reads those states on every repaint. The file also holds color helpers (brightness, HSV/RGB
' conversion, packed-integer to Color).
Imports System.Drawing.Drawing2D

Public Class Grafik
    ''' <summary>
    ''' When False, DrawShadowLine and DrawShadowRect draw nothing, so lines and the legend box
    ''' appear without their grey offset copies.
    ''' </summary>
    Public bShadow = True
    Public Const pi As Double = 3.1415926
    ''' <summary>
    ''' Running maxima filled by calcGrafik. They start at 0.0, so negative values never raise them,
    ''' and they are not reset between calls.
    ''' </summary>
    Public maxYscotom As Double = 0.0
    Public maxXscotom As Double = 0.0
    Public maxYmeta As Double = 0.0
    Public maxXmeta As Double = 0.0
    ''' <summary>
    ''' maxX is the last index shared by xDatum and every value array once calcGrafik has run;
    ''' drawGrafik loops 0 to maxX and reads xDatum(maxX).
    ''' </summary>
    Public maxY As Integer = 1
    Public maxX As Integer = 1

    ''' <summary>
    ''' Distinct date strings in the order they first appear in GrafikInformation, not sorted; the
    ''' same index addresses each value array.
    ''' </summary>
    Public xDatum As String()
    ''' <summary>
    ''' One value per xDatum entry. The ...1, ...2 and ...3 arrays are only allocated when
    ''' ShowGesIndex is False, and every read of them sits behind the same test.
    ''' </summary>
    Public RAScotom(), RAMeta(), RAMeta1(), RAMeta2(), RAMeta3() As Double
    Public LAScotom(), LAMeta(), LAMeta1(), LAMeta2(), LAMeta3() As Double
    ''' <summary>
    ''' Each holds the three LinearRegression outputs: index 0 is multiplied by x and index 1 is
    ''' added when drawGrafik places a trend point; index 2 holds regR.
    ''' </summary>
    Public TrendMRA(), TrendMLA(), TrendSRA(), TrendSLA() As Double
    ''' <summary>
    ''' Drawing target for drawGrafik: a PB1 surface in calcGrafik, then a Graphics over Picb1Bitmap
    ''' once PB1_Paint has run.
    ''' </summary>
    Dim myGraphics As Graphics
    Dim bkcol As System.Drawing.Color = Color.White
    Dim focol As System.Drawing.Color = Color.Black
    Dim focol2 As System.Drawing.Color = Color.DarkBlue
    Dim focol3 As System.Drawing.Color = Color.DarkRed
    Dim ColRASc As System.Drawing.Color = System.Drawing.Color.Orange
    Dim ColLASc As System.Drawing.Color = System.Drawing.Color.IndianRed
    Dim ColRAMe As System.Drawing.Color = System.Drawing.Color.Blue
    Dim ColLAMe As System.Drawing.Color = System.Drawing.Color.Green
    ''' <summary>
    ''' RGB() leaves the top byte at zero, so IntegerToColor swaps in alpha 128. For example,
    ''' RGB(170, 170, 170) gives the bytes 170, 170, 170, 0, which become a half-transparent grey.
    ''' The greys get lighter from 1 to 5.
    ''' </summary>
    Dim ColGrey1 As System.Drawing.Color = IntegerToColor(RGB(170, 170, 170), 128)
    Dim ColGrey2 As System.Drawing.Color = IntegerToColor(RGB(187, 187, 187), 128)
    Dim ColGrey3 As System.Drawing.Color = IntegerToColor(RGB(204, 204, 204), 128)
    Dim ColGrey4 As System.Drawing.Color = IntegerToColor(RGB(221, 221, 221), 128)
    Dim ColGrey5 As System.Drawing.Color = IntegerToColor(RGB(238, 238, 238), 128)
    ''' <summary>
    ''' One-pixel pens built from the greys. DrawShadowLine uses pen n for the copy offset by n
    ''' pixels, so the shadow fades as it moves away from the line.
    ''' </summary>
    Dim myPenShadow1 = New Pen(ColGrey1, 1)
    Dim myPenShadow2 = New Pen(ColGrey2, 1)
    Dim myPenShadow3 = New Pen(ColGrey3, 1)
    Dim myPenShadow4 = New Pen(ColGrey4, 1)
    Dim myPenShadow5 = New Pen(ColGrey5, 1)
    ''' <summary>
    ''' Off-screen buffer that PB1_Paint recreates at PB1's size on every paint and then disposes on
    ''' the next one.
    ''' </summary>
    Public Picb1Bitmap As Bitmap
    Public ZeiSatz As Font
    Public ZeiSatzItalic As Font
    Public ZeiSatzBold As Font
    Public ZeiSatzItalicBold As Font
    Dim objBrush As New SolidBrush(Color.Black)
    Dim objBrushBlue As New SolidBrush(Color.Blue)
    Dim objBrushRed As New SolidBrush(Color.Red)
    Dim string_format As New StringFormat
    ''' <summary>
    ''' Point markers drawn at each data point: EndScS at the Scotom series, EndMeS at the Meta
    ''' series, and EndMeSd/EndMeSe/EndMeSa at parts 1, 2 and 3 of the Meta series.
    ''' </summary>
    Dim EndScS As String = "x"
    Dim EndMeS As String = "+"
    Dim EndMeSd As String = St(210)
    Dim EndMeSe As String = St(211)
    Dim EndMeSa As String = St(212)
    Public GrafikTitle As String
    Protected m_pen As System.Drawing.Pen
    Protected m_timer As System.Windows.Forms.Timer
    Private max3Dplanes As Integer = 8
    Protected m_vertices(8) As Point3D_my
    Protected m_faces(6, 4) As Integer
    Protected m_angleX As Integer
    Protected m_angleY As Integer
    Protected m_angleZ As Integer
    ''' <summary>
    ''' True from PB1_MouseDown until PB1_MouseUp; PB1_MouseMove reads StartMouseX/StartMouseY only
    ''' while it is set.
    ''' </summary>
    Dim MausklickYes As Boolean = False
    Dim StartMouseX As Integer = 0
    Dim StartMouseY As Integer = 0
    Dim CalibrateXYZ As Integer = 100
    Protected p0 As Point3D_my
    Dim bezLine() As Point
    ''' <summary>
    ''' ByRef outputs of LinearRegression. calcGrafik reuses them for all four series and copies
    ''' them into the Trend arrays right after each call, so their final values belong to LAScotom.
    ''' </summary>
    Dim regA As Double = 0.0
    Dim regB As Double = 0.0
    Dim regR As Double = 0.0
    Dim xAchsenAbstand As Integer = 2

    Public Sub New()
        InitializeComponent()
        ' Setup order matters: SetLanguage creates the fonts and sets the Checked states that
        ' drawGrafik reads, and calcGrafik must fill xDatum, maxX and the arrays before drawGrafik
        ' indexes them.
        Me.Opacity = ModLANLETRA.WinOpacity
        SetLanguage()
        p0 = New Point3D_my(2, 2, 2)
        calcGrafik()
        drawGrafik()
        Exit Sub
err_:
        WriteLog("Grafik_new " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds a default "top,left,width,height" string for a window at 90% of the screen, centred.
    ''' For a 1920x1080 screen: top Int((1080-972)/2)=54, left Int((1920-1728)/2)=96, giving
    ''' "54,96,1728,972". It uses the same field order, section and key that Grafik_FormClosing
    ''' writes.
    ''' </summary>
    Private Sub Grafik_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sizeStr As String = ""
        sizeStr = Int((ScreenSize(Me).Y - ScreenSize(Me).Y * 0.9) / 2) & ","
        sizeStr = sizeStr & Int((ScreenSize(Me).X - ScreenSize(Me).X * 0.9) / 2) & ","
        sizeStr = sizeStr & Int(ScreenSize(Me).X * 0.9) & ","
        sizeStr = sizeStr & Int(ScreenSize(Me).Y * 0.9)
        SetWinSizePos(Me, "Grafik", "WinSize", sizeStr, False)
    End Sub

    ''' <summary>
    ''' Sets the form direction and fonts, fills menu texts from the St table and creates the four
    ''' chart fonts. Any error jumps to the empty handler, so every step after the failing one is
    ''' skipped, including font creation.
    ''' </summary>
    Private Sub SetLanguage()
        On Error GoTo Err_
        Me.Text = St(95)
        Dim appControl As Control
        ' Both branches set the help navigator and font on every top-level control; they differ
        ' only in the RightToLeft value and the SetMenuStripItem flag.
        If right2left Then
            Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
            For Each appControl In Controls
                hp.SetHelpNavigator(appControl, HelpNavigator.Topic)
                appControl.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                appControl.Font = app4eyesFont
            Next appControl
            SetMenuStripItem(Me.MenuStrip1, True)
        Else
            Me.RightToLeft = System.Windows.Forms.RightToLeft.No
            For Each appControl In Controls
                hp.SetHelpNavigator(appControl, HelpNavigator.Topic)
                appControl.RightToLeft = System.Windows.Forms.RightToLeft.No
                appControl.Font = app4eyesFont
            Next appControl
            SetMenuStripItem(Me.MenuStrip1, False)
        End If
        Me.MenuStrip1.Font = app4eyesFont

        ' In right-to-left mode the St parts are joined in the reverse order, so each menu text
        ' reads correctly in that direction.
        If right2left Then
            Me.RAMeToolStripMenuItem.Text = "  " & St(46) & " " & St(43)
            Me.LAMeToolStripMenuItem.Text = "  " & St(47) & " " & St(43)
            Me.RAScToolStripMenuItem.Text = "  " & St(46) & " " & St(44)
            Me.LAScToolStripMenuItem.Text = "  " & St(47) & " " & St(44)
            Me.MeToolStripMenuItem.Text = St(47) & " " & St(46) & "+" & St(43)
            Me.ScToolStripMenuItem.Text = St(47) & " " & St(46) & "+" & St(44)
            Me.MeTrendToolStripMenuItem.Text = St(171) & " " & St(43)
            Me.ScTrendToolStripMenuItem.Text = St(171) & " " & St(44)
        Else
            Me.RAMeToolStripMenuItem.Text = "  " & St(43) & " " & St(46)
            Me.LAMeToolStripMenuItem.Text = "  " & St(43) & " " & St(47)
            Me.RAScToolStripMenuItem.Text = "  " & St(44) & " " & St(46)
            Me.LAScToolStripMenuItem.Text = "  " & St(44) & " " & St(47)
            Me.MeToolStripMenuItem.Text = St(43) & " " & St(46) & "+" & St(47)
            Me.ScToolStripMenuItem.Text = St(44) & " " & St(46) & "+" & St(47)
            Me.MeTrendToolStripMenuItem.Text = St(43) & " " & St(171)
            Me.ScTrendToolStripMenuItem.Text = St(44) & " " & St(171)
        End If
        Me.PrintToolStripMenuItem.Text = St(60)
        Me.CloseToolStripMenuItem.Text = St(157)
        Me.FileToolStripMenuItem.Text = St(91)

        ' All four series and both group items start checked. This matches the rule in the click
        ' handlers that a group item is checked exactly when both of its children are.
        Me.RAMeToolStripMenuItem.Checked = True
        Me.LAMeToolStripMenuItem.Checked = True
        Me.RAScToolStripMenuItem.Checked = True
        Me.LAScToolStripMenuItem.Checked = True
        Me.MeToolStripMenuItem.Checked = True
        Me.ScToolStripMenuItem.Checked = True

        Me.AnzeigeToolStripMenuItem.Text = St(170)
        ' These fonts are used by every DrawRotatedText call in drawGrafik and are released in
        ' Grafik_Disposed.
        ZeiSatz = New Font("Arial", 9, FontStyle.Regular)
        ZeiSatzItalic = New Font("Arial", 9, FontStyle.Italic)
        ZeiSatzBold = New Font("Arial", 9, FontStyle.Bold)
        ZeiSatzItalicBold = New Font("Arial", 9, FontStyle.Regular)
        ' Disabled items cannot be clicked, so their click handlers cannot change whether
        ' drawGrafik draws the trend lines.
        Me.MeTrendToolStripMenuItem.Enabled = False
        Me.ScTrendToolStripMenuItem.Enabled = False
        Exit Sub
Err_:
    End Sub

    ''' <summary>
    ''' Releases the GDI objects the form holds. Each error is logged and Resume Next moves on, so a
    ''' failing Dispose (for example on a field that is Nothing) does not stop the ones after it.
    ''' </summary>
    Private Sub Grafik_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        On Error GoTo Err_
        string_format.Dispose()
        objBrushRed.Dispose()
        objBrushBlue.Dispose()
        objBrush.Dispose()
        m_pen.Dispose()
        ZeiSatzItalicBold.Dispose()
        ZeiSatzItalic.Dispose()
        ZeiSatzBold.Dispose()
        ZeiSatz.Dispose()
        Picb1Bitmap.Dispose()
        Exit Sub
Err_:
        WriteLog("Grafik_disposed " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Fits PB1 to the client area below the menu strip.
    ''' </summary>
    Private Sub Grafik_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo Err_
        PB1.Width = Me.Width - winPadding - 1
        PB1.Height = Me.Height - winPadding - MenuStrip1.Height - 30

        PB1.Top = 2
        ' This second Top assignment overrides the one before it, so PB1 starts directly under
        ' MenuStrip1.
        PB1.Top = MenuStrip1.Height
        PB1.Left = 2
        ' Refresh paints synchronously through PB1_Paint, which rebuilds the bitmap at the new
        ' size; it is skipped before the form is shown.
        If Me.Visible Then
            PB1.Refresh()
        End If
        Exit Sub
Err_:
        WriteLog("Grafik_resize " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns the GrafikInformation text lines into per-date arrays. First pass: collect distinct
    ''' dates. Second pass: read the Meta and Scotom values of each line into the slot of its date.
    ''' Then it computes the maxima and fits a linear regression per series. Errors are logged and
    ''' execution resumes at the next statement.
    ''' </summary>
    Private Sub calcGrafik()
        On Error GoTo Err_
        ' Without input, xDatum stays Nothing and drawGrafik returns at its own Nothing check.
        If IsNothing(GrafikInformation) Then Exit Sub
        Dim i As Integer = 0 'Counter
        Dim j As Integer = 0 'Counter
        Dim ParaTeilen() As String
        Dim NewDate As Boolean
        Dim boStr As String
        Dim X As Integer
        Dim Y As Integer
        Dim XScotom As Integer
        Dim YScotom As Integer
        boStr = ""
        X = 0
        Y = 0
        XScotom = 0
        YScotom = 0
        Dim maxXstr As String = 0
        NewDate = False
        PB1.BackColor = Color.Black
        ' xDatum keeps one empty slot at its end as the write position. Each new date fills that
        ' slot and grows the array by one, so the spare slot is trimmed after the loop.
        ReDim xDatum(0)
        myGraphics = PB1.CreateGraphics()
        ' Element 0 of GrafikInformation becomes the window caption.
        Me.Text = GrafikInformation(0)
        ' i runs from 6, so elements 0 to 4 are never scanned for dates. Each line is split on
        ' MyDeli, and field 1 is taken as its date string.
        For i = 6 To UBound(GrafikInformation) + 1
            ParaTeilen = Split(GrafikInformation(i - 1), MyDeli)
            NewDate = False
            For j = 0 To UBound(xDatum)
                ' NewDate becomes True when the date is already stored, and only then is it not
                ' appended. For example, lines dated A, B, A give xDatum = A, B plus the spare
                ' slot.
                If xDatum(j) = ParaTeilen(1) Then
                    NewDate = True
                End If
            Next
            If Not NewDate Then
                xDatum(UBound(xDatum)) = ParaTeilen(1)
                ReDim Preserve xDatum(UBound(xDatum) + 1)
            End If
        Next
        ' With dates A and B the array is A, B, "" (UBound 2), so maxXstr becomes 1 and every
        ' value array is sized 0 to 1.
        maxXstr = UBound(xDatum) - 1
        ReDim Preserve xDatum(CInt(maxXstr))
        ReDim RAMeta(CInt(maxXstr))
        ReDim LAMeta(CInt(maxXstr))
        ReDim RAScotom(CInt(maxXstr))
        ReDim LAScotom(CInt(maxXstr))
        ' Part arrays are allocated only in this mode; the parsing, maxima and drawing code all
        ' repeat the same ShowGesIndex test before touching them.
        If ShowGesIndex = False Then
            ReDim RAMeta1(CInt(maxXstr))
            ReDim RAMeta2(CInt(maxXstr))
            ReDim RAMeta3(CInt(maxXstr))
            ReDim LAMeta1(CInt(maxXstr))
            ReDim LAMeta2(CInt(maxXstr))
            ReDim LAMeta3(CInt(maxXstr))
        End If
        ' Second pass over all lines, from element 0. Only lines that contain St(26) and start
        ' with St(47) (LA arrays) or St(46) (RA arrays) are read.
        For i = 1 To UBound(GrafikInformation) + 1
            j = InStr(GrafikInformation(i - 1), St(26))
            If j > 0 Then
                If BasicFunc.Left_(GrafikInformation(i - 1), Len(St(47))) = St(47) Then
                    ' j points past the St(26) marker, one separator character and the St(120)
                    ' label. Val_ parses the Meta value from the text starting there.
                    j = InStr(GrafikInformation(i - 1), St(26)) + St(26).Length + 1 + St(120).Length
                    X = 0
                    ' Finds the index of the first xDatum entry that appears anywhere in the line.
                    ' The X < maxXstr bound stops at the last index, so a line matching no date
                    ' writes into the last slot. With xDatum = A, B and a line containing B, X
                    ' ends at 1.
                    Do While InStr(GrafikInformation(i - 1), xDatum(X)) = 0 And X < maxXstr
                        X += 1
                    Loop
                    LAMeta(X) = Val_(Mid(GrafikInformation(i - 1), j), True, True, False)
                    If ShowGesIndex = False Then
                        ' Fields 1 to 3 of the line split on dDelim hold the three Meta parts
                        ' stored at the same date index.
                        ParaTeilen = Split(GrafikInformation(i - 1), dDelim)
                        LAMeta1(X) = Val_(ParaTeilen(1), True, True, False)
                        LAMeta2(X) = Val_(ParaTeilen(2), True, True, False)
                        LAMeta3(X) = Val_(ParaTeilen(3), True, True, False)
                    End If
                    ' The Scotom value starts after the next St(121) found from the Meta position.
                    ' If St(121) is missing, InStr returns 0 and j falls back to St(121).Length,
                    ' near the start of the line.
                    j = InStr(j, GrafikInformation(i - 1), St(121)) + St(121).Length
                    Y = 0
                    ' This repeats the same date search as X on the same line, so it lands on the
                    ' same index.
                    Do While InStr(GrafikInformation(i - 1), xDatum(Y)) = 0 And Y < maxXstr
                        Y += 1
                    Loop
                    LAScotom(Y) = Val_(Mid(GrafikInformation(i - 1), j), True, True, False)
                End If
                ' This mirrors the LA branch for lines starting with St(46), writing into the RA
                ' arrays.
                If BasicFunc.Left_(GrafikInformation(i - 1), Len(St(46))) = St(46) Then
                    j = InStr(GrafikInformation(i - 1), St(26)) + St(26).Length + 1 + St(120).Length
                    XScotom = 0
                    Do While InStr(GrafikInformation(i - 1), xDatum(XScotom)) = 0 And XScotom < maxXstr
                        XScotom += 1
                    Loop
                    RAMeta(XScotom) = Val_(Mid(GrafikInformation(i - 1), j), True, True, False)
                    If ShowGesIndex = False Then
                        ParaTeilen = Split(GrafikInformation(i - 1), dDelim)
                        RAMeta1(XScotom) = Val_(ParaTeilen(1), True, True, False)
                        RAMeta2(XScotom) = Val_(ParaTeilen(2), True, True, False)
                        RAMeta3(XScotom) = Val_(ParaTeilen(3), True, True, False)
                    End If
                    j = InStr(j, GrafikInformation(i - 1), St(121)) + St(121).Length
                    YScotom = 0
                    Do While InStr(GrafikInformation(i - 1), xDatum(YScotom)) = 0 And YScotom < maxXstr
                        YScotom += 1
                    Loop
                    RAScotom(YScotom) = Val_(Mid(GrafikInformation(i - 1), j), True, True, False)
                End If
            End If
        Next i
        ' The Meta maximum covers the parts only when they exist; the Scotom maximum is kept
        ' separately. Both only ever grow from their previous values.
        For i = 0 To maxXstr
            If maxYmeta < RAMeta(i) Then maxYmeta = RAMeta(i)
            If maxYmeta < LAMeta(i) Then maxYmeta = LAMeta(i)
            If ShowGesIndex = False Then
                If maxYmeta < RAMeta1(i) Then maxYmeta = RAMeta1(i)
                If maxYmeta < LAMeta1(i) Then maxYmeta = LAMeta1(i)
                If maxYmeta < RAMeta2(i) Then maxYmeta = RAMeta2(i)
                If maxYmeta < LAMeta2(i) Then maxYmeta = LAMeta2(i)
                If maxYmeta < RAMeta3(i) Then maxYmeta = RAMeta3(i)
                If maxYmeta < LAMeta3(i) Then maxYmeta = LAMeta3(i)
            End If
            If maxYscotom < RAScotom(i) Then maxYscotom = RAScotom(i)
            If maxYscotom < LAScotom(i) Then maxYscotom = LAScotom(i)
        Next
        ' CInt rounds to the nearest integer; the larger of the two maxima wins.
        maxY = CInt(maxYmeta)
        If maxY < maxYscotom Then maxY = CInt(maxYscotom)
        ' All four arrays were sized from maxXstr, so maxX equals the last date index.
        maxX = UBound(RAMeta)
        If maxX < UBound(LAMeta) Then maxX = UBound(LAMeta)
        If maxX < UBound(RAScotom) Then maxX = UBound(RAScotom)
        If maxX < UBound(LAScotom) Then maxX = UBound(LAScotom)
        ReDim TrendMRA(2)
        ReDim TrendMLA(2)
        ReDim TrendSRA(2)
        ReDim TrendSLA(2)
        ' X values for the regression are whole-day offsets from the first stored date, so every
        ' xDatum entry must convert with CDate. Dates on days 1, 3 and 10 give 0, 2 and 9; a date
        ' earlier than the first stored one gives a negative offset.
        Dim XDat(UBound(xDatum)) As Double
        For i = 0 To UBound(xDatum)
            XDat(i) = DateDiff(DateInterval.Day, CDate(xDatum(0)), CDate(xDatum(i)))
        Next i
        ' Each call overwrites regA, regB and regR, which are copied out at once before the next
        ' series is fitted.
        LinearRegression(XDat, RAMeta, regA, regB, regR)
        TrendMRA(0) = regA
        TrendMRA(1) = regB
        TrendMRA(2) = regR

        LinearRegression(XDat, LAMeta, regA, regB, regR)
        TrendMLA(0) = regA
        TrendMLA(1) = regB
        TrendMLA(2) = regR

        LinearRegression(XDat, RAScotom, regA, regB, regR)
        TrendSRA(0) = regA
        TrendSRA(1) = regB
        TrendSRA(2) = regR

        LinearRegression(XDat, LAScotom, regA, regB, regR)
        TrendSLA(0) = regA
        TrendSLA(1) = regB
        TrendSLA(2) = regR
        Exit Sub
Err_:
        WriteLog("Grafik.calcGrafik " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Draws the whole chart onto myGraphics, in this order: layout sizes, choice of time unit,
    ''' point positions, frame and grid with axis labels, series lines and markers, legend, then
    ''' trend lines. Pens are created and disposed in each call; fonts, brushes and string_format
    ''' are shared fields. Errors are logged and execution resumes at the next statement.
    ''' </summary>
    Private Sub drawGrafik()
        Dim points, pointe, pointL As Point
        On Error GoTo Err_
        ' Returns when calcGrafik has not filled xDatum.
        If IsNothing(xDatum) Then Exit Sub
        Dim DtYear, DtMonth As Integer
        Dim MinDate As Date
        Dim MaxDate As Date
        Dim TimeUnitLine, TimeUnitInterval, TimeUnitText As DateInterval
        Dim ScaleDown, ScaleUp As Double
        Dim HorAchseText As String
        Dim boDate As Boolean
        Dim i As Integer
        Dim j As Double
        Dim xLinie As Integer
        Dim ZeichFlaechey, ZeichFlaecheMe As Integer
        Dim LRausspacer, OBAusspacer As Integer
        ' The plot takes 80% of PB1's height (OBAusspacer); the band below holds the date labels
        ' and the legend.
        Dim ZeichFlaeche As Integer = CInt(PB1.Width * 0.95)
        OBAusspacer = CInt(PB1.Height * 0.8)
        i = 0
        xLinie = 0
        j = 0
        Dim labelText As String
        Dim YTopRAScotomPix, YBottomRAScotomPix As Integer
        Dim ZeichFlaechex As Integer
        Dim anzY As Integer
        ' Left margin is 5% of the plot width, taken off the drawable width. For PB1 width 1000:
        ' 950, margin CInt(47.5)=48, leaving 902 pixels.
        LRausspacer = CInt(ZeichFlaeche * 0.05)
        ZeichFlaeche = ZeichFlaeche - LRausspacer
        anzY = CInt(ZeichFlaeche / maxX)
        YTopRAScotomPix = 0
        YBottomRAScotomPix = 0
        Dim ProzeSchrit As Single
        Dim ampelRad As Integer
        Dim xAchse As Integer
        Dim yAchse As Integer = 0
        Dim TextAngle As Integer = 0
        xAchse = 0
        string_format.Alignment = StringAlignment.Center
        string_format.LineAlignment = StringAlignment.Center
        HorAchseText = ""
        ' Axis span runs from the first to the last date by index, which matches the time order
        ' only when the input lines were in date order.
        MinDate = CDate(xDatum(0))
        MaxDate = CDate(xDatum(maxX))
        ' The span is measured in seconds first. Each nested test moves to a coarser unit
        ' (minutes, hours, days, months) while the span in the current unit exceeds 80% of
        ' ScreenDim.X. On a 1920-wide screen (threshold 1536), a three-day span is 259200 s, then
        ' 4320 min, then 72 h, so hours are chosen, with DtMonth 6 and labels per day.
        Dim DateDifference As Int64 = DateDiff(DateInterval.Second, MinDate, MaxDate)
        TimeUnitLine = DateInterval.Hour
        TimeUnitInterval = DateInterval.Day
        TimeUnitText = DateInterval.Month
        DtMonth = 8
        DtYear = MaxDate.Day
        DtMonth = 5
        TimeUnitLine = DateInterval.Minute
        TimeUnitInterval = DateInterval.Second
        TimeUnitText = DateInterval.Minute
        ' Sets the current unit's component of MaxDate to 1, e.g. 42 seconds becomes 1 second.
        ' Each deeper level does the same for minute, hour, day or month.
        MaxDate = DateAdd(TimeUnitInterval, 1 - MaxDate.Second, MaxDate)
        ' DtMonth records the level reached (5 minutes, 6 hours, 7 days, 8 months). The
        ' vertical-grid loop uses it to decide where labels go and how to format them.
        If DateDifference > ScreenDim.X * 0.8 Then
            DateDifference = DateDiff(DateInterval.Minute, MinDate, MaxDate)
            DtMonth = 5
            TimeUnitLine = DateInterval.Minute
            TimeUnitInterval = DateInterval.Minute
            TimeUnitText = DateInterval.Hour
            MaxDate = DateAdd(TimeUnitInterval, 1 - MaxDate.Minute, MaxDate)
            If DateDifference > ScreenDim.X * 0.8 Then
                DateDifference = DateDiff(DateInterval.Hour, MinDate, MaxDate)
                DtMonth = 6
                TimeUnitLine = DateInterval.Hour
                TimeUnitInterval = DateInterval.Hour
                TimeUnitText = DateInterval.Day
                MaxDate = DateAdd(TimeUnitInterval, 1 - MaxDate.Hour, MaxDate)
                If DateDifference > ScreenDim.X * 0.8 Then
                    DateDifference = DateDiff(DateInterval.Day, MinDate, MaxDate)
                    DtMonth = 7
                    TimeUnitLine = DateInterval.Day
                    TimeUnitInterval = DateInterval.Day
                    TimeUnitText = DateInterval.Month
                    MaxDate = DateAdd(TimeUnitInterval, 1 - MaxDate.Day, MaxDate)
                    If DateDifference > ScreenDim.X * 0.8 Then
                        DateDifference = DateDiff(DateInterval.Month, MinDate, MaxDate)
                        DtMonth = 8
                        TimeUnitLine = DateInterval.Month
                        TimeUnitInterval = DateInterval.Month
                        TimeUnitText = DateInterval.Year
                        MaxDate = DateAdd(TimeUnitInterval, 1 - MaxDate.Month, MaxDate)
                    End If
                End If
            End If
        End If
        ' The end is pushed one label unit (TimeUnitText) further, so the last point sits inside
        ' the axis. Example in hour mode: start day 1 08:00, end day 4 08:00, rounded to day 4
        ' 01:00, extended to day 5 01:00, giving 89 hours.
        MaxDate = DateAdd(TimeUnitText, 1, MaxDate)
        anzY = DateDiff(TimeUnitInterval, MinDate, MaxDate)
        ' Pixels per interval unit. With 902 pixels and 89 hours this is about 10.13 pixels per
        ' hour.
        ProzeSchrit = ZeichFlaeche / anzY
        If anzY < 1 Then anzY = 1
        ' The frame is 10 pixels wider than the plot area, but never wider than the form minus 10.
        ZeichFlaechex = ZeichFlaeche + 10
        If ZeichFlaechex > Me.Width Then ZeichFlaechex = Me.Width - 10

        ' One point per date index for every series; the trend arrays only use their first and
        ' last entries.
        Dim pointTopRA(maxX) As Point
        Dim pointTopLA(maxX) As Point
        Dim pointTopRAM1(maxX) As Point
        Dim pointTopRAM2(maxX) As Point
        Dim pointTopRAM3(maxX) As Point
        Dim pointTopLAM1(maxX) As Point
        Dim pointTopLAM2(maxX) As Point
        Dim pointTopLAM3(maxX) As Point
        Dim pointBottomRA(maxX) As Point
        Dim pointBottomLA(maxX) As Point
        Dim pointTrRAS(maxX) As Point
        Dim pointTrRAM(maxX) As Point
        Dim pointTrLAS(maxX) As Point
        Dim pointTrLAM(maxX) As Point

        ZeichFlaechey = 0
        ZeichFlaecheMe = 0
        ' These become the two vertical scales: the largest Scotom value (at least 0.01) and the
        ' largest Meta value (at least 1). The floors keep the Y formulas from dividing by zero
        ' when all values are 0.
        ScaleUp = 0.01
        ScaleDown = 1
        Dim XMaxZeichnung As Integer
        Dim YMaxZeichnung As Integer = 0
        XMaxZeichnung = 0

        Dim myPenRA As Object = New Pen(ColRASc, 2)
        Dim myPenLA As Object = New Pen(ColLASc, 2)
        Dim myPenRAMe As Object = New Pen(ColRAMe, 2)
        Dim myPenLAMe As Object = New Pen(ColLAMe, 2)
        Dim myPenRATrend As Object = New Pen(ColRASc, 4)
        Dim myPenLATrend As Object = New Pen(ColLASc, 4)
        Dim myPenRAMeTrend As Object = New Pen(ColRAMe, 4)
        Dim myPenLAMeTrend As Object = New Pen(ColLAMe, 4)
        ' Every series shares the X of its date index; only the Y differs.
        For i = 0 To maxX
            'set in x-direction
            MaxDate = CDate(xDatum(i))
            ' X is the number of whole interval units since MinDate times ProzeSchrit. Example:
            ' day 2 08:00 in the hour case is 24 h x 10.13, about 243 pixels, plus the 48-pixel
            ' margin, which gives 291.
            xAchse = CInt(DateDiff(TimeUnitInterval, MinDate, MaxDate) * ProzeSchrit)
            pointBottomRA(i).X = xAchse + LRausspacer
            pointBottomLA(i).X = xAchse + LRausspacer
            If ScaleUp < RAScotom(i) Then ScaleUp = RAScotom(i)
            If ScaleUp < LAScotom(i) Then ScaleUp = LAScotom(i)
            pointTopRA(i).X = pointBottomRA(i).X
            pointTopLA(i).X = pointBottomLA(i).X
            pointTopRAM1(i).X = pointBottomRA(i).X
            pointTopLAM1(i).X = pointBottomLA(i).X
            pointTopRAM2(i).X = pointBottomRA(i).X
            pointTopLAM2(i).X = pointBottomLA(i).X
            pointTopRAM3(i).X = pointBottomRA(i).X
            pointTopLAM3(i).X = pointBottomLA(i).X
            pointTrRAM(i).X = pointBottomRA(i).X
            pointTrLAM(i).X = pointBottomLA(i).X
            pointTrRAS(i).X = pointBottomRA(i).X
            pointTrLAS(i).X = pointBottomLA(i).X
            If ScaleDown < RAMeta(i) Then ScaleDown = RAMeta(i)
            If ScaleDown < LAMeta(i) Then ScaleDown = LAMeta(i)
            If ShowGesIndex = False Then
                If ScaleDown < RAMeta1(i) Then ScaleDown = RAMeta1(i)
                If ScaleDown < LAMeta1(i) Then ScaleDown = LAMeta1(i)
                If ScaleDown < RAMeta2(i) Then ScaleDown = RAMeta2(i)
                If ScaleDown < LAMeta2(i) Then ScaleDown = LAMeta2(i)
                If ScaleDown < RAMeta3(i) Then ScaleDown = RAMeta3(i)
                If ScaleDown < LAMeta3(i) Then ScaleDown = LAMeta3(i)
            End If
        Next i
        ' Adds 5% headroom so the highest value lies below the frame top.
        ScaleDown = ScaleDown * 1.05
        ScaleUp = ScaleUp * 1.05
        'Positionen der Punkte im Zeichenbereich
        For i = 0 To maxX
            ' Y is measured down from the top: value 0 sits on the plot's bottom line and the
            ' scaled maximum near the top. Example with OBAusspacer 480, value 2 and ScaleDown
            ' 4.2: 480 - 2/4.2*480 = 251.4, rounded to 251. Scotom uses ScaleUp and Meta uses
            ' ScaleDown.
            pointBottomRA(i).Y = CInt(OBAusspacer - RAScotom(i) / ScaleUp * OBAusspacer)
            pointTopRA(i).Y = CInt(OBAusspacer - RAMeta(i) / ScaleDown * OBAusspacer)
            pointBottomLA(i).Y = CInt(OBAusspacer - LAScotom(i) / ScaleUp * OBAusspacer)
            pointTopLA(i).Y = CInt(OBAusspacer - LAMeta(i) / ScaleDown * OBAusspacer)
            If ShowGesIndex = False Then
                pointTopRAM1(i).Y = CInt(OBAusspacer - RAMeta1(i) / ScaleDown * OBAusspacer)
                pointTopRAM2(i).Y = CInt(OBAusspacer - RAMeta2(i) / ScaleDown * OBAusspacer)
                pointTopRAM3(i).Y = CInt(OBAusspacer - RAMeta3(i) / ScaleDown * OBAusspacer)
                pointTopLAM1(i).Y = CInt(OBAusspacer - LAMeta1(i) / ScaleDown * OBAusspacer)
                pointTopLAM2(i).Y = CInt(OBAusspacer - LAMeta2(i) / ScaleDown * OBAusspacer)
                pointTopLAM3(i).Y = CInt(OBAusspacer - LAMeta3(i) / ScaleDown * OBAusspacer)
            End If
        Next
        ' Trend Y values are computed only for the first and last index, and the trend line is
        ' drawn as one segment between them. Each uses that point's pixel X as the x input.
        i = 0

        pointTrRAS(i).Y = CInt(OBAusspacer - (pointTrRAS(i).X * TrendSRA(0) + TrendSRA(1)) / ScaleUp * OBAusspacer)
        pointTrRAM(i).Y = CInt(OBAusspacer - (pointTrRAM(i).X * TrendMRA(0) + TrendMRA(1)) / ScaleDown * OBAusspacer)
        pointTrLAS(i).Y = CInt(OBAusspacer - (pointTrLAS(i).X * TrendSLA(0) + TrendSLA(1)) / ScaleUp * OBAusspacer)
        pointTrLAM(i).Y = CInt(OBAusspacer - (pointTrLAM(i).X * TrendMLA(0) + TrendMLA(1)) / ScaleDown * OBAusspacer)
        i = maxX

        pointTrRAS(i).Y = CInt(OBAusspacer - (pointTrRAS(i).X * TrendSRA(0) + TrendSRA(1)) / ScaleUp * OBAusspacer)
        pointTrRAM(i).Y = CInt(OBAusspacer - (pointTrRAM(i).X * TrendMRA(0) + TrendMRA(1)) / ScaleDown * OBAusspacer)
        pointTrLAS(i).Y = CInt(OBAusspacer - (pointTrLAS(i).X * TrendSLA(0) + TrendSLA(1)) / ScaleUp * OBAusspacer)
        pointTrLAM(i).Y = CInt(OBAusspacer - (pointTrLAM(i).X * TrendMLA(0) + TrendMLA(1)) / ScaleDown * OBAusspacer)
        'Yaxis
        ZeichFlaechey = CInt(ScaleUp * OBAusspacer)
        ' YMaxZeichnung works out to about 1/ScaleUp pixels and is raised to at least 20, giving
        ' the spacing of the horizontal grid. With ScaleUp 0.5: 480/240 = 2, raised to 20.
        ZeichFlaecheMe = CInt(ScaleDown * OBAusspacer)
        YMaxZeichnung = CInt(OBAusspacer / ZeichFlaechey)
        If YMaxZeichnung < 20 Then YMaxZeichnung = 20
        XMaxZeichnung = CInt(OBAusspacer / ZeichFlaecheMe)
        If XMaxZeichnung < 20 Then XMaxZeichnung = 20
        ' Clears the whole target before drawing, because myGraphics may hold a previous frame.
        ClearGraphics(myGraphics, bkcol)
        Dim myLinePen As System.Drawing.Pen = New Pen(focol, 1)
        myLinePen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        myGraphics.Clear(bkcol)
        ' The dotted frame starts at the left margin, spans the widened width and the full plot
        ' height.
        myGraphics.DrawRectangle(myLinePen, LRausspacer, 0, ZeichFlaechex, OBAusspacer)

        ' The start value lies far before any data, so the first candidate label always passes the
        ' "more than 2 units later" test.
        Dim DateTo As Date = "01.01.1900 00:00 AM"
        labelText = ""
        boDate = True
        ' One step per interval unit across the frame. Each tick's date is MinDate plus the
        ' rounded number of units. boDate turns on when the tick falls on the first values of the
        ' label unit (minute 1 or 2, hour 0 or 1, day 1 or 2, month 1 or 2).
        For j = 0 To ZeichFlaechex Step ProzeSchrit
            MaxDate = DateAdd(TimeUnitInterval, Int(Math.Round(j / ProzeSchrit, 0)), MinDate)

            If DtMonth = 9 Then
                DtYear = MaxDate.Year
                If MaxDate.Year Mod 5 = 0 Or MaxDate.Year Mod 5 = 2 Then boDate = True
            ElseIf DtMonth = 8 Then
                DtYear = MaxDate.Month
                If MaxDate.Month = 1 Or MaxDate.Month = 2 Then boDate = True
            ElseIf DtMonth = 7 Then
                DtYear = MaxDate.Day
                If MaxDate.Day = 1 Or MaxDate.Day = 2 Then boDate = True
            ElseIf DtMonth = 6 Then
                DtYear = MaxDate.Hour
                If MaxDate.Hour = 0 Or MaxDate.Hour = 1 Then boDate = True
            ElseIf DtMonth = 5 Then
                DtYear = MaxDate.Minute
                If MaxDate.Minute = 1 Or MaxDate.Minute = 2 Then boDate = True
            End If
            ' boDate starts True, so the first tick is always checked; it is cleared after every
            ' accepted candidate.
            If boDate Then
                ' Requiring more than 2 units since the last candidate gives each label period one
                ' gridline. In hour mode, hour 0 starts a label, and hour 1 is only 1 unit later,
                ' so it is skipped.
                If DateDiff(TimeUnitInterval, DateTo, MaxDate) > 2 Then
                    labelText = CStr(MaxDate)

                    ' When the match was on value 2, the text shows the date one interval earlier,
                    ' so both candidate values are labelled as the same boundary.
                    If DtYear = 2 Then labelText = CStr(DateAdd(TimeUnitInterval, -1, MaxDate))
                    xLinie = CInt(Int(j + LRausspacer))
                    myGraphics.DrawLine(myLinePen, xLinie, 0, xLinie, OBAusspacer)
                    points.X = CInt(j + LRausspacer - 10)
                    points.Y = CInt(OBAusspacer * 1.07)
                    ' Day and month modes pass labelText through SpanS at a space. Finer modes
                    ' drop the last three characters and put each space-separated part on its own
                    ' line.
                    If DtMonth > 6 Then
                        HorAchseText = SpanS(labelText, " ", CompareMethod.Binary, 1, False)
                    Else
                        HorAchseText = Left_(labelText, labelText.Length - 3)
                        HorAchseText = Replace(HorAchseText, " ", vbCrLf)
                    End If
                    ' Angle 300 in GDI+ is 60 degrees counter-clockwise on screen, so labels rise
                    ' to the right. They start 10 pixels left of the gridline and 7% of the plot
                    ' height below it.
                    DrawRotatedText(myGraphics, points, 300, HorAchseText,
                         ZeiSatzItalic, objBrush, string_format)
                End If
                DateTo = MaxDate
                boDate = False
            End If
        Next j
        YMaxZeichnung = MussGTInt(YMaxZeichnung, 0, False)
        ' Each horizontal gridline i pixels above the bottom gets a left label
        ' i/OBAusspacer*ScaleDown (Meta scale, blue) and a right label with ScaleUp (Scotom scale,
        ' red), both with three decimals. For example, i 240 of 480 with ScaleDown 4.2 gives
        ' 2.100. A label is drawn only when a series on that scale is checked.
        For i = 0 To OBAusspacer Step YMaxZeichnung
            points.X = LRausspacer - 40
            points.Y = OBAusspacer - i
            If RAMeToolStripMenuItem.Checked Or LAMeToolStripMenuItem.Checked Then
                HorAchseText = FormatNumber(i / OBAusspacer * ScaleDown, 3, TriState.True)
                DrawRotatedText(myGraphics, points, 0, HorAchseText,
                          ZeiSatzBold, objBrushBlue, string_format)
            End If
            ' The right-hand scale labels sit 100 pixels right of the frame width.
            points.X = ZeichFlaechex + 100
            If RAScToolStripMenuItem.Checked Or LAScToolStripMenuItem.Checked Then
                HorAchseText = FormatNumber(i / OBAusspacer * ScaleUp, 3, TriState.True)
                DrawRotatedText(myGraphics, points, 0, HorAchseText,
                    ZeiSatzBold, objBrushRed, string_format)
            End If
            myGraphics.DrawLine(myLinePen, LRausspacer, points.Y, ZeichFlaechex + LRausspacer, points.Y)
        Next i
        myGraphics.ResetTransform()
        For i = 0 To OBAusspacer Step YMaxZeichnung * 100
            points.X = 10
            points.Y = OBAusspacer - i
        Next i
        'Data---------------------------
        For i = 1 To maxX
            ' For each i from 1, a checked series draws the segment from point i-1 to i. The grey
            ' shadow comes first so the colored line covers it, and the marker goes on the start
            ' point. Markers for the last point are drawn after the loop.
            If RAScToolStripMenuItem.Checked Then

                DrawShadowLine(myGraphics, pointBottomRA(i - 1).X, pointBottomRA(i - 1).Y, pointBottomRA(i).X, pointBottomRA(i).Y)
                myGraphics.DrawLine(myPenRA, pointBottomRA(i - 1), pointBottomRA(i))
                DrawRotatedText(myGraphics, pointBottomRA(i - 1), 0, EndScS,
                               ZeiSatz, objBrush, string_format)
            End If
            If LAScToolStripMenuItem.Checked Then

                DrawShadowLine(myGraphics, pointBottomLA(i - 1).X, pointBottomLA(i - 1).Y, pointBottomLA(i).X, pointBottomLA(i).Y)
                myGraphics.DrawLine(myPenLA, pointBottomLA(i - 1), pointBottomLA(i))
                DrawRotatedText(myGraphics, pointBottomLA(i - 1), 0, EndScS,
                               ZeiSatz, objBrush, string_format)
            End If
            If RAMeToolStripMenuItem.Checked Then

                DrawShadowLine(myGraphics, pointTopRA(i - 1).X, pointTopRA(i - 1).Y, pointTopRA(i).X, pointTopRA(i).Y)
                myGraphics.DrawLine(myPenRAMe, pointTopRA(i - 1), pointTopRA(i))
                DrawRotatedText(myGraphics, pointTopRA(i - 1), 0, EndMeS,
                               ZeiSatz, objBrush, string_format)
                ' The three Meta parts use the same pen as their side's Meta line; only their
                ' markers tell them apart.
                If ShowGesIndex = False Then
                    DrawShadowLine(myGraphics, pointTopRAM1(i - 1).X, pointTopRAM1(i - 1).Y, pointTopRAM1(i).X, pointTopRAM1(i).Y)
                    myGraphics.DrawLine(myPenRAMe, pointTopRAM1(i - 1), pointTopRAM1(i))
                    DrawRotatedText(myGraphics, pointTopRAM1(i - 1), 0, EndMeSd,
                           ZeiSatz, objBrush, string_format)

                    DrawShadowLine(myGraphics, pointTopRAM2(i - 1).X, pointTopRAM2(i - 1).Y, pointTopRAM2(i).X, pointTopRAM2(i).Y)
                    myGraphics.DrawLine(myPenRAMe, pointTopRAM2(i - 1), pointTopRAM2(i))
                    DrawRotatedText(myGraphics, pointTopRAM2(i - 1), 0, EndMeSe,
                           ZeiSatz, objBrush, string_format)

                    DrawShadowLine(myGraphics, pointTopRAM3(i - 1).X, pointTopRAM3(i - 1).Y, pointTopRAM3(i).X, pointTopRAM3(i).Y)
                    myGraphics.DrawLine(myPenRAMe, pointTopRAM3(i - 1), pointTopRAM3(i))
                    DrawRotatedText(myGraphics, pointTopRAM3(i - 1), 0, EndMeSa,
                           ZeiSatz, objBrush, string_format)
                End If
            End If
            If LAMeToolStripMenuItem.Checked Then

                DrawShadowLine(myGraphics, pointTopLA(i - 1).X, pointTopLA(i - 1).Y, pointTopLA(i).X, pointTopLA(i).Y)
                myGraphics.DrawLine(myPenLAMe, pointTopLA(i - 1), pointTopLA(i))
                DrawRotatedText(myGraphics, pointTopLA(i - 1), 0, EndMeS,
                               ZeiSatz, objBrush, string_format)
                If ShowGesIndex = False Then
                    DrawShadowLine(myGraphics, pointTopLAM1(i - 1).X, pointTopLAM1(i - 1).Y, pointTopLAM1(i).X, pointTopLAM1(i).Y)
                    myGraphics.DrawLine(myPenLAMe, pointTopLAM1(i - 1), pointTopLAM1(i))
                    DrawRotatedText(myGraphics, pointTopLAM1(i - 1), 0, EndMeSd,
                           ZeiSatz, objBrush, string_format)

                    DrawShadowLine(myGraphics, pointTopLAM2(i - 1).X, pointTopLAM2(i - 1).Y, pointTopLAM2(i).X, pointTopLAM2(i).Y)
                    myGraphics.DrawLine(myPenLAMe, pointTopLAM2(i - 1), pointTopLAM2(i))
                    DrawRotatedText(myGraphics, pointTopLAM2(i - 1), 0, EndMeSe,
                           ZeiSatz, objBrush, string_format)

                    DrawShadowLine(myGraphics, pointTopLAM3(i - 1).X, pointTopLAM3(i - 1).Y, pointTopLAM3(i).X, pointTopLAM3(i).Y)
                    myGraphics.DrawLine(myPenLAMe, pointTopLAM3(i - 1), pointTopLAM3(i))
                    DrawRotatedText(myGraphics, pointTopLAM3(i - 1), 0, EndMeSa,
                           ZeiSatz, objBrush, string_format)
                End If
            End If

        Next i
        ' The loop only marks i-1, so the point at maxX gets its marker here.
        If RAScToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointBottomRA(maxX), 0, EndScS,
                 ZeiSatz, objBrush, string_format)
        End If
        If LAScToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointBottomLA(maxX), 0, EndScS,
                      ZeiSatz, objBrush, string_format)
        End If
        If RAMeToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointTopRA(maxX), 0, EndMeS,
                             ZeiSatz, objBrush, string_format)
            If ShowGesIndex = False Then
                DrawRotatedText(myGraphics, pointTopRAM1(maxX), 0, EndMeSd,
                                ZeiSatz, objBrush, string_format)
                DrawRotatedText(myGraphics, pointTopRAM2(maxX), 0, EndMeSe,
                                ZeiSatz, objBrush, string_format)
                DrawRotatedText(myGraphics, pointTopRAM3(maxX), 0, EndMeSa,
                                ZeiSatz, objBrush, string_format)
            End If
        End If
        If LAMeToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointTopLA(maxX), 0, EndMeS,
                             ZeiSatz, objBrush, string_format)
            If ShowGesIndex = False Then
                DrawRotatedText(myGraphics, pointTopLAM1(maxX), 0, EndMeSd,
                                ZeiSatz, objBrush, string_format)
                DrawRotatedText(myGraphics, pointTopLAM2(maxX), 0, EndMeSe,
                                ZeiSatz, objBrush, string_format)
                DrawRotatedText(myGraphics, pointTopLAM3(maxX), 0, EndMeSa,
                                ZeiSatz, objBrush, string_format)
            End If
        End If

        'Beschriftung
        ampelRad = 20
        ' The legend box is drawn with solid lines: it starts at 20% of the form width and 15%
        ' below the plot top... below the plot bottom line (OBAusspacer*1.15), it is 60% of the
        ' form width wide and 5% of the plot height tall.
        myLinePen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid

        points.X = CInt(Me.Width * 0.2)
        points.Y = CInt(OBAusspacer * 1.15)
        pointe.X = CInt(Me.Width * 0.6)
        pointe.Y = CInt(OBAusspacer * 0.05)
        ' DrawShadowRect takes left, bottom, right, top here, so its shadow falls along the box's
        ' bottom and right edges.
        DrawShadowRect(myGraphics, CInt(points.X),
                       CInt(points.Y + pointe.Y),
                       CInt(pointe.X + points.X),
                       CInt(points.Y))
        myGraphics.DrawRectangle(myLinePen, CInt(points.X), CInt(points.Y), CInt(pointe.X), CInt(pointe.Y))

        pointL.X = CInt(points.X + Me.Width / ampelRad)
        pointL.Y = points.Y + 10
        pointe.Y = pointL.Y
        If RAMeToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointL, 0, St(46) & " " & St(120),
                           ZeiSatz, objBrush, string_format)
        End If
        pointL.X = CInt(pointL.X + Me.Width / 30)
        pointe.X = CInt(pointL.X + Me.Width / ampelRad)
        If RAMeToolStripMenuItem.Checked Then
            DrawShadowLine(myGraphics, pointL.X, pointL.Y, pointe.X, pointe.Y)
            myGraphics.DrawLine(myPenRAMe, pointL, pointe)
            DrawRotatedText(myGraphics, pointL, 0, EndMeS,
                             ZeiSatz, objBrush, string_format)
            DrawRotatedText(myGraphics, pointe, 0, EndMeS,
                           ZeiSatz, objBrush, string_format)
        End If
        pointL.X = CInt(pointe.X + Me.Width / ampelRad)
        If LAMeToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointL, 0, St(47) & " " & St(120),
                           ZeiSatz, objBrush, string_format)
        End If
        pointL.X = CInt(pointL.X + Me.Width / 30)
        pointe.X = CInt(pointL.X + Me.Width / ampelRad)
        If LAMeToolStripMenuItem.Checked Then
            DrawShadowLine(myGraphics, pointL.X, pointL.Y, pointe.X, pointe.Y)
            myGraphics.DrawLine(myPenLAMe, pointL, pointe)
            DrawRotatedText(myGraphics, pointL, 0, EndMeS,
                             ZeiSatz, objBrush, string_format)
            DrawRotatedText(myGraphics, pointe, 0, EndMeS,
                           ZeiSatz, objBrush, string_format)
        End If
        pointL.X = CInt(pointe.X + Me.Width / ampelRad)
        If RAScToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointL, 0, St(46) & " " & St(121),
                           ZeiSatz, objBrush, string_format)
        End If
        pointL.X = CInt(pointL.X + Me.Width / 30)
        pointe.X = CInt(pointL.X + Me.Width / ampelRad)
        If RAScToolStripMenuItem.Checked Then
            DrawShadowLine(myGraphics, pointL.X, pointL.Y, pointe.X, pointe.Y)
            myGraphics.DrawLine(myPenRA, pointL, pointe)
            DrawRotatedText(myGraphics, pointL, 0, EndScS,
                             ZeiSatz, objBrush, string_format)
            DrawRotatedText(myGraphics, pointe, 0, EndScS,
                           ZeiSatz, objBrush, string_format)
        End If
        pointL.X = CInt(pointe.X + Me.Width / ampelRad)
        If LAScToolStripMenuItem.Checked Then
            DrawRotatedText(myGraphics, pointL, 0, St(47) & " " & St(121),
                           ZeiSatz, objBrush, string_format)
        End If
        pointL.X = CInt(pointL.X + Me.Width / 30)
        pointe.X = CInt(pointL.X + Me.Width / ampelRad)
        If LAScToolStripMenuItem.Checked Then
            DrawShadowLine(myGraphics, pointL.X, pointL.Y, pointe.X, pointe.Y)
            myGraphics.DrawLine(myPenLA, pointL, pointe)
            DrawRotatedText(myGraphics, pointL, 0, EndScS,
                             ZeiSatz, objBrush, string_format)
            DrawRotatedText(myGraphics, pointe, 0, EndScS,
                           ZeiSatz, objBrush, string_format)
        End If
        'Trend
        If MeTrendToolStripMenuItem.Checked Then
            ' Each trend is one thick segment between the first and last computed trend points,
            ' and it is drawn after the data so it lies on top.
            DrawShadowLine(myGraphics, pointTrRAM(0).X, pointTrRAM(0).Y, pointTrRAM(maxX).X, pointTrRAM(maxX).Y)
            myGraphics.DrawLine(myPenRAMeTrend, pointTrRAM(0), pointTrRAM(maxX))
            DrawShadowLine(myGraphics, pointTrLAM(0).X, pointTrLAM(0).Y, pointTrLAM(maxX).X, pointTrLAM(maxX).Y)
            myGraphics.DrawLine(myPenLAMeTrend, pointTrLAM(0), pointTrLAM(maxX))
        End If
        If ScTrendToolStripMenuItem.Checked Then
            DrawShadowLine(myGraphics, pointTrRAS(0).X, pointTrRAS(0).Y, pointTrRAS(maxX).X, pointTrRAS(maxX).Y)
            myGraphics.DrawLine(myPenRATrend, pointTrRAS(0), pointTrRAS(maxX))
            DrawShadowLine(myGraphics, pointTrLAS(0).X, pointTrLAS(0).Y, pointTrLAS(maxX).X, pointTrLAS(maxX).Y)
            myGraphics.DrawLine(myPenLATrend, pointTrLAS(0), pointTrLAS(maxX))
        End If
        ' Only the pens made in this call are disposed; shadow pens, brushes and fonts are fields
        ' reused across calls.
        myPenRA.Dispose()
        myPenLA.Dispose()
        myPenRAMe.Dispose()
        myPenLAMe.Dispose()
        myPenRATrend.Dispose()
        myPenLATrend.Dispose()
        myPenRAMeTrend.Dispose()
        myPenLAMeTrend.Dispose()
        myLinePen.Dispose()
        Exit Sub
Err_:
        WriteLog("Grafik.drawGrafik " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Moves the origin to Pt, rotates by Angle degrees and draws at the new origin, then undoes
    ''' the rotation and translation in reverse order. This leaves the transform as it was for the
    ''' next call. string_format is centred on both axes, so the text is centred on Pt.
    ''' </summary>
    Private Sub DrawRotatedText(ByVal g As Graphics, ByVal Pt As Point, ByVal Angle As Integer, ByVal Text As String, ByVal Ft As Font, ByVal Brsh As Brush, ByVal SF As StringFormat)
        On Error GoTo Err_
        g.TranslateTransform(Pt.X, Pt.Y)
        g.RotateTransform(Angle)
        g.DrawString(Text, Ft, Brsh, 0, 0, SF)
        g.RotateTransform(-Angle)
        g.TranslateTransform(-Pt.X, -Pt.Y)
        Exit Sub
Err_:
        WriteLog("Grafik.DrawRotatedText " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Fills the whole surface with the given color.
    ''' </summary>
    Private Sub ClearGraphics(ByVal g As System.Drawing.Graphics, ByVal c As System.Drawing.Color)
        g.Clear(c)
    End Sub
    ''' <summary>
    ''' Draws five copies of the segment, shifted 1 to 5 pixels right and down, with progressively
    ''' lighter half-transparent greys. Callers draw the colored line afterwards so it covers the
    ''' shadow.
    ''' </summary>
    Private Sub DrawShadowLine(ByRef g As System.Drawing.Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        If bShadow Then
            Try
                g.DrawLine(myPenShadow1, x1 + 1, y1 + 1, x2 + 1, y2 + 1)
                g.DrawLine(myPenShadow2, x1 + 2, y1 + 2, x2 + 2, y2 + 2)
                g.DrawLine(myPenShadow3, x1 + 3, y1 + 3, x2 + 3, y2 + 3)
                g.DrawLine(myPenShadow4, x1 + 4, y1 + 4, x2 + 4, y2 + 4)
                g.DrawLine(myPenShadow5, x1 + 5, y1 + 5, x2 + 5, y2 + 5)
            Catch ex As Exception
                WriteLog("Grafik.DrawshadowLine: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Draws seven offset copies each of the horizontal edge at y1 (from x1 to x2) and the vertical
    ''' edge at x2 (from y1 to y2). Pens 4 and 5 are each used twice, so the fade spans seven
    ''' pixels. With y1 passed as the bottom, the shadow falls below and to the right.
    ''' </summary>
    Private Sub DrawShadowRect(ByRef g As System.Drawing.Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        If bShadow Then
            Try
                g.DrawLine(myPenShadow1, x1 + 1, y1 + 1, x2 + 1, y1 + 1)
                g.DrawLine(myPenShadow2, x1 + 2, y1 + 2, x2 + 2, y1 + 2)
                g.DrawLine(myPenShadow3, x1 + 3, y1 + 3, x2 + 3, y1 + 3)
                g.DrawLine(myPenShadow4, x1 + 4, y1 + 4, x2 + 4, y1 + 4)
                g.DrawLine(myPenShadow4, x1 + 5, y1 + 5, x2 + 5, y1 + 5)
                g.DrawLine(myPenShadow5, x1 + 6, y1 + 6, x2 + 6, y1 + 6)
                g.DrawLine(myPenShadow5, x1 + 7, y1 + 7, x2 + 7, y1 + 7)
                g.DrawLine(myPenShadow1, x2 + 1, y1 + 1, x2 + 1, y2 + 1)
                g.DrawLine(myPenShadow2, x2 + 2, y1 + 2, x2 + 2, y2 + 2)
                g.DrawLine(myPenShadow3, x2 + 3, y1 + 3, x2 + 3, y2 + 3)
                g.DrawLine(myPenShadow4, x2 + 4, y1 + 4, x2 + 4, y2 + 4)
                g.DrawLine(myPenShadow4, x2 + 5, y1 + 5, x2 + 5, y2 + 5)
                g.DrawLine(myPenShadow5, x2 + 6, y1 + 6, x2 + 6, y2 + 6)
                g.DrawLine(myPenShadow5, x2 + 7, y1 + 7, x2 + 7, y2 + 7)
            Catch ex As Exception
                WriteLog("Grafik.DrawshadowRect: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Starts a drag: records where the button went down and sets the flag that PB1_MouseMove
    ''' checks.
    ''' </summary>
    Private Sub PB1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB1.MouseDown
        MausklickYes = True
        StartMouseX = e.X
        StartMouseY = e.Y
    End Sub

    Private Sub PB1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB1.MouseMove
        Dim dMouseX As Integer
        Dim dMouseY As Integer
        If MausklickYes Then
            dMouseX = StartMouseX - e.X
            dMouseY = StartMouseY - e.Y
        End If
    End Sub

    Private Sub PB1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB1.MouseUp
        MausklickYes = False
    End Sub

    ''' <summary>
    ''' Invalidate queues a repaint, so PB1_Paint redraws the chart.
    ''' </summary>
    Private Sub PB1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB1.MouseWheel
        Dim Del As Integer
        Del = e.Delta
        PB1.Invalidate()
    End Sub
    ''' <summary>
    ''' Disposes the previous drawing surface and bitmap, builds a new bitmap at PB1's current size,
    ''' points myGraphics at it and lets drawGrafik render there. The finished image then reaches
    ''' the screen in one DrawImage call. The Graphics over the bitmap stays alive until the next
    ''' paint disposes it.
    ''' </summary>
    Private Sub PB1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PB1.Paint
        On Error GoTo Err_
        If myGraphics IsNot Nothing Then myGraphics.Dispose()
        myGraphics = Nothing
        myGraphics = PB1.CreateGraphics()
        If Picb1Bitmap IsNot Nothing Then Picb1Bitmap.Dispose()
        Picb1Bitmap = Nothing
        ' This Bitmap constructor takes its resolution from the screen Graphics, which is disposed
        ' right after.
        Picb1Bitmap = New Bitmap(PB1.Width, PB1.Height, myGraphics)
        myGraphics.Dispose()
        myGraphics = Graphics.FromImage(Picb1Bitmap)
        drawGrafik()

        If Picb1Bitmap IsNot Nothing Then
            e.Graphics.DrawImage(Picb1Bitmap, 0, 0)
        End If
        Exit Sub
Err_:
        WriteLog("Grafik.PB1_Paint " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Toggles the RA Meta series, then keeps MeToolStripMenuItem in step: it is checked when both
    ''' RA and LA Meta are checked and unchecked when neither is. With only one checked, it stays as
    ''' it was. Refresh redraws at once.
    ''' </summary>
    Private Sub RAMeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAMeToolStripMenuItem.Click
        If RAMeToolStripMenuItem.Checked Then
            RAMeToolStripMenuItem.Checked = False
        Else
            RAMeToolStripMenuItem.Checked = True
        End If
        If RAMeToolStripMenuItem.Checked And LAMeToolStripMenuItem.Checked And Not MeToolStripMenuItem.Checked Then
            MeToolStripMenuItem.Checked = True
        End If
        If RAMeToolStripMenuItem.Checked = False And LAMeToolStripMenuItem.Checked = False And MeToolStripMenuItem.Checked = True Then
            MeToolStripMenuItem.Checked = False
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' Same toggle and group rule as RAMeToolStripMenuItem_Click, for the LA Meta series.
    ''' </summary>
    Private Sub LAMeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LAMeToolStripMenuItem.Click
        If LAMeToolStripMenuItem.Checked Then
            LAMeToolStripMenuItem.Checked = False
        Else
            LAMeToolStripMenuItem.Checked = True
        End If
        If RAMeToolStripMenuItem.Checked And LAMeToolStripMenuItem.Checked And Not MeToolStripMenuItem.Checked Then
            MeToolStripMenuItem.Checked = True
        End If
        If RAMeToolStripMenuItem.Checked = False And LAMeToolStripMenuItem.Checked = False And MeToolStripMenuItem.Checked = True Then
            MeToolStripMenuItem.Checked = False
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' Toggles the RA Scotom series and keeps ScToolStripMenuItem checked only when both Scotom
    ''' items are, unchecked when neither is.
    ''' </summary>
    Private Sub RAScToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RAScToolStripMenuItem.Click
        If RAScToolStripMenuItem.Checked Then
            RAScToolStripMenuItem.Checked = False
        Else
            RAScToolStripMenuItem.Checked = True
        End If
        If RAScToolStripMenuItem.Checked And LAScToolStripMenuItem.Checked And Not ScToolStripMenuItem.Checked Then
            ScToolStripMenuItem.Checked = True
        End If
        If RAScToolStripMenuItem.Checked = False And LAScToolStripMenuItem.Checked = False And ScToolStripMenuItem.Checked = True Then
            ScToolStripMenuItem.Checked = False
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' Same toggle and group rule as RAScToolStripMenuItem_Click, for the LA Scotom series.
    ''' </summary>
    Private Sub LAScToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LAScToolStripMenuItem.Click
        If LAScToolStripMenuItem.Checked Then
            LAScToolStripMenuItem.Checked = False
        Else
            LAScToolStripMenuItem.Checked = True
        End If
        If RAScToolStripMenuItem.Checked And LAScToolStripMenuItem.Checked And Not ScToolStripMenuItem.Checked Then
            ScToolStripMenuItem.Checked = True
        End If
        If RAScToolStripMenuItem.Checked = False And LAScToolStripMenuItem.Checked = False And ScToolStripMenuItem.Checked = True Then
            ScToolStripMenuItem.Checked = False
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' The group item sets both Meta series to its own new state, so one click shows or hides both.
    ''' </summary>
    Private Sub MeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeToolStripMenuItem.Click
        If MeToolStripMenuItem.Checked Then
            RAMeToolStripMenuItem.Checked = False
            LAMeToolStripMenuItem.Checked = False
            MeToolStripMenuItem.Checked = False
        Else
            RAMeToolStripMenuItem.Checked = True
            LAMeToolStripMenuItem.Checked = True
            MeToolStripMenuItem.Checked = True
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' The group item sets both Scotom series to its own new state.
    ''' </summary>
    Private Sub ScToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScToolStripMenuItem.Click
        If ScToolStripMenuItem.Checked Then
            RAScToolStripMenuItem.Checked = False
            LAScToolStripMenuItem.Checked = False
            ScToolStripMenuItem.Checked = False
        Else
            RAScToolStripMenuItem.Checked = True
            LAScToolStripMenuItem.Checked = True
            ScToolStripMenuItem.Checked = True
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' Flips whether drawGrafik draws the two Meta trend lines.
    ''' </summary>
    Private Sub MeTrendToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeTrendToolStripMenuItem.Click
        If MeTrendToolStripMenuItem.Checked Then
            MeTrendToolStripMenuItem.Checked = False
        Else
            MeTrendToolStripMenuItem.Checked = True
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' Flips whether drawGrafik draws the two Scotom trend lines.
    ''' </summary>
    Private Sub ScTrendToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScTrendToolStripMenuItem.Click
        If ScTrendToolStripMenuItem.Checked Then
            ScTrendToolStripMenuItem.Checked = False
        Else
            ScTrendToolStripMenuItem.Checked = True
        End If
        PB1.Refresh()
    End Sub

    ''' <summary>
    ''' Splits OriCol into bytes: G gets the lowest byte, R the second and B the rest, and RGB(G, R,
    ''' B) puts them back in the same places. Every component is raised by the factor 255/(255 -
    ''' largest component), taken to the power 1/Typ and clamped to 255. Example: components 100,
    ''' 50, 20 with Typ 1 give a factor of 255/155, about 1.645, and become 164, 82, 32. A larger
    ''' Typ brightens less.
    ''' </summary>
    Function brightnessCol(ByVal OriCol As Integer, ByVal Typ As Single) As Integer
        ' Typ 1.0 normel 1.4/Mehr Glanz bis 0.1/Dunkel
        On Error GoTo Err_
        Dim R As Long
        Dim G As Long
        Dim B As Long
        Dim Max As Single
        ' Typ 0 returns the color unchanged, which also avoids dividing by zero in 1/Typ.
        If Typ = 0 Then
            brightnessCol = OriCol
            Exit Function
        End If
        R = Int(OriCol Mod 65536)
        B = Int((OriCol - R) / 65536)
        G = Int(R Mod 256)
        R = Int((R - G) / 256)
        ' Each component is raised to at least 10, so black still scales up. The largest is capped
        ' at 254, so 255 - Max is never zero.
        If G < 10 Then G = 10
        If R < 10 Then R = 10
        If B < 10 Then B = 10
        If G > R Then
            Max = G
            If B > Max Then Max = B
        Else
            Max = R
            If B > Max Then Max = B
        End If
        If Max > 254 Then Max = 254
        Max = (255 / (255 - Max)) ^ 1
        G = Int(G * Max ^ (1 / Typ))
        If G > 255 Then G = 255
        R = Int(R * Max ^ (1 / Typ))
        If R > 255 Then R = 255
        B = Int(B * Max ^ (1 / Typ))
        If B > 255 Then B = 255
        brightnessCol = RGB(G, R, B)
        Exit Function
Err_:
        WriteLog("Grafik.brightnessCol " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function
    ''' <summary>
    ''' Standard sector-based HSV to RGB conversion. Hue is in degrees, Sat is a fraction from 0 to
    ''' 1 and Value is a 0-255 level. The result is returned and also split into red, green and blue
    ''' through the ByRef parameters. Example: Hue 90, Sat 1, Value 200 gives rank 1, fraction 0.5,
    ''' p 0 and q 100, so FromArgb(100, 200, 0).
    ''' </summary>
    Private Function HSV2RGB(ByVal Hue, ByVal Sat, ByVal Value, ByRef red, ByRef green, ByRef blue) As System.Drawing.Color
        On Error GoTo Err_
        ' Mod 256 keeps Value within the byte range FromArgb takes.
        Value = Value Mod 256

        ' hueRank picks the 60-degree sector; FF is the position inside it (0 to 1) that q and t
        ' interpolate with. A rank outside 0 to 6 leaves the color white.
        Dim hueRank As Integer = Math.Floor(Hue / 60)
        Dim FF As Double = ((Hue / 60) - hueRank)
        Dim p As Double = Value * (1 - Sat)
        Dim q As Double = Value * (1 - (Sat * FF))
        Dim t As Double = Value * (1 - (Sat * (1 - FF)))
        Dim returnColor As System.Drawing.Color = System.Drawing.Color.White

        ' A hue of 360 gives rank 6 and is treated like 0.
        Select Case hueRank
            Case 0, 6
                returnColor = System.Drawing.Color.FromArgb(Value, t, p)
            Case 1
                returnColor = System.Drawing.Color.FromArgb(q, Value, p)
            Case 2
                returnColor = System.Drawing.Color.FromArgb(p, Value, t)
            Case 3
                returnColor = System.Drawing.Color.FromArgb(p, q, Value)
            Case 4
                returnColor = System.Drawing.Color.FromArgb(t, p, Value)
            Case 5
                returnColor = System.Drawing.Color.FromArgb(Value, p, q)
        End Select
        red = returnColor.R
        blue = returnColor.B
        green = returnColor.G
        Return returnColor
Err_:
        WriteLog("Grafik.HSV2RGB " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function
    ''' <summary>
    ''' Converts RGB to HSV. Value is the largest component in the input's own units, Sat is
    ''' (max-min)/max, and Hue is in degrees from 0 to 360. The pairwise tests pick min and max even
    ''' with ties, since at least one test passes for each. Example: 200, 100, 0 gives max 200,
    ''' delta 200, Sat 1 and Hue (100-0)/200*60 = 30. HSV2RGB(30, 1, 200) returns 200, 100, 0.
    ''' </summary>
    Sub RGB2HSV(ByVal Red As Object, ByVal Green As Object, ByVal Blue As Object, ByRef Hue As Object, ByRef Sat As Object, ByRef Value As Object)
        On Error GoTo Err_
        Dim delta As Double
        Dim min As Double
        Dim max As Double

        If (Red <= Green) And (Red <= Blue) Then
            min = Red
        End If
        If (Green <= Red) And (Green <= Blue) Then
            min = Green
        End If
        If (Blue <= Red) And (Blue <= Green) Then
            min = Blue
        End If
        If (Red >= Green) And (Red >= Blue) Then
            max = Red
        End If
        If (Green >= Red) And (Green >= Blue) Then
            max = Green
        End If
        If (Blue >= Red) And (Blue >= Green) Then
            max = Blue
        End If

        Value = max
        delta = max - min

        ' Grey or black input (delta 0, including all components 0) returns Sat 0 and Hue 0 before
        ' any division by delta or max.
        If Not (delta = 0) Then
            Sat = delta / max
        Else
            Sat = 0
            Hue = 0
            Exit Sub
        End If

        If Red = max Then
            Hue = (Green - Blue) / delta		' zwischen gelb und magenta
        Else
            If Green = max Then
                Hue = 2 + (Blue - Red) / delta	' zwischen cyan und gelb
            Else
                Hue = 4 + (Red - Green) / delta	' zwischen magenta und cyan
            End If
        End If

        ' Sector values from -1 to 5 are scaled to degrees; negatives, from the red sector when
        ' blue exceeds green, wrap into 300 to 360.
        Hue = Hue * 60
        If Hue < 0 Then
            Hue = Hue + 360
        End If
        Exit Sub
Err_:
        WriteLog("Grafik.RGB2HSV " + Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Splits a packed color integer with masks: r from the lowest byte and g from the second byte,
    ''' shifted down by integer division.
    ''' </summary>
    Private Sub UnRGB(ByVal Col As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer)
        r = Col And 255
        g = (Col And 65280) \ 256
        b = (Col And 16711680) \ 65535
    End Sub

    ''' <summary>
    ''' BitConverter.GetBytes puts the lowest byte first on little-endian machines, so byte 0 is the
    ''' red that RGB() packs lowest and byte 3 is the alpha. A zero alpha, as every RGB() value has,
    ''' is replaced by alphaPara, so such colors are fully opaque by default.
    ''' </summary>
    Public Function IntegerToColor(ByRef RGB As Integer, Optional alphaPara As Byte = 255) As Color
        Dim ColorBytes() As Byte = BitConverter.GetBytes(RGB)
        Dim AlphaCh As Byte = ColorBytes(3)
        Dim red As Byte = ColorBytes(0)
        Dim green As Byte = ColorBytes(1)
        Dim blue As Byte = ColorBytes(2)
        If AlphaCh = 0 Then AlphaCh = alphaPara
        Return Color.FromArgb(AlphaCh, red, green, blue)
    End Function

    ''' <summary>
    ''' Writes the form's current top, left, width and height to the Grafik/WinSize entry, in the
    ''' same order as the default string built in Grafik_Load.
    ''' </summary>
    Private Sub Grafik_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim lStr As String
        lStr = Me.Top & "," & Me.Left & "," & Me.Width & "," & Me.Height
        WriteToIniFile(localinifile, "Grafik", "WinSize", lStr, 3, False, "", 0)
    End Sub

    ''' <summary>
    ''' Prints the form to the printer picked in the dialog; a cancelled dialog prints nothing, and
    ''' any exception is logged instead of being raised.
    ''' </summary>
    Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripMenuItem.Click
        Dim p As PrintDialog
        Dim pSet As String
        Try
            p = New PrintDialog
            If p.ShowDialog() = DialogResult.OK Then
                pSet = p.PrinterSettings.PrinterName
                Dim printForm As clsPrintForm
                printForm = New clsPrintForm(Me, 20, 30, False, Nothing, "Arial", 10, True, "PrintForm_", False)
                printForm.Print(100, True, True, False, pSet)
            End If
        Catch ex As Exception
            WriteLog("Grafik.Print: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

End Class
