' Handles the main form's patient messaging, template editing, info and setup dialogs, the patient
' search box, Amsler test card creation, the program-mode buttons and the MacuFix card timers.
' PatientCommunication takes the patient selected in the tree and fills an RTF template with that
' patient's data through replTemplateValues. It converts the result to plain text with RTF2HTML
' and passes it to clsNetwork.SendMailext or clsSMSCom.SendSmsAT. The search box resolves a typed
' or picked name and hands it to chooseFoundPatient, which starts a new exam through initPatient.
' Suspend and resume events take this host off and back onto the shared network ini files. Several
' handlers read shared form state: kontextHilfe turns menu clicks into help lookups or early
' returns, and PrgMode is set by the tab buttons and replayed by performClick4prgMode.
Imports System.Drawing.Drawing2D
Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Net.Mail
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Thread
Imports Microsoft.Win32
Imports System.Numerics
Imports System.Globalization.CultureInfo
Imports System.Text


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Communication with patient"
    ''' <summary>
    ''' Works on the patient currently selected in the tree; nothing happens if that patient has no
    ''' KdNr. Any value of was other than 1 or 2 also does nothing. Each failure path ends in a
    ''' message box rather than an exception.
    ''' </summary>
    Private Sub PatientCommunication(was As Integer) ' 1 = Mail; 2=SMS
        Dim sResult As String = "" ' Ergebnis einer Message
        Dim sMsg As String = ""
        Dim xdat As String = ""
        Dim stmpDat As String = "" ' pdf's der Patienten
        Dim mData As New StammPatDataStrk
        Dim tplFilename As String
        Dim templateTXT As String
        ' This default is overwritten at once by the tree selection, so KdNr stays Nothing only
        ' when no patient is selected.
        mData = initStammPatData()

        mData = GetTreeviewSelectedPatient()
        If Not mData.KdNr Is Nothing Then
            If was = 1 Then ' Mail  
                ' Mail is only attempted once the local ini marks the mail host as checked;
                ' otherwise the user gets the error message shown further down.
                If ReadFromIniFile(localinifile, "System", "MyMailHostChecked", "false", IniRetVal.Logisch, "", 0) Then ' Mail-Host Ok
                    Dim RtfTxt As String = ""
                    If mData.EMail.Length > 0 Then ' Patient hat eine adresse

                        Dim ynp As New frmNotepad
                        templateTXT = ""
                        tplFilename = ReadFromIniFile(iniFile, "System", "TemplateMailCom", "", IniRetVal.Text, "", 0)
                        If FileEx(tplFilename, False) Then
                            templateTXT = GetTextFile(tplFilename, 8, True, ControlChars.CrLf)
                        End If
                        ' With no readable template, the notepad opens in mode 4 so the user can
                        ' create TplMailCom.rtf. The ini key is read again after the dialog so
                        ' that a template path stored meanwhile is used for this mail.
                        If templateTXT.Length = 0 Then ' Template neu erstellen: Notepad erzeugen
                            ynp.NotepadUse = 4 : ynp.npFileName = MyDocFolder + "TplMailCom.rtf" ' TemplateMailText
                            ynp.ShowDialog()
                            tplFilename = ReadFromIniFile(iniFile, "System", "TemplateMailCom", "", IniRetVal.Text, "", 0)
                        End If
                        If FileEx(tplFilename, False) Then
                            templateTXT = GetTextFile(tplFilename, 8, True, ControlChars.CrLf)
                            ' Placeholders in the template are replaced with this patient's data.
                            ' The user then edits the result in notepad mode 99, whose OK button
                            ' is labelled with the target address.
                            RtfTxt = replTemplateValues(templateTXT, mData)
                            ynp.NotepadUse = 99 ' xxTemplateMailText
                            ynp.NotepadRTFinput = RtfTxt
                            ynp.NotepadbtnOKtxt = St(196) + DelimDP + mData.EMail
                            ynp.ShowDialog()
                            ' The edited text is read from frmNotepad.NotepadRTFReturn, not from
                            ' the ynp instance.
                            RtfTxt = frmNotepad.NotepadRTFReturn
                        End If
                        Dim rtf2h As New RTF2HTML
                        rtf2h.rtf = RtfTxt
                        ' The mail body is plain text. If the template or the edited result is
                        ' empty, no mail is sent and no message is shown.
                        RtfTxt = rtf2h.plain
                        If RtfTxt.Length > 0 Then ' Mail-Text OK
                            ' The sender address is stored with "_at_" in place of "@" and is
                            ' restored here. An empty result string means success; any other text
                            ' is shown to the user as the error.
                            sResult = clsNetwork.SendMailext(Replace(MyMailAddress, "_at_", "@"), mData.EMail, "", "", "Subject", RtfTxt, Nothing, _
                                                          MyMailHost, MyMailPort, MyMailUser, _
                                                          MyMailPwd, MyMailSSL, 30000)
                            If sResult.Length = 0 Then
                                MsgBox_(mellanoFontMSG, St(4), MsgBoxO, MessageBoxButtons.OK, "", MessageBoxIcon.Asterisk, 0)
                            Else
                                MsgBox_(mellanoFontMSG, St(274) + ControlChars.Lf + sResult, MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Asterisk, 0)
                            End If
                        End If
                        ynp.Dispose()
                        ynp = Nothing
                    Else ' Patient hat keine mail-Addresse 
                        MsgBox_(mellanoFontMSG, St(274), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Asterisk, 0)
                    End If

                Else ' E-Mail-Parameter-Dateien sind noch nicht geladen worden 
                    MsgBox_(mellanoFontMSG, St(274), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Asterisk, 0)
                End If
            End If
            If was = 2 Then ' SMS  
                Dim CellPhone As String = ""
                ' SMS needs a mobile number on the patient and a port name from the local ini that
                ' appears in the list returned by clsUSB.rtvComPorts.
                If mData.Mobile.Length > 0 Then ' Patient hat ein Handy angegeben 
                    tplFilename = ReadFromIniFile(iniFile, "System", "TemplateSMSCom", "", IniRetVal.Text, "", 0)
                    Dim PhonePort As String = ReadFromIniFile(localinifile, "System", "mobilePort", "", IniRetVal.Text, "", 0)
                    ' VB's InStr returns the start position when the searched-for string is empty,
                    ' so an empty PhonePort passes this test.
                    If InStr(clsUSB.rtvComPorts(), PhonePort, CompareMethod.Text) > 0 Then
                        templateTXT = GetTextFile(tplFilename, 8, True, ControlChars.CrLf)
                        Dim rtf2hSms As New RTF2HTML
                        rtf2hSms.rtf = replTemplateValues(templateTXT, mData)
                        templateTXT = rtf2hSms.plain
                        ' This length check is therefore what keeps an empty port from being used.
                        ' In that case nothing is sent and no message appears.
                        If PhonePort.Length > 0 Then
                            clsSMSCom.SendSmsAT(templateTXT, mData.Mobile, PhonePort)
                        End If
                    Else ' Es existiert kein COM-Port zur Verfügung
                        MsgBox_(mellanoFontMSG, St(415), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk, 0)
                    End If

                Else ' Patient hat kein Handy angegeben 
                    MsgBox_(mellanoFontMSG, St(394), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk, 0)
                End If
            End If
        End If
    End Sub
#End Region

    Private Sub SMSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SMSToolStripMenuItem.Click
        PatientCommunication(2)
    End Sub

    ''' <summary>
    ''' In context-help mode the click does nothing. Otherwise it opens notepad mode 4 to edit the
    ''' mail template file TplMailCom.rtf in the document folder.
    ''' </summary>
    Private Sub PatientenMailToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles PatientenMailToolStripMenuItem1.Click
        If kontextHilfe Then
            Return
        End If
        Dim tplFilename As String = ReadFromIniFile(iniFile, "System", "TemplateMailCom", "", IniRetVal.Text, "", 0)
        Dim templateTXT = ""
        Dim ynp As New frmNotepad
        ynp.NotepadUse = 4 ' Form1.PatientenMailToolStripMenuItem1_Click
        ynp.npFileName = MyDocFolder + "TplMailCom.rtf"
        ynp.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same as the mail template editor, but for the SMS template TplSMSCom.rtf in notepad mode 6.
    ''' </summary>
    Private Sub SMSToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SMSToolStripMenuItem1.Click
        If kontextHilfe Then
            Return
        End If
        Dim tplFilename As String = ReadFromIniFile(iniFile, "System", "TemplateSMSCom", "", IniRetVal.Text, "", 0)
        Dim templateTXT = ""
        Dim ynp As New frmNotepad
        ynp.NotepadUse = 6 ' Form1.SMSToolStripMenuItem1_Click
        ynp.npFileName = MyDocFolder + "TplSMSCom.rtf"
        ynp.ShowDialog()
    End Sub

    Private Sub WizardToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles WizardToolStripMenuItem.Click
        ' Any error is logged and execution resumes with the next statement, so the wizard window
        ' can still be shown after a logging failure.
        On Error GoTo Err_
        WriteLog("Do Form1_WizardToolStripMenuItem_Click: from: " & sender.ToString, 1100, 0, 0, True)
        Wizard.wizardURL = wizardURL
        Wizard.Show()

        Exit Sub
