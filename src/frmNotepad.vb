Imports System.IO

''' <summary>
''' The text window of the program. NotepadUse (values of NotePadUses) chooses what it edits and
''' what OK does: report and communication templates are saved to npFileName (and their name
''' to the ini file), encrypted files (patient history) are saved AES-encrypted, the output box
''' only shows, the chat appends to the chat file, and the input box hands its text back through
''' the Shared NotepadRTFReturn and NotepadText (NotepadUse stays 99 only when OK was pressed).
''' </summary>
Public Class frmNotepad
    Public NotepadUse As Integer = 0
    Public NotepadRTFinput As String = ""
    Public NotepadbtnOKtxt As String = ""
    Public npFileName As String = ""
    Public npEncrypting As Boolean = False
    ''' <summary>
    ''' Shared: callers set them on the instance or on the class before showing and read the
    ''' results on the class. A new notepad starts them empty; NotepadText and NotepadTitleText
    ''' are taken when the window is shown.
    ''' </summary>
    Public Shared NotepadText As String = ""
    Public Shared NotepadTitleText As String = ""
    Public Shared NotepadRTFReturn As String = ""

    Private accepted As Boolean = False
    Private chatFileTime As Date = Date.MinValue

    Public Sub New()
        InitializeComponent()
        ' Values of an earlier notepad must not show up in this one.
        NotepadText = ""
        NotepadTitleText = ""
        NotepadRTFReturn = ""
    End Sub

    Private Sub frmNotepad_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Return
        Try
            accepted = False
            If NotepadbtnOKtxt.Length > 0 Then btnOK.Text = NotepadbtnOKtxt
            If NotepadTitleText.Length > 0 Then
                Me.Text = NotepadTitleText
            ElseIf npFileName.Trim.Length > 0 Then
                Me.Text = npFileName
            End If
            If NotepadUse = NotePadUses.Chat Then
                RTB1.ReadOnly = True
                txtChat.Visible = True
                btnCancel.Visible = False
                Me.AcceptButton = btnOK
                loadChat()
                TimerChat.Enabled = True
            ElseIf NotepadRTFinput.Length > 0 Then
                setContent(NotepadRTFinput)
            ElseIf npFileName.Trim.Length > 0 AndAlso File.Exists(npFileName) Then
                npLoad()
            ElseIf NotepadText.Length > 0 Then
                RTB1.Text = NotepadText
            End If
            If NotepadUse = NotePadUses.OutputBox Then btnCancel.Visible = False
            NotepadText = ""
            NotepadTitleText = ""
        Catch ex As Exception
            WriteLog("frmNotepad.VisibleChanged: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub setContent(s As String)
        If s.TrimStart.StartsWith("{\rtf") Then
            RTB1.Rtf = s
        Else
            RTB1.Text = s
        End If
    End Sub

    ''' <summary>
    ''' Encrypted files hold Base64 text of the AES ciphertext of the RTF, as saveRTBHistory and
    ''' loadRTBHistory write and read them.
    ''' </summary>
    Private Sub npLoad()
        If npEncrypting Then
            Dim b() As Byte = GetFileBinary(npFileName)
            If Not IsNothing(b) Then setContent(clsCrypto.DecryptAESString2String(ByteArray2TextString(b), aesKey))
        Else
            setContent(GetTextFile(npFileName))
        End If
    End Sub

    Private Sub npSave()
        Dim dir As String = Path.GetDirectoryName(npFileName)
        If dir.Length > 0 AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
        If npEncrypting Then
            PutFileBinary(npFileName, TextString2ByteArray(clsCrypto.EncryptAESString2String(RTB1.Rtf, aesKey)))
        ElseIf NotepadUse = NotePadUses.SMSTemplate Then
            ' The SMS is sent with the file's text as it is, so this template is kept as plain text.
            File.WriteAllText(npFileName, RTB1.Text)
        Else
            File.WriteAllText(npFileName, RTB1.Rtf)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            Select Case NotepadUse
                Case NotePadUses.Chat
                    sendChat()
                    Return
                Case NotePadUses.InputBox
                    NotepadRTFReturn = RTB1.Rtf
                    NotepadText = RTB1.Text
                Case NotePadUses.ReminderTemplate, NotePadUses.TrendTemplate, NotePadUses.InvitationTemplate
                    ' frmReports keeps these names relative to MyDocFolder.
                    npSave()
                    WriteToIniFile(iniFile, "System", Choose(NotepadUse, "TemplateReminder", "TemplateTrend", "TemplateInvitation"), Path.GetFileName(npFileName))
                Case NotePadUses.EMailTemplate, NotePadUses.SMSTemplate, NotePadUses.EMailRepTemplate
                    npSave()
                    WriteToIniFile(iniFile, "System", If(NotepadUse = NotePadUses.EMailTemplate, "TemplateMailCom", If(NotepadUse = NotePadUses.SMSTemplate, "TemplateSMSCom", "TemplateRepMailCom")), npFileName)
                Case NotePadUses.EncryptedFiles
                    If npFileName.Trim.Length > 0 Then npSave()
            End Select
            accepted = True
        Catch ex As Exception
            WriteLog("frmNotepad.btnOK_Click: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmNotepad_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' An input box closed without OK returns nothing and gives up its NotepadUse of 99.
        If NotepadUse = NotePadUses.InputBox And Not accepted Then
            NotepadUse = 0
            NotepadRTFReturn = ""
            NotepadText = ""
        End If
        If NotepadUse = NotePadUses.Chat Then
            TimerChat.Enabled = False
            ChatActive = False
        End If
    End Sub

#Region "Chat"
    Private Sub loadChat()
        Try
            If ChatFileRTF.Length > 0 AndAlso File.Exists(ChatFileRTF) Then
                chatFileTime = File.GetLastWriteTime(ChatFileRTF)
                setContent(GetTextFile(ChatFileRTF))
                RTB1.SelectionStart = RTB1.TextLength
                RTB1.ScrollToCaret()
            End If
        Catch ex As Exception
            WriteLog("frmNotepad.loadChat: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub sendChat()
        If txtChat.Text.Trim.Length = 0 Then Return
        loadChat()
        RTB1.AppendText(Now.ToString("dd.MM.yyyy HH:mm") & " " & CurrentUserAndHost & ": " & txtChat.Text & vbCrLf)
        File.WriteAllText(ChatFileRTF, RTB1.Rtf)
        chatFileTime = File.GetLastWriteTime(ChatFileRTF)
        txtChat.Clear()
        txtChat.Focus()
    End Sub

    Private Sub TimerChat_Tick(sender As Object, e As EventArgs) Handles TimerChat.Tick
        Try
            If ChatFileRTF.Length > 0 AndAlso File.Exists(ChatFileRTF) Then
                If File.GetLastWriteTime(ChatFileRTF) <> chatFileTime Then loadChat()
            End If
        Catch ex As Exception
            WriteLog("frmNotepad.TimerChat_Tick: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
#End Region
End Class
