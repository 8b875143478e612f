Imports System.Drawing.Drawing2D

Partial Module ModLANLETRA

#Region "Amsler grid"

    ''' <summary>
    ''' Eye argument of saveAKFjpg: the same numbering as WelchesAuge (1 left, 2 right, 0 none).
    ''' </summary>
    Public Enum AKFsymbol As Integer
        NotSet = 0
        LA = 1
        RA = 2
    End Enum

    ''' <summary>
    ''' Reads the number of grid lines ([View] AmslerLines in localinifile, kept between
    ''' minimalesGesichtsfeld and maximalesGesichtsfeld) and sets AnzFelder and the field width
    ''' from it. ohneIniWert: no count is stored yet, the default maximalesGesichtsfeld is used.
    ''' The Bezier arrays are then sized by redimAmslerField.
    ''' </summary>
    Public Sub initAmslerFieldDim(Optional ByVal ohneIniWert As Boolean = False)
        Try
            WriteLog("Do ModLANLETRA.initAmslerFieldDim", 1100, 0, 0, True)
            If ohneIniWert Then
                MaxAnzFelder = maximalesGesichtsfeld
            Else
                MaxAnzFelder = CInt(mussINInt(CDbl(ReadFromIniFile(localinifile, "View", "AmslerLines", CStr(maximalesGesichtsfeld), IniRetVal.ZahlInt)),
                                              minimalesGesichtsfeld, maximalesGesichtsfeld))
            End If
            Dim alteAnzahl As Integer = UBound(AmslerBezierFeldH, 1) + 1
            AnzFelder = MaxAnzFelder
            AFeldBreite = AFeldDim / AnzFelder
            redimAmslerField(AnzFelder)
            ' A new line count empties the arrays (ReDim): they get the straight grid of that size,
            ' as does a grid that holds nothing yet (DrawAmsler's test: first control point 0).
            If alteAnzahl <> AnzFelder Or AmslerBezierFeldH(1, 1, 0).X = 0 Then
                setStraightLines(AmslerBezierFeldH, AmslerBezierFeldV, -1, -1)
                setStraightLines(AmslerBezierFeldHlA, AmslerBezierFeldVlA, -1, -1)
                setStraightLines(AmslerBezierFeldHrA, AmslerBezierFeldVrA, -1, -1)
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.initAmslerFieldDim: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds straight grid segments. The first line argument is a vertical line, the second a
    ''' horizontal one (cmdNull passes 999, LastEditLine while only the horizontal lines are shown):
    ''' -1 rebuilds every line of that direction, 999 leaves the direction alone, any other value
    ''' is the 0-based line index. Auge 0 works on the working arrays, 1 on the left-eye copy and
    ''' 2 on the right-eye copy; the working arrays follow when that eye is the one on screen.
    ''' neueMessung also empties the scotoma and metamorphopsia rows of the chosen arrays, and with
    ''' Auge 0 both eye copies as well, so a new exam starts from nothing.
    ''' Line n lies at CInt((n + 1) * AFeldBreite), segment x runs from x to x + 1 fields; the two
    ''' inner control points sit on the segment middle, as ChgAmslerFeldWerte keeps them equal.
    ''' </summary>
    Public Sub initAmslerBezier(ByRef frm As Form1, Optional ByVal VertLinie As Integer = -1, Optional ByVal HoriLinie As Integer = -1,
                                Optional ByVal Auge As Integer = 0, Optional ByVal neueMessung As Boolean = False)
        Try
            WriteLog("Do ModLANLETRA.initAmslerBezier: " & VertLinie & "/" & HoriLinie & "/" & Auge & "/" & neueMessung, 1100, 0, 0, True)
            Dim aufSchirm As Boolean = (Auge = 0)
            If Not aufSchirm And frm IsNot Nothing Then
                If Auge = 1 Then aufSchirm = frm.LA.Checked
                If Auge = 2 Then aufSchirm = frm.RA.Checked
            End If
            Select Case Auge
                Case 1
                    setStraightLines(AmslerBezierFeldHlA, AmslerBezierFeldVlA, VertLinie, HoriLinie)
                    If neueMessung Then
                        InitScotomaField(frm, scotomaLA, -1)
                        InitScotomaField(frm, scotomaLA_Meta, -1)
                    End If
                Case 2
                    setStraightLines(AmslerBezierFeldHrA, AmslerBezierFeldVrA, VertLinie, HoriLinie)
                    If neueMessung Then
                        InitScotomaField(frm, scotomaRA, -1)
                        InitScotomaField(frm, scotomaRA_Meta, -1)
                    End If
                Case Else
                    If neueMessung Then
                        setStraightLines(AmslerBezierFeldHlA, AmslerBezierFeldVlA, -1, -1)
                        setStraightLines(AmslerBezierFeldHrA, AmslerBezierFeldVrA, -1, -1)
                        InitScotomaField(frm, scotomaLA, -1)
                        InitScotomaField(frm, scotomaLA_Meta, -1)
                        InitScotomaField(frm, scotomaRA, -1)
                        InitScotomaField(frm, scotomaRA_Meta, -1)
                    End If
            End Select
            If aufSchirm Then
                setStraightLines(AmslerBezierFeldH, AmslerBezierFeldV, VertLinie, HoriLinie)
                If neueMessung Then
                    InitScotomaField(frm, scotoma, -1)
                    InitScotomaField(frm, scotoma_Meta, -1)
                    scotomaCur = 0
                    scotomaCur_Meta = 0
                End If
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.initAmslerBezier: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub setStraightLines(ByRef feldH(,,) As Point, ByRef feldV(,,) As Point, ByVal VertLinie As Integer, ByVal HoriLinie As Integer)
        Dim n As Integer = UBound(feldH, 1) + 1
        Dim li, x As Integer
        For li = 0 To n - 1
            Dim quer As Integer = CInt((li + 1) * AFeldBreite)
            For x = 0 To n - 1
                Dim a0 As Integer = CInt(x * AFeldBreite)
                Dim aM As Integer = CInt((x + 0.5) * AFeldBreite)
                Dim a3 As Integer = CInt((x + 1) * AFeldBreite)
                If HoriLinie = -1 Or HoriLinie = li Then
                    feldH(x, li, 0) = New Point(a0, quer)
                    feldH(x, li, 1) = New Point(aM, quer)
                    feldH(x, li, 2) = New Point(aM, quer)
                    feldH(x, li, 3) = New Point(a3, quer)
                End If
                If VertLinie = -1 Or VertLinie = li Then
                    feldV(x, li, 0) = New Point(quer, a0)
                    feldV(x, li, 1) = New Point(quer, aM)
                    feldV(x, li, 2) = New Point(quer, aM)
                    feldV(x, li, 3) = New Point(quer, a3)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Empties row idx of a scotoma or metamorphopsia table (centre, width, height, rotation);
    ''' -1 empties every row. DrawAmsler raises width and height of empty rows to 1 again.
    ''' </summary>
    Public Sub InitScotomaField(ByRef frm As Form1, ByRef scot(,) As Integer, ByVal idx As Integer)
        Dim i, j As Integer
        Try
            For i = 0 To UBound(scot, 1)
                If idx = -1 Or idx = i Then
                    For j = 0 To UBound(scot, 2)
                        scot(i, j) = 0
                    Next
                End If
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.InitScotomaField: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' A row counts as drawn when width + height is above 4, the test DrawAmsler uses.
    ''' </summary>
    Private Function scotomaBelegt(ByVal scot(,) As Integer, ByVal i As Integer) As Boolean
        Return scot(i, 2) + scot(i, 3) > 4
    End Function

    ''' <summary>
    ''' Returns the row of the mark under the picture-box point (x, y), or -1. The point is taken
    ''' back to grid units (ZoomFaktorAmsler) and into the mark's own unrotated frame.
    ''' </summary>
    Public Function GetCurScotoma(ByRef frm As Form1, ByVal scot(,) As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
        Dim i As Integer
        Try
            Dim px As Double = x / ZoomFaktorAmsler
            Dim py As Double = y / ZoomFaktorAmsler
            For i = 0 To UBound(scot, 1)
                If scotomaBelegt(scot, i) Then
                    Dim w As Double = -scot(i, 4) * Math.PI / 180.0
                    Dim dx As Double = px - scot(i, 0)
                    Dim dy As Double = py - scot(i, 1)
                    Dim rx As Double = dx * Math.Cos(w) - dy * Math.Sin(w)
                    Dim ry As Double = dx * Math.Sin(w) + dy * Math.Cos(w)
                    Dim ha As Double = scot(i, 2) / 2.0
                    Dim hb As Double = scot(i, 3) / 2.0
                    If (rx / ha) ^ 2 + (ry / hb) ^ 2 <= 1.0 Then Return i
                End If
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetCurScotoma: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' First empty row of a table; when all rows are drawn, the last row is reused.
    ''' </summary>
    Public Function GetScotoma1stFree(ByVal scot(,) As Integer) As Integer
        Dim i As Integer
        For i = 0 To UBound(scot, 1)
            If Not scotomaBelegt(scot, i) Then Return i
        Next
        Return UBound(scot, 1)
    End Function

    ''' <summary>
    ''' Grid line nearest to the last press (StartMouseX / StartMouseY), shifted by the same
    ''' origin offset CInt((600 / AFeldDim) * 50) that PicB1__MouseClick subtracts again, so
    ''' (iXMP - midX) * AFeldBreite there is the position of that line.
    ''' </summary>
    Public ReadOnly Property iXMP As Integer
        Get
            Return naechsteLinie(StartMouseX) + CInt((600 / AFeldDim) * 50)
        End Get
    End Property

    Public ReadOnly Property iYMP As Integer
        Get
            Return naechsteLinie(StartMouseY) + CInt((600 / AFeldDim) * 50)
        End Get
    End Property

    Private Function naechsteLinie(ByVal pixel As Integer) As Integer
        Dim n As Integer = CInt(Math.Round(pixel / ZoomFaktorAmsler / AFeldBreite))
        If n < 1 Then n = 1
        If n > AnzFelder Then n = AnzFelder
        Return n
    End Function

#End Region

#Region "Amsler results"

    ' What one direction of grid lines shows, in grid fields (one field = AmslerDegree degrees).
    Private Structure AmslerLinienMass
        Dim maxAbw As Double        ' largest distance of the drawn curve from its ideal line
        Dim maxExz As Double        ' distance of that point from the grid centre (fixation)
        Dim flaeche As Double       ' area between the curves and their ideal lines
        Dim laenge As Double        ' length of the displaced stretches
        Dim exzSumme As Double      ' sum of |distance| * length * eccentricity
        Dim minExz As Double        ' closest approach of a displaced stretch to the centre
        Dim gewFlaeche As Double    ' area weighted by 1 / (1 + eccentricity in degrees)
        Dim felder As Integer       ' segments (fields) with any displacement
    End Structure

    ' The drawn marks of one table, in fields.
    Private Structure AmslerMarkenMass
        Dim flaeche As Double       ' area of the ellipses, overlaps counted once
        Dim exz As Double           ' area-weighted eccentricity of the centres
        Dim minExz As Double        ' closest approach of an ellipse edge to the centre
        Dim gewFlaeche As Double    ' area weighted by 1 / (1 + eccentricity in degrees)
        Dim anzahl As Integer
    End Structure

    ''' <summary>
    ''' Samples every Bezier segment of one direction at t = 0, 1/4, 1/2 and 3/4 (the curve
    ''' DrawAmsler draws, not its control points) and compares it with the ideal line
    ''' CInt((line + 1) * AFeldBreite). Each sample stands for a quarter field of line length;
    ''' less than half a pixel counts as straight (the grid is stored in whole pixels).
    ''' </summary>
    Private Function messeLinien(ByVal feld(,,) As Point, ByVal horizontal As Boolean) As AmslerLinienMass
        Dim m As New AmslerLinienMass
        m.minExz = Double.MaxValue
        Dim n As Integer = UBound(feld, 1) + 1
        Dim wF As Double = AFeldBreite
        Dim c As Double = n * wF / 2
        Dim li, x, k As Integer
        For li = 0 To n - 1
            Dim ideal As Integer = CInt((li + 1) * wF)
            For x = 0 To n - 1
                Dim verschoben As Boolean = False
                For k = 0 To 3
                    Dim t As Double = k / 4.0
                    Dim b0 As Double = (1 - t) ^ 3, b1 As Double = 3 * (1 - t) ^ 2 * t
                    Dim b2 As Double = 3 * (1 - t) * t ^ 2, b3 As Double = t ^ 3
                    Dim bpx As Double = b0 * feld(x, li, 0).X + b1 * feld(x, li, 1).X + b2 * feld(x, li, 2).X + b3 * feld(x, li, 3).X
                    Dim bpy As Double = b0 * feld(x, li, 0).Y + b1 * feld(x, li, 1).Y + b2 * feld(x, li, 2).Y + b3 * feld(x, li, 3).Y
                    Dim quer As Double = If(horizontal, bpy, bpx)
                    If Math.Abs(quer - ideal) >= 0.5 Then
                        Dim d As Double = Math.Abs(quer - ideal) / wF
                        Dim exz As Double = Math.Sqrt((bpx - c) ^ 2 + (bpy - c) ^ 2) / wF
                        verschoben = True
                        m.flaeche += d * 0.25
                        m.laenge += 0.25
                        m.exzSumme += d * 0.25 * exz
                        m.gewFlaeche += d * 0.25 / (1 + exz * AmslerDegree)
                        If exz < m.minExz Then m.minExz = exz
                        If d > m.maxAbw Then
                            m.maxAbw = d
                            m.maxExz = exz
                        End If
                    End If
                Next
                If verschoben Then m.felder += 1
            Next
        Next
        If m.minExz = Double.MaxValue Then m.minExz = 0
        Return m
    End Function

    ''' <summary>
    ''' Ellipse area pi/4 * width * height per drawn row. Overlaps come from
    ''' CalcEllipsenAreaIntersection (zoomed pixels, every pair counted twice) and are taken off
    ''' once.
    ''' </summary>
    Private Function messeMarken(ByVal scot(,) As Integer) As AmslerMarkenMass
        Dim m As New AmslerMarkenMass
        m.minExz = Double.MaxValue
        Dim wF As Double = AFeldBreite
        Dim c As Double = AnzFelder * wF / 2
        Dim i As Integer
        Dim exzSumme As Double = 0
        If scot Is Nothing Then Return New AmslerMarkenMass
        For i = 0 To UBound(scot, 1)
            If scotomaBelegt(scot, i) Then
                Dim a As Double = Math.PI / 4 * scot(i, 2) * scot(i, 3) / (wF * wF)
                Dim exz As Double = Math.Sqrt((scot(i, 0) - c) ^ 2 + (scot(i, 1) - c) ^ 2) / wF
                Dim rand As Double = exz - Math.Max(scot(i, 2), scot(i, 3)) / 2 / wF
                If rand < 0 Then rand = 0
                m.anzahl += 1
                m.flaeche += a
                exzSumme += a * exz
                m.gewFlaeche += a / (1 + exz * AmslerDegree)
                If rand < m.minExz Then m.minExz = rand
            End If
        Next
        If m.anzahl = 0 Then Return New AmslerMarkenMass
        m.exz = exzSumme / m.flaeche
        If m.anzahl > 1 Then
            Dim ueber As Double = CalcEllipsenAreaIntersection(scot, False) / 2 / (ZoomFaktorAmsler * ZoomFaktorAmsler) / (wF * wF)
            If ueber > 0 And ueber < m.flaeche Then
                m.gewFlaeche = m.gewFlaeche * (m.flaeche - ueber) / m.flaeche
                m.flaeche -= ueber
            End If
        End If
        Return m
    End Function

    ''' <summary>
    ''' Method 1 (CalcMethod 0), largest deviation: per direction d is the largest distance of a
    ''' grid line from its ideal position, e the eccentricity of that point, a the area between the
    ''' bent lines and the ideal grid (degrees, square degrees). Ind1 is the larger d, Ind2 its
    ''' eccentricity, Ind3 the sum of both areas; the total is Ind1. Scotoma: area of the drawn
    ''' scotomas and the area-weighted eccentricity of their centres. mitMeta adds the area of the
    ''' metamorphopsia marks to Ind3. The text is FormatLabel1_text's; rkf gets it unrounded.
    ''' </summary>
    Public Function CalculateAmsler_1(ByRef FeldH(,,) As Point, ByRef FeldV(,,) As Point, ByVal scot(,) As Integer, ByVal scotMeta(,) As Integer,
                                      ByRef rkf As String, ByVal hori As Boolean, ByVal vert As Boolean, ByVal mitMeta As Boolean,
                                      ByVal onlyCalculation As Boolean, ByVal calcAll As Boolean, ByVal WelchesAuge As Integer,
                                      ByRef LabelTag As String, Optional ByVal unformated As Boolean = False) As String
        Try
            WriteLog("Do ModLANLETRA.CalculateAmsler_1", 1100, 0, 0, True)
            Dim g As Double = AmslerDegree
            Dim mH As New AmslerLinienMass, mV As New AmslerLinienMass
            If hori Then mH = messeLinien(FeldH, True)
            If vert Then mV = messeLinien(FeldV, False)
            Dim s As AmslerMarkenMass = messeMarken(scot)
            Dim sm As AmslerMarkenMass = messeMarken(scotMeta)

            Dim ind1 As Double = Math.Max(mH.maxAbw, mV.maxAbw) * g
            Dim ind2 As Double = If(mH.maxAbw >= mV.maxAbw, mH.maxExz, mV.maxExz) * g
            Dim ind3 As Double = (mH.flaeche + mV.flaeche) * g * g
            If mitMeta Then ind3 += sm.flaeche * g * g
            Return formatAmslerText(ind1, ind1, ind2, ind3, s.flaeche * g * g, s.exz * g, LabelTag, rkf, calcAll,
                                    mH.maxAbw * g, mV.maxAbw * g, mH.maxAbw * g, mV.maxAbw * g, mH.maxExz * g, mV.maxExz * g,
                                    mH.flaeche * g * g, mV.flaeche * g * g, s.flaeche * g * g, sm.flaeche * g * g, WelchesAuge, unformated)
        Catch ex As Exception
            WriteLog("ModLANLETRA.CalculateAmsler_1: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Method 2 (CalcMethod 1), mean deviation: per direction d is the mean distance along the
    ''' displaced stretches (area / length), e the displacement-weighted mean eccentricity (where
    ''' the distortion lies), a the number of grid fields touched, each one square field. Ind1 to
    ''' Ind3 combine both directions the same way; the total is the length of (dHori, dVert).
    ''' Scotoma as in method 1. mitMeta (the eye is marked "+") counts the metamorphopsia marks'
    ''' area into Ind3.
    ''' </summary>
    Public Function CalculateAmsler_2(ByRef FeldH(,,) As Point, ByRef FeldV(,,) As Point, ByVal scot(,) As Integer, ByVal scotMeta(,) As Integer,
                                      ByRef rkf As String, ByVal hori As Boolean, ByVal vert As Boolean, ByVal mitMeta As Boolean,
                                      ByVal onlyCalculation As Boolean, ByVal calcAll As Boolean, ByVal WelchesAuge As Integer,
                                      ByRef LabelTag As String, Optional ByVal unformated As Boolean = False) As String
        Try
            WriteLog("Do ModLANLETRA.CalculateAmsler_2", 1100, 0, 0, True)
            Dim g As Double = AmslerDegree
            Dim mH As New AmslerLinienMass, mV As New AmslerLinienMass
            If hori Then mH = messeLinien(FeldH, True)
            If vert Then mV = messeLinien(FeldV, False)
            Dim s As AmslerMarkenMass = messeMarken(scot)
            Dim sm As AmslerMarkenMass = messeMarken(scotMeta)

            Dim dH As Double = If(mH.laenge > 0, mH.flaeche / mH.laenge, 0) * g
            Dim dV As Double = If(mV.laenge > 0, mV.flaeche / mV.laenge, 0) * g
            Dim eH As Double = If(mH.flaeche > 0, mH.exzSumme / mH.flaeche, 0) * g
            Dim eV As Double = If(mV.flaeche > 0, mV.exzSumme / mV.flaeche, 0) * g
            Dim laenge As Double = mH.laenge + mV.laenge
            Dim flaeche As Double = mH.flaeche + mV.flaeche
            Dim ind1 As Double = If(laenge > 0, flaeche / laenge, 0) * g
            Dim ind2 As Double = If(flaeche > 0, (mH.exzSumme + mV.exzSumme) / flaeche, 0) * g
            Dim ind3 As Double = (mH.felder + mV.felder) * g * g
            If mitMeta Then ind3 += sm.flaeche * g * g
            Return formatAmslerText(Math.Sqrt(dH * dH + dV * dV), ind1, ind2, ind3, s.flaeche * g * g, s.exz * g, LabelTag, rkf, calcAll,
                                    mH.maxAbw * g, mV.maxAbw * g, dH, dV, eH, eV, mH.felder * g * g, mV.felder * g * g,
                                    s.flaeche * g * g, sm.flaeche * g * g, WelchesAuge, unformated)
        Catch ex As Exception
            WriteLog("ModLANLETRA.CalculateAmsler_2: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Method 3 (CalcMethod 2), weighted towards fixation: every displaced piece of line counts
    ''' its area divided by (1 + its distance from the grid centre in degrees), so a bend next to
    ''' the fixation point weighs more than the same bend in the periphery. Per direction d is that
    ''' weighted area, e the closest approach of the distortion to the centre, a the plain area.
    ''' Ind1 = dHori + dVert (also the total), Ind2 the smaller e, Ind3 both areas. The scotoma
    ''' index is weighted the same way, its eccentricity is the closest ellipse edge, and its
    ''' area is plain. mitMeta adds the metamorphopsia marks' area to Ind3.
    ''' </summary>
    Public Function CalculateAmsler_3(ByRef FeldH(,,) As Point, ByRef FeldV(,,) As Point, ByVal scot(,) As Integer, ByVal scotMeta(,) As Integer,
                                      ByRef rkf As String, ByVal hori As Boolean, ByVal vert As Boolean, ByVal mitMeta As Boolean,
                                      ByVal onlyCalculation As Boolean, ByVal calcAll As Boolean, ByVal WelchesAuge As Integer,
                                      ByRef LabelTag As String, Optional ByVal unformated As Boolean = False) As String
        Try
            WriteLog("Do ModLANLETRA.CalculateAmsler_3", 1100, 0, 0, True)
            Dim g As Double = AmslerDegree
            Dim mH As New AmslerLinienMass, mV As New AmslerLinienMass
            If hori Then mH = messeLinien(FeldH, True)
            If vert Then mV = messeLinien(FeldV, False)
            Dim s As AmslerMarkenMass = messeMarken(scot)
            Dim sm As AmslerMarkenMass = messeMarken(scotMeta)

            Dim dH As Double = mH.gewFlaeche * g * g
            Dim dV As Double = mV.gewFlaeche * g * g
            Dim ind2 As Double = 0
            If mH.laenge > 0 And mV.laenge > 0 Then
                ind2 = Math.Min(mH.minExz, mV.minExz) * g
            ElseIf mH.laenge > 0 Then
                ind2 = mH.minExz * g
            ElseIf mV.laenge > 0 Then
                ind2 = mV.minExz * g
            End If
            Dim ind3 As Double = (mH.flaeche + mV.flaeche) * g * g
            If mitMeta Then ind3 += sm.flaeche * g * g
            Dim scotExz As Double = If(s.anzahl > 0, s.minExz, 0) * g
            Return formatAmslerText(dH + dV, dH + dV, ind2, ind3, s.gewFlaeche * g * g, scotExz, LabelTag, rkf, calcAll,
                                    mH.maxAbw * g, mV.maxAbw * g, dH, dV, mH.minExz * g, mV.minExz * g,
                                    mH.flaeche * g * g, mV.flaeche * g * g, s.flaeche * g * g, sm.flaeche * g * g, WelchesAuge, unformated)
        Catch ex As Exception
            WriteLog("ModLANLETRA.CalculateAmsler_3: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function

    Private Function formatAmslerText(ByVal gesamt As Double, ByVal ind1 As Double, ByVal ind2 As Double, ByVal ind3 As Double,
                                      ByVal scotIndex As Double, ByVal scotExz As Double, ByRef LabelTag As String, ByRef rkf As String,
                                      ByVal calcAll As Boolean, ByVal maxX As Double, ByVal maxY As Double,
                                      ByVal dH As Double, ByVal dV As Double, ByVal eH As Double, ByVal eV As Double,
                                      ByVal aH As Double, ByVal aV As Double, ByVal scotArea As Double, ByVal metaArea As Double,
                                      ByVal WelchesAuge As Integer, ByVal unformated As Boolean) As String
        Dim tagRoh As String = ""
        rkf = FormatLabel1_text(gesamt, ind1, ind2, ind3, scotIndex, scotExz, tagRoh, False, maxX, maxY, dH, dV, eH, eV, aH, aV,
                                scotArea, metaArea, WelchesAuge, True)
        Return FormatLabel1_text(gesamt, ind1, ind2, ind3, scotIndex, scotExz, LabelTag, calcAll, maxX, maxY, dH, dV, eH, eV, aH, aV,
                                 scotArea, metaArea, WelchesAuge, unformated)
    End Function

#End Region

#Region "patient values"

    ''' <summary>
    ''' currentPatValues holds MyDeli-separated fields: 0 left-eye result, 1 right-eye result,
    ''' 2 patient name. A missing field reads as "".
    ''' </summary>
    Public Function getCurrentPatValues(ByVal idx As Integer) As String
        Dim teile() As String = Split(currentPatValues, MyDeli)
        If idx < 0 Or idx > UBound(teile) Then Return ""
        Return teile(idx)
    End Function

    ''' <summary>
    ''' Sets field idx of currentPatValues (anhaengen appends instead). "%INIT%" stands for the
    ''' zero result, the same text ModLANLETRA.TreeAdd writes for an eye without values.
    ''' </summary>
    Public Sub chgCurrentPatValues(ByVal idx As Integer, ByVal wert As String, Optional ByVal anhaengen As Boolean = False)
        Try
            Dim teile() As String = Split(currentPatValues, MyDeli)
            If UBound(teile) < Math.Max(idx, 4) Then ReDim Preserve teile(Math.Max(idx, 4))
            If wert = "%INIT%" Then
                wert = St(26) & DelimDP & St(wWidAdd) & " 0" & deciDelim & "000" & dDelim _
                    & St(210) & DelimDP & "0" & deciDelim & "00" & dDelim _
                    & St(211) & DelimDP & "0" & deciDelim & "00" & dDelim _
                    & St(212) & DelimDP & "0" & deciDelim & "00" & dDelim _
                    & St(121) & " 0" & deciDelim & "000"
            End If
            If anhaengen Then
                teile(idx) = teile(idx) & wert
            Else
                teile(idx) = wert
            End If
            currentPatValues = Join(teile, MyDeli)
        Catch ex As Exception
            WriteLog("ModLANLETRA.chgCurrentPatValues: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' An empty master record: every text "", not deleted, reminder level 0.
    ''' </summary>
    Public Function initStammPatData() As StammPatDataStrk
        Dim s As New StammPatDataStrk
        s.KdNr = "" : s.Salutation = "" : s.Title = "" : s.Vorname = "" : s.NachName = ""
        s.BDay = "" : s.Sex = "" : s.Strasse = "" : s.Plz = "" : s.Ort = ""
        s.EMail = "" : s.Tel = "" : s.Mobile = ""
        s.deleted = False
        s.reminderlevel = 0
        Return s
    End Function

    ''' <summary>
    ''' The display name and the text hashed into the master-data key: NachName &amp; ", " &amp;
    ''' Vorname. Without a first name only the surname remains (so splitName gives back the same
    ''' parts); with neither it is "".
    ''' </summary>
    Public Function getName(ByVal NachName As String, ByVal Vorname As String) As String
        Dim n As String = Trim(cvtNothingStr(NachName))
        Dim v As String = Trim(cvtNothingStr(Vorname))
        If v.Length = 0 Then Return n
        Return n & DelimNames & v
    End Function

    ''' <summary>
    ''' Splits "Nachname, Vorname" at the first comma. mitKdNr looks the client number up in the
    ''' master data (getMasterDataKdNr, by name hash).
    ''' </summary>
    Public Function splitName(ByVal Namen As String, Optional ByVal mitKdNr As Boolean = False) As StammPatDataStrk
        Dim s As StammPatDataStrk = initStammPatData()
        Try
            Dim t As String = Trim(cvtNothingStr(Namen))
            Dim p As Integer = InStr(t, ",")
            If p > 0 Then
                s.NachName = Trim(Left(t, p - 1))
                s.Vorname = Trim(Mid(t, p + 1))
            Else
                s.NachName = t
            End If
            If mitKdNr And (s.NachName.Length > 0 Or s.Vorname.Length > 0) Then
                s.KdNr = cvtNothingStr(getMasterDataKdNr(s.NachName, s.Vorname))
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.splitName: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Tidies a typed name into the getName form: spaces collapsed, "Nachname, Vorname" around
    ''' the first comma. Umwandlung is a VbStrConv value applied to both parts (3 = ProperCase,
    ''' 0 = leave the case).
    ''' </summary>
    Public Function formatNameText(ByVal Namen As String, Optional ByVal Umwandlung As Integer = 0) As String
        Try
            Dim t As String = Trim(cvtNothingStr(Namen))
            Do While InStr(t, "  ") > 0
                t = Replace(t, "  ", " ")
            Loop
            Dim s As StammPatDataStrk = splitName(t, False)
            If Umwandlung <> 0 Then
                s.NachName = StrConv(s.NachName, CType(Umwandlung, VbStrConv))
                s.Vorname = StrConv(s.Vorname, CType(Umwandlung, VbStrConv))
            End If
            Return getName(s.NachName, s.Vorname)
        Catch ex As Exception
            WriteLog("ModLANLETRA.formatNameText: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return cvtNothingStr(Namen)
        End Try
    End Function

    ''' <summary>
    ''' Masks a name for display: in every word the first sichtbar characters stay, the next
    ''' anzahl characters (-1: the rest of the word) become Zeichen. Separators stay as they are.
    ''' </summary>
    Public Function MaskAText(ByVal Text As String, ByVal sichtbar As Integer, ByVal anzahl As Integer, ByVal Zeichen As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim pos As Integer = 0
        For Each ch As Char In cvtNothingStr(Text)
            If Char.IsLetterOrDigit(ch) Then
                If pos >= sichtbar And (anzahl = -1 Or pos < sichtbar + anzahl) Then
                    sb.Append(Zeichen)
                Else
                    sb.Append(ch)
                End If
                pos += 1
            Else
                sb.Append(ch)
                pos = 0
            End If
        Next
        Return sb.ToString
    End Function

#End Region

#Region "MacuFix"

    ' Class (row number from the file name) of each loaded card picture, parallel to bitMapsMacuFix.
    Private MfBildKlasse() As Integer
    Private MfLaeuft As Boolean = False
    ' The window of the running test, for the answer buttons.
    Private MfForm As Form1

    ''' <summary>
    ''' Creates the answer buttons (maxButtons, laid out by Form1Resize) and puts them and the
    ''' answer-time bar on the form.
    ''' </summary>
    Public Sub addMacuFixControls(ByRef frm As Form1)
        Try
            ' Controls of a closed window are disposed with it: a new window gets new ones.
            If myMacuFixButtons Is Nothing OrElse myMacuFixButtons(0).IsDisposed Then MacufixErzeugeButtons()
            If MfproBarTimer.IsDisposed Then MfproBarTimer = New MyProgressBar
            For Each b As Button In myMacuFixButtons
                If Not frm.Controls.Contains(b) Then frm.Controls.Add(b)
                b.Visible = (PrgMode = 3)
                b.BringToFront()
            Next
            If Not frm.Controls.Contains(MfproBarTimer) Then frm.Controls.Add(MfproBarTimer)
        Catch ex As Exception
            WriteLog("ModLANLETRA.addMacuFixControls: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub MacufixErzeugeButtons()
        Dim i As Integer
        ReDim myMacuFixButtons(maxButtons - 1)
        For i = 0 To maxButtons - 1
            myMacuFixButtons(i) = New Button
            myMacuFixButtons(i).Tag = i
            myMacuFixButtons(i).BackgroundImageLayout = ImageLayout.Stretch
            ' A blank card until MacufixZeigeKarte puts a picture on it: CheckBox2 inverts every card's picture.
            myMacuFixButtons(i).BackgroundImage = New Bitmap(1, 1)
            myMacuFixButtons(i).Visible = False
            AddHandler myMacuFixButtons(i).Click, AddressOf MacufixButtonClick
        Next
    End Sub

    ''' <summary>
    ''' After getGraphicsMacuFix: notes the class of every loaded picture (same file list, same
    ''' order) and shows a standard card (class MfimgNoYStandard) on every button, inverted when
    ''' invers is set.
    ''' </summary>
    Public Sub MacufixInitButtons(ByVal invers As Boolean)
        Try
            Dim files() As String = GetSubFiles(MyDocFolder & MfusedFolder, "*.jpg", 0, True, False)
            Dim i As Integer
            ReDim MfBildKlasse(UBound(files))
            For i = 0 To UBound(files)
                Dim teile() As String = Split(GetFileName(files(i), False, "\", False, 0), "_")
                If UBound(teile) > 0 Then MfBildKlasse(i) = CInt(Val(teile(1)))
            Next
            If myMacuFixButtons Is Nothing Then MacufixErzeugeButtons()
            For i = 0 To UBound(myMacuFixButtons)
                MacufixZeigeKarte(myMacuFixButtons(i), MfimgNoYStandard, invers)
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.MacufixInitButtons: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ' Puts a random picture of class klasse (or of the nearest class there is) on the button.
    Private Sub MacufixZeigeKarte(ByVal b As Button, ByVal klasse As Integer, ByVal invers As Boolean)
        If bitMapsMacuFix Is Nothing Or MfBildKlasse Is Nothing Then Exit Sub
        Dim kandidaten As New List(Of Integer)
        Dim abstand As Integer = Integer.MaxValue
        Dim i As Integer
        For i = 0 To Math.Min(UBound(MfBildKlasse), UBound(bitMapsMacuFix))
            Dim d As Integer = Math.Abs(MfBildKlasse(i) - klasse)
            If d < abstand Then
                abstand = d
                kandidaten.Clear()
            End If
            If d = abstand Then kandidaten.Add(i)
        Next
        If kandidaten.Count = 0 Then Exit Sub
        Dim bild As Bitmap = bitMapsMacuFix(kandidaten(CInt(clsCrypto.GenRandomInt(0, kandidaten.Count - 1))))
        If invers Then
            b.BackgroundImage = clsBitmaps.invertBitmap(New Bitmap(bild))
        Else
            b.BackgroundImage = New Bitmap(bild)
        End If
    End Sub

    ''' <summary>
    ''' Start button: starts a run, or ends the running one (caption St(260) while running). A run
    ''' shows on every card one distorted picture of class MfKlasse1 among standard pictures of
    ''' class MfKlasse0; the patient picks the odd one. The test class starts startclassDiff above
    ''' the standard and moves one class down after a right answer and one up after a wrong or
    ''' missing one (MacuFixNewCard). At the end the result class is shown and saved.
    ''' </summary>
    Public Sub MacufixClickStartButton(ByRef frm As Form1)
        Try
            If MfLaeuft Then
                MfLaeuft = False
                frm.Timer1macufix.Enabled = False
                frm.Timer1Ablaufmacufix.Enabled = False
                MfproBarTimer.Value = MfproBarTimer.Minimum
                ' The card on screen has no answer: it is not counted.
                If MfCardcounter >= 0 Then
                    If MfErgebnisse(MfCardcounter) = 0 Then
                        MfWelcheWieOft0(MfErgebnis_Klassen(MfCardcounter)) -= 1
                        MfCardcounter -= 1
                    End If
                End If
                ' From here on the counter is the number of answered cards.
                MfCardcounter += 1
                frm.btnStart.Text = St(374)
                SetChangeControls(frm, True)
                If MfCardcounter > 0 Then
                    frm.lblValues.Text = rtvResultMacufix()
                    saveResultsMacuFix(frm)
                End If
                Exit Sub
            End If

            ' The cards are loaded by getGraphicsMacuFix (start-up with AvailFunct(2), card set
            ' choice); without them there is nothing to show.
            If bitMapsMacuFix Is Nothing Or MfBildKlasse Is Nothing Or MfWelcheWieOft0 Is Nothing Then Exit Sub
            Array.Clear(MfErgebnisse, 0, MfErgebnisse.Length)
            Array.Clear(MfErgebnis_Klassen, 0, MfErgebnis_Klassen.Length)
            Array.Clear(Mfreakt, 0, Mfreakt.Length)
            Array.Clear(MfCard_Klassen, 0, MfCard_Klassen.Length)
            Array.Clear(MfWelcheWieOft0, 0, MfWelcheWieOft0.Length)
            Array.Clear(MfWelcheWieOft1, 0, MfWelcheWieOft1.Length)
            MfCardcounter = -1
            MfreaktMittel = 0
            MfcSum = 0 : MfnSum = 0 : MfeSum = 0 : MfFPsum = 0
            MfKlasse0 = MfimgNoYStandard
            MfKlasse1 = Math.Min(MfImgY, MfKlasse0 + startclassDiff)
            MfLaeuft = True
            MfForm = frm
            frm.btnStart.Text = St(260)
            SetChangeControls(frm, False)
            frm.btnStart.Enabled = True
            MfproBarTimer.Minimum = 0
            MfproBarTimer.Maximum = StartTInterval
            frm.Timer1macufix.Interval = StartTInterval
            frm.Timer1Ablaufmacufix.Interval = 100
            MacuFixNewCard(frm)
        Catch ex As Exception
            WriteLog("ModLANLETRA.MacufixClickStartButton: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the answer to the card on screen into account and shows the next card. The run ends
    ''' after minimalMacufixRuns cards with at least minimalMacufixKorrekt right answers, or when
    ''' the result arrays are full.
    ''' </summary>
    Public Sub MacuFixNewCard(ByRef frm As Form1)
        Try
            If Not MfLaeuft Then Exit Sub
            If MfCardcounter >= 0 Then
                Select Case MfErgebnisse(MfCardcounter)
                    Case MfResCor
                        MfcSum += 1
                        MfKlasse1 = Math.Max(MfKlasse0 + 1, MfKlasse1 - 1)
                    Case MfResErr
                        MfeSum += 1
                        MfKlasse1 = Math.Min(MfImgY, MfKlasse1 + 1)
                    Case Else
                        MfnSum += 1
                        MfKlasse1 = Math.Min(MfImgY, MfKlasse1 + 1)
                End Select
                If (MfCardcounter + 1 >= minimalMacufixRuns And MfcSum >= minimalMacufixKorrekt) Or MfCardcounter + 1 >= MaxPwdCount Then
                    MacufixClickStartButton(frm)
                    Exit Sub
                End If
            End If
            MfCardcounter += 1
            Dim ungleich As Integer = CInt(clsCrypto.GenRandomInt(0, UBound(myMacuFixButtons)))
            Dim i As Integer
            For i = 0 To UBound(myMacuFixButtons)
                Dim k As Integer = If(i = ungleich, MfKlasse1, MfKlasse0)
                MfCard_Klassen(MfCardcounter, i) = CByte(k)
                MacufixZeigeKarte(myMacuFixButtons(i), k, frm.CheckBox2.Checked)
            Next
            MfErgebnis_Klassen(MfCardcounter) = CByte(MfKlasse1)
            MfErgebnisse(MfCardcounter) = 0
            If MfKlasse1 <= UBound(MfWelcheWieOft0) Then MfWelcheWieOft0(MfKlasse1) += 1
            HasChangedMacuFix = True
            MfProBarTicks = GetTickCount()
            frm.Timer1macufix.Enabled = False
            frm.Timer1macufix.Enabled = True
            frm.Timer1Ablaufmacufix.Enabled = True
        Catch ex As Exception
            WriteLog("ModLANLETRA.MacuFixNewCard: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ' Answer button: right when the picked button shows the card's test class.
    Private Sub MacufixButtonClick(sender As Object, e As EventArgs)
        Try
            If Not MfLaeuft Or MfCardcounter < 0 Then Exit Sub
            If MfErgebnisse(MfCardcounter) <> 0 Then Exit Sub
            Dim idx As Integer = CInt(CType(sender, Button).Tag)
            Dim frm As Form1 = MfForm
            Mfreakt(MfCardcounter) = GetTickCount() - MfProBarTicks
            MacuFixCalcReactMiddle()
            If MfCard_Klassen(MfCardcounter, idx) = MfErgebnis_Klassen(MfCardcounter) And MfKlasse0 <> MfErgebnis_Klassen(MfCardcounter) Then
                MfErgebnisse(MfCardcounter) = CByte(MfResCor)
                MfWelcheWieOft1(MfErgebnis_Klassen(MfCardcounter)) += 1
            Else
                MfErgebnisse(MfCardcounter) = CByte(MfResErr)
            End If
            MacuFixNewCard(frm)
        Catch ex As Exception
            WriteLog("ModLANLETRA.MacufixButtonClick: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Mean reaction time in ms over the cards so far that have one.
    ''' </summary>
    Public Sub MacuFixCalcReactMiddle()
        Dim i, n As Integer
        Dim summe As Long = 0
        For i = 0 To Math.Min(MfCardcounter, UBound(Mfreakt))
            If Mfreakt(i) > 0 Then
                summe += Mfreakt(i)
                n += 1
            End If
        Next
        If n > 0 Then MfreaktMittel = CInt(summe / n) Else MfreaktMittel = 0
    End Sub

    ''' <summary>
    ''' Result class of a run: the lowest card class shown at least twice and recognised in at
    ''' least obererGrenzLimit percent of its showings (MfWelcheWieOft1 / MfWelcheWieOft0). When no
    ''' class reaches it, the highest class MfImgY; with no card shown 0.
    ''' </summary>
    Public Function MacufixCalculateresultKlasse() As Integer
        Dim c As Integer
        Dim gezeigt As Integer = 0
        MfresKlasse = 0
        If MfWelcheWieOft0 Is Nothing Or MfWelcheWieOft1 Is Nothing Then Return 0
        For c = 0 To UBound(MfWelcheWieOft0)
            gezeigt += MfWelcheWieOft0(c)
        Next
        If gezeigt = 0 Then Return 0
        MfresKlasse = MfImgY
        For c = 0 To Math.Min(UBound(MfWelcheWieOft0), UBound(MfWelcheWieOft1))
            If MfWelcheWieOft0(c) >= 2 Then
                If MfWelcheWieOft1(c) * 100.0 / MfWelcheWieOft0(c) >= obererGrenzLimit Then
                    MfresKlasse = c
                    Exit For
                End If
            End If
        Next
        Return MfresKlasse
    End Function

#End Region

End Module

Public Module Statistik

    ''' <summary>
    ''' Least-squares line y = a * x + b through the pairs (x(i), y(i)) of the common length; r is
    ''' the correlation coefficient. Fewer than two points or all x equal give a = b = r = 0.
    ''' </summary>
    Public Sub LinearRegression(ByVal x() As Double, ByVal y() As Double, ByRef a As Double, ByRef b As Double, ByRef r As Double)
        a = 0 : b = 0 : r = 0
        If x Is Nothing Or y Is Nothing Then Exit Sub
        Dim n As Integer = Math.Min(x.Length, y.Length)
        If n < 2 Then Exit Sub
        Dim i As Integer
        Dim sx, sy, sxx, sxy, syy As Double
        For i = 0 To n - 1
            sx += x(i) : sy += y(i)
            sxx += x(i) * x(i) : sxy += x(i) * y(i) : syy += y(i) * y(i)
        Next
        Dim qx As Double = n * sxx - sx * sx
        Dim qy As Double = n * syy - sy * sy
        If qx = 0 Then Exit Sub
        a = (n * sxy - sx * sy) / qx
        b = (sy - a * sx) / n
        If qy > 0 Then r = (n * sxy - sx * sy) / Math.Sqrt(qx * qy)
    End Sub

End Module
