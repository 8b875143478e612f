' Handles Form1's main patient tree: it paints the nodes itself, filters keys, reacts to mouse
' clicks and runs the expand, collapse and analysis menu commands. Painting switches between a
' search view, which hides top-level nodes that do not match the search boxes, and a normal view
' chosen by ShowTreeviewPerm. A mouse-up on an empty tree rebuilds it from the backup file. A left
' click with Ctrl copies a level-2 row into TreeView2. The analysis command collects a patient's
' level-2 rows into St(46) and St(47) lists and sorts them by date. It then fits a linear
' regression over days since the first exam and passes the results to a new Grafik window through
' GrafikInformation.
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports System.Management
Imports Microsoft.VisualBasic
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "LANLETRA"
    ''' <summary>
    ''' Draws every node by hand. The brushes are created on each call and released at Exit_, which
    ''' both the normal end and the early exit on dontTreeviewDraw pass through.
    ''' </summary>
    Private Sub TreeView1_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles TreeView1.DrawNode
        Dim bgColor As Color = Color.Blue
        Dim bghintergrundfarbe As New SolidBrush(bgColor)
        Dim bghintergrundfarben As New SolidBrush(TreeView1.BackColor)

        Dim nB As Rectangle = e.Bounds
        ' Widening factor for highlighted top-level rows: an 80-pixel bound becomes 120, and the
        ' Single product is rounded back into the Integer width.
        Dim Vg As Single = 1.5
        Dim vge As Boolean
        ' vge is True when the search box is empty or shows the St(115) entry. Only then can a
        ' top-level node also match through the patient box.
        vge = cmbSuchtext.Text.Length = 0 Or cmbSuchtext.Text = St(115)

        On Error GoTo Err_

        ' With dontTreeviewDraw set, nothing is painted, but the brushes are still released at
        ' Exit_.
        If dontTreeviewDraw = True Then GoTo Exit_

10:
        ' ShowTreeviewPerm selects the normal view at 250; otherwise the search view below
        ' applies.
        If ShowTreeviewPerm Then GoTo 250   '---selektivdarstellung, kann ausgeschaltet werden Ansicht-"Auswahl ist nicht ausgeblendet"

50:
        ' In the search view, a top-level node is painted only if its text equals the search box,
        ' or equals the patient box while vge holds. Other top-level nodes fall through both
        ' branches unpainted, which hides them.
        If e.Node.Level = 0 And (e.Node.Text = cmbSuchtext.Text Or (e.Node.Text = cmbPatient.Text And vge)) Then
            '---Darstellung im Suchmodus-Patienten
60:
            ' Text2 is matched case-insensitively anywhere in the node text. A selected matching
            ' node gets the widened blue bar with white bold text.
            If e.Node.IsSelected And InStr(e.Node.Text, Text2.Text, CompareMethod.Text) > 0 Then
70:
                '---der gesuchte Inhalt
                If e.Node.NodeFont IsNot mellanoFontBold Then e.Node.NodeFont = mellanoFontBold
80:
                nB.Width = nB.Width * Vg
90:
                e.Graphics.FillRectangle(bghintergrundfarbe, nB)
100:
                TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFontBold, nB, Color.White, bgColor)
            ElseIf InStr(e.Node.Text, Text2.Text, CompareMethod.Text) = 0 Then
110:
                ' A node whose text lacks Text2 is filled and written in the tree's back color, so
                ' its row stays blank.
                If e.Node.NodeFont IsNot mellanoFontBold Then e.Node.NodeFont = mellanoFontBold
120:
                nB.Width = nB.Width * Vg
130:
                e.Graphics.FillRectangle(bghintergrundfarben, nB)
140:
                TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFontBold, nB, TreeView1.BackColor, TreeView1.BackColor)
            Else
71:
                ' An unselected node that contains Text2 gets the same blue bar as the selected
                ' case.
                If e.Node.NodeFont IsNot mellanoFontBold Then e.Node.NodeFont = mellanoFontBold
81:
                nB.Width = nB.Width * Vg
91:
                e.Graphics.FillRectangle(bghintergrundfarbe, nB)
101:
                TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFontBold, nB, Color.White, bgColor)
            End If
150:
        ElseIf e.Node.Level > 0 Then
            '---Darstellung im Suchmodus-Notizen
160:
            ' Rows below the top level are always shown in the search view. A selected one gets a
            ' blue fill of its bounds before its text is drawn black on white over it.
            If e.Node.IsSelected Then