Err_:
        WriteLog("Form1.WizardToolStripMenuItem: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Private Sub lblInfo1_Click(sender As Object, e As EventArgs) Handles lblInfo1.Click
        If kontextHilfe Then
            showHelp("lblInfo1")
        End If
    End Sub

    ''' <summary>
    ''' Runs once per enable: if CheckBox1 is checked, it marks each checked eye's scotoma as
    ''' measured with "+", then switches itself off.
    ''' </summary>
    Private Sub gemessenTimer_Tick(sender As Object, e As EventArgs) Handles gemessenTimer.Tick
        If CheckBox1.Checked Then
            If RA.Checked Then
                ScotomGemessenRA = "+"
            End If
            If LA.Checked Then
                ScotomGemessenLA = "+"
            End If
        End If
        gemessenTimer.Enabled = False
    End Sub

#Region "GridButtons"

#Region "RunCheck"

    ''' <summary>
    ''' Returns False when the number of .akf files in the document folder differs from the tree's
    ''' node count plus the hidden entries. For example, 10 files, 7 nodes and a hide section of 4
    ''' non-empty lines (one of them the heading) give 10 - 7 - 3 = 0, so the result is True; with
    ''' 11 files the result is False and the difference is logged. Errors return True.
    ''' </summary>
    Private Function Check4Treeview() As Boolean
        On Error GoTo Err_

10:
        Check4Treeview = True
20:
        Dim fileCount As Integer = countFilesInFolder(MyDocFolder, "*.akf")
30:
        Dim nodesCount As Integer = countTreeviewNodes(TreeView1, 1)
40:
        Dim hide() As String = getiniParagraph(Hideini, "hide")
50:
        Dim hideCount As Integer = 0
60:
        Dim i As Integer = 0
70:
        For i = 0 To UBound(hide)
80:
            If hide(i).Length > 0 Then
                hideCount += 1
            End If
        Next
90:
        ' The first non-empty line of the hide section is a heading, so it is not counted as a
        ' hidden patient.
        If hideCount > 0 Then
            hideCount -= 1 ' 1. Element ist eine Überschrift
        End If
95:
        ' With no .akf files the tree is always reported as consistent.
        If fileCount > 0 Then
100:
            ' The integer difference is converted to Boolean: any nonzero value, positive or
            ' negative, counts as a mismatch.
            If fileCount - nodesCount - hideCount Then
                Check4Treeview = False
110:
                WriteLog("Form1.Check4Treeview: fileCount=" & fileCount & _
                         "; nodesCount=" & nodesCount & "; hideCount = " & hideCount & _
                         " => " & fileCount - nodesCount - hideCount, 600, 0, 0, True)
            End If
        End If

200:
        hide = Nothing
        Exit Function
Err_:
        WriteLog("Form1.Check4Treeview: " & Err.Description, logmode, Err.Number, Erl, True)
        Return True

    End Function

#End Region

    ''' <summary>
    ''' Builds a tab-aligned text of program version, document folder, runtime, OS, bitness, machine
    ''' and domain names and shows it read-only in notepad mode 10.
    ''' </summary>
    Private Sub AboutComputerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutComputerToolStripMenuItem.Click
        Dim ynp As New frmNotepad
        ynp.NotepadUse = 10
        Dim xVer As String = MyStdTitle & " / " & MyShortTitle & DelimDP & _
                           clsUpdate.GetAssemblyVersion() & ControlChars.CrLf & ControlChars.CrLf
        xVer += "DocumentFolder: " & Chr(9) & Chr(9) & MyDocFolder & ControlChars.CrLf
        xVer += "Version: " & Chr(9) & Chr(9) & Chr(9) & System.Environment.Version.ToString & " / " & lWinOs & ControlChars.CrLf
        xVer += "OS-Version: " & Chr(9) & Chr(9) & Chr(9) & System.Environment.OSVersion.ToString & ControlChars.CrLf
        xVer += "OS-Version (long): " & Chr(9) & Chr(9) & lWinOs.ToString & ControlChars.CrLf
        xVer += "64Bit: " & Chr(9) & Chr(9) & Chr(9) & Chr(9) & System.Environment.Is64BitOperatingSystem.ToString & ControlChars.CrLf
        xVer += "64Bit-Process: " & Chr(9) & Chr(9) & Chr(9) & System.Environment.Is64BitProcess.ToString & ControlChars.CrLf
        xVer += "Machine-Name: " & Chr(9) & Chr(9) & System.Environment.MachineName.ToString & ControlChars.CrLf
        xVer += ".NET-Framework-Version: " & Chr(9) & System.Environment.Version.ToString & ControlChars.CrLf
        xVer += "UserDomainName: " & Chr(9) & Chr(9) & System.Environment.UserDomainName.ToString & ControlChars.CrLf
        xVer += "ComputerDomainHost: " & Chr(9) & Chr(9) & CurrentUserAndHost & ControlChars.CrLf


        ynp.NotepadText = xVer
        ynp.ShowDialog()
    End Sub

    Class j ' Threading for sub newbackground
        Public ay As Integer
        Public Sub az()
            ' Opens nothing if a setup form is already open. curPageNo is assigned before the form
            ' is created so the dialog starts on page ay.
            If Application.OpenForms.OfType(Of frmSetup)().Any() Then
                Return
            End If
            frmSetup.curPageNo = ay : Dim x As New frmSetup
            ' ShowDialog blocks until setup is closed.
            x.ShowDialog()
            x = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' startPage is passed on as the setup page number. Exceptions from the dialog are logged and
    ''' not passed to the caller.
    ''' </summary>
    Public Sub sendfrmSetup2Thread(startPage As Integer)
        Dim frm2 As New j

        frm2.ay = startPage
        Try
            ' Windows Forms on a second thread race under Mono: the modal setup dialog runs on the
            ' caller's (UI) thread, and the caller waits until it has closed.
            frm2.az()
        Catch ex As Exception
            WriteLog("Form1.sendfrmSetup2Thread: " & ex.StackTrace & ControlChars.CrLf & ex.Message, logmode, 0, 0, True)
        End Try


    End Sub

    Private Sub System_PowerModeChanged(sender As Object, e As Microsoft.Win32.PowerModeChangedEventArgs)
        ' When the network is ignored, the event is neither handled nor logged.
        If ignoreNetwork Then
            Return
        End If
        ' Suspend takes this host off the shared chat and host lists; Resume adds it back. Other
        ' power modes are only logged.
        Select Case e.Mode
            Case PowerModes.Suspend       'standby
                logoffNetIni()
            Case PowerModes.Resume
                logonNetIni()
        End Select
        WriteLog("Power mode changed: " & e.Mode.ToString, logmode, 0, 0, True)
    End Sub

    Private Sub System_SessionEnding(sender As Object, e As Microsoft.Win32.SessionEndingEventArgs)

        ' Only logs the reason; the session end is neither delayed nor cancelled.
        Select Case e.Reason
            Case SessionEndReasons.Logoff
                WriteLog("System logoff: " & e.Reason.ToString, logmode, 0, 0, True)
            Case SessionEndReasons.SystemShutdown
                WriteLog("System shutdown: " & e.Reason.ToString, logmode, 0, 0, True)
        End Select

    End Sub

    ''' <summary>
    ''' Marks this user offline, releases the last loaded measurement file and removes this host's
    ''' entry. Tree locks are only released when NoRuningLANLETRA returns True.
    ''' </summary>
    Private Sub logoffNetIni()
        WriteToIniFile(ChatFileIni, "Members", CurrentUserAndHost, "offline", 3, False, "", 0)
        unlockMeasureFile(LastLoadFiNa)
        If NoRuningLANLETRA() Then
            unlockNetTreeview(TreeView1, Me.ImageList1, 20)
        End If
        WriteToIniFile(NETini, "Hosts", cvtBase642Hex(SerialHash), "", 3, True, "", 0)
    End Sub

    ''' <summary>
    ''' Mirrors the online half of logoffNetIni. This host is keyed by SerialHash converted from
    ''' Base64 to hex, the same key logoffNetIni clears, and the current time is stored as the
    ''' value.
    ''' </summary>
    Private Sub logonNetIni()
        WriteToIniFile(ChatFileIni, "Members", CurrentUserAndHost, "online", 3, False, "", 0)
        WriteToIniFile(NETini, "Hosts", cvtBase642Hex(SerialHash), Now, 3, False, "", 0)
    End Sub

    ''' <summary>
    ''' Fills every Amsler field with a random deflection of exactly +Klasse or -Klasse, saves the
    ''' grid as a JPEG and appends a line set to Values.txt. disableFocusPoint is held True for the
    ''' whole run and then restored to its previous value.
    ''' </summary>
    Private Sub createStandardAmsler(Klasse As Integer, Optional mitMsg As Boolean = True, Optional hori As Boolean = True, Optional vert As Boolean = True)
        Dim x, y, Wert As Integer
        Dim z As String
        Dim IstnochNiederbrechend As Boolean = disableFocusPoint
        disableFocusPoint = True
        Wert = 0
        Dim encoder As System.Drawing.Imaging.Encoder
        Dim encoderParameter As System.Drawing.Imaging.EncoderParameter
        Dim encoderParameters As System.Drawing.Imaging.EncoderParameters
        Dim mencoder As System.Drawing.Imaging.ImageCodecInfo
        Dim iCount As Integer = 0
        x = 0 : y = 0
        initAmslerBezier(Me, -1, -1, 0, True)
        ' Two passes: the first applies values with only horizontal lines selected, the second
        ' with only vertical lines. Each direction therefore gets its own random values. A
        ' direction whose flag is False is never toggled.
        For iCount = 1 To 2
            If iCount = 1 Then
                If hori Then cbHori.Checked = True
                If vert Then cbVert.Checked = False
            Else
                If hori Then cbHori.Checked = False
                If vert Then cbVert.Checked = True
            End If
            For x = 0 To AnzFelder - 1 ' Zeilen
                For y = 0 To AnzFelder - 1 ' Spalten
                    Wert = 0
                    ' Rnd gives a value from -Klasse to Klasse, and the loop only accepts the two
                    ' extremes. For Klasse 3, Rnd 0.9 gives CInt(5.4) - 3 = 2 and is retried,
                    ' while Rnd 0.95 gives CInt(5.7) - 3 = 3 and is kept. With Klasse 0 the loop
                    ' is skipped and every field gets 0.
                    Do While Not (Wert = Klasse) And Not (Wert = (Klasse * -1))
                        Randomize(CDbl(GetTickCount))
                        Wert = CInt(Rnd() * Klasse * 2) - Klasse
                    Loop
                    ChgAmslerFeldWerteSub(Me, Wert, x, y)

                Next
            Next
        Next
        If hori Then cbHori.Checked = True
        If vert Then cbVert.Checked = True

        ' Klasse is zero-padded to two digits, so class 7 is saved under MacuFix1b as
        ' Klasse_07.jpg before the sequence suffix is added. The folder is created when missing.
        z = MyDocFolder + "MacuFix1b\" + "Klasse_" + Format(Klasse, "00") + ".jpg"
        If Not FolderEx(GetPath(z, True, "\")) Then
            CreateDir(GetPath(z, True, "\"))
        End If
        z = AddLfdNr2Filename(z, 2, 1, "_", "")
        mencoder = GetEncoder(System.Drawing.Imaging.ImageFormat.Jpeg)
        encoder = System.Drawing.Imaging.Encoder.Quality
        encoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
        ' JPEG quality 75 is used for the saved card.
        encoderParameter = New System.Drawing.Imaging.EncoderParameter(encoder, 75L)
        encoderParameters.Param(0) = encoderParameter
        If SaveImage(z, Picb1Bitmap, mencoder, encoderParameter) Then
            PutTextFile(GetPath(z, True, "\") + "Values.txt", GetFileName(z, True, "\", False, 0) + ControlChars.CrLf + _
                "Klasse: " & Klasse & ControlChars.CrLf + lblValues.Text + ControlChars.CrLf, True, 0, False, "")
            If mitMsg Then MsgBox_(mellanoFontMSG, St(287) & ControlChars.Lf & St(369), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.None, 0)
        Else
            If mitMsg Then MsgBox_(mellanoFontMSG, St(287) & ControlChars.Lf & St(39), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Error, 0)
        End If

        disableFocusPoint = IstnochNiederbrechend
    End Sub
#End Region

#Region "Trackbar"
    Public Sub ShowTrackBarWin()
        ' The default position string is "top,left,0,0": the form top plus the title bar height,
        ' and a left edge placing the track bar flush with the form's right edge. With Top 100,
        ' title bar 30, Left 50, Width 800 and a 60-wide track bar, the string is "130,790,0,0".
        Dim WinR As Rectangle = GetWinSizePos("TrackBar", "WinSize", Me.Top + FormTitlebarHeight & "," & Me.Left + Me.Width - frmTrackBar.Width & ",0,0")
        frmTrackBar.winLeft = WinR.X
        frmTrackBar.winTop = WinR.Y
        ' The track bar window is given the picture box's height.
        frmTrackBar.winHeight = PicB1.Height
        frmTrackBar.Show(Me)
    End Sub

#End Region


    Private Sub SetupWizardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetupWizardToolStripMenuItem.Click
        sendfrmSetup2Thread(1)
    End Sub

    Private Sub HelpVideosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpVideosToolStripMenuItem.Click
        ' The video page is opened only when a connection is available; otherwise the no-internet
        ' message appears.
        If clsNetwork.IsConnectionAvailable(True) Then
            clsUpdate.Execute(VideosURL)
        Else ' Kein Internet verfügbar
            MsgBox_(mellanoFontMSG, St(290), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk, 0)
        End If
    End Sub

    Private Sub HelpDSGVOToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpDSGVOToolStripMenuItem.Click
        If clsNetwork.IsConnectionAvailable(True) Then
            clsUpdate.Execute(FormsURL)
        Else ' Kein Internet verfügbar
            MsgBox_(mellanoFontMSG, St(290), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Asterisk, 0)
        End If
    End Sub

    Private Sub PatReplyMailToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PatReplyMailToolStripMenuItem.Click
        If kontextHilfe Then
            Return
        End If
        Dim tplFilename As String = ReadFromIniFile(iniFile, "System", "TemplateRepMailCom", "", IniRetVal.Text, "", 0)
        Dim templateTXT = ""
        Dim ynp As New frmNotepad
        ynp.NotepadUse = 7 ' Template Reply_Mail
        ynp.npFileName = MyDocFolder + "TplRepMailCom.rtf"
        ynp.ShowDialog()
    End Sub


    Private Sub MoveScotMarkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveScotMarkToolStripMenuItem.Click
        Dim cnt As Integer = 0
    End Sub


    Private Sub cmbSuchtext_Click(sender As Object, e As EventArgs) Handles cmbSuchtext.Click
        cmbSuchtext_GotFocus(sender, e)
    End Sub

    ''' <summary>
    ''' Shows the search box in the hint colour while Text2 still holds the St(115) placeholder, and
    ''' in normal text colour otherwise. The Click handler calls this too, so clicking gives the
    ''' same colouring.
    ''' </summary>
    Private Sub cmbSuchtext_GotFocus(sender As Object, e As EventArgs) Handles cmbSuchtext.GotFocus
        Try
10:
            If Text2.Text = St(115) Then
20:
                'muss leer sein
30:
                cmbSuchtext.ForeColor = colHintText
            Else
                cmbSuchtext.ForeColor = colText
            End If
        Catch ex As Exception
            WriteLog("Form1.cmbSuchtext_GotFocus: " & ex.StackTrace & ControlChars.CrLf & ex.Message, logmode, Err.Number, Erl, True)
        End Try
    End Sub

    Private Sub cmbSuchtext_KeyUp(sender As Object, e As KeyEventArgs) Handles cmbSuchtext.KeyUp
        On Error GoTo Err_
10:
        ' Enter first searches the tree for the typed text. If that fails, it looks the formatted
        ' name up in the master data. Any other key is passed on to the form's menu key handling.
        If e.KeyCode = Keys.Enter Then  ' Mit der Enter-Taste
20:
            WriteLog("Do Form1_cmbSuchtext_KeyUp: from: " & sender.ToString, 1100, 0, 0, True)
30:
            Dim typedName As String = formatNameText(cmbSuchtext.Text, 3)
            If findTagInTreeview(Me, TreeView1, cmbSuchtext.Text, 9) Then
                chooseFoundPatient(TreeView1.SelectedNode.Text)
            ElseIf MasterDataEx(splitName(typedName)) Then
                ' A patient of the master data who has no exam yet is not in the tree.
                chooseFoundPatient(typedName)
            End If
        Else
40:
            Form1_KeyUp(sender, e) ' das ist die Tastenauswertung für das Form1-Menü
            Exit Sub
        End If

        Exit Sub
Err_:
        WriteLog("Form1.cmbSuchtext_KeyUp: " & Err.Description, logmode, Err.Number, Erl, True)
    End Sub

    Private Sub cmbSuchtext_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSuchtext.SelectedIndexChanged
        On Error GoTo Err_
10:
        If cmbSuchtext.SelectedIndex > -1 Then
20:
            ' The list entry is split to get the patient number, and the tree is then searched by
            ' KdNr rather than by name.
            Dim xPatName As String = cmbSuchtext.Items(cmbSuchtext.SelectedIndex).ToString
30:
            Dim mData As StammPatDataStrk = splitName(xPatName, True)
40:
            If findTagInTreeview(Me, TreeView1, mData.KdNr, 0) Then chooseFoundPatient(TreeView1.SelectedNode.Text) ' Kdnr wird als Suchtext übergeben
        End If

        Exit Sub
Err_:
        WriteLog("cmbSuchtext_SelectedIndexChanged: " & Err.Description, logmode, Err.Number, Erl, True)
    End Sub

    ' The patient found through the search box is the patient of the next exam: a new exam starts for
    ' him (which frees the grid the start leaves locked), and the tree shows him as the found patient, as
    ' the start does for the last one.
    Private Sub chooseFoundPatient(name As String)
        ' The selected node is kept from before initPatient so it can be selected again
        ' afterwards, but only if it still shows the chosen name.
        Dim node As TreeNode = TreeView1.SelectedNode
        initPatient(True, name)
        If node IsNot Nothing AndAlso node.Text = name Then TreeView1.SelectedNode = node
        Text2.Text = name
        cmbSuchtext.Text = name
    End Sub

    Private Sub StatusStrip1_Click(sender As Object, e As EventArgs) Handles StatusStrip1.Click
        Try
            frmQuickProp.Show()
        Catch ex As Exception
            WriteLog("StatusStrip1_Click: " & ex.StackTrace & ControlChars.CrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub MnuClickSensitivityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MnuClickSensitivityToolStripMenuItem.Click
        Try
            frmQuickProp.Show()
        Catch ex As Exception
            WriteLog("MnuClickSensitivityToolStripMenuItem_Click: " & ex.StackTrace & ControlChars.CrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub MacuFix0ToolStripMenuItem_Click(sender As Object, e As EventArgs)
        MsgBox_(mellanoFontMSG, "Diese Funktion ist noch nicht implementiert...", Me, MessageBoxButtons.OK, "", MessageBoxIcon.Asterisk, 0)
    End Sub

    Private Sub StandardCardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StandardCardToolStripMenuItem.Click
        On Error GoTo Err_

        If kontextHilfe Then Return
100:
        ' Holding CTRL while clicking creates a batch of cards; without it, the user enters a
        ' single class number.
        Dim sWinKey As String = WinKey(True)
120:
        If sWinKey = "CTRL" Then
200:
            Dim klass As Integer = 0
210:
            Dim j As Integer = 0
220:
            Dim istHori As Boolean
            Dim istVert As Boolean
            ' The current line thickness and direction checkboxes are saved so they can be
            ' restored after the batch has drawn with thickness 2.
            Dim normTickness = normThickness
230:
            istHori = cbHori.Checked
240:
            istVert = cbVert.Checked
250:
            normThickness = 2
260:
            ' 15 classes with 10 cards each gives 150 saved images, all created without message
            ' boxes. DoEvents keeps the form responsive between cards.
            For klass = 1 To 15
270:
                For j = 1 To 10
280:
                    createStandardAmsler(klass, False, istHori, istVert)
290:
                    HasChanged = False
                    Application.DoEvents()
                Next
            Next
300:
            normThickness = normTickness
310:
            cbHori.Checked = istHori
320:
            cbVert.Checked = istVert
        Else
130:
            Dim sClass As Integer
            ' Val of non-numeric input is 0, and the nonzero test below then creates no card.
            sClass = CInt(Val(InputBox(St(381), "", "", -1, -1)))
140:
            If sClass Then
150:
                createStandardAmsler(sClass, True, True, True)
            End If

        End If
        Exit Sub
Err_:
        WriteLog("Form1.StandardCardToolStripMenuItem: " & Err.Description, logmode, Err.Number, Erl, True)
        ' After logging, execution continues with the next statement, so a failure during one card
        ' does not stop the batch loop.
        Resume Next

    End Sub

    Private Sub ChatToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChatToolStripMenuItem.Click
        StartChat()
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        MacufixClickStartButton(Me)
    End Sub

#Region "PRG-Mode-Buttons"
    ''' <summary>
    ''' A Tag of "1", "2" or "3" sets PrgMode; any other tag keeps the previous mode but still
    ''' reapplies it. Mode 1 clears CheckBox1 and mode 2 sets it, both showing the picture box. Mode
    ''' 3 hides the picture box and leaves CheckBox1 unchanged.
    ''' </summary>
    Private Sub My_Buttons_Clicked(ByVal sender As System.Object,
                               e As EventArgs)
        ' Our sender object converted and put into a button
        Dim playerButton As Button = DirectCast(sender, Button)

        If playerButton.Tag.ToString = "1" Then
            PrgMode = 1
        End If
        If playerButton.Tag.ToString = "2" Then
            PrgMode = 2
        End If
        If playerButton.Tag.ToString = "3" Then
            PrgMode = 3
        End If
        Select Case PrgMode
            Case 1
                CheckBox1.Checked = False
                PicB1.Visible = True
            Case 2
                CheckBox1.Checked = True
                PicB1.Visible = True
            Case 3
                PicB1.Visible = False
        End Select
        redrawControls()
        ShowStatus()
        TreeView1.Focus()
    End Sub

    ''' <summary>
    ''' Clicks tab button PrgMode - 1, so mode 1 clicks myTabButton(0). A PrgMode outside 1 to 3
    ''' clicks nothing.
    ''' </summary>
    Private Sub performClick4prgMode()
        Select Case PrgMode
            Case 1
                myTabButton(0).PerformClick()
            Case 2
                myTabButton(1).PerformClick()
            Case 3
                myTabButton(2).PerformClick()
        End Select
    End Sub

#End Region

#Region "MacuFix-Button Starten/Prescreening etc."

    Private Sub Timer1macufix_Tick(sender As Object, e As EventArgs) Handles Timer1macufix.Tick
        ' A negative card counter ends the run: the timer stops and the progress bar is reset to
        ' its minimum.
        If MfCardcounter < 0 Then
            Timer1macufix.Enabled = False
            MfproBarTimer.Value = MfproBarTimer.Minimum
        Else
            ' A card still at result 0 when the timer fires was not answered. It gets the full
            ' interval as its reaction time, the average is recomputed and the card is marked
            ' MfResNo before the next card is shown.
            If MfErgebnisse(MfCardcounter) = 0 Then
                Mfreakt(MfCardcounter) = Timer1macufix.Interval
                MacuFixCalcReactMiddle()
                MfErgebnisse(MfCardcounter) = MfResNo
            End If
            MacuFixNewCard(Me)
        End If
    End Sub

    Private Sub Timer1Ablaufmacufix_Tick(sender As Object, e As EventArgs) Handles Timer1Ablaufmacufix.Tick
        ' The bar is updated only while the start button shows the St(260) text; otherwise this
        ' timer switches itself off.
        If btnStart.Text.Equals(St(260)) Then
            Dim acticks As Integer = GetTickCount() - MfProBarTicks
            Dim apbDif As Integer = MfproBarTimer.Maximum - MfproBarTimer.Minimum
            ' The elapsed ticks since MfProBarTicks are shown only when strictly between the bar's
            ' minimum and maximum, so out-of-range values never reach Value.
            If (acticks > MfproBarTimer.Minimum) And (acticks < MfproBarTimer.Maximum) Then
                MfproBarTimer.Value = acticks
                MfproBarTimer.GradientFromColor = Color.Green
                MfproBarTimer.GradientToColor = Color.Red
                MfproBarTimer.GradientDraw = True
                MfproBarTimer.AlignBackColor = False
                MfproBarTimer.Refresh()
                Application.DoEvents()
            End If
        Else

            Timer1Ablaufmacufix.Enabled = False
        End If

    End Sub

#End Region
End Class
