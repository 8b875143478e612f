''' <summary>
''' Saves, reloads and summarises a MacuFix card session kept in module-level state, and orders the
''' tree nodes that list saved sessions. getGraphicsMacuFix loads the jpg images, raises MfImgY and
''' MfImgX from the numbers in their file names, and resizes the two per-class counters
''' MfWelcheWieOft0 and MfWelcheWieOft1 to MfImgY + 1 slots, clearing them. It therefore has to run
''' before a session fills the counters. saveResultsMacuFix encrypts each value with aesKey and
''' joins the fields with "|||" in a fixed order. loadResultMacufix splits and decrypts them by
''' position, treating the later fields as optional, and rtvResultMacufix and saveRawDataMacufix
''' turn the counters into percentages for display and CSV.
''' </summary>
Module ModLANLETRA
    ''' <summary>
    ''' Shared key passed to every EncryptAES and DecryptAES call here, so a file is decrypted with
    ''' whatever key is held at load time.
    ''' </summary>
    Public aesKey() As Byte
    ''' <summary>
    ''' Four page margins; the constructor takes them in left, top, right, bottom order.
    ''' </summary>
    Public Structure PrinterMarginsS
        Dim MarginLeft As Single
        Dim MarginTop As Single
        Dim MarginRight As Single
        Dim MarginBottom As Single
        Public Sub New(mLeft As Single, mTop As Single, mRight As Single, mBottom As Single)
            MarginLeft = mLeft
            MarginTop = mTop
            MarginRight = mRight
            MarginBottom = mBottom
        End Sub
    End Structure
    ''' <summary>
    ''' Writes the current session to a new encrypted file and adds a node for it to the tree.
    ''' Returns True only when PutTextFile returned 0 and nothing threw afterwards.
    ''' HasChangedMacuFix is cleared whether or not the save worked.
    ''' </summary>
    Private Function saveResultsMacuFix(ByRef frm As Form1) As Boolean
        Dim fNa As String
        Dim daten As String
        Dim PatKey As Integer
        Dim datenFile As Boolean
        Dim toShow As String
        '
        datenFile = False
        daten = ""
        PatKey = 0
        '
        Dim kdnr = splitName(frm.cmbPatient.Text, True)
        ' In the S user version the customer number is forced to "0" before it goes into the file
        ' name.
        If UserVersion = "S" Then
            kdnr.KdNr = "0"
        End If
        toShow = ""
        ' The eye tag goes into the file name and into an encrypted field. loadResultMacufix
        ' compares it with St(46) and St(47) to set RA or LA again.
        If frm.RA.Checked Then
            toShow = St(46)
        Else
            toShow = St(47)
        End If
        Dim i As Integer
        Dim ResultOtto As String
        Dim ResultKlas As String
        Dim imgeX As String
        Dim z As Integer
        Dim bis As Integer
        Dim sRes As String
        Try
10:
            i = 0
20:
            ResultOtto = ""
30:
            ResultKlas = ""
            imgeX = ""
40:
            ' All slots 0 to MfImgY (the highest class has a slot of its own, see getGraphicsMacuFix).
            For z = 0 To MfImgY
50:
                ResultOtto = ResultOtto & MfWelcheWieOft0(z) & "|i|"
60:
                ResultKlas = ResultKlas & MfWelcheWieOft1(z) & "|i|"
            Next
            bis = UBound(Mfreakt) - 2
            For z = 0 To bis
            Next
70:
            ' Drops the trailing "|i|" so the string splits back into exactly MfImgY + 1 counts, e.g.
            ' 3 and 5 give "3|i|5|i|" and then "3|i|5".
            ResultOtto = Left_(ResultOtto, ResultOtto.Length - 3)
80:
            ResultKlas = Left_(ResultKlas, ResultKlas.Length - 3)
85:
            ' Reading myMacuFixButtons(0) needs at least one button; with none, the Catch makes
            ' the save return False.
            btnWidth = CStr(myMacuFixButtons(0).Width)
90:
            ' Field order is card counter, button width, MfImgY, MfErgebnisse, MfErgebnis_Klassen,
            ' the two count strings, format index, MfreaktMittel, eye tag and patient text.
            ' loadResultMacufix reads them by position, so files already written depend on this
            ' order.
            daten = clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(CStr(MfCardcounter)), aesKey, 256)) & "|||"
