' A password dialog whose layout and behaviour depend on the shared mode value howToUseLoginFrm:
' login, change data folder, new password, change password or set first password. The constructor
' shows or hides the three password boxes, the labels and the auto-login box for that mode.
' OK_Click compares the SHA-256 hash of the typed text with the PasswordHash registry value and
' writes a new hash where the mode asks for one. It leaves its outcome in shared variables such as
' PwdIsOk, typedinPwd, aesKey and bAutoLogin. The strength bar, the caps/num lock hint and the
' reveal icon are updated as the user types or moves focus.
Imports System.Windows.Forms
Imports System.Security.Cryptography

Public Class frmLogin
    ''' <summary>
    ''' Holds the help strings and help navigators assigned to the controls in the constructor.
    ''' </summary>
    Dim hp As New HelpProvider
    ''' <summary>
    ''' Owner for the message box shown in OK_Click when the old password does not match.
    ''' </summary>
    Dim MsgBoxO As Form
    ''' <summary>
    ''' Which password box (1 to 3) the reveal icon belongs to; at 0 a mouse press on the icon
    ''' unmasks nothing.
    ''' </summary>
    Dim showPasswordNo As Integer = 0

    Public Sub New()
        Dim zehner As Integer = 0

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        HelpButton = True
        ' From here on any failing statement is logged at L0 and execution resumes at the next
        ' statement, so one failing setup step does not stop the rest of the layout;
        ' InitializeComponent above is not covered by this handler.
        On Error GoTo L0
        CenterToScreen()
        Me.Text = St(125)
        ' A non-empty Lizenz is appended to the title after a space.
        If Lizenz.Length > 0 Then
            Me.Text = Me.Text & " " & Lizenz
        End If
        UsernameLabel.Visible = False
        UsernameLabel.Text = St(107)
        hp.SetHelpString(UsernameLabel, Sh(50))
        UsernameTextBox.Visible = False
        hp.SetHelpString(UsernameTextBox, Sh(50))
        PasswordTextBox.Visible = True
        hp.SetHelpString(PasswordTextBox, Sh(51))
        PasswordTextBox2.Visible = False
        hp.SetHelpString(PasswordTextBox2, Sh(52))
        PasswordTextBox3.Visible = False
        hp.SetHelpString(PasswordTextBox3, Sh(53))
        PasswordLabel.Visible = True
        PasswordLabel2.Visible = False
        PasswordLabel3.Visible = False
        ProgressBar1.Value = 0
        ProgressBar1.Style = ProgressBarStyle.Blocks
        ProgressBar1.MarqueeAnimationSpeed = 0
        ' Fills Label1 with the lock-key hint before the first key is pressed.
        chkKeyLocks()

        PictureBox1.Visible = False
        ' The reveal icon is square, with sides equal to the password box height, so it fits
        ' inside the box's right edge.
        PictureBox1.Height = PasswordTextBox.Height
        PictureBox1.Width = PictureBox1.Height

        If right2left Then
            ProgressBar1.RightToLeft = RightToLeft.Yes
            ProgressBar1.RightToLeftLayout = True
        End If

        cbAutoLogin.Visible = False
        ' Only login mode shows the auto-login box, placed 10 pixels below and 10 pixels inside
        ' the password box and preset from bAutoLogin.
        If howToUseLoginFrm = loginas.login Then
            PasswordLabel.Text = St(108)
            'Für Autologin
            cbAutoLogin.Visible = True
            cbAutoLogin.Left = PasswordTextBox.Left + 10
            cbAutoLogin.Top = PasswordTextBox.Top + PasswordTextBox.Height + 10
            cbAutoLogin.Checked = bAutoLogin
            cbAutoLogin.Text = St(143)
            cbAutoLogin.Visible = True
            ' In right-to-left layout the box is aligned 10 pixels inside the right edge of the
            ' password box instead.
            If right2left Then cbAutoLogin.Left = PasswordTextBox.Left + PasswordTextBox.Width - cbAutoLogin.Width - 10
        End If

        If howToUseLoginFrm = loginas.chgDatafolder Then
            PasswordLabel.Text = St(223)
            cbAutoLogin.Visible = False
            ' The label is stretched from the logo's top to 5 pixels above the box so that a
            ' longer prompt fits.
            PasswordLabel.Top = LogoPictureBox.Top
            PasswordLabel.Height = PasswordTextBox.Top - PasswordLabel.Top - 5

        End If

        If howToUseLoginFrm = loginas.newPwd Then
            PasswordLabel.Text = St(108)
            UsernameLabel.Text = St(61)
            UsernameLabel.Visible = True
            UsernameLabel.AutoSize = True
        End If

        ' Change mode uses all three boxes: old password, new password and its repetition; OK
        ' stays disabled until the TextChanged handlers find boxes 2 and 3 equal.
        If howToUseLoginFrm = loginas.chgPwd Then
            PasswordLabel.Text = St(105)
            PasswordLabel2.Text = St(104)
            PasswordLabel3.Text = St(106)
            PasswordTextBox.Visible = True
            PasswordTextBox2.Visible = True
            PasswordTextBox3.Visible = True
            PasswordLabel.Visible = True
            PasswordLabel2.Visible = True
            PasswordLabel3.Visible = True
            OK.Enabled = False
        End If

        ' With no stored password there is nothing to confirm, so the old-password box and label
        ' are hidden; FormClosing skips its empty-box check in this mode for the same reason.
        If howToUseLoginFrm = loginas.set1stPwd Then
            PasswordLabel.Text = St(105)
            PasswordLabel2.Text = St(104)
            PasswordLabel3.Text = St(106)
            PasswordTextBox.Visible = False
            PasswordTextBox2.Visible = True
            PasswordTextBox3.Visible = True
            PasswordLabel.Visible = False
            PasswordLabel2.Visible = True
            PasswordLabel3.Visible = True
            OK.Enabled = False
        End If

        Dim elem As Control

        If right2left Then
            Me.RightToLeft = Windows.Forms.RightToLeft.Yes
            ' Only the form's direct child controls are visited; controls nested inside containers
            ' keep their own direction and font.
            For Each elem In Me.Controls
                hp.SetHelpNavigator(elem, HelpNavigator.Topic)
                elem.RightToLeft = Windows.Forms.RightToLeft.Yes
                elem.Font = mellanoFont
            Next
        Else
            Me.RightToLeft = Windows.Forms.RightToLeft.No
            For Each elem In Me.Controls
                hp.SetHelpNavigator(elem, HelpNavigator.Topic)
                elem.RightToLeft = Windows.Forms.RightToLeft.No
                elem.Font = mellanoFont
            Next
        End If
        ' The dialog is not shown yet while it is being constructed, so this captures the form
        ' that was active before it opened (or Nothing).
        MsgBoxO = Form.ActiveForm

        Exit Sub
