' Lists the measurement files (*.RSA) found under MyDocFolder in a checkbox list view, lets the
' user type a patient name into each row, and imports the checked, named rows through
' Form1.ImportMess. SetList builds each row with three columns: a name taken from the file name, a
' patient name read from the file, and the full path. A row's Tag says whether it may still be
' checked, and the ItemChecked handler enforces it. Names are edited in the floating TextBox1. A
' click or F2 places the box over the cell, Enter or Escape hides it, and LostFocus then saves the
' text or throws it away depending on bCancelEdit. The refresh, mailbox and delete actions all
' rebuild the list with SetList.
Option Strict Off
Option Explicit On

Public Class ImportPatMess

    ''' <summary>
    ''' Set only by Escape in TextBox1_KeyUp; TextBox1_LostFocus reads it to throw the edit away and
    ''' then clears it.
    ''' </summary>
    Private bCancelEdit As Boolean
    ''' <summary>
    ''' The row and cell under the last click. TextBox1_LostFocus writes the edited text back into
    ''' this cell.
    ''' </summary>
    Private CurrentItem As ListViewItem
    Private CurrentSB As ListViewItem.ListViewSubItem
    ''' <summary>
    ''' A field, not a local, so once right2left has switched it to Right it stays Right for every
    ''' later SetList.
    ''' </summary>
    Dim align As HorizontalAlignment = HorizontalAlignment.Left
    ''' <summary>
    ''' Captured once here, while this form is not yet shown; it is the owner passed to the delete
    ''' confirmation box.
    ''' </summary>
    Dim MsgBoxO As Form

    Sub New()
        InitializeComponent()
        Me.Opacity = WinOpacity
        SetLanguage()
        LView1.ShowItemToolTips = True
        Me.TextBox1.Visible = False
        Me.Text = St(163)
        ' SetList must run before FResize, because FResize reads the widths of the columns that
        ' SetList creates.
        SetList()
        FResize()
        MsgBoxO = ActiveForm()

        'AutoImport/reply
        cbautoreplyOnImport.Checked = autoreplyOnImport
        cbautoreplyOnImport.Text = St(340)
        tt1.SetToolTip(Me.cbautoreplyOnImport, Sh(148))
        tt1.AutomaticDelay = ttAutomaticDelay
        tt1.AutoPopDelay = ttAutoPopDelay
        ' With tooltips turned off, the tooltip set above is removed again rather than never set.
        If showtooltipps = False Then
            tt1.RemoveAll()
        End If
    End Sub

    Private Sub SetList()

        On Error GoTo ErrorHandler

        BasicFunc.ScreenMousePointer(Form1, MousePointer.hourglass)

        Dim k As Integer = 0
        ' Collects every *.RSA file below MyDocFolder; each one becomes a row in the loop below.
        Dim files() As String = BasicFunc.GetSubFiles(MyDocFolder, "*.RSA", 0, True, False)
        Dim fileName As String = ""
        Dim line(2) As String
        Dim pName As String = ""
        Dim columWidth As Integer

        LView1.Clear()

        LView1.View = View.Details
        LView1.GridLines = True
        LView1.FullRowSelect = True
        LView1.CheckBoxes = True

        ' Columns take 30%, 30% and 40% of the list width; for a width of 500 that gives 150, 150
        ' and 200.
        columWidth = Int(LView1.Width * 0.3)
        If right2left Then
            align = HorizontalAlignment.Right
        End If
        LView1.Columns.Add(St(246), columWidth, align)
        columWidth = Int(LView1.Width * 0.3)
        LView1.Columns.Add(St(74), columWidth, align)
        columWidth = Int(LView1.Width * 0.4)
        LView1.Columns.Add(St(91), columWidth, align)

        For k = 0 To files.Length - 1
            If Not IsNothing(files(k)) Then
                line(0) = ""
                ' The name shown keeps only the part after the first underscore and turns "_at_"
                ' into "@"; for example "x_a_at_b" becomes "a@b". With no underscore InStr gives
                ' 0, so the text is taken from position 1.
                fileName = GetFileName(files(k), False, "\", False, 0)
                fileName = BasicFunc.Mid_(fileName, InStr(fileName, "_") + 1, 0)
                fileName = Replace(GetFileName(fileName, False, "\", False, 0), "_at_", "@")
                line(0) = fileName
                line(1) = GetPatNameFromMeasurement(files(k))
                line(2) = files(k)

                ' Only files that exist become rows. Tag True marks each new row as checkable.
                If FileEx(files(k), False) Then
                    Dim igen As Object = New ListViewItem(line)
                    LView1.Items.Add(igen)
                    LView1.Items(LView1.Items.Count - 1).Tag = True
                End If
            End If
        Next k
exitHandler:
        BasicFunc.ScreenMousePointer(Form1, MousePointer.normal)
        Exit Sub

ErrorHandler:
        WriteLog("ImportPatMess.SetList: " & Err.Description, logmode, Err.Number, 0, True)
        ' Logs the error and carries on with the next statement, so one bad file does not stop the
        ' rest of the list, and the cursor is still reset at the end.
        Resume Next
    End Sub


    Private Sub FResize()
        On Error Resume Next

        ' The width ratios are read before the list is resized so the columns keep their
        ' proportions. They are only applied once the form is visible, so during construction the
        ' widths SetList set are kept.
        Dim w1 As Double = LView1.Columns(0).Width / LView1.Width
        Dim w2 As Double = LView1.Columns(1).Width / LView1.Width
        Dim w3 As Double = LView1.Columns(2).Width / LView1.Width

        ' Leaves fixed margins of 40 px across and 145 px below the list for the buttons and the
        ' checkbox.
        LView1.Width = Me.Width - 40
        LView1.Height = Me.Height - 145
        If Me.Visible = True Then
            LView1.Columns(0).Width = LView1.Width * w1
            LView1.Columns(1).Width = LView1.Width * w2
            LView1.Columns(2).Width = LView1.Width * w3
        End If

        ' Import sits under the list's right edge, Cancel at its left edge, Refresh and then
        ' Mailbox step leftward from Import, and the checkbox goes under Refresh.
        btnImport.Left = LView1.Left + LView1.Width - btnImport.Width
        btnImport.Top = LView1.Top + LView1.Height + 10

        btnCancel.Top = btnImport.Top
        btnCancel.Left = LView1.Left
        btnCancel.Height = btnImport.Height
        btnCancel.Width = btnImport.Width

        btnRefresh.Left = btnImport.Left - 10 - btnRefresh.Width
        btnRefresh.Height = btnImport.Height
        btnRefresh.Width = btnImport.Width + 50
        btnRefresh.Top = btnImport.Top

        cbautoreplyOnImport.Left = btnRefresh.Left
        cbautoreplyOnImport.Top = btnRefresh.Top + 10 + btnRefresh.Height

        btnMailbox.Text = St(195)
        ' AutoSize is set before Width is read, so the left position uses the sized width of the
        ' button.
        btnMailbox.AutoSize = True
        btnMailbox.Top = btnImport.Top
        btnMailbox.Left = btnRefresh.Left - 10 - btnMailbox.Width
        btnMailbox.Height = btnImport.Height

        LView1.Focus()
    End Sub

    Private Sub ImportPatMess_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        FResize()
    End Sub

    Private Sub LView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LView1.ColumnClick

        Dim Column As Integer = e.Column
        Dim newSortOrder As New SortOrder

        ' Sorting belongs to the ListView, not the column, so the state is shared by all columns.
        ' The first click sorts descending, the next click ascending, and so on, even across
        ' different columns.
        If LView1.Columns(Column).ListView.Sorting <> SortOrder.Descending Then
            LView1.Columns(Column).ListView.Sorting = SortOrder.Descending
            newSortOrder = SortOrder.Descending
        ElseIf LView1.Columns(Column).ListView.Sorting <> SortOrder.Ascending Then
            LView1.Columns(Column).ListView.Sorting = SortOrder.Ascending
            newSortOrder = SortOrder.Ascending
        End If

        ' Setting ListViewItemSorter makes the ListView sort at once with the new comparer.
        LView1.ListViewItemSorter = New ListViewItemComparer(Column, newSortOrder)
    End Sub

    Private Sub LView1_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles LView1.ItemChecked
        ' Rows with Tag False (already imported, or file missing) are unchecked again straight
        ' away. This also covers checks made by SelectHandling and by name edits.
        If e.Item.Tag = False Then
            e.Item.Checked = False
        End If
    End Sub

    Private Sub LView1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LView1.KeyUp
        ' Every shortcut below, even F5 and Ctrl+A, needs a selected row.
        If LView1.SelectedItems.Count = 0 Then Exit Sub

        Select Case e.KeyCode
            Case (Keys.F2)

                e.Handled = True
                ' F2 edits the patient-name column of the first selected row.
                BeginEditListItem(LView1.SelectedItems.Item(0), 1)

            Case (Keys.F5)

                SetList()

            Case (Keys.A)

                ' Modifiers must be exactly Control, so Ctrl+Shift+A does nothing.
                If e.Modifiers = Keys.Control Then SelectHandling(0)

            Case (Keys.D)

                If e.Modifiers = Keys.Control Then SelectHandling(1)

            Case (Keys.R)

                If e.Modifiers = Keys.Control Then SelectHandling(2)


        End Select
    End Sub

    Private Sub LView1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LView1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip1.Show(MousePosition)

        End If
    End Sub

    Private Sub LView1_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LView1.MouseClick
        Dim SubItemIndex As Integer

        CurrentItem = LView1.GetItemAt(e.X, e.Y)
        If CurrentItem Is Nothing Then Exit Sub

        CurrentSB = CurrentItem.GetSubItemAt(e.X, e.Y)
        SubItemIndex = CurrentItem.SubItems.IndexOf(CurrentSB)

        ' Only the patient-name column (index 1) can be edited; clicks on other cells only update
        ' CurrentItem and CurrentSB.
        Select Case SubItemIndex
            Case 1

                With TextBox1
                    Dim pos As Object = CurrentSB.Bounds.Left + 2
                    Dim wid As Integer = CurrentSB.Bounds.Width

                    ' Cell bounds are relative to the list view, so the list view's position is
                    ' added to lay the box over the cell.
                    .SetBounds(pos + LView1.Left, CurrentSB.Bounds.Top + LView1.Top, wid, CurrentSB.Bounds.Height)
                    .Text = CurrentSB.Text
                    .Show()
                    .Focus()

                End With

        End Select
    End Sub

    Private Sub TextBox1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp

        Select Case e.KeyCode
            Case (Keys.Enter)
                bCancelEdit = False
                e.Handled = True
                ' Hiding the focused box moves focus away, which raises TextBox1_LostFocus; that
                ' is where the text is saved.
                TextBox1.Hide()

            Case (Keys.Escape)
                bCancelEdit = True
                e.Handled = True
                TextBox1.Hide()

        End Select
    End Sub

    Private Sub BeginEditListItem(ByVal iTm As ListViewItem, ByVal SubItemIndex As Integer)

        ' Sends a made-up click at the cell's top-left corner, so LView1_MouseClick's hit test
        ' finds this row and cell and opens the editor the same way a real click does.
        Dim MousePosition As Point = iTm.SubItems(SubItemIndex).Bounds.Location

        Dim MouseArgs As New MouseEventArgs(MouseButtons.Left, 2, MousePosition.X, MousePosition.Y, 0)
        LView1_MouseClick(LView1, MouseArgs)

    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus

        TextBox1.Hide()
        If Not bCancelEdit Then
            ' Typing any text also checks the row, but the ItemChecked handler undoes that for
            ' rows whose Tag is False.
            CurrentSB.Text = formatNameText(TextBox1.Text, 0)
            If TextBox1.Text.Length > 0 Then
                CurrentItem.Checked = True
            End If
        Else
            ' Clears the flag so the next edit is saved by default.
            bCancelEdit = False
        End If

        LView1.Focus()
    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim i As Integer = 0
        Dim err As Boolean = False
        Dim file As String = ""
        ' The form is disabled while the import runs; an error in one row moves on to the next
        ' statement and does not stop the loop.
        On Error Resume Next
        Me.Enabled = False
        BasicFunc.ScreenMousePointer(Me, MousePointer.hourglass)
        For i = 0 To LView1.Items.Count - 1
            file = LView1.Items.Item(i).SubItems(2).Text

            ' A row is imported only when it is checked and has a patient name; checked rows with
            ' no name are skipped and keep their colour.
            If LView1.Items.Item(i).Checked And LView1.Items.Item(i).SubItems(1).Text.Length > 0 Then
                If FileEx(file, False) Then


                    Dim imported As Boolean = False
                    ' Passes the path, the patient name (column 1) and the name from the file name
                    ' (column 0).
                    imported = Form1.ImportMess(file, LView1.Items.Item(i).SubItems(1).Text, LView1.Items.Item(i).SubItems(0).Text)
                    If imported Then
                        ' On success the row is unchecked and locked through Tag. On failure it
                        ' stays checked and unlocked, so pressing Import again retries it.
                        LView1.Items.Item(i).BackColor = OKBackCol
                        LView1.Items.Item(i).Checked = False
                        LView1.Items.Item(i).Tag = False

                    Else
                        LView1.Items.Item(i).BackColor = ErrBackCol
                        err = True
                    End If

                Else
                    ' A file that has gone since the list was built is locked and gets a tooltip.
                    LView1.Items.Item(i).BackColor = AttBackCol
                    LView1.Items.Item(i).Checked = False
                    LView1.Items.Item(i).Tag = False
                    LView1.Items.Item(i).ToolTipText = St(42)

                End If
                ' Repaints after each row so the colours show while the loop is still running.
                LView1.Refresh()
            End If

        Next i
        Me.Enabled = True
        BasicFunc.ScreenMousePointer(Me, MousePointer.normal)
    End Sub




    Private Sub SetLanguage()

        r2lControls(Me)

        LView1.View = View.Details

        Me.btnImport.Text = St(162)
        Me.btnCancel.Text = St(157)
        Me.btnRefresh.Text = St(94)

        Me.KillFileToolStripMenuItem.Text = St(255)
        Me.RefreshToolStripMenuItem.Text = St(94)
        Me.ImportToolStripMenuItem.Text = btnImport.Text
        Me.CloseToolStripMenuItem.Text = btnCancel.Text

        Me.SelectAllToolStripMenuItem.Text = St(227)
        Me.DeselectToolStripMenuItem.Text = St(228)
        Me.SelectReversToolStripMenuItem.Text = St(229)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub RefreshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshToolStripMenuItem.Click
        SetList()
    End Sub

    Private Sub KillFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KillFileToolStripMenuItem.Click

        Dim i As Integer = 0
        Dim file As String = ""
        Dim ANS As New MsgBoxResult
        Dim err As Boolean = False

        ' Starts as No so the Cancel test below stays false until a prompt has been answered.
        ANS = MsgBoxResult.No

        For i = 0 To LView1.Items.Count - 1
            file = LView1.Items.Item(i).SubItems(2).Text

            If LView1.Items.Item(i).Checked And BasicFunc.FileEx(file, False) Then

                ' Asks once for each checked file that exists. Yes deletes it, No skips it, Cancel
                ' stops the loop; the answer carries over to the Cancel test of the same pass.
                ANS = BasicFunc.MsgBox_(mellanoFontMSG, St(254) & Chr(10) & BasicFunc.GetFileName(file, False, "\", False, 0), MsgBoxO, MessageBoxButtons.YesNoCancel, " ", MessageBoxIcon.Question, 0)
                If ANS = MsgBoxResult.Yes Then
                    If BasicFunc.Kill_(file, 3, True) Then
                        LView1.Items.Item(i).Checked = False
                        ' Here err means at least one file was deleted, so the list is rebuilt
                        ' after the loop.
                        err = True
                    End If
                End If

            End If
            If ANS = MsgBoxResult.Cancel Then
                Exit For
            End If
        Next i
        If err = True Then
            SetList()
        End If
    End Sub

    Private Sub ImportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportToolStripMenuItem.Click
        btnImport_Click(sender, e)
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        btnCancel_Click(sender, e)
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        SetList()
    End Sub

    ''' <summary>
    ''' 0 checks all rows, 1 unchecks all, 2 flips each row. Checks on locked rows are undone by
    ''' LView1_ItemChecked.
    ''' </summary>
    Private Sub SelectHandling(ByVal was As Object)
        Dim i As Integer = 0

        Select Case was
            Case 0

                For i = 0 To LView1.Items.Count - 1
                    LView1.Items(i).Checked = True
                Next

            Case 1

                For i = 0 To LView1.Items.Count - 1
                    LView1.Items(i).Checked = False
                Next

            Case 2

                For i = 0 To LView1.Items.Count - 1
                    If LView1.Items(i).Checked Then
                        LView1.Items(i).Checked = False
                    Else
                        LView1.Items(i).Checked = True
                    End If
                Next

        End Select

    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        SelectHandling(0)
    End Sub

    Private Sub DeselectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeselectToolStripMenuItem.Click
        SelectHandling(1)
    End Sub

    Private Sub SelectReversToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectReversToolStripMenuItem.Click
        SelectHandling(2)
    End Sub

    Private Sub btnMailbox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMailbox.Click
        ' Fetches from mail and then rebuilds the list so any new files appear.
        Form1.GetAKFfromMail(False)
        SetList()
    End Sub

    Private Sub cbautoreplyOnImport_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbautoreplyOnImport.CheckedChanged
        ' Writes to the ini file only when the value really changes, so setting Checked in the
        ' constructor to the stored value writes nothing.
        If autoreplyOnImport <> cbautoreplyOnImport.Checked Then
            autoreplyOnImport = cbautoreplyOnImport.Checked
            WriteToIniFile(localinifile, "System", "autoreplyOnImport", autoreplyOnImport, 3L, False, "", 0)
        End If
    End Sub
End Class
