' Shows a Windows Forms window that hosts a WPF 3D view (UserControl3D inside an ElementHost) and
' turns the grid-line curves returned by AmslerBezierFeldH and AmslerBezierFeldV into a smoothed
' height surface with coordinate axes. The constructor sizes the Surface3d grid from the
' Resolution setting. Form_load then creates the camera, fills Surface3d through Amsler2Surface,
' meshes it in CreateSurface and adds the axes in CreateCoordinates; the axes read the finished
' grid, so that order must hold. Amsler2Surface fills gaps with CalcMittelwert and smooths with
' Bezier evaluation in CalcCasteljau. After that, TimerKeyDown polls the keyboard every 50 ms and
' moves the camera through the shared values CameraPhi, CameraTheta, CameraR and CameraX, which
' PositionCamera turns into a camera position; printing and JPEG export pause that polling through
' noKeyCtrl.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Media3D
Imports ExtensionMethods
Imports WebCam_Capture
Imports System.Drawing.Drawing2D

Public Class Grafik3D


    ''' <summary>
    ''' Host that Form_load actually puts on the form with UsrControl3D as its child; FormClosing
    ''' removes and disposes it, so it must be set before the form can close.
    ''' </summary>
    Dim elemHost As Forms.Integration.ElementHost = Nothing
    ''' <summary>
    ''' WPF control that owns mainViewport and the background gradient stops; it is also the visual
    ''' that Print3D prints and crtJPG renders.
    ''' </summary>
    Dim UsrControl3D As New UserControl3D
    Dim eHost As New Forms.Integration.ElementHost
    ''' <summary>
    ''' Right-hand factor that CalculateProjectionMatrix multiplies onto m_projMatrix to form
    ''' m_totalMatrix.
    ''' </summary>
    Public m_viewMatrix As Matrix3D
    Private m_movePoint As Point

    ''' <summary>
    ''' Step count for Timer1_Tick; taken Mod 360 so it can be used directly as an angle in degrees.
    ''' </summary>
    Dim tickCounter As Integer = 0
    ''' <summary>
    ''' The single child added to mainViewport; its Content is MainModel3Dgroup, so a Transform set
    ''' here (Timer1_Tick, CreateDice) moves the surface and the axes together.
    ''' </summary>
    Dim visualModel As New ModelVisual3D
    ''' <summary>
    ''' Rotation objects with angle 0 until Timer1_Tick changes them; CreateDice wraps them in
    ''' transformGroup so a later angle change shows up without rebuilding geometry.
    ''' </summary>
    Dim RotationX As New AxisAngleRotation3D(New Vector3D(1, 0, 0), 0)
    Dim RotationY As New AxisAngleRotation3D(New Vector3D(0, 1, 0), 0)
    Dim RotationZ As New AxisAngleRotation3D(New Vector3D(0, 0, 1), 0)
    Dim TranslateZ As New TranslateTransform3D
    Dim transformGroup As New Transform3DGroup
    ''' <summary>
    ''' Height scale applied to each normalized line deviation in Amsler2Surface (Ba and Ea);
    ''' doubling it doubles every peak of the surface.
    ''' </summary>
    Dim Amp As Integer = 50
    ''' <summary>
    ''' Grid points per field along one axis. For example, with AnzFelder = 10 this gives 100/10 - 1
    ''' = 9; the constructor recomputes it from the Resolution setting.
    ''' </summary>
    Dim gran As Integer = CInt(100 / AnzFelder - 1)
    ''' <summary>
    ''' Highest index of Surface3d in each dimension. With 10 fields of 9 points it is 89, so the
    ''' grid holds 90 x 90 points.
    ''' </summary>
    Dim SurfaceDim As Integer = AnzFelder * gran - 1
    ''' <summary>
    ''' First index drives X and second index drives Z (see Amsler2Surface); CreateSurface depends
    ''' on that layout when it builds cell corners.
    ''' </summary>
    Dim Surface3d(SurfaceDim, SurfaceDim) As Point3D
    ''' <summary>
    ''' Pixel tolerance: a control point lying within this distance of its nominal line counts as
    ''' zero deviation.
    ''' </summary>
    Dim xyTol As Integer = 1
    Dim geometryFront As New GeometryModel3D
    Dim geometryBack As New GeometryModel3D
    Dim geometryRight As New GeometryModel3D
    Dim geometryLeft As New GeometryModel3D
    Dim geometryTop As New GeometryModel3D
    Dim geometryBottom As New GeometryModel3D
    Dim ResultModel3DGroup As New Model3DGroup
    ''' <summary>
    ''' Start values of the spherical camera: elevation pi/10 (18 degrees), azimuth pi/4.1 and
    ''' distance 6. The Home key in TimerKeyDown_Tick resets to the same numbers, so change both
    ''' places together.
    ''' </summary>
    Dim CameraPhi As Double = 0.5 * Math.PI / 5
    Dim CameraTheta As Double = Math.PI / 4.1
    Dim CameraR As Double = 6
    Dim CameraX As Double = 0
    Dim TheCamera As PerspectiveCamera
    ''' <summary>
    ''' Coarse angle steps per 50 ms key tick; holding Shift uses a tenth of them.
    ''' </summary>
    Const CameraDPhi As Double = 0.1
    Const CameraDTheta As Double = 0.1
    Const CameraDR As Double = 0.1
    ''' <summary>
    ''' Receives the surface mesh and the axis geometry in Form_load and becomes visualModel's
    ''' content.
    ''' </summary>
    Dim MainModel3Dgroup As New Model3DGroup
    Dim Coordinates3Dgroup As New Model3DGroup
    ''' <summary>
    ''' m_totalMatrix is m_projMatrix followed by m_viewMatrix; VertexToScreenPt uses it to map
    ''' model points to viewport pixels.
    ''' </summary>
    Public m_projMatrix As Matrix3D
    Public m_totalMatrix As Matrix3D
    ''' <summary>
    ''' Colors and brushes used when building geometry; changing them after Form_load has no effect
    ''' on meshes already created.
    ''' </summary>
    Public SurfaceColor As SolidColorBrush = Brushes.Orange
    Public CoordinatesColor As Color = Colors.Red
    Public CoordinatesBrushColor As SolidColorBrush = Brushes.Red
    ''' <summary>
    ''' Gradient stops for the viewport background, copied onto UsrControl3D in Form_load.
    ''' </summary>
    Public backGroundCol1 As Color = BasicFunc.mediaHexToRbg("#FFAAECF7")                          ' hellBlau
    Public backGroundCol2 As Color = BasicFunc.mediaHexToRbg("#FFAAE5D9")                          ' hellGrün
    ''' <summary>
    ''' Shared X and Z position of the axis origin; Amsler2Surface overwrites the constructor value
    ''' with the grid corner Surface3d(0, 0).X, and CreateCoordinates reads it.
    ''' </summary>
    Public xy_Ursprung As Double = 0.0
    ''' <summary>
    ''' Magnitudes below this are snapped to exactly 0; CalcMittelwert treats exact zeros as gaps,
    ''' so this snap decides which points get interpolated.
    ''' </summary>
    Public minTol As Double = 0.00001
    ''' <summary>
    ''' Set while a print or save dialog runs so that the still-running key timer does not start
    ''' another print or save while the key is held.
    ''' </summary>
    Public noKeyCtrl As Boolean = False
    Public pnl As New System.Windows.Forms.Panel
    ''' <summary>
    ''' Form that was active when this window was constructed; used as the owner of the message
    ''' boxes in Print3D.
    ''' </summary>
    Dim MsgBoxO As System.Windows.Forms.Form

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        BasicFunc.ClearKeyBuffer()
        Me.Opacity = WinOpacity
        Exp3DAnzeige = True                                         ' Koordinaten werden exponentiell angezeigt
        ' The key timer stays off until Form_load has built the scene, so no camera move can reach
        ' a camera that does not exist yet.
        TimerKeyDown.Enabled = False
        TimerKeyDown.Interval = 50
        ' Initial axis origin: the first control point's X moved to the field centre and divided
        ' by the field size; Amsler2Surface later replaces it.
        xy_Ursprung = (AmslerBezierFeldH(0, 0, 0).X - AFeldDim / 2) / AFeldDim
        ' Default "1"; when true, TimerKeyDown_Tick reacts to keys even when another window is
        ' active.
        cb3DKeySyncVal = CBool(BasicFunc.ReadFromIniFile(localinifile, "Grafik3D", "cb3DKeySyncVal", "1", IniRetVal.Logisch, "", 0))
        Save3DToolStripMenuItem.Text = St(288)
        Print3DToolStripMenuItem.Text = St(313)


        ' The field initializers sized the grid for a resolution of 100, so gran, SurfaceDim and
        ' Surface3d are recomputed here from the stored setting before any surface code runs.
        Dim Resolution As Integer = CInt(BasicFunc.ReadFromIniFile(localinifile, "Grafik3D", "Resolution", "100", IniRetVal.ZahlInt, "", 0))
        gran = CInt(Resolution / AnzFelder - 1)
        SurfaceDim = AnzFelder * gran - 1
        ReDim Surface3d(SurfaceDim, SurfaceDim)
        ' MsgBoxO is captured during construction, before this form is shown, so it refers to the
        ' caller's window.
        MsgBoxO = ActiveForm

    End Sub

    ''' <summary>
    ''' Fills the Y value of every Surface3d point. Horizontal grid lines give deviations that are
    ''' spread along each row into ke; vertical lines do the same along the columns into kw. Each
    ''' array is gap-filled and Bezier-smoothed across the lines, the two are averaged, optionally
    ''' pushed by a logarithmic offset, and smoothed once more into Surface3d.
    ''' </summary>
    Function Amsler2Surface() As Boolean
        On Error GoTo L0

        Dim comp As Boolean
        Dim gb As Boolean
        Dim pt As Integer
        Dim zp, z1 As Integer
        Dim xs As Integer
        Dim hresult As Boolean
        Dim B() As Double
        Dim step3D As Double
        Dim xw, yw, xwS, ywS, dzw As Double
        Dim xs1, ys1, xs2, ys2 As Integer
        Dim a1, b1, xh, yv As Integer
        Dim Aa() As Double = {0.0, 0.0, 0.0, 0.0}
        Dim Ba() As Double = {0.0, 0.0, 0.0, 0.0}
        Dim Da() As Double = {0.0, 0.0, 0.0, 0.0}
        Dim Ea() As Double = {0.0, 0.0, 0.0, 0.0}
        Dim Ca() As Double = {0.0, 0.0, 0.0, 0.0}
        Dim Ga() As Double = {0.0, 0.0, 0.0, 0.0}
        Dim Ha() As Double

        ' ke holds heights from the horizontal lines and kw those from the vertical lines, both on
        ' the Surface3d grid; only one row or column per field band is set directly, the rest is
        ' filled later.
        Dim ke(SurfaceDim, SurfaceDim) As Double
        Dim kw(SurfaceDim, SurfaceDim) As Double
        pt = 0 : xs = 0 : xh = 0 : yv = 0
        ' step3D is the fraction of a field covered by one grid step, e.g. 1/9 for gran = 9.
        yw = 0 : xw = 0 : step3D = 1 / gran
        xwS = 0 : ywS = 0 : xs1 = 0 : ys1 = 0 : a1 = 0 : b1 = 0
        Dim ExpMittelwert, dExp As Double
        ReDim Ha(SurfaceDim)
        ys2 = 0
        xs2 = 0
        ' Spacing between neighbouring grid points in model units.
        dzw = 0.05
        ' B carries AnzFelder * gran + 1 values, one per grid position along a line plus the end
        ' point, and is reused for every line.
        ReDim B(AnzFelder * gran)
        ' comp is true when gran is even; it selects the divisor so the first half of a field
        ' still lands exactly on the second control point.
        comp = ((gran Mod 2) = 0)
        gb = False
        ' Lays out X and Z only; they depend on the first and second index alone, which gives a
        ' regular square grid centred on 0.
        For z1 = 0 To AnzFelder - 1
            For xs = 0 To AnzFelder - 1
                For yv = 0 To gran - 1
                    yw = yv * step3D
                    For xh = 0 To gran - 1
                        xw = xh * step3D
                        xs1 = xh + xs * gran
                        ys1 = yv + z1 * gran
                        ' With 90 points per side and spacing 0.05, index 0 maps to -2.25 and
                        ' index 89 maps to 2.2.
                        Surface3d(xs1, ys1).X = (xs1 - (AnzFelder * gran) / 2) * dzw
                        Surface3d(xs1, ys1).Z = (ys1 - (AnzFelder * gran) / 2) * dzw
                    Next
                Next
            Next
        Next
        ' The grid corner becomes the axis origin used by CreateCoordinates.
        xy_Ursprung = Surface3d(0, 0).X     'Ursprung
        For z1 = 0 To AnzFelder - 1
            For xs = 0 To AnzFelder - 1
                ' sichtbare Gitterpunkte berechnen
                ' x-Richtung
                pt = 0
                ' Reads the four control points of this field's horizontal curve; each Y is turned
                ' into a height deviation from the nominal line.
                Do
                    ' ys2 is the nominal pixel row of horizontal line z1, rounded to a whole
                    ' pixel.
                    ys2 = CInt(CInt(Math.Round((z1 + 1) * AFeldBreite + 0, 0)))
                    Aa(pt) = (AmslerBezierFeldH(xs, z1, pt).X - AFeldDim / 2) / AFeldDim
                    Ba(pt) = AmslerBezierFeldH(xs, z1, pt).Y
                    ' Points within xyTol pixels of the line count as undisturbed and give height
                    ' 0.
                    If Ba(pt) <= ys2 + xyTol And Ba(pt) >= ys2 - xyTol Then
                        Ba(pt) = 0
                    Else
                        ' The pixel offset is rounded to an integer first, then scaled: e.g. an
                        ' offset of 5 pixels with a field size of 500 gives 5/500*50 = 0.5.
                        Ba(pt) = CInt(Ba(pt) - ys2) / AFeldDim * Amp
                    End If
                    Ca(pt) = 0
                    pt += 1
                Loop While pt <= 3
                ' Linear fill of one field: the first half ramps from Ba(0) to Ba(1), the second
                ' half ends at Ba(3) and reaches back toward Ba(2).
                For xh = 0 To gran - 1
                    xs1 = xh + gran * xs
                    ' Teil der Kurve berechnen
                    If xh < gran / 2 Then
                        ' For gran = 9, indices 0..4 form the first half; Math.Round(4.5) rounds
                        ' to even, giving 4, so the divisor becomes 5 and index 4 lands on Ba(1).
                        If comp Then
                            xw = (Ba(1) - Ba(0)) / Math.Round(gran / 2, 0)
                        Else
                            xw = (Ba(1) - Ba(0)) / (Math.Round(gran / 2, 0) + 1)
                        End If
                        B(xs1) = Ba(0) + xw * (xh + 1)
                    Else
                        ' Second half counts back from the last index: for gran = 9, index 8 gets
                        ' Ba(3) and index 5 gets Ba(3) - 3/4 of the step to Ba(2).
                        xw = (Ba(3) - Ba(2)) / Math.Round(gran / 2, 0)
                        B(xs1) = Ba(3) - xw * (gran - 1 - xh)
                    End If
                Next
            Next
            ' Bezier
            For xs = 0 To AnzFelder - 1
                For xh = 0 To gran - 1
                    xs1 = xh + gran * xs
                    ' Band middle row; with gran = 9 and CInt(4.5) = 4 this is z1*9 + 3. The whole
                    ' row B serves as control polygon of one Bezier curve evaluated at
                    ' xs1/(AnzFelder*gran), so each result blends all points of that line.
                    ys1 = z1 * gran + CInt(gran / 2) - 1
                    ' Koordinaten berechnen 
                    ke(xs1, ys1) = CalcCasteljau(B, xs1 / AnzFelder / gran)
                    ' Keeps the window responsive during the long evaluation; other events can run
                    ' between points.
                    System.Windows.Forms.Application.DoEvents()
                Next
            Next
        Next

        ' For every fixed first index, walks the second index across the bands, fills the rows
        ' between band middles and smooths that column.
        For ys1 = 1 To AnzFelder * gran
            yv = ys1 - 1
            For xs1 = 1 To AnzFelder * gran
                xh = xs1 - 1
                ' Ha receives the column of ke; tiny values are zeroed so CalcMittelwert sees them
                ' as gaps.
                Ha(xh) = ke(yv, xh)
                If Math.Abs(Ha(xh)) < minTol Then Ha(xh) = 0
            Next
            CalcMittelwert(Ha, gran)
            For xs1 = 1 To AnzFelder * gran
                xh = xs1 - 1
                ' The smoothed column is written back in place of the sparse one.
                ke(yv, xh) = CalcCasteljau(Ha, xh / (SurfaceDim + 1))
                System.Windows.Forms.Application.DoEvents()
            Next
        Next

        For z1 = 0 To AnzFelder - 1
            For xs = 0 To AnzFelder - 1
                ' sichtbare Gitterpunkte berechnen
                ' Kurve 
                xs2 = CInt(CInt(Math.Round((z1 + 1) * AFeldBreite + 0, 0)))
                ' Same procedure for vertical lines: xs2 is the nominal pixel column of line z1
                ' and Ea holds X deviations from it.
                pt = 0
                Do
                    Ca(pt) = (AmslerBezierFeldV(xs, z1, pt).Y - AFeldDim / 2) / AFeldDim
                    Ea(pt) = AmslerBezierFeldV(xs, z1, pt).X
                    If Ea(pt) <= xs2 + xyTol And Ea(pt) >= xs2 - xyTol Then
                        Ea(pt) = 0
                    Else
                        Ea(pt) = CInt(Ea(pt) - xs2) / AFeldDim * Amp
                    End If
                    Ga(pt) = (AmslerBezierFeldV(xs, z1, pt).X - AFeldDim / 2) / AFeldDim
                    pt += 1
                Loop While pt <= 3
                ' Same half-field ramp as for the horizontal lines, now along the vertical line,
                ' stored at grid position yv + gran*xs.
                For yv = 0 To gran - 1
                    xs1 = yv + gran * xs
                    ' Teil der Kurve berechnen
                    If yv < gran / 2 Then
                        If comp Then
                            yw = (Ea(1) - Ea(0)) / Math.Round(gran / 2, 0)
                        Else
                            yw = (Ea(1) - Ea(0)) / (Math.Round(gran / 2, 0) + 1)
                        End If
                        B(xs1) = Ea(0) + yw * (yv + 1)
                    Else
                        yw = (Ea(3) - Ea(2)) / Math.Round(gran / 2, 0)
                        B(xs1) = Ea(3) - yw * (gran - 1 - yv)
                    End If
                Next
            Next
            ' Bezier
            For xs = 0 To AnzFelder - 1
                For yv = 0 To gran - 1
                    xs1 = z1 * gran + CInt(gran / 2)
                    ' kw is set at column z1*gran + CInt(gran/2) (e.g. 4, 13, 22 for gran = 9)
                    ' with the position along the line as second index, so its sparse values sit
                    ' in the first index.
                    ys1 = yv + gran * xs
                    ' Koordinaten berechnen 
                    kw(xs1, ys1) = CalcCasteljau(B, ys1 / AnzFelder / gran)
                    System.Windows.Forms.Application.DoEvents()
                Next
            Next
        Next
        ' Mittelwerts-Kurve errechnen

        zp = 0
        ' Smooths kw across its first index, the direction in which it was left sparse.
        For ys1 = 1 To AnzFelder * gran
            yv = ys1 - 1
            For xs1 = 1 To AnzFelder * gran
                xh = xs1 - 1
                Ha(xh) = kw(xh, yv)
                If Math.Abs(Ha(xh)) < minTol Then Ha(xh) = 0
            Next
            ' Fills zero gaps between the set columns before smoothing.
            CalcMittelwert(Ha, gran)
            For xs1 = 1 To AnzFelder * gran
                xh = xs1 - 1
                kw(xh, yv) = CalcCasteljau(Ha, xh / (SurfaceDim + 1))
                System.Windows.Forms.Application.DoEvents()
            Next
        Next

        ' Koordinaten addieren
        dExp = (Math.Log10(0.001) + 3) / 4 / -10
        ' With these constants dExp is 0. The loop averages ke and kw per point and, when
        ' Exp3DAnzeige is set, adds a logarithmic offset that pushes every nonzero value away from
        ' zero.
        For ys1 = 0 To AnzFelder * gran - 1
            For xs1 = 0 To AnzFelder * gran - 1
                Ha(xs1) = (ke(ys1, xs1) + kw(ys1, xs1)) / 2
                If Exp3DAnzeige = True Then
                    ExpMittelwert = 0
                    If Ha(xs1) > 0 Then
                        ' Example: 0.099 gives log10(0.1) = -1, so (−1+3)/10 = 0.2 is added and
                        ' the height becomes 0.299; since log10(v + 0.001) is at least -3 the
                        ' added amount is never negative.
                        ExpMittelwert = ((Math.Log10((Ha(xs1) + 0.001) / 1) + 3) / 10) + dExp
                    ElseIf Ha(xs1) < 0 Then
                        ' Mirrors the positive case, so -0.099 becomes -0.299; zero stays zero.
                        ExpMittelwert = -1 * (((Math.Log10((Math.Abs(Ha(xs1)) + 0.001) / 1) + 3) / 10) + dExp)
                    End If
                    If ExpMittelwert <> 0 Then Ha(xs1) += ExpMittelwert
                End If
            Next
            For xs1 = 0 To AnzFelder * gran - 1
                ' Final smoothing along the second index; this Y is what CreateSurface meshes.
                Surface3d(ys1, xs1).Y = CalcCasteljau(Ha, xs1 / (SurfaceDim + 1))
            Next
        Next
        ' Releases the two large work arrays before returning.
        Erase ke
        Erase kw
        ' Amsler2Surface without parentheses names this function's return variable here, not a
        ' recursive call.
        hresult = Amsler2Surface
        Exit Function