100:
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(btnWidth), aesKey, 256)) & "|||"
110:
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(CStr(MfImgY)), aesKey, 256)) & "|||"
120:
            ' MfErgebnisse and MfErgebnis_Klassen are encrypted as bytes as they stand; loading
            ' rebuilds them with Txt2Byte from the decrypted text.
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(MfErgebnisse, aesKey, 256)) & "|||"
130:
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(MfErgebnis_Klassen, aesKey, 256)) & "|||"
140:
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(ResultOtto), aesKey, 256)) & "|||"
150:
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(ResultKlas), aesKey, 256)) & "|||"
160:
            'Format CMB: RA/LA both: -1|else: 0
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(CStr(frm.cmbFormat.SelectedIndex)), aesKey, 256)) & "|||"
162:
            ' Stored through cvtInteger2byte; loading reverses it with a UTF-8 text-to-bytes step
            ' and cvtByteArr2Integer, then clamps negative values to 0.
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(cvtInteger2byte(MfreaktMittel), aesKey, 256)) & "|||"
164:
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(toShow), aesKey, 256)) & "|||"
166:
            ' The last field has no trailing "|||", so splitting yields exactly 11 parts (indexes
            ' 0 to 10), matching the load's highest length check.
            daten = daten & clsCrypto.Byte2Txt(clsCrypto.EncryptAES(clsCrypto.Txt2Byte(frm.cmbPatient.Text), aesKey, 256))
170:
            If Not FolderEx(macufix1datafolder) Then
                CreateDir(macufix1datafolder)
            End If
180:
            ' Split on "_", part 1 of the name is the eye tag and part 3 the customer number, e.g.
            ' MF1_<eye>_<yyyyMMdd>_<KdNr>. loadResultMacufix relies on these positions.
            fNa = macufix1datafolder & "MF1_" & toShow & "_" & Format(Now.Date, "yyyyMMdd") & "_" & kdnr.KdNr & macufixExt
190:
            fNa = AddLfdNr2Filename(fNa, 3, 1, "_", "")
200:
            ' datenFile is True only when PutTextFile returns 0.
            datenFile = PutTextFile(fNa, daten, False, 0, False, "") = 0
300:
            toShow = St(419) & dDelim & St(413) & DelimDP
            '---------------------------------------
310:
            sRes = MacufixCalculateresultKlasse()
            '--------------------------------------------------
320:
            ' Tree labels start with St(419) or St(420) plus dDelim; NodeSorter ranks these
            ' prefixes by TVSortOrder(2) and TVSortOrder(3).
            If frm.RA.Checked Then
330:
                toShow = St(419) & dDelim & St(413) & DelimDP & sRes
            Else
360:
                toShow = St(420) & dDelim & St(413) & DelimDP & sRes
            End If
500:
            Add2TreeviewMacufix(frm, fNa, toShow, True)
            '--------------------------------------------------
        Catch ex As Exception
            ' datenFile is reset here, so an exception thrown even after the file was written
            ' still makes the function return False.
            WriteLog("frmMacuFix1.saveResults: " & ex.StackTrace & vbCrLf & ex.Message, logmode, Err.Number, Err.Erl, True)
            datenFile = False
        End Try
        If datenFile Then
