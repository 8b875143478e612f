''' <summary>
''' Builds one of three patient lists from the main form's tree: a reminder list of patients whose
''' latest visit lies on or before a cutoff date, and a trend list and an invitation list of
''' patients whose systolic or diastolic readings rose between their last two visit nodes. The user
''' can then check rows, print the list, or mail each checked patient a filled-in RTF template.
''' ReportNo selects the report. Activated sets the cutoff and loads the matching template into
''' rtb1, and each Exec click re-arms autoShow and calls Analyse, which rebuilds LView1 from
''' Form1.TreeView1. The cutoff is kept in the hidden masked box mBx1, which DateTimePicker1 feeds
''' and which Analyse reads. The mail routine picks its address column by ReportNo, and after each
''' successful send it raises the patient's stored reminder level.
''' </summary>
Public Class frmReports
    ''' <summary>
    ''' Selects the report for Activated, Analyse, Print, the template editor and mailing: 1 is the
    ''' reminder, 2 the trend and 3 the invitation; Analyse logs and closes the form for any other
    ''' value.
    ''' </summary>
    Public ReportNo As Integer = 0
    ''' <summary>
    ''' Gate for Analyse, which does nothing while this is False and clears it after a run;
    ''' SetLanguage and the Exec button set it to True.
    ''' </summary>
    Public autoShow As Boolean = False

    ''' <summary>
    ''' Print title; only the reminder branch of Analyse assigns it, so it starts empty and
    ''' otherwise keeps whatever that branch last wrote.
    ''' </summary>
    Dim ReportHeader As String = ""
    Dim reminderTemplate As String = ""
    ''' <summary>
    ''' Owner window for the empty-template question in btnMail_Click, captured once as whichever
    ''' form is active while this form is being constructed.
    ''' </summary>
    Dim MsgBoxO As Form

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' mBx1 stays hidden and only holds the cutoff date as text; the user picks the date
        ' through DateTimePicker1, whose ValueChanged handler writes into it.
        mBx1.Visible = False

        ' Add any initialization after the InitializeComponent() call.
        Opacity = WinOpacity

        MinimizeBox = False
        MaximizeBox = False
        HelpButton = True

        ' This second assignment overrides the WinOpacity value set above, so the form ends up at
        ' 0.95.
        Opacity = 0.95
        SetLanguage()

        ' Restores the size and position saved under the Reports/WinSize key by FormClosing, with
        ' the given string used when nothing is stored yet.
        SetWinSizePos(Me, "Reports", "WinSize", "100,100,1076,570")

        ' Lays out the controls once for the restored size; the Resize handler repeats this on
        ' every later size change.
        FormResize()

        MsgBoxO = Form.ActiveForm
        tt1.AutomaticDelay = ttAutomaticDelay
        tt1.AutoPopDelay = ttAutoPopDelay
    End Sub

    ''' <summary>
    ''' Runs on every activation, not only the first, so coming back from another window resets the
    ''' cutoff to its default and reloads the template from disk, which also picks up edits saved in
    ''' the template editor.
    ''' </summary>
    Private Sub frmReports_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        WriteLog("Do frmReports.Activated: ", 1100)

        ' The hourglass is reset at the end of this method, after the template file has been read.
        ScreenMousePointer(Me, MousePointer.hourglass)

        Dim mDocPath As String = ""

        Select Case ReportNo
            Case 1
                mBx1.Mask = "00/00/0000"
                ' The default cutoff is one month back for reminders; the trend report uses today
                ' and the invitation report three months back.
                mBx1.Text = DateAdd(DateInterval.Month, -1, Now()).ToString("dd.MM.yyyy")
                Me.Text = St(292)
                ' The dd.MM.yyyy text is converted implicitly to a Date here; setting the picker
                ' raises ValueChanged, which rewrites mBx1 in the digits-only form.
                DateTimePicker1.Value = mBx1.Text
                ' The template path is MyDocFolder joined with the ini value; unlike
                ' btnNotepadClick, no default file name is used here when the ini entry is empty.
                mDocPath = MyDocFolder + ReadFromIniFile(iniFile, "System", "TemplateReminder", "")
                If FileEx(mDocPath) Then
                    btnNotepad.Text = St(247)
                    rtb1.Rtf = GetTextFile(mDocPath)
                Else
                    ' When the template is missing, the button caption combines St(247) and
                    ' St(345), with the word order reversed for right-to-left layouts.
                    If right2left Then
                        btnNotepad.Text = St(247) + " " + St(345)
                    Else
                        btnNotepad.Text = St(345) + " " + St(247)
                    End If
                    rtb1.Rtf = ""
                End If

            Case 2
                mBx1.Mask = "00/00/0000"
                mBx1.Text = DateAdd(DateInterval.Month, 0, Now()).ToString("dd.MM.yyyy")
                Me.Text = St(293)
                DateTimePicker1.Value = mBx1.Text
                mDocPath = MyDocFolder + ReadFromIniFile(iniFile, "System", "TemplateTrend", "")
                If FileEx(mDocPath) Then
                    btnNotepad.Text = St(247)
                    rtb1.Rtf = GetTextFile(mDocPath)
                Else
                    If right2left Then
                        btnNotepad.Text = St(247) + " " + St(345)
                    Else
                        btnNotepad.Text = St(345) + " " + St(247)
                    End If
                    rtb1.Rtf = ""
                End If

            Case 3
                mBx1.Mask = "00/00/0000"
                mBx1.Text = DateAdd(DateInterval.Month, -3, Now()).ToString("dd.MM.yyyy")
                Me.Text = St(296)
                DateTimePicker1.Value = mBx1.Text
                mDocPath = MyDocFolder + ReadFromIniFile(iniFile, "System", "TemplateInvitation", "")
                If FileEx(mDocPath) Then
                    btnNotepad.Text = St(247)
                    rtb1.Rtf = GetTextFile(mDocPath)
                Else
                    If right2left Then
                        btnNotepad.Text = St(247) + " " + St(345)
                    Else
                        btnNotepad.Text = St(345) + " " + St(247)
                    End If
                    rtb1.Rtf = ""
                End If
        End Select

        ' The tooltip previews the template with DemoSD's sample values substituted, so the user
        ' sees a filled-in letter rather than the placeholders.
        tt1.SetToolTip(btnNotepad, replTemplateValues(rtb1.Text, DemoSD))
        If Not showtooltipps Then
            tt1.RemoveAll()
        End If
        ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    Private Sub frmReports_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        WriteLog("Do frmReports.Resize: ", 1100)
        FormResize()
    End Sub

    ''' <summary>
    ''' Keeps the list filling the form and stacks the date picker and all buttons in a 230-pixel
    ''' column to its right. For example, a form width of 1076 gives a list 788 wide, and the column
    ''' starts 10 pixels past the list's right edge.
    ''' </summary>
    Private Sub FormResize()
        WriteLog("Do frmReports.FormResize: ", 1100)

        StartPosition = FormStartPosition.Manual
        LView1.Width = Me.Width - 288
        LView1.Height = Me.Height - 70
        DateTimePicker1.Left = LView1.Left + LView1.Width + 10
        DateTimePicker1.Width = 230
        btnExec.Left = DateTimePicker1.Left
        btnPrint.Left = DateTimePicker1.Left
        btnMail.Left = DateTimePicker1.Left
        btnNotepad.Left = DateTimePicker1.Left
        btnCancel.Left = DateTimePicker1.Left

        btnExec.Width = DateTimePicker1.Width
        btnPrint.Width = DateTimePicker1.Width
        btnMail.Width = DateTimePicker1.Width
        btnNotepad.Width = DateTimePicker1.Width
        btnCancel.Width = DateTimePicker1.Width

    End Sub

    ''' <summary>
    ''' Rebuilds LView1 from Form1.TreeView1. Each top-level node is a patient whose Tag is the
    ''' lookup key for GetMasterData, its children are visits whose text parses as a date, and the
    ''' grandchildren are measurement lines.
    ''' </summary>
    Private Sub Analyse()
        WriteLog("Do frmReports.Analyse: ", 1100)

        ' Any runtime error jumps to L0, which logs it and resumes at the statement after the one
        ' that failed, so a bad node skips a step instead of ending the loop.
        On Error GoTo L0

        If autoShow Then

            ScreenMousePointer(Me, MousePointer.hourglass)

            Dim i, j, k, m, n As Integer

            Dim s As String = ""

            Dim FNDate, LastDate As Date
            i = 0
            j = 0
            k = 0
            m = 0
            s = ""

            Dim dim1mx As Integer
            Dim value2v1(,) As Double
            Dim value_1v0(,) As Double

            Dim kk As Integer = Form1.TreeView1.Nodes.Count - 1
            Dim il As Integer = 0
            Dim jl As Integer = 0

            ' Seeded from node 0's Text while the loops compare it against each node's Tag, and
            ' LastDate is seeded from node 0's first child.
            Dim lastName As String = Form1.TreeView1.Nodes.Item(0).Text
            LastDate = Form1.TreeView1.Nodes.Item(0).Nodes.Item(0).Text

            ' Five rows indexed by m (0 to 4) and one column per visit; the trend branch resizes
            ' these for every patient.
            ReDim value2v1(3, 1)
            ReDim value_1v0(3, 1)
            Dim bd_enlarged As Boolean = False
            Dim ud_enlarged As Boolean = False

            Select Case ReportNo
                Case 1
                    ' Wiedereinladung, Reminder
                    Dim width As Integer
                    Dim lvsi(3) As String
                    Dim item As Object
                    LView1.Clear()
                    LView1.View = View.Details
                    LView1.GridLines = True
                    LView1.FullRowSelect = True

                    'Spaltentitel hinzufügen
                    width = CInt(Int(LView1.Width * 0.33))
                    LView1.Columns.Add(St(74), width, AlignText) ' Name
                    width = CInt(Int(LView1.Width * 0.3))
                    LView1.Columns.Add(St(312), width, AlignText) ' Letzter Termin
                    width = CInt(Int(LView1.Width * 0.3))
                    LView1.Columns.Add(St(246), width, AlignText) ' Mail
                    width = CInt(Int(LView1.Width * 0.06))
                    LView1.Columns.Add(St(325), width, AlignText) ' Typ

                    For i = 0 To kk
                        s = Form1.TreeView1.Nodes.Item(i).Text
                        s = Form1.TreeView1.Nodes.Item(i).Tag.ToString
                        If lastName <> s Then
                            lastName = s
                            ' A new patient key restarts the running latest visit date at a point
                            ' far in the past. Consecutive nodes with the same Tag keep one
                            ' running date between them.
                            LastDate = "01.01.1900 00:00" 'alles auf leer setzen
                        End If
                        il = Form1.TreeView1.Nodes.Item(i).Nodes.Count - 1
                        For j = 0 To il
                            s = Form1.TreeView1.Nodes.Item(i).Nodes.Item(j).Text
                            FNDate = s
                            ' Keeps the latest visit date: a positive day difference means FNDate
                            ' falls after the current LastDate.
                            If DateDiff(DateInterval.Day, LastDate, FNDate) > 0 Then LastDate = FNDate
                        Next
                        ' Lists the patient when the latest visit is on or before the cutoff. A
                        ' visit 34 days before it gives -34 and is listed; a visit 5 days after it
                        ' gives 5 and is skipped.
                        If DateDiff(DateInterval.Day, CDate(mBx1.Text), LastDate) <= 0 Then
                            ' Einladen
                            Dim mdata As StammPatDataStrk = GetMasterData(lastName, "", "")
                            ' The name column is surname, DelimNames, first name; btnMail_Click
                            ' splits this text back apart with splitName to look the patient up
                            ' again.
                            lvsi(0) = mdata.NachName + DelimNames + mdata.Vorname
                            lvsi(1) = LastDate
                            lvsi(2) = mdata.EMail
                            lvsi(3) = mdata.reminderlevel.ToString
                            item = New ListViewItem(lvsi)
                            LView1.Items.Add(item)
                        End If
                    Next
                    ReportHeader = St(292) + " (" + mBx1.Text + ")" ' Wiedereinladung
                    Me.Text = ReportHeader

                ' Trend and invitation share the scan. They differ only in the extra date check
                ' for report 3 and in the document name Print assigns.
                Case 2, 3
                    ' Trend Report, Invitation
                    Dim mDate As Date
                    Dim width As Integer
                    Dim lvsi(4) As String
                    Dim item As Object
                    LView1.Clear()
                    LView1.View = View.Details
                    LView1.GridLines = True
                    LView1.FullRowSelect = True

                    'Spaltentitel hinzufügen
                    width = CInt(Int(LView1.Width * 0.4))
                    LView1.Columns.Add(St(74), width, AlignText) ' Name
                    width = CInt(Int(LView1.Width * 0.3))
                    LView1.Columns.Add(St(312), width, AlignText) ' Letzter Termin
                    width = CInt(Int(LView1.Width * 0.15))
                    LView1.Columns.Add(St(187), width, AlignText) ' RRsyst
                    width = CInt(Int(LView1.Width * 0.33))
                    ' Column 3 holds the e-mail address for these reports, which is why
                    ' btnMail_Click reads SubItems(3) here but SubItems(2) for the reminder.
                    LView1.Columns.Add(St(246), width, AlignText)
                    width = CInt(Int(LView1.Width * 0.06))
                    LView1.Columns.Add(St(325), width, AlignText)

                    For i = 0 To kk
                        s = Form1.TreeView1.Nodes.Item(i).Text
                        s = Form1.TreeView1.Nodes.Item(i).Tag.ToString
                        If lastName <> s Then
                            lastName = Form1.TreeView1.Nodes.Item(i).Text
                            lastName = Form1.TreeView1.Nodes.Item(i).Tag.ToString
                            LastDate = "01.01.1900 00:00"
                        End If
                        jl = Form1.TreeView1.Nodes.Item(i).Nodes.Count - 1
                        ' ReDim without Preserve clears both arrays to zero for every patient, so
                        ' values from the previous patient never carry over.
                        ReDim value2v1(4, jl)
                        ReDim value_1v0(4, jl)

                        For j = 0 To jl
                            s = Form1.TreeView1.Nodes.Item(i).Nodes.Item(j).Text
                            mDate = s
                            ' Only visits on or before the cutoff are read; a visit after it
                            ' leaves its column at zero and does not move LastDate.
                            If DateDiff(DateInterval.Day, CDate(mBx1.Text), mDate) <= 0 Then ' wird nur im Original eingetragen, somit jeweils einmal in der Schleife
                                dim1mx = Form1.TreeView1.Nodes.Item(i).Nodes.Item(j).Nodes.Count - 1
                                For k = 0 To dim1mx
                                    s = Form1.TreeView1.Nodes.Item(i).Nodes.Item(j).Nodes.Item(k).Text
                                    m = 0
                                    Do
                                        ' A measurement line starting with the SBP label fills
                                        ' value2v1 and one starting with the DBP label fills
                                        ' value_1v0. For each line, GetMessWert is called with m
                                        ' from 0 to 4.
                                        If Left_(s, Len(St(46))) = St(46) Then ' SBP
                                            value2v1(m, j) = GetMessWert(s, m)
                                        End If
                                        If Left_(s, Len(St(47))) = St(47) Then ' DBP
                                            value_1v0(m, j) = GetMessWert(s, m)
                                        End If
                                        m += 1
                                    Loop Until m > 4
                                Next
                                If DateDiff(DateInterval.Day, LastDate, mDate) > 0 Then LastDate = mDate
                            End If
                        Next

                        bd_enlarged = False
                        ud_enlarged = False
                        ' Compares the last two visit columns row by row, by position among the
                        ' child nodes. With a single visit (jl = 0) nothing is compared, so the
                        ' patient is not listed.
                        If jl > 0 Then
                            m = 0
                            Do
                                ' For example, row 0 holding 130 at the second-to-last visit and
                                ' 142 at the last one sets bd_enlarged; any one of the five rows
                                ' rising is enough.
                                If value2v1(m, jl) > value2v1(m, jl - 1) Then
                                    bd_enlarged = True
                                End If
                                If value_1v0(m, jl) > value_1v0(m, jl - 1) Then
                                    ud_enlarged = True
                                End If
                                m += 1
                            Loop Until m > 4
                        End If

                        If ReportNo = 3 Then
                            If (bd_enlarged Or ud_enlarged) Then
                                ' The invitation keeps a rising patient only when the cutoff falls
                                ' at least one day after LastDate; a latest visit on the cutoff
                                ' day itself gives 0 and clears both flags.
                                If DateDiff(DateInterval.Day, LastDate, CDate(mBx1.Text)) <= 0 Then
                                    bd_enlarged = False
                                    ud_enlarged = False
                                End If
                            End If
                        End If

                        If bd_enlarged Or ud_enlarged Then
                            ' Einladen
                            Dim mdata As StammPatDataStrk = GetMasterData(lastName, "", "")
                            lvsi(0) = mdata.NachName + DelimNames + mdata.Vorname
                            lvsi(1) = LastDate
                            ' Column 2 names which reading rose; the later assignments override
                            ' the earlier ones, so both rising gives "SBP | DBP" using the St
                            ' labels.
                            If bd_enlarged Then
                                lvsi(2) = St(46)
                            End If
                            If ud_enlarged Then
                                lvsi(2) = St(47)
                            End If
                            If bd_enlarged And ud_enlarged Then ' Systolischer und diastolischer Blutdruck
                                lvsi(2) = St(46) + " | " + St(47)
                            End If
                            lvsi(3) = mdata.EMail
                            lvsi(4) = mdata.reminderlevel.ToString
                            item = New ListViewItem(lvsi)
                            LView1.Items.Add(item)
                        End If
                    Next

                Case Else
                    WriteLog("Wrong ReportNo sent by Main: No." + ReportNo.ToString + " sent", 0)
                    ' Close does not leave this method; execution continues to reset the pointer
                    ' and autoShow below.
                    Me.Close()

            End Select
            ScreenMousePointer(Me, MousePointer.normal)
            ' Clearing the gate means a new Analyse run needs autoShow set again, which the Exec
            ' button does before each call.
            autoShow = False

        End If

        Exit Sub
L0:
        WriteLog("frmReports_Analyse: " + Err.Description, logmode, Err.Number, Erl)
        Resume Next
    End Sub

    ''' <summary>
    ''' Looks up a patient by name key and returns either the e-mail address or the reminder level
    ''' as text; any other value of was returns an empty string.
    ''' </summary>
    Private Function getinfofromMasterData(oldname As String, was As String) As String
        WriteLog("Do frmReports.getinfofromMasterData: ", 1100)

        Dim infoline As String = ""

        Dim mdata As StammPatDataStrk = GetMasterData(oldname, "", "")
        Select Case was
            Case "email"
                infoline = mdata.EMail
            Case "remlevel"
                infoline = mdata.reminderlevel
            Case Else
        End Select

        Return infoline

    End Function

    Private Sub btnExec_Click(sender As Object, e As EventArgs) Handles btnExec.Click
        WriteLog("Do frmReports.btnExec_click: ", 1100)
        autoShow = True
        Analyse()
    End Sub

    ''' <summary>
    ''' Applies the localized captions, prepares a two-column empty list until Analyse builds the
    ''' real columns, and attaches help strings and tooltips to the controls.
    ''' </summary>
    Private Sub SetLanguage()
        WriteLog("Do frmReports.SetLanguage: ", 1100)
        r2lControls(Me)
        Me.Text = St(291)
        btnExec.Text = St(98) ' OK
        btnCancel.Text = St(157) ' Abbrechen
        btnPrint.Text = St(60)
        btnMail.Text = St(246)
        btnNotepad.Text = St(247) ' Vorlage

        'Listview vorbereiten
        Dim width As Integer
        LView1.Clear()
        LView1.View = View.Details
        LView1.GridLines = True
        LView1.FullRowSelect = True
        ' OwnerDraw is off, so the list uses the standard system drawing.
        LView1.OwnerDraw = False

        'Spaltentitel hinzufügen
        width = CInt(Int(LView1.Width * 0.33))
        LView1.Columns.Add(St(74), width) ' Name
        width = CInt(Int(LView1.Width * 0.33))
        LView1.Columns.Add(St(312), width) ' Letzter Termin

        ' Arms Analyse, since the constructor calls this method.
        autoShow = True

        AlleMarkierenToolStripMenuItem.Text = St(227) ' Alle markieren
        MarkierungenUmkehrenToolStripMenuItem.Text = St(347)
        AlleMitMailMarkierenToolStripMenuItem.Text = St(346)

        hp.SetHelpString(Me.mBx1, Sh(201))
        tt1.SetToolTip(Me.mBx1, Sh(201))
        hp.SetHelpString(Me.btnExec, Sh(202))
        tt1.SetToolTip(Me.btnExec, Sh(202))
        hp.SetHelpString(Me.btnPrint, Sh(203))
        tt1.SetToolTip(Me.btnPrint, Sh(203))
        hp.SetHelpString(Me.btnCancel, Sh(204))
        tt1.SetToolTip(Me.btnCancel, Sh(204))
        hp.SetHelpString(Me.LView1, Sh(205))
        tt1.SetToolTip(Me.LView1, Sh(205))
        hp.SetHelpString(Me.btnMail, Sh(206))
        tt1.SetToolTip(Me.btnMail, Sh(206))
        ' btnNotepad gets only a help string here; its tooltip is the template preview set in
        ' Activated and btnNotepadClick.
        hp.SetHelpString(Me.btnNotepad, Sh(207))
        ' With tooltips switched off, every tooltip assigned above is removed again; help strings
        ' stay available through the help button.
        If Not showtooltipps Then
            tt1.RemoveAll()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        WriteLog("Do frmReports.btnCancel_Click: ", 1100)
        Me.Close()
    End Sub

    Private Sub LView1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LView1.ColumnClick
        ' Wird aufgerufen, wenn der Benutzer auf einen Spaltenkopf der ListView
        ' klickt.

        ' Spaltenkopf bestimmen, auf den geklickt wurde und lokale Variable festlegen
        Dim clickedCol As Int32 = CType(e.Column, Int32)
        ' Rückgabecode (absteigendes oder aufsteigendes Sortierreihenfolge)
        Dim newSortOrder As SortOrder

        ' Bestimmen, ob der Spaltenkopf vorher angeklickt wurde.
        If (LView1.Columns(clickedCol).ListView.Sorting <> SortOrder.Descending) Then

            ' Die aktuell ausgewählte Spalte absteigend sortieren
            LView1.Columns(clickedCol).ListView.Sorting = SortOrder.Descending
            newSortOrder = SortOrder.Descending
        Else
            ' Die aktuell ausgewählte Spalte aufsteigend sortieren
            If (LView1.Columns(clickedCol).ListView.Sorting <> SortOrder.Ascending) Then

                LView1.Columns(clickedCol).ListView.Sorting = SortOrder.Ascending
                newSortOrder = SortOrder.Ascending
            End If
        End If

        ' Neuen Sortierer erstellen. Column enthält die ausgewählte Spaltennummer,
        ' und newSortOrder ist der Wert, der festlegt, ob es eine auf- oder
        ' absteigende Sortierung sein soll.
        Me.LView1.ListViewItemSorter = New ListViewItemComparer(clickedCol, newSortOrder)

    End Sub

    Private Sub LView1_DoubleClick(sender As Object, e As EventArgs) Handles LView1.DoubleClick
        WriteLog("Do frmReports.LView1_DoublceClick: ", 1100)

        Dim lastname As String

        Try
            lastname = ""
            ' The first selected row's name text is passed on to locate the patient in the main
            ' tree; with no row selected this throws, and the Catch only logs it.
            lastname = LView1.SelectedItems.Item(0).Text
            findTagInTreeview(Form1, Form1.TreeView1, lastname, 9) ' Name

        Catch ex As Exception
            WriteLog("frmReports.LView1_DoubleClick: " + ex.StackTrace + vbCrLf + ex.Message, 50)
        End Try

    End Sub

    Private Sub LView1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LView1.MouseUp
        If e.Button = MouseButtons.Right Then
            ' MousePosition is in screen coordinates, which is what Show expects, so the menu
            ' opens at the cursor.
            ContextMenuStrip1.Show(MousePosition)
        End If
    End Sub

    Private Sub LView1_DrawColumnHeader(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles LView1.DrawColumnHeader
        WriteLog("Do frmReports.LView1_DrawColumnHeader: ", 1100)
        Dim myHeaderFont As Font
        Dim sf As New StringFormat

        ' Ausrichtung festlegen
        If e.Header.TextAlign = HorizontalAlignment.Center Then
            sf.Alignment = StringAlignment.Center
        ElseIf e.Header.TextAlign = HorizontalAlignment.Right Then
            sf.Alignment = StringAlignment.Far
        End If

        ' Hintergrund zeichnen
        e.DrawBackground()

        e.Graphics.FillRectangle(Brushes.LightGray, e.Bounds)

        myHeaderFont = New Font("Arial", 11, FontStyle.Bold)
        e.Graphics.DrawString(e.Header.Text, myHeaderFont, Brushes.Black, e.Bounds, sf)
    End Sub

    Private Sub LView1_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles LView1.DrawItem
        WriteLog("Do frmReports.LView1_DrawItem: ", 1100)
        Dim listview As ListView = e.Item.ListView

        ' Um das Ereignis möglichst schnell ausführen zu können, sollten
        ' die Ansicht hier geprüft und die Arbeitsaufgabe dann in separate
        ' Methoden ausgelagert werden.
        If (listview.View = View.Details) Then Return

        Dim item As ListViewItem = e.Item

        Dim status As ServerStatus = DirectCast(item.Tag, ServerStatus)

        ' Item-Hintergrund zeichnen
        e.DrawBackground()

        ' Farbpunkt im Zustandsfeld zeichnen
        Dim circleBounds As New Rectangle(e.Bounds.Left + 1, e.Bounds.Top + 1, _
        e.Bounds.Height - 2, e.Bounds.Height - 2)
        e.Graphics.DrawEllipse(Pens.Black, circleBounds)
        Dim left As Integer = circleBounds.Right + 2

        ' Server-Logo proportional skalieren, es so breit wie möglich zeichnen und
        ' vertikal zentriert
        Dim scale As Single = CSng(e.Bounds.Height) / CSng(status.Logo.Height)

        e.Graphics.ScaleTransform(scale, scale)
        e.Graphics.TranslateTransform(left, e.Bounds.Top + _
        (e.Bounds.Height - status.Logo.Height * scale) / 2, _
        Drawing2D.MatrixOrder.Append)
        e.Graphics.DrawImage(status.Logo, 0, 0)
        e.Graphics.ResetTransform()

        ' Fokus kennzeichnen, falls vorhanden
        e.DrawFocusRectangle()
    End Sub


    Private Sub LView1_DrawSubItem(ByVal sender As Object, ByVal e As DrawListViewSubItemEventArgs) Handles LView1.DrawSubItem
        WriteLog("Do frmReports.LView1_DrawSubItem: ", 1100)
        Dim item As ListViewItem = e.Item
        Dim status As ServerStatus = DirectCast(item.Tag, ServerStatus)

        Select Case e.ColumnIndex

            Case 0
                e.Graphics.DrawString(status.ServerName, LView1.Font, _
                     Brushes.Black, e.Bounds)

            Case 1
                ' Logo proportional skalieren

                Dim scale As Single = CSng(e.Bounds.Height) / CSng(status.Logo.Height)
                e.Graphics.ScaleTransform(scale, scale)
                e.Graphics.TranslateTransform(e.Bounds.Left, _
                    e.Bounds.Top + (e.Bounds.Height - _
                    status.Logo.Height * scale) / 2, _
                    Drawing2D.MatrixOrder.Append)

                e.Graphics.DrawImage(status.Logo, 0, 0)

            Case 2
                ' Zustandsfeld mit Hintergrundfarbe zeichnen
                Dim statusRect As Rectangle = New Rectangle( _
                    e.Bounds.Left + 1, e.Bounds.Top + 1, _
                    e.Bounds.Width - 2, e.Bounds.Height - 2)

                Using statusBrush As SolidBrush = _
                    New SolidBrush(status.StatusColor)
                    e.Graphics.FillRectangle(statusBrush, statusRect)
                End Using

                ' Den Namen der Statusfarbe über das Zustandsfeld zeichnen
                ' Schriftfarbe ist das inaktive Korrellationselement
                ' der Hintergrundfarbe
                Dim oppositeColor As Color = Color.FromArgb(255, 255 - status.StatusColor.R, 255 - status.StatusColor.G, 255 - status.StatusColor.B)
                Using oppositeBrush As SolidBrush = New SolidBrush(oppositeColor)

                    ' Mittlere Textausrichtung
                    Using format As StringFormat = New StringFormat()

                        format.Alignment = StringAlignment.Center
                        format.LineAlignment = StringAlignment.Center

                        Using bold As Font = New Font(LView1.Font, FontStyle.Bold)
                            e.Graphics.DrawString(status.StatusColor.Name, Me.Font, oppositeBrush, e.Bounds, format)

                        End Using
                    End Using
                End Using
        End Select

        e.Graphics.ResetTransform()

        Dim ltview As ListView = e.Item.ListView

        ' Fokus kennzeichnen, falls vorhanden
        If ltview.FullRowSelect Then
            e.DrawFocusRectangle(e.Item.Bounds)
        ElseIf e.SubItem.Name = "Server" Then
            ' Vollständigen Zeilenfokus als gepunktete Auswahlliste zeichnen
            e.DrawFocusRectangle(e.Bounds)
        End If

    End Sub

    ''' <summary>
    ''' Print updates SelPrinter from the dialog before this line runs, so the printer the user
    ''' chose is what gets saved.
    ''' </summary>
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        WriteLog("Do frmReports.btnPrint_Click: ", 1100)
        Print(SelPrinter)
        WriteToIniFile(localinifile, "System", "Printer", SelPrinter)

    End Sub

    ''' <summary>
    ''' Prints LView1 through clsListviewPrint after the user confirms copies, preview, printer and
    ''' orientation in frmPrintStart; cancelling returns before anything is printed.
    ''' </summary>
    Public Sub Print(Optional mPrinterName As String = Nothing)
        WriteLog("Do frmReports.Print: ", 1100)

        Dim lvp As clsListviewPrint
        Dim mHeader As String = ReportHeader
        Dim mPrinter As String = mPrinterName

        lvp = New clsListviewPrint(LView1, mHeader)
        Using frmPrintStart = New frmPrintStart
            frmPrintStart.FormularName = "Drucken Listview"
            frmPrintStart.PrinterName = mPrinter
            frmPrintStart.Copies = 1
            frmPrintStart.ShowDialog()
            ' Returning from inside Using still disposes the dialog.
            If frmPrintStart.Cancel Then Return

            Application.DoEvents()

            lvp.Copies = frmPrintStart.Copies
            lvp.Preview = frmPrintStart.Preview
            lvp.PrinterName = frmPrintStart.PrinterName
            lvp.Landscape = frmPrintStart.rbtQuer.Checked
            lvp.ListviewAlignCenter = True

            ' Only reports 1 and 2 set a document name; for report 3 the value stays whatever
            ' clsListviewPrint starts with.
            Select Case ReportNo
                Case 1
                    lvp.DocumentName = St(292)
                Case 2
                    lvp.DocumentName = St(293)
            End Select
            lvp.HeaderText = mHeader
            lvp.DateFormat = "dd.MM.yyyy HH:mm"
            lvp.PageNoAlignCenter = True
            lvp.FontHeader = New Font("Arial", 16, FontStyle.Italic Or FontStyle.Bold)
            lvp.FontFoot = New Font("Arial", 8, FontStyle.Regular)
            lvp.Print()
            SelPrinter = frmPrintStart.PrinterName
        End Using
        Application.DoEvents()
    End Sub

    Private Sub btnNotepad_Click(sender As Object, e As EventArgs) Handles btnNotepad.Click
        btnNotepadClick()
    End Sub

    ''' <summary>
    ''' Opens the current report's template in the notepad form. An empty ini entry falls back to a
    ''' fixed file name in MyDocFolder: TplRem.rtf, TplTrend.rtf or TplInvit.rtf.
    ''' </summary>
    Private Sub btnNotepadClick()
        WriteLog("Do frmReports.btnNotepadClick: ", 1100)

        Dim templFileName As String = ""

        Dim NotepadForm = New frmNotepad
        NotepadForm.NotepadUse = 0

        Select Case ReportNo
            Case 1
                templFileName = ReadFromIniFile(iniFile, "System", "TemplateReminder", "")
                If templFileName.Length = 0 Then
                    templFileName = MyDocFolder + "TplRem.rtf"  ' Reminder
                Else
                    templFileName = MyDocFolder + templFileName  ' Reminder
                End If
                NotepadForm.npFileName = templFileName
            Case 2
                templFileName = ReadFromIniFile(iniFile, "System", "TemplateTrend", "")
                If templFileName.Length = 0 Then
                    templFileName = MyDocFolder + "TplTrend.rtf"  ' Trend
                Else
                    templFileName = MyDocFolder + templFileName  ' Trend
                End If
                NotepadForm.npFileName = templFileName
            Case 3
                templFileName = ReadFromIniFile(iniFile, "System", "TemplateInvitation", "")
                If templFileName.Length = 0 Then
                    templFileName = MyDocFolder + "TplInvit.rtf"  ' Invitation
                Else
                    templFileName = MyDocFolder + templFileName  ' Invitation
                End If
                NotepadForm.npFileName = templFileName

        End Select

        ' NotepadUse is set to 0 above and then overwritten with the report number before the
        ' editor is shown.
        NotepadForm.NotepadUse = ReportNo

        NotepadForm.npEncrypting = False
        ' Show is modeless and returns at once, so the reload below reads the file as it is before
        ' any edits; later edits are picked up by the reload in Activated.
        NotepadForm.Show()
        NotepadForm = Nothing

        rtb1.Rtf = GetTextFile(templFileName)
        tt1.SetToolTip(btnNotepad, replTemplateValues(rtb1.Text, DemoSD))

    End Sub

    ''' <summary>
    ''' Sends the filled-in template to every checked row that has a valid address, colours each row
    ''' by outcome, and counts checked rows in j to detect an empty selection.
    ''' </summary>
    Private Sub btnMail_Click(sender As Object, e As EventArgs) Handles btnMail.Click
        WriteLog("Do frmReports.btnMail_Click: ", 1100)

        Dim i As Integer = 0
        Dim j As Integer = 0

        Dim eMail As String = ""
        Dim mailBody As String = ""
        Dim MyFiles() As String = Nothing

        ' The stored sender address uses "_at_" in place of "@", which is restored here before
        ' sending.
        Dim mailSender As String = Replace(MyMailAddress, "_at_", "@", 1, -1, CompareMethod.Binary)

        ' A template with no text skips sending entirely and instead asks whether to open the
        ' template editor.
        If rtb1.Text.Length > 0 Then
            For i = 0 To LView1.Items.Count - 1
                If LView1.Items(i).Checked Then
                    j += 1
                    If ReportNo = 1 Then
                        ' The address column depends on the report layout: index 2 for the
                        ' reminder, index 3 for trend and invitation.
                        eMail = LView1.Items.Item(i).SubItems.Item(2).Text
                    Else                 ' Trend, Invitation
                        eMail = LView1.Items.Item(i).SubItems.Item(3).Text
                    End If
                    If clsNetwork.IsEmail(eMail) Then
                        ' The list only shows names, so the surname and first name are split back
                        ' out and the full master record is reloaded; the mail goes to that
                        ' record's address, not to the list cell.
                        Dim strMail As StammPatDataStrk = splitName(LView1.Items(i).SubItems(0).Text)
                        strMail = GetMasterData("", strMail.NachName, strMail.Vorname)
                        mailBody = replTemplateValues(rtb1.Text, strMail)
                        ' A return value of 0 counts as success; 30000 is passed as the final
                        ' argument of the send call.
                        If clsNetwork.SendMailext(mailSender, strMail.EMail, "", "", mailSender, mailBody, MyFiles, MyMailHost, MyMailPort, MyMailUser,
                                                  MyMailPwd, MyMailSSL, 30000) = 0 Then
                            LView1.Items(i).BackColor = OKBackCol
                            ' The reminder level is raised and saved only after a successful send,
                            ' so failed rows keep their old level.
                            strMail.reminderlevel += 1
                            SaveMasterData(strMail, False)
                        Else
                            LView1.Items(i).BackColor = ErrBackCol
                        End If
                    Else
                        LView1.Items(i).BackColor = ErrBackCol
                    End If
                End If
            Next
            ' j counts checked rows, not sent mails, so this notice appears only when nothing was
            ' checked at all.
            If j = 0 Then
                MsgBox_(app4eyesFontMSG, St(298), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Information)
            End If
            Return
        End If

        Dim result As MsgBoxResult
        result = MsgBox_(app4eyesFontMSG, St(248), MsgBoxO, MessageBoxButtons.YesNo, St(39), MessageBoxIcon.Warning)
        If result = MsgBoxResult.Yes Then
            btnNotepadClick()
        End If

    End Sub

    Private Sub DateTimePicker1_KeyUp(sender As Object, e As KeyEventArgs) Handles DateTimePicker1.KeyUp
        LView1_KeyUp(sender, e)
    End Sub

    Private Sub DateTimePicker1_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker1.ValueChanged
        ' Writes the date as eight digits without separators; the 00/00/0000 mask in mBx1 places
        ' them into its slots, and Analyse reads the text back with CDate.
        mBx1.Text = Format(DateTimePicker1.Value, "ddMMyyyy")
    End Sub

    ''' <summary>
    ''' Shared keyboard shortcuts for the check boxes: Ctrl+A checks all rows, Ctrl+N unchecks all
    ''' and Ctrl+R inverts them. Modifiers must equal Control exactly, so Ctrl+Shift combinations do
    ''' nothing. The form, the picker and several buttons forward their KeyUp here.
    ''' </summary>
    Private Sub LView1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LView1.KeyUp
        WriteLog("Do frmReports.LView1_KeyUp: ", 1100)

        Dim i As Integer = 0

        If e.Modifiers = Keys.Control Then
            If e.KeyCode = Keys.A Then
                For i = 0 To LView1.Items.Count - 1
                    LView1.Items.Item(i).Checked = True
                Next
            End If

            If e.KeyCode = Keys.N Then
                For i = 0 To LView1.Items.Count - 1
                    LView1.Items.Item(i).Checked = False
                Next
            End If

            If e.KeyCode = Keys.R Then
                For i = 0 To LView1.Items.Count - 1
                    If LView1.Items.Item(i).Checked Then
                        LView1.Items.Item(i).Checked = False
                    Else
                        LView1.Items.Item(i).Checked = True
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub frmReports_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        LView1_KeyUp(sender, e)
    End Sub

    Private Sub btnExec_KeyUp(sender As Object, e As KeyEventArgs) Handles btnExec.KeyUp
        LView1_KeyUp(sender, e)
    End Sub

    Private Sub btnMail_KeyUp(sender As Object, e As KeyEventArgs) Handles btnMail.KeyUp
        LView1_KeyUp(sender, e)
    End Sub

    Private Sub btnPrint_KeyUp(sender As Object, e As KeyEventArgs) Handles btnPrint.KeyUp
        LView1_KeyUp(sender, e)
    End Sub

    Private Sub frmReports_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Dim winsizepos As String
        ' Saved as top, left, width, height, under the same Reports/WinSize key that the
        ' constructor passes to SetWinSizePos.
        winsizepos = Me.Top.ToString + "," + Me.Left.ToString + "," + Me.Width.ToString + "," + Me.Height.ToString
        WriteToIniFile(localinifile, "Reports", "WinSize", winsizepos)

    End Sub

    ''' <summary>
    ''' Same effect as Ctrl+A in LView1_KeyUp.
    ''' </summary>
    Private Sub AlleMarkierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleMarkierenToolStripMenuItem.Click

        Dim i As Integer = 0
        For i = 0 To LView1.Items.Count - 1
            LView1.Items.Item(i).Checked = True
        Next

    End Sub

    ''' <summary>
    ''' Same effect as Ctrl+R in LView1_KeyUp.
    ''' </summary>
    Private Sub MarkierungenUmkehrenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarkierungenUmkehrenToolStripMenuItem.Click

        Dim i As Integer = 0
        For i = 0 To LView1.Items.Count - 1
            If LView1.Items.Item(i).Checked Then
                LView1.Items.Item(i).Checked = False
            Else
                LView1.Items.Item(i).Checked = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Checks columns 2 and 3 because the address column differs by report (2 for the reminder, 3
    ''' otherwise). A row is checked when either column holds an address, and every other row is
    ''' unchecked.
    ''' </summary>
    Private Sub AlleMitMailMarkierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleMitMailMarkierenToolStripMenuItem.Click

        Dim i As Integer = 0

        For i = 0 To LView1.Items.Count - 1
            If IsEmail(LView1.Items.Item(i).SubItems.Item(2).Text) Or IsEmail(LView1.Items.Item(i).SubItems.Item(3).Text) Then
                LView1.Items.Item(i).Checked = True
            Else
                LView1.Items.Item(i).Checked = False
            End If
        Next

    End Sub

End Class
