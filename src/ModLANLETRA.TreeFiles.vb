Imports System.IO
Imports System.IO.Compression
Imports System.Globalization

Partial Module ModLANLETRA

    ' Set while TreeviewLoad or AddInfo2Treeview rebuild nodes.
    Public TreeviewLoadActive As Boolean = False
    ' [View] tidyTreeView: searches collapse the tree first.
    Public tidyTreeView As Boolean = True

#Region "filehandling"

    ''' <summary>
    ''' Reads a measurement file written by SaveFile: the plain 5-byte header ("ak", format
    ''' character, AnzFelder as two hex digits), then the AES body holding both eyes' grids, the
    ''' offsets, the scotoma and mark rows, the trailer and the text record. A MacuFix result
    ''' (.ak1) goes to loadResultMacufix. WelchesAuge 1 shows the left eye, 2 the right eye and 0
    ''' the eye checked on the form; Auge and PatName return the eye shown and the stored name. An
    ''' exam from an earlier day is shown as not changeable unless changeable is set.
    ''' </summary>
    Public Function loadFile(ByRef frm As Form1, ByVal FiNa As String,
                             Optional WelchesAuge As Integer = 0,
                             Optional ByRef Auge As String = "",
                             Optional ByRef PatName As String = "",
                             Optional changeable As Boolean = False) As Boolean

        If Not FileEx(FiNa, False) Then Return False
        If LCase(GetExt(FiNa, True)) = macufixExt Then
            Dim res As String = loadResultMacufix(frm, FiNa, Auge, PatName)
            If res.Length = 0 Or res = St(39) Then Return False
            LastLoadFiNa = FiNa
            Return True
        End If

        WriteLog("Do ModLANLETRA.loadFile: " & FiNa, 1100, 0, 0, True)
        Dim ok As Boolean = False
        Dim CryptCode As CodePages = codepg
        Dim fileBytes(), PatBy(), cipher() As Byte
        Dim plain As String
        Dim nFelder, j, uj, x1, y2, i As Integer
        Dim CryptLength As Integer
        Dim txt, remark, flags, kdnr As String
        Dim savedDim, savedDegree As Integer
        loadActive = True
        Try
            codepg = CodePages.UTF8
            fileBytes = GetFileBinary(FiNa)
            ' Header: the two letters of stdFileExt, the format character, AnzFelder in hex.
            If fileBytes.Length < 6 OrElse fileBytes(0) <> Asc(Mid(stdFileExt, 2, 1)) OrElse fileBytes(1) <> Asc(Mid(stdFileExt, 3, 1)) Then
                Throw New InvalidDataException("no measurement file header")
            End If
            nFelder = Convert.ToInt32(Chr(fileBytes(3)) & Chr(fileBytes(4)), 16)
            ReDim cipher(fileBytes.Length - 6)
            Array.Copy(fileBytes, 5, cipher, 0, cipher.Length)
            ' A wrong key gives an empty text (bad padding) or text that is no Base64.
            plain = clsCrypto.DecryptStringFromBytes_Aes(cipher, aesKey, 256)
            If plain.Length = 0 Then Throw New Security.Cryptography.CryptographicException("cannot decrypt (wrong key ?)")
            If base64cvn Then
                PatBy = Convert.FromBase64String(plain)
            Else
                PatBy = TextString2ByteArray(plain, CodePages._Default)
            End If
            CryptLength = (nFelder * nFelder * 4 * 2 * 4 * 2) + 16 + 16 + (nFelder * nFelder * 4 * 2 * 4 * 2) + 16 + 20 * scotomaMax * 2 + 20 * scotomaMax * 2
            If PatBy.Length < CryptLength Then Throw New InvalidDataException("measurement data too short")

            redimAmslerField(nFelder)
            AnzFelder = nFelder
            LastLoadFileFormat = fileBytes(2) - 48
            ' Same order as SaveFile: left eye (uj = 1) first, x1 outer, y2 inner, per point
            ' horizontal X, Y, then vertical X, Y.
            j = 0
            For uj = 1 To 2
                For x1 = 0 To nFelder - 1
                    For y2 = 0 To nFelder - 1
                        For i = 0 To 3
                            Dim hp As New Point(BitConverter.ToInt32(PatBy, j), BitConverter.ToInt32(PatBy, j + 4))
                            Dim vp As New Point(BitConverter.ToInt32(PatBy, j + 8), BitConverter.ToInt32(PatBy, j + 12))
                            j += 16
                            If uj = 1 Then
                                AmslerBezierFeldHlA(y2, x1, i) = hp
                                AmslerBezierFeldVlA(y2, x1, i) = vp
                            Else
                                AmslerBezierFeldHrA(y2, x1, i) = hp
                                AmslerBezierFeldVrA(y2, x1, i) = vp
                            End If
                        Next
                    Next
                Next
                ' The 16 offset bytes repeat row 0 of the scotoma array, which follows in full.
                j += 16
                For i = 0 To scotomaMax - 1
                    For x1 = 0 To 4
                        If uj = 1 Then scotomaLA(i, x1) = BitConverter.ToInt32(PatBy, j) Else scotomaRA(i, x1) = BitConverter.ToInt32(PatBy, j)
                        j += 4
                    Next
                Next
                For i = 0 To scotomaMax - 1
                    For x1 = 0 To 4
                        If uj = 1 Then scotomaLA_Meta(i, x1) = BitConverter.ToInt32(PatBy, j) Else scotomaRA_Meta(i, x1) = BitConverter.ToInt32(PatBy, j)
                        j += 4
                    Next
                Next
            Next
            ' Trailer: field dimension twice, field count, Amsler degree in tenths.
            savedDim = BitConverter.ToInt32(PatBy, j)
            savedDegree = BitConverter.ToInt32(PatBy, j + 12)
            j += 16
            If savedDim > 0 Then
                AFeldDim = savedDim
                AFeldBreite = AFeldDim / AnzFelder
                If MyAFeldDim > 0 Then CalcAmslerZoomAll()
            End If
            If savedDegree > 0 Then AmslerDegree = savedDegree / 10

            ' Text record: PDelim name RDelim remark MDelim eight flags CusDelim KdNr.
            Dim tb(PatBy.Length - j - 1) As Byte
            Array.Copy(PatBy, j, tb, 0, tb.Length)
            txt = ByteArray2TextString(tb, 1, CodePages._Default)
            RDelim = "Remark:"
            PDelim = "Patient:"
            i = InStr(txt, RDelim)
            x1 = InStrRev(txt, MDelim)
            y2 = InStrRev(txt, CusDelim)
            If Left(txt, PDelim.Length) <> PDelim Or i = 0 Or x1 < i Or y2 < x1 Then Throw New InvalidDataException("no text record")
            PatName = Mid(txt, PDelim.Length + 1, i - PDelim.Length - 1)
            remark = Mid(txt, i + RDelim.Length, x1 - i - RDelim.Length)
            flags = Mid(txt, x1 + MDelim.Length, y2 - x1 - MDelim.Length)
            kdnr = Mid(txt, y2 + CusDelim.Length)
            If flags.Length >= 8 Then
                MetaGemessenRA = Mid(flags, 1, 1)
                MetaGemessenLA = Mid(flags, 2, 1)
                ScotomGemessenRA = Mid(flags, 3, 1)
                ScotomGemessenLA = Mid(flags, 4, 1)
                MetaMarkRA = Mid(flags, 5, 1)
                MetaMarkLA = Mid(flags, 6, 1)
                CurrentInversStateRA = (Mid(flags, 7, 1) = "+")
                CurrentInversStateLA = (Mid(flags, 8, 1) = "+")
            End If

            ' The form shows the chosen eye from the per-eye arrays.
            If WelchesAuge = 1 Then frm.LA.Checked = True
            If WelchesAuge = 2 Then frm.RA.Checked = True
            ReDim AmslerBezierFeldH(nFelder - 1, nFelder - 1, 3)
            ReDim AmslerBezierFeldV(nFelder - 1, nFelder - 1, 3)
            If frm.LA.Checked Then
                Array.Copy(AmslerBezierFeldHlA, AmslerBezierFeldH, AmslerBezierFeldHlA.Length)
                Array.Copy(AmslerBezierFeldVlA, AmslerBezierFeldV, AmslerBezierFeldVlA.Length)
                Array.Copy(scotomaLA, scotoma, scotoma.Length)
                Array.Copy(scotomaLA_Meta, scotoma_Meta, scotoma_Meta.Length)
                Auge = St(47)
            Else
                Array.Copy(AmslerBezierFeldHrA, AmslerBezierFeldH, AmslerBezierFeldHrA.Length)
                Array.Copy(AmslerBezierFeldVrA, AmslerBezierFeldV, AmslerBezierFeldVrA.Length)
                Array.Copy(scotomaRA, scotoma, scotoma.Length)
                Array.Copy(scotomaRA_Meta, scotoma_Meta, scotoma_Meta.Length)
                Auge = St(46)
            End If

            chgCmbPatname(frm, PatName)
            RTBTxtChanged = False
            If Left(remark, 5) = "{\rtf" Then frm.RTB1.Rtf = remark Else frm.RTB1.Text = remark
            If frm.RTB1.Text.Length = 0 Then
                frm.RTB1.Text = St(25)
                frm.RTB1.ForeColor = colHintText
            Else
                frm.RTB1.ForeColor = colText
            End If
            RTBTxtChanged = True
            frm.Text = MyShortTitle & MinusDelim & GetFileName(FiNa, False, "\", False, 0)
            LastLoadFiNa = FiNa
            ok = True
        Catch ex As Exception
            WriteLog("ModLANLETRA.loadFile: " & FiNa & vbNewLine & ex.Message, logmode, Err.Number, 0, True)
            ok = False
        Finally
            codepg = CryptCode
        End Try

        If ok Then
            Try
                ' Both eyes' results go into currentPatValues, then the shown eye is calculated.
                CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, frm.TreeView1, True, False, 1)
                CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, frm.TreeView1, True, False, 2)
                CalculateAmsler(frm, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, frm.TreeView1, False, False, 0)
                ' The exam opened on the form is locked for other stations; a tree rebuild reading
                ' all files locks none.
                If Not TreeviewIsUpdating Then lockMeasureFile(FiNa)
                setnotChangeable(Not changeable And Not isSameDay(File.GetLastWriteTime(FiNa), Now.Date), frm)
                HasChanged = False
                frm.cmdSave.Enabled = False
                frm.PicB1.Invalidate()
            Catch ex As Exception
                WriteLog("ModLANLETRA.loadFile (display): " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
            End Try
        End If
        loadActive = False
        WriteLog("Done ModLANLETRA.loadFile: " & ok, 1100, 0, 0, True)
        Return ok
    End Function

    ''' <summary>
    ''' Loads an exam and enters it in the patient tree and the record database. Returns True when
    ''' the file was skipped: unreadable (it is listed under St(42) only with ShowAllFiles), or
    ''' skipped by Add2Treeview. A given PatName replaces the stored name.
    ''' </summary>
    Public Function loadnCheckPatient(ByVal FiNa As String, Optional CheckForUnreadableFiles As Boolean = True,
                                      Optional PatName As String = "", Optional immedSort As Boolean = False) As Boolean
        Dim frm As Form1 = Form1
        Dim skipped As Boolean
        ' Nothing is selected while the file is read: its display (CalculateAmsler) writes the shown values
        ' into a selected eye line, which here is another exam's. Add2Treeview selects the new exam's line.
        frm.TreeView1.SelectedNode = Nothing
        If loadFile(frm, FiNa) Then
            If PatName.Length > 0 Then
                chgCmbPatname(frm, PatName)
                chgCurrentPatValues(2, PatName, False)
            End If
            skipped = Add2Treeview(frm, frm.TreeView1, currentPatValues, FiNa, CheckForUnreadableFiles, immedSort)
            createTVDBrec(currentPatValues, FiNa)
        Else
            currentPatValues = St(42) & MyDeli & "" & MyDeli & St(42) & MyDeli & "" & MyDeli & GetFileName(FiNa, True, "\", False, 0)
            Add2Treeview(frm, frm.TreeView1, currentPatValues, FiNa, CheckForUnreadableFiles, immedSort)
            skipped = True
        End If
        Return skipped
    End Function

    ''' <summary>
    ''' Saves the current exam when it has changed: without noQuestion and AutoSave the user is
    ''' asked first (No drops the changes). Returns True when nothing needed saving or the save
    ''' succeeded.
    ''' </summary>
    Public Function Check2SaveFile(ByVal FiNa As String, Optional KillExistFile As Boolean = True,
                                   Optional noQuestion As Boolean = False, Optional PatientenName As String = "") As Boolean
        Dim frm As Form1 = Form1
        If Not HasChanged Then Return True
        If Not noQuestion And Not AutoSave Then
            If MsgBox_(mellanoFontMSG, St(30), frm, MessageBoxButtons.YesNo, St(29), MessageBoxIcon.Question, 0) <> MsgBoxResult.Yes Then
                HasChanged = False
                Return False
            End If
        End If
        Return SaveFile(frm, frm.cmbPatient.Text, FiNa, KillExistFile, True, PatientenName)
    End Function

    ''' <summary>
    ''' Before a MacuFix result is opened, a changed exam is offered for saving and a changed
    ''' MacuFix result is saved; then the .ak1 file is loaded.
    ''' </summary>
    Public Function Check2Macufix(ByVal FiNa As String) As Boolean
        Dim frm As Form1 = Form1
        If HasChanged Then Check2SaveFile("", True, False, "")
        If HasChangedMacuFix Then
            saveResultsMacuFix(frm)
            HasChangedMacuFix = False
        End If
        Return loadFile(frm, FiNa)
    End Function

    ''' <summary>
    ''' Returns who holds the network lock on a measurement file ([Locked by] of NETini) when
    ''' another installation holds it, otherwise "".
    ''' </summary>
    Public Function isMeasureFileLocked(ByVal FiNa As String) As String
        If ignoreNetwork Then Return ""
        Try
            Dim owner As String = CStr(ReadFromIniFile(NETini, "Files", GetFileName(FiNa), "", IniRetVal.Text, "", 0))
            If owner.Length = 0 Or owner = cvtBase642Hex(SerialHash) Then Return ""
            Return CStr(ReadFromIniFile(NETini, "Locked by", GetFileName(FiNa), owner, IniRetVal.Text, "", 0))
        Catch ex As Exception
            WriteLog("ModLANLETRA.isMeasureFileLocked: " & ex.Message, logmode, ex.HResult, 0, True)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' True while another station holds the tree lock file.
    ''' </summary>
    Public Function lockNetTreeviewIsTrue() As Boolean
        If ignoreNetwork Then Return False
        Return FileEx(TreeViewLockFile, False) AndAlso Not lockNetTreeviewIsMe()
    End Function

    Public Sub setnotChangeable(ByVal was As Boolean, ByRef frm As Form1)
        notChangeable = was
        SetChangeControls(frm, Not was)
    End Sub

#End Region

#Region "treeview store"

    ''' <summary>
    ''' Writes all nodes of tv, one line per node (level, images, colour, text, tag, tooltip), AES
    ''' encrypted with key. TreeviewLoad reads it back.
    ''' </summary>
    Public Function TreeviewSave(ByRef tv As TreeView, ByVal FiNa As String, ByVal key() As Byte, ByRef il As ImageList) As Boolean
        Try
            Dim sb As New System.Text.StringBuilder("TV1" & vbLf)
            For Each tn As TreeNode In tv.Nodes
                TreeviewSaveNode(tn, sb)
            Next
            Return PutFileBinary(FiNa, clsCrypto.EncryptStringToBytes_Aes(sb.ToString, key, 256), True)
        Catch ex As Exception
            WriteLog("ModLANLETRA.TreeviewSave: " & FiNa & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
            Return False
        End Try
    End Function

    Private Sub TreeviewSaveNode(ByVal tn As TreeNode, ByVal sb As System.Text.StringBuilder)
        sb.Append(tn.Level).Append(vbTab).Append(tn.ImageIndex).Append(vbTab).Append(tn.SelectedImageIndex).Append(vbTab)
        sb.Append(tn.BackColor.ToArgb).Append(vbTab).Append(tn.ForeColor.ToArgb).Append(vbTab)
        sb.Append(b64(tn.Text)).Append(vbTab).Append(b64(If(tn.Tag Is Nothing, "", tn.Tag.ToString))).Append(vbTab)
        sb.Append(b64(tn.ToolTipText)).Append(vbLf)
        For Each ch As TreeNode In tn.Nodes
            TreeviewSaveNode(ch, sb)
        Next
    End Sub

    Private Function b64(ByVal s As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(If(s, "")))
    End Function

    Private Function unb64(ByVal s As String) As String
        Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(s))
    End Function

    ''' <summary>
    ''' Replaces the nodes of tv by those in the file written by TreeviewSave. Returns "" on
    ''' success, otherwise the error text (the tree is left as it was).
    ''' </summary>
    Public Function TreeviewLoad(ByRef tv As TreeView, ByVal FiNa As String, ByVal key() As Byte, ByRef il As ImageList,
                                 ByVal fnt As Font, ByVal itemHeight As Double, Optional refresh As Boolean = False) As String
        Dim ret As String = ""
        TreeviewLoadActive = True
        Try
            Dim txt As String = clsCrypto.DecryptStringFromBytes_Aes(GetFileBinary(FiNa), key, 256)
            Dim lines() As String = Split(txt, vbLf)
            If lines(0) <> "TV1" Then Throw New InvalidDataException("no tree file")
            ' The selection is found again by its path after the reload, so a caller that goes on with
            ' SelectedNode (lockNetTreeview reloads, then HideMess removes the node) works on the new nodes.
            Dim selPath() As String = If(tv.SelectedNode Is Nothing, Nothing, Split(tv.SelectedNode.FullPath, tv.PathSeparator))
            Dim roots As New List(Of TreeNode)
            Dim parents As New List(Of TreeNode)
            For i As Integer = 1 To UBound(lines)
                If lines(i).Length = 0 Then Continue For
                Dim f() As String = Split(lines(i), vbTab)
                Dim lvl As Integer = CInt(f(0))
                Dim tn As New TreeNode(unb64(f(5)), CInt(f(1)), CInt(f(2)))
                tn.BackColor = Color.FromArgb(CInt(f(3)))
                tn.ForeColor = Color.FromArgb(CInt(f(4)))
                Dim tg As String = unb64(f(6))
                If tg.Length > 0 Then tn.Tag = tg
                tn.ToolTipText = unb64(f(7))
                If lvl = 0 Then
                    roots.Add(tn)
                Else
                    parents(lvl - 1).Nodes.Add(tn)
                End If
                If parents.Count > lvl Then parents.RemoveRange(lvl, parents.Count - lvl)
                parents.Add(tn)
            Next
            tv.BeginUpdate()
            tv.Nodes.Clear()
            If il IsNot Nothing Then tv.ImageList = il
            If fnt IsNot Nothing Then tv.Font = fnt
            If itemHeight >= 1 Then tv.ItemHeight = CInt(itemHeight)
            tv.Nodes.AddRange(roots.ToArray)
            If selPath IsNot Nothing Then
                Dim nc As TreeNodeCollection = tv.Nodes, sel As TreeNode = Nothing
                For Each part As String In selPath
                    sel = nc.Cast(Of TreeNode).FirstOrDefault(Function(n) n.Text = part)
                    If sel Is Nothing Then Exit For
                    nc = sel.Nodes
                Next
                If sel IsNot Nothing Then tv.SelectedNode = sel
            End If
            tv.EndUpdate()
            If refresh Then tv.Refresh()
        Catch ex As Exception
            ret = "ModLANLETRA.TreeviewLoad: " & FiNa & " " & ex.Message
            WriteLog(ret, logmode, ex.HResult, 0, True)
        Finally
            TreeviewLoadActive = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Counts the nodes on the given level (0 = patients, 1 = exams).
    ''' </summary>
    Public Function countTreeviewNodes(ByRef tv As TreeView, ByVal level As Integer) As Integer
        Return countNodesOnLevel(tv.Nodes, level)
    End Function

    Private Function countNodesOnLevel(ByVal nodes As TreeNodeCollection, ByVal level As Integer) As Integer
        Dim n As Integer = 0
        For Each tn As TreeNode In nodes
            If tn.Level = level Then n += 1 Else If tn.Level < level Then n += countNodesOnLevel(tn.Nodes, level)
        Next
        Return n
    End Function

    ''' <summary>
    ''' Sorts a node collection, with NodeSorter (dates, eye and result headers) or by text, and
    ''' descending when ascending is False. With recursive the child collections are sorted too,
    ''' down to level maxLevel.
    ''' </summary>
    Public Sub SortNodes(ByVal nodes As TreeNodeCollection, Optional ascending As Boolean = True, Optional recursive As Boolean = True,
                         Optional maxLevel As Integer = 2, Optional pb As ToolStripProgressBar = Nothing, Optional useNodeSorter As Boolean = True)
        Try
            If nodes.Count = 0 Then Return
            Dim tv As TreeView = nodes(0).TreeView
            Dim sel As TreeNode = Nothing
            If tv IsNot Nothing Then
                sel = tv.SelectedNode
                tv.BeginUpdate()
            End If
            If pb IsNot Nothing Then
                pb.Minimum = 0
                pb.Maximum = nodes.Count
            End If
            SortNodeCollection(nodes, ascending, recursive, maxLevel, pb, useNodeSorter)
            If tv IsNot Nothing Then
                If sel IsNot Nothing AndAlso sel.TreeView Is tv Then tv.SelectedNode = sel
                tv.EndUpdate()
            End If
            If pb IsNot Nothing Then pb.Value = pb.Minimum
        Catch ex As Exception
            WriteLog("ModLANLETRA.SortNodes: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
        End Try
    End Sub

    Private Sub SortNodeCollection(ByVal nodes As TreeNodeCollection, ascending As Boolean, recursive As Boolean,
                                   maxLevel As Integer, pb As ToolStripProgressBar, useNodeSorter As Boolean)
        If nodes.Count = 0 Then Return
        Dim arr(nodes.Count - 1) As TreeNode
        nodes.CopyTo(arr, 0)
        Dim cmp As IComparer
        If useNodeSorter Then cmp = New NodeSorter Else cmp = New TreeNodeTextComparer
        Array.Sort(arr, cmp)
        If Not ascending Then Array.Reverse(arr)
        nodes.Clear()
        nodes.AddRange(arr)
        For i As Integer = 0 To arr.Length - 1
            If pb IsNot Nothing AndAlso arr(i).Level = 0 AndAlso i <= pb.Maximum Then pb.Value = i
            If recursive And arr(i).Level < maxLevel Then SortNodeCollection(arr(i).Nodes, ascending, recursive, maxLevel, Nothing, useNodeSorter)
        Next
    End Sub

    Private Class TreeNodeTextComparer
        Implements IComparer
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Return String.Compare(CType(x, TreeNode).Text, CType(y, TreeNode).Text, StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' Sorts the top level (the patients) by name; their entries keep their order.
    ''' </summary>
    Public Sub SortTreeviewFast(ByRef tv As TreeView, Optional pb As ToolStripProgressBar = Nothing)
        SortNodes(tv.Nodes, True, False, 0, pb, False)
    End Sub

    ''' <summary>
    ''' Selects the first node from root startIndex on whose text (or tag, with inTag) contains
    ''' SuchText, or equals it with exact. As in findTagInTreeview, the tree is collapsed first
    ''' unless it is shown permanently and not kept tidy. Returns False when none matches.
    ''' </summary>
    Public Function FindnSelectNode(ByRef tv As TreeView, ByVal SuchText As String, Optional inTag As Boolean = False,
                                    Optional cmp As CompareMethod = CompareMethod.Text, Optional startIndex As Integer = 0,
                                    Optional exact As Boolean = False) As Boolean
        Try
            If SuchText Is Nothing OrElse SuchText.Length = 0 Then Return False
            For i As Integer = Math.Max(startIndex, 0) To tv.Nodes.Count - 1
                Dim fnd As TreeNode = FindNodeIn(tv.Nodes(i), SuchText, inTag, cmp, exact)
                If fnd IsNot Nothing Then
                    If Not ShowTreeviewPerm Or tidyTreeView Then tv.CollapseAll()
                    tv.SelectedNode = fnd
                    fnd.EnsureVisible()
                    Return True
                End If
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.FindnSelectNode: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
        End Try
        Return False
    End Function

    Private Function FindNodeIn(ByVal tn As TreeNode, ByVal SuchText As String, inTag As Boolean, cmp As CompareMethod, exact As Boolean) As TreeNode
        Dim s As String
        If inTag Then s = If(tn.Tag Is Nothing, "", tn.Tag.ToString) Else s = tn.Text
        If exact Then
            If StrComp(s, SuchText, cmp) = 0 Then Return tn
        ElseIf InStr(1, s, SuchText, cmp) > 0 Then
            Return tn
        End If
        For Each ch As TreeNode In tn.Nodes
            Dim f As TreeNode = FindNodeIn(ch, SuchText, inTag, cmp, exact)
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Gives every node marked with selCol the colour normCol again; II counts the nodes reset.
    ''' </summary>
    Public Sub SetTreeBackColRecursive(ByRef frm As Form1, ByRef tv As TreeView, ByRef II As Integer, ByVal selCol As Color, ByVal normCol As Color)
        For Each tn As TreeNode In tv.Nodes
            SetNodeBackColRecursive(tn, II, selCol, normCol)
        Next
        tv.Refresh()
    End Sub

    Private Sub SetNodeBackColRecursive(ByVal tn As TreeNode, ByRef II As Integer, ByVal selCol As Color, ByVal normCol As Color)
        If tn.BackColor.ToArgb = selCol.ToArgb Then
            tn.BackColor = normCol
            II += 1
        End If
        For Each ch As TreeNode In tn.Nodes
            SetNodeBackColRecursive(ch, II, selCol, normCol)
        Next
    End Sub

    ''' <summary>
    ''' Completes the text typed in Text2 with the first patient name that starts with it; the
    ''' added part stays selected, and the tree is redrawn for the search highlight.
    ''' </summary>
    Public Sub fillText2()
        Dim frm As Form1 = Form1
        Dim typed As String = frm.Text2.Text
        For Each nm As String In PatientenStringCol
            If nm.Length > typed.Length AndAlso nm.StartsWith(typed, StringComparison.CurrentCultureIgnoreCase) Then
                frm.Text2.Text = nm
                frm.Text2.SelectionStart = typed.Length
                frm.Text2.SelectionLength = nm.Length - typed.Length
                Exit For
            End If
        Next
        frm.TreeView1.Refresh()
    End Sub

#End Region

#Region "record database"

    ''' <summary>
    ''' Builds a TreeViewRecord; MessDate may be a Date or a date text.
    ''' </summary>
    Public Function initTViewData(ByVal PatKey As String, ByVal MessDate As Object, ByVal Eye As Int16,
                                  ByVal MetaGes As Double, ByVal MetaD As Double, ByVal MetaE As Double, ByVal MetaA As Double,
                                  ByVal Scotom As Double, ByVal ScotomEps As Double, ByVal ScotomA As Double, ByVal Spacing As Double,
                                  ByVal PatName As String, ByVal PatVorname As String, ByVal FileName As String, ByVal Remark As String) As TreeViewRecord
        Dim r As New TreeViewRecord
        r.PatKey = PatKey
        If TypeOf MessDate Is Date Then
            r.MessDate = CDate(MessDate)
        Else
            Dim d As Date
            If Not Date.TryParseExact(CStr(MessDate), "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                If Not Date.TryParse(CStr(MessDate), d) Then d = Date.MinValue
            End If
            r.MessDate = d
        End If
        r.Eye = Eye
        r.MetaGes = MetaGes
        r.MetaD = MetaD
        r.MetaE = MetaE
        r.MetaA = MetaA
        r.Scotom = Scotom
        r.ScotomEps = ScotomEps
        r.ScotomA = ScotomA
        r.Spacing = Spacing
        r.PatName = PatName
        r.PatVorname = PatVorname
        r.FileName = FileName
        r.Remark = Remark
        Return r
    End Function

    ''' <summary>
    ''' Enters one record per eye (1 left, 2 right) for an exam, from the patient values
    ''' (slot 0 left result, 1 right result, 2 patient name, 4 remark). Records of the same file and
    ''' eye are replaced.
    ''' </summary>
    Public Sub createTVDBrec(ByVal PatValues As String, ByVal FiNa As String)
        Try
            Dim strA() As String = Split(PatValues, MyDeli)
            If UBound(strA) < 2 Then Exit Sub
            Dim nm As StammPatDataStrk = splitName(strA(2), True)
            Dim relName As String = Replace(FiNa, MyDocFolder, "", , , CompareMethod.Text)
            Dim dat As Date = Now
            If FileEx(FiNa, False) Then dat = File.GetLastWriteTime(FiNa)
            Dim rem_ As String = ""
            If UBound(strA) >= 4 Then rem_ = strA(4)
            For eye As Int16 = 1 To 2
                Dim s As String = strA(eye - 1)
                Dim rec As TreeViewRecord = initTViewData(nm.KdNr, dat, eye, GetMessWert(s, 0), GetMessWert(s, 1), GetMessWert(s, 2),
                                                         GetMessWert(s, 3), GetMessWert(s, 4), 0, 0, AmslerDegree,
                                                         nm.NachName, nm.Vorname, relName, rem_)
                Dim idx As Integer = -1
                For i As Integer = 0 To Math.Min(TViewLastrec, UBound(TView) + 1) - 1
                    If TView(i).FileName = relName And TView(i).Eye = eye Then idx = i : Exit For
                Next
                If idx < 0 Then
                    If TViewLastrec > UBound(TView) Then ReDim Preserve TView(TViewLastrec + 10)
                    idx = TViewLastrec
                    TViewLastrec += 1
                End If
                TView(idx) = rec
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.createTVDBrec: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the record database PatDBFile (AES with aesKey) into TView; TViewLastrec is the count.
    ''' Without a readable file TView keeps its contents.
    ''' </summary>
    Public Function GetTViewData(Optional pb As ToolStripProgressBar = Nothing, Optional lbl As ToolStripStatusLabel = Nothing) As Boolean
        Try
            If Not FileEx(PatDBFile, False) Then Return False
            Dim txt As String = clsCrypto.DecryptStringFromBytes_Aes(GetFileBinary(PatDBFile), aesKey, 256)
            Dim lines() As String = Split(txt, vbLf)
            If lines(0) <> "TVDB1" Then Return False
            Dim recs(Math.Max(UBound(lines) - 1, 0)) As TreeViewRecord
            Dim n As Integer = 0
            If lbl IsNot Nothing Then lbl.Text = "Get patient data ..."
            If pb IsNot Nothing Then
                pb.Minimum = 0
                pb.Maximum = UBound(lines)
            End If
            For i As Integer = 1 To UBound(lines)
                If pb IsNot Nothing Then pb.Value = i
                If lines(i).Length = 0 Then Continue For
                Dim f() As String = Split(lines(i), vbTab)
                Dim v(7) As Double
                For k As Integer = 0 To 7
                    v(k) = Double.Parse(f(3 + k), CultureInfo.InvariantCulture)
                Next
                recs(n) = initTViewData(unb64(f(0)), New Date(CLng(f(1))), CShort(f(2)), v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7),
                                        unb64(f(11)), unb64(f(12)), unb64(f(13)), unb64(f(14)))
                n += 1
            Next
            ReDim Preserve recs(Math.Max(n - 1, 0))
            TView = recs
            TViewLastrec = n
            If pb IsNot Nothing Then pb.Value = pb.Minimum
            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetTViewData: " & ex.Message, logmode, ex.HResult, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the records of TView that name a file to PatDBFile (AES with aesKey).
    ''' </summary>
    Public Function PutTViewData(Optional pb As ToolStripProgressBar = Nothing, Optional lbl As ToolStripStatusLabel = Nothing) As Boolean
        Try
            Dim sb As New System.Text.StringBuilder("TVDB1" & vbLf)
            If lbl IsNot Nothing Then lbl.Text = "Save patient data ..."
            If pb IsNot Nothing Then
                pb.Minimum = 0
                pb.Maximum = UBound(TView) + 1
            End If
            For i As Integer = 0 To UBound(TView)
                If pb IsNot Nothing Then pb.Value = i
                Dim r As TreeViewRecord = TView(i)
                If String.IsNullOrEmpty(r.FileName) Then Continue For
                sb.Append(b64(r.PatKey)).Append(vbTab).Append(r.MessDate.Ticks).Append(vbTab).Append(r.Eye)
                For Each d As Double In {r.MetaGes, r.MetaD, r.MetaE, r.MetaA, r.Scotom, r.ScotomEps, r.ScotomA, r.Spacing}
                    sb.Append(vbTab).Append(d.ToString("R", CultureInfo.InvariantCulture))
                Next
                sb.Append(vbTab).Append(b64(r.PatName)).Append(vbTab).Append(b64(r.PatVorname))
                sb.Append(vbTab).Append(b64(r.FileName)).Append(vbTab).Append(b64(r.Remark)).Append(vbLf)
            Next
            If pb IsNot Nothing Then pb.Value = pb.Minimum
            Return PutFileBinary(PatDBFile, clsCrypto.EncryptStringToBytes_Aes(sb.ToString, aesKey, 256), True)
        Catch ex As Exception
            WriteLog("ModLANLETRA.PutTViewData: " & ex.Message, logmode, ex.HResult, 0, True)
            Return False
        End Try
    End Function

#End Region

#Region "archive"

    ''' <summary>
    ''' Writes the listed files (empty entries are skipped) into a zip archive, named relative to
    ''' the folder they share. overwrite replaces an existing archive.
    ''' </summary>
    Public Function addFilesToArchiv(ByVal ZipFiNa As String, ByVal Files() As String, Optional pb As ToolStripProgressBar = Nothing,
                                     Optional overwrite As Boolean = True) As Boolean
        Try
            Dim lst As New List(Of String)
            For Each f As String In Files
                ' The program writes paths with "\"; they are turned into this system's form.
                If Not String.IsNullOrEmpty(f) AndAlso FileEx(f, False) Then lst.Add(Path.GetFullPath(f.Replace("\"c, Path.DirectorySeparatorChar)))
            Next
            If lst.Count = 0 Then Return False
            Dim basis As String = Path.GetDirectoryName(lst(0))
            For Each f As String In lst
                While Not f.StartsWith(basis & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
                    basis = Path.GetDirectoryName(basis)
                End While
            Next
            If overwrite Then Kill_(ZipFiNa, 3, True)
            ZipFiNa = ZipFiNa.Replace("\"c, Path.DirectorySeparatorChar)
            If pb IsNot Nothing Then
                pb.Visible = True
                pb.Minimum = 0
                pb.Maximum = lst.Count
            End If
            Using za As ZipArchive = ZipFile.Open(ZipFiNa, If(File.Exists(ZipFiNa), ZipArchiveMode.Update, ZipArchiveMode.Create))
                For i As Integer = 0 To lst.Count - 1
                    Dim entryName As String = lst(i).Substring(basis.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c)
                    If za.Mode = ZipArchiveMode.Update Then
                        Dim old As ZipArchiveEntry = za.GetEntry(entryName)
                        If old IsNot Nothing Then old.Delete()
                    End If
                    za.CreateEntryFromFile(lst(i), entryName)
                    If pb IsNot Nothing Then pb.Value = i + 1
                    Application.DoEvents()
                Next
            End Using
            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.addFilesToArchiv: " & ZipFiNa & vbNewLine & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Extracts a zip archive into toFolder, keeping its sub folders; overwrite replaces existing
    ''' files, otherwise they are kept.
    ''' </summary>
    Public Function getFilesFromArchiv(ByVal ZipFiNa As String, ByVal toFolder As String, Optional pb As ToolStripProgressBar = Nothing,
                                       Optional frm As Form = Nothing, Optional overwrite As Boolean = True) As Boolean
        Try
            toFolder = toFolder.Replace("\"c, Path.DirectorySeparatorChar)
            Using za As ZipArchive = ZipFile.OpenRead(ZipFiNa.Replace("\"c, Path.DirectorySeparatorChar))
                If pb IsNot Nothing Then
                    pb.Visible = True
                    pb.Minimum = 0
                    pb.Maximum = za.Entries.Count
                End If
                Dim i As Integer = 0
                For Each en As ZipArchiveEntry In za.Entries
                    i += 1
                    If en.Name.Length > 0 Then
                        Dim target As String = Path.Combine(toFolder, en.FullName.Replace("/"c, Path.DirectorySeparatorChar))
                        Directory.CreateDirectory(Path.GetDirectoryName(target))
                        If overwrite Or Not File.Exists(target) Then en.ExtractToFile(target, True)
                    End If
                    If pb IsNot Nothing Then pb.Value = i
                    Application.DoEvents()
                Next
            End Using
            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.getFilesFromArchiv: " & ZipFiNa & vbNewLine & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, 0, True)
            Return False
        End Try
    End Function

#End Region

End Module