600:
        End If
        HasChangedMacuFix = False
        Return datenFile
    End Function
    ''' <summary>
    ''' Restores a session written by saveResultsMacuFix and fills the form, returning the result
    ''' text. It returns "" when feature 2 is unavailable or the file has seven or fewer fields, and
    ''' St(39) after an exception. Auge and PatName are returned through ByRef.
    ''' </summary>
    Public Function loadResultMacufix(ByRef frm As Form1, ByVal FiNa As String, Optional ByRef Auge As String = "", Optional ByRef PatName As String = "") As String
        If AvailFunct(2) = False Then
            Return ""
        End If
        Dim i As Integer
        Dim tmpAr() As String
        Dim LoadText As String
        Dim resultstring As String
        Dim DataArr() As String
        Dim TMP() As String
        Dim textFile As String
        '
        loadResultMacufix = ""
        LoadText = ""
        resultstring = ""
        textFile = ""
        i = 0
        'erst Patienten-KdNr. auslesen und Patienten-Daten laden:
        '--------------------------------------------------------
        TMP = Split(GetFileName(FiNa, False, "\", False, 0), "_")
        Dim kdnr As StammPatDataStrk
        If UserVersion = "P" Then
            kdnr = GetMasterData(TMP(3), "", "")
        ElseIf UserVersion = "S" Then
            kdnr = initStammPatData()
        End If
        '--------------------------------------------------------
        Try
            ' Clearing first leaves slots the file does not cover at 0. The arrays keep the size
            ' getGraphicsMacuFix gave them, and reading MfImgY below does not resize them, so a
            ' file with more counts than slots ends in the Catch.
            For i = 0 To UBound(MfWelcheWieOft0)
                MfWelcheWieOft0(i) = 0
            Next
            For i = 0 To UBound(MfWelcheWieOft1)
                MfWelcheWieOft1(i) = 0
            Next
            ' Read as written: CR and LF bytes inside the encrypted fields are data, not line ends.
            LoadText = GetTextFile(FiNa, 8)
            DataArr = Split(LoadText, "|||")
            '-----------------------------------------
            If DataArr.Length > 6 Then
                ' Val turns non-numeric text into 0, so an unreadable counter loads as 0 instead
                ' of throwing.
                MfCardcounter = CInt(Val(clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(0)), aesKey, 256)))
                btnWidth = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(1)), aesKey, 256)
                MfImgY = CInt(Val(clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(2)), aesKey, 256)))
                MfErgebnisse = clsCrypto.Txt2Byte(clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(3)), aesKey, 256))
                MfErgebnis_Klassen = clsCrypto.Txt2Byte(clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(4)), aesKey, 256))
                textFile = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(5)), aesKey, 256)
                tmpAr = Split(textFile, "|i|")
                For i = 0 To UBound(tmpAr)
                    ' e.g. "3|i|5" fills slot 0 with 3 and slot 1 with 5.
                    MfWelcheWieOft0(i) = CInt(Val(tmpAr(i)))
                Next
                '-----------------------------------------------
                textFile = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(6)), aesKey, 256)
                tmpAr = Split(textFile, "|i|")
                For i = 0 To UBound(tmpAr)
                    MfWelcheWieOft1(i) = CInt(Val(tmpAr(i)))
                Next
                '------------------------------------
                '3rd file: LetterFormat RA/LA: -1(both eyes) :0
                '------------------------------------
                If DataArr.Length > 7 Then
                    textFile = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(7)), aesKey, 256)
                    If textFile.Length > 0 Then
                        i = CInt(Val_(textFile, True, True, False))
                        ' A stored -1 leaves the combo as it is; any other index is assigned only
                        ' when it differs from the current selection.
                        If i > -1 Then
                            If frm.cmbFormat.SelectedIndex <> i Then
                                frm.cmbFormat.SelectedIndex = i
                            End If
                        End If
                    End If
                End If
                '----------------------------------------------
                'File4: freakt mittel für die Karten
                '----------------------------------------------
                If DataArr.Length > 8 Then
                    textFile = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(8)), aesKey, 256)
                    MfreaktMittel = cvtByteArr2Integer(TextString2ByteArray(textFile, CodePages.UTF8))
                    If MfreaktMittel < 0 Then
                        MfreaktMittel = 0
                    End If
                End If
                If DataArr.Length > 9 Then
                    Auge = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(9)), aesKey, 256)
                Else
                    Auge = "" ' (rechtes Auge)
                End If
                'File6: PatientenName
                If DataArr.Length > 10 Then
                    PatName = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(DataArr(10)), aesKey, 256)
                Else
                    PatName = ""
                End If
                ' When the file has no eye field, the eye tag from the file name is used if the
                ' name has at least three parts.
                If Auge.Length = 0 AndAlso UBound(TMP) > 1 Then
                    Auge = TMP(1)
                End If
                ' Falls back to the master-data name; in the S version kdnr comes from
                ' initStammPatData.
                If PatName.Length = 0 Then
                    PatName = kdnr.NachName & DelimNames & kdnr.Vorname
                End If
                ' The name is added first when missing, so the SelectedItem assignment below can
                ' find it.
                If frm.cmbPatient.FindStringExact(PatName) = -1 Then
                    frm.cmbPatient.Items.Add(PatName)
                End If

                frm.cmbPatient.SelectedItem = PatName
                ' An Auge matching neither St(46) nor St(47) leaves both radio buttons unchanged.
                If Auge = St(46) Then
                    frm.RA.Checked = True
                End If
                If Auge = St(47) Then
                    frm.LA.Checked = True
                End If
                '------------------------------------------------------
                resultstring = St(413) & DelimDP & MacufixCalculateresultKlasse()
                frm.lblValues.Text = rtvResultMacufix()
                '-------------------------------------------------------
            Else
                MsgBox_(mellanoFontMSG, St(40), frm, MessageBoxButtons.OK, St(39), MessageBoxIcon.Hand, 0)
            End If
        Catch ex As Exception
            WriteLog("frmMacuFix1.loadResultMacuFix: " & ex.StackTrace & vbCrLf & ex.Message, logmode, Err.Number, Err.Erl, True)
            resultstring = St(39)
        End Try
        Return resultstring
    End Function
    ''' <summary>
    ''' Builds two lines: the class result and the per-slot hit percentages, then the card counter
    ''' and MfreaktMittel. A slot shown 8 times and hit once gives 12.5, which CInt rounds to even,
    ''' giving "12%". A slot never shown gives "0%".
    ''' </summary>
    Public Function rtvResultMacufix() As String
        Dim StR0 As String
        Dim voneins As String
        Dim h As Integer
        Dim prozent As String
        Dim prozentStr As String = ""
        '
        StR0 = ""
        voneins = ""
        '
        prozent = " / "
        prozentStr = ""
        '
        For h = 0 To UBound(MfWelcheWieOft0)
            If MfWelcheWieOft0(h) > 0 Then
                StR0 = CInt((MfWelcheWieOft1(h) / CDbl(MfWelcheWieOft0(h))) * 100) & "%"
            Else
                StR0 = "0%"
            End If
            prozentStr = prozentStr & StR0 & prozent
        Next
        ' Drops the final " / ", e.g. "75% / 0% / " becomes "75% / 0%".
        prozentStr = Left_(prozentStr, prozentStr.Length - prozent.Length)
        voneins = St(413) & DelimDP & MacufixCalculateresultKlasse() & dDelim
        voneins = voneins & prozentStr & vbCrLf
        voneins = voneins & St(421) & DelimDP & MfCardcounter & dataDelim & St(422) & DelimDP & MfreaktMittel
        Return voneins
    End Function
    ''' <summary>
    ''' Expects image names whose "_"-separated parts 1 and 2 are numbers. MfImgY and MfImgX are
    ''' only raised, never lowered, so larger values from earlier calls or loaded files stay. Files
    ''' ending _3_2.jpg and _4_1.jpg give MfImgY of at least 4, which means counters with 5 slots.
    ''' </summary>
    Public Sub getGraphicsMacuFix(ByRef frm As Form1)
        ScreenMousePointer(frm, MousePointer.hourglass)
        Dim i As Integer
        Dim searchpattern As String
        Dim FilesImgY() As String
        i = 0
        searchpattern = MyDocFolder & MfusedFolder
        FilesImgY = GetSubFiles(searchpattern, "*.jpg", 0, True, False)
        Dim tsl As String
        tsl = frm.ToolStripStatusLabel1.Text
        frm.ToolStripStatusLabel1.Text = "Get MacuFix graphics ..."
        ' At least five images are required; otherwise nothing is loaded and the counters are not
        ' resized (no Abbruch here: left set, it stopped the grid drawing and the tree update).
        If FilesImgY.Length > 4 Then
            Dim tmpAr() As String
            Dim act As String
            Dim aArr() As String
            Dim File As Integer
            act = ""
            tmpAr = Nothing
            aArr = Nothing
            '
            Dim iMFPic As Integer
            iMFPic = 0
            ' One bitmap per file, in the order GetSubFiles returned them.
            ReDim bitMapsMacuFix(UBound(FilesImgY))
            File = 0
            With frm.ToolStripProgressBar1
                .Minimum = 0
                .Maximum = UBound(FilesImgY)
                For i = 0 To UBound(FilesImgY)
                    .Value = i
                    act = GetFileName(FilesImgY(i), False, "\", False, 0)
                    aArr = Split(act, "_")
                    File = CInt(Val_(aArr(1), True, True, False))
                    ' Val gives 0 for a non-numeric part, so such a file never raises MfImgY.
                    If CInt(Val(aArr(1))) > MfImgY Then
                        MfImgY = CInt(Val(aArr(1)))
                    End If
                    If CInt(Val(aArr(2))) > MfImgX Then
                        MfImgX = CInt(Val(aArr(2)))
                    End If
                    bitMapsMacuFix(i) = New System.Drawing.Bitmap(System.Drawing.Image.FromFile(FilesImgY(i)))
                    ' Lets the progress bar repaint while the images load.
                    Application.DoEvents()
                Next
            End With
        Else
            ScreenMousePointer(frm, MousePointer.normal)
            WriteLog("ModLANLETRA.getGraphicsMacuFix: avail. files: (files is nothing) = " & (FilesImgY Is Nothing) & vbCrLf & "  folder=" & MyDocFolder & MfusedFolder, logmode, 0, 0, True)
            ' Lists each file that was found, to show why fewer than five were counted.
            If FilesImgY IsNot Nothing Then
                For i = 0 To UBound(FilesImgY)
                    WriteLog("ModLANLETRA.getGraphicsMacuFix: " & "file" & Format(i + 1, "00#") & " = " & FilesImgY(i), logmode, 0, 0, True)
                Next
            End If
            MsgBox_(mellanoFontMSG, "No file found (*.jpg) in " & vbLf & MyDocFolder & MfusedFolder, frm, MessageBoxButtons.OK, St(39), MessageBoxIcon.Hand, 0)
            Exit Sub
        End If
        ' ReDim without Preserve resets both counters to zero with MfImgY + 1 slots.
        ReDim MfWelcheWieOft0(MfImgY)
        ReDim MfWelcheWieOft1(MfImgY)
        MacufixInitButtons(frm.CheckBox2.Checked)
        frm.ToolStripStatusLabel1.Text = ""
        frm.ToolStripProgressBar1.Value = 0
        frm.ToolStripStatusLabel1.Text = tsl
        ScreenMousePointer(frm, MousePointer.normal)
    End Sub
    Public myMacuFixButtons() As Button
    ''' <summary>
    ''' Writes a CSV file. The first row holds the time, uLimit, oLimit and the Mfreakt value of the
    ''' last card; three more rows hold counts shown, counts hit and percentage per slot. On an
    ''' error, Resume Next logs it and carries on with the following statement.
    ''' </summary>
    Public Sub saveRawDataMacufix(ByRef frm As Form1, ByVal resultClass As Integer, ByVal uLimit As Integer, ByVal oLimit As Integer)
        On Error GoTo ErrHandler