170:
                If e.Node.NodeFont IsNot mellanoFontBold Then e.Node.NodeFont = mellanoFontBold
180:
                nB.Width = nB.Width * 1
190:
                e.Graphics.FillRectangle(bghintergrundfarbe, nB)
200:
                TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFont, nB, Color.Black, Color.White)
205:
            Else
210:
                If e.Node.NodeFont IsNot mellanoFont Then e.Node.NodeFont = mellanoFont
220:
                nB.Width = nB.Width * 1
230:
                TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFont, nB, Color.Black, Color.White)
            End If
        End If
        GoTo Exit_
250:
        '---nicht Basissuchansicht
        If e.Node.IsSelected Then
260:
            ' In the normal view, a selected top-level node gets the widened blue bar and white
            ' bold text. A selected deeper node is drawn white on blue in the regular font,
            ' without the separate fill.
            If e.Node.Level = 0 Then
270:
                If e.Node.NodeFont IsNot mellanoFontBold Then e.Node.NodeFont = mellanoFontBold
280:
                nB.Width = nB.Width * Vg
290:
                e.Graphics.FillRectangle(bghintergrundfarbe, nB)
300:
                TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFontBold, nB, Color.White, bgColor)
            Else
310:
                If e.Node.NodeFont IsNot mellanoFont Then e.Node.NodeFont = mellanoFont
320:
                nB.Width = nB.Width * 1
330:
                TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFont, nB, Color.White, bgColor)
            End If
        Else
340:
            ' Unselected nodes use e.Bounds unchanged and are drawn black on white.
            TextRenderer.DrawText(e.Graphics, e.Node.Text, mellanoFont, e.Bounds, Color.Black, Color.White)
        End If
Exit_:
        bghintergrundfarbe.Dispose()
        bghintergrundfarben.Dispose()
        Exit Sub
