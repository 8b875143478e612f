''' <summary>
''' Downloads the file at DownloadFileURL with a progress bar, can check its signature, and then
''' runs it. Callers set the three shared fields before constructing the form, because the
''' constructor already reads the URL. All the work happens in the Shown handler, which then closes
''' the form with normalClose set to True. Any other close is treated as a cancel and sets Abbruch.
''' The window position is saved to and restored from the local ini file under DownloadWin/WinSize.
''' </summary>
Public Class frmDownloadFile

    Public Shared DownloadFileURL As String = ""
    Public Shared CheckSignatur As Boolean = True
    Public Shared startProcessAfterDownload As Boolean = False

    Private normalClose As Boolean = False
    Private MsgBoxO As Form
    Private FiNa As String = ""


    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Button1.Text = St(69)
        Label1.Text = DownloadFileURL
        Me.Text = St(323)
        normalClose = False
        ' With an empty URL the form closes at once, and the close is not counted as normal.
        If DownloadFileURL.Length = 0 Then
            normalClose = False
            Me.Close()
        End If
        ' The form that is active at construction time becomes the owner of the warning boxes
        ' shown later.
        MsgBoxO = ActiveForm
        Call Form_Resize()
    End Sub

    Private Sub frmDownloadFile_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The saved value has the form "top,left,width,height", with top and left passed through
        ' MussGTInt.
        Dim retsize As String = CStr(MussGTInt(Me.Top, 10, False)) & "," & CStr(MussGTInt(Me.Left, 10, False)) & "," & CStr(Me.Width) & "," & CStr(Me.Height)
        WriteToIniFile(localinifile, "DownloadWin", "WinSize", retsize, 3, False, "", 0)
        UpdateInProgress = False
        ' Only a user-initiated close that is not normal sets Abbruch. Button1 sets Abbruch
        ' itself.
        If normalClose = False Then
            If e.CloseReason = CloseReason.UserClosing Then
                Abbruch = True
            End If
        Else
            If FileEx(FiNa, False) Then
            Else
                ScreenMousePointer(Me, MousePointer.normal)
            End If
        End If

    End Sub

    Private Sub frmDownloadFile_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        Dim signatur As String = ""
        Dim Hash As String = ""


        ' Refresh paints the form before the download runs in this handler.
        Me.Refresh()
        Dim DoDlg As Boolean = True
        ' The returned path is kept in FiNa so that FormClosing can check it as well.
        FiNa = clsUpdate.downloadSetupFile(DownloadFileURL, Me.ProgressBar1)
        If FileEx(FiNa, False) Then
            ' DoDlg chooses the warning. It is True when the file was deleted because its
            ' signature was missing or failed the RSA check, which shows St(319). It is False when
            ' no file was downloaded, which shows St(213).
            If CheckSignatur Then
                If clsUpdate.DownloadSignatur.Length > 0 Then
                    ' The check verifies the hash of the file, not the file itself, against
                    ' clsUpdate.DownloadSignatur using mellanoPubRSAKey.
                    Hash = clsCrypto.HashAFile(FiNa, clsCrypto.HashLen.b512)
                    If clsCrypto.RSASignChk(Hash, clsUpdate.DownloadSignatur, mellanoPubRSAKey) = False Then
                        Kill_(FiNa, 3, True)
                        DoDlg = True
                    Else
                        DoDlg = False
                    End If
                Else
                    Kill_(FiNa, 3, True)
                    DoDlg = True
                End If
            Else
                DoDlg = False
            End If
        Else
            DoDlg = False
        End If
        ' The file is checked again because a failed signature check has deleted it.
        If FileEx(FiNa, False) Then
            If startProcessAfterDownload = False Then
                ' The current time is recorded under System/UpdateSearch before the file is
                ' executed.
                WriteToIniFile(iniFile, "System", "UpdateSearch", CStr(Date.Now), 3, False, "", 0)
                Call clsUpdate.ExecuteAndEnd(FiNa)
            Else
                Call clsUpdate.Execute(FiNa) ' opens it with xdg-open under Mono
            End If
        Else
            ' After a cancel no warning is shown.
            If Abbruch Then
            Else
                If DoDlg Then
                    MsgBox_(mellanoFontMSG, St(319), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Warning, 0)
                Else
                    MsgBox_(mellanoFontMSG, St(213), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Warning, 0)
                End If

            End If
        End If
        Abbruch = False
        ' Back to the declared defaults: the manual's download sets both the other way, an update relies on them.
        CheckSignatur = True : startProcessAfterDownload = False
        ' Setting normalClose marks this close as normal, so FormClosing does not set Abbruch.
        normalClose = True
        Me.Close()
    End Sub

    Private Sub frmDownloadFile_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        Call Form_Resize()
    End Sub

    Private Sub Form_Resize()
        ' Height is fixed at 200 whatever height was saved. For example, with a width of 350 the
        ' progress bar becomes 310 wide and Button1's right edge lines up with the bar's right
        ' edge.
        Dim winsizepos As Rectangle = GetWinSizePos("DownloadWin", "WinSize", "10,10,350,600")
        Me.Top = winsizepos.Top
        Me.Left = winsizepos.Left
        Me.Width = winsizepos.Width
        Me.Height = 200
        ProgressBar1.Width = Me.Width - 40
        Button1.Left = ProgressBar1.Left + ProgressBar1.Width - Button1.Width
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Button1 cancels: it sets Abbruch and closes the form as a close that is not normal.
        Abbruch = True
        normalClose = False
        Me.Close()
    End Sub

    Private Sub frmDownloadFile_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.Visible = True
    End Sub

End Class
