' Runs a step-by-step setup wizard whose page headers and texts come from a language-specific XML
' file. The constructor sizes the form, applies language and fonts, lays out the controls and
' loads the page strings. The Shown handler then renders the current page and runs its page
' action. Each forward or back click moves the shared page counter, re-renders the text and opens
' the settings dialog on the tab for that page. Page 0 handles the password, and the last page
' shows only its text.
Imports System.Windows.Forms

Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so the page reached survives closing and reopening the wizard within the same run.
    ''' </summary>
    Public Shared curPageNo As Integer = 0
    ''' <summary>
    ''' Index of the last page; it is replaced when the loaded page strings end before the array
    ''' does.
    ''' </summary>
    Dim maxPageNo As Integer = 5

    ''' <summary>
    ''' Holds 50 strings in pairs: index 2n is the header of page n and 2n+1 is its body text.
    ''' </summary>
    Dim strField(49) As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Me.Top = 30
        Me.Left = 30
        Me.Width = 726
        Me.Height = 740
        TopMost = True

        setLanguage()

        formResize()
        LoadSetupHelpPages()
    End Sub

    Private Sub frmSetup_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        formResize()
    End Sub
    Private Sub frmSetup_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        setText()
        TopMost = True
        selectNShowProperties()
    End Sub
    Sub formResize()
        ' All four buttons share one width. At form width 726, 726/4.5 = 161.3 rounds to 161, and
        ' the gap between buttons is CInt(161/15) = 11.
        btnback.Width = CInt(Me.Width / 4.5)
        btnEnd.Width = btnback.Width
        btnForward.Width = btnback.Width
        btnManual.Width = btnback.Width

        lblHeader.Width = Me.Width - 40
        lblHeader.Height = 60
        lblHeader.Left = 10

        lblText.Top = lblHeader.Top + lblHeader.Height + 5
        lblText.Width = lblHeader.Width
        lblText.Height = Me.Height - btnback.Height - winPadding - 120
        lblText.Left = 10

        btnback.Top = lblText.Top + lblText.Height + 10
        btnEnd.Top = btnback.Top
        btnForward.Top = btnback.Top
        btnManual.Top = btnback.Top

        btnManual.Left = btnback.Left + btnback.Width + CInt(btnback.Width / 15)
        btnEnd.Left = btnManual.Left + btnManual.Width + CInt(btnback.Width / 15)
        btnForward.Left = btnEnd.Left + btnEnd.Width + CInt(btnback.Width / 15)

        btnback.Enabled = curPageNo > 0
    End Sub
    Sub setLanguage()
        If right2left Then
            RightToLeft = RightToLeft.Yes
            ' Only the form's direct child controls get the right-to-left setting, help navigator
            ' and font here.
            For Each C As Control In Controls
                hp.SetHelpNavigator(C, HelpNavigator.Topic)
                C.RightToLeft = RightToLeft.Yes
                C.Font = mellanoFont
            Next
        Else
            RightToLeft = RightToLeft.No
            For Each C As Control In Controls
                hp.SetHelpNavigator(C, HelpNavigator.Topic)
                C.RightToLeft = RightToLeft.No
                C.Font = mellanoFont
            Next
        End If
        lblHeader.Font = mellanoFontBold
        lblText.Font = mellanoFont

        btnEnd.Text = St(157)
        btnForward.Text = St(403) & " >>>"
        btnback.Text = "<<< " & St(404)
        btnManual.Text = St(204)

        ' Addition binds tighter than &, so page index 0 appears as 1 in the title.
        Text = St(180) & " " & St(345) & DelimDP & curPageNo + 1
    End Sub
    Private Sub LoadSetupHelpPages()
        ' Any error is logged with the numbered label from Erl, and execution resumes at the
        ' following statement.
        On Error GoTo ErrorHandler
        Dim t As Integer = 0

        ' The XML lookup fills strField by index for the current language. The first empty slot t
        ' marks the end, so maxPageNo becomes t/2 - 1; for example, a gap at index 12 gives pages
        ' 0 to 5. If the file is missing, nothing is loaded and the default stays.
        Dim SetupWizFile As String = LanguagesPath & "SetupWiz" & help_ext & ".xml"

10:     If FileEx(SetupWizFile, False) Then
            'Auswahlliste der verfügbaren Dialoge aufbauen,
            'dazu wird die Datei Languages.xml ausgewertet,
            'auch dort wird automatisch dieselbe Sprache eingestellt.
20:         Dim strLng() As String = getAvailLanguages(LanguagesPath & "Languages.xml", True, Me, True)

30:         For t = UBound(strLng) - 1 To 0 Step -1
40:             strLng(t + 1) = strLng(t)
            Next
            strLng(0) = "automatic|" & St(169)
50:         If Not FileEx(SetupWizFile, False) Then
70:
80:
90:
            End If

200:        strField = XMLReaderFast(SetupWizFile, "/trans/st/" & CurrLanguage, UBound(strField), Me, False, "index", "english", True, Nothing, True)
210:        replaceStrField(strField)
220:        For t = 0 To strField.Length - 1
230:            If strField(t) Is Nothing Then
240:                maxPageNo = CInt(t / 2 - 1)
250:                Exit For
                End If
            Next
        End If
        Exit Sub