L0:
        WriteLog("frmLogin.new: " & Err.Description, logmode, 0, 0, True)
        Resume Next
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Try
            Dim PasswordHash() As Byte = Nothing
            Dim CryptPwd As String = ""


            ' The typed values go into shared variables that outlive the dialog.
            typedinPwd = PasswordTextBox.Text
            typedinUsr = UsernameTextBox.Text
            typedinPwd2 = PasswordTextBox2.Text
            If howToUseLoginFrm = loginas.set1stPwd Then
                ' The first box is hidden in this mode, so the new password stands in for it in
                ' the hashing and key steps below.
                typedinPwd = typedinPwd2
            End If
            Dim ReentPwd As String = PasswordTextBox3.Text

            'Alter neuer Passwort eintippen
            If howToUseLoginFrm = loginas.chgPwd Or howToUseLoginFrm = loginas.set1stPwd Then 'wir wollen neues Passwort eintippen
                ' An empty entry is converted but not hashed before the comparison.
                If Len(typedinPwd) > 0 Then
                    PasswordHash = TextString2ByteArray(typedinPwd, codepg)
                    PasswordHash = clsCrypto.CreateSHA256Hash(PasswordHash)
                Else
                    PasswordHash = TextString2ByteArray(typedinPwd, codepg)
                End If

                CryptPwd = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Lesen, typedinPwd)

                ' Set-first-password mode skips the comparison because no old hash is read from a
                ' box the user could fill.
                If CryptPwd = ByteArray2TextString(PasswordHash, 1, codepg) Or howToUseLoginFrm = loginas.set1stPwd Then 'Pwd ist OK
                    'dieser Block so reihenfolge beachten !

                    PwdIsOk = True
                    'werden eingegebene Passwörter NICHT übereinstimmen, wird hier ein neuer Eintrag in die reg gemacht

                    If typedinPwd <> typedinPwd2 Or howToUseLoginFrm = loginas.set1stPwd Then
                        'User hat Angaben geändert und wollte es nicht zurücksetzen
                        PasswordHash = TextString2ByteArray(typedinPwd2, codepg)
                        PasswordHash = clsCrypto.CreateSHA256Hash(PasswordHash)
                        CryptPwd = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Schreiben, ByteArray2TextString(PasswordHash, 1, codepg))
                    End If

                Else
                    ' The old password did not match: the typed values are cleared, tmpPwdFile is
                    ' removed through Kill_, and a message is shown before the dialog closes
                    ' below.
                    typedinPwd = ""
                    typedinPwd2 = ""
                    ReentPwd = ""
                    Kill_(tmpPwdFile, 3, True)
                    MsgBox_(mellanoFontMSG, St(103), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
                End If
            End If

            ' In login mode, when NewDocFolder is set, the typed password is accepted without
            ' comparison and its hash becomes the stored one; otherwise PwdIsOk is set only if the
            ' hashes match.
            If howToUseLoginFrm = loginas.login Then
                'Login mit neuem SQL-Ordner macht Passwort wieder frei
                If NewDocFolder = True Then
                    PasswordHash = TextString2ByteArray(typedinPwd, codepg)
                    PasswordHash = clsCrypto.CreateSHA256Hash(PasswordHash)
                    CryptPwd = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Schreiben, ByteArray2TextString(PasswordHash, 1, codepg))
                    PwdIsOk = True
                Else
                    PwdIsOk = False
                    PasswordHash = TextString2ByteArray(typedinPwd, codepg)
                    PasswordHash = clsCrypto.CreateSHA256Hash(PasswordHash)
                    CryptPwd = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Lesen, CryptPwd)
                    If CryptPwd = ByteArray2TextString(PasswordHash, 1, codepg) Then
                        PwdIsOk = True
                    End If
                End If
            End If

            If howToUseLoginFrm = loginas.newPwd Or howToUseLoginFrm = loginas.set1stPwd Then
                ' The key is the encoded password text itself, not its hash.
                aesKey = TextString2ByteArray(typedinPwd, codepg)
            End If

            If howToUseLoginFrm = loginas.chgDatafolder Then
            End If

            If howToUseLoginFrm <> loginas.chgDatafolder Then
                ' The auto-login choice is persisted to the ini file, and an existing
                ' AutoLoginFile is deleted once the box is unchecked.
                WriteToIniFile(localinifile, "System", "AutoLogin", CStr(cbAutoLogin.Checked), 3, False, "", 0)
                If cbAutoLogin.CheckState = CheckState.Unchecked And FileEx(AutoLoginFile, False) = True Then
                    Kill_(AutoLoginFile, 3, True)
                End If
                bAutoLogin = cbAutoLogin.Checked
            End If

            Me.Close()
        Catch ex As Exception
            ' An exception skips Me.Close, so the dialog stays open after the failure is logged.
            WriteLog("frmLogin.OK_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Try
            ' Both branches request that the program stop; only in change mode is the current
            ' password still reported as valid.
            If howToUseLoginFrm = loginas.chgPwd Then
                stopProgram = True
                PwdIsOk = True
            Else
                stopProgram = True
                PwdIsOk = False

            End If

            ' FormClosing refuses to close while the first box is empty, so it is filled with
            ' blanks to let Cancel close the dialog in every mode.
            PasswordTextBox.Text = "     "
            ' Nothing was typed in: what an earlier use of the dialog left (a data-folder password) must not
            ' reach ChangePwd, which would write its hash and reload the key with it.
            typedinPwd = ""
            typedinPwd2 = ""

            Me.Close()
        Catch ex As Exception
            WriteLog("frmLogin.Cancel_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub PasswordTextBox2_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasswordTextBox2.GotFocus
        showPicBox(2)
    End Sub

    Private Sub PasswordTextBox2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PasswordTextBox2.KeyUp
        chkKeyLocks()
    End Sub

    Private Sub PasswordTextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasswordTextBox2.TextChanged
        Try
            Dim Qualitaet As Integer
            Dim PasswordStrengthColor As Drawing.Color

            ' OK follows the match between the new password and its repetition; two empty boxes
            ' also count as matching.
            If PasswordTextBox2.Text = PasswordTextBox3.Text Then
                OK.Enabled = True
            Else
                OK.Enabled = False
            End If

            ' muss mindestens 1 auf ProgressBar sein, sonst warning weil <1 bei PasswodStrength2
            ' muss maximal 100 sein, sonst gibts OverflowException
            Qualitaet = MussLTInt(MussGTInt(crypt.PassQuality(PasswordTextBox2.Text) * 1, 1, False), 100)
            PasswordStrengthColor = Drawing.Color.Red

            ' An empty box always shows a red bar at 1, whatever the score. Otherwise the clamped
            ' score chooses the colour: below 33 red, 33 to 65 yellow, 66 and above green; a score
            ' of 45, for example, gives a yellow bar filled to 45 of 100.
            If PasswordTextBox2.Text.Length > 0 Then
                If Qualitaet < 33 Then
                    clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Red, Qualitaet, 0, 100)
                ElseIf Qualitaet >= 33 And Qualitaet < 66 Then
                    clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Yellow, Qualitaet, 0, 100)
                ElseIf Qualitaet >= 66 Then
                    clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Green, Qualitaet, 0, 100)
                End If
            Else
                clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Red, 1, 0, 100)
            End If

        Catch ex As Exception
            WriteLog("frmLogin.PAsswordTextBox2_TextChanged: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub PasswordTextBox3_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasswordTextBox3.GotFocus
        showPicBox(3)
    End Sub

    Private Sub PasswordTextBox3_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PasswordTextBox3.KeyUp
        chkKeyLocks()
    End Sub

    Private Sub PasswordTextBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasswordTextBox3.TextChanged
        Try

            ' Mirrors the check in PasswordTextBox2_TextChanged, so typing in either box updates
            ' OK.
            If PasswordTextBox2.Text = PasswordTextBox3.Text Then
                OK.Enabled = True
            Else
                OK.Enabled = False
            End If
        Catch ex As Exception
            WriteLog("frmLogin.PasswordTextBox3_TextChanged: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub PasswordTextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasswordTextBox.GotFocus
        showPicBox(1)
    End Sub

    Private Sub PasswordTextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PasswordTextBox.KeyUp
        chkKeyLocks()
    End Sub

    Private Sub PasswordTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasswordTextBox.TextChanged
        Try
            Dim Qualitaet As Integer
            Dim PasswordStrengthColor As Drawing.Color

            ' muss mindestens 1 auf ProgressBar sein, sonst warning weil <1 bei PasswodStrength2
            ' muss maximal 100 sein, sonst gibts OverflowException
            Qualitaet = MussLTInt(MussGTInt(crypt.PassQuality(PasswordTextBox.Text) * 1, 1, False), 100)
            PasswordStrengthColor = Drawing.Color.Red

            ' Same colour bands as for the new-password box, here rating the first box.
            If PasswordTextBox.Text.Length > 0 Then
                If Qualitaet < 33 Then
                    clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Red, Qualitaet, 0, 100)
                ElseIf Qualitaet >= 33 And Qualitaet < 66 Then
                    clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Yellow, Qualitaet, 0, 100)
                ElseIf Qualitaet >= 66 Then
                    clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Green, Qualitaet, 0, 100)
                End If
            Else
                clsCrypto.ColorProgressbar(ProgressBar1, clsCrypto.ProgressBarColor.Red, 1, 0, 100)
            End If
        Catch ex As Exception
            WriteLog("frmLogin.PasswordTextBox_TextChanged: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub frmLogin_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Every close, including the one from OK_Click, is cancelled while the first box is
            ' empty, except in set-first-password mode, where that box is hidden.
            If Not howToUseLoginFrm = loginas.set1stPwd Then
                If PasswordTextBox.Text.Length = 0 Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            WriteLog("frmLogin.frmLogin_FormClosing: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub chkKeyLocks()
        ' The caps-lock hint comes first and ends with a line feed so that the num-lock hint
        ' appears on a second line.
        Label1.Text = ""
        If chkKeysOn("CAPS") = True Then
            Label1.Text = St(424) & vbLf
        End If
        If chkKeysOn("NUM") = True Then
            Label1.Text = Label1.Text & St(425)
        End If
    End Sub

    ''' <summary>
    ''' Moves the single reveal icon inside the right edge of the focused box, 1 pixel in from its
    ''' top and right, and records the box number for the mouse handlers.
    ''' </summary>
    Private Sub showPicBox(Welcher As Integer)
        'Welcher = 1 = PasswordTextBox etc.
        If Welcher = 1 Then
            PictureBox1.Top = PasswordTextBox.Top + 1
            PictureBox1.Left = PasswordTextBox.Left + PasswordTextBox.Width - PictureBox1.Width - 1
            showPasswordNo = 1
        End If
        If Welcher = 2 Then
            PictureBox1.Top = PasswordTextBox2.Top + 1
            PictureBox1.Left = PasswordTextBox2.Left + PasswordTextBox2.Width - PictureBox1.Width - 1
            showPasswordNo = 2
        End If
        If Welcher = 3 Then
            PictureBox1.Top = PasswordTextBox3.Top + 1
            PictureBox1.Left = PasswordTextBox3.Left + PasswordTextBox3.Width - PictureBox1.Width - 1
            showPasswordNo = 3
        End If
        PictureBox1.Visible = True
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' Only the box recorded by showPasswordNo is unmasked, and only while the mouse button is
        ' held.
        If showPasswordNo = 1 Then
            PasswordTextBox.PasswordChar = ""
        End If
        If showPasswordNo = 2 Then
            PasswordTextBox2.PasswordChar = ""
        End If
        If showPasswordNo = 3 Then
            PasswordTextBox3.PasswordChar = ""
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        ' Releasing the button masks all three boxes with "*" again, whichever one was revealed.
        PasswordTextBox.PasswordChar = "*"
        PasswordTextBox2.PasswordChar = "*"
        PasswordTextBox3.PasswordChar = "*"
    End Sub
End Class
