' Adds examination files to the patient TreeView and keeps its nodes current: one top-level node
' per patient, found by its KdNr tag or its text, a date child per file, and grandchildren holding
' the value lines. Add2Treeview builds the nodes from MyDeli-delimited remarks,
' Add2TreeviewMacufix from CRLF lines and the patient chosen in cmbPatient, and AddInfo2Treeview
' rewrites an existing patient's value lines from currentPatValues and stores them in Treeini.
' Both add methods first call findTagInTreeview, and the file is skipped when a node tag already
' contains its name. add2Patienten keeps the persisted patient name list and the form's combo
' boxes in step.
Imports System.IO
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Xaml
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports System.Security

Partial Module ModLANLETRA

    ''' <summary>
    ''' Refreshes the nodes of the patient named in NameVorname for file FiNa. When the patient has
    ''' no top-level node, or no date child matching the file's write time, it falls back to
    ''' Add2Treeview.
    ''' </summary>
    Public Sub AddInfo2Treeview(ByRef frm As Form1, ByRef TV As TreeView, FiNa As String, NameVorname As String)
        ' Any error is logged and Resume Next continues with the statement after the one that
        ' failed, so the method always reaches EndUpdate and resets TreeviewLoadActive and the
        ' cursor.
        On Error GoTo pnd
        ScreenMousePointer(frm, MousePointer.hourglass)
        TreeviewLoadActive = True

        Dim i1 As Integer
        Dim i2 As Integer
        Dim Datum As String
        Dim datStr As String
        Dim tmp() As String
        Dim FndNode As TreeNode = Nothing
        Dim wv As Integer = 0
        Dim fnd As Boolean = False
        Dim SelNodePath As String = ""
        Dim r As Integer
        Dim cPVals As String
        i2 = 0
        Datum = Now.Date
        Dim NmVn As StammPatDataStrk = splitName(NameVorname, True)
        Dim abProcess As Boolean = False
        If frm.TreeView1.SelectedNode IsNot Nothing Then
            SelNodePath = frm.TreeView1.SelectedNode.FullPath
        End If
        ' BeginUpdate and EndUpdate act on frm.TreeView1 even when TV is a different tree.
        frm.TreeView1.BeginUpdate()
        ' Linear scan of the top-level nodes only. The loop ends with FndNode holding the first
        ' node whose tag equals the KdNr from splitName, or Nothing.
        While i2 <= TV.Nodes.Count - 1 And Not fnd
            If TV.Nodes(i2).Tag.ToString = NmVn.KdNr Then
                fnd = True
                FndNode = TV.Nodes(i2)
            Else
                i2 += 1
            End If
        End While

        If Not IsNothing(FndNode) Then
            If UseKdNrInTree Then
                FndNode.Text = NmVn.KdNr
            End If
            i1 = 0
            ' Looks for a date child whose tag equals the file name. On a match its text is reset
            ' to the file's current write time, which lets the write-time search below find it.
            While i1 < FndNode.Nodes.Count
                If FndNode.Nodes(i1) IsNot Nothing Then
                    If FndNode.Nodes(i1).Tag IsNot Nothing Then
                        If GetFileName(FiNa, True, "\", False, 0) = FndNode.Nodes(i1).Tag.ToString Then Exit While
                    End If
                    i1 += 1
                End If
            End While
            If i1 < FndNode.Nodes.Count Then
                Dim ft = FndNode.Nodes(i1)
                ft.Text = CDate(File.GetLastWriteTime(FiNa)).ToString
                SelNodePath = ""
            End If
            ' suchen ob File schon im Treeview eingetragen
            i1 = FndNode.Nodes.Count
            ' A second search by displayed timestamp. When no child carries that text, i1 ends
            ' equal to Nodes.Count, and the code below treats that as "not in the tree".
            For i1 = 0 To FndNode.Nodes.Count - 1
                If FndNode.Nodes(i1).Text = CDate(File.GetLastWriteTime(FiNa)).ToString Then Exit For
            Next
            If i1 < FndNode.Nodes.Count Then
                ' Stores the path relative to MyDocFolder as the tag, using a case-sensitive
                ' replace.
                FndNode.Nodes(i1).Tag = Replace(FiNa, MyDocFolder, "", , , CompareMethod.Binary)
                FndNode.Nodes(i1).ToolTipText = GetFileName(FiNa, False, "\", False, 0)
            End If
            fnd = False
            datStr = ""
            wv = 0
            ' Seeds the current values slot when it is empty: slot 1 gets the %INIT% marker when
            ' LA is checked, otherwise slot 0 gets zeroed defaults.
            If frm.LA.Checked Then
                If getCurrentPatValues(1) = "" Then
                    chgCurrentPatValues(1, "%INIT%", False)
                End If
            Else
                If getCurrentPatValues(0) = "" Then
                    ' Zero values are written with deciDelim so that they follow the same decimal
                    ' format as real values.
                    chgCurrentPatValues(0, St(26) & DelimDP & St(wWidAdd) & " 0" & deciDelim & "000" & dDelim _
        & St(210) & DelimDP & "0" & deciDelim & "00" & dDelim _
        & St(211) & DelimDP & "0" & deciDelim & "00" & dDelim _
        & St(212) & DelimDP & "0" & deciDelim & "00" & dDelim _
        & St(121) & " 0" & deciDelim & "000", False)
                End If
            End If
            ' cPVals is split on MyDeli. Index 1 becomes the St(46) line, index 0 the St(47) line
            ' and index 2 the name stored in the Names section.
            cPVals = currentPatValues
            If Len(cPVals) > 0 Then
                tmp = Split(cPVals, MyDeli)
                ' The file has no date child under this patient yet, so Add2Treeview creates the
                ' child with its own value lines.
                If i1 >= FndNode.Nodes.Count Then
                    Add2Treeview(frm, TV, currentPatValues, FiNa)
                End If
                ' The lines are rewritten in place only when the values lack the St(39) marker and
                ' a date child was found.
                If InStr(cPVals, St(39), CompareMethod.Text) = 0 And i1 < FndNode.Nodes.Count Then
                    abProcess = False
                    fnd = True
                    ' Each Replace with start 1 and count 1 changes only the first CRLF. The
                    ' second call therefore hits what was originally the second one. For x⏎y⏎z⏎w
                    ' the result is St(46) and dDelim, then "x St(46) St(wWidAdd) y St(121) z",
                    ' with the remaining break turned into " / " below.
                    tmp(1) = Replace(tmp(1), St(21), St(46) & ":", , , CompareMethod.Text)
                    tmp(1) = Replace(tmp(1), vbCrLf, " " & St(46) & " " & St(wWidAdd), 1, 1)
                    tmp(1) = Replace(tmp(1), vbCrLf, " " & St(121), 1, 1)
                    tmp(1) = St(46) & dDelim & tmp(1)
                    ' Every grandchild containing St(46) is overwritten, and abProcess records
                    ' that one existed. fnd is cleared, so in that case no re-sort happens at the
                    ' end.
                    For i2 = 0 To FndNode.Nodes(i1).Nodes.Count - 1
                        If InStr(FndNode.Nodes(i1).Nodes(i2).Text, St(46)) > 0 Then
                            abProcess = True
                            FndNode.Nodes(i1).Nodes(i2).Text = Replace(tmp(1), vbCrLf, " / ")
                            fnd = False
                        End If
                    Next
                    ' With no existing St(46) line the text is added as a new grandchild instead.
                    If Not abProcess Then
                        FndNode.Nodes(i1).Nodes.Add(Replace(tmp(1), vbCrLf, " / "))
                    End If

                    abProcess = False
                    ' Same transformation for the other value line, using St(20) and St(47) in
                    ' place of St(21) and St(46).
                    tmp(0) = Replace(tmp(0), St(20), St(47) & ":", , , CompareMethod.Text)
                    tmp(0) = Replace(tmp(0), vbCrLf, " " & St(47) & " " & St(wWidAdd), 1, 1)
                    tmp(0) = Replace(tmp(0), vbCrLf, " " & St(121), 1, 1)
                    tmp(0) = St(47) & dDelim & tmp(0)
                    For i2 = 0 To FndNode.Nodes(i1).Nodes.Count - 1
                        If InStr(FndNode.Nodes(i1).Nodes(i2).Text, St(47)) > 0 Then
                            abProcess = True
                            FndNode.Nodes(i1).Nodes(i2).Text = Replace(tmp(0), vbCrLf, " / ")
                            fnd = False
                        End If
                    Next
                    If Not abProcess Then
                        FndNode.Nodes(i1).Nodes.Add(Replace(tmp(0), vbCrLf, " / "))
                    End If
                    ' Three INI sections are keyed by the file name. The values are written with
                    ' aesKey as text key, while the name and the write timestamp use an empty key.
                    WriteToIniFile(Treeini, "Values", GetFileName(FiNa, True, "\", False, 0), cPVals, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
                    WriteToIniFile(Treeini, "Names", GetFileName(FiNa, True, "\", False, 0), tmp(2), 3, False, "", 0)
                    WriteToIniFile(Treeini, "TimeStamp", GetFileName(FiNa, True, "\", False, 0), CDate(File.GetLastWriteTime(FiNa)), 3, False, "", 0)
                    SelNodePath = FndNode.Nodes(i1).FullPath
                    If frm.RA.Checked Then SelNodePath = FndNode.Nodes(i1).Nodes(0).FullPath Else SelNodePath = FndNode.Nodes(i1).Nodes(1).FullPath
                End If
            End If
        Else
            ' Patient not in the tree: the whole subtree comes from Add2Treeview, and fnd forces
            ' the re-sort below.
            Add2Treeview(frm, TV, currentPatValues, FiNa)
            fnd = True
        End If
        ' Re-sorts the whole tree and flags it as changed. This happens for a new patient, or when
        ' neither value line existed before.
        If fnd Then
            SortNodes(TV.Nodes, True, True, 2, frm.ToolStripProgressBar1, True)
            TreeviewHasChanged = True
        End If
        wv = 0
        r = 0
        abProcess = False
        frm.TreeView1.EndUpdate()
        TreeviewLoadActive = False
        ScreenMousePointer(frm, MousePointer.normal)
        Exit Sub
pnd:
        ' Logged with the error number, then execution resumes after the failing statement.
        WriteLog("ModLANLETRA.AddInfo2Treeview: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub


    ''' <summary>
    ''' Appends the name to the Patienten array only if no exact, case-sensitive match is already in
    ''' it.
    ''' </summary>
    Public Sub add2Patienten(ByRef frm As Form1, was As String)
        Dim vIdx As Integer = 0

        ' A Nothing array is first created with a single element.
        If Patienten Is Nothing Then
            ReDim Preserve Patienten(0)
            Patienten(0) = was
        ElseIf Not Patienten Is Nothing _
        AndAlso Array.IndexOf(Patienten, was) = -1 Then
            ' Grows the array by one and writes the name into the new last slot.
            ReDim Preserve Patienten(UBound(Patienten) + 1)
            Patienten(UBound(Patienten)) = was
        End If
        ' The whole list is rewritten to PatNamesFile with aesKey even when the name was a
        ' duplicate, and both combo boxes are then refilled.
        PutTextFileFromArray(PatNamesFile, Patienten, False, 0, False, vbCrLf, clsCrypto.Byte2Txt(aesKey))
        frm.fillcmbPatient("")
        frm.fillcmbSuchtext("")
    End Sub


    ''' <summary>
    ''' Returns False for empty input or for a file whose name is already a tag in the tree.
    ''' Otherwise it returns True, including when the Catch block logged an exception.
    ''' </summary>
    Public Function Add2TreeviewMacufix(ByRef frm As Form1, FiNa As String, TreeViewString As String, Optional immedSort As Boolean = False) As Boolean
        If TreeViewString.Length = 0 Then Return False
        Dim MustUnlock As Boolean = True
        ScreenMousePointer(frm, MousePointer.hourglass)
        ' Only the outermost caller locks the tree. A nested call finds UpdateTreeviewActive set
        ' and leaves the unlock to its caller through MustUnlock.
        If Not UpdateTreeviewActive Then
            lockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
            UpdateTreeviewActive = True
        Else
            MustUnlock = False
        End If
        Add2TreeviewMacufix = True
        Dim strA() As String
        strA = Split(TreeViewString, vbCrLf)
        Dim NmVn As ModLANLETRA.StammPatDataStrk = splitName(frm.cmbPatient.Text, True)
        Dim i As Integer = 0
        Dim FndKdNr As Boolean = False
        Dim FndNode As TreeNode = Nothing
        Dim chnode As TreeNode = Nothing
        Dim curName As String = frm.cmbPatient.Text
        Dim newDat As Date
        newDat = File.GetLastWriteTime(FiNa)

        Dim prefCol As Integer = 0

        Try
            ' The early Return still passes through Finally, so the lock taken above is released.
            If findTagInTreeview(frm, frm.TreeView1, GetFileName(FiNa, True, "\", False, 0), 9) Then
                ScreenMousePointer(frm, MousePointer.normal)
                Return False
            End If
            ' suchen ob Name im Treeview schon   
            For i = 0 To frm.TreeView1.Nodes.Count - 1
                ' findTagInTreeview has already filled empty top-level tags with their text when
                ' the form is visible. The fallback to "" covers the case where it skipped the
                ' search.
                If IsNothing(frm.TreeView1.Nodes(i).Tag) Then frm.TreeView1.Nodes(i).Tag = ""
                If frm.TreeView1.Nodes(i).Tag.ToString = NmVn.KdNr _
                Or frm.TreeView1.Nodes(i).Text = curName Then
                    FndKdNr = True
                    FndNode = frm.TreeView1.Nodes(i)
                    If FndNode.ToolTipText.ToString = "" Then FndNode.ToolTipText = St(250) & DelimDP & NmVn.KdNr
                    Exit For
                End If
            Next
            ' The new patient node is tagged with the KdNr and gets a tooltip of St(250) followed
            ' by the KdNr.
            If Not FndKdNr Then
                FndNode = New TreeNode(curName, 0, 0)
                FndNode.Tag = NmVn.KdNr
                FndNode.ToolTipText = St(250) & DelimDP & NmVn.KdNr
                frm.TreeView1.Nodes.Add(FndNode)
                TreeviewHasChanged = True
                frm.TreeView1.SelectedNode = FndNode
            End If
            FndKdNr = False
            chnode = Nothing
            ' Matches an existing date child by the calendar day of the write time. Each match's
            ' text becomes the full timestamp, and the last match becomes chnode.
            For i = 0 To FndNode.Nodes.Count - 1
                Dim sDat As String = newDat.Date
                If InStr(FndNode.Nodes(i).Text, sDat) > 0 Then
                    FndNode.Nodes(i).Text = newDat
                    chnode = FndNode.Nodes(i)
                    FndKdNr = True
                End If
            Next
            ' With no child for that day, a new date child is added in column 0.
            If Not FndKdNr Then
                chnode = AddTreeviewChild(FndNode, CStr(newDat), prefCol, "", "")
            End If
            If Not chnode Is Nothing Then frm.TreeView1.SelectedNode = chnode

            ' Only the first line of TreeViewString is added. It becomes a child tagged with the
            ' file name, and only when it contains the St(419) or the St(420) marker.
            If InStr(strA(0), St(419), CompareMethod.Text) > 0 Then
                AddTreeviewChild(chnode, strA(0), 0, GetFileName(FiNa, True, "\", False, 0), GetFileName(FiNa, False, "\", False, 0))
            ElseIf InStr(strA(0), St(420), CompareMethod.Text) > 0 Then
                AddTreeviewChild(chnode, strA(0), 0, GetFileName(FiNa, True, "\", False, 0), GetFileName(FiNa, False, "\", False, 0))
            End If
            If immedSort Then SortNodes(chnode.Nodes, False, True, 2, frm.ToolStripProgressBar1, False)
            chnode.ExpandAll()
            ' Selects the St(419) line when RA is checked and the St(420) line when LA is checked.
            ' With both checked, the later match in the loop wins.
            For i = 0 To chnode.Nodes.Count - 1
                If chnode.Nodes(i) IsNot Nothing Then
                    If frm.RA.Checked And InStr(chnode.Nodes(i).Text, St(419), CompareMethod.Text) > 0 Then frm.TreeView1.SelectedNode = chnode.Nodes(i)
                    If frm.LA.Checked And InStr(chnode.Nodes(i).Text, St(420), CompareMethod.Text) > 0 Then frm.TreeView1.SelectedNode = chnode.Nodes(i)
                End If
            Next
            TreeviewHasChanged = True
        Catch ex As Exception
            WriteLog("ModLANLETRA.Add2TreeviewMacufix: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        Finally
            ' Reached on success, on the early Return and after an exception.
            If MustUnlock Then
                UpdateTreeviewActive = False
                unlockNetTreeview(frm.TreeView1, frm.ImageList1, 20)
            End If
        End Try
        ScreenMousePointer(frm, MousePointer.normal)
    End Function 'Add2TreeviewMacufix

    ''' <summary>
    ''' Builds a patient node, a date child and value lines from GetRemarks for a file with
    ''' extension stdFileExt. It returns True only when the record is flagged St(42), ShowAllFiles
    ''' is off and CheckForUnreadableFiles is on, so the caller can handle that file separately.
    ''' </summary>
    Public Function Add2Treeview(ByRef frm As Form1, ByRef tv As TreeView,
                                 GetRemarks As String, FiNa As String,
                                 Optional CheckForUnreadableFiles As Boolean = True,
                                 Optional immedSort As Boolean = False) As Boolean

        If GetExt(FiNa, True) <> stdFileExt Then Return False
        ScreenMousePointer(frm, MousePointer.hourglass)

        Dim i As Integer = 0
        Dim FndKdNr As Boolean = False
        Dim prefCol As Integer
        Dim FndNode As TreeNode = Nothing
        Dim chnode As TreeNode = Nothing
        Dim col As Integer = 1
        Dim ExamDateStr As String = ""
        Dim strA() As String = Nothing
        Dim NewVorname As String = ""
        Dim newDat As Date
        Dim GetFile As Boolean = False
        Dim strEntr As String = ""
        Dim nmDe As StammPatDataStrk = initStammPatData()

        On Error GoTo pnd
        WriteLog("Do ModLANLETRA.Add2Treeview", 1100, 0, 0, True)
        ' The returns before BeginUpdate leave the update state unchanged.
        If findTagInTreeview(frm, tv, GetFileName(FiNa, True, "\", False, 0), 9) Then
            LastLoadFiNa = ""
            ScreenMousePointer(frm, MousePointer.normal)
            Return False
        End If

        frm.TreeView1.BeginUpdate()
        If Len(GetRemarks) > 0 Then
            strA = Split(GetRemarks, MyDeli)

            ' Lets the UI process messages between files, except during a bulk tree update.
            If Not TreeviewIsUpdating Then Application.DoEvents()
            newDat = File.GetLastWriteTime(FiNa)
            If InStr(GetFileName(FiNa, False, "\", False, 0), "_") > 0 Then
                ExamDateStr = GetPartStr(GetFileName(FiNa, False, "\", False, 0), "_", stdFileExt, True, False, False, False, 1, False, False, False)
                If InStr(ExamDateStr, "_") > 0 Then ExamDateStr = Span(ExamDateStr, "_", CompareMethod.Binary, 0, False, True, 1)
                If InStr(ExamDateStr, " ") > 0 Then ExamDateStr = Span(ExamDateStr, " ", CompareMethod.Binary, 0, False, True, 1)
                If CDate(Left_(newDat, VERTRES)) <> CDate(ExamDateStr) Then
                    If IsDate(ExamDateStr) Then
                    End If
                End If
            End If

            ' When MaskPatName is set the label is masked. The text match below compares against
            ' the unmasked strA(2), so masked nodes are found again only through their tag.
            If MaskPatName Then
                NewVorname = MaskAText(strA(2), 2, -1, "*")
            Else
                NewVorname = strA(2)
            End If
            ' Records flagged St(42) are shown only when ShowAllFiles is set.
            If strA(0) <> St(42) Or ShowAllFiles Then
                ' At least three fields are needed, because strA(2) holds the name.
                If UBound(strA) > 1 Then
                    FndKdNr = False
                    nmDe = splitName(CStr(strA(2)), True)
                    ' The tree is keyed by the KdNr from the master data for this surname and
                    ' first name. The label can still come from splitName's KdNr when
                    ' UseKdNrInTree is set.
                    Dim NmVn As String = getMasterDataKdNr(nmDe.NachName, nmDe.Vorname, True)
                    If UseKdNrInTree Then NewVorname = nmDe.KdNr
                    ' suchen ob Name im Treeview schon   
                    For i = 0 To tv.Nodes.Count - 1
                        If IsNothing(tv.Nodes(i).Tag) Then tv.Nodes(i).Tag = ""
                        If tv.Nodes(i).Tag.ToString = NmVn _
                        Or tv.Nodes(i).Text = CStr(strA(2)) Then
                            FndKdNr = True
                            FndNode = tv.Nodes(i)
                            If FndNode.ToolTipText.ToString = "" Then
                                FndNode.ToolTipText = St(250) & DelimDP & NmVn
                                Exit For
                            Else
                                Exit For
                            End If
                        End If
                    Next
                    ' prefCol is 1 when the St(46) field is empty or somethingWrongwithMess is
                    ' set, otherwise 0. It is passed to AddTreeviewChild for the date child.
                    If Len(strA(1)) = 0 Or somethingWrongwithMess Then prefCol = 1 Else prefCol = 0
                    If Not FndKdNr Then
                        FndNode = New TreeNode(NewVorname, 0, 0)
                        FndNode.Tag = NmVn
                        FndNode.ToolTipText = St(250) & DelimDP & NmVn
                        tv.Nodes.Add(FndNode)
                        TreeviewHasChanged = True
                    End If

                    ' Every call adds a new date child tagged with the path relative to
                    ' MyDocFolder (compared with "/" on both sides: GetSubFiles gives Mono's paths).
                    chnode = AddTreeviewChild(FndNode, CStr(newDat), prefCol, Replace(FiNa.Replace("\", "/"), MyDocFolder.Replace("\", "/"), "", , , CompareMethod.Binary), "")
                    ' Every date child is selected as it is added, and a value line may replace
                    ' that selection below.
                    If Not chnode Is Nothing Then tv.SelectedNode = chnode
                    If UBound(strA) > 2 Then chnode.ToolTipText = GetFileName(FiNa, False, "\", False, 0)
                    ' Adds the remarks from the first "Password", matched case-insensitively, up
                    ' to the end as an extra child.
                    If InStr(GetRemarks, "Password", CompareMethod.Text) > 0 Then AddTreeviewChild(chnode, Mid(GetRemarks, InStr(GetRemarks, "Password", CompareMethod.Text)), 0, "", "")
                    ' VariantType.Empty is 0, so the test means "InStr found neither St(39) nor
                    ' St(42)". Only then are the two labelled value lines built, with the same
                    ' CRLF replacements as AddInfo2Treeview.
                    If InStr(GetRemarks, St(39), CompareMethod.Text) = VariantType.Empty And InStr(GetRemarks, St(42), CompareMethod.Text) = VariantType.Empty Then
                        strA(1) = Replace(strA(1), St(21), St(46) & ":", , , CompareMethod.Text)
                        strA(1) = Replace(strA(1), vbCrLf, " " & St(46) & " " & St(wWidAdd), 1, 1)
                        strA(1) = Replace(strA(1), vbCrLf, " " & St(121), 1, 1)
                        strA(1) = St(46) & dDelim & strA(1)
                        AddTreeviewChild(chnode, Replace(strA(1), vbCrLf, " / "), 0, "", "")
                        strA(0) = Replace(strA(0), St(20), St(47) & ":", , , CompareMethod.Text)
                        strA(0) = Replace(strA(0), vbCrLf, " " & St(47) & " " & St(wWidAdd), 1, 1)
                        strA(0) = Replace(strA(0), vbCrLf, " " & St(121), 1, 1)
                        strA(0) = St(47) & dDelim & strA(0)
                        AddTreeviewChild(chnode, Replace(strA(0), vbCrLf, " / "), 0, "", "")
                    Else
                        ' For marked records the raw first field and the fifth field, prefixed
                        ' with "-", are added instead.
                        AddTreeviewChild(chnode, Replace(strA(0), vbCrLf, " / "), 0, "", "")
                        AddTreeviewChild(chnode, Replace("-" & strA(4), vbCrLf, " / "), 0, "", "")
                    End If
                    ' Sorting is optional here, so callers that add many files can sort once at
                    ' the end.
                    If immedSort Then SortNodes(chnode.Nodes, True, True, 2, frm.ToolStripProgressBar1, True)
                    chnode.ExpandAll()
                    For i = 0 To chnode.Nodes.Count - 1
                        If chnode.Nodes(i) IsNot Nothing Then
                            If frm.RA.Checked And InStr(chnode.Nodes(i).Text, St(46), CompareMethod.Text) > 0 Then frm.TreeView1.SelectedNode = chnode.Nodes(i)
                            If frm.LA.Checked And InStr(chnode.Nodes(i).Text, St(47), CompareMethod.Text) > 0 Then frm.TreeView1.SelectedNode = chnode.Nodes(i)
                        End If
                    Next
                End If
            Else
                If CheckForUnreadableFiles Then GetFile = True
            End If
        End If

        frm.TreeView1.EndUpdate()
        WriteLog("Done ModLANLETRA.Add2Treeview", 1100, 0, 0, True)
        ScreenMousePointer(frm, MousePointer.normal)
        ' GetFile stays False on every path except the St(42) branch.
        Return GetFile
        Exit Function
' Errors are logged and skipped with Resume Next.
pnd:
        WriteLog("ModLANLETRA.Add2Treeview: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function

    ''' <summary>
    ''' Searches top-level tags case-insensitively for SuchTagTxt as a substring, so a tag that
    ''' merely contains the text also counts. Children are searched through findTagInTreeviewChild.
    ''' </summary>
    Public Function findTagInTreeview(ByRef frm As Form1, ByRef tv As TreeView, SuchTagTxt As String, Optional suchlevel As Integer = 9) As Boolean
        On Error GoTo pnd
        WriteLog("Do ModLANLETRA.findTagInTreeview SuchTagTxt: " & SuchTagTxt, 1100, 0, 0, True)
        Dim i As Integer
        findTagInTreeview = False
        Dim FndPos As Integer = 0
        Dim level As Integer = 0
        Dim tv_dirPos As TreeNode
        ' The current selection is kept so that it can be restored when nothing is found.
        tv_dirPos = tv.SelectedNode
        ' The tree is collapsed before searching unless ShowTreeviewPerm is set and tidyTreeView
        ' is not.
        If Not ShowTreeviewPerm Or tidyTreeView Then tv.CollapseAll()
        ' With the form hidden no search runs and False is returned, so callers go on to add the
        ' file.
        If frm.Visible Then
            ' level is never changed here and stays 0. A negative suchlevel therefore skips the
            ' loop, and a suchlevel of 0 skips the child search.
            While i <= tv.Nodes.Count - 1 _
                And FndPos = 0 And level <= suchlevel
                ' An empty tag is replaced by the node's text, which then takes part in the match.
                If IsNothing(tv.Nodes(i).Tag) Then tv.Nodes(i).Tag = tv.Nodes(i).Text
                FndPos = InStr(1, tv.Nodes(i).Tag.ToString, SuchTagTxt, CompareMethod.Text)
                If FndPos = 0 And tv.Nodes(i).Nodes.Count > 0 And level < suchlevel Then
                    findTagInTreeview = findTagInTreeviewChild(tv.Nodes(i), SuchTagTxt, 0, suchlevel)
                End If
                ' i is advanced before the loop ends, so the matching top-level node sits at i -
                ' 1.
                i += 1
                If findTagInTreeview Then FndPos = 1
            End While
            ' ermittelt den Knoten
            If FndPos > 0 Then
                ' Selects the top-level node at i - 1, which is also the case when the match was
                ' found in one of its children.
                tv.SelectedNode = tv.Nodes(i - 1)
                tv.SelectedNode.ExpandAll()
                tv.Refresh()
                findTagInTreeview = True
            Else
                ' With no previous selection, ExpandAll throws and the handler returns False.
                tv.SelectedNode = tv_dirPos
                tv.SelectedNode.ExpandAll()
                tv.Refresh()
                findTagInTreeview = False
            End If
        End If
        WriteLog("Done ModLANLETRA.findTagInTreeview return: " & cvtNothingStr(CStr(findTagInTreeview)), 700, 0, 0, True)
        Exit Function
' Any error makes the result False without logging.
pnd:
        Return False

    End Function

End Module