10:
        Dim DelimStr As String
        Dim ResultOtto As String
        Dim ResultKlas As String
        Dim FiN As String
        Dim i As Integer
        Dim toShow As String
        i = 0
20:
        DelimStr = ";"
        toShow = ""
        Dim kdnr = splitName(frm.cmbPatient.Text, True)
25:
        If frm.RA.Checked Then
            toShow = St(46)
        Else
            toShow = St(47)
        End If
27:
        If Not FolderEx(macufix1datafolder) Then
            CreateDir(macufix1datafolder)
        End If
30:
        FiN = macufix1datafolder & "MF1_" & toShow & "_" & Format(Now.Date, "yyyyMMdd") & "_" & kdnr.KdNr & "_" & frm.cmbPatient.Text & ".csv"
        Dim j As Integer
        j = MfCardcounter
        ' Points at the last card shown: a counter of 5 reads Mfreakt(4), and a counter of 0 reads
        ' Mfreakt(0).
        If j > 0 Then j -= 1
40:
        ResultOtto = CStr(Chr(34) & Now() & Chr(34) & DelimStr & Chr(34) & uLimit & Chr(34) & DelimStr & Chr(34) & oLimit & Chr(34) & DelimStr & Chr(34) & Mfreakt(j) & Chr(34) & vbCrLf)
