''' <summary>
''' Shows a dialog for choosing or typing a patient name and picking one of two options, optRA or
''' optLA, and hands the outcome back through the public fields strResult and optEye. The
''' constructor fills the name combo from the shared Patienten list. Shown lays out the controls and
''' fills in hint text or PreSelectName. The OK click checks the input, builds strResult and
''' registers new names in Form1.cmbPatient. FormClosing blocks closing while a name is set but no
''' option is checked. The module-level flags seperateName and OnlyNoInPName switch between a single
''' name field and separate surname and first-name fields, and restrict typing to numbers.
''' </summary>
Public Class frmPatient
    Public strResult As String = ""
    Public optEye As Integer = 0
    ''' <summary>
    ''' Used in Shown both as the OK caption and, with "..." appended, as the window title; Shown
    ''' replaces it with St(078) when formUse = 1.
    ''' </summary>
    Public btnokText As String = St(112)
    Public PreSelectName As String = ""
    ''' <summary>
    ''' Only the value 1 is tested: it hides both option buttons and copies their checked state from
    ''' Form1.RA and Form1.LA.
    ''' </summary>
    Public formUse As Integer = 0
    ''' <summary>
    ''' Captured in Shown from Form.ActiveForm and passed as owner to the OK-click message boxes.
    ''' </summary>
    Dim MsgBoxO As Form
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Opacity = WinOpacity

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        cmbPats.Items.Clear()
        ' Any failing step is logged and execution resumes at the next statement, so the dialog
        ' still opens with whatever names were loaded.
        On Error GoTo L0
        r2lControls(Me)
        cmbPats.Items.Clear()
        cmbPatsVornamen.Items.Clear()
        ' Patienten is shared and reread from PatNamesFile only when it is Nothing or empty;
        ' otherwise the loaded list is reused.
        If Patienten Is Nothing Then
            Patienten = GetTextFile2Array(PatNamesFile, enumEncryption.enc_aes, clsCrypto.Byte2Txt(aesKey))
        ElseIf Patienten.Length < 1 Then
            Patienten = GetTextFile2Array(PatNamesFile, enumEncryption.enc_aes, clsCrypto.Byte2Txt(aesKey))
        End If
        Dim PatIndx As Integer
        Dim FoundIndx As Integer = 0

        Dim strArr() As String = Nothing
        For PatIndx = 0 To Patienten.Count - 1
            ' In separate-name mode only the part before the first DelimNames delimiter is listed,
            ' once, because FindStringExact skips duplicates; with D as the delimiter, entries
            ' "ADB" and "ADC" give the single item "A", and entries without a delimiter are
            ' skipped.
            If seperateName = True Then
                strArr = Split(Patienten(PatIndx), DelimNames)
                If strArr.Length > 1 Then
                    FoundIndx = cmbPats.FindStringExact(strArr(0))
                    If FoundIndx = -1 Then cmbPats.Items.Add(strArr(0))
                End If
            Else
                ' In single-field mode whole entries are added without a duplicate check; only
                ' empty entries are skipped.
                If Patienten(PatIndx).Length > 0 Then
                    cmbPats.Items.Add(Patienten(PatIndx))
                End If
            End If

        Next PatIndx
        ' Runs after filling so the initial foreground colour matches whether the text is a hint.
        selColor()
        cmbPats.Focus()
        cmbPats.TabIndex = 0
        cmbPatsVornamen.TabIndex = 1

        Exit Sub
