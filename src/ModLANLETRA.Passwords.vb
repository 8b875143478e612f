' Keeps the patient/exam tree up to date, manages the password that protects the AES key vault
' file, writes RSA-encrypted and concatenated files, and handles mouse-wheel edits of markers on
' the picture box. chgTreeview runs the whole tree search between lockNetTreeview and
' unlockNetTreeview, with drawing suspended. ChangePwd and set1stPwd both rely on the login dialog
' to fill typedinPwd and typedinPwd2, then clear both. They decrypt the vault with the first and
' re-encrypt it with the second. CtrlMouseWheel turns a wheel step into a signed integer and
' applies it to the scotoma or scotoma_Meta arrays, picking the effect by the pressed key.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Xml.Serialization
Imports WindowsApplication1.BasicFunc
Imports WindowsApplication1.clsCrypto

Partial Module ModLANLETRA
    ''' <summary>
    ''' Finds the top-level node whose Tag equals sd.KdNr, then the first child whose text contains
    ''' NodeFiDa. With AutoSave on, it rewrites that child's text and the grandchildren whose first
    ''' two characters are St(46) or St(47). Only a rewritten grandchild stops the search. Otherwise
    ''' the exam is added through AddInfo2Treeview and add2Patienten after the loop.
    ''' </summary>
    Public Sub chgTreeview(ByRef frm As Form1, ByVal cmbPatText As String,
                           ByVal sd As StammPatDataStrk, FiNa As String, FileDate As String)
        ' Each runtime error is logged at 142 and execution resumes at the following statement, so
        ' the method runs on to the unlock at 131.
        On Error GoTo ErrorHandler
        WriteLog("Do ModLANLETRA.chgTreeview", 1100, 0, 0, True)
        Dim SubNodeIndex As Integer
        Dim bInsideDat, bSeekingtheInside, bMarker, bDoCtrlMod As Boolean
        Dim NodeIndex As Integer
        Dim SearchedNode As TreeNode
        Dim nn As Integer
        Dim tmpFiDat As String
        Dim NodeFiDa As String
        Dim wrkNode As TreeNode = Nothing
        Dim isAllreadyLocked As Boolean = False

        tmpFiDat = FileDate

        ' Every entry goes in under the tree lock: the lock reloads the stored tree, so an exam dated
        ' on an earlier day, entered outside it (and not stored), was dropped by the next lock.
        lockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
        ' Set straight after the lock so that the unlock at 130 is paired with it.
        isAllreadyLocked = True
        bInsideDat = False
        bSeekingtheInside = False
        bMarker = False
        bDoCtrlMod = False
        nn = 0
        SearchedNode = Nothing
        NodeFiDa = FileDate

        'Hinzufügen falls noch nicht im Combo vorhanden.
        cmbPatAdd(frm, cmbPatText)
        frm.cmbPatient.Refresh()

        ' When FileDate contains today's date, NodeFiDa is passed through Span with a space as
        ' separator. The result is what the child search at 63 matches with InStr.
        If InStr(NodeFiDa, Now.Date) > 0 Then
            NodeFiDa = Span(NodeFiDa, " ", CompareMethod.Binary, 0, False, True, 1)
        End If

        'only in orig. non-anonimized text also details in Treenode Altersmessung
        If MaskPatName Then
            ' Masking happens after cmbPatAdd at 39, so the combo receives the unmasked text while
            ' the tree and patient list get the masked one.
            cmbPatText = MaskAText(cmbPatText, 2, -1, "*")
        End If

        'starting time
        Dim tstart As Integer
        tstart = GetTickCount()

        ' BeginUpdate and dontTreeviewDraw hold off redraws while nodes change; both are reset at
        ' 133 and 134.
        frm.TreeView1.BeginUpdate()
        dontTreeviewDraw = True
        For NodeIndex = 0 To frm.TreeView1.Nodes.Count - 1
            ' Hauptknoten
            If frm.TreeView1.Nodes(NodeIndex).Tag IsNot Nothing Then
                If frm.TreeView1.Nodes(NodeIndex).Tag.ToString() = sd.KdNr Then
                    ' passender Hauptknoten
                    For SubNodeIndex = 0 To frm.TreeView1.Nodes(NodeIndex).Nodes.Count - 1
                        ' A substring match is enough, and the Exit For at 106 keeps only the
                        ' first match. With FileDate empty, InStr with an empty search string
                        ' returns 1, so the first child with text matches and is given Now() at
                        ' 69.
                        If InStr(frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Text, NodeFiDa) > 0 Then
                            If AutoSave Then
                                '******************
                                If FileDate.Length > 0 Then
                                    frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Text = FileDate
                                Else
                                    frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Text = Now()
                                End If
                                ' An empty result leaves the St(46) grandchild untouched.
                                Dim s As String = getCurrentPatValues(1)
                                nn = 0
                                If s.Length > 0 And frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes.Count > 0 Then
                                    ' The scan stops at the last child index so Nodes(nn) stays in
                                    ' range. A node without children is skipped: Nodes(0) would
                                    ' raise an error in the While condition, and Resume Next would
                                    ' loop through it for ever.
                                    While Left_(frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes(nn).Text, 2) <> St(46) And nn < (frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes.Count - 1)
                                        nn += +1
                                    End While
                                    ' After the scan, nn is either the matching index or the last
                                    ' index, so the prefix test tells which. Example: with three
                                    ' grandchildren and none matching, nn stops at 2, the test
                                    ' fails and nothing is written.
                                    If nn < frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes.Count And Left_(frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes(nn).Text, 2) = St(46) Then
                                        bMarker = True
                                        ' The St(46) prefix is kept in front of the new values so
                                        ' the next call finds the same grandchild again.
                                        frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes(nn).Text = St(46) & dDelim & s
                                    End If
                                End If

                                ' Same scan as above, for the St(47) grandchild with the values
                                ' from getCurrentPatValues(0).
                                s = getCurrentPatValues(0)
                                nn = 0
                                If s.Length > 0 And frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes.Count > 0 Then
                                    While Left_(frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes(nn).Text, 2) <> St(47) And nn < (frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes.Count - 1)
                                        nn += +1
                                    End While
                                    If nn < frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes.Count And Left_(frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes(nn).Text, 2) = St(47) Then
                                        bDoCtrlMod = True
                                        frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex).Nodes(nn).Text = St(47) & dDelim & s
                                    End If
                                End If
                                wrkNode = frm.TreeView1.Nodes(NodeIndex).Nodes(SubNodeIndex)
                                ' Image index 1 marks the exam node when somethingWrongwithMess is
                                ' set.
                                If somethingWrongwithMess Then
                                    wrkNode.ImageIndex = 1
                                End If
                            Else
                                SearchedNode.Nodes(SubNodeIndex).Remove()
                            End If
                            ' Records that a date child matched; with AutoSave on, this suppresses
                            ' the add at 115.
                            bInsideDat = True
                            Exit For
                        End If
                    Next
                    ' The search ends only when one of the two grandchildren was rewritten; a
                    ' matching patient with no rewrite lets the loop go on.
                    If bMarker Or bDoCtrlMod Then
                        bSeekingtheInside = True
                    Else
                        bSeekingtheInside = False
                    End If
                    ' With AutoSave off, or when no date child matched, the entry is added under
                    ' this patient.
                    If (Not AutoSave Or bInsideDat = False) Then
                        AddInfo2Treeview(frm, frm.TreeView1, FiNa, cmbPatText)
                    End If
                End If
                'nächster Patient.
                If bSeekingtheInside Then
                    Exit For
                End If
            End If
        Next
        ' Runs when no grandchild was rewritten, which also covers a tree with no node for
        ' sd.KdNr.
        If Not bSeekingtheInside Then
            'alle Patienten untersucht, nichts gefunden.
            AddInfo2Treeview(frm, frm.TreeView1, FiNa, cmbPatText)
            add2Patienten(frm, cmbPatText)
        End If

        If isAllreadyLocked Then
            ' Releases the lock taken at 28; the stored tree is reloaded by the lock, so entries
            ' made in between rely on this release.
            unlockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
        End If
        frm.TreeView1.EndUpdate()
        dontTreeviewDraw = False

        'timing
        WriteLog("Treeview duration (chgTreeview): " & ticks2Sec(GetTickCount() - tstart, 1) & " ms", 990, 0, 0, True)

        WriteLog("Done ModLANLETRA.chgTreeview", 1100, 0, 0, True)
        Exit Sub
