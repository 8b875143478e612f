' Builds the result text for a label and a longer detail block, turns voucher codes into
' dash-separated groups of five, measures how much rotated ellipses overlap, keeps the Amsler
' field arrays at the right size, converts flags to and from "+"/"-" markers, and fetches or
' caches a list of mail providers. GetcurLANLETRAIndices runs CalculateAmsler once per eye and
' reads the numbers back out of frm.lblValues.Text. getlastLANLETRA (after loading an older file)
' and compareIndices (against oldInd) both rely on that label text. Module-level flags such as
' ShowGesIndex, ShowIndex, CalcMethod and the ScotomGemessen markers shape the formatted text.
' Several routines log exceptions through WriteLog instead of letting them propagate.
Imports System.Drawing.Drawing2D

Partial Module ModLANLETRA


    ''' <summary>
    ''' LabelTag always receives the full text with every index. The returned string may be
    ''' shortened by ShowGesIndex or ShowIndex, and optio appends the detail block.
    ''' </summary>
    Public Function FormatLabel1_text( _
    ByVal gDeviation As Double, _
    ByVal Ind1 As Double, _
    ByVal Ind2 As Double, _
    ByVal Ind3 As Double, _
    ByVal ScotomIndex As Double, _
    ByVal scotomExzent As Double, _
    ByRef LabelTag As String,
    Optional ByVal optio As Boolean = False,
    Optional ByVal maxX As Double = 0,
    Optional ByVal maxY As Double = 0,
    Optional ByVal dHori As Double = 0,
    Optional ByVal dVert As Double = 0,
    Optional ByVal eHori As Double = 0,
    Optional ByVal eVert As Double = 0,
    Optional ByVal aHori As Double = 0,
    Optional ByVal aVert As Double = 0,
    Optional ByVal scotomArea As Double = 0,
    Optional ByVal scotomAreaSum_Meta As Double = 0,
    Optional ByVal welchesAuge As Integer = 0,
    Optional ByVal unformated As Boolean = False) As String

        Dim r As String = ""
        Dim sttt As String
        Dim strEx As String
        Dim se As String
        Dim f1Val As String = "0.00"
        Dim t2 As String = "{0:0.00000}"
        Dim aVert2 As Double

        ' The unformated format keeps four to ten decimals, so 1.5 becomes "1.5000" instead of
        ' "1.50".
        If unformated Then
            f1Val = "0.0000######"
        End If
        ' Called unconditionally on every formatting pass, before strAbstand is appended below.
        Call calcDistance(False)
        ' A CalcMethod of 0 or 1 gives the short form with five values. Any other method also
        ' appends scotomExzent and scotomArea.
        If CalcMethod < 2 And CalcMethod > -1 Then
            r = St(26) & DelimDP & St(wWidAdd) & " " & Format(gDeviation, f1Val) & dDelim & St(210) & DelimDP & Format(Ind1, f1Val) & dDelim & St(211) & DelimDP & Format(Ind2, f1Val) & dDelim & St(212) & DelimDP & Format(Ind3, f1Val) & dDelim & St(121) & " " & Format(ScotomIndex, f1Val) & dDelim & St(27)
        Else
            If unformated Then
                r = St(26) & DelimDP & St(wWidAdd) & " " & Format(gDeviation, f1Val) & dDelim & St(210) & DelimDP & Format(Ind1, f1Val) & dDelim & St(211) & DelimDP & Format(Ind2, f1Val) & dDelim & St(212) & DelimDP & Format(Ind3, f1Val) & dDelim & St(121) & " " & Format(ScotomIndex, f1Val) & dDelim & St(211) & DelimDP & Format(scotomExzent, f1Val) & dDelim & St(212) & DelimDP & Format(scotomArea, f1Val) & dDelim & St(27)
            Else
                ' In this formatted branch gDeviation and ScotomIndex get three decimals, while
                ' the other values use f1Val.
                r = St(26) & DelimDP & St(wWidAdd) & " " & Format(gDeviation, "0.000") & dDelim & St(210) & DelimDP & Format(Ind1, f1Val) & dDelim & St(211) & DelimDP & Format(Ind2, f1Val) & dDelim & St(212) & DelimDP & Format(Ind3, f1Val) & dDelim & St(121) & " " & Format(ScotomIndex, "0.000") & dDelim & St(211) & DelimDP & Format(scotomExzent, f1Val) & dDelim & St(212) & DelimDP & Format(scotomArea, f1Val) & dDelim & St(27)

            End If
        End If
        ' sttt is the exact text that a zero ScotomIndex and two zero values after it produce with
        ' three and two decimals and deciDelim. If any of those is nonzero, or was written with
        ' other decimals, the pattern does not match and nothing is replaced.
        sttt = St(121) & " 0" & deciDelim & "000" & dDelim & St(211) & ": 0" & deciDelim & "00" & dDelim & St(212) & ": 0" & deciDelim & "00"
        strEx = St(121) & ngemDelim & dDelim & St(211) & ":" & ngemDelim & dDelim & St(212) & ":" & ngemDelim
        ' welchesAuge 1 checks the left-eye marker and 2 the right-eye marker. The default 0 never
        ' swaps in the ngemDelim placeholders.
        If welchesAuge = 1 Then
            If ScotomGemessenLA = "-" Then r = Replace(r, sttt, strEx)
        End If
        If welchesAuge = 2 Then
            If ScotomGemessenRA = "-" Then r = Replace(r, sttt, strEx)
        End If

        LabelTag = r & strAbstand
        ' With ShowGesIndex set, the text keeps only gDeviation and ScotomIndex.
        ' GetcurLANLETRAIndices clears this flag around its CalculateAmsler calls.
        If ShowGesIndex Then
            se = St(26) & DelimDP & St(wWidAdd) & " " & Format(gDeviation, "0.000") & dDelim & St(121) & " " & Format(ScotomIndex, "0.000") & dDelim & St(27)
            r = se
        End If
        ' Without ShowIndex every value is dropped, leaving only St(27) and strAbstand.
        If ShowIndex Then
            r = r & strAbstand
        Else
            r = St(27) & strAbstand
        End If
        If optio Then
            ' This is ln(e^aHori + e^aVert), which lies slightly above the larger of the two
            ' values. For example, aHori=1 and aVert=2 give ln(2.718+7.389)=2.313.
            aVert2 = Math.Log(Math.Exp(aHori) + Math.Exp(aVert))
            ' When both are zero the formula would give ln 2 ≈ 0.693, so a zero sum forces 0. This
            ' also applies to values that cancel, such as 1 and -1.
            If (aVert + aHori) = 0 Then aVert2 = 0
            r = r + vbCrLf & "----- " & St(43) & " -----"
            r = r & vbCrLf & St(wWidAdd) & " " & Format(gDeviation, f1Val)

            r = r & vbCrLf & St(280) & " " & St(33) & DelimDP & Format(maxX, f1Val)
            r = r & vbCrLf & St(210) & " " & St(33) & DelimDP & Format(dHori, f1Val)
            r = r & vbCrLf & St(211) & " " & St(33) & DelimDP & Format(eHori, f1Val)
            r = r & vbCrLf & St(212) & " " & St(33) & DelimDP & Format(aHori, f1Val)

            r = r & vbCrLf & St(280) & " " & St(34) & DelimDP & Format(maxY, f1Val)
            r = r & vbCrLf & St(210) & " " & St(34) & DelimDP & Format(dVert, f1Val)
            r = r & vbCrLf & St(211) & " " & St(34) & DelimDP & Format(eVert, f1Val)
            r = r & vbCrLf & St(212) & " " & St(34) & DelimDP & Format(aVert, f1Val)

            ' A nonzero Ind1 selects the meta area sum for this line. Otherwise Ind3 is shown in
            ' its place, and the line below follows the same pattern.
            If Ind1 <> 0 Then
                r = r & vbCrLf & St(68) & " " & St(212) & DelimDP & Format(scotomAreaSum_Meta, f1Val)
            Else
                r = r & vbCrLf & St(68) & " " & St(212) & DelimDP & Format(Ind3, f1Val)
            End If
            If scotomAreaSum_Meta <> 0 Then
                r = r & vbCrLf & St(352) & DelimDP & Format(aVert2, f1Val)
            Else
                r = r & vbCrLf & St(352) & DelimDP & Format(Ind3, f1Val)
            End If

            r = r + vbCrLf & "----- " & St(3) & " -----"
            r = r & vbCrLf & St(3) & DelimDP & Format(ScotomIndex, f1Val)
            r = r & vbCrLf & St(211) & DelimDP & Format(scotomExzent, f1Val)
            r = r & vbCrLf & St(212) & DelimDP & Format(scotomArea, f1Val)

        End If

        ' Every dDelim directly before St(121) becomes a line feed, so each scotoma part starts on
        ' its own line in both the short text and the detail block.
        Return Replace(r, dDelim & St(121), vbLf & St(121))

    End Function

    ''' <summary>
    ''' Dashes and underscores are removed first, then a dash is inserted after every fifth
    ''' character and a trailing dash is cut. For example, "ABCDE_FGHIJ-K" becomes "ABCDE-FGHIJ-K",
    ''' and "ABCDEFGHIJ" ends as "ABCDE-FGHIJ". Empty input returns an empty string.
    ''' </summary>
    Public Function formatVoucherCode(ByVal t As String) As String
        Dim r As String
        Dim t2 As String = ""
        Dim i As Integer

        r = ""
        i = 0
        t = Replace(t, "-", "")
        t = Replace(t, "_", "")
        For i = 1 To Len(t)
            t2 = Mid_(t, i, 1)
            If i Mod 5 = 0 Then
                If t2 = "-" Then
                    r = r & t2
                Else
                    r = r & t2 & "-"
                End If

            Else
                r = r & t2
            End If
        Next
        If r.Length = 0 Then
            r = t
        Else
            If Right_(r, 1) = "-" Then
                r = Left_(r, r.Length - 1)
            End If
        End If
        Return r
    End Function

    ''' <summary>
    ''' Each row of elli holds, in columns 0 to 4, centre X, centre Y, width, height and rotation in
    ''' degrees. Only rows with a width or height above 2 take part. The sum runs over ordered
    ''' pairs, so an overlap between rows A and B is added twice and counted twice in
    ''' scotomOverLapCount. The area is in zoomed units, scaled by ZoomFaktorAmsler squared.
    ''' </summary>
    Public Function CalcEllipsenAreaIntersection(ByVal elli(,) As Integer, ByVal fillRegion As Boolean) As Double


        WriteLog("ModLANLETRA.CalcEllipsenAreaIntersection: ", 1100, 0, 0, True)
        ' On any error the handler logs and Resume Next continues with the statement after the
        ' failing one.
        On Error GoTo L0
        Dim cx As Int32 = 0
        Dim cy As Int32 = 0
        Dim P1 As Point
        Dim faktor As Single
        Dim scans() As RectangleF
        Dim i As Integer
        Dim a As Double
        Dim gscans As Long
        Dim scotomAreaSum As Double
        Dim r As New Region
        Dim gPo As Point
        Dim gP As GraphicsPath()

        P1 = New Point
        gPo = New Point

        ' Rows that fail the size test leave their slot as Nothing. The pairing loop applies the
        ' same test, so those slots are never used.
        ReDim gP(scotomaMax - 1)
        faktor = 1.0!

        scans = Nothing
        i = 0
        a = 0.0!
        scotomOverLapCount = 0

        For cx = 0 To scotomaMax - 1
            If (elli(cx, 2) > 2 Or elli(cx, 3) > 2) Then
                Dim gPath As New GraphicsPath
                ' The bounding box's top-left corner is the centre minus half the size, scaled by
                ' ZoomFaktorAmsler.
                gPo.X = (elli(cx, 0) - elli(cx, 2) / 2) * ZoomFaktorAmsler
                gPo.Y = (elli(cx, 1) - elli(cx, 3) / 2) * ZoomFaktorAmsler
                P1.X = CInt(elli(cx, 0) * ZoomFaktorAmsler)
                P1.Y = CInt(elli(cx, 1) * ZoomFaktorAmsler)
                gPath.AddEllipse(gPo.X, gPo.Y, CInt(elli(cx, 2) * ZoomFaktorAmsler), CInt(elli(cx, 3) * ZoomFaktorAmsler))
                Dim myMatrix As New Matrix()
                ' Rotation is about the scaled centre, so the ellipse turns in place.
                myMatrix.RotateAt(CInt(elli(cx, 4)), P1)
                gPath.Transform(myMatrix)
                gP(cx) = gPath
            End If
        Next
        scotomAreaSum = 0.0#
        gscans = 0
        For cx = 0 To scotomaMax - 1
            If (elli(cx, 2) > 2 Or elli(cx, 3) > 2) Then
                For cy = 0 To scotomaMax - 1
                    If (elli(cy, 2) > 2 Or elli(cy, 3) > 2) Then
                        If cx <> cy Then
                            Dim reg As New Region(gP(cx))
                            Dim r2 As New Region(gP(cy))
                            reg.Intersect(r2)
                            ' Anzahl Quadrate im Schnittbereich
                            scans = reg.GetRegionScans(New Matrix())
                            ' The scans are rectangles that together cover the intersection, so
                            ' summing width times height gives its area. For example, scans of
                            ' 10x2 and 8x3 add up to 44.
                            gscans = scans.Length
                            a = 0
                            If gscans > 0 Then
                                For i = 0 To UBound(scans)
                                    a = a + scans(i).Height * scans(i).Width
                                Next
                                scotomAreaSum = scotomAreaSum + a

                                scotomOverLapCount = scotomOverLapCount + 1
                            End If
                        End If
                    End If
                Next
            End If
        Next
        Return scotomAreaSum
L0:     WriteLog("ModLANLETRA.CalcEllipsenAreaIntersection: " & Err.Description, logmode, Err.Number, 0, True)

        Resume Next
    End Function

    Public Sub redimAmslerField(ByVal AnzFelder As Integer)

        Try
            ' Only the first dimension of AmslerBezierFeldH is compared. ReDim without Preserve
            ' clears all eight arrays, each sized AnzFelder by AnzFelder by 4. When the size
            ' already matches, their contents are kept.
            If UBound(AmslerBezierFeldH) + 1 <> AnzFelder Then
                ReDim AmslerBezierFeldH(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldV(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldHlA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldVlA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldHrA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldVrA(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldHd(AnzFelder - 1, AnzFelder - 1, 3)
                ReDim AmslerBezierFeldVd(AnzFelder - 1, AnzFelder - 1, 3)
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.redimAmslerField: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' True becomes "+" and False becomes "-", the same markers that FormatLabel1_text tests on
    ''' ScotomGemessenLA and ScotomGemessenRA.
    ''' </summary>
    Public Function getCurrentState(ByVal s As Boolean) As String
        Try
            If s Then
                Return "+"
            Else
                Return "-"
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.getCurrentState: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Only an exact "+" yields True. Anything else, including "-" or an empty string, yields
    ''' False.
    ''' </summary>
    Public Function setCurrentState(ByVal str As String) As Boolean
        Try
            If str = "+" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.setCurrentState: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 1 holds the right-eye state and bit 2 the left-eye state, so both set gives 3 and
    ''' neither gives 0.
    ''' </summary>
    Public Sub setCurInvState()
        Try

            LastInversStat = 0

            If CurrentInversStateRA Then
                LastInversStat = LastInversStat Or 1
            End If

            If CurrentInversStateLA Then
                LastInversStat = LastInversStat Or 2
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.setCurInvState: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub

    Public Sub getMozillaMailProvider(ByVal FiNa As String)
        Try

            Dim _t As New System.Threading.Thread(Sub()
                                                  End Sub)
            _t.Start()

        Catch ex As Exception
            WriteLog("ModLANLETRA.getMozillaMailProvider: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' The chosen file is the one matching the user-domain prefix whose last-write day is nearest
    ''' to today but not today. Its indices are then computed through GetcurLANLETRAIndices.
    ''' </summary>
    Public Function getlastLANLETRA(ByRef frm As Form1) As LANLETRAIndicies
        Dim a As LANLETRAIndicies

        Dim fd As Date
        Dim fd1 As Date

        Dim dif As Integer
        Dim gff() As String, fNum As Integer

        Dim FilNa, aFil As String

        Dim difMin As Integer


        Try

            fd = DateTime.Now
            fd1 = DateTime.Now

            gff = BasicFunc.GetSubFiles(MyDocFolder, Environment.UserDomainName.ToString & "*.akf", 0, True, False)
            ' With no matching files, the default LANLETRAIndicies is returned without loading
            ' anything.
            If gff Is Nothing Then Return a
            fNum = 0
            difMin = 99999999
            dif = 0
            FilNa = ""
            aFil = ""
            For fNum = 0 To UBound(gff)
                fd1 = System.IO.File.GetLastWriteTime(gff(fNum))
                ' The absolute value counts future dates like past ones. The dif > 0 test skips
                ' files written today, and the strict "<" keeps the first of equally near files.
                ' For example, files written 0, 3 and 7 days ago select the 3-day one.
                dif = Math.Abs(DateDiff(DateInterval.Day, fd.Date, fd1.Date))
                If dif < difMin And dif > 0 Then
                    difMin = dif
                    FilNa = gff(fNum)
                End If
            Next
            If FileEx(FilNa, False) Then
                loadFile(frm, FilNa, 0, "", "", False)
            End If
            a = GetcurLANLETRAIndices(frm)

        Catch ex As Exception
            WriteLog("ModLANLETRA.getlastLANLETRA: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        ' After an exception, whatever was assigned to a before the failure is returned.
        Return a
    End Function

    ''' <summary>
    ''' Returns -1 if any of the six current indices exceeds 105% of its oldInd value. Otherwise it
    ''' returns 1 if any falls below 95%, and 0 if none does. Worsening wins because it returns
    ''' early.
    ''' </summary>
    Public Function compareIndices(ByRef frm As Form1) As Short
        Dim aIndices As LANLETRAIndicies
        Dim cV_old_dIndRA, cV_old_eIndRA, cV_old_aIndRA As Double
        Dim cV_old_dIndLA, cV_old_eIndLA, cV_old_aIndLA As Double

        compareIndices = 0

        cV_old_dIndRA = 1.05
        cV_old_eIndRA = 1.05
        cV_old_aIndRA = 1.05

        cV_old_dIndLA = 1.05
        cV_old_eIndLA = 1.05
        cV_old_aIndLA = 1.05

        aIndices = GetcurLANLETRAIndices(frm)

        If aIndices.dIndexRA > oldInd.dIndexRA * cV_old_dIndRA Then compareIndices = -1    'LANLETRA wird schlechter
        If aIndices.eIndexRA > oldInd.eIndexRA * cV_old_eIndRA Then compareIndices = -1    'LANLETRA wird schlechter
        If aIndices.aIndexRA > oldInd.aIndexRA * cV_old_aIndRA Then compareIndices = -1    'LANLETRA wird schlechter

        If aIndices.dIndexLA > oldInd.dIndexLA * cV_old_dIndLA Then compareIndices = -1    'LANLETRA wird schlechter
        If aIndices.eIndexLA > oldInd.eIndexLA * cV_old_eIndLA Then compareIndices = -1    'LANLETRA wird schlechter
        If aIndices.aIndexLA > oldInd.aIndexLA * cV_old_aIndLA Then compareIndices = -1    'LANLETRA wird schlechter


        If compareIndices = -1 Then Return compareIndices

        ' Here 1 + (1 - 1.05) = 0.95. With an old value of 2.0, a current 2.2 exceeds 2.1 and
        ' gives -1, 1.8 is below 1.9 and gives 1, and 2.0 stays 0.
        If aIndices.dIndexRA < oldInd.dIndexRA * (1 + (1 - cV_old_dIndRA)) Then compareIndices = 1    'LANLETRA wird besser
        If aIndices.eIndexRA < oldInd.eIndexRA * (1 + (1 - cV_old_eIndRA)) Then compareIndices = 1    'LANLETRA wird besser
        If aIndices.aIndexRA < oldInd.aIndexRA * (1 + (1 - cV_old_aIndRA)) Then compareIndices = 1    'LANLETRA wird besser

        If aIndices.dIndexLA < oldInd.dIndexLA * (1 + (1 - cV_old_dIndLA)) Then compareIndices = 1    'LANLETRA wird besser
        If aIndices.eIndexLA < oldInd.eIndexLA * (1 + (1 - cV_old_eIndLA)) Then compareIndices = 1    'LANLETRA wird besser
        If aIndices.aIndexLA < oldInd.aIndexLA * (1 + (1 - cV_old_aIndLA)) Then compareIndices = 1    'LANLETRA wird besser


    End Function

    ''' <summary>
    ''' The order matters. Each CalculateAmsler call overwrites frm.lblValues.Text, so the right-eye
    ''' values (argument 2) must be read before the left-eye run (argument 1). Positions 0 to 4 of
    ''' the label text map to the sum, d, e, a and scotoma indices.
    ''' </summary>
    Public Function GetcurLANLETRAIndices(ByRef frm As Form1) As LANLETRAIndicies
        Dim a As LANLETRAIndicies

        ShowGesIndex = False

        CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, frm.TreeView1, True, False, 2)
        a.SumIndexRA = GetMessWert(frm.lblValues.Text, 0)
        a.dIndexRA = GetMessWert(frm.lblValues.Text, 1)
        a.eIndexRA = GetMessWert(frm.lblValues.Text, 2)
        a.aIndexRA = GetMessWert(frm.lblValues.Text, 3)
        a.scotomaIndexRA = GetMessWert(frm.lblValues.Text, 4)
        CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, frm.TreeView1, True, False, 1)
        a.SumIndexLA = GetMessWert(frm.lblValues.Text, 0)
        a.dIndexLA = GetMessWert(frm.lblValues.Text, 1)
        a.eIndexLA = GetMessWert(frm.lblValues.Text, 2)
        a.aIndexLA = GetMessWert(frm.lblValues.Text, 3)
        a.scotomaIndexLA = GetMessWert(frm.lblValues.Text, 4)
        ' ShowGesIndex ends as True whatever it was before the call.
        ShowGesIndex = True

        Return a
    End Function

    Public Function getMailProvider(ByVal FileName As String) As String()
        Dim lines1() As String = Nothing

        ' Prüfen, ob Datei schon vorhanden, lesen oder aktualisieren

        Dim webData As String = ""
        ' This download sits outside the Try, so its exceptions reach the caller.
        clsNetwork.GetHttpFile(MailProviderURL, False, webData, 30000, FileName)

        Try

            ' A download that is empty or contains "error" falls back to the cached file.
            If webData.Length > 0 And (InStr(webData, "error") = 0) Then

                Dim lines() As String
                lines = Split(webData, vbLf)

                Dim iv As Integer
                Dim iv2 As Integer
                iv = 0

                iv2 = 0
                ' Slot 0 stays empty and kept anchor fragments start at index 1, so the array
                ' returned after a download has a blank first entry.
                ReDim lines1(0)
                For iv = 0 To UBound(lines)
                    lines(iv) = GetPartStr(lines(iv), "<a", "</a>", True, True, True, True, 1, False, False, False)
                    If lines(iv).Length > 0 Then
                        ReDim Preserve lines1(UBound(lines1) + 1)
                        iv2 = iv2 + 1
                        lines1(iv2) = lines(iv)
                    End If
                Next
                Dim st1 As String = ""
                If Not IsNothing(lines1) Then
                    For iv = 0 To UBound(lines1)
                        If Not IsNothing(lines1(iv)) Then
                            ' Only non-empty entries are written, each followed by CRLF, replacing
                            ' the cached file.
                            If lines1(iv).Length > 0 Then st1 = st1 & lines1(iv) & vbCrLf
                        End If
                    Next
                    PutTextFile(FileName, st1, False, 0, False, "")
                End If
            Else
                ' The cache is split on CRLF. Because the cache ends in CRLF, the result carries a
                ' trailing empty entry, not a leading one.
                lines1 = Split(GetTextFile(FileName, 8, True, vbCrLf), vbCrLf)
            End If

            Return lines1

        Catch ex As Exception
            WriteLog("ModLANLETRA.getMailProvider: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try

        ' After an exception, lines1 is returned as it stood, which is Nothing if the failure came
        ' before its first assignment.
        Return lines1
    End Function

End Module
