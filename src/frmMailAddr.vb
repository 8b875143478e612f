''' <summary>
''' Dialog that lets the user pick or type an email address and hands it back through the shared
''' MailAddRet field. The constructor lays out the controls from the label's width and fills the
''' sorted combo box with the valid addresses read line by line from myPartnerMailAddrFiNa. OK
''' validates the text, appends it to that file when no stored line matches it case-insensitively,
''' and closes with DialogResult.OK. Cancel clears MailAddRet instead. The window position is saved
''' to the local ini file on closing and restored on Shown, which also preselects the last
''' MailAddRet.
''' </summary>
Public Class frmMailAddr

    ''' <summary>
    ''' Shared, so the value outlives each dialog instance: callers read it after closing, and the
    ''' next Shown preselects it.
    ''' </summary>
    Public Shared MailAddRet As String = ""
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Label1.AutoSize = True
        Me.Text = St(207)

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Label1.AutoSize = True
        Label1.Text = St(75)
        Label1.Font = app4eyesFontBold
        Me.Width = Label1.Left + Label1.Width + 40
        btnCancel.Text = St(69)
        btnOk.Text = St(65)
        ' Splits the width left after a 60-pixel margin between the two buttons, e.g. Width 340
        ' gives two buttons 140 wide.
        btnCancel.Width = (Me.Width - 60) / 2
        btnOk.Width = btnCancel.Width
        btnOk.Left = btnCancel.Left + btnCancel.Width + 40
        cmbAddr.Top = Label1.Top + Label1.Height + 10
        cmbAddr.Font = app4eyesFont
        btnCancel.Top = cmbAddr.Top + cmbAddr.Height + 30
        btnOk.Top = btnCancel.Top
        Me.Height = btnCancel.Top + btnCancel.Height + 70
        cmbAddr.Width = btnOk.Left + btnOk.Width
        ' Overrides the label-based width set earlier, so the form now follows the combo box,
        ' which spans both buttons.
        Me.Width = cmbAddr.Width + 30
        cmbAddr.Sorted = True
        Dim s As String, S1() As String
        s = GetTextFile(myPartnerMailAddrFiNa, 8, True, vbLf)
        S1 = Split(s, vbLf)
        For i As Integer = 0 To UBound(S1)
            ' Blank or malformed lines from the file are dropped here.
            If clsNetwork.IsEmail(S1(i)) = True Then
                cmbAddr.Items.Add(S1(i))
            End If
        Next
        s = Nothing
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        MailAddRet = cmbAddr.Text
        If clsNetwork.IsEmail(MailAddRet) = True Then
            Dim s As String
            s = GetTextFile(myPartnerMailAddrFiNa, 8, True, vbLf)
            ' Case-insensitive comparison against each stored line; any match skips the append.
            Dim found As Boolean = False
            For Each line As String In Split(s, vbLf)
                If String.Compare(line.Trim(), MailAddRet, True) = 0 Then found = True
            Next
            If Not found Then
                ' Written with vbCrLf but read back split on vbLf, so the Trim in the comparison
                ' above strips the leftover carriage return.
                PutTextFile(myPartnerMailAddrFiNa, MailAddRet & vbCrLf, True, 0, False, "")
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ' Invalid input leaves the dialog open for correction.
            MsgBox_(app4eyesFontMSG, St(132), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Asterisk, 0)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        MailAddRet = ""
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmMailAddr_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim s As String
        s = Me.Top & "," & Me.Left & "," & Me.Width & "," & Me.Height
        WriteToIniFile(localinifile, "MailAddresses", "WinSize", s, 3L, False, "", 0)
    End Sub

    Private Sub frmMailAddr_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim r As Rectangle
        r = GetWinSizePos("MailAddresses", "WinSize", "10,10,350,600")
        ' Only the saved position is applied; the size stays as the constructor computed it.
        Me.Top = r.Y
        Me.Left = r.X
        cmbAddr.SelectedItem = MailAddRet
    End Sub
End Class