ErrorHandler:        WriteLog("frmSetup.LoadSetupHelpPages: " & Err.Description, logmode, 0, Err.Erl, True)
        Resume Next
    End Sub
    Sub setText()
        ' The header is split on ">>>" into up to six parts. On middle pages, each part goes on
        ' its own line after the label St(406+t), and the body follows. St(410) is appended only
        ' on middle pages, and St(405) on every page but the last.
        lblHeader.Text = strField(curPageNo * 2)

        Dim str() As String = Split(lblHeader.Text, ">>>")

        Dim t As Integer = 0

        lblText.Text = ""
        If curPageNo > 0 And curPageNo < maxPageNo Then
            For t = 0 To 5
                If UBound(str) >= t Then lblText.Text &= vbCrLf & St(406 + t) & DelimDP & str(t).Trim
            Next
        End If

        lblText.Text &= vbCrLf & vbCrLf & strField(curPageNo * 2 + 1)
        If curPageNo > 0 And curPageNo < maxPageNo Then lblText.Text &= vbCrLf & vbCrLf & St(410)
        If curPageNo < maxPageNo Then lblText.Text &= vbCrLf & vbCrLf & St(405)
    End Sub
    Private Sub btnForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForward.Click
        ' Both buttons are re-enabled first, so only the boundary check below disables one.
        btnback.Enabled = True
        btnForward.Enabled = True

        If curPageNo < maxPageNo Then
            curPageNo = curPageNo + 1
            setText()
            ' Reaching maxPageNo disables forward. The dialog call below then opens nothing,
            ' because only pages strictly between 0 and maxPageNo show it.
            If curPageNo = maxPageNo Then btnForward.Enabled = False
        End If

        Text = St(180) & " " & St(345) & DelimDP & curPageNo + 1
        selectNShowProperties()
    End Sub

    Private Sub btnback_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnback.Click
        btnback.Enabled = True
        btnForward.Enabled = True

        If curPageNo > 0 Then
            curPageNo = curPageNo - 1
            setText()
            If curPageNo = 0 Then btnback.Enabled = False
        End If
        Text = St(180) & " " & St(345) & DelimDP & curPageNo + 1
        ' Page 0's password step belongs to the wizard's start (Shown), not to a step back.
        If curPageNo > 0 Then selectNShowProperties()
    End Sub
    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        Me.Close()
    End Sub
    Private Sub btnManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManual.Click
        ' If the manual is not in the documents folder, it is downloaded and then copied from the
        ' downloads folder under the file name taken from the download URL. It is opened only if
        ' the file exists afterwards.
        Dim manualFile As String = MyDocFolder & "LANLETRA-Professional" & help_ext & ".pdf"
        If Not FileEx(manualFile, False) Then
            DownloadProfManual(Me)
            Dim downloadFolder As String = GetSpecialFolder(CSIDLS.CSIDL_DOWNLOADS, False, False)
            CopyFile(downloadFolder & GetFileName(frmDownloadFile.DownloadFileURL, True, "/", False, 0), manualFile, True, False, False, False, Nothing)
        End If
        If FileEx(manualFile, False) Then clsUpdate.Execute(manualFile)
    End Sub
    Private Sub selectNShowProperties()
        ' A Properties dialog is created on every call but shown only on middle pages; it is
        ' disposed either way.
        Dim props As New Properties
        props.Top = Top
        props.Left = Left + Width + 10
        Select Case curPageNo
            Case 0
                ' If the vault file exists, a password already exists: OK leads to a password
                ' change, with message St(426) when ChangePwd returns 0, while Cancel sets
                ' stopProgram. Without the file, a first password is set.
                If FileEx(MyAESTresor, False) Then
                    Dim r As MsgBoxResult = MsgBox_(mellanoFontMSG, St(408), Me, MessageBoxButtons.OKCancel, " ", MessageBoxIcon.Information, 0)
                    If r = MsgBoxResult.Ok Then
                        If ChangePwd() = 0 Then MsgBox_(mellanoFontMSG, St(426), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
                    Else
                        stopProgram = True
                    End If
                Else
                    set1stPwd()
                End If
                ' The application is exited when stopProgram is set. If that throws, the error is
                ' logged and End terminates the process.
                If stopProgram Then
                    Try
100:                    Application.Exit()
110:
                    Catch ex As Exception
                        WriteLog("frmSetup.selectNShowProperties: " & ex.StackTrace & vbCrLf & ex.Message, logmode, Err.Erl, 0, True)
                        Application.Exit()
                        End
                    End Try
                End If
            Case 1
                ' propertyTab is set on the class, not on the instance, before the dialog opens,
                ' and selects which tab the dialog shows for this page.
                Properties.propertyTab = 1
            Case 2
                Properties.propertyTab = 6
            Case 3 : Properties.propertyTab = 2
            Case 4 : Properties.propertyTab = 1
            Case 5 : Properties.propertyTab = 2
            Case 6 : Properties.propertyTab = 2
            Case 7 : Properties.propertyTab = 2
            Case 8
        End Select
        If curPageNo > 0 And curPageNo < maxPageNo Then props.ShowDialog()
        props.Dispose()
        props = Nothing
    End Sub
End Class