L0:
        WriteLog("frmPatient.New: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Private Sub FormResize()
        'Resize
        On Error GoTo L0
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.StartPosition = FormStartPosition.Manual
        Dim tmpStr As String
        Dim ROW_FIRSTBTN As Integer = 0
        Me.Width = 465
        cmbPats.Top = 10
        cmbPats.Left = 10
        ' ROW_FIRSTBTN is the row for the option buttons: 15 pixels under cmbPats, or under
        ' cmbPatsVornamen when names are separate (that step reuses cmbPats.Height as the second
        ' combo's height).
        ROW_FIRSTBTN = cmbPats.Top + cmbPats.Height + 15
        cmbPats.Width = Me.Width - 2 * 20
        If seperateName Then
            cmbPatsVornamen.Visible = True
            Me.Height = 240
            cmbPatsVornamen.Width = cmbPats.Width
            cmbPatsVornamen.Left = cmbPats.Left
            cmbPatsVornamen.Visible = True
            cmbPatsVornamen.Top = cmbPats.Top + cmbPats.Height + 20
            ROW_FIRSTBTN = cmbPatsVornamen.Top + cmbPats.Height + 20
        Else
            cmbPatsVornamen.Visible = False
        End If
        tmpStr = ReadFromIniFile(localinifile, "frmPatient", "WinSize", "0,0,0,0", IniRetVal.Text, "", 0)
        tmpStr = SpanS(tmpStr, ",", CompareMethod.Binary, InStr(tmpStr, ",") + 1, False) & "," & Me.Width & "," & Me.Height
        optRA.Top = ROW_FIRSTBTN
        optLA.Top = ROW_FIRSTBTN
        btnOK.Top = optRA.Top + optRA.Height + 15
        btnCan.Top = btnOK.Top
        ' With Width 465, OK is 465*2/4 = 232.5, stored as 232; Cancel is 232/3*2 ≈ 154.7, stored
        ' as 155, and its left edge is 10+425-155 = 280, so it lines up with the right edge of
        ' cmbPats.
        btnOK.Width = Me.Width * 2 / 4
        btnCan.Width = btnOK.Width / 3 * 2
        btnCan.Left = cmbPats.Width + cmbPats.Left - btnCan.Width
        ' The height is fitted to the button row plus padding and title bar, and then the border
        ' is set back to FixedDialog.
        Me.Height = (btnOK.Top + btnOK.Height) + winPadding + FormTitlebarHeight + 10
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Exit Sub
L0:
        WriteLog("frmPatient.FormResize: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    Private Sub frmPatient_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        ' Restores the saved position before Shown recalculates the size in FormResize.
        SetWinSizePos(Me, "frmPatient", "WinSize", "0,0", False)
    End Sub

    Private Sub frmPatient_Shown(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Shown
        FormResize()
        Dim tmpStr As String = ""
        On Error GoTo L0

        ' The text is captured before any defaults are set; hint text or PreSelectName is applied
        ' only when the combo starts empty.
        tmpStr = cmbPats.Text
10:     btnCan.Text = St(069)
20:     optRA.Text = St(021)
30:     optLA.Text = St(020)
40:     optRA.Checked = False
50:     optLA.Checked = False
60:     If formUse = 1 Then
70:         optRA.Visible = False
80:         optLA.Visible = False
90:         optRA.Checked = Form1.RA.Checked
100:        optLA.Checked = Form1.LA.Checked
110:        btnokText = St(078)
        End If
120:    If seperateName Then
130:        cmbPatsVornamen.Visible = True
        End If
140:    If tmpStr.Length = 0 Then
150:        If PreSelectName.Length = 0 Then
160:            If seperateName Then
170:                cmbPats.Text = St(235)
180:                cmbPatsVornamen.Text = St(236)
                Else
200:                If OnlyNoInPName Then
210:                    cmbPats.Text = "123456"
                    Else
220:                    cmbPats.Text = St(074) '"Patient hinweis
                    End If
                End If
            Else
230:            If seperateName Then
240:                Dim MSD As StammPatDataStrk = splitName((PreSelectName), False)
250:                cmbPats.Text = MSD.NachName
260:                cmbPatsVornamen.Text = MSD.Vorname
                Else
270:                cmbPats.Text = PreSelectName
                End If
            End If
280:        cmbPats.SelectionStart = 0
            ' Selects the whole text so that the first keystroke replaces the hint or preselected
            ' name.
            cmbPats.SelectionLength = cmbPats.Text.Length
        End If
290:    btnOK.Text = btnokText

300:    Me.Text = btnokText + "..."
310:    MsgBoxO = Form.ActiveForm
        Exit Sub
L0:
        ' Err.Erl reports the numeric line label (10 to 310) inside Shown where the error
        ' happened.
        WriteLog("frmPatient.Activated: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        On Error GoTo L0
        Dim EditResult As MsgBoxResult = MsgBoxResult.Yes
        ' In separate mode an empty first name triggers the St(305) yes/no prompt; answering No
        ' marks the result "cancel" and the rest of the handler is skipped.
        If seperateName And cmbPatsVornamen.Text.Length = 0 Then
            strResult = ""
            EditResult = MsgBox_(mellanoFontMSG, St(305), Me, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question, 0)
            If EditResult = MsgBoxResult.No Then strResult = "cancel"
        End If
        ' A name is built only when one of the option buttons is checked and the first-name prompt
        ' was not declined.
        If (optRA.Checked Or optLA.Checked) And strResult <> "cancel" Then
            If optRA.Checked Then optEye = 1
            If optLA.Checked Then optEye = 2
            ' A combo text equal to the window title counts as no name.
            If cmbPats.Text = Me.Text Then
                strResult = ""
            Else
                If seperateName Then
                    strResult = getName((cmbPats.Text), cmbPatsVornamen.Text)
                    ' If both fields still hold their hint texts, St(304) asks for confirmation:
                    ' No cancels and resets optEye to 0, Yes leaves an empty result, meaning no
                    ' patient.
                    If cmbPatsVornamen.Text = St(236) And cmbPats.Text = St(235) Then
                        EditResult = MsgBox_(mellanoFontMSG, St(304), MsgBoxO, MessageBoxButtons.YesNo, St(039), MessageBoxIcon.Information, 0)    '"Keine Patient wählen" / Abbrechen  / Ignorieren
                        If EditResult = MsgBoxResult.No Then
                            optEye = 0
                            strResult = "cancel"
                        Else
                            strResult = ""
                        End If
                    End If
                Else
                    strResult = formatNameText((cmbPats.Text), 0)
                    ' In single-field mode the hint values checked are the joined hint pair,
                    ' St(074), and "123456" when OnlyNoInPName is set.
                    If cmbPats.Text = getName(St(235), St(236)) Or cmbPats.Text = St(074) Or (OnlyNoInPName And cmbPats.Text = "123456") Then
                        EditResult = MsgBox_(mellanoFontMSG, St(304), MsgBoxO, MessageBoxButtons.YesNo, St(039), MessageBoxIcon.Information, 0)    '"Keine Patient wählen" / Abbrechen  / Ignorieren
                        If EditResult = MsgBoxResult.No Then
                            optEye = 0
                            strResult = "cancel"
                        Else
                            strResult = ""
                        End If
                    End If
                End If
                ' EditResult stays Yes when no prompt was shown; a new name is added to both
                ' Form1.cmbPatient and Patienten, and an existing one is selected through
                ' chgCmbPatname.
                If EditResult = MsgBoxResult.Yes Then
                    If strResult.Length > 0 Then
                        Dim listIndx As Integer = Form1.cmbPatient.FindStringExact(strResult)
                        If listIndx = -1 Then
                            Form1.cmbPatient.Items.Add(strResult)
                            add2Patienten(Form1, strResult)
                        Else
                            chgCmbPatname(Form1, strResult)
                        End If
                        Dim strLoad As StammPatDataStrk = splitName(strResult, True)
                        strLoad = GetMasterData("", strLoad.NachName, strLoad.Vorname)
                    End If
                End If
            End If
        Else
            ' With no option checked, strResult still receives the formatted name and St(336) is
            ' shown; FormClosing then sees a non-empty result with no option checked and keeps the
            ' dialog open.
            If strResult <> "cancel" Then
                optEye = 0
                strResult = formatNameText((cmbPats.Text), 0)
                MsgBox_(mellanoFontMSG, St(336), MsgBoxO, MessageBoxButtons.OK, St(039), MessageBoxIcon.Information, 0)    '"Auge wählen"
            End If
        End If
        ' Writes optEye back to the option buttons, which matters when the dialog was reached with
        ' formUse = 1.
        If optEye = 1 Then optRA.Checked = True
        If optEye = 2 Then optLA.Checked = True
        ' "cancel" is only an internal marker; callers see an empty string.
        If strResult = "cancel" Then strResult = ""
        Exit Sub
L0:
        WriteLog("frmPatient.btnOk_click: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub


    Private Sub cmbPats_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cmbPats.DrawItem
        ' St(235) is the hint text passed to ComboBoxColor for the surname list.
        ComboBoxColor(cmbPats, sender, e, Nothing, Nothing, St(235))
        Exit Sub
    End Sub
    Private Sub cmbPats_GotFocus(sender As Object, e As EventArgs) Handles cmbPats.GotFocus
        Try
            selColor()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmbPats_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbPats.KeyPress
        ' Allows backspace, digits (Keys.D0 to Keys.D9 are codes 48 to 57, the same as the ASCII
        ' digits) and codes 45 and 46, that is "-" and "."; setting Handled discards every other
        ' key.
        If OnlyNoInPName Then
            If Asc(e.KeyChar) = Keys.Back Then Exit Sub
            If (Asc(e.KeyChar) >= Keys.D0 And Asc(e.KeyChar) <= Keys.D9) Or (Asc(e.KeyChar) >= 45 And Asc(e.KeyChar) <= 46) Then
                e.Handled = 0
            Else
                e.Handled = 1
            End If
        End If
    End Sub
    Private Sub cmbPats_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPats.LostFocus
        Try
            ' After trimming, an empty field is refilled with the hint that fits the current mode,
            ' so the field never stays blank.
            cmbPats.Text = Trim(cmbPats.Text)
            If cmbPats.Text.Length = 0 Then
                If seperateName Then
                    cmbPats.Text = St(235)  'Nachname
                Else
                    If OnlyNoInPName Then
                        cmbPats.Text = "123456"
                    Else
                        cmbPats.Text = St(074)  'Patient
                    End If
                End If
            End If
            selColor()
        Catch ex As Exception
            WriteLog("frmPatient.cmbPats_LostFocus: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    Private Sub btnCan_Click(sender As Object, e As EventArgs) Handles btnCan.Click
        ' An empty result lets FormClosing allow the close.
        strResult = ""
    End Sub

    Private Sub frmPatient_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled when a name is set but neither option is checked; the position and
        ' size are still saved either way.
        If strResult.Length > 0 Then
            If Not optRA.Checked And Not optLA.Checked Then
                e.Cancel = 1
            End If
            If strResult = "cancel" Then
                e.Cancel = 1
            End If
        End If
        ' Saved as Top,Left,Width,Height under frmPatient/WinSize.
        Dim ln As String = Me.Top & "," & Me.Left & "," & Me.Width & "," & Me.Height
        WriteToIniFile(localinifile, "frmPatient", "WinSize", ln, 3, False, "", 0)
    End Sub

    Private Sub cmbPatsVornamen_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cmbPatsVornamen.DrawItem
        ComboBoxColor(cmbPatsVornamen, sender, e, Nothing, Nothing, St(236))
    End Sub
    Private Sub cmbPatsVornamen_GotFocus(sender As Object, e As EventArgs) Handles cmbPatsVornamen.GotFocus
        ' Rebuilds the first-name list from the Patienten entries whose trimmed surname part
        ' equals the trimmed cmbPats text, skipping missing or empty first names and duplicates,
        ' and then selects the first item.
        Dim CmbPatsIndx As Integer = 0
        Dim strArr() As String = Nothing
        Try
            If cmbPats.Text.Length > 0 Then
                cmbPatsVornamen.Items.Clear()
                If Patienten IsNot Nothing Then
                    For CmbPatsIndx = 0 To UBound(Patienten)
                        ' Split always returns at least one element, so strArr(0) is read before
                        ' the length check without failing.
                        strArr = Split(Patienten(CmbPatsIndx), DelimNames)
                        'strArr(1).length>0 wegen text from Gui in DelimName
                        If strArr(0).Trim = cmbPats.Text.Trim AndAlso strArr.Length > 1 AndAlso strArr(1).Length > 0 AndAlso cmbPatsVornamen.FindStringExact(strArr(1)) = -1 Then
                            cmbPatsVornamen.Items.Add(strArr(1))
                        End If
                    Next
                End If
            End If
            If cmbPatsVornamen.Items.Count > 0 Then cmbPatsVornamen.SelectedIndex = 0
        Catch ex As Exception
            WriteLog("frmPatient.cmbPatsVornamen_GotFocus: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub
    Private Sub cmbPatsVornamen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPatsVornamen.LostFocus
        Try
            cmbPatsVornamen.Text = Trim(cmbPatsVornamen.Text)
            If seperateName Then selColor()
        Catch ex As Exception
            WriteLog("frmPatient.cmbPatsVornamen_LostFocus: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    Private Sub cmbPatsVornamen_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPatsVornamen.TextChanged
        If cmbPatsVornamen.Text.Length > 0 Then selColor()
    End Sub
    Private Sub cmbPats_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPats.TextChanged
        ' Changing the surname clears the first name and its items, so first names of another
        ' surname don't linger.
        If cmbPatsVornamen.Text.Length > 0 Then
            cmbPatsVornamen.Items.Clear()
            cmbPatsVornamen.Text = ""
            selColor()
        End If
    End Sub
    ''' <summary>
    ''' Fields showing their hint text, or the sample "123456" in the surname or single field, get
    ''' colHintText; any other text gets colText.
    ''' </summary>
    Private Sub selColor()
        If seperateName Then
            If (cmbPats.Text <> St(235)) And (cmbPats.Text <> "123456") Then
                cmbPats.ForeColor = colText
            Else
                cmbPats.ForeColor = colHintText
            End If
            If cmbPatsVornamen.Text <> St(236) Then
                cmbPatsVornamen.ForeColor = colText
            Else
                cmbPatsVornamen.ForeColor = colHintText
            End If
        Else
            If (cmbPats.Text <> St(074)) And (cmbPats.Text <> "123456") Then
                Me.cmbPats.ForeColor = colText
            Else
                Me.cmbPats.ForeColor = colHintText
            End If
        End If
    End Sub
End Class