50:
        toShow = ""
60:
        ' Each row holds MfImgY values, slots 0 to MfImgY - 1, each quoted and followed by ";".
        For i = 0 To MfImgY - 1
70:
            ResultOtto = ResultOtto & Chr(34) & MfWelcheWieOft0(i) & Chr(34) & DelimStr
        Next
80:
        ' Cuts the final ";", e.g. "3";"5"; becomes "3";"5".
        ResultOtto = Left_(ResultOtto, ResultOtto.Length - 1) & vbCrLf
90:
        For i = 0 To MfImgY - 1
100:
            ResultOtto = ResultOtto & Chr(34) & MfWelcheWieOft1(i) & Chr(34) & DelimStr
        Next
110:
        ResultOtto = Left_(ResultOtto, ResultOtto.Length - 1) & vbCrLf
120:
        For i = 0 To MfImgY - 1
130:
            If MfWelcheWieOft0(i) > 0 Then
1440:
                ' Same rounding as rtvResultMacufix: CInt rounds halves to even.
                toShow = CStr(CInt((MfWelcheWieOft1(i) / CDbl(MfWelcheWieOft0(i))) * 100))
            Else
150:
                toShow = "0"
            End If
160:
            ResultOtto = ResultOtto & Chr(34) & toShow & Chr(34) & DelimStr
        Next
