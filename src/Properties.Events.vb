' Event handlers for the settings form: they test SMTP and IMAP access, fill server fields from a
' provider list, and set log level, calibration, backup, key capture and e-mail checks. Both mail
' tests first copy the form's text boxes into the shared MyMail and MyIMAP globals and then use
' those values. They store the outcome as a True or False flag under section "System" of
' localinifile. The provider combo is filled from the MailPro entries only when the tab at index 5
' is clicked. The selection handler finds the matching entry again and writes the looked-up server
' data back into the fields.
#Disable Warning BC42104
#Disable Warning BC42105
#Disable Warning BC42106
#Disable Warning BC42309
#Disable Warning BC42353
#Disable Warning BC42353


Partial Public Class Properties
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sends a test message from the configured own address to itself, so sender and recipient are
    ''' the same. An empty answer from SendMailext counts as success and any other text counts as
    ''' the error.
    ''' </summary>
    Private Sub btnMailTest_Click(sender As Object, e As EventArgs) Handles btnMailTest.Click
        Try
            Call ScreenMousePointer(Me, MousePointer.hourglass)

            Dim Answer As String = ""
            Dim TestMailAdr As String
            Dim emptyA() As String

            MyMailHost = txtMailHost.Text
            MyMailPort = txtMailPort.Text
            MyMailUser = txtMailUser.Text
            MyMailPwd = txtMailPwd.Text
            MyMailSSL = cbMailSSL.Checked

            TestMailAdr = Replace(MyMailAddress, "_at_", "@")

            ' No attachment list is passed.
            emptyA = Nothing
            Answer = clsNetwork.SendMailext(TestMailAdr, TestMailAdr, "", "", "TestMail", "Testmail SMTP from " & MyShortTitle, emptyA, MyMailHost, MyMailPort, MyMailUser, MyMailPwd, MyMailSSL, 30000)
            If Answer.Length > 0 Then
                ' The flag records the result of the last test only, and a later failure
                ' overwrites an earlier "True".
                Call WriteToIniFile(localinifile, "System", "MyMailHostChecked", "False", 3L, False, "", 0)

                Call MsgBox_(app4eyesFontMSG, St(278) & vbLf & Answer, MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Warning, 0)
            Else
                Call WriteToIniFile(localinifile, "System", "MyMailHostChecked", "True", 3L, False, "", 0)

                Call MsgBox_(app4eyesFontMSG, St(277), MsgBoxO, MessageBoxButtons.OK, St(276), MessageBoxIcon.Information, 0)
            End If

        Catch ex As Exception
            Call WriteLog("Properties.btnMailTest_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        ' Placed after the Try block so the cursor is reset even when an exception was logged.
        Call ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    ''' <summary>
    ''' Succeeds only if the login reply contains the tagged "a001 OK" and the reply to "a002
    ''' LOGOUT" contains "* BYE". Both checks ignore case. If either is missing, the test is marked
    ''' as failed.
    ''' </summary>
    Private Sub btnIMAPTest_Click(sender As Object, e As EventArgs) Handles btnIMAPTest.Click
        Try
            Call ScreenMousePointer(Me, MousePointer.hourglass)

            Dim Answer As String
            Dim loginFailed As Integer = 0

            MyIMAPHost = txtIMAPHost.Text
            MyIMAPPort = txtIMAPPort.Text
            MyMailUser = txtMailUser.Text
            MyMailPwd = txtMailPwd.Text
            MyIMAPSSL = cbIMAPSSL.Checked
            ' SelectedIndex is -1 when no TLS/SSL entry is chosen, and that value is passed on as
            ' it is.
            MyIMAPTlsSSLVers = cmbTlsSSLVers.SelectedIndex

            Answer = clsNetwork.IMAPLogin(MyIMAPHost, MyIMAPPort, MyMailUser, MyMailPwd, MyIMAPSSL, MyIMAPTlsSSLVers)
            If InStr(Answer, "a001 OK", vbTextCompare) > 0 Then
                Answer = clsNetwork.SendIMAPCmd("a002 LOGOUT")
                If InStr(Answer, "* BYE", vbTextCompare) = 0 Then
                    loginFailed = 1
                End If
            Else
                loginFailed = 1
                ' The start position is just past the first CRLF of the reply. With no CRLF, InStr
                ' yields 0, so the start is 2.
                Answer = Mid_(Answer, InStr(Answer, vbCrLf) + 2, 0)
            End If
            If loginFailed = 0 Then
                Call WriteToIniFile(localinifile, "System", "MyIMAPHostChecked", "True", 3L, False, "", 0)
                Call MsgBox_(app4eyesFontMSG, St(277), MsgBoxO, MessageBoxButtons.OK, St(275), MessageBoxIcon.Information, 0)
            Else
                Call WriteToIniFile(localinifile, "System", "MyIMAPHostChecked", "False", 3L, False, "", 0)
                Call MsgBox_(app4eyesFontMSG, St(278) & vbLf & Answer, MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Warning, 0)
            End If
        Catch ex As Exception
            Call WriteLog("Properties.btnIMAPTest_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        Call ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    ''' <summary>
    ''' Finds the first MailPro entry that contains the combo text, takes its href value without
    ''' quotes and appends it to MailProviderURL. It passes that to getMailProviderInfo and then
    ''' copies the six server globals into the form fields.
    ''' </summary>
    Private Sub cbMailProvider_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMailProvider.SelectedIndexChanged
        Dim i As Integer
        Dim Antwort As String
        Dim MailProv As String
        Call ScreenMousePointer(Me, MousePointer.hourglass)
        Try
            i = 0
            Antwort = ""
            MailProv = ""
            For i = 0 To UBound(MailPro)
                ' The match is a substring test and the loop stops at the first hit. A name that
                ' also appears inside an earlier entry therefore picks that earlier entry.
                If InStr(MailPro(i), cbMailProvider.Text) > 0 Then
                    Antwort = MailPro(i)
                    Exit For
                End If
            Next i
            ' If no entry matches, the globals and fields stay unchanged.
            If Antwort.Length > 0 Then
                MailProv = GetPartStr(Antwort, "href=", ">", True, False, False, False, 1L, False, False, False)
                MailProv = Replace(MailProv, Chr(34), "")
                MailProv = MailProviderURL & MailProv
                Call getMailProviderInfo(MailProv, MyIMAPHost, MyIMAPPort, MyIMAPSSL, MyMailHost, MyMailPort, MyMailSSL)
                txtMailHost.Text = MyMailHost
                txtMailPort.Text = MyMailPort
                cbMailSSL.Checked = MyMailSSL
                txtIMAPHost.Text = MyIMAPHost
                txtIMAPPort.Text = MyIMAPPort
                cbIMAPSSL.Checked = MyIMAPSSL
            End If
        Catch ex As Exception
            Call WriteLog("Properties.cbMailProvider_SelectedIndexChanged: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        Call ScreenMousePointer(Me, MousePointer.normal)
    End Sub

    ''' <summary>
    ''' Index 5 is the sixth tab. Each click on it clears and rebuilds the provider combo.
    ''' </summary>
    Private Sub TabControl1_Click(sender As Object, e As EventArgs) Handles TabControl1.Click
        Try
            If TabControl1.SelectedIndex = 5 Then
                Call updateMailProviderList()
            End If
        Catch ex As Exception
            Call WriteLog("Properties.TabControl1_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps from each MailPro entry the text between the first "&gt;" and the next "&lt;". Only
    ''' non-empty results that contain a dot are added, so the combo holds domain-like names only.
    ''' </summary>
    Private Sub updateMailProviderList()
        Dim MailProv As String
        Dim i As Integer
        Try
            MailProv = ""
            i = 0
            cbMailProvider.Items.Clear()
            For i = 0 To UBound(MailPro)
                MailProv = GetPartStr(MailPro(i), ">", "<", True, False, False, True, 1L, False, False, False)
                If MailProv.Length > 0 And InStr(MailProv, ".") > 0 Then
                    cbMailProvider.Items.Add(MailProv)
                End If
            Next
        Catch ex As Exception
            Call WriteLog("Properties.updateMailProviderList: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub Email1_Validated(sender As Object, e As EventArgs) Handles EMail1.Validated
        Call checkEmail1()

    End Sub

    ''' <summary>
    ''' While the box is checked, CalibrationMode is True and frmCalibrate is shown modally.
    ''' ShowDialog blocks until that form closes, after which the caption and the flag are reset.
    ''' The check state itself is left as it is.
    ''' </summary>
    Private Sub btnCalibration_CheckedChanged(sender As Object, e As EventArgs) Handles btnCalibration.CheckedChanged
        CalibrationMode = False
        If btnCalibration.CheckState = CheckState.Checked Then
            btnCalibration.Text = St(15)
            CalibrationMode = True
            'Eine Form ohne MDIparent aufrufen in showdialogmodus
            frmCalibrate.ShowDialog()
            btnCalibration.Text = St(14)
            CalibrationMode = False
        End If
    End Sub

    ''' <summary>
    ''' Maps combo index 0 to 3 onto log levels 100, 990, 1000 and 10000. Any other index, such as
    ''' -1, keeps the current level.
    ''' </summary>
    Private Sub cbLogmode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbLogmode.SelectedIndexChanged
        Dim PreviosLogmode As Integer

        PreviosLogmode = logmode
        If cbLogmode.SelectedIndex = 0 Then logmode = 100
        If cbLogmode.SelectedIndex = 1 Then logmode = 990
        If cbLogmode.SelectedIndex = 2 Then logmode = 1000
        If cbLogmode.SelectedIndex = 3 Then logmode = 10000
        ' A real change is logged at the new level, and the log file is then opened through
        ' startNotepadThread.
        If Not PreviosLogmode = logmode Then
            Call WriteLog("Change Logmode in Properties from " & PreviosLogmode & " to " & logmode, logmode, 0, 0, True)
            Call startNotepadThread(10, LogFileName)
        End If

    End Sub

    ''' <summary>
    ''' When auto backup is switched on and the BackupPath read from iniFile is not an existing
    ''' folder, a full backup is run at once.
    ''' </summary>
    Private Sub cbAutoBackup_CheckedChanged(sender As Object, e As EventArgs) Handles cbAutoBackup.CheckedChanged
        Dim BackupPath As String

        If cbAutoBackup.Checked Then
            BackupPath = ReadFromIniFile(iniFile, "System", "BackupPath", "", IniRetVal.Text, "", 0)
            If Not FolderEx(BackupPath) Then
                Call BackupAll(Form1)
            Else
                'existiert
            End If
        End If
    End Sub


    Private Sub Properties_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' propertyTab is one-based, so 6 selects index 5. A value of 0 or less keeps the tab the
        ' form opened with.
        If propertyTab > 0 Then
            TabControl1.SelectedIndex = propertyTab - 1
        End If
    End Sub

    ''' <summary>
    ''' This box and cbSepNames exclude each other. Checking one clears the other, and clearing does
    ''' not loop back because the other handler acts only on a checked state.
    ''' </summary>
    Private Sub cbOnlyNoInPName_CheckedChanged(sender As Object, e As EventArgs) Handles cbOnlyNoInPName.CheckedChanged
        If cbOnlyNoInPName.Checked Then
            cbSepNames.Checked = False
        End If
    End Sub

    Private Sub cbSepNames_CheckedChanged(sender As Object, e As EventArgs) Handles cbSepNames.CheckedChanged
        If cbSepNames.Checked Then
            cbOnlyNoInPName.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Shows a name for a small set of keys from KeyCode alone, ignoring modifiers. Home is shown
    ''' as "POS1", and every other key empties the box.
    ''' </summary>
    Private Sub tbDispKey_KeyUp(sender As Object, e As KeyEventArgs) Handles tbDispKey.KeyUp
        Dim Key As Keys

        Key = e.KeyCode
        Select Case Key
            Case Keys.ControlKey
                tbDispKey.Text = "CTRL"
            Case Keys.Alt, Keys.Menu
                tbDispKey.Text = "ALT"
            Case Keys.Shift, Keys.ShiftKey
                tbDispKey.Text = "SHIFT"
            Case Keys.CapsLock, Keys.Capital
                tbDispKey.Text = "CAPS"
            Case Keys.F1
                tbDispKey.Text = "F1"
            Case Keys.F2
                tbDispKey.Text = "F2"
            Case Keys.F3
                tbDispKey.Text = "F3"
            Case Keys.F4
                tbDispKey.Text = "F4"
            Case Keys.F5
                tbDispKey.Text = "F5"
            Case Keys.F6
                tbDispKey.Text = "F6"
            Case Keys.F7
                tbDispKey.Text = "F7"
            Case Keys.F8
                tbDispKey.Text = "F8"
            Case Keys.F9
                tbDispKey.Text = "F9"
            Case Keys.F10
                tbDispKey.Text = "F10"
            Case Keys.F11
                tbDispKey.Text = "F11"
            Case Keys.F12
                tbDispKey.Text = "F12"
            Case Keys.Escape
                tbDispKey.Text = "ESC"
            Case Keys.Pause
                tbDispKey.Text = "PAUSE"
            Case Keys.RWin
                tbDispKey.Text = "RWIN"
            Case Keys.Insert
                tbDispKey.Text = "INSERT"
            Case Keys.Delete
                tbDispKey.Text = "DEL"
            Case Keys.Home
                tbDispKey.Text = "POS1"
            Case Keys.End
                tbDispKey.Text = "END"
            Case Else
                tbDispKey.Text = ""
        End Select


    End Sub

    ''' <summary>
    ''' nochNichtFertig starts False and is set True when the address is malformed or already listed
    ''' for another key. Empty text skips all checks.
    ''' </summary>
    Private Sub checkEmail1()
        On Error GoTo L0

        nochNichtFertig = False
        If EMail1.Text.Length > 0 Then
            If clsNetwork.IsEmail(EMail1.Text) Then
                Dim Antwort As String = ""
                Dim number As String

                ' When the address block read from NETini is empty, nothing further happens and
                ' MyMailAddress is not updated.
                Antwort = GetTextFile(NETini, 8, True, vbCrLf) 'e-mail_Adress-Block
                If Antwort.Length > 0 Then
                    ' The stored address is looked up under a key made from SerialHash converted
                    ' from Base64 to hex.
                    number = ReadFromIniFile(NETini, "MailAddresses", cvtBase642Hex(SerialHash), "", IniRetVal.Text, "", 0)
                    If InStr(Antwort, EMail1.Text, vbTextCompare) > 0 And number <> EMail1.Text Then
                        'nochNichtFertig es gibt eine Mail Adresse - nicht unsere
                        MsgBox_(app4eyesFontMSG, St(385),
                                Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Information, 0)
                        EMail1.Focus()
                        EMail1.SelectionStart = 0
                        EMail1.SelectionLength = EMail1.Text.Length

                        'show messagebox email in use
                        nochNichtFertig = True
                    Else
                        MyMailAddress = EMail1.Text
                        'new PublicPrivateKeyHandling
                        Call PublicPrivateKeyHandling()
                    End If
                End If
            Else
                Call MsgBox_(app4eyesFontMSG, St(132),
                            MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)

                EMail1.Focus()
                EMail1.SelectionStart = 0
                EMail1.SelectionLength = EMail1.Text.Length
                nochNichtFertig = True
            End If
        End If
        ' Exit Sub keeps normal flow out of the error handler below.
        Exit Sub
L0:
        Call WriteLog("Properties.CheckEmail1: " & Err.Description, logmode, Err.Number, 0, True)
        ' Resume Next continues after the failing statement, so the rest of the check still runs
        ' after an error is logged.
        Resume Next
    End Sub

End Class