ErrorHandler:
        WriteLog("ModLANLETRA.chgTreeview: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' The return value is vbYes when both typed passwords are equal (nothing is touched), 0 when
    ''' the vault was re-encrypted and verified, and -1 when it was restored from the backup. On -1
    ''' the registry hash and aesKey are also set again from the old password.
    ''' </summary>
    Public Function ChangePwd() As Integer
        On Error GoTo ErrorHandler
        WriteLog("Do Form1_ChangePwd", 1100, 0, 0, True)

        Dim pf, sAnsi As String
        Dim ba As Byte()

        pf = ""
        ba = Nothing

        ' The preset to vbYes makes the Select take the vbYes branch.
        ChangePwd = vbYes
        Select Case ChangePwd

            Case vbYes
                howToUseLoginFrm = loginas.chgPwd
                frmLogin.ShowDialog()
                ' The dialog fills typedinPwd and typedinPwd2 before the reference is dropped.
                frmLogin = Nothing

                If typedinPwd <> typedinPwd2 Then
                    ChangePwd = -1
                    ' The vault is copied first so the failure path at 187 can put the old file
                    ' back.
                    If CopyFile(MyAESTresor, tmpPwdFile, True, True, False, False, Nothing) Then
                        ' The password's UTF-8 bytes serve as the AES key material, with a size of
                        ' 256; the result is the vault content as text.
                        sAnsi = DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray(typedinPwd, CodePages.UTF8), 256)
                        ba = TextString2ByteArray(sAnsi, CodePages.UTF8)

                        If ba IsNot Nothing Then
                            If ba.Length > 0 Then
                                If PutFileBinary(MyAESTresor, EncryptAES(ba, TextString2ByteArray(typedinPwd2, CodePages.UTF8), 256), True) Then

                                    ' Success needs a read-back: the file is decrypted with the
                                    ' new password and must equal aesKey in memory byte for byte.
                                    If aesKey.SequenceEqual(TextString2ByteArray(DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray(typedinPwd2, CodePages.UTF8), 256), CodePages.UTF8)) Then
                                        ChangePwd = 0
                                        ' The copy under the old password would still open the key.
                                        Kill_(tmpPwdFile, 3, True)
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

                ' Any failure above, including an error skipped by Resume Next, leaves the value
                ' at -1 and lands here.
                If ChangePwd = -1 Then
                    If CopyFile(tmpPwdFile, MyAESTresor, True, True, False, False, Nothing) Then

                        Kill_(tmpPwdFile, 3, True)
                    End If

                    ba = TextString2ByteArray(typedinPwd, codepg)
                    ' The SHA-256 hash of the old password, encoded with codepg, is written under
                    ' PasswordHash for this program's title.
                    pf = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, 3, ByteArray2TextString(CreateSHA256Hash(ba), 1, codepg))

                    sAnsi = DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray(typedinPwd, CodePages.UTF8), 256)
                    ' aesKey is reloaded from the restored vault with the old password, so memory
                    ' matches the file again.
                    aesKey = TextString2ByteArray(sAnsi, CodePages.UTF8)

                End If

            Case 0
                'opening a new account with new a password...
                Kill_(tmpPwdFile, 3, True)

        End Select

        ' Both typed passwords are cleared on every path that reaches here.
        typedinPwd = ""
        typedinPwd2 = ""

        Exit Function
ErrorHandler:
        WriteLog("ModLANLETRA.ChangePwd: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function

    ''' <summary>
    ''' Re-encrypts the vault from typedinPwd to typedinPwd2 like ChangePwd, but with no backup
    ''' copy, no read-back check and no registry update; the AES key itself stays the same.
    ''' </summary>
    Public Sub set1stPwd()
        On Error GoTo ErrorHandler
        WriteLog("Do ModLANLETRA.set1stPwd", 1100, 0, 0, True)

        Dim pf As String
        Dim ba As Byte()

        pf = ""
        'First time password
        Dim iw As Integer = vbYes
        Select Case iw
            Case vbYes
                howToUseLoginFrm = loginas.set1stPwd
                frmLogin.ShowDialog()
                frmLogin = Nothing

                If typedinPwd <> typedinPwd2 Then
                    'here we only change the password,
                    '        the AES-key and public-private-key exchange stays the same
                    Dim sAnsi As String = DecryptAES(GetFileBinary(MyAESTresor), TextString2ByteArray(typedinPwd, CodePages.UTF8), 256)
                    ba = TextString2ByteArray(sAnsi, CodePages.UTF8)
                    PutFileBinary(MyAESTresor, EncryptAES(ba, TextString2ByteArray(typedinPwd2, CodePages.UTF8), 256), True)

                End If


        End Select

        typedinPwd = ""
        typedinPwd2 = ""

        Exit Sub

ErrorHandler:
        WriteLog("ModLANLETRA.setNewPwd: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Encrypts content with the given RSA public key, then writes the resulting text as bytes in
    ''' the default code page, replacing FileName.
    ''' </summary>
    Public Sub SavePwd(FileName As String, DoctorsPublicKey As String, content As String)

        content = crypt.RSAEncryptMessage(content, DoctorsPublicKey, False)
        PutFileBinary(FileName, TextString2ByteArray(content, CodePages._Default), True)

    End Sub
    ''' <summary>
    ''' The output is the first file, then MyDeli five times as UTF-8, then the second file. Any
    ''' exception or a failed write gives False.
    ''' </summary>
    Public Function AssembleFiles(ByVal FirstFile As String,
                                   ByVal SecondFile As String,
                                   ByVal OutputFile As String) As Boolean
        ' Example: files of 10 and 20 bytes, with MyDeli encoding to n UTF-8 bytes, give 30 + 5n
        ' bytes. A failed read throws into the Catch and returns False.
        Dim result As Boolean
        result = False
        Try
            Dim sDeli As String = MyDeli & MyDeli & MyDeli & MyDeli & MyDeli
            Dim bDeli As Byte() = TextString2ByteArray(sDeli, CodePages.UTF8)
            Dim bContentFirstFile As Byte() = GetFileBinary(FirstFile)
            Dim bContentSecondFile As Byte() = GetFileBinary(SecondFile)
            Dim bOutput As Byte() = ByteArrayAppend(bContentFirstFile, bDeli)
            bOutput = ByteArrayAppend(bOutput, bContentSecondFile)
            result = PutFileBinary(OutputFile, bOutput, True)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Turns one wheel step into the signed step LR, then edits the current scotoma entry when
    ''' CheckBox1 is checked, and otherwise the current scotoma_Meta entry and the mouse line.
    ''' </summary>
    Public Sub CtrlMouseWheel(ByRef frm As Form1, sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            WriteLog("ModLANLETRA.CtrlMouseWheel, value notChangeable: " & notChangeable, 1000, 0, 0, True)

            ' Locked state: nothing is logged past this point and nothing is changed.
            If notChangeable Then
                Exit Sub
            End If

            WriteLog("ModLANLETRA.CtrlMouseWheel (sender: " & sender.ToString & ") e.X/e.Y: " & e.X & " / " & e.Y, 500, 0, 0, True)
            WriteLog("ModLANLETRA.CtrlMouseWheel key: " & WinKey(True), 500, 0, 0, True)


            Dim x1, y1, TopFarb, LeftFarb, x2, y2, LR, i As Integer
            Dim SenderType As String
            Dim WK As String

            WK = ""
            TopFarb = CInt(AFeldDim / 10)
            x2 = 0
            y2 = 0

            SenderType = sender.ToString
            TopFarb = 0
            LeftFarb = 0
            ' Below lWinOSThres, wheel events sent by a Picturebox are ignored. The other events
            ' are shifted by minus PicB1.Left in x and minus PicB1.Top in y.
            If lWinOs < lWinOSThres Then
                Application.DoEvents()
                If InStr(SenderType, ".Picturebox", CompareMethod.Text) > 0 Then
                    Exit Sub
                End If
                TopFarb = -frm.PicB1.Left
                LeftFarb = -frm.PicB1.Top
            End If
            ' The calibration offsets have opposite signs: MouseCalibY is subtracted from y,
            ' MouseCalibX is added to x.
            y1 = e.Y - MouseCalibY + LeftFarb
            x1 = e.X + MouseCalibX + TopFarb

            LR = MussGTInt(CInt(e.Delta * ClickSensitivity), 1, True)
            ' that does not mean, that e.Delta really scrolls up one or two lines !
            ' Now, check whether a special key (not digit) is pressed
            WK = WinKey(True)
            WriteLog("ModLANLETRA.CtrlMouseWheel.Winkey: " & WK, 600, 0, 0, True)
            ' A modifier key halves the step. Example: LR 1 becomes CInt(0.5) = 0 under VB's
            ' round-half-to-even, and 325 then restores it to 1.
            If WK = "SHIFT" Or WK = "AALT" Or WK = "CTRL" Then
                LR = CInt(LR * 1 / 2)
            End If
            ' These two checks give LR a size of at least 1 whenever e.Delta is non-zero.
            If LR = 0 And e.Delta > 0 Then
                LR = 1
            End If
            If LR = 0 And e.Delta < 0 Then
                LR = -1
            End If

            'now Delta always is integer and goes from +/-1 upwards
            'if a metadata field is marked
            'CTRL-Key: changing color (only accessible via code, not via any GUI) X,Y
            'ALT-Key: changing size (only accessible via code, not via any GUI) X
            'SHIFT-Key: changing size (only accessible via code, not via any GUI) Y

            If Not ChgIsFree Then
                Exit Sub
            End If
            ' Positions right of or below the picture box are ignored.
            If x1 > frm.PicB1.Width Or y1 > frm.PicB1.Height Then
                Exit Sub '----------------------------------------------ACHTUNG ACHTUNG --------------------------------------------------
            End If

            WriteLog("ModLANLETRA.CtrlMouseWheel x(h)/y(v): " & x1 & " / " & y1 & " / mouseCalibX/Y: " & MouseCalibX & " / " & MouseCalibY, 999, 0, 0, True)

            If frm.CheckBox1.Checked Then
                'marker-reset
                ' a sub marker is marked, change size in one direction
                WriteLog("ModLANLETRA.CtrlMouseWheel.Delta.Skotom: " & LR, 600, 0, 0, True)
                ' Without a modifier, width and height come from the distance between the marker
                ' centre (columns 0 and 1) and the mouse. Example: centre x 100, mouse x 160 gives
                ' x2 = 60, then Int(60 - 1.2 - 10) = 48, times 2 = 96. The lower limit is 2.
                If WK = "" Then
                    x2 = Math.Abs(Int(scotoma(scotomaCur, 0)) - x1)
                    scotoma(scotomaCur, 2) = (Int(x2 - x2 / 50 - 10) * 2)
                    If CInt(scotoma(scotomaCur, 2)) < 2 Then
                        scotoma(scotomaCur, 2) = 2
                    End If
                    y2 = Math.Abs(Int(scotoma(scotomaCur, 1)) - y1)
                    scotoma(scotomaCur, 3) = (Int(y2 - y2 / 50 - 10) * 2)
                    If CInt(scotoma(scotomaCur, 3)) < 2 Then
                        scotoma(scotomaCur, 3) = 2
                    End If

                End If
                If WK = "CTRL" Then  'metadata marker
                    ' CTRL moves column 4 by a quarter step against the wheel. Example: LR 4
                    ' lowers it by 1.
                    scotoma(scotomaCur, 4) += -LR / 4
                End If
                If WK = "AALT" Then  'metadata marker
                    ' ALT and SHIFT change width or height only while the result stays strictly
                    ' between 0 and AFeldDim.
                    If ((scotoma(scotomaCur, 2) + LR > 0) And (scotoma(scotomaCur, 2) + LR < AFeldDim)) Then
                        scotoma(scotomaCur, 2) = scotoma(scotomaCur, 2) + LR
                    End If
                End If
                If WK = "SHIFT" Then  'metadata marker
                    If ((scotoma(scotomaCur, 3) + LR > 0) And (scotoma(scotomaCur, 3) + LR < AFeldDim)) Then
                        scotoma(scotomaCur, 3) = scotoma(scotomaCur, 3) + LR
                    End If
                End If
                ' The centre is kept in range: above AFeldDim it is set to AFeldDim - 1, at or
                ' below 0 it is set to 1.
                If scotoma(scotomaCur, 0) > AFeldDim Then
                    scotoma(scotomaCur, 0) = CInt(AFeldDim) - 1
                End If
                If scotoma(scotomaCur, 0) <= 0 Then
                    scotoma(scotomaCur, 0) = 1
                End If
                If scotoma(scotomaCur, 1) > AFeldDim Then
                    scotoma(scotomaCur, 1) = CInt(AFeldDim) - 1
                End If
                If scotoma(scotomaCur, 1) <= 0 Then
                    scotoma(scotomaCur, 1) = 1
                End If


                frm.PicB1.Refresh()
                ' Exit Try skips the meta-marker handling, but the Focus call at 455 still runs.
                Exit Try
            End If

            ' Es können auch beide Marker, H und V gesetzt sein, dann Shift und Alt bearbeiten, besr: Ctrl Alt Vert Ctrl Alt Horiz
            'es gibt auch scotoma_Meta 9 als potentiellen H Marker. Unterscheiden sich nach wie vor nur in der vierten Achse
            WriteLog("ModLANLETRA.CtrlMouseWheel.Delta.Meta.-Markierung: " & LR, 600, 0, 0, True)
            ' When meta markers already exist, both direction boxes are forced on, so the line
            ' edit at 427 is skipped unless CalibrationMode is set.
            If GetMetaMarkCount() = 0 Then  'marker reset, no marker yet
                If WK = "" And frm.cbHori.Checked And frm.cbVert.Checked Then
                End If
            Else
                If Not frm.cbHori.Checked Then
                    frm.cbHori.Checked = True
                End If
                If Not frm.cbVert.Checked Then
                    frm.cbVert.Checked = True
                End If

                MsgBox_(mellanoFontMSG, Sh(224), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk, 0)
            End If

            If WK = "CTRL" Then  'metadata marker
                ' Same ALT, SHIFT and CTRL rules as the scotoma case, applied to scotoma_Meta at
                ' scotomaCur_Meta.
                scotoma_Meta(scotomaCur_Meta, 4) += -LR / 4
            End If
            If WK = "AALT" Then  'metadata marker
                If ((scotoma_Meta(scotomaCur_Meta, 2) + LR > 0) And (scotoma_Meta(scotomaCur_Meta, 2) + LR < AFeldDim)) Then
                    scotoma_Meta(scotomaCur_Meta, 2) += LR
                End If
            End If
            If WK = "SHIFT" Then  'metadata marker
                If ((scotoma_Meta(scotomaCur_Meta, 3) + LR > 0) And (scotoma_Meta(scotomaCur_Meta, 3) + LR < AFeldDim)) Then
                    scotoma_Meta(scotomaCur_Meta, 3) += LR
                End If
            End If

            'Change line thickness or line (sqare) size.
            If (Not (frm.cbHori.Checked And frm.cbVert.Checked)) Or CalibrationMode Then
                'there is no marker yet, or only one marker is set
                GetMouseLine(frm, x1, y1)

                WriteLog("ModLANLETRA.CtrlMouseWheel.Delta: " & LR, 600, 0, 0, True)

                'the user likes to ENLARGE the HORIZONTAL/VERTICAL line length/direction by scrolling down the mouse wheel
                i = MussGTInt(CInt(LR * ClickSensitivity / 10), 1, True) * -1
                If i = 0 Then
                    If LR > 0 Then
                        i = -1
                    End If
                    If LR < 0 Then
                        i = 1
                    End If
                End If

                'Initialisiere Skotomfeld und berechne neue Werte zwischen Start und Ende
                InitScotomaField(frm, scotoma_Meta, -1) 'initialize the b/w-field, because in ChgAmslerFeldWerte() the colour scale beween first and last TopFarb is integrated
                ChgAmslerFeldWerteSub(frm, i, y1, x1)
            End If

            frm.PicB1.Refresh()

        Catch ex As Exception
            WriteLog("ModLANLETRA.CtrlMouseWheel: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        ' Focus sits in its own Try so it is attempted after errors and after the Exit Try as
        ' well.
        Try
            frm.PicB1.Focus()
        Catch ex As Exception
            WriteLog("ModLANLETRA.CtrlMouseWheel.PicB1.Focus(): " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub

End Module