170:
        ResultOtto = Left_(ResultOtto, ResultOtto.Length - 1) & vbCrLf
180:
        PutTextFile(FiN, ResultOtto, True, 0, False, "")
        GoTo noErr
ErrHandler:
        WriteLog("frmMacuFix1.SaveRawData: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
noErr:
    End Sub
    Public bitMapsMacuFix() As System.Drawing.Bitmap
    Public MfWelcheWieOft0() As Integer
    Public MfWelcheWieOft1() As Integer
    ''' <summary>
    ''' Orders TreeViewRecord items by PatKey, ascending.
    ''' </summary>
    Public Class OccurrencesComparer
        Implements IComparer(Of TreeViewRecord)
        Public Function Compare(ByVal x As TreeViewRecord, ByVal y As TreeViewRecord) As Integer Implements IComparer(Of TreeViewRecord).Compare
            Return x.PatKey.CompareTo(y.PatKey)
        End Function
    End Class

    ''' <summary>
    ''' Tree node comparer that sorts by a derived key instead of plain text.
    ''' </summary>
    Public Class NodeSorter
        Implements IComparer
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim tx As TreeNode = CType(x, TreeNode)
            Dim ty As TreeNode = CType(y, TreeNode)
            Dim tmpZeit1, tmpZeit2 As String
            tmpZeit1 = ""
            tmpZeit2 = ""
            If IsDate(tx.Text) Then
                ' Date-like text laid out as dd.MM.yyyy HH:mm:ss becomes yyyy.MM.dd HH:mm:ss, so
                ' string order follows time order.
                tmpZeit1 = Mid(tx.Text, 7, 4) & "." & Mid(tx.Text, 4, 2) & "." & Mid(tx.Text, 1, 2) & " " & Mid(tx.Text, 12, 8)
            End If
            If IsDate(ty.Text) Then
                tmpZeit2 = Mid(ty.Text, 7, 4) & "." & Mid(ty.Text, 4, 2) & "." & Mid(ty.Text, 1, 2) & " " & Mid(ty.Text, 12, 8)
            End If
            ' A recognised prefix replaces any date key with a TVSortOrder entry. Checks run in
            ' this order and a later match overwrites an earlier one.
            If Left_(tx.Text, Len(St(46) & dDelim)) = St(46) & dDelim Then tmpZeit1 = TVSortOrder(0) 'Rechts KdNr. dDelim Name Vorname....
            If Left_(ty.Text, Len(St(46) & dDelim)) = St(46) & dDelim Then tmpZeit2 = TVSortOrder(0) 'Rechts KdNr. dDelim Name Vorname....

            If Left_(tx.Text, Len(St(47) & dDelim)) = St(47) & dDelim Then tmpZeit1 = TVSortOrder(1) 'Links
            If Left_(ty.Text, Len(St(47) & dDelim)) = St(47) & dDelim Then tmpZeit2 = TVSortOrder(1) 'Links

            If Left_(tx.Text, Len(St(419) & dDelim)) = St(419) & dDelim Then tmpZeit1 = TVSortOrder(2) '-Rechts normal-
            If Left_(ty.Text, Len(St(419) & dDelim)) = St(419) & dDelim Then tmpZeit2 = TVSortOrder(2) '-Rechts normal-

            If Left_(tx.Text, Len(St(420) & dDelim)) = St(420) & dDelim Then tmpZeit1 = TVSortOrder(3)
            If Left_(ty.Text, Len(St(420) & dDelim)) = St(420) & dDelim Then tmpZeit2 = TVSortOrder(3)
            ' Equal keys fall back to the full text, including two nodes that are neither
            ' date-like nor prefixed, whose keys are both empty.
            If tmpZeit1 = tmpZeit2 Then
                Return String.Compare(tx.Text, ty.Text)
            Else
                Return String.Compare(tmpZeit1, tmpZeit2)
            End If
        End Function
    End Class
End Module
