' Backs up the document folders to zip archives and restores the newest matching archives. It also
' holds measurement helpers: fitting and rotating an ellipse over clicked scotoma points, applying
' the Amsler zoom and locking controls, building the viewing-distance text, reading values out of
' measurement text, and starting background threads for network time and messages. The routines
' share module-level state rather than passing it. backItUp's archive names must match the markers
' restoreItAll searches for. calcEllipse raises iDrawScotomCount and fills row ScotomaCur of the
' scotoma array, and rotateEllipse then reads that row's centre and angle. calcDistance uses
' ZoomFaktorAmsler, which CalcAmslerZoomAll sets.
Option Explicit On

Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Management
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Math
Imports WebCam_Capture
Imports System.Drawing
Imports System.Runtime.InteropServices

Partial Module ModLANLETRA




    '#############################################################################
    Public Function backItUp(ByRef frm As Form1, ByVal PutPath As String) As Boolean
        '#############################################################################
        '2017-02-16
        Dim tFiles() As String
        Dim iCount As Integer
        Dim Erfolg As Boolean
        Dim strDate, strFileDate As String
        Dim dtumFile As Date
        Dim strBackupFile1, strBackupFile2 As String
        Dim strMsg As String
        ' The status text is captured here and put back in Finally, so the label returns to its
        ' previous text whether or not the backup succeeds.
        Dim OldStatus As String = frm.ToolStripStatusLabel1.Text

        Try

            Call ScreenMousePointer(frm, MousePointer.hourglass)
            dtumFile = Now
            strFileDate = "yyyyMMdd_HHmm"
            ' The format gives names like "LANLETRA-Backup_DATA_20170216_1432.zip". Two backups within
            ' the same minute get the same name.
            strDate = dtumFile.ToString(strFileDate)
            strBackupFile1 = "LANLETRA-Backup_" & "DATA_" & strDate & ".zip"
            ' The second archive name carries the part of CurrentUserAndHost that Span takes
            ' around the backslash, in place of "DATA". restoreItAll searches for exactly these
            ' two markers, so both naming schemes must change together.
            strBackupFile2 = "LANLETRA-Backup_" & Span(CurrentUserAndHost, "\", CompareMethod.Binary, 0, False, True, 1) & "_" & strDate & ".zip"

            ' Erfolg starts true and is only ever cleared. Any locked file, failed archive or
            ' exception makes the whole call report failure.
            Erfolg = True

            iCount = 0
            frm.ToolStripStatusLabel1.Text = "Back up ..."
            ' An empty PutPath means the folder is read from the ini file. A given path is written
            ' there, so the next call with an empty path reuses it.
            If PutPath = "" Then
                PutPath = cvtNothingStr(CStr(ReadFromIniFile(iniFile, "System", "BackupPath", "", IniRetVal.Text, "", 0)))
            Else
                WriteToIniFile(iniFile, "System", "BackupPath", PutPath, 3, False, "", 0)
            End If

            ' Only the DATA name gets the folder prefix here. The second name is prefixed inside
            ' the branch below, because only that branch uses it.
            strBackupFile1 = AddSlash(PutPath, False, "\", True) & strBackupFile1
            tFiles = GetSubFiles(MyDocFolder, "*.*", 10, True, False)
            For iCount = 0 To UBound(tFiles)
                ' A file that fileUnLock rejects is logged and its entry is blanked rather than
                ' removed. The array keeps its size, the other files are still archived, and the
                ' call then returns false.
                If clsNetwork.fileUnLock(tFiles(iCount)) = False Then
                    WriteLog("ModLANLETRA.backItUp not saved file: " & tFiles(iCount), logmode, 0, 0, True)
                    tFiles(iCount) = ""
                    Erfolg = False
                End If
            Next
            If Not addFilesToArchiv(strBackupFile1, tFiles, frm.ToolStripProgressBar1, True) Then Erfolg = False
            ' Lets the form repaint the status label and progress bar between the two archive
            ' runs.
            Application.DoEvents()

            ' The second archive is made only when the local folder differs from the document
            ' folder. Otherwise the DATA archive already covers it, which restoreItAll relies on.
            If MyDocFolder <> MyDocFolderLocal Then
                ' if laufwerk <> lokal and folder <> me then do it
                strBackupFile2 = AddSlash(PutPath, False, "\", True) & strBackupFile2
                tFiles = GetSubFiles(MyDocFolderLocal, "*.*", 10, True, False)
                If Not addFilesToArchiv(strBackupFile2, tFiles, frm.ToolStripProgressBar1, True) Then Erfolg = False
            End If

            frm.ToolStripProgressBar1.Visible = False
            ' Only a complete backup counts for the reminder.
            If Erfolg Then Call WriteToIniFile(iniFile, "System", "BackupLastDate", Now.ToString, 3, False, "", 0)

        Catch ex As Exception
            Erfolg = False
            ' Exceptions are logged with their stack trace and turned into a false return, so the
            ' caller never receives them.
            Call WriteLog("ModLANLETRA.backItUp: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        Finally
            frm.ToolStripStatusLabel1.Text = OldStatus
            Call ScreenMousePointer(frm, MousePointer.normal)
        End Try
        Return Erfolg
    End Function

    '#############################################################################
    Public Sub restoreItAll(ByRef frm As Form1, ByVal PutPath As String)
        '#############################################################################
        Dim tFiles() As String
        Dim dtumFile, tdtumFile As Date
        Dim iCount As Integer
        Dim backupFiles() As String
        Dim res As Integer = 0
        Dim OldStatus As String = frm.ToolStripStatusLabel1.Text()
        Dim strIniFile As String
        Dim UserDocFolder As String

        Try
            Call ScreenMousePointer(frm, MousePointer.hourglass)
            frm.ToolStripStatusLabel1.Text = "restore ..."
            ' Lists the backup folder. Archives are then told apart only by the name markers
            ' backItUp writes.
            tFiles = GetSubFiles(PutPath, "*.*", 1, True, False)

            ' With no file at all, res stays 0.
            If UBound(tFiles) >= 0 Then
                tdtumFile = Now()
                iCount = 0
                ' Slot 0 receives the newest per-user archive and slot 1 the newest DATA archive;
                ' both start empty.
                ReDim backupFiles(1)
                ' A fixed early date serves as the starting "newest" value, so real file times
                ' pass the test below.
                dtumFile = CDate("01.01.1990")
                tdtumFile = dtumFile
                backupFiles(0) = "" : backupFiles(1) = ""
                For iCount = 0 To UBound(tFiles)
                    If InStr(tFiles(iCount), "_DATA_", CompareMethod.Text) > 0 Then
                        tdtumFile = IO.File.GetLastWriteTime(tFiles(iCount))
                        ' A file replaces the current pick only when DateDiff reports a positive
                        ' number of minutes. On equal results the file listed first stays.
                        If DateDiff(DateInterval.Minute, dtumFile, tdtumFile) > 0 Then
                            dtumFile = tdtumFile
                            backupFiles(1) = tFiles(iCount)
                        End If
                    End If
                Next
                dtumFile = CDate("01.01.1990")
                For iCount = 0 To UBound(tFiles)
                    ' The same search for the per-user archive, keyed on "_" plus the Span part of
                    ' CurrentUserAndHost plus "_", as backItUp builds it.
                    If InStr(tFiles(iCount), "_" & Span(CurrentUserAndHost, "\", CompareMethod.Binary, 0, False, True, 1) & "_", CompareMethod.Text) > 0 Then
                        tdtumFile = IO.File.GetLastWriteTime(tFiles(iCount))
                        If DateDiff(DateInterval.Minute, dtumFile, tdtumFile) > 0 Then
                            dtumFile = tdtumFile
                            backupFiles(0) = tFiles(iCount)
                        End If
                    End If
                Next
                ' A single data folder gets only the DATA archive from backItUp, which then holds
                ' the local folder too.
                If backupFiles(0) = "" Then backupFiles(0) = backupFiles(1)
                ' Only a pick ending in .zip is restored; otherwise res becomes 1 and nothing is
                ' extracted.
                If LCase(GetExt(backupFiles(0), True)) = ".zip" Then
                    ' The per-user archive is extracted into MyDocFolderLocal first, because the
                    ' ini file read next is among the files just restored.
                    If getFilesFromArchiv(backupFiles(0), MyDocFolderLocal, frm.ToolStripProgressBar1, frm, True) Then
                        ' The ini path is EigeneDateienPfad plus the short title with
                        ' "(professional)" removed, case-insensitively, plus "-Dateien". The file
                        ' name depends on UserVersion "S" or "P"; for any other value no file name
                        ' is appended.
                        strIniFile = EigeneDateienPfad & Trim(Replace(MyShortTitle, "(professional)", "", 1, -1, CompareMethod.Text)) & "-Dateien"
                        strIniFile = AddSlash(strIniFile, False, "\", True)
                        If UserVersion = "S" Then strIniFile = strIniFile & "LANLETRA-User.ini"
                        If UserVersion = "P" Then strIniFile = strIniFile & "LANLETRA.ini"
                        ' MyDocFolderLocal is passed as the default for the DocFolder key, and the
                        ' result gets a trailing backslash.
                        UserDocFolder = AddSlash(CStr(ReadFromIniFile(strIniFile, "System", "DocFolder", MyDocFolderLocal, IniRetVal.Text, "", 0)), False, "\", True)
                        ' The DATA archive goes to that folder. When slot 0 fell back to the DATA
                        ' archive, the same archive is extracted twice, once into each folder.
                        If LCase(GetExt(backupFiles(1), True)) = ".zip" And UserDocFolder.Length > 0 Then
                            If getFilesFromArchiv(backupFiles(1), UserDocFolder, frm.ToolStripProgressBar1, frm, True) = False Then
                                res = 3
                            End If
                        Else
                            res = 2
                        End If
                    Else
                        res = 4
                    End If
                Else
                    res = 1
                End If
            End If

            frm.ToolStripProgressBar1.Visible = False
            ' The cursor is reset before the message box appears; Finally resets it once more.
            Call ScreenMousePointer(frm, MousePointer.normal)

            ' res 0 means both extractions succeeded. The nonzero codes are: 1, no zip for the
            ' first step; 4, that extraction failed; 2, no DATA zip or an empty DocFolder; 3, the
            ' DATA extraction failed. Any of them shows St(347) and keeps the program running.
            If res = 0 Then
                ' 2019-02-06: Changes for renaming the App
                MsgBox_(app4eyesFontMSG, St(346), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk, 0)
                ' forcePrgEnd is set before Restart, so it is already true while the form shuts
                ' down.
                forcePrgEnd = True
                Application.Restart()
            Else
                MsgBox_(app4eyesFontMSG, St(347), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk, 0)
            End If

        Catch ex As Exception
            Call WriteLog("ModLANLETRA.restoreItAll: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        Finally
            frm.ToolStripStatusLabel1.Text = OldStatus
            Call ScreenMousePointer(frm, MousePointer.normal)
        End Try

    End Sub

    ''' <summary>
    ''' Fits an ellipse to the clicked points in scotmanuell and writes it into row ScotomaCur of
    ''' scotoma: columns 0 and 1 hold the centre, 2 and 3 the width and height, 4 the tilt in
    ''' degrees.
    ''' </summary>
    Public Sub calcEllipse(ByRef scotoma(,) As Integer, ByVal ScotomaCur As Integer)
        ' Zeichne Ellipsen Shapes
        Dim PunktMaxL, PunktMaxR, PunktMaxT, PunktMaxB As Point
        Dim RealRad() As Integer

        On Error GoTo fehler

        WriteLog("Do calcEllipse", 1100, 0, 0, True)
        ' The counter is raised before the loop, so indices 0 through the new value are read, and
        ' scotmanuell must hold that many points.
        iDrawScotomCount = iDrawScotomCount + 1

        ReDim RealRad(iDrawScotomCount)
        Dim n As Integer = 0
        Dim i As Integer = CInt(iDrawScotomCount / 2)

        Dim i1, i2, i3, i4, iCount As Integer
        Dim xMin As Integer = 99999, XMax As Integer = 0
        Dim yMin As Integer = 99999, yMax As Integer = 0
        Dim RadX, RadY, dRadX, dRadY As Integer

        RadX = 0
        RadY = 0
        dRadX = 0
        dRadY = 0
        For iCount = 0 To iDrawScotomCount
            ' Suche Punkte mit max und min als Ellipsengrundlage 
            If scotmanuell(iCount).X < xMin And scotmanuell(iCount).X <> 0 Then
                xMin = scotmanuell(iCount).X
                PunktMaxL.X = scotmanuell(iCount).X
                PunktMaxL.Y = scotmanuell(iCount).Y
            End If
            If scotmanuell(iCount).Y < yMin And scotmanuell(iCount).Y <> 0 Then
                yMin = scotmanuell(iCount).Y
                PunktMaxT.X = scotmanuell(iCount).X
                PunktMaxT.Y = scotmanuell(iCount).Y
            End If
            If scotmanuell(iCount).X > XMax And scotmanuell(iCount).X <> 0 Then
                XMax = scotmanuell(iCount).X
                PunktMaxR.X = scotmanuell(iCount).X
                PunktMaxR.Y = scotmanuell(iCount).Y
            End If
            If scotmanuell(iCount).Y > yMax And scotmanuell(iCount).Y <> 0 Then
                yMax = scotmanuell(iCount).Y
                PunktMaxB.X = scotmanuell(iCount).X
                PunktMaxB.Y = scotmanuell(iCount).Y
            End If
            RealRad(iCount) = Sqrt(scotmanuell(iCount).X * scotmanuell(iCount).X + scotmanuell(iCount).Y * scotmanuell(iCount).Y)
        Next iCount

        ' Each axis yields half the angle, in degrees, of the line between its two extreme points.
        ' For example, left (10,20) and right (50,60) give atan(1), which is 45°, halved to 22.5
        ' and stored as 22.
        RadX = (180 / PI) * Atan((PunktMaxR.Y - PunktMaxL.Y) / (PunktMaxR.X - PunktMaxL.X)) / 2
        RadY = (180 / PI) * Atan((PunktMaxB.X - PunktMaxT.X) / (PunktMaxB.Y - PunktMaxT.Y)) / 2

        ' The tilt is the mean of both half-angles; with RadY at 0, the example above gives 11.
        scotoma(ScotomaCur, 4) = (RadX + RadY) / 2

        ' The centre is the box midpoint. The Double is rounded on storing, so xMin 10 and XMax 15
        ' give 12.5, stored as 12 by rounding to even.
        scotoma(ScotomaCur, 0) = xMin + (XMax - xMin) / 2
        scotoma(ScotomaCur, 1) = yMin + (yMax - yMin) / 2

        scotoma(ScotomaCur, 2) = (XMax - xMin)
        scotoma(ScotomaCur, 3) = (yMax - yMin)

        ' Width and height are scaled by the cosine of the tilt: 40 at 11° becomes 39.27, stored
        ' as 39.
        scotoma(ScotomaCur, 2) = Cos(scotoma(ScotomaCur, 4) * PI / 180) * scotoma(ScotomaCur, 2)
        scotoma(ScotomaCur, 3) = Cos(scotoma(ScotomaCur, 4) * PI / 180) * scotoma(ScotomaCur, 3)

        HasChanged = True

        Exit Sub
' Any error is logged, and Resume Next continues at the following statement, so the later columns
' are still written.
fehler:
        WriteLog("modLANLETRA.calcEllipse: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns the tilt in column 4 of row ScotomaCur by a fixed step. The direction follows the drag
    ''' from the first to the last point in scotmanuell, and the angle is wrapped back near ±180.
    ''' </summary>
    Public Sub rotateEllipse(ByRef scotoma(,) As Integer, ByVal ScotomaCur As Integer)
        On Error GoTo fehler

        WriteLog("Do rotateEllipse", 1100, 0, 0, True)
        Dim tmpLocation As Integer = 0
        Dim clickPoint0 As Point = scotmanuell(0)
        Dim clickPointMax As Point = scotmanuell(iDrawScotomCount)
        Dim rotationAngel As Integer = Math.Round(Atan((clickPointMax.Y - clickPoint0.Y) / (clickPointMax.X - clickPoint0.X)) * (180 / PI), 0)

        ' The step size comes from ten times ClickSensitivity through MussGTInt; the branches
        ' below only decide its sign.
        rotationAngel = MussGTInt(10 * ClickSensitivity, 1, False)
        'Check if rotationAngel is clockwise or counterclockwise
        If clickPoint0.Y + VERTRES < scotoma(ScotomaCur, 1) Then
            If (clickPointMax.X - clickPoint0.X) < 0 Then rotationAngel = rotationAngel * -1
        ElseIf clickPoint0.Y - VERTRES > scotoma(ScotomaCur, 1) Then
            If (clickPointMax.X - clickPoint0.X) > 0 Then rotationAngel = rotationAngel * -1
        End If

        scotoma(ScotomaCur, 4) = scotoma(ScotomaCur, 4) + rotationAngel
        If rotationAngel > 0 Then
            ' Wrap for positive steps: 175 plus 10 is 185, then (365 Mod 360) - 180 gives -175.
            scotoma(ScotomaCur, 4) = ((scotoma(ScotomaCur, 4) + 180) Mod 360) - 180
        Else
            ' Wrap for negative steps: -175 minus 10 is -185, which is below -180, so 360 is added
            ' to give 175.
            If scotoma(ScotomaCur, 4) < -180 Then scotoma(ScotomaCur, 4) = scotoma(ScotomaCur, 4) + 360
        End If

        Exit Sub
fehler:
        WriteLog("modLANLETRA.rotateEllipse: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Public Sub CalcAmslerZoom(ByRef frm As Form1)
        On Error GoTo fehler

        WriteLog("Do ModLANLETRA.ZoomAmsler", 1100, 0, 0, True)
        CalcAmslerZoomAll()
        ' When zoomed, the editing controls are locked and both grid check boxes are forced on. At
        ' factor 1 they are unlocked again.
        If ZoomFaktorAmsler <> 1 Then
            Call SetChangeControls(frm, False)
            If frm.cbHori.CheckState = CheckState.Unchecked Then
                frm.cbHori.Checked = True
            End If
            If frm.cbVert.CheckState = CheckState.Unchecked Then
                frm.cbVert.Checked = True
            End If
        Else
            Call SetChangeControls(frm, True)
        End If
        Exit Sub

fehler:
        WriteLog("ModLANLETRA.ZoomAmsler: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Sub SetChangeControls(ByRef frm As Form1, was As Boolean)
        ' Enabling is refused while notChangeable is set, but disabling always goes through.
        If was = True And notChangeable = True Then Exit Sub
        frm.cbHori.Enabled = was
        frm.cbVert.Enabled = was
        frm.cmdNull.Enabled = was
        frm.CheckBox2.Enabled = was ' invers
        ' RTB1 gets the same Boolean as ReadOnly, so in version "P" it is read-only exactly when
        ' the other controls are enabled.
        If UserVersion = "P" Then frm.RTB1.ReadOnly = was
        frm.btnStart.Enabled = was ' Go
    End Sub

    Sub CalcAmslerZoomAll()
        On Error GoTo fehler

        WriteLog("Do ModLANLETRA.ZoomAmslerAll", 1100, 0, 0, True)
        ' One factor zooms both axes: MyAFeldDim 600 and AFeldDim 400 give 1.5.
        ZoomFaktorAmsler = MyAFeldDim / AFeldDim    ' Zoomed beide Achsen am gleichen Faktor
        Exit Sub

fehler:
        WriteLog("ModLANLETRA.ZoomAmslerAll: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Function calcDistance(Optional temp As Boolean = False) As String

        Dim AbstandCm As Integer    ' Abstand in Cm
        Dim AbstandInch As Integer  ' Abstand in Inch
        Dim AbstandNorm As Integer  ' Abstand in Normal
        Dim Datum As String         ' Einheit Abstand alles als String
        Dim sAbstand As String = "" ' Abstand als String
        Dim scou As String
        On Error GoTo fehler

        WriteLog("Do ModLANLETRA.calcDistance", 1100, 0, 0, True)
        Dim dAbstand As Double      ' Abstand in Cm
        ' Example: AFeldBreite 700, ppix 200 and zoom 1 give 3.5. With tanXdeg 0.1, the next line
        ' stores CInt(35), which is 35.
        dAbstand = (AFeldBreite / ppix) * ZoomFaktorAmsler
        AbstandCm = CInt(dAbstand / tanXdeg)
        ' The division result is rounded when stored in the Integer.
        AbstandInch = AbstandCm / cm1Zoll
        AbstandNorm = AbstandInch
        scou = GetLocalCountry()
        ' The country code alone selects the unit. The listed codes get inches and all others
        ' centimetres, and bDistincm records which one was chosen.
        Select Case scou
            Case "US", "GB", "CA", "IE", "NE", "MY", "AU", "NZ"
                ' US bereich
                AbstandNorm = AbstandInch
                curEinheit = St(147) ' inch
                bDistincm = False
            Case Else
                AbstandNorm = AbstandCm
                curEinheit = St(139) ' cm
                bDistincm = True
        End Select
        ' With temp False the text goes to strAbstand and the function returns the still empty
        ' sAbstand. With temp True only the return value is filled, for example " 35 cm / 3.50
        ' cm"; Str puts a leading space before positive numbers.
        If temp = False Then
            strAbstand = Str(AbstandNorm) & " " & curEinheit ' String Abstand
        Else
            sAbstand = Str(AbstandNorm) & " " & curEinheit & " / " & Format(Math.Round(AbstandNorm * tanXdeg, 2), "0.00") & " " & curEinheit
        End If
        calcDistance = sAbstand

        Exit Function
fehler:
        WriteLog("ModLANLETRA.calcDistance: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function

    '#############################################################################
    Function checkFlickerCount() As Integer
        ' Blinkfinger auszählen 
        '#############################################################################
        Dim cnt As Integer = 0
        Dim cicnt As Integer = 0
        For cicnt = 0 To UBound(flickerFina)
            ' Nothing entries are replaced by "" in the array itself, so the call also cleans
            ' flickerFina.
            If flickerFina(cicnt) Is Nothing Then flickerFina(cicnt) = ""
            If cvtNothingStr(flickerFina(cicnt)).Length > 0 Then cnt = cnt + 1
        Next
        checkFlickerCount = cnt
    End Function

    Sub setInversStatus(ByRef frm As Form1, curPage As Integer)
        ' 2021-04-24 Richtig eingestellten Invers-Status setzen
        If EcoPrint = True Then
            frm.CheckBox2.Checked = True
        Else
            If frm.RA.Checked Then
                frm.CheckBox2.Checked = CurrentInversStateRA
            ElseIf frm.LA.Checked Then
                frm.CheckBox2.Checked = CurrentInversStateLA
            End If
        End If
    End Sub

    '#############################################################################
    Public Function Check4oldMeasurements() As Integer
        '#############################################################################
        ' Alte Messungen als .AKF files im Documentenfolder vorhanden?
        '#############################################################################
        Return System.IO.Directory.GetFiles(MyDocFolder, "*.akf").Count
    End Function

    Function GetMessWert(StrD As String, was As Integer) As Double
        '    Public St_120 :Width St_121 :distHori St_210 :Measured Text St_211 :Measured Points St_212 :Measured Radius_V
        ' was = 0=breite, 1=messtext, 2=messpunkte, 3=radiusV, 4= distHori
        '2016-12-02
        Dim strTmp As String = ""
        Dim ipos As Integer = 0
        Dim dtmp As Double = 0
        ' Each case finds its label in StrD and parses the text starting one character after the
        ' label. A missing label, or a was outside 0 to 4, returns 0.
        Select Case was
            Case 0 ' Breite und Höhe
                ipos = InStr(StrD, St(wWidAdd))
                If ipos > 0 Then
                    strTmp = Mid_(StrD, ipos + Len(St(wWidAdd)) + 1, 0)
                    dtmp = Val_(strTmp, True, True, False)
                End If
            Case 1
                ipos = InStr(StrD, St(210))  ' Messtext
                If ipos > 0 Then
                    strTmp = Mid_(StrD, ipos + Len(St(210)) + 1, 0)
                    dtmp = Val_(strTmp, True, True, False)
                End If
            Case 2
                ipos = InStr(StrD, St(211))  ' Messpunkte
                If ipos > 0 Then
                    strTmp = Mid_(StrD, ipos + Len(St(211)) + 1, 0)
                    dtmp = Val_(strTmp, True, True, False)
                End If
            Case 3
                ipos = InStr(StrD, St(212)) ' Radius V
                If ipos > 0 Then
                    strTmp = Mid_(StrD, ipos + Len(St(212)) + 1, 0)
                    dtmp = Val_(strTmp, True, True, False)
                End If
            Case 4
                ipos = InStr(StrD, St(121)) ' Distanz
                If ipos > 0 Then
                    strTmp = Mid_(StrD, ipos + Len(St(121)) + 1, 0)
                    dtmp = Val_(strTmp, True, True, False)
                End If
        End Select
        GetMessWert = dtmp
    End Function

    Function GetMetaMarkCount() As Integer
        '#############################################################################
        ' calculate count of Meta scotomas > 2 raster
        ' 2017-06-01
        '#############################################################################
        Dim CountMET As Integer = 0
        Dim disp2 As Integer = 0
        If Not scotoma_Meta Is Nothing Then
            ' Punkte ohne Ellipsen
            For CountMET = 1 To scotomaMax
                If scotoma_Meta(CountMET - 1, 2) + scotoma_Meta(CountMET - 1, 3) > 2 Then
                    disp2 = disp2 + 1
                End If
            Next
        Else
            disp2 = 0
        End If
        Return disp2
    End Function

    '##############################################################
    Public Function GetNetTime() As Date
        '##############################################################
        ' Internetzeit holen (gmt) letzte Datei Updatezeit im synchrone Mode
        Dim ret As Date = clsNTP.GetTime()
        Dim strFile As String = ""

        ' A Date.MinValue from clsNTP.GetTime is treated as failure. A small file is then written,
        ' its last write time read and the file deleted, so the result comes from the file system
        ' clock in local time.
        If ret = Date.MinValue Then ' GMT 00:00
            strFile = MyDocFolder & cvtBase642Hex(SerialHash) & ".txt"
            PutTextFile(strFile, "Test", False, 0, False, "")
            ret = IO.File.GetLastWriteTime(strFile)
            Kill_(strFile, 3, True)
        End If
        GetNetTime = ret
    End Function

    '##############################################################
    Public Sub GetNetTimeAsync()
        '##############################################################
        ' Internetzeit holen (gmt) letzte Datei Updatezeit im Asynchrone Mode
        Try
            Dim strdtDateTime As New clsNetTime
            ' clsNetTime.start runs on a new thread. The Try covers only creating and starting
            ' that thread; exceptions raised inside it are not caught here.
            Dim strThread As New System.Threading.Thread(AddressOf strdtDateTime.start)
1000:       strThread.Start()
        Catch ex As Exception
            ' Err.Erl can report the label 1000 on the Start line when Start itself throws.
            WriteLog("GetNetTimeAsync: " & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, Err.Erl, True)
        End Try
    End Sub

    '#############################################################################
    Public Sub readImpMsgThread(ByVal msgExt As String)
        '#############################################################################
        '2016-02-18 Hole alle Benutzer aktiven "std" und "pro" Lizenz wenigstens ein mal im Messintervall 
        '##############################################################
        ' retry get msg with async
        Try
            ' Both tests are substring checks, so a value containing both markers starts two
            ' threads, and neither thread is awaited.
            If InStr(msgExt, "std") > 0 Then
                Dim ThreadReadimpmsgStd As New System.Threading.Thread(AddressOf readImpMsgStd)
                ThreadReadimpmsgStd.Start()     ' read (async) important messages
            End If

            If InStr(msgExt, "pro") > 0 Then
                Dim ThreadReadimpmsgPro As New System.Threading.Thread(AddressOf readImpMsgPro)
                ThreadReadimpmsgPro.Start()     ' read (async) important messages
            End If
        Catch ex As Exception
            WriteLog("readImpMsgThread: " & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, Err.Erl, True)
        End Try

    End Sub

    '#############################################################################
    Sub AddTVData2Treeview(TVRecs As TreeView, tv As TreeView)
        '#############################################################################
        '2017-02-24
    End Sub

End Module