L0:     ' Fehlerausgang
        ' Each error is logged with its number and message, then Resume Next continues after the
        ' failing statement, so the loops carry on with that value unchanged.
        BasicFunc.WriteLog("Grafik3D.Amsler2Surface: " & Err.Description, BasicFunc.logmode, Err.Number, 0, True)

        Resume Next

    End Function

    ''' <summary>
    ''' Fills runs of zeros in p in place by linear interpolation between nonzero points, walking
    ''' left to right with yl as the last anchor. Example with fixVal 9 and nonzero values only at 4
    ''' and 13: indices 1..3 ramp from p(0) to p(4), 5..12 from p(4) to p(13), and after the last
    ''' nonzero point 14..16 ramp down to the zero at 17. Returns True, or False after an error.
    ''' </summary>
    Private Function CalcMittelwert(ByRef p As Double(), fixVal As Integer) As Boolean
        On Error GoTo L0

        Dim dp(,) As Double
        Dim comp As Boolean
        Dim y, yl, yh As Integer
        Dim g As Double
        Dim dpl() As Double
        Dim lastP As Boolean
        Dim Ppmax As Integer

        ' Ermitteln der Punkte,
        ' die um einen neuen Punkt erweitert werden
        ' und der Punkt mit der stärksten Änderung 

        CalcMittelwert = True
        ' All loops use p's upper bound; dp and dpl are sized from it as well.
        Ppmax = UBound(p)
        y = 0 : yl = 0 : yh = 0
        ReDim dp(Ppmax, Ppmax)
        ReDim dpl(1)
        lastP = False
        comp = False
        y = 0
        ' comp is set once the scan has run to the end of p and ends the loop after that final
        ' ramp.
        Do While y < Ppmax And Not comp
            ' Always advances at least one step, so p(0) itself is never tested and acts only as
            ' the first anchor.
            Do
                y = y + 1
            Loop While p(y) = 0 And y <= Ppmax - 1
            If y < Ppmax Then comp = False
            ' No further nonzero value: the end ramp is limited to CInt(fixVal/2) steps past the
            ' last anchor (4 for fixVal 9) and heads toward p(y), which is zero unless y reaches
            ' the last index.
            If y = Ppmax Then
                y = Math.Min(yl + CInt(fixVal / 2), Ppmax)
                comp = True
            End If
            ' Gaps longer than one field are not bridged: the anchor moves to CInt(fixVal/2)
            ' before y, so values between stay zero and only a short ramp leads into y.
            If y - yl > fixVal Then
                yl = y - CInt(fixVal / 2)
            End If

            ' Slope between the anchor and the target; both branches below apply the same straight
            ' line.
            g = (p(y) - p(yl)) / (y - yl)
            For yh = yl + 1 To y - 1
                If p(yl) < p(y) Then
                    p(yh) = p(yl) + g * (yh - yl)
                Else
                    p(yh) = p(yl) + g * (yh - yl)
                End If
            Next
            ' The reached point becomes the next anchor.
            yl = y

        Loop

        Exit Function