Err_:
        ' Errors are logged with the failing line label from Err.Erl, and execution resumes at the
        ' next statement, so one failed drawing step does not stop the rest of the paint.
        WriteLog("Form1.TreeView1_DrawNode: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

    Private Sub TreeView1_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeView1.KeyDown
        ' Keys.Next and Keys.Prior are Page Down and Page Up. Suppressing them stops the tree from
        ' paging through its nodes.
        If e.KeyCode = Keys.Next Or e.KeyCode = Keys.Prior Then
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub TreeView1_KeyUP(sender As Object, e As KeyEventArgs) Handles TreeView1.KeyUp
        ' Key releases in the tree go to the form's own KeyUp handler, so form-wide key handling
        ' also runs while the tree has focus.
        Form1_KeyUp(sender, e)
    End Sub

    Private Sub TreeView1_MouseUp(sender As Object, e As MouseEventArgs) Handles TreeView1.MouseUp

        On Error GoTo Err_
10:
        WriteLog("Do Form1_Treeview1_MouseUp: from:" & sender.ToString, 1100, 0, 0, True)
20:
        ' When the tree has no nodes, a mouse-up rebuilds it from TreeViewBackupFile with aesKey.
        ' The row height is 1.25 times the font height, so a 16-pixel font gives 20. GetTViewData
        ' then runs with the status bar's progress bar and label.
        If TreeView1.Nodes.Count = 0 Then
30:
            ' Reloads only when the backup file is larger than 100 bytes. A missing file is
            ' skipped.
            If FileEx(TreeViewBackupFile, False) AndAlso FileLen(TreeViewBackupFile) > 100 Then
40:
                TreeviewLoad(TreeView1, TreeViewBackupFile, aesKey, ImageList1, mellanoFont, mellanoFont.Height * 1.25, True)
50:
                GetTViewData(ToolStripProgressBar1, ToolStripStatusLabel1)
            End If
        End If

60:
        ' With nothing selected, the actions that need a node are disabled; a selected node enables them again.
        FeldLadenToolStripMenuItem.Enabled = True : PatientenAuswertenToolStripMenuItem.Enabled = True
        ' Only these two items are switched back on before the check; the AddData items are only
        ' ever switched off here.
        If TreeView1.SelectedNode Is Nothing Then
70:
            FeldLadenToolStripMenuItem.Enabled = False
80:
            FeldLadenToolStripMenuItem.Image = Nothing
            '---Auswertung
90:
            PatientenAuswertenToolStripMenuItem.Enabled = False
100:
            AddDataToolStripMenuItem.Enabled = False
110:
            AddDataToolStripMenuItem1.Enabled = False
120:
        ElseIf TreeView1.SelectedNode.Level = 2 Then
130:
            ' For a level-2 selection, oldFiNa is refreshed from GetProfSaveFileName for the
            ' patient in cmbPatient.
            oldFiNa = GetProfSaveFileName(Me, True, cmbPatient.Text, Nothing)
        End If

140:
        If e.Button = MouseButtons.Right Then
150:
            ' MousePosition is in screen coordinates, which is what ContextMenuStrip.Show takes.
            ContextMenuStrip1.Show(MousePosition)
        End If
160:
        If e.Button = MouseButtons.Left Then
170:
            ' While bDrawScotom is set, left clicks go to PicB1_MouseUp instead of the Ctrl
            ' selection below.
            If bDrawScotom Then '---Scotom malen
180:
                PicB1_MouseUp(sender, e)
            Else
190:
                If WinKey(True) = "CTRL" Then
                    ' Ctrl+click on an eye's result line puts that eye of the exam into the flicker list
                    ' (at most flickerMax): the eye, dataDelim, the exam's date; tagged with the exam file.
                    If TreeView1.SelectedNode IsNot Nothing AndAlso TreeView1.SelectedNode.Level = 2 AndAlso TreeView2.Nodes.Count < flickerMax Then
                        TreeView2.Nodes.Add(New TreeNode(Span(TreeView1.SelectedNode.Text, dDelim) & dataDelim & TreeView1.SelectedNode.Parent.Text) With {.Tag = TreeView1.SelectedNode.Parent.Tag})
                        ' The copied row is marked with TreeviewSelectCol. Once TreeView2 holds
                        ' flickerMax nodes, further Ctrl-clicks add nothing.
                        TreeView1.SelectedNode.BackColor = TreeviewSelectCol
                    End If
                End If
            End If
        End If
Exit_:
        Exit Sub
Err_:
        WriteLog("Form1.TreeView1_MouseUp: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Ctrl expands the whole tree. Without Ctrl, only the selected node's subtree is expanded, and
    ''' nothing happens when no node is selected.
    ''' </summary>
    Private Sub AlleAuffächernToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleAuffächernToolStripMenuItem.Click
        Dim [cStr] As String = WinKey(True)
        If [cStr] = "CTRL" Then
            TreeView1.ExpandAll()
        Else
            If TreeView1.SelectedNode IsNot Nothing Then
                TreeView1.SelectedNode.ExpandAll()
                TreeView1.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Ctrl sense is the reverse of the expand command: Ctrl collapses only the selected node,
    ''' while a plain click collapses the whole tree.
    ''' </summary>
    Private Sub AlleReduzierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleReduzierenToolStripMenuItem.Click
        Dim [cStr] As String = WinKey(True)

        If [cStr] = "CTRL" Then
            If TreeView1.SelectedNode IsNot Nothing Then
                TreeView1.SelectedNode.Collapse()
                TreeView1.Refresh()
            End If
        Else
            TreeView1.CollapseAll()
            TreeView1.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Works only on a selected top-level patient node; any other selection shows the St(57)
    ''' message. It also needs at least two St(46) rows, because a single row leaves UBound at 0 and
    ''' ends in the same message.
    ''' </summary>
    Private Sub PatientenAuswertenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PatientenAuswertenToolStripMenuItem.Click, PatientenAuswertenToolStripMenuItem1.Click

        On Error GoTo Err_
        WriteLog("Do Form1_PatientenAuswertenToolsStripMenuItem: from:" & sender.ToString, 1100, 0, 0, True)
        Dim z0 As Date
        Dim z1 As Date
        Dim Datum As String
        Dim curSelPath As String = ""
        Dim i As Integer = 0
        Dim m As Integer = 0
        Dim n As Integer = 0
        Dim anz As Integer = 0
        Dim r As Double
        Dim s As Double
        Dim t As Double
        Dim Abw() As Single = New Single(1) {}
        Dim AbwS() As Single = New Single(1) {}
        Dim ergZWV As String = St(49)     '---Formel the ZWV RA
        Dim ergZWL As String = St(49)     '---Formel the ZWV LA
        Dim ergZWVh As String = St(49)
        Dim ergZWLf As String = St(49)
        Dim formelZVerg As String = ""  '---Werte kumuliert aus allen Ergebnissen
        Dim tsweglista() As String
        Dim tswegrecha() As String
        Dim ok() As String
        ReDim tswegrecha(0)
        ReDim tsweglista(0)
        ReDim ok(0)
        Dim iwert As Long = 0
        Dim iwheilung As Long = 0
        Dim wholePath As String = ""
        Dim nw As Integer = 0
        Dim Zeitwerte() As Double
        Dim ZeitwerteRA() As Double
        Dim ZeitwerteRAh() As Double
        Dim ZeitwerteLA() As Double
        Dim ZeitwerteLAf() As Double

        Dim tn As TreeNode
        Dim idx As Integer = 0
        Dim iG As Grafik

100:
        ' Walks the patient's direct children via NextNode and, for each, its own children. Each
        ' FullPath that also contains St(97) goes to the St(46) list, the St(47) list, or both if
        ' it holds both markers.
        If TreeView1.SelectedNode.Level = 0 Then '---alle Notizdaten aufsammeln
110:
            idx = TreeView1.SelectedNode.Index
120:
            tn = TreeView1.Nodes(idx).FirstNode
130:
            For n = 1 To TreeView1.Nodes(idx).GetNodeCount(False)
140:
                For m = 0 To tn.Nodes.Count - 1
150:
                    If tn.Nodes(m) Is Nothing Then Exit For
160:
                    curSelPath = tn.Nodes(m).FullPath
170:
                    If InStr(curSelPath, St(46)) > 0 And InStr(curSelPath, St(97)) > 0 Then
180:
                        tswegrecha(UBound(tswegrecha)) = curSelPath
190:
                        ReDim Preserve tswegrecha(UBound(tswegrecha) + 1)
                    End If
200:
                    If InStr(curSelPath, St(47)) > 0 And InStr(curSelPath, St(97)) > 0 Then
210:
                        tsweglista(UBound(tsweglista)) = curSelPath
220:
                        ReDim Preserve tsweglista(UBound(tsweglista) + 1)
                    End If
                Next m
230:
                ' The array-growing pattern above always leaves one empty slot at the end: each
                ' match fills the last slot and then adds a new one.
                If tn.NextNode IsNot Nothing Then tn = tn.NextNode
            Next n
        End If

240:
        ' Drops that empty trailing slot. With no matches, the array shrinks to zero length and
        ' the loops below run zero times.
        ReDim Preserve tswegrecha(UBound(tswegrecha) - 1)
250:
        ReDim Preserve tsweglista(UBound(tsweglista) - 1)

        '---der linke und rechte Teil sollten von der Struktur her gleich sein
        'Iteration je Eyd
260:
        ' The code takes "\" as the path separator, so the text between the first two backslashes
        ' is the exam node's text. A text laid out as dd.mm.yyyy plus a rest becomes yyyy.mm.dd
        ' plus that rest, so sorting the full strings orders them by date.
        For i = 0 To UBound(tswegrecha)
270:
            iwert = InStr(tswegrecha(i), "\") '---1. nur Datum
280:
            iwheilung = InStr(CInt(iwert + 1), tswegrecha(i), "\") '---2.nur Datum
290:
            Datum = Mid(tswegrecha(i), iwert + 1, iwheilung - iwert - 1)
300:
            Datum = "\" & Mid(Datum, 7, 4) & "." & Mid(Datum, 4, 2) & "." & Left_(Datum, 2) & Mid(Datum, 11) & "\"
310:
            tswegrecha(i) = Left_(tswegrecha(i), iwert - 1) & Datum & Mid(tswegrecha(i), iwheilung + 1)
        Next

320:
        For i = 0 To UBound(tsweglista)
330:
            iwert = InStr(tsweglista(i), "\") '---1. nur Datum
340:
            iwheilung = InStr(CInt(iwert + 1), tsweglista(i), "\") '---2.nur Datum
350:
            Datum = Mid(tsweglista(i), iwert + 1, iwheilung - iwert - 1)
360:
            Datum = "\" & Mid(Datum, 7, 4) & "." & Mid(Datum, 4, 2) & "." & Left_(Datum, 2) & Mid(Datum, 11) & "\"
370:
            tsweglista(i) = Left_(tsweglista(i), iwert - 1) & Datum & Mid_(tsweglista(i), iwheilung + 1, 0)
        Next

380:
        If UBound(tswegrecha) > 0 Then

            '---Formel für gemeinsames Datum
390:
            ' The two lists are sorted separately. Later steps treat entry i of each list as the
            ' same exam.
            Call QuickSort(tswegrecha, 0, UBound(tswegrecha), False)
400:
            Call QuickSort(tsweglista, 0, UBound(tsweglista), False)

410:
            ' ok, Zeitwerte and the right-hand series are sized from the St(46) list; the
            ' left-hand series are sized from the St(47) list.
            ReDim ok(UBound(tswegrecha))
420:
            ReDim Zeitwerte(UBound(tswegrecha))
430:
            ReDim ZeitwerteRA(UBound(tswegrecha))
440:
            ReDim ZeitwerteRAh(UBound(tswegrecha))
450:
            ReDim ZeitwerteLA(UBound(tsweglista))
460:
            ReDim ZeitwerteLAf(UBound(tsweglista))

470:
            For i = 0 To UBound(tswegrecha)
480:
                nw = 0
490:
                ' Cuts the path one segment at a time until only the row text remains. While a
                ' backslash is still ahead, ok(i) is taken from the remainder. Its character
                ' positions then undo the year-first rewrite (yyyy.mm.dd plus rest back to
                ' dd.mm.yyyy plus rest) for date parsing.
                While InStr(tswegrecha(i), "\") > 0 And nw < 1000
500:
                    tswegrecha(i) = Mid(tswegrecha(i), InStr(tswegrecha(i), "\") + 1)
510:
                    If InStr(tswegrecha(i), "\") > 0 Then
520:
                        ok(i) = Span(tswegrecha(i), "\", CompareMethod.Binary, 0, False, True, 1)
530:
                        ok(i) = Mid(ok(i), 9, 2) & "." & Mid(ok(i), 6, 3) & Left_(ok(i), 4) & Mid(ok(i), 11)
                    End If
                End While
540:
                If nw >= 1000 Then
                    WriteLog("Form1.PatientenAuswertenToolStripMenuItem.click endless loop detected ZeitwerteRA: " & tswegrecha(i), logmode, 0, 0, True)
                End If

550:
                ' A leading St(46) followed by dDelim is removed from the row text before values
                ' are read from it.
                If Left_(tswegrecha(i), St(46).Length + dDelim.Length) = St(46) & dDelim Then
                    tswegrecha(i) = Mid_(tswegrecha(i), St(46).Length + dDelim.Length + 1, 0)
                End If

560:
                ' The first sorted exam is day 0, and each later one is its whole-day distance
                ' from it, so exams 30 and 95 days after the first give 0, 30, 95.
                ' Convert.ToDateTime parses with the current culture.
                If i = 0 Then
570:
                    z0 = Convert.ToDateTime(ok(i))
                Else
580:
                    z1 = Convert.ToDateTime(ok(i))
590:
                    Zeitwerte(i) = DateDiff(DateInterval.Day, z0, z1)
                End If

600:
                ' Both series values are taken from the row text by GetPartStr at the St(120) and
                ' St(121) markers with "/", then converted to numbers by Val_.
                ZeitwerteRA(i) = Val_(GetPartStr(tswegrecha(i), St(120), "/", True, False, False, False, 1, False, False, False), True, True, False)
610:
                ZeitwerteRAh(i) = Val_(GetPartStr(tswegrecha(i), St(121), "/", True, False, False, False, 1, False, False, False), True, True, False)
            Next

620:
            ' The St(47) rows are only cut down to their row text. Their dates and day offsets are
            ' read again from ok, which came from the St(46) list, so row i is paired with the
            ' St(46) row at the same position.
            For i = 0 To UBound(tsweglista)
                nw = 0
640:
                While InStr(tsweglista(i), "\") > 0 And nw < 1000
650:
                    tsweglista(i) = Mid(tsweglista(i), InStr(tsweglista(i), "\") + 1)
                End While
690:
                If nw >= 1000 Then
                    WriteLog("Form1.PatientenAuswertenToolStripMenuItem.click endless loop detected (ZeitwerteLA): " & tsweglista(i), logmode, 0, 0, True)
                End If

700:
                If Left_(tsweglista(i), St(47).Length + dDelim.Length) = St(47) & dDelim Then
                    tsweglista(i) = Mid_(tsweglista(i), St(47).Length + dDelim.Length + 1, 0)
                End If

710:
                If i = 0 Then
720:
                    z0 = Convert.ToDateTime(ok(i))
                Else
730:
                    z1 = Convert.ToDateTime(ok(i))
740:
                    Zeitwerte(i) = DateDiff(DateInterval.Day, z0, z1)
                End If

750:
                ZeitwerteLA(i) = Val_(GetPartStr(tsweglista(i), St(120), "/", True, False, False, False, 1, False, False, False), True, True, False)
760:
                ZeitwerteLAf(i) = Val_(GetPartStr(tsweglista(i), St(121), "/", True, False, False, False, 1, False, False, False), True, True, False)
            Next

770:
            If UBound(Zeitwerte) > 0 Then

780:
                ' Each series is fitted against the day offsets, and r, s and t come back through
                ' the arguments. They are printed rounded to two places as r x + s / t, so 0.123,
                ' 4.567 and 0.891 give 0.12x + 4.57 / 0.89. When r and s are both zero, St(54) is
                ' shown instead.
                Statistik.LinearRegression(Zeitwerte, ZeitwerteRA, r, s, t)
790:
                If (r * r + s * s) = 0 Then
800:
                    ergZWV = St(54)
                Else
810:
                    ergZWV = Math.Round(r, 2) & "x + " & Math.Round(s, 2) & " / " & Math.Round(t, 2)
                End If

820:
                Statistik.LinearRegression(Zeitwerte, ZeitwerteRAh, r, s, t)
830:
                If (r * r + s * s) = 0 Then
840:
                    ergZWVh = St(54)
                Else
850:
                    ergZWVh = Math.Round(r, 2) & "x + " & Math.Round(s, 2) & " / " & Math.Round(t, 2)
                End If

860:
                Statistik.LinearRegression(Zeitwerte, ZeitwerteLA, r, s, t)
870:
                If (r * r + s * s) = 0 Then
880:
                    ergZWL = St(54)
                Else
890:
                    ergZWL = Math.Round(r, 2) & "x + " & Math.Round(s, 2) & " / " & Math.Round(t, 2)
                End If

900:
                Statistik.LinearRegression(Zeitwerte, ZeitwerteLAf, r, s, t)
910:
                If (r * r + s * s) = 0 Then
920:
                    ergZWLf = St(54)
                Else
930:
                    ergZWLf = Math.Round(r, 2) & "x + " & Math.Round(s, 2) & " / " & Math.Round(t, 2)
                End If

940:
                formelZVerg = St(55) & " / " & St(56) & vbLf & St(43) & vbLf & St(21) & DelimDP & ergZWV & vbLf & St(20) & DelimDP & ergZWL & vbLf
950:
                formelZVerg = formelZVerg & St(44) & vbLf & St(21) & DelimDP & ergZWVh & vbLf & St(20) & DelimDP & ergZWLf & vbLf

970:
                ' Builds one string with MyDeli doubled between items: the patient text, the four
                ' formulas, then each St(47) row and each St(46) row. Each row item is its group
                ' label, date and row text joined by a single MyDeli.
                wholePath = TreeView1.SelectedNode.Text & MyDeli & MyDeli
980:
                wholePath = wholePath & ergZWV & MyDeli & MyDeli
990:
                wholePath = wholePath & ergZWL & MyDeli & MyDeli
1000:
                wholePath = wholePath & ergZWVh & MyDeli & MyDeli
1010:
                wholePath = wholePath & ergZWLf & MyDeli & MyDeli

1020:
                For i = 0 To UBound(tsweglista)
1030:
                    wholePath = wholePath & St(47) & MyDeli & ok(i) & MyDeli & tsweglista(i) & MyDeli & MyDeli
                Next
1040:
                For i = 0 To UBound(tswegrecha)
1050:
                    wholePath = wholePath & St(46) & MyDeli & ok(i) & MyDeli & tswegrecha(i) & MyDeli & MyDeli
                Next
1060:
                ' Cuts the trailing doubled delimiter so that the split does not produce an empty
                ' last element.
                wholePath = Left_(wholePath, wholePath.Length - MyDeli.Length - MyDeli.Length)
1070:
                ' Splitting on the doubled delimiter gives one element per item, and row elements
                ' keep their inner single delimiters. GrafikInformation is set before the Grafik
                ' window is created and shown.
                GrafikInformation = Split(wholePath, MyDeli & MyDeli)
1080:
                iG = New Grafik
1090:
                iG.Show()
                Exit Sub

            Else
1100:
                MsgBox_(mellanoFontMSG, St(57), MsgBoxO, MessageBoxButtons.OK, St(48), MessageBoxIcon.Information, 0)

            End If

        Else
1110:
            MsgBox_(mellanoFontMSG, St(57), MsgBoxO, MessageBoxButtons.OK, St(48), MessageBoxIcon.Information, 0)
        End If
Exit_:
        Exit Sub
Err_:
        WriteLog("PatientenAuswertenToolStripMenuItem_Click: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub
#End Region ''Form1 treeview

End Class
