' Serializes the current Amsler grid measurement of both eyes, with scotoma data, patient name and
' remark text, into an encrypted file, and updates the UI, patient tree and accounting records
' around it. SaveFile first guards against re-entry through the shared saveActive flag. It then
' resolves the patient and target file name and copies the working grids into the per-eye arrays.
' Next it packs each eye's control points and scotoma rows into one byte buffer and appends a
' delimited text block. The result is encrypted with AES-256 under aesKey and written after a
' short unencrypted header. A failed write can be retried once from the Finally block, and the
' shared flags codepg, AnzFelder and saveActive are changed during the call and restored before a
' normal return.
Imports System.Environment
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Media.Media3D
Imports System.Security.Cryptography
Imports WebCam_Capture
Imports System.Management
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing


Partial Module ModLANLETRA


#Region "filehandling"

    ''' <summary>
    ''' Returns True when the file was written, and also on the no-op paths: a save already running,
    ''' calibration mode, or the patient dialog left empty. Returns False when a non-overwriting
    ''' save is refused or writing fails. With KillExistFile False an existing file is kept and a
    ''' serial-numbered name is used. otherkeyword means the caller has already set aesKey, so the
    ''' stored key is not loaded and the save does not by itself trigger a tree view update.
    ''' </summary>
    Public Function SaveFile(ByRef frm As Form1,
                     ByVal cmbPatText As String,
                     Optional FiNaNoDialog As String = "",
                     Optional KillExistFile As Boolean = True,
                     Optional bUpdateTreeView As Boolean = False,
                     Optional PatientenName As String = "",
                     Optional ArrayCopy As Boolean = True,
                     Optional FileDate As String = "",
                     Optional otherkeyword As Boolean = False
                     ) As Boolean

        ' A call that arrives while a save is running returns at once as if it had succeeded.
        If saveActive Then
            Return True
        End If
        ' A non-overwriting save is refused while a load or scotoma drawing or moving is in
        ' progress, rather than writing data that is still changing.
        If Not KillExistFile AndAlso (saveActive Or loadActive Or bDrawScotom Or bMoveScotom) Then
            Return False
        End If
        ' In calibration mode nothing is written, yet success is reported.
        If CalibrationMode Then
            Return True
        End If

        BasicFunc.WriteLog("Do ModLANLETRA.SaveFile", 1100, 0, 0, True)
        ' Raised here and cleared at the end of the method; the retry in Finally clears it before
        ' calling SaveFile again, since otherwise the nested call would stop at the guard above.
        saveActive = True

        Dim b(), c() As Byte
        Dim Size As Integer
        Dim PatName, timestr As String
        Dim PatBy(), m() As Byte
        Dim FileNa As String
        Dim tmpbstr() As Byte
        Dim j, i As Integer
        Dim uj As Byte
        Dim CryptCode As CodePages
        Dim MyUni As String
        Dim x1, y2 As Integer
        Dim outFile As Stream
        Dim phrase As String
        Dim SaveSuccessful As Boolean = False
        ReDim m(2)
        j = 0
        i = 0
        uj = 0
        timestr = ""
        Dim k1 As Integer = 0
        y2 = 0
        x1 = 0
        Dim CryptLength As Int32
        Dim StammPatData As StammPatDataStrk
        Dim tmpInt As Integer
        Dim tmpAnzFelder As Integer
        Dim ni As Integer

        ' The current code page is kept in CryptCode and restored at the end; during the save the
        ' shared codepg is UTF-8.
        CryptCode = codepg ' zwischensspeichern
        codepg = CodePages.UTF8
        FileNa = ""
        timestr = Now
        MyUni = ""
        StammPatData = initStammPatData()
        RTBTxtChanged = False
        Dim strFinal As String = ""
        Dim sfdia As New SaveFileDialog()
        ' AnzFelder is snapshotted here and written back at the end; the file trailer stores this
        ' copy.
        tmpAnzFelder = AnzFelder
        ' The save button is off during the save and at the end follows HasChanged.
        frm.cmdSave.Enabled = False
        Try
            ' The 5-minute timer is stopped for the duration and restarted in Finally.
            frm.Timer5min.Enabled = False
            ' All file work sits behind AvailFunct(0). Without it nothing is written and
            ' SaveSuccessful stays False, and because the retry checks the same flag, no retry
            ' runs.
            If AvailFunct(0) Then ' Save allowed? (no demo user)

                If UserVersion = "P" Then
                    ' In the "P" version, when there is no selected patient, no passed name and no
                    ' earlier save, the patient is asked for with frmPatient; otherwise the
                    ' earlier file name is reused.
                    If frm.cmbPatient.Text.Length = 0 And PatientenName.Length = 0 And LastSaveFiNa.Length = 0 Then 'only for Profi
                        Dim frmPat As New frmPatient
                        frmPat.formUse = 1
                        frmPat.ShowDialog(CType(frm, Windows.Forms.IWin32Window))
                        ' An empty dialog result ends the save as successful. The Finally block
                        ' still runs, so a report record is written, but the steps after End Try
                        ' do not.
                        If frmPat.strResult.Length = 0 Then
                            SaveSuccessful = True
                            Return True
                        Else
                            cmbPatText = frmPat.strResult
                        End If
                        frmPat = Nothing
                        If cmbPatText.Length > 0 Then
                            chgCmbPatname(frm, cmbPatText)
                        Else
                            saveActive = False
                            Return False
                        End If
                    Else
                        If LastSaveFiNa.Length > 0 Then
                            FileNa = LastSaveFiNa
                        End If
                    End If
                End If
                If Not otherkeyword Then
                    ' Unless the caller supplied its own key, aesKey is loaded by AES-decrypting
                    ' the key file MyAESTresor with strAesKey and converting the resulting text to
                    ' UTF-8 bytes. If the file is missing, whatever aesKey already holds is used.
                    If FileEx(MyAESTresor, False) Then
                        phrase = clsCrypto.DecryptAES(BasicFunc.GetFileBinary(MyAESTresor), BasicFunc.TextString2ByteArray(strAesKey, CodePages.UTF8), 256)
                        aesKey = BasicFunc.TextString2ByteArray(phrase, CodePages.UTF8)
                    End If
                End If

                ' A passed PatientenName wins and is put into the combo box; otherwise the combo
                ' text is used, so the incoming cmbPatText is overwritten in both branches.
                If PatientenName.Length > 0 Then
                    chgCmbPatname(frm, PatientenName)
                    cmbPatText = PatientenName
                Else
                    cmbPatText = frm.cmbPatient.Text
                End If
                ' These delimiters separate the text fields appended after the binary block.
                RDelim = "Remark:"
                PDelim = "Patient:"
                If UserVersion = "P" Then
                    ' Only the "P" version reads master data. Its KdNr ends the text block and
                    ' keys the accounting entry, and other versions keep initStammPatData's
                    ' defaults.
                    StammPatData = GetNamesFromStamm(cmbPatText)
                End If
                ' Copies the working grids and scotoma arrays into the per-eye arrays of each
                ' checked eye, because the serializer below reads only the per-eye arrays. The
                ' length (UBound of dimension 1 + 1)² × 4 treats the grid as square with four
                ' points per cell: UBound 19 gives 20 × 20 × 4 = 1600 elements.
                If ArrayCopy Then
                    If frm.LA.Checked Then
                        Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldH, 1) + 1) * (UBound(AmslerBezierFeldH, 1) + 1) * 4)
                        Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldV, 1) + 1) * (UBound(AmslerBezierFeldV, 1) + 1) * 4)
                        Array.Copy(scotoma, scotomaLA, scotoma.Length)
                        Array.Copy(scotoma_Meta, scotomaLA_Meta, scotoma_Meta.Length)
                    End If
                    If frm.RA.Checked Then
                        Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldH, 1) + 1) * (UBound(AmslerBezierFeldH, 1) + 1) * 4)
                        Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldV, 1) + 1) * (UBound(AmslerBezierFeldV, 1) + 1) * 4)
                        Array.Copy(scotoma, scotomaRA, scotoma.Length)
                        Array.Copy(scotoma_Meta, scotomaRA_Meta, scotoma_Meta.Length)
                    End If
                End If
                ' Buffer size in bytes. Per eye there are 64 bytes per cell, 16 for the offset
                ' record, and 20 for each scotoma row and each meta row, plus a 16-byte trailer:
                ' 128·A² + 48 + 80·scotomaMax. With AnzFelder 20 and scotomaMax 10 this is 51200 +
                ' 48 + 800 = 52048, exactly the bytes the loops below fill.
                CryptLength = (AnzFelder * AnzFelder * 4 * 2 * 4 * 2) + 16 + 16 + (AnzFelder * AnzFelder * 4 * 2 * 4 * 2) + 16 + 20 * (scotomaMax - 0) * 2 + 20 * (scotomaMax - 0) * 2
                Size = CryptLength

                If FiNaNoDialog.Length = 0 Then
                    Select Case True
                        Case Else
                            ' resp is fixed at 6, the value of vbYes, so the name comes from
                            ' GetProfSaveFileName and overwriting is switched on.
                            Dim resp As Integer = 6
                            If resp = vbCancel Then
                                saveActive = False
                                Return True
                            End If
                            If resp = vbYes Then ' save
                                FileNa = GetProfSaveFileName(frm, True, frm.cmbPatient.Text, Date.MinValue)
                                KillExistFile = True
                            Else
                                sfdia.FileName = GetProfSaveFileName(frm, False, frm.cmbPatient.Text, Date.MinValue)
                                sfdia.Filter = stdFileFilter
                                sfdia.RestoreDirectory = True
                                sfdia.OverwritePrompt = False
                                If sfdia.ShowDialog() = DialogResult.OK Then
                                    FileNa = sfdia.FileName
                                End If
                            End If
                    End Select
                Else
                    ' A name given by the caller skips name generation and is used as is.
                    FileNa = FiNaNoDialog
                End If
                ScreenMousePointer(frm, MousePointer.hourglass)
                If FileNa.Length > 0 Then
                    ' Collapses runs of spaces to one; for example "A   B" becomes "A B" after two
                    ' passes.
                    Do While InStr(FileNa, "  ") > 0
                        FileNa = Replace(FileNa, "  ", " ")
                    Loop
                    frm.Text = MyShortTitle & MinusDelim & BasicFunc.GetFileName(FileNa, False, "\", False, 0)
                    ' Without overwrite permission an existing file is kept and the new name gets
                    ' a serial number.
                    If Not KillExistFile AndAlso BasicFunc.FileEx(FileNa, False) Then
                        FileNa = BasicFunc.AddLfdNr2Filename(FileNa, 3, 1, "_", "")
                    End If
                    ' Only a file that does not exist yet turns on the tree view update, and not
                    ' for a save under another key.
                    If Not BasicFunc.FileEx(FileNa, False) And Not otherkeyword Then bUpdateTreeView = True
                    sfdia.FileName = FileNa
                    LastLoadFiNa = FileNa
                    ReDim b(Size - 1)
                    ' The network lock on the target is released before OpenFile, which creates or
                    ' truncates the file named by sfdia.FileName.
                    If Not ignoreNetwork Then clsNetwork.fileUnLock(FileNa)
                    outFile = sfdia.OpenFile()
                    If True Then
                        ' The header is written unencrypted before the ciphertext. It holds the
                        ' second and third characters of stdFileExt, a file-format character, and
                        ' AnzFelder as two hex digits. For example, AnzFelder 20 gives "1" and
                        ' "4", bytes 49 and 52, so values up to 255 fit.
                        m(0) = Asc(Mid(stdFileExt, 2, 1))
                        m(1) = Asc(Mid(stdFileExt, 3, 1))
                        m(2) = 52
                        m(2) = 53
                        m(2) = 54
                        m(2) = AscW(aktuellesFileFormat)
                        ReDim Preserve m(4)
                        m(3) = Asc(Hex(Int(AnzFelder / 16)))
                        m(4) = Asc(Hex(Int(AnzFelder - (Int(AnzFelder / 16) * 16))))
                    End If
                    j = 0
                    ' uj 1 writes the left-eye arrays (LA) and uj 2 the right-eye arrays (RA),
                    ' each as one contiguous section.
                    For uj = 1 To 2
                        For x1 = 0 To AnzFelder - 1
                            For y2 = 0 To AnzFelder - 1
                                ' For each cell, with column x1 outer and row y2 inner, each of
                                ' the four points contributes H.X, H.Y, V.X and V.Y as four bytes
                                ' each, 16 bytes per point.
                                For i = 0 To 3
                                    If uj = 1 Then
                                        c = BitConverter.GetBytes(AmslerBezierFeldHlA(y2, x1, i).X)
                                    Else
                                        c = BitConverter.GetBytes(AmslerBezierFeldHrA(y2, x1, i).X)
                                    End If
                                    For ni = 0 To 3
                                        b(j) = c(ni)
                                        j = j + 1
                                    Next
                                    If uj = 1 Then
                                        c = BitConverter.GetBytes(AmslerBezierFeldHlA(y2, x1, i).Y)
                                    Else
                                        c = BitConverter.GetBytes(AmslerBezierFeldHrA(y2, x1, i).Y)
                                    End If
                                    For ni = 0 To 3
                                        b(j) = c(ni)
                                        j = j + 1
                                    Next
                                    If uj = 1 Then
                                        c = BitConverter.GetBytes(AmslerBezierFeldVlA(y2, x1, i).X)
                                    Else
                                        c = BitConverter.GetBytes(AmslerBezierFeldVrA(y2, x1, i).X)
                                    End If
                                    For ni = 0 To 3
                                        b(j) = c(ni)
                                        j = j + 1
                                    Next
                                    If uj = 1 Then
                                        c = BitConverter.GetBytes(AmslerBezierFeldVlA(y2, x1, i).Y)
                                    Else
                                        c = BitConverter.GetBytes(AmslerBezierFeldVrA(y2, x1, i).Y)
                                    End If
                                    For ni = 0 To 3
                                        b(j) = c(ni)
                                        j = j + 1
                                    Next
                                Next
                            Next
                        Next
                        ' Four ints from row 0, columns 0 to 3 of the eye's scotoma array form the
                        ' 16-byte offset record, since i only runs 0 to 3 here.
                        For i = 0 To 3
                            c = BitConverter.GetBytes(CInt(0))
                            Select Case i
                                Case 0 To 3 'offset
                                    If uj = CInt(1) Then
                                        c = BitConverter.GetBytes(scotomaLA(0, i))
                                    Else
                                        c = BitConverter.GetBytes(scotomaRA(0, i))
                                    End If
                                Case 4 : c = BitConverter.GetBytes(AFeldDim)
                                Case 5 : c = BitConverter.GetBytes(AFeldDim)
                                Case 6 : c = BitConverter.GetBytes(AnzFelder)
                                Case 7 : c = BitConverter.GetBytes(CInt(AmslerDegree * 10))
                            End Select
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                        Next
                        ' scotomaMax rows of five ints (columns 0 to 4) per eye, 20 bytes per row.
                        For i = 0 To scotomaMax - 1
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA(i, 0))
                            Else
                                c = BitConverter.GetBytes(scotomaRA(i, 0))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA(i, 1))
                            Else
                                c = BitConverter.GetBytes(scotomaRA(i, 1))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA(i, 2))
                            Else
                                c = BitConverter.GetBytes(scotomaRA(i, 2))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA(i, 3))
                            Else
                                c = BitConverter.GetBytes(scotomaRA(i, 3))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA(i, 4))
                            Else
                                c = BitConverter.GetBytes(scotomaRA(i, 4))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                        Next
                        ' The meta array follows in the same layout, five ints per row.
                        For i = 0 To scotomaMax - 1
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA_Meta(i, 0))
                            Else
                                c = BitConverter.GetBytes(scotomaRA_Meta(i, 0))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA_Meta(i, 1))
                            Else
                                c = BitConverter.GetBytes(scotomaRA_Meta(i, 1))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA_Meta(i, 2))
                            Else
                                c = BitConverter.GetBytes(scotomaRA_Meta(i, 2))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA_Meta(i, 3))
                            Else
                                c = BitConverter.GetBytes(scotomaRA_Meta(i, 3))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                            If uj = 1 Then
                                c = BitConverter.GetBytes(scotomaLA_Meta(i, 4))
                            Else
                                c = BitConverter.GetBytes(scotomaRA_Meta(i, 4))
                            End If
                            For ni = 0 To 3
                                b(j) = c(ni)
                                j = j + 1
                            Next
                        Next

                    Next
                    ' After both eyes comes a 16-byte trailer: AFeldDim twice, the AnzFelder
                    ' snapshot, and AmslerDegree times ten as an int (2.5 becomes 25).
                    For i = 4 To 7
                        c = BitConverter.GetBytes(CInt(0))
                        Select Case i
                            Case 0 To 3
                                If uj = 1 Then
                                    c = BitConverter.GetBytes(scotomaLA(0, i))
                                Else
                                    c = BitConverter.GetBytes(scotomaRA(0, i))
                                End If
                            Case 4 : c = BitConverter.GetBytes(AFeldDim)
                            Case 5 : c = BitConverter.GetBytes(AFeldDim)
                            Case 6 : c = BitConverter.GetBytes(tmpAnzFelder)
                            Case 7 : c = BitConverter.GetBytes(CInt(AmslerDegree * 10))
                        End Select
                        For ni = 0 To 3
                            b(j) = c(ni)
                            j = j + 1
                        Next
                    Next

                    If Not outFile Is Nothing Then

                        ' tmpbstr holds the binary block while b is reused for the text part.
                        tmpbstr = b
                        ' The text part holds the patient name, the remark as RTF, the measured
                        ' and marked flags of both eyes, both invert states and the customer
                        ' number, separated by PDelim, RDelim, MDelim and CusDelim.
                        PatName = PDelim & cmbPatText & RDelim & frm.RTB1.Rtf & MDelim & MetaGemessenRA & MetaGemessenLA & ScotomGemessenRA & ScotomGemessenLA & MetaMarkRA & MetaMarkLA & getCurrentState(CurrentInversStateRA) & getCurrentState(CurrentInversStateLA) & CusDelim & StammPatData.KdNr
                        Size = Len(PatName)
                        ReDim b(Size - 1)
                        MyUni = frm.RTB1.Rtf
                        RTBTxtChanged = False
                        ' The remark RTF is kept in MyUni. If the box shows only the placeholder
                        ' St(25), it is cleared so the placeholder is not stored, and the original
                        ' RTF is put back after composing.
                        If frm.RTB1.Text = St(25) Then
                            frm.RTB1.Text = ""
                        End If
                        PatName = PDelim & cmbPatText & RDelim & frm.RTB1.Rtf & MDelim & MetaGemessenRA & MetaGemessenLA & ScotomGemessenRA & ScotomGemessenLA & MetaMarkRA & MetaMarkLA & getCurrentState(CurrentInversStateRA) & getCurrentState(CurrentInversStateLA) & CusDelim & StammPatData.KdNr
                        ' The text is converted with the default code page, not UTF-8.
                        b = TextString2ByteArray(PatName, CodePages._Default)
                        frm.RTB1.Rtf = MyUni
                        PatBy = tmpbstr
                        ' The binary block comes first and the text is appended after it.
                        PatBy = ByteArrayAppend(PatBy, b)
                        b = Nothing
                        ' The whole payload is encrypted with AES-256 under aesKey, either after
                        ' turning the bytes into text with the default code page, or as Base64
                        ' when base64cvn is set.
                        If Not base64cvn Then
                            PatBy = clsCrypto.EncryptStringToBytes_Aes(ByteArray2TextString(PatBy, 1, CodePages._Default), aesKey, 256)
                        Else
                            PatBy = clsCrypto.EncryptStringToBytes_Aes(System.Convert.ToBase64String(PatBy, Base64FormattingOptions.None), aesKey, 256)
                        End If
                        ' The stream is closed before the timestamps are changed below.
                        outFile.Write(m, 0, m.Length)
                        outFile.Write(PatBy, 0, PatBy.Length)
                        outFile.Close()
                        ' A given FileDate, parsed by CDate in the current culture, becomes the
                        ' creation, access and write time.
                        If FileDate.Length > 0 Then
                            IO.File.SetCreationTime(FileNa, CDate(FileDate))
                            IO.File.SetLastAccessTime(FileNa, CDate(FileDate))
                            IO.File.SetLastWriteTime(FileNa, CDate(FileDate))
                        End If
                        ' Re-evaluates the grid for the displayed eye: left when LA is checked,
                        ' otherwise right.
                        If frm.LA.Checked Then
                            CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, frm.TreeView1, False, False, 1)
                        Else
                            CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, frm.TreeView1, False, False, 2)
                        End If
                        SaveSuccessful = True
                        lockMeasureFile(FileNa)
                        PatBy = Nothing
                        ' The "S" version never updates the tree view, even when the caller asks
                        ' for it.
                        If UserVersion = "S" Then
                            bUpdateTreeView = False
                        End If
                        ' For a new file, the tree view, the tree view database record and the
                        ' patient list are updated; FileDate defaults to now.
                        If bUpdateTreeView Then
                            If FileDate.Length = 0 Then
                                FileDate = Now
                            End If
                            chgTreeview(frm, cmbPatText, StammPatData, FileNa, FileDate)
                            createTVDBrec(currentPatValues, FileNa)
                            add2Patienten(frm, cmbPatText)
                        End If
                    End If ' If Not outFile Is Nothing Then 
                    frm.Text2.Text = cmbPatText
                    HasChanged = False
                End If
            End If
        Catch ex As IO.IOException
            ' IO errors are logged with the message only, other errors with the stack trace; both
            ' leave SaveSuccessful False for the retry below.
            SaveSuccessful = False
            WriteLog("error in Amsler.SaveFile: " & ex.Message, logmode, Err.Number, 0, True)
        Catch ex As Exception

            SaveSuccessful = False
            WriteLog("error in Amsler.SaveFile: " & ex.StackTrace & vbCrLf & ex.Message, logmode, Err.Number, 0, True)
        Finally

            ' On a failed write the save is repeated once under FiNaNoDialog plus a serial number
            ' (never for a save the licence refused). When that succeeds, the new file is locked,
            ' the file under the original name is deleted and dropped from the network ini, and
            ' LastLoadFiNa points at the new name.
            Static saveRetry As Boolean
            If Not SaveSuccessful AndAlso AvailFunct(0) AndAlso Not saveRetry Then
                ' alternative pathes
                strFinal = AddLfdNr2Filename(FiNaNoDialog, 3, 1, "_", "")
                saveActive = False
                ' The retry runs only when MyDocFolder exists; otherwise error text St(224) is
                ' shown.
                If FolderEx(MyDocFolder) Then
                    ' The Static flag is set around the nested call so that this block is skipped
                    ' inside it, limiting the retry to one level.
                    saveRetry = True
                    SaveSuccessful = SaveFile(frm, cmbPatText, strFinal, KillExistFile, bUpdateTreeView, PatientenName, ArrayCopy, FileDate, otherkeyword)
                    saveRetry = False
                    If Not SaveSuccessful Then
                        ' The failure message is shown only for overwriting saves.
                        If KillExistFile Then
                            MsgBox_(mellanoFontMSG, St(201), frm, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
                        End If
                    Else
                        lockMeasureFile(strFinal)
                        Kill_(FiNaNoDialog, 3, True)
                        rmvFromNetIni(FiNaNoDialog)
                        LastLoadFiNa = strFinal
                    End If
                Else
                    MsgBox_(mellanoFontMSG, St(224), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Error, 0)
                End If
            ElseIf SaveSuccessful Then
                ' A success without retry writes a report record to ProtocolFile, passing aesKey
                ' as UTF-8 text.
                writeReportRecord(ProtocolFile, currentPatValues, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            End If
            frm.Text2.Text = cmbPatText
            ' strFinal is set only on the retry path. After a successful retry the selected tree
            ' node (its parent at level 2, itself at level 1) gets the path relative to
            ' MyDocFolder as tag and tooltip. For example, "C:\Docs\P\m.dat" under "C:\Docs\"
            ' becomes "P\m.dat"; the comparison ignores case.
            If SaveSuccessful And strFinal.Length > 0 Then
                lockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
                If frm.TreeView1.SelectedNode.Level = 2 Then
                    frm.TreeView1.SelectedNode.Parent.Tag = Replace(strFinal, MyDocFolder, "", , , CompareMethod.Text)
                    frm.TreeView1.SelectedNode.Parent.ToolTipText = frm.TreeView1.SelectedNode.Parent.Tag.ToString
                ElseIf frm.TreeView1.SelectedNode.Level = 1 Then
                    frm.TreeView1.SelectedNode.Tag = Replace(strFinal, MyDocFolder, "", , , CompareMethod.Text)
                    frm.TreeView1.SelectedNode.ToolTipText = frm.TreeView1.SelectedNode.Tag.ToString
                End If
                TreeviewHasChanged = True
                unlockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
            End If
            ' Keeps the guard raised through the accounting and history steps below; it is cleared
            ' near the end.
            saveActive = True
            frm.Timer5min.Enabled = True
        End Try

        ' Kostencontrolle
        Dim curDate As Date = Date.Now
        Dim datStr As String = curDate.ToString("yyyyMMdd")
        Dim timestr2 As String = ""
        ' Unless noAbrechnung is set, this is reached also after a failed write. With no stored
        ' signature, verified is set true first; a failing hash check of AccFile then sets it
        ' false.
        If Not noAbrechnung Then
            MyUni = ReadFromIniFile(iniFile, "Accounting", "Signatur", "", IniRetVal.Text, "mellano", 0)
            If MyUni.Length = 0 Then
                WriteToIniFile(iniFile, "Accounting", "verified", "true", 3L, False, "mellano", 0)
            End If
            If clsCrypto.chkFileHash(AccFile, MyUni) Then
            Else
                WriteToIniFile(iniFile, "Accounting", "verified", "false", 3L, False, "mellano", 0)
            End If
            ' SaveCount goes up by one (41 becomes 42), and CountDate is stored as yyyyMMdd.
            tmpInt = CInt(ReadFromIniFile(iniFile, "Accounting", "SaveCount", "0", IniRetVal.ZahlLong, "", 0))
            WriteToIniFile(iniFile, "Accounting", "SaveCount", CStr(tmpInt + 1), 3L, False, "", 0)
            WriteToIniFile(iniFile, "Accounting", "CountDate", datStr, 3L, False, "", 0)
            ' Adds an AccFile entry in the section for the current user and host, keyed by date
            ' and customer number, with the UTC time as HH:mm.
            WriteToIniFile(AccFile, CurrentUserAndHost, datStr & "_" & StammPatData.KdNr, curDate.ToUniversalTime.ToString("HH:mm"), 3L, False, "", IniContext.Section)
            ' The signature is recomputed after AccFile is written, so the stored hash matches the
            ' log as it now stands and the next check passes.
            WriteToIniFile(iniFile, "Accounting", "Signatur", clsCrypto.crtFileHash(AccFile), 3L, False, "mellano", 0)
        End If

        ' The placeholder remark St(25) is not added to the patient history, nor is a save under
        ' another key (otherkeyword, as a send's): the history is encrypted with aesKey, which is
        ' then not the user's key.
        If frm.RTB1.Text <> St(25) And Not otherkeyword Then
            addPatHistory(frm, cmbPatText, frm.RTB1.Rtf)
        End If
        ' Restores the shared state that was changed at the start.
        codepg = CryptCode
        ' LastSaveFiNa takes the name set on sfdia; the "P" path above reuses it on the next call.
        LastSaveFiNa = sfdia.FileName
        RTBTxtChanged = True
        AnzFelder = tmpAnzFelder
        saveActive = False
        RTBTxtChanged = True
        ' HasChanged is cleared by a successful write, so the button then stays off; with AutoSave
        ' it is always off.
        frm.cmdSave.Enabled = HasChanged
        If AutoSave Then
            frm.cmdSave.Enabled = False
        End If
        WriteLog("Done ModLANLETRA.SaveFile", 1100, 0, 0, True)
        ScreenMousePointer(frm, MousePointer.normal)
        Return SaveSuccessful
    End Function

#End Region

End Module