L0:     ' Fehlerausgang
        ' On error the result turns False and processing resumes after the failing statement.
        CalcMittelwert = False

        Resume Next

    End Function

    ''' <summary>
    ''' Evaluates the Bezier curve whose control points are all entries of p at parameter t by de
    ''' Casteljau's scheme. Example: p = {0, 1, 0} at t = 0.5 gives 0.5, 0.5 on the first level and
    ''' 0.5 on the second. Cost grows with the square of p's length, which is why callers yield with
    ''' DoEvents.
    ''' </summary>
    Private Function CalcCasteljau(p As Double(), t As Double) As Double

        Dim x As Double = 0.0
        Dim N, xp, xh As Integer
        N = UBound(p)
        xp = 0 : xh = 0
        ' Triangular table: column xh holds the points after xh rounds of interpolation; only
        ' entries with xp >= xh are used.
        Dim c(N, N) As Double
        For xp = 0 To N
            c(xp, 0) = p(xp)
        Next
        For xh = 1 To N
            For xp = xh To N
                ' Each new point lies between two neighbours of the previous round at fraction t.
                c(xp, xh) = (1 - t) * c(xp - 1, xh - 1) + (t) * c(xp, xh - 1)
            Next
        Next
        ' The single point left after N rounds is the curve value; t = 0 returns p(0) and t = 1
        ' returns p(N).
        x = c(N, N)
        ' Near-zero results become 0 so CalcMittelwert still sees them as gaps.
        If Math.Abs(x) < minTol Then x = 0
        System.Windows.Forms.Application.DoEvents()
        Return x


    End Function

    ''' <summary>
    ''' Tears down the WPF host and stores the window bounds for the next opening.
    ''' </summary>
    Private Sub Grafik3D_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim visual As System.Windows.FrameworkElement = CType(UsrControl3D.Parent, FrameworkElement)
        ' The host is removed from the form before it is disposed.
        Me.Controls.Remove(elemHost)
        elemHost.Dispose()

        ' Stored as "Top,Left,Width,Height"; Form_load reads the same key in the same order.
        Dim Wins As String = CStr(Top) & "," & CStr(Left) & "," & CStr(Width) & "," & CStr(Height)
        BasicFunc.WriteToIniFile(localinifile, "Grafik3D", "WinSize", Wins, 3, False, "", 0)


    End Sub

    ''' <summary>
    ''' Builds the scene in a fixed order: host, camera, background, surface data, surface mesh,
    ''' axes, and finally the viewport entry and the key timer.
    ''' </summary>
    Private Sub Form_load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Any mouse button on the 3D control opens the context menu with the save and print
        ' entries.
        AddHandler UsrControl3D.MouseDown, AddressOf btn_MouseDown
        ' Host the WPF display control in a windows form.
        '==================================================================
        elemHost = New System.Windows.Forms.Integration.ElementHost()
        ' Fills the whole client area, so the 3D view follows the window size.
        elemHost.Dock = System.Windows.Forms.DockStyle.Fill
        elemHost.Name = "elemhost"
        elemHost.Child = UsrControl3D
        Me.Controls.Add(elemHost)
        elemHost.BackColor = System.Drawing.Color.AliceBlue

        '==================================================================
        TheCamera = New PerspectiveCamera
        ' PositionCamera writes into TheCamera, so the camera must exist and be assigned to the
        ' viewport before that call.
        TheCamera.FieldOfView = 60
        UsrControl3D.mainViewport.Camera = TheCamera
        PositionCamera()

        ' Copies the two background colors onto the gradient stops of the control.
        UsrControl3D.bckGradient0.Color = backGroundCol1
        UsrControl3D.bckGradient1.Color = backGroundCol2

        ' Must run before CreateSurface and CreateCoordinates: both read Surface3d, and the axes
        ' also use xy_Ursprung set here.
        Amsler2Surface()
        CreateSurface(MainModel3Dgroup, Surface3d)
        ' Axes are sized from the finished grid and added to the same group as the surface.
        CreateCoordinates(MainModel3Dgroup)

        ' The model appears only once visualModel is added to the viewport.
        visualModel.Content = MainModel3Dgroup
        UsrControl3D.mainViewport.Children.Add(visualModel)

        UsrControl3D.camera.Position = New Point3D(2.25, 1.5, 1.3)
        UsrControl3D.camera.LookDirection = New Vector3D(-2.25, -1.5, -1.3)
        UsrControl3D.camera.UpDirection = New Vector3D(0, 1, 0)
        ' Timer1 is prepared but left off; only the key timer starts here, now that the scene
        ' exists.
        Timer1.Interval = 10
        Timer1.Enabled = False
        TimerKeyDown.Enabled = True

        Dim Wins As String = CStr(Top) & "," & CStr(Left) & "," & CStr(Width) & "," & CStr(Height)
        ' Passes the current bounds in the same order that FormClosing stores them.
        SetWinSizePos(Me, "Grafik3D", "WinSize", Wins, False)

    End Sub

    ''' <summary>
    ''' Fills Surface3d with a sine test surface: X and Z come from the index minus 25 divided by
    ''' 10, Y from sin(xx*zz/100); e.g. xx = 10, zz = 10 gives sin(1), about 0.84.
    ''' </summary>
    Private Sub CreateFSurface()
        ' ursprüngliche Funktion
        Dim xx As Integer
        Dim zz As Integer
        For xx = 0 To SurfaceDim
            For zz = 0 To SurfaceDim
                Surface3d(xx, zz).X = (xx - 25) / 10
                Surface3d(xx, zz).Y = Math.Sin(xx * zz / 100)
                Surface3d(xx, zz).Z = (zz - 25) / 10
            Next
        Next
    End Sub
    ''' <summary>
    ''' Trigger zum änderen der Hintergrundfarbe
    ''' </summary>
    ''' <param name="h"></param>
    ''' <param name="propertyName"></param>
    ''' <param name="value"></param>


    Private Sub OnBackColorChange(h As Object, propertyName As String, value As Object)

        ' h must be an ElementHost whose child is a WPF Button, otherwise the casts fail. The
        ' button's background becomes an image brush loaded from a fixed file URI.
        Dim eh As Forms.Integration.ElementHost = CType(h, Forms.Integration.ElementHost)
        Dim b = CType(eh.Child, System.Windows.Controls.Button)
        Dim Ib As Media.ImageBrush = Nothing

        Ib = New ImageBrush(New BitmapImage(New Uri("file:///R:\Visual Studio 2015\CylCalc\CylCalc\platforms\android\assets\www\mellano-logo-01.png")))

        b.Background = Ib
    End Sub

    ''' <summary>
    ''' Draws the three axes as thin boxes from the origin (xy_Ursprung, 0, xy_Ursprung) and adds a
    ''' four-sided pyramid tip to each. X and Z span twice h; Y is shorter at 0.6 h.
    ''' </summary>
    Private Sub CreateCoordinates(ByRef ResultModel3DGroup As Model3DGroup)

        Dim h As Double

        Dim Po3D, Po1, Po2 As Point3D

        Dim Mesh As New MeshGeometry3D

        'Punkte angeben ändert die Punkte
        Dim Pos As New Point3D(0, 0, 0)
        Dim Size As New Point3D(1, 0.005, 0.005)
        Dim Strich As Double = 0.01
        Dim Tick As Double = 2 * Strich

        ' h is about half the grid width: with X from -2.25 to 2.2, h = 4.45/1.9, about 2.34;
        ' UBound(Surface3d) is the upper bound of the first dimension.
        h = (Surface3d(UBound(Surface3d), 0).X - Surface3d(0, 0).X) / 1.9

        'x Achse
        Pos = New Point3D(xy_Ursprung + h, 0, xy_Ursprung)
        ' CreateBox takes half-extents, so a centre at origin + h with half-length h runs from the
        ' origin to origin + 2h.
        Size = New Point3D(h, Strich, Strich)
        CreateBox(ResultModel3DGroup, Pos, Size)
        'y Achse
        Pos = New Point3D(xy_Ursprung, h * 0.3, xy_Ursprung)
        ' The Y axis is shorter: centre 0.3 h and half-length 0.3 h give 0 to 0.6 h.
        Size = New Point3D(Strich, h * 0.3, Strich)
        CreateBox(ResultModel3DGroup, Pos, Size)

        'z Achse
        Pos = New Point3D(xy_Ursprung, 0, xy_Ursprung + h)
        ' Z axis, from the origin to origin + 2h.
        Size = New Point3D(Strich, Strich, h)
        CreateBox(ResultModel3DGroup, Pos, Size)

        'Pfeilspize x-Achse       
        Po1 = New Point3D(xy_Ursprung + 2 * h, Tick, xy_Ursprung + Tick)
        ' Each tip is four triangles from a square of side 2*Tick around the axis end to a point
        ' 2*Tick beyond it; the pyramid has no base face.
        Po2 = New Point3D(xy_Ursprung + 2 * h, -Tick, xy_Ursprung + Tick)
        Po3D = New Point3D(xy_Ursprung + 2 * h + Tick * 2, 0, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung + 2 * h, Tick, xy_Ursprung - Tick)
        Po2 = New Point3D(xy_Ursprung + 2 * h, -Tick, xy_Ursprung - Tick)
        Po3D = New Point3D(xy_Ursprung + 2 * h + Tick * 2, 0, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung + 2 * h, Tick, xy_Ursprung - Tick)
        Po2 = New Point3D(xy_Ursprung + 2 * h, Tick, xy_Ursprung + Tick)
        Po3D = New Point3D(xy_Ursprung + 2 * h + Tick * 2, 0, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung + 2 * h, -Tick, xy_Ursprung - Tick)
        Po2 = New Point3D(xy_Ursprung + 2 * h, -Tick, xy_Ursprung + Tick)
        Po3D = New Point3D(xy_Ursprung + 2 * h + Tick * 2, 0, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)

        'Pfeilspitze y-Achse  
        Po1 = New Point3D(xy_Ursprung - Tick, 2 * h * 0.3, xy_Ursprung + Tick)
        ' Tip of the Y axis at height 0.6 h, pointing upward.
        Po2 = New Point3D(xy_Ursprung + Tick, 2 * h * 0.3, xy_Ursprung + Tick)
        Po3D = New Point3D(xy_Ursprung, 2 * h * 0.3 + Tick, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung - Tick, 2 * h * 0.3, xy_Ursprung - Tick)
        Po2 = New Point3D(xy_Ursprung + Tick, 2 * h * 0.3, xy_Ursprung - Tick)
        Po3D = New Point3D(xy_Ursprung, 2 * h * 0.3 + Tick, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung + Tick, 2 * h * 0.3, xy_Ursprung + Tick)
        Po2 = New Point3D(xy_Ursprung + Tick, 2 * h * 0.3, xy_Ursprung - Tick)
        Po3D = New Point3D(xy_Ursprung, 2 * h * 0.3 + Tick, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung - Tick, 2 * h * 0.3, xy_Ursprung + Tick)
        Po2 = New Point3D(xy_Ursprung - Tick, 2 * h * 0.3, xy_Ursprung - Tick)
        Po3D = New Point3D(xy_Ursprung, 2 * h * 0.3 + Tick, xy_Ursprung)
        AddTriangle(Mesh, Po1, Po2, Po3D)

        'Pfeilspitze z-Achse  
        Po1 = New Point3D(xy_Ursprung + Tick, Tick, xy_Ursprung + 2 * h)
        ' Tip of the Z axis at origin + 2h along Z.
        Po2 = New Point3D(xy_Ursprung + Tick, -Tick, xy_Ursprung + 2 * h)
        Po3D = New Point3D(xy_Ursprung, 0, xy_Ursprung + 2 * h + Tick * 2)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung - Tick, Tick, xy_Ursprung + 2 * h)
        Po2 = New Point3D(xy_Ursprung - Tick, -Tick, xy_Ursprung + 2 * h)
        Po3D = New Point3D(xy_Ursprung, 0, xy_Ursprung + 2 * h + Tick * 2)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung + Tick, -Tick, xy_Ursprung + 2 * h)
        Po2 = New Point3D(xy_Ursprung - Tick, -Tick, xy_Ursprung + 2 * h)
        Po3D = New Point3D(xy_Ursprung, 0, xy_Ursprung + 2 * h + Tick * 2)
        AddTriangle(Mesh, Po1, Po2, Po3D)
        Po1 = New Point3D(xy_Ursprung + Tick, Tick, xy_Ursprung + 2 * h)
        Po2 = New Point3D(xy_Ursprung - Tick, Tick, xy_Ursprung + 2 * h)
        Po3D = New Point3D(xy_Ursprung, 0, xy_Ursprung + 2 * h + Tick * 2)
        AddTriangle(Mesh, Po1, Po2, Po3D)

        ' The tips share one mesh and one material; setting the back material makes them visible
        ' from inside as well.
        Dim Tex As New DiffuseMaterial(CoordinatesBrushColor)

        ' Make the surface visible from both sides.
        Dim geometry As New GeometryModel3D(Mesh, Tex)
        geometry.BackMaterial = Tex
        ResultModel3DGroup.Children.Add(geometry)


    End Sub
    ''' <summary>
    ''' Wegen der Polygon-Zeitdarstellung Box mit 8 Punkten und 6 Rechtecke zu je 2 Dreiecken 
    ''' </summary>
    ''' <param name="ResultModel3DGroup"></param>
    ''' <param name="Pos"></param>
    ''' <param name="Size"></param>

    Private Sub CreateBox(ByRef ResultModel3DGroup As Model3DGroup,
                          ByVal Pos As Point3D,
                          ByVal Size As Point3D)


        ' Adds a box centred on Pos with half-extents Size. Each of the six faces is its own
        ' GeometryModel3D with a front material only, so the corner order decides which side
        ' shows.
        Dim Mesh As New MeshGeometry3D

        ' Punkte generieren,
        Dim P0 As New Point3D(Pos.X - Size.X, Pos.Y - Size.Y, Pos.Z)
        ' P4..P7 lie on the face at Pos.Z + Size.Z and P8..P11 on the face at Pos.Z - Size.Z; the
        ' six faces are built only from these eight.
        Dim P1 As New Point3D(Pos.X + Size.X, Pos.Y - Size.Y, Pos.Z)
        Dim P2 As New Point3D(Pos.X + Size.X, Pos.Y + Size.Y, Pos.Z)
        Dim P3 As New Point3D(Pos.X - Size.X, Pos.Y + Size.Y, Pos.Z)
        Dim P4 As New Point3D(Pos.X - Size.X, Pos.Y - Size.Y, Pos.Z + Size.Z)
        Dim P5 As New Point3D(Pos.X + Size.X, Pos.Y - Size.Y, Pos.Z + Size.Z)
        Dim P6 As New Point3D(Pos.X + Size.X, Pos.Y + Size.Y, Pos.Z + Size.Z)
        Dim P7 As New Point3D(Pos.X - Size.X, Pos.Y + Size.Y, Pos.Z + Size.Z)
        Dim P8 As New Point3D(Pos.X - Size.X, Pos.Y - Size.Y, Pos.Z - Size.Z)
        Dim P9 As New Point3D(Pos.X + Size.X, Pos.Y - Size.Y, Pos.Z - Size.Z)
        Dim P10 As New Point3D(Pos.X + Size.X, Pos.Y + Size.Y, Pos.Z - Size.Z)
        Dim P11 As New Point3D(Pos.X - Size.X, Pos.Y + Size.Y, Pos.Z - Size.Z)

        ' Texturkoordinaten
        Dim TexP00 As Point = New Point(0, 1)
        ' Texture corners in face order: lower left, lower right, upper right, upper left.
        Dim TexP01 As Point = New Point(1, 1)
        Dim TexP02 As Point = New Point(1, 0)
        Dim TexP03 As Point = New Point(0, 0)

        ' Farbe des Kastens
        Dim Tex As New DiffuseMaterial()
        Dim bm As New ImageBrush

        bm.Stretch = Stretch.Fill
        Tex.Brush = bm

        Dim TexTrans As New DiffuseMaterial
        Dim bm1 As New ImageBrush

        ' Every face of the box is drawn in CoordinatesColor.
        TexTrans.Brush = New SolidColorBrush(CoordinatesColor)

        Dim yelBrush As New DiffuseMaterial
        yelBrush.Brush = New SolidColorBrush(CoordinatesColor)
        Dim blueBrush As New DiffuseMaterial
        blueBrush.Brush = New SolidColorBrush(CoordinatesColor)
        Dim lblBrush As New DiffuseMaterial
        lblBrush.Brush = New SolidColorBrush(CoordinatesColor)
        Dim orgBrush As New DiffuseMaterial
        orgBrush.Brush = New SolidColorBrush(CoordinatesColor)

        Dim G1 As New MeshGeometry3D
        Dim G2 As New MeshGeometry3D

        G1.Positions.Add(P0)
        G1.Positions.Add(P1)
        G1.Positions.Add(P2)
        G1.Positions.Add(P3)

        Dim f1, f2, f3, f4 As Integer
        f1 = 0 : f2 = 1 : f3 = 2 : f4 = 3

        G1.TriangleIndices.Add(0)
        G1.TriangleIndices.Add(1)
        G1.TriangleIndices.Add(2)

        G1.TriangleIndices.Add(2)
        G1.TriangleIndices.Add(3)
        G1.TriangleIndices.Add(0)

        Dim geo As New GeometryModel3D(G1, yelBrush)
        geo.BackMaterial = Tex
        geo.BackMaterial = yelBrush
        geo.Transform = New Transform3DGroup

        ' Front
        geometryFront = Paint3DRectangle(P4, P5, P6, P7, TexP00, TexP01, TexP02, TexP03, yelBrush)
        ' Each face is added to the caller's group; the geometry fields keep only the faces of the
        ' most recent box.
        ResultModel3DGroup.Children.Add(geometryFront)
        ' back
        geometryBack = Paint3DRectangle(P9, P8, P11, P10, TexP00, TexP01, TexP02, TexP03, yelBrush)
        ResultModel3DGroup.Children.Add(geometryBack)
        ' right
        geometryRight = Paint3DRectangle(P5, P9, P10, P6, TexP00, TexP01, TexP02, TexP03, TexTrans)
        ResultModel3DGroup.Children.Add(geometryRight)
        ' left
        geometryLeft = Paint3DRectangle(P8, P4, P7, P11, TexP00, TexP01, TexP02, TexP03, lblBrush)
        ResultModel3DGroup.Children.Add(geometryLeft)
        ' top
        geometryTop = Paint3DRectangle(P7, P6, P10, P11, TexP00, TexP01, TexP02, TexP03, blueBrush)
        ResultModel3DGroup.Children.Add(geometryTop)
        ' bottom
        geometryBottom = Paint3DRectangle(P8, P9, P5, P4, TexP00, TexP01, TexP02, TexP03, orgBrush)
        ResultModel3DGroup.Children.Add(geometryBottom)

        geo = New GeometryModel3D(G1, yelBrush)

        Dim Tex2 As New DiffuseMaterial(SurfaceColor)
        Dim geometry As New GeometryModel3D(Mesh, Tex2)
        geometry.BackMaterial = Tex2
        ResultModel3DGroup.Children.Add(geometry)

    End Sub

    ''' <summary>
    ''' Adds a fixed cube with half-edge 0.3 and one color or image per face, then appends the X, Y
    ''' and Z rotations and the Z translation to transformGroup and places that group on
    ''' visualModel.
    ''' </summary>
    Private Sub CreateDice(ByRef ResultModel3DGroup As Model3DGroup,
                       ByVal Pos As Point3D,
                        ByVal Size As Point3D)

        ' Punkte generieren,

        Dim P0 As New Point3D(-0.3, -0.3, 0)
        Dim P1 As New Point3D(0.3, -0.3, 0)
        Dim P2 As New Point3D(0.3, 0.3, 0)
        Dim P3 As New Point3D(-0.3, 0.3, 0)
        Dim P4 As New Point3D(-0.3, -0.3, 0.3)
        Dim P5 As New Point3D(0.3, -0.3, 0.3)
        Dim P6 As New Point3D(0.3, 0.3, 0.3)
        Dim P7 As New Point3D(-0.3, 0.3, 0.3)
        Dim P8 As New Point3D(-0.3, -0.3, -0.3)
        Dim P9 As New Point3D(0.3, -0.3, -0.3)
        Dim P10 As New Point3D(0.3, 0.3, -0.3)
        Dim P11 As New Point3D(-0.3, 0.3, -0.3)

        ' Texturkoordinaten
        Dim TexP00 As Point = New Point(0, 1)
        Dim TexP01 As Point = New Point(1, 1)
        Dim TexP02 As Point = New Point(1, 0)
        Dim TexP03 As Point = New Point(0, 0)

        ' Farbe des Kastens
        Dim AlliBrush As New DiffuseMaterial
        Dim bm As New ImageBrush(New BitmapImage(New Uri("R:\Visual Studio 2015\CylCalc\CylCalc\platforms\android\assets\www\mellano-logo-01.png")))
        bm.Stretch = Stretch.Fill
        AlliBrush.Brush = bm

        Dim yelBrush As New DiffuseMaterial
        Dim bm1 As New ImageBrush
        yelBrush.Brush = New SolidColorBrush(Colors.Yellow)
        Dim orgBrush As New DiffuseMaterial
        orgBrush.Brush = New SolidColorBrush(Colors.DarkOrange)
        Dim vilBrush As New DiffuseMaterial
        vilBrush.Brush = New SolidColorBrush(Colors.Violet)
        Dim lblBrush As New DiffuseMaterial
        lblBrush.Brush = New SolidColorBrush(Colors.LightBlue)
        Dim blueBrush As New DiffuseMaterial
        blueBrush.Brush = New SolidColorBrush(Colors.Blue)

        Dim G1 As New MeshGeometry3D
        Dim G2 As New MeshGeometry3D

        G1.Positions.Add(P0)
        G1.Positions.Add(P1)
        G1.Positions.Add(P2)
        G1.Positions.Add(P3)

        Dim f1, f2, f3, f4 As Integer
        f1 = 0 : f2 = 1 : f3 = 2 : f4 = 3

        G1.TriangleIndices.Add(0)
        G1.TriangleIndices.Add(1)
        G1.TriangleIndices.Add(2)

        G1.TriangleIndices.Add(2)
        G1.TriangleIndices.Add(3)
        G1.TriangleIndices.Add(0)

        Dim geo As New GeometryModel3D(G1, orgBrush)
        geo.BackMaterial = AlliBrush
        geo.Transform = New Transform3DGroup

        ' Front
        geometryFront = Paint3DRectangle(P4, P5, P6, P7, TexP00, TexP01, TexP02, TexP03, orgBrush)
        ResultModel3DGroup.Children.Add(geometryFront)

        geometryBack = Paint3DRectangle(P9, P8, P11, P10, TexP00, TexP01, TexP02, TexP03, AlliBrush)
        ResultModel3DGroup.Children.Add(geometryBack)

        geometryRight = Paint3DRectangle(P5, P9, P10, P6, TexP00, TexP01, TexP02, TexP03, yelBrush)
        ResultModel3DGroup.Children.Add(geometryRight)


        geometryLeft = Paint3DRectangle(P8, P4, P7, P11, TexP00, TexP01, TexP02, TexP03, lblBrush)
        ResultModel3DGroup.Children.Add(geometryLeft)

        geometryTop = Paint3DRectangle(P7, P6, P10, P11, TexP00, TexP01, TexP02, TexP03, vilBrush)
        ResultModel3DGroup.Children.Add(geometryTop)

        geometryBottom = Paint3DRectangle(P8, P9, P5, P4, TexP00, TexP01, TexP02, TexP03, blueBrush)
        ResultModel3DGroup.Children.Add(geometryBottom)

        ' The group applies X, Y and Z rotation and then the translation, in that order.
        transformGroup.Children.Add(New RotateTransform3D(RotationX))
        transformGroup.Children.Add(New RotateTransform3D(RotationY))
        transformGroup.Children.Add(New RotateTransform3D(RotationZ))
        transformGroup.Children.Add(TranslateZ)
        visualModel.Transform = transformGroup

        geo = New GeometryModel3D(G1, orgBrush)
    End Sub

    ''' <summary>
    ''' Animation step: the timer is off while the step runs and turned back on at the end, so ticks
    ''' cannot overlap.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick

        Timer1.Enabled = False

        'rotate the camera
        RotationX.Angle = tickCounter Mod 360
        RotationY.Angle = tickCounter Mod 360
        Dim rt As New RotateTransform3D(RotationX)
        visualModel.Transform = rt
        rt = New RotateTransform3D(RotationY)
        ' This second assignment replaces the first, so visualModel ends up with the Y rotation.
        visualModel.Transform = rt
        tickCounter += 1
        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds m_projMatrix so the box centre moves to the origin and the X range fits a width of
    ''' 2k, then forms m_totalMatrix with m_viewMatrix.
    ''' </summary>
    Private Sub CalculateProjectionMatrix(ByVal xMin As Double, ByVal xMax As Double, ByVal yMin As Double, ByVal yMax As Double, ByVal zMin As Double, ByVal zMax As Double, k As Double)

        'calculate the projection transformation
        Dim S As Double

        Dim xmed As Double = (xMin + xMax) / 2.0
        Dim ymed As Double = (yMin + yMax) / 2.0
        Dim zmed As Double = (zMin + zMax) / 2.0
        m_projMatrix.SetIdentity()
        m_projMatrix.Translate(New Vector3D(-xmed, -ymed, -zmed))
        ' One uniform factor from the X range keeps proportions: e.g. X from -2 to 2 with k = 1
        ' gives S = 0.5, mapping X to -1..1.
        S = (k * 2 / (xMax - xMin))
        m_projMatrix.Scale(New Vector3D(S, S, S))
        ' WPF matrices act on row vectors, so this product applies the projection first and the
        ' view matrix second.
        m_totalMatrix = Matrix3D.Multiply(m_projMatrix, m_viewMatrix)

    End Sub


    Private Function VertexToScreenPt(ByVal Po3D As Point3D, ByVal viewPort As Viewport3D) As Point

        ' Maps a model point through m_totalMatrix and turns the -1..1 result into pixel
        ' coordinates of the viewport.
        Dim ProjectvePoint = m_totalMatrix.Transform(Po3D)
        'apply porjection matrix

        Dim width = viewPort.ActualWidth
        Dim height = viewPort.ActualHeight
        ' Both axes scale by half the width so circles stay round; Y is flipped because screen Y
        ' grows downward. Example: width 400, height 300, point (0.5, 0.5) gives (300, 50).
        Dim screenPx = width / 2 + ProjectvePoint.X * width / 2
        Dim screenPy = (height / 2) - ProjectvePoint.Y * width / 2

        Return New Point(screenPx, screenPy)

    End Function

    ''' <summary>
    ''' Erzeugung eines Vierecks aus zwei Dreiecksflächen
    ''' </summary>
    ''' <param name="P0">1.Punkt</param>
    ''' <param name="P1">2.Punkt</param>
    ''' <param name="P2">3.Punkt</param>
    ''' <param name="P3">4.Punkt</param>
    ''' <returns></returns>
    ''' 
    Function Paint3DRectangle(P0 As Point3D, P1 As Point3D, P2 As Point3D, P3 As Point3D,
                      TextureP0 As Point, TextureP1 As Point, TextureP2 As Point, TextureP3 As Point,
                       Texture As Material) As GeometryModel3D

        ' Builds one quad model from four corners given in order around the edge.
        Dim Mesh As New MeshGeometry3D
        Mesh.Positions.Add(P0)
        Mesh.Positions.Add(P1)
        Mesh.Positions.Add(P2)
        Mesh.Positions.Add(P3)

        ' Two triangles 0-1-2 and 2-3-0 share the diagonal from corner 0 to corner 2.
        Mesh.TriangleIndices.Add(0)
        Mesh.TriangleIndices.Add(1)
        Mesh.TriangleIndices.Add(2)
        Mesh.TriangleIndices.Add(2)
        Mesh.TriangleIndices.Add(3)
        Mesh.TriangleIndices.Add(0)

        ' One texture point per corner, in the same order as the positions.
        Mesh.TextureCoordinates.Add(TextureP0)
        Mesh.TextureCoordinates.Add(TextureP1)
        Mesh.TextureCoordinates.Add(TextureP2)
        Mesh.TextureCoordinates.Add(TextureP3)

        ' Only the front material is set, so the quad is visible from one side only.
        Dim geometry As New GeometryModel3D(Mesh, Texture)
        Return geometry
    End Function


    ' Make a surface to display the Z values.
    Private Sub CreateSurface(ByRef model_group As Model3DGroup, ByVal Field3D(,) As Point3D)
        ' Turns the grid into triangles, two per cell, and adds them with a two-sided material to
        ' model_group.
        Dim Pos_0 As New Point3D
        Dim Pos_1 As New Point3D
        Dim Pos_2 As New Point3D
        Dim Pos_3 As New Point3D
        Dim Mesh As New MeshGeometry3D

        Dim X As Integer = 0
        Dim Z As Integer = 0

        Dim NumPoints As Integer = 0
        Dim Volume_Min As Double = 0
        Dim Volume_Max As Double = 0
        Dim Depth_Min As Double = -1.5
        Dim Depth_Max As Double = 1.5

        ' Scans the grid for its X and Z extent; the start values make the Z range include at
        ' least -1.5..1.5 and the X range include 0.
        For X = 0 To SurfaceDim
            For Z = 0 To SurfaceDim
                If Field3D(X, Z).X > Volume_Max Then
                    Volume_Max = Field3D(X, Z).X
                End If
                If Field3D(X, Z).Z > Depth_Max Then
                    Depth_Max = Field3D(X, Z).Z
                End If
                If Field3D(X, Z).X < Volume_Min Then
                    Volume_Min = Field3D(X, Z).X
                End If
                If Field3D(X, Z).Z < Depth_Min Then
                    Depth_Min = Field3D(X, Z).Z
                End If
            Next Z
        Next X


        Dim Max_On_Edge As Double = (Volume_Max - Volume_Min) / (SurfaceDim + 1)
        Dim Depth_On_Edge As Double = (Depth_Max - Depth_Min) / (SurfaceDim + 1)

        Dim X1, Z1 As Double

        X1 = 0 : Z1 = 0
        For X = 0 To SurfaceDim - 1
            For Z = 0 To SurfaceDim - 1
                ' Cell corners: Pos_0 (X, Z), Pos_1 (X, Z+1), Pos_2 (X+1, Z+1), Pos_3 (X+1, Z).
                ' Taking X from the first index and Z from the second is valid because Surface3d
                ' varies X only along the first index and Z only along the second.
                Pos_0 = New Point3D(Field3D(X, Z).X, Field3D(X, Z).Y, Field3D(X, Z).Z)
                Pos_3 = New Point3D(Field3D(X + 1, Z).X, Field3D(X + 1, Z).Y, Field3D(X, Z).Z)
                Pos_1 = New Point3D(Field3D(X, Z).X, Field3D(X, Z + 1).Y, Field3D(X, Z + 1).Z)
                Pos_2 = New Point3D(Field3D(X + 1, Z).X, Field3D(X + 1, Z + 1).Y, Field3D(X, Z + 1).Z)
                ' No vertices are shared, so a 90 x 90 grid produces 89*89*6 = 47,526 positions
                ' and each triangle is shaded flat.
                AddTriangle(Mesh, Pos_0, Pos_1, Pos_2)
                AddTriangle(Mesh, Pos_0, Pos_2, Pos_3)
            Next
        Next

        Dim Tex As New DiffuseMaterial(SurfaceColor)

        ' Make the surface visible from both sides.
        Dim geometry As New GeometryModel3D(Mesh, Tex)
        geometry.BackMaterial = Tex
        model_group.Children.Add(geometry)

    End Sub
    ''' <summary>
    ''' Kurve mit 3 Dimensionen basteln
    ''' </summary>
    ''' <param name="model_group">nächster vorhanden Fläche</param>
    Private Sub CreateFunction(ByRef model_group As Model3DGroup)
        '================================================================
        ' Make a surface to display the Z values.

        Dim Mesh As New MeshGeometry3D
        ' Samples the function F on -1.5..1.5 in X and Z with step 0.05 and adds the resulting
        ' mesh with a two-sided material to model_group.
        Dim Pos_00 As Point3D
        Dim Pos_01 As Point3D
        Dim Pos_10 As Point3D
        Dim Pos_11 As Point3D

        Dim x, z As Double

        ' Add the points.
        Const xmin As Double = 1.5 * -1
        Const xmax As Double = 1.5
        Const dx As Double = 0.05
        Dim zmin As Double = 1.5 * -1
        Dim zmax As Double = 1.5
        Const dz As Double = 0.05

        ' The upper loop limit is max - step so that x + dx stays inside the range; both loops
        ' step by dx, which equals dz.
        For x = xmin To xmax - dx Step dx
            For z = zmin To zmax - dz Step dx
                Pos_00 = New Point3D(x, F(x, z), z)
                Pos_01 = New Point3D(x + dx, F(x + dx, z), z)
                Pos_10 = New Point3D(x, F(x, z + dz), z + dz)
                Pos_11 = New Point3D(x + dx, F(x + dx, z + dz), z + dz)
                AddTriangle(Mesh, Pos_00, Pos_10, Pos_11)
                AddTriangle(Mesh, Pos_00, Pos_11, Pos_01)
            Next
        Next

        Dim Tex As New DiffuseMaterial(SurfaceColor)

        ' Make the surface visible from both sides.
        Dim geometry As New GeometryModel3D(Mesh, Tex)
        geometry.BackMaterial = Tex
        model_group.Children.Add(geometry)
    End Sub

    ''' <summary>
    ''' Radial test surface: one_over_r1 holds the distance sqrt(x^2 + z^2) and theta the angle;
    ''' scale is about 2 pi, so the value is sin(2 pi r) * cos(3 theta). Example: x = 0.25, z = 0
    ''' gives sin(pi/2) * cos(0) = 1.
    ''' </summary>
    Private Function F(ByVal x As Double, ByVal z As Double) As Double
        '=======================================================
        ' Define some function.
        Dim r1, one_over_r1, theta As Double
        Const nlev As Integer = 3
        Dim scale As Double = 6.2831853
        r1 = x * x + z * z
        one_over_r1 = Math.Sqrt(r1)
        theta = Math.Atan2(z, x)
        Return Math.Sin(scale * one_over_r1) * Math.Cos(nlev * theta)
    End Function

    ''' <summary>
    ''' Same as F but damped by exp(-(x^2 + z^2)); at x = 0.25, z = 0 the factor is exp(-0.0625),
    ''' about 0.94.
    ''' </summary>
    Private Function F_(ByVal x As Double, ByVal z As Double) As Double
        '=======================================================
        ' Define some function.
        Dim r1, one_over_r1, theta As Double
        Const nlev As Integer = 3
        Dim scale As Double = 6.2831853
        r1 = x * x + z * z
        one_over_r1 = Math.Sqrt(r1)
        theta = Math.Atan2(z, x)
        Return Math.Exp(-r1) * Math.Sin(scale * one_over_r1) * Math.Cos(nlev * theta)
    End Function

    ''' <summary>
    ''' Appends three new positions and their indices; points are never looked up again, so equal
    ''' corners of adjacent triangles become separate vertices.
    ''' </summary>
    Private Sub AddTriangle(ByVal mesh As MeshGeometry3D, ByVal point1 As Point3D, ByVal point2 As Point3D, ByVal point3 As Point3D)
        '=======================================================
        Dim index1 As Integer = AddPoint(mesh.Positions, point1)
        Dim index2 As Integer = AddPoint(mesh.Positions, point2)
        Dim index3 As Integer = AddPoint(mesh.Positions, point3)
        mesh.TriangleIndices.Add(index1)
        mesh.TriangleIndices.Add(index2)
        mesh.TriangleIndices.Add(index3)
    End Sub

    ''' <summary>
    ''' Returns the index of the point just added, which is the last one in the collection.
    ''' </summary>
    Private Function AddPoint(ByVal points As Point3DCollection, ByVal point As Point3D) As Integer
        '=======================================================
        points.Add(point)
        Return points.Count - 1
    End Function

    ' Position the camera.
    Private Sub PositionCamera()
        '=======================================================
        ' Convert into rectangular coordinates.
        Dim camera_height As Double = CameraR * Math.Sin(CameraPhi)
        ' Converts the spherical values to Cartesian: height R sin(phi) and horizontal radius R
        ' cos(phi), split by theta into X and Z. Defaults give about (4.11, 1.85, 3.96).
        Dim camera_radius_xz As Double = CameraR * Math.Cos(CameraPhi)
        Dim camera_x As Double = camera_radius_xz * Math.Cos(CameraTheta)
        Dim camera_z As Double = camera_radius_xz * Math.Sin(CameraTheta)

        ' Translate in the X direction.
        camera_x += CameraX
        ' CameraX is added to X before the look direction is formed, so the camera shifts sideways
        ' but keeps aiming at the world origin.
        TheCamera.Position = New Point3D(camera_x, camera_height, camera_z)
        ' Looking along minus the position always points at (0, 0, 0) with Y as up.
        TheCamera.LookDirection = New Vector3D(-camera_x, -camera_height, -camera_z)
        TheCamera.UpDirection = New Vector3D(0, 1, 0)
    End Sub

    ''' <summary>
    ''' 3D Bild mit Pileltaste verschieben
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>

    Private Sub TimerKeyDown_Tick(sender As Object, e As EventArgs) Handles TimerKeyDown.Tick

        ' Runs every 50 ms: reads key states, updates the camera values and re-places the camera
        ' once if anything changed. Returns at once while a print or save dialog is open.
        If noKeyCtrl Then Exit Sub
        Dim changed As Boolean = False
        Dim ctrl As Boolean = BasicFunc.GetAsyncKeyState_(Keys.ControlKey)
        Dim w = CBool(BasicFunc.GetAsyncKeyState_(Keys.ShiftKey))

        ' Keys are ignored when this window is not active, unless cb3DKeySyncVal is set.
        If Not (cb3DKeySyncVal OrElse BasicFunc.GetActiveWindow() = Me.Handle) Then Exit Sub
        If CBool(BasicFunc.GetAsyncKeyState_(Keys.Up)) Then
            If w Then
                CameraPhi += CameraDPhi / 10
            Else
                CameraPhi += CameraDPhi
            End If
            ' Elevation is clamped to at most straight overhead; e.g. plain Up adds 0.1 rad per
            ' tick, about 2 rad per second while held.
            If CameraPhi > Math.PI / 2 Then CameraPhi = Math.PI / 2
            changed = True
        End If

        If CBool(BasicFunc.GetAsyncKeyState_(Keys.Down)) Then
            If w Then
                CameraPhi -= CameraDPhi / 10
            Else
                CameraPhi -= CameraDPhi
            End If
            ' Elevation is clamped to at most straight below.
            If CameraPhi < -Math.PI / 2 Then CameraPhi = -Math.PI / 2
            changed = True
        End If

        ' Ctrl has priority: with Ctrl, Left and Right shift the camera in X by 0.1; otherwise
        ' they turn the azimuth, finely with Shift.
        If ctrl Then
            If CBool(BasicFunc.GetAsyncKeyState_(Keys.Left)) Then
                CameraX -= 0.1
                changed = True
            End If
            If CBool(BasicFunc.GetAsyncKeyState_(Keys.Right)) Then
                CameraX += 0.1
                changed = True
            End If
        ElseIf w Then
            ' With Shift held, Left and Right turn by 0.01 rad per tick instead of 0.1.
            If CBool(BasicFunc.GetAsyncKeyState_(Keys.Left)) Then
                CameraTheta += CameraDTheta / 10
                changed = True
            End If
            If CBool(BasicFunc.GetAsyncKeyState_(Keys.Right)) Then
                CameraTheta -= CameraDTheta / 10
                changed = True
            End If
        Else
            If CBool(BasicFunc.GetAsyncKeyState_(Keys.Left)) Then
                CameraTheta += CameraDTheta
                changed = True
            End If
            If CBool(BasicFunc.GetAsyncKeyState_(Keys.Right)) Then
                CameraTheta -= CameraDTheta
                changed = True
            End If
        End If


        ' Plus moves the camera closer, by 1 or with Shift by 0.1, but never closer than 0.1.
        If CBool(BasicFunc.GetAsyncKeyState_(Keys.Oemplus)) Then
            If w Then
                CameraR -= 0.1
            Else
                CameraR -= 1
            End If
            If CameraR < 0.1 Then CameraR = 0.1
            changed = True
        End If
        ' Minus moves the camera away with no upper limit.
        If CBool(BasicFunc.GetAsyncKeyState_(Keys.OemMinus)) Then
            If w Then
                CameraR += 0.1
            Else
                CameraR += 1
            End If
            changed = True
        End If

        ' Escape closes the window, which runs FormClosing and saves the window bounds.
        If CBool(BasicFunc.GetAsyncKeyState_(Keys.Escape)) Then Me.Close()

        ' Home restores the same start values as the field initializers.
        If CBool(BasicFunc.GetAsyncKeyState_(Keys.Home)) Then
            CameraPhi = 0.5 * Math.PI / 5
            CameraTheta = Math.PI / 4.1
            CameraR = 6
            CameraX = 0
            changed = True
        End If

        ' P prints and S saves a JPEG; both set noKeyCtrl so the held key does not fire again
        ' while their dialogs are open.
        If BasicFunc.GetAsyncKeyState_(Keys.P) Then Print3D()
        If BasicFunc.GetAsyncKeyState_(Keys.S) Then crtJPG()


        ' The camera is updated once per tick, even when several keys changed it.
        If changed Then
            PositionCamera()
        End If

    End Sub

    Private Sub Print3D()
        ' Key polling is paused for the whole confirmation and print process and switched on again
        ' after the Try block.
        noKeyCtrl = True
        Try
            BasicFunc.WriteLog("do Grafik3D.Print3D", 500, 0, 0, True)

            ' The question uses MsgBoxO as owner; the returned value is compared as a WPF
            ' MessageBoxResult.
            Dim result = CType(BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, St(313), MsgBoxO, MessageBoxButtons.OKCancel, " ", MessageBoxIcon.Question, 0), System.Windows.MessageBoxResult)
            If result = MessageBoxResult.OK Then
                BasicFunc.ScreenMousePointer(Me, MousePointer.hourglass)

                Dim pDiag As System.Windows.Controls.PrintDialog = New System.Windows.Controls.PrintDialog()
                ' Prints the 3D control directly, with the window title as the job description.
                pDiag.PrintVisual(DirectCast(UsrControl3D, Media.Visual), Text)
            End If
        Catch ex As Exception
            Dim s As String = ex.Message
            BasicFunc.WriteLog("Grafik3D.Print3D: " & s, BasicFunc.logmode, 0, 0, True)
            BasicFunc.MsgBox_(BasicFunc.mellanoFontMSG, s, MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Error, 0)
        Finally
            BasicFunc.WriteLog("Grafik3D.Print3D done", 500, 0, 0, True)
            BasicFunc.ScreenMousePointer(Me, MousePointer.normal)
        End Try
        ' Runs after the Try block, so polling resumes after errors as well.
        noKeyCtrl = False
    End Sub
    ''' <summary>
    ''' Asks for a file name and writes the current 3D view as a JPEG. Key polling is paused
    ''' meanwhile.
    ''' </summary>
    Private Sub crtJPG()
        noKeyCtrl = True
        Dim sfd As SaveFileDialog
        Dim factor As Integer = 6
        ' The bitmap is 4.8 times the window size: an 800 x 600 window gives 3840 x 2880 pixels,
        ' rendered at 600 dpi.
        Dim h As Long = CLng(Me.Width * (factor * 0.8))
        Dim v As Long = CLng(Me.Height * (factor * 0.8))
        Dim dpi As Integer = 100 * factor

        sfd = New SaveFileDialog

        sfd.InitialDirectory = MyDocFolder
        sfd.Filter = St(145) & " (*.JPG)|**.jpg|all files (*.*)|*.*"
        sfd.RestoreDirectory = True

        ' Default name is the window title up to ModLANLETRA.dDelim, passed through
        ' BasicFunc.Erlaubt with a fixed set of characters and "_".
        sfd.FileName = BasicFunc.Erlaubt(Trim(BasicFunc.Left_(Me.Text, InStr(Me.Text, ModLANLETRA.dDelim))), " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890.-_+)(äöüÄÖÜ[]~", "_", False)

        If sfd.ShowDialog() = DialogResult.OK Then
            Dim bf As BitmapFrame
            ' The chosen file name is filtered again with a slightly wider set that also keeps
            ' comma, semicolon, backslash and ampersand; the folder part is kept as picked.
            Dim fname As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sfd.FileName), BasicFunc.Erlaubt(System.IO.Path.GetFileName(sfd.FileName), " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890,;.-_+)(äöüÄÖÜ\&[]~", "_", False))
            Dim FStream As Object

            ' Renders UsrControl3D into an off-screen bitmap, independent of what is currently on
            ' screen.
            Dim TrgBMP As New RenderTargetBitmap(CInt(h), CInt(v), dpi, dpi, PixelFormats.Pbgra32)
            TrgBMP.Render(UsrControl3D)
            bf = BitmapFrame.Create(TrgBMP)

            Dim encoder As New JpegBitmapEncoder
            encoder.Frames.Add(bf)
            ' FileMode.Create overwrites an existing file of the same name.
            FStream = New System.IO.FileStream(fname, System.IO.FileMode.Create, System.IO.FileAccess.Write)

            encoder.Save(FStream)
            FStream.close()

        End If
        noKeyCtrl = False
    End Sub
    Public Sub btn_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Opens the menu at the current cursor position in screen coordinates, for any mouse
        ' button.
        ContextMenuStrip1.Show(System.Windows.Forms.Control.MousePosition)

    End Sub

    ''' <summary>
    ''' Same action as the S key.
    ''' </summary>
    Private Sub Save3DToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Save3DToolStripMenuItem.Click
        crtJPG()
    End Sub

    ''' <summary>
    ''' Same action as the P key.
    ''' </summary>
    Private Sub Print3DToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Print3DToolStripMenuItem.Click
        Print3D()
    End Sub

    Private Sub Grafik3D_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize


    End Sub


End Class
