' Keeps customer master records in a form. A tree on the left lists each customer as a top-level
' node tagged with its number, with one child line per filled field, and the boxes on the right
' edit the selected record next to a rich-text history. Selecting a node first saves the record
' being left (BeforeSelect) and then loads the new one (AfterSelect into fillMasterform). Loading
' stores a baseline in oldSDt and oldHistory, and saveRecord compares the form against that
' baseline to decide whether to write. On show the tree comes from a backup file unless
' DatahasChanged asks for a rebuild from the master data, and on close it is written back together
' with the window layout. Dragging one customer onto another merges the dragged record into the
' target.
Imports System.Globalization.CultureInfo
Imports System.Runtime.InteropServices
Imports System.Runtime.ConstrainedExecution
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Security.Cryptography
Imports System.text.RegularExpressions
Imports WindowsApplication1.BasicFunc
Imports WindowsApplication1.ModLANLETRA

Public Class StammPat
    ''' <summary>
    ''' Shared values set by the caller before the form is shown. The two names and the e-mail seed
    ''' the search and a new record in Shown. On close, tKdNr receives the number in the label, so
    ''' the caller can read which customer was open last.
    ''' </summary>
    Public Shared tVName As String = "", tNName As String = "", tEMail As String = "", tKdNr As String = ""
    ''' <summary>
    ''' Last confirmed search term, offered as the default text in the search prompt.
    ''' </summary>
    Dim searchStr As String = ""
    ''' <summary>
    ''' Set once Shown has built the tree and chosen the record to show.
    ''' </summary>
    Dim frminitdone As Boolean = False

    ''' <summary>
    ''' DatahasChanged makes Shown rebuild the tree instead of loading the backup, and it forces
    ''' saveRecord to write even when no field differs. It is reset after each save and at the end
    ''' of Shown. A drag-and-drop merge sets both flags.
    ''' </summary>
    Public Shared DatahasChanged As Boolean = False, SomeDatahasChanged As Boolean = False
    ''' <summary>
    ''' Set by the caller to open on a blank record prefilled from tNName, tVName and tEMail. Shown
    ''' also sets it when those names match no node, and clears it once the record is prepared.
    ''' </summary>
    Public Shared NeuAnlegen As Boolean = False
    Private mausmove As Boolean = False
    ''' <summary>
    ''' Term used by the current search. While it is empty, F3 prompts just as Ctrl+F does.
    ''' </summary>
    Dim dsearchStr As String = ""
    ''' <summary>
    ''' Record as last loaded, saved or cleared. saveRecord compares the form against it field by
    ''' field to decide whether anything must be written.
    ''' </summary>
    Dim oldSDt As StammPatDataStrk = initStammPatData()
    ''' <summary>The history text as last loaded or saved, compared the same way.</summary>
    Dim oldHistory As String = ""
    Dim MsgBoxO As Form
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Opacity = WinOpacity
        Try
            lblKdNr.Text = ""

            ' Fixes the tab order so input runs through salutation, title, surname, first name,
            ' birthday, sex, address and contact fields, then the buttons and the tree. Labels and
            ' group boxes get higher indexes so they come after the inputs.
            cbSalut.TabIndex = 0
            cbTitle.TabIndex = 1
            tbNachname.TabIndex = 2
            tbVorname.TabIndex = 3
            tbBDay.TabIndex = 4
            cbSex.TabIndex = 5
            tbStrasse.TabIndex = 6
            tbPlz.TabIndex = 7
            tbOrt.TabIndex = 8
            tbEMail.TabIndex = 9
            tbTel.TabIndex = 10
            tbMobile.TabIndex = 11
            btnOk.TabIndex = 12
            btnCancel.TabIndex = 13
            btnNew.TabIndex = 14
            TreeView1.TabIndex = 15

            gb1.TabIndex = 18
            gb2.TabIndex = 19

            lblPatName.TabIndex = 20
            lblPatPreName.TabIndex = 21
            lblBDay.TabIndex = 22
            lblSex.TabIndex = 23
            lblStrasse.TabIndex = 24
            lblPlzOrt.TabIndex = 25
            lblEMail.TabIndex = 26
            gb3.TabIndex = 27

            TableLayoutPanel1.TabIndex = 99

            ' Restores the tree width saved on close under PatRecord/TVleft. The designer width is
            ' the default when the key is absent.
            TreeView1.Width = ReadFromIniFile(localinifile, "PatRecord", "TVleft", TreeView1.Width, IniRetVal.ZahlInt, "", 0)
            TreeView1.AllowDrop = True
            TreeView1.ShowNodeToolTips = showtooltipps
            Text = St(206)
            ' Ini values come first and layout second, so formResize places the controls from the
            ' restored tree width.
            ReadIniValues()
            formResize()
            SetLanguage()

        Catch ex As Exception
            WriteLog("StammPat.New: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the tree width and the window as Top,Left,Width,Height, the order SetWinSizePos reads
    ''' back in Load. The open record is saved before the tree is backed up, so the backup includes
    ''' that save.
    ''' </summary>
    Private Sub StammPat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        WriteToIniFile(localinifile, "PatRecord", "TVleft", TreeView1.Width, 3, False, "", 0)
        Dim wsp As String = Top & "," & Left & "," & Width & "," & Height
        WriteToIniFile(localinifile, "PatRecord", "WinSize", wsp, 3, False, "", 0)

        saveRecord()
        ' Lets the main form reload its name list after edits made here.
        Form1.GetAllPatientenNamen2Thread()
        TreeviewSave(TreeView1, TreeViewStammBackupFile, aesKey, ImageList1)
        tKdNr = lblKdNr.Text
    End Sub

    Private Sub StammPat_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        btnNew.Enabled = False
    End Sub

    ''' <summary>
    ''' Shared key handler: the edit boxes, the tree, the buttons and the history box all forward
    ''' their KeyUp here. A sender whose ToString contains Richtextbox (compared without case) sends
    ''' Ctrl+F and F3 to the history search; any other sender searches the tree. Ctrl+F always asks
    ''' for a new term, F3 repeats the last one, and F5 rebuilds the tree from the master data.
    ''' </summary>
    Private Sub StammPat_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Any failing step is skipped, so a key press never raises out of this handler.
        On Error Resume Next

        Dim RTBTMP As Boolean = False
        If InStr(sender.ToString, "Richtextbox", CompareMethod.Text) > 0 Then RTBTMP = True
        If e.Modifiers = Keys.Control Then
            If ((e.KeyCode = Keys.F)) Then
                If RTBTMP Then
                    FindinRTB(True)
                Else
                    FindinStammpat(True)
                End If
            End If
        End If
        If e.KeyCode = Keys.F3 Then
            If RTBTMP Then
                FindinRTB(False)
            Else
                FindinStammpat(False)
            End If
        End If

        If e.KeyCode = Keys.F5 Then
            updTreeview()
        End If

        If RTBTMP Then
            ' In a single-line history box Return would not add a line, so a line break is
            ' inserted at the caret instead.
            If (e.KeyCode = Keys.Return) And Not rtbHistory.Multiline Then
                rtbHistory.SelectedText = vbNewLine
                e.SuppressKeyPress = False
            End If

            If e.Modifiers = Keys.Control Then
                If ((e.KeyCode = Keys.C)) Then
                End If

                If ((e.KeyCode = Keys.V)) Then
                End If

                If ((e.KeyCode = Keys.X)) Then
                End If
            End If
        End If

    End Sub

    Private Sub StammPat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Restores the saved window rectangle. The literal is used when PatRecord/WinSize is
        ' missing.
        SetWinSizePos(Me, "PatRecord", "WinSize", "0,0,1284,610", False)
    End Sub

    Private Sub StammPat_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
        ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    Private Sub StammPat_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

    End Sub

    Private Sub StammPat_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        formResize()
    End Sub
    ''' <summary>
    ''' Lays the form out from the tree's right edge outward, placing each control from the one
    ''' before it. Example: tree at Left 5 with Width 200 puts gb1 and gb2 at 215; the history box
    ''' then starts 5 past gb1's right edge and stretches to 20 short of the form width. Runs on
    ''' construction, resize, show and after a splitter drag.
    ''' </summary>
    Private Sub formResize()
        StartPosition = FormStartPosition.Manual

        gb1.Left = TreeView1.Left + TreeView1.Width + 10
        gb2.Left = gb1.Left

        gbHistory.Left = gb1.Left + gb1.Width + 5
        gbHistory.Width = Width - gbHistory.Left - 20
        gbHistory.Height = (Height - 70)
        rtbHistory.Width = gbHistory.Width - 13
        rtbHistory.Height = gbHistory.Height - 30

        btnNew.Left = gb1.Left
        TableLayoutPanel1.Left = gbHistory.Left - 5 - TableLayoutPanel1.Width
        TableLayoutPanel1.Top = gbHistory.Height - gbHistory.Top - TableLayoutPanel1.Height + 10

        ' The button panel gets a quarter of the form width, and each button gets its column share
        ' less 5. Example: form width 1284 with three columns gives a panel of 321 and buttons of
        ' 102.
        TableLayoutPanel1.Width = Width / 4
        btnOk.Width = TableLayoutPanel1.Width / TableLayoutPanel1.ColumnCount - 5
        btnCancel.Width = btnOk.Width
        btnRemove.Width = btnOk.Width
        btnNew.Top = TableLayoutPanel1.Top
        ' The tree height matches the history box, so both end at the same line.
        TreeView1.Height = gbHistory.Height

        lblKdNrDesc.Left = gb1.Left
        lblKdNr.Left = lblKdNrDesc.Left + lblKdNrDesc.Width + 10

        gb3.Left = gb1.Left
    End Sub
    ''' <summary>
    ''' Builds the tree once the form is visible, then chooses between showing an existing customer
    ''' and preparing a new one from the shared inputs.
    ''' </summary>
    Private Sub StammPat_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        mausmove = False
        Dim errmsg As String = ""
        Try
            formResize()
            Pause2(1000)

            ' The backup is used only when it exists and no change is pending; otherwise the tree
            ' is rebuilt from the master data.
            If FileEx(TreeViewStammBackupFile, False) Then
                If DatahasChanged Then
                    updTreeview()
                Else
                    errmsg = TreeviewLoad(TreeView1, TreeViewStammBackupFile, aesKey, ImageList1, mellanoFont, mellanoFont.Height * 1.25, True)
                    ' A non-empty message from TreeviewLoad is raised as error 999, so it is
                    ' logged by the Catch and the rest of the setup is skipped.
                    If errmsg.Length > 0 Then Err.Raise(999, , errmsg)
                End If
            Else
                updTreeview()
            End If

            SortTreeviewFast(TreeView1, Form1.ToolStripProgressBar1)
            ' With NeuAnlegen preset, a node matching the passed names is selected and loaded.
            ' Without it, names that match no node switch to creating a new record. If no names
            ' were passed, the selection stays as loaded.
            If NeuAnlegen Then
                If FindnSelectNode(TreeView1, getName(tNName, tVName), False, CompareMethod.Text, 0, False) Then
                    fillMasterform("", tNName, tVName)
                End If
            Else
                If (tNName & tVName).Length > 0 Then
                    If Not FindnSelectNode(TreeView1, getName(tNName, tVName), False, CompareMethod.Text, 0, False) Then NeuAnlegen = True
                End If
            End If
            ' Loading the tree is not an edit, so the flag is cleared before the record is chosen.
            DatahasChanged = False
            frminitdone = True
            btnOk.Enabled = True

            ' The form is cleared first and then seeded from the shared inputs, so the names the
            ' caller passed stay in the fields.
            If NeuAnlegen Then
                makeNewRecord()
                tbVorname.Text = tVName
                tbNachname.Text = tNName
                tbEMail.Text = tEMail
                cbDeleted.Checked = False
                NeuAnlegen = False
            ElseIf IsNothing(TreeView1.SelectedNode) Then
                lblKdNr.Text = ""
            End If
        Catch ex As Exception
            WriteLog("StammPat.Shown: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from the master data. Each record in the loop that is not marked
    ''' deleted goes through addTreeviewAdr. The node that was selected before the rebuild is found
    ''' again by its text in Finally, even after a failure.
    ''' </summary>
    Private Sub updTreeview()
        Dim ii As Integer = 0, cnode As Integer, ldchild As Boolean = False, faddresschild As Boolean = False, lssortTV As Boolean = False
        Dim wkey As String = WinKey(False)
        cnode = 0
        Dim selnode As New TreeNode

        Try
            ScreenMousePointer(Me, MousePointer.hourglass)
            ' Kept so the same customer can be reselected after Nodes.Clear empties the tree.
            selnode = TreeView1.SelectedNode

            TreeView1.Nodes.Clear()

            Dim allRecs() As StammPatDataStrk
            Dim allpats() As String = Nothing
            Dim sdt As StammPatDataStrk = initStammPatData()

            If wkey = "CTRL" And wkey = "ALT" Then
                Dim Kdnr As String = ReadFromIniFile(StammDatenFile, "Numbers", "KdNo", "1000", IniRetVal.Text, "", 0)
                allRecs = GetAllMasterdata(Kdnr, False)
                cnode = UBound(allRecs)
                Form1.ToolStripProgressBar1.Minimum = 0
                Form1.ToolStripProgressBar1.Maximum = cnode

                For ii = 0 To cnode - 1
                    Form1.ToolStripProgressBar1.Value = ((ii + 1) / 2) + (cnode / 2)

                    If Not allRecs(ii).deleted Then
                        ldchild = False
                        If ii Mod 10 = 9 Then ldchild = True
                        If ii = cnode - 1 Then lssortTV = True
                        addTreeviewAdr(allRecs(ii), ldchild, lssortTV)
                    End If
                Next
            Else
                ' KdNo from the Numbers section of the master file is passed to GetAllMasterdata,
                ' with 1000 when the key is missing.
                Dim Kdnr As String = ReadFromIniFile(StammDatenFile, "Numbers", "KdNo", "1000", IniRetVal.Text, "", 0)
                allRecs = GetAllMasterdata(Kdnr, False)
                cnode = UBound(allRecs)
                Form1.ToolStripProgressBar1.Minimum = 0
                Form1.ToolStripProgressBar1.Maximum = cnode

                For ii = 0 To cnode - 1
                    ' The bar only covers its upper half. Example: cnode 100 and index 0 give
                    ' 50.5, stored as 50; index 98 gives 99.5, stored as 100, because converting
                    ' to Integer rounds half to even.
                    Form1.ToolStripProgressBar1.Value = ((ii + 1) / 2) + (cnode / 2)

                    If Not allRecs(ii).deleted Then
                        ldchild = False
                        ' Repainting only at indexes 9, 19, 29 and so on keeps redraws low during
                        ' a long load.
                        If ii Mod 10 = 9 Then ldchild = True
                        ' The sort flag is raised only at the last index the loop visits, so the
                        ' tree is sorted once at the end.
                        If ii = cnode - 1 Then lssortTV = True
                        addTreeviewAdr(allRecs(ii), ldchild, lssortTV)
                    End If
                Next


            End If
            Form1.ToolStripProgressBar1.Value = 0
            TreeView1.Refresh()

        Catch ex As Exception
            WriteLog("StammPat.updTreeview: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Form1.ToolStripProgressBar1.Value = 0
        Finally
            If Not selnode Is Nothing Then FindnSelectNode(TreeView1, selnode.Text, False, CompareMethod.Text, 0, False)
            ScreenMousePointer(Me, MousePointer.normal)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the tree by reading the master file as text split at each '['. A section counts as a
    ''' customer only when it starts with a digit and does not contain Numbers. Its number is taken
    ''' from the section's first line through Span, with '[' stripped, and the record is then read
    ''' by that number.
    ''' </summary>
    Private Sub updTreeview_()
        Dim ii As Integer = 0, ldchild As Boolean = False, faddresschild As Boolean = False
        Dim wkey As String = WinKey(False)

        Try
            TreeView1.Nodes.Clear()

            Dim tmp As String = GetTextFile(StammDatenFile, 0, True, vbCrLf)
            Dim allpats() As String = Split(tmp, "[")
            Dim allpatdata() As String = Nothing
            Dim sdt As StammPatDataStrk = initStammPatData()

            If wkey = "CTRL" And wkey = "ALT" Then
            Else
                Form1.ToolStripProgressBar1.Minimum = 0
                Form1.ToolStripProgressBar1.Maximum = UBound(allpats)

                For ii = 0 To UBound(allpats)
                    Form1.ToolStripProgressBar1.Value = ii
                    If allpats(ii).Length > 0 And InStr(allpats(ii), "Numbers", CompareMethod.Text) = 0 AndAlso InStr("1234567890", Left_(allpats(ii), 1)) > 0 Then
                        allpatdata = Split(allpats(ii), vbCrLf)
                        sdt.KdNr = Val_(Replace(Span(allpatdata(0), ",", CompareMethod.Binary, 0, False, True, 1), "[", ""), True, True, False)
                        If Not IsNothing(sdt.KdNr) Then
                            If Val_(sdt.KdNr, True, True, False) > 0 Then
                                sdt = GetMasterData(sdt.KdNr, "", "")
                                If Not sdt.deleted Then
                                    ldchild = False
                                    If ii Mod 10 = 9 Then ldchild = True
                                    ' The sort flag is raised only for the last section.
                                    If ii = UBound(allpats) Then faddresschild = True
                                    addTreeviewAdr(sdt, ldchild, faddresschild)
                                End If
                            End If
                        End If
                    End If
                Next

            End If
            Form1.ToolStripProgressBar1.Value = 0
            TreeView1.Refresh()
        Catch ex As Exception
            WriteLog("StammPat.updTreeview: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Form1.ToolStripProgressBar1.Value = 0
        End Try
    End Sub
    ''' <summary>
    ''' Adds or refreshes one customer's node. A record with no number or marked deleted returns
    ''' False and changes nothing. Otherwise the top-level node is found or created, and its
    ''' children are rebuilt with one line per filled field. Each line's tag names its field (key,
    ''' salut, title, sex, bday, strasse, plzort, email), and drag and drop reads these tags back.
    ''' Returns True unless an exception is logged.
    ''' </summary>
    Private Function addTreeviewAdr(ByVal sdt As StammPatDataStrk, ByVal refreshTV As Boolean, ByVal sortTV As Boolean,
                                    Optional ByVal andSelect As Boolean = False) As Boolean
        Dim newNode As TreeNode = Nothing, znode As TreeNode = Nothing, retval As Boolean = True, ii As Integer = 0
        Dim sortchild As Boolean = False
        If IsNothing(sdt.KdNr) Then Return False
        If sdt.deleted Then Return False
        Try
            If Len(sdt.KdNr) > 0 Then
                ' Matches an existing top-level node by number, or one without a number by display
                ' name. ii is incremented after the match, so the node found is at ii - 1.
                While Not sortchild And ii <= TreeView1.Nodes.Count - 1
                    If cvtNothingStr(TreeView1.Nodes(ii).Tag) = sdt.KdNr Or (cvtNothingStr(TreeView1.Nodes(ii).Tag).Length = 0 And TreeView1.Nodes(ii).Text = getName(sdt.NachName, sdt.Vorname)) Then
                        sortchild = True
                    End If
                    ii += 1
                End While

                If Not sortchild Then
                    ' The number also serves as the node's key in the collection. Image 0 is used
                    ' for both the normal and the selected state.
                    TreeView1.Nodes.Add(sdt.KdNr, getName(sdt.NachName, sdt.Vorname), 0, 0)
                    sortchild = False
                    ii = 0
                    While Not sortchild And ii <= TreeView1.Nodes.Count - 1
                        If TreeView1.Nodes(ii).Text = getName(sdt.NachName, sdt.Vorname) And cvtNothingStr(TreeView1.Nodes(ii).Tag).Length = 0 Then
                            sortchild = True
                        Else : ii += 1
                        End If
                    End While

                    ' The loop above found no node without a number carrying this text, so the
                    ' first such node is the one just added.
                    newNode = TreeView1.Nodes(ii)
                    newNode.Tag = sdt.KdNr
                    newNode.ToolTipText = St(250) & DelimDP & sdt.KdNr
                Else
                    newNode = TreeView1.Nodes(ii - 1)
                    newNode.Text = getName(sdt.NachName, sdt.Vorname)
                    ' All children are removed here and added again below, so updating a record does
                    ' not keep old values or duplicate its lines.
                    newNode.Nodes.Clear()
                End If

                ' The number line gets image 1, so it looks different from the field lines.
                If sdt.KdNr.Length > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.KdNr, 1, "key", "")
                If sdt.Salutation.Length > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.Salutation, 0, "salut", "")
                If sdt.Title.Length > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.Title, 0, "title", "")
                If sdt.Sex.Length > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.Sex, 0, "sex", "")
                ' The birthday line appears only when Val_ reads a value above zero from it.
                If Val_(sdt.BDay, True, True, False) > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.BDay, 0, "bday", "")
                If sdt.Strasse.Length > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.Strasse, 0, "strasse", "")
                ' Postal code and town share one line. When only one of them is set, the line
                ' carries a leading or trailing space.
                If sdt.Plz.Length > 0 Or sdt.Ort.Length > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.Plz & " " & sdt.Ort, 0, "plzort", "")
                If sdt.EMail.Length > 0 Then _
                    znode = AddTreeviewChild(newNode, sdt.EMail, 0, "email", "")
            End If
            If refreshTV Then TreeView1.Refresh()
            ' The sort runs only when the caller asks for it, so a bulk load sorts once.
            If sortTV Then SortNodes(TreeView1.Nodes, True, False, 1000, Nothing, False)
            Return retval
        Catch ex As Exception
            WriteLog("StammPat.addTreeviewAdr: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        saveRecord()
    End Sub

    ''' <summary>
    ''' Collects the form into a record and writes it only when it differs from oldSDt or
    ''' oldHistory, or when DatahasChanged is set. It runs before every selection change, on OK, on
    ''' Save, before New and on close, so it must write nothing when nothing changed. The number
    ''' comes from the selected top node's tag, or from its parent's tag when a field line is
    ''' selected.
    ''' </summary>
    Private Sub saveRecord()
        Try
            ScreenMousePointer(Me, MousePointer.hourglass)
            Dim sDt As StammPatDataStrk = initStammPatData()
            Dim newrecord As Boolean = False
            If Not IsNothing(TreeView1.SelectedNode) Then
                If TreeView1.SelectedNode.Level = 0 Then
                    sDt.KdNr = Trim(TreeView1.SelectedNode.Tag)
                Else
                    sDt.KdNr = Trim(TreeView1.SelectedNode.Parent.Tag)
                End If
            Else
                sDt.KdNr = cvtNothingStr(sDt.KdNr)
            End If

            ' Without a tree node that names a number and without a name there is nothing to save.
            ' Exit Sub still passes through Finally, so the pointer is reset.
            If sDt.KdNr.Length = 0 And Trim(tbNachname.Text & tbVorname.Text).Length = 0 Then Exit Sub

            sDt.Vorname = Trim(tbVorname.Text)
            sDt.NachName = Trim(tbNachname.Text)
            ' The mask's spaces are removed. An untouched birthday then leaves only its two
            ' separators, and '..' counts as no birthday.
            sDt.BDay = Trim(Replace(cvtNothingStr(tbBDay.Text), " ", ""))
            If sDt.BDay = ".." Then sDt.BDay = ""
            sDt.Sex = Trim(cbSex.Text)
            sDt.Strasse = Trim(tbStrasse.Text)
            sDt.Plz = Trim(tbPlz.Text)
            sDt.Ort = Trim(tbOrt.Text)
            sDt.Salutation = Trim(cbSalut.Text)
            sDt.Title = Trim(cbTitle.Text)
            sDt.EMail = Trim(tbEMail.Text)
            sDt.Mobile = Trim(tbMobile.Text)
            sDt.Tel = Trim(tbTel.Text)
            sDt.deleted = cbDeleted.Checked
            ' A new record (no node selected) gets its number here, so its history is stored under it.
            If sDt.KdNr.Length = 0 Then SaveMasterData(sDt, False)

            If oldSDt.KdNr <> sDt.KdNr Then newrecord = True
            ' Birthdays are compared without dots, so '01.02.1990' and '01021990' count as equal.
            If Trim(Replace(oldSDt.BDay, ".", "")) <> Replace(sDt.BDay, ".", "") Then newrecord = True
            If oldSDt.EMail <> sDt.EMail Then newrecord = True
            If oldSDt.NachName <> sDt.NachName Then newrecord = True
            If oldSDt.Ort <> sDt.Ort Then newrecord = True
            If oldSDt.Plz <> sDt.Plz Then newrecord = True
            If oldSDt.Salutation <> sDt.Salutation Then newrecord = True
            If oldSDt.Sex <> sDt.Sex Then newrecord = True
            If oldSDt.Strasse <> sDt.Strasse Then newrecord = True
            If oldSDt.Title <> sDt.Title Then newrecord = True
            If oldSDt.Vorname <> sDt.Vorname Then newrecord = True
            If oldSDt.deleted <> sDt.deleted Then newrecord = True
            If oldSDt.reminderlevel <> sDt.reminderlevel Then newrecord = True
            If oldSDt.Tel <> sDt.Tel Then newrecord = True
            If oldSDt.Mobile <> sDt.Mobile Then newrecord = True
            ' The history is compared as RTF, so a formatting change alone also counts.
            If oldHistory <> rtbHistory.Rtf Then newrecord = True

            ' DatahasChanged forces a write after a merge even when this form's fields match the
            ' baseline.
            If newrecord Or DatahasChanged Then
                ' On a name change, the hash of the new name is mapped to this number. For a
                ' record that had a name before, the hash of the old name is mapped to the same
                ' number too, so a lookup by either name finds it. The selected node is removed,
                ' and addTreeviewAdr below adds it again under the new name.
                If Not oldSDt.NachName = sDt.NachName Or Not oldSDt.Vorname = sDt.Vorname Then
                    Dim tmp As String = GetNamesHash(sDt.NachName, sDt.Vorname)
                    WriteToIniFile(StammDatenFile, "Keys", tmp, sDt.KdNr, 3, False, "", 0)

                    If (oldSDt.NachName & oldSDt.Vorname).Length > 0 Then
                        tmp = GetNamesHash(oldSDt.NachName, oldSDt.Vorname)
                        WriteToIniFile(StammDatenFile, "Keys", tmp, sDt.KdNr, 3, False, "", 0)
                        TreeView1.Nodes.Remove(TreeView1.SelectedNode)
                    End If
                    DatahasChanged = False
                End If

                ' The history is written only when a field or the history itself changed, not when
                ' DatahasChanged alone forced the save.
                If newrecord Then saveRTBHistory(sDt.KdNr, rtbHistory.Rtf)

                ' The tree is updated, with select requested, only when SaveMasterData returns
                ' True. The number label is set either way.
                If Not SaveMasterData(sDt, False) Then
                    lblKdNr.Text = sDt.KdNr
                Else
                    lblKdNr.Text = sDt.KdNr
                    addTreeviewAdr(sDt, True, True, True)
                End If
            End If
            DatahasChanged = False
            ' The baseline becomes what was just saved, so calling again with unchanged fields
            ' writes nothing.
            oldSDt = sDt
            oldHistory = rtbHistory.Rtf
        Catch ex As Exception
            WriteLog("StammPat.Ok_Button_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        Finally
            ScreenMousePointer(Me, MousePointer.normal)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel does not discard edits: Close raises FormClosing, which saves the open record.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        Catch ex As Exception
            WriteLog("StammPat.Cancel_Button_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets every caption, list and help text. On error, the failing line is logged and Resume Next
    ''' continues with the following line, so one missing text does not leave the rest untranslated.
    ''' </summary>
    Private Sub SetLanguage()
        On Error GoTo L0

        r2lControls(Me)
        AktualisierenToolStripMenuItem.Text = St(94)
        DeletePatToolStripMenuItem.Text = St(287)

        btnOk.Text = St(58)
        btnCancel.Text = St(157)
        btnRemove.Text = St(135)
        btnNew.Text = St(137)

        lblPatName.Text = St(235)
        lblPatPreName.Text = St(236)
        lblBDay.Text = St(237)
        lblSex.Text = St(238)
        ' In a MaskedTextBox mask, 0 is a required digit and a comma shows the culture's group
        ' separator. The birthday therefore reads as two, two and four digits split by that
        ' separator.
        tbBDay.Culture = cult
        tbBDay.Mask = "00,00,0000"
        lblStrasse.Text = St(239)
        lblPlzOrt.Text = St(240)
        lblSalut.Text = St(244)
        lblTitle.Text = St(245)
        lblEMail.Text = St(246)
        lblTel.Text = St(334)
        lblMobile.Text = St(335)

        gbHistory.Text = St(208)
        FindToolStripMenuItem.Text = St(9)
        lblKdNr.Font = mellanoFontBold

        lblKdNrDesc.Text = St(250) & DelimDP
        ' Each list text holds up to three entries separated by '|', and empty entries are
        ' skipped. The sex and salutation boxes are filled in the same way because their change
        ' handlers copy indexes between them.
        Dim st241() As String = Split(St(241), "|")
        If UBound(st241) >= 0 Then If st241(0).Length > 0 Then cbSex.Items.Add(st241(0))
        If UBound(st241) >= 1 Then If st241(1).Length > 0 Then cbSex.Items.Add(st241(1))
        If UBound(st241) >= 2 Then If st241(2).Length > 0 Then cbSex.Items.Add(st241(2))

        Dim st242() As String = Split(St(242), "|")
        If UBound(st242) >= 0 Then If st242(0).Length > 0 Then cbSalut.Items.Add(st242(0))
        If UBound(st242) >= 1 Then If st242(1).Length > 0 Then cbSalut.Items.Add(st242(1))
        If UBound(st242) >= 2 Then If st242(2).Length > 0 Then cbSalut.Items.Add(st242(2))

        Dim st243() As String = Split(St(243), "|")
        ' An empty first item lets index 0 mean no title, which fillMasterform selects for a
        ' record without one.
        cbTitle.Items.Add("")
        If UBound(st243) >= 0 Then If st243(0).Length > 0 Then cbTitle.Items.Add(st243(0))
        If UBound(st243) >= 1 Then If st243(1).Length > 0 Then cbTitle.Items.Add(st243(1))
        If UBound(st243) >= 2 Then If st243(2).Length > 0 Then cbTitle.Items.Add(st243(2))

        hp.SetHelpString(cbSalut, Sh(200))
        hp.SetHelpString(cbTitle, Sh(201))
        hp.SetHelpString(tbNachname, Sh(202))
        hp.SetHelpString(tbVorname, Sh(203))
        hp.SetHelpString(tbBDay, Sh(204))
        hp.SetHelpString(cbSex, Sh(205))
        hp.SetHelpString(tbEMail, Sh(206))
        hp.SetHelpString(tbStrasse, Sh(207))
        hp.SetHelpString(tbPlz, Sh(208))
        hp.SetHelpString(tbOrt, Sh(209))
        hp.SetHelpString(tbTel, Sh(210))
        hp.SetHelpString(tbMobile, Sh(211))
        hp.SetHelpString(cbDeleted, Sh(212))
        hp.SetHelpString(TreeView1, Sh(213))
        hp.SetHelpString(rtbHistory, Sh(214))
        hp.SetHelpString(btnNew, Sh(215))
        hp.SetHelpString(btnOk, Sh(216))
        hp.SetHelpString(btnCancel, Sh(217))
        hp.SetHelpString(btnRemove, Sh(218))

        AktualisierenToolStripMenuItem.ToolTipText = Sh(117)
        SaveToolStripMenuItem.ToolTipText = Sh(216)
        DeletePatToolStripMenuItem.ToolTipText = Sh(218)
        FindToolStripMenuItem.ToolTipText = Sh(219)

        Exit Sub
L0:
        WriteLog("StammPat.SetLanguage: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads the selected customer into the form. A top node without a tag gets a number from
    ''' splitName on its text, and that number is stored in the tag. A top node with a number is
    ''' read by number; one with an empty number is read by the names splitName gives. A field line
    ''' loads its parent's number. Without a number, Remove is disabled and the form is left as it
    ''' was.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim sdt As New StammPatDataStrk : sdt = initStammPatData()
        Try
            ScreenMousePointer(Me, MousePointer.hourglass)
            Dim allpatdata() As String = Nothing, rest As String = "", allKeyInfos As String = "", cKeyData As String = ""
            If Not IsNothing(TreeView1.SelectedNode) Then
                If TreeView1.SelectedNode.Level = 0 Then
                    If IsNothing(TreeView1.SelectedNode.Tag) Then
                        sdt = splitName(TreeView1.SelectedNode.Text, True)
                        TreeView1.SelectedNode.Tag = sdt.KdNr
                    End If
                End If
                If Not TreeView1.SelectedNode.Tag = Nothing Then
                    btnRemove.Enabled = True
                    If TreeView1.SelectedNode.Level = 0 Then
                        If TreeView1.SelectedNode.Tag.ToString().Length > 0 Then
                            sdt = GetMasterData(TreeView1.SelectedNode.Tag.ToString(), "", "")
                        Else
                            sdt = splitName(TreeView1.SelectedNode.Text, True)
                        End If
                    ElseIf TreeView1.SelectedNode.Level = 1 Then
                        sdt.KdNr = TreeView1.SelectedNode.Parent.Tag
                        sdt.NachName = ""
                        sdt.Vorname = ""
                    End If
                    fillMasterform(sdt.KdNr, sdt.NachName, sdt.Vorname)
                    ' Expanding the node shows its field lines under the customer.
                    If Not TreeView1.SelectedNode.IsExpanded Then TreeView1.SelectedNode.Expand()
                Else : btnRemove.Enabled = False
                End If
            End If
        Catch ex As Exception
            WriteLog("StammPat.Treeview1_AfterSelect: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        Finally
            ScreenMousePointer(Me, MousePointer.normal)
        End Try
    End Sub
    ''' <summary>
    ''' Reads one record, by number when one is given and otherwise by surname and first name. It
    ''' fills every field and the history, then stores both as the baseline that saveRecord compares
    ''' against.
    ''' </summary>
    Private Sub fillMasterform(KdNr As String, NachName As String, VorName As String)
        Try
            ScreenMousePointer(Me, MousePointer.hourglass)
            Dim sdt As StammPatDataStrk = initStammPatData()
            If KdNr.Length > 0 Then
                sdt = GetMasterData(KdNr, "", "")
            Else
                sdt = GetMasterData(KdNr, NachName, VorName)
            End If
            ' Baseline taken before the boxes are filled, so the values written into them do not
            ' count as edits.
            oldSDt = sdt

            lblKdNr.Text = sdt.KdNr
            tbVorname.Text = sdt.Vorname
            tbNachname.Text = sdt.NachName
            tbBDay.Text = sdt.BDay
            cbSex.Text = sdt.Sex
            tbStrasse.Text = sdt.Strasse
            tbPlz.Text = sdt.Plz
            tbOrt.Text = sdt.Ort
            ' An empty salutation clears the choice, and the salutation handler then clears the
            ' sex box too.
            If sdt.Salutation.Length > 0 Then : cbSalut.Text = sdt.Salutation
            Else : cbSalut.SelectedIndex = -1
            End If

            If sdt.Title.Length > 0 Then : cbTitle.Text = sdt.Title
            Else : cbTitle.SelectedIndex = 0
            End If

            tbEMail.Text = sdt.EMail
            tbMobile.Text = sdt.Mobile
            tbTel.Text = sdt.Tel

            cbDeleted.Checked = sdt.deleted

            ' Baseline for the history is read back from the box after loading, so it holds the
            ' box's RTF and not the stored text, and the two compare equal in saveRecord.
            rtbHistory.Rtf = loadRTBHistory(sdt.KdNr)
            oldHistory = rtbHistory.Rtf
        Catch ex As Exception
            WriteLog("StammPat.fillMasterform: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        Finally
            ScreenMousePointer(Me, MousePointer.normal)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the customer shown in the number label after a Yes. Spaces are stripped from the
    ''' number, and an empty number does nothing. On success the top-level node is removed whichever
    ''' level was selected, and the form is cleared for a new record.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Try
            Dim antwort As MsgBoxResult, tmpKDNr As String
            tmpKDNr = lblKdNr.Text

            antwort = MsgBox_(mellanoFontMSG, St(136) & vbCrLf & tmpKDNr, MsgBoxO, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question, 0)
            If antwort = MsgBoxResult.Yes Then
                ScreenMousePointer(Me, MousePointer.hourglass)
                tmpKDNr = Replace(tmpKDNr, " ", "")

                Select Case tmpKDNr
                    Case Is = ""
                    Case Else
                        If rmvMasterData(tmpKDNr) Then
                            cbDeleted.Checked = True
                            If TreeView1.SelectedNode.Level = 0 Then
                                TreeView1.SelectedNode.Remove()
                            ElseIf TreeView1.SelectedNode.Level = 1 Then
                                TreeView1.SelectedNode.Parent.Remove()
                            ElseIf TreeView1.SelectedNode.Level = 2 Then
                                TreeView1.SelectedNode.Parent.Parent.Remove()
                            End If
                            TreeView1.Refresh()
                            makeNewRecord()
                        Else
                            MsgBox_(mellanoFontMSG, "Could not delete record in Treeview !", MsgBoxO, MessageBoxButtons.OK, " ", MessageBoxIcon.None, 0)
                        End If
                End Select
            End If
        Catch ex As Exception
            WriteLog("StammPat.btnRemove_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        Finally
            ScreenMousePointer(Me, MousePointer.normal)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the record being left before the selection moves. AfterSelect then loads the new one,
    ''' so during this save the baseline still belongs to the old record. DragOver changes the
    ''' selection too, so this also runs while a node is dragged.
    ''' </summary>
    Private Sub TreeView1_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView1.BeforeSelect
        saveRecord()

    End Sub

    ''' <summary>
    ''' The current record is saved before the fields are cleared, so its edits are kept.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            saveRecord()
            makeNewRecord()
        Catch ex As Exception
            WriteLog("StammPat.btnNew_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the selection and every field, and resets both baselines. The next save then sees a
    ''' changed record, while an empty history does not count as a change. The number stays empty
    ''' until saveRecord gets one from SaveMasterData.
    ''' </summary>
    Private Sub makeNewRecord()
        TreeView1.SelectedNode = Nothing
        oldSDt = initStammPatData()
        lblKdNr.Text = ""
        tbVorname.Text = ""
        tbNachname.Text = ""
        tbBDay.Text = ""
        cbSex.SelectedIndex = -1
        tbStrasse.Text = ""
        tbPlz.Text = ""
        tbOrt.Text = ""
        cbSalut.SelectedIndex = -1
        cbTitle.SelectedIndex = -1
        tbEMail.Text = ""
        tbMobile.Text = ""
        tbTel.Text = ""
        rtbHistory.Clear()
        ' Baseline taken from the cleared box, so an empty history compares equal.
        oldHistory = rtbHistory.Rtf
        cbDeleted.Checked = False
        tbNachname.Focus()
    End Sub

    ''' <summary>
    ''' Selecting the whole text on focus lets typing replace the value. Each edit box below does
    ''' the same.
    ''' </summary>
    Private Sub tbNachname_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbNachname.GotFocus
        tbNachname.SelectionStart = 0
        tbNachname.SelectionLength = tbNachname.Text.Length
    End Sub

    Private Sub tbNachname_KeyUp(sender As Object, e As KeyEventArgs) Handles tbNachname.KeyUp
        ' Forwards to the shared key handler, as the other boxes, the buttons and the tree do.
        StammPat_KeyUp(sender, e)
    End Sub

    Private Sub tbVorname_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbVorname.GotFocus
        tbVorname.SelectionStart = 0
        tbVorname.SelectionLength = tbVorname.Text.Length
    End Sub
    Private Sub tbVorname_KeyUp(sender As Object, e As KeyEventArgs) Handles tbVorname.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub

    Private Sub tbBDay_KeyUp(sender As Object, e As KeyEventArgs) Handles tbBDay.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub
    ''' <summary>
    ''' Warns when the birthday is not a valid date string. The text is kept and focus still moves
    ''' on.
    ''' </summary>
    Private Sub tbBDay_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbBDay.LostFocus
        If Not ChkDateStr(tbBDay.Text) Then _
            MsgBox_(mellanoFontMSG, St(158), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
    End Sub

    Private Sub tbStrasse_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbStrasse.GotFocus
        tbStrasse.SelectionStart = 0
        tbStrasse.SelectionLength = tbStrasse.Text.Length
    End Sub
    Private Sub tbStrasse_KeyUp(sender As Object, e As KeyEventArgs) Handles tbStrasse.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub
    Private Sub tbPlz_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPlz.GotFocus
        tbPlz.SelectionStart = 0
        tbPlz.SelectionLength = tbPlz.Text.Length
    End Sub
    Private Sub tbPlz_KeyUp(sender As Object, e As KeyEventArgs) Handles tbPlz.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub

    Private Sub tbOrt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbOrt.GotFocus
        tbOrt.SelectionStart = 0
        tbOrt.SelectionLength = tbOrt.Text.Length
    End Sub
    Private Sub tbOrt_KeyUp(sender As Object, e As KeyEventArgs) Handles tbOrt.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub

    Private Sub tbEMail_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbEMail.GotFocus
        tbEMail.SelectionStart = 0
        tbEMail.SelectionLength = tbEMail.Text.Length
    End Sub
    Private Sub tbEMail_KeyUp(sender As Object, e As KeyEventArgs) Handles tbEMail.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub

    Private Sub tbmobile_GotFocus(ByVal sender As Object, e As EventArgs) Handles tbMobile.GotFocus
        tbMobile.SelectionStart = 0
        tbMobile.SelectionLength = tbMobile.Text.Length
    End Sub
    Private Sub tbMobile_KeyUp(sender As Object, e As KeyEventArgs) Handles tbMobile.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub
    Private Sub tbTel_GotFocus(ByVal sender As Object, e As EventArgs) Handles tbTel.GotFocus
        tbTel.SelectionStart = 0
        tbTel.SelectionLength = tbTel.Text.Length
    End Sub
    Private Sub tbTel_KeyUp(sender As Object, e As KeyEventArgs) Handles tbTel.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub

    Private Sub btnNew_KeyUp(sender As Object, e As KeyEventArgs) Handles btnNew.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub
    Private Sub btnRemove_KeyUp(sender As Object, e As KeyEventArgs) Handles btnRemove.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub
    ''' <summary>
    ''' Merges the dragged customer into the node selected under the pointer. After OK, the dragged
    ''' name's hash is mapped to the target's number. Every field line of the dragged node is passed
    ''' to StammPatSetValue for the target with True. A field the target has no line for is added as
    ''' a line and passed again with False; number lines are not added. The target is saved, and the
    ''' dragged record and its number references are removed.
    ''' </summary>
    Private Sub TreeView1_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView1.DragDrop
        If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then Exit Sub

        Dim ii, jj As Integer
        Dim alltag As String = ""
        Dim tagfound As Boolean = False
        Dim strg As String = ""

        Try
            ii = 0
            jj = 0
            alltag = ""
            tagfound = False
            strg = ""

            Dim dropNode As TreeNode, dragNode As TreeNode
            Dim tvw = DirectCast(sender, TreeView)
            dragNode = DirectCast(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            ' A dragged field line stands for its customer.
            If dragNode.Level = 1 Then dragNode = dragNode.Parent
            ' DragOver keeps the node under the pointer selected, so the selection is the drop
            ' target.
            dropNode = tvw.SelectedNode
            Dim rcvdnode As New StammPatDataStrk : rcvdnode = initStammPatData()
            Dim movnode As New StammPatDataStrk : movnode = initStammPatData()

            If Not dragNode Is dropNode Then


                ' With a number, both records are read by number; otherwise both are built from
                ' their node texts.
                If dragNode.Tag.ToString.Length > 0 Then
                    rcvdnode = GetMasterData(dragNode.Tag.ToString, "", "")
                    movnode = GetMasterData(dropNode.Tag.ToString, "", "")
                Else
                    rcvdnode = splitName(dragNode.Text, True)
                    movnode = splitName(dropNode.Text, True)
                End If

                Pause2(100)

                Dim dbmsgantwort As MsgBoxResult = MsgBox_(mellanoFontMSG, _
                                                           St(320) & vbLf & rcvdnode.KdNr & DelimDP & getName(rcvdnode.NachName, rcvdnode.Vorname) &
                                                           vbLf & movnode.KdNr & DelimDP & dropNode.Text, _
                                                           MsgBoxO, MessageBoxButtons.OKCancel, " ", MessageBoxIcon.Question, 0)
                If dbmsgantwort = MsgBoxResult.Ok Then
                    ' Lookups by the dragged name now lead to the target's number.
                    Dim tmp As String = GetNamesHash(rcvdnode.NachName, rcvdnode.Vorname)
                    WriteToIniFile(StammDatenFile, "Keys", tmp, dropNode.Tag.ToString, 3, False, "", 0)


                    For ii = 0 To dragNode.Nodes.Count - 1
                        alltag = cvtNothingStr(dragNode.Nodes(ii).Tag)
                        strg = dragNode.Nodes(ii).Text
                        StammPatSetValue(movnode, alltag, strg, True)
                        tagfound = False
                        ' Number lines are never added to the target, so it keeps its own number.
                        If Not LCase(alltag) = "key" And Not LCase(alltag) = "kdnr" Then
                            For jj = 0 To dropNode.Nodes.Count - 1
                                If cvtNothingStr(dropNode.Nodes(jj).Tag) = alltag Then tagfound = True
                            Next
                            If Not tagfound Then
                                dropNode.Nodes.Add(dragNode.Nodes(ii).Text)
                                alltag = cvtNothingStr(dragNode.Nodes(ii).Tag)
                                strg = dragNode.Nodes(ii).Text

                                StammPatSetValue(movnode, alltag, strg, False)
                            End If
                        End If
                    Next
                    SaveMasterData(movnode, False)
                    rmvMasterData(rcvdnode.KdNr)
                    rmvMasterDataKdNrRef(rcvdnode.KdNr)

                    ' The dragged customer is marked deleted above, so its node goes, with or without
                    ' its number line.
                    dragNode.Remove()
                    dropNode.EnsureVisible()
                    tvw.SelectedNode = dropNode
                    Application.DoEvents()
                    ' Marks the data as changed, so the next save writes and the next show
                    ' rebuilds the tree.
                    DatahasChanged = True
                    SomeDatahasChanged = True
                End If
            End If

        Catch ex As Exception
            WriteLog("StammPat.Treeview1_DragDrop: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only tree nodes can be dropped, and only as a move.
    ''' </summary>
    Private Sub TreeView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragEnter
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Selects the node under the pointer so DragDrop can read it as the target. Walking up that
    ''' node's parents refuses a drop onto the dragged node itself or onto any node below it. Each
    ''' selection change here runs saveRecord and then loads the node into the form.
    ''' </summary>
    Private Sub TreeView1_DragOver(ByVal sender As Object, _
                    ByVal e As System.Windows.Forms.DragEventArgs) _
                    Handles TreeView1.DragOver
        Try
            Application.DoEvents()
            If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then Exit Sub

            Dim tvw = CType(sender, TreeView)
            Dim targetPoint As Point = tvw.PointToClient(New Point(e.X, e.Y))
            Dim targetNode As TreeNode = tvw.GetNodeAt(targetPoint)

            If tvw.SelectedNode IsNot targetNode Then
                tvw.SelectedNode = targetNode

                Dim draggedNode = DirectCast(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
                Do While (targetNode IsNot Nothing)
                    If targetNode Is draggedNode Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If
                    targetNode = targetNode.Parent
                Loop
            End If

            e.Effect = DragDropEffects.Move
        Catch ex As Exception
            WriteLog("StammPat.Treeview1_DragOver:" & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub
    Private Sub TreeView1_ItemDrag(ByVal sender As Object, e As System.Windows.Forms.ItemDragEventArgs) Handles TreeView1.ItemDrag
        ' Starts a move that carries the node itself. DragEnter, DragOver and DragDrop read it
        ' back by its type name.
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
    Private Sub TreeView1_KeyUp(sender As Object, e As KeyEventArgs) Handles TreeView1.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub

    Private Sub rtbHistory_KeyUp(sender As Object, e As KeyEventArgs) Handles rtbHistory.KeyUp
        StammPat_KeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' Choosing one of the first two sexes selects the salutation at the same index. A third or
    ''' later choice leaves the salutation as it is.
    ''' </summary>
    Private Sub cbSex_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSex.SelectedIndexChanged
        If cbSex.SelectedIndex < 2 Then cbSalut.SelectedIndex = cbSex.SelectedIndex
    End Sub

    ''' <summary>
    ''' Copies the salutation index to the sex box, -1 included, so clearing the salutation also
    ''' clears the sex.
    ''' </summary>
    Private Sub cbSalut_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSalut.SelectedIndexChanged
        cbSex.SelectedIndex = cbSalut.SelectedIndex
    End Sub

    Private Sub cbTitle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTitle.SelectedIndexChanged
        cbTitle.SelectedIndex = cbTitle.SelectedIndex
    End Sub

    Private Sub AktualisierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AktualisierenToolStripMenuItem.Click
        updTreeview()
    End Sub

    Private Sub TreeView1_MouseHover(sender As Object, e As EventArgs) Handles TreeView1.MouseHover
    End Sub

    ''' <summary>
    ''' Acts as a splitter at the tree's right edge. minX is the pointer's position measured from
    ''' the form's left edge, offset by the tree's left. Example: tree width 200 gives the band 190
    ''' to 215, both ends excluded.
    ''' </summary>
    Private Sub TreeView1_MouseMove(sender As Object, e As MouseEventArgs) Handles TreeView1.MouseMove
        Dim minX As Integer = MousePosition.X - Me.Left + TreeView1.Left
        Dim von As Integer = TreeView1.Width - 10
        Dim bis As Integer = TreeView1.Width + 15

        ' Inside the band the pointer shows a splitter, and with the left button held the tree
        ' takes minX as its width. The rest of the layout follows on MouseUp.
        If minX > von And minX < bis Then
            ScreenMousePointer(Me, MousePointer.vSplit)
            If e.Button = Windows.Forms.MouseButtons.Left Then
                TreeView1.Width = minX
            End If
        Else
            ScreenMousePointer(Me, MousePointer.normal)
        End If

    End Sub

    ''' <summary>
    ''' A right click opens the context menu. Any other button re-lays out the form, which completes
    ''' a splitter drag.
    ''' </summary>
    Private Sub TreeView1_MouseUp(sender As Object, e As MouseEventArgs) Handles TreeView1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip1.Show(MousePosition)
        Else
            formResize()
        End If
    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        saveRecord()
    End Sub

    Private Sub FindToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FindToolStripMenuItem.Click
        FindinStammpat(True)
    End Sub

    ''' <summary>
    ''' Searches the tree for a node matching the term, starting after the selected node. A new term
    ''' is asked for on Ctrl+F or when none is stored, with the last confirmed term as the default.
    ''' The found node is expanded so its fields show.
    ''' </summary>
    Private Sub FindinStammpat(ByVal neuEingeben As Boolean)
        If neuEingeben Or dsearchStr.Length = 0 Then dsearchStr = InputBox(St(149), St(9), searchStr)
        If dsearchStr.Length > 0 Then
            searchStr = dsearchStr
            Dim selNodeidx As Integer = 0
            ' Starting one past the selected index lets F3 step on to the next match instead of
            ' finding the same node again.
            If Not IsNothing(TreeView1.SelectedNode) Then selNodeidx = TreeView1.SelectedNode.Index + 1
            If Not FindnSelectNode(TreeView1, searchStr, False, CompareMethod.Text, selNodeidx, False) Then
                MsgBox_(mellanoFontMSG, """" & dsearchStr & """" & vbLf & St(12), MsgBoxO, MessageBoxButtons.OK, "", MessageBoxIcon.Information, 0)
            End If
            If Not IsNothing(TreeView1.SelectedNode) Then TreeView1.SelectedNode.Expand()
        End If
    End Sub

    ''' <summary>
    ''' Searches the history text with the term from the same prompt the tree search uses.
    ''' </summary>
    Private Sub FindinRTB(ByVal neuEingeben As Boolean)
        If neuEingeben Or dsearchStr.Length = 0 Then dsearchStr = InputBox(St(149), St(9), searchStr)
        If dsearchStr.Length > 0 Then
            searchStr = dsearchStr
            ' The start position is the tree's selected index plus one, passed through MussLTInt
            ' together with the text length.
            Dim selNodeidx As Integer = MussLTInt(GetTViewSelectedIndex(TreeView1) + 1, rtbHistory.TextLength)
            ' Find returns -1 when there is no match from that position, so the search is repeated
            ' from the start of the text.
            If (rtbHistory.Find(searchStr, selNodeidx, RichTextBoxFinds.None) < 0) Then
                rtbHistory.Find(searchStr, 0, RichTextBoxFinds.None)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the shown customer deleted after confirmation, unless a top node in the main form's
    ''' tree carries the same number. In that case only message St(288) is shown. The record is
    ''' saved with deleted set rather than removed, so addTreeviewAdr and the tree rebuild skip it.
    ''' </summary>
    Private Sub DeletePatToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeletePatToolStripMenuItem.Click
        Try
            If Not IsNothing(TreeView1.SelectedNode) Then
                Dim ii As Integer = 0, cnt As Integer = Form1.TreeView1.Nodes.Count, idfnd As Boolean = False, pKdNR As String = ""
                ' Looks for the label's number among the tags of the main form's top-level nodes
                ' and stops at the first match.
                While ii <= cnt - 1 And idfnd = False
                    pKdNR = cvtNothingStr(Form1.TreeView1.Nodes(ii).Tag.ToString())
                    If pKdNR = lblKdNr.Text Then
                        idfnd = True
                    Else : ii += 1
                    End If
                End While
                If idfnd Then
                    MsgBox_(mellanoFontMSG, St(288), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
                Else
                    Dim dbmsgantwort As MsgBoxResult
                    Dim mstr As StammPatDataStrk = GetMasterData(lblKdNr.Text, "", "")

                    dbmsgantwort = MsgBox_(mellanoFontMSG, getName(mstr.NachName, mstr.Vorname) & vbLf & St(287) & " ?", _
                                           Me, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question, 0)

                    If dbmsgantwort = MsgBoxResult.Yes Then
                        TreeView1.Nodes.Remove(TreeView1.SelectedNode)
                        ' Only the deleted flag changes, and the rest of the record is saved as it
                        ' was read.
                        mstr.deleted = True
                        SaveMasterData(mstr, False)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteLog("StammPat.DeletePatToolStripMenuItem_click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

End Class
