''' <summary>
''' Shows a topmost browser window that loads the page wizardURL plus help_ext plus ".html", placing
''' itself from the saved "WizardWin" ini entry. If the synchronous internet check fails, it writes
''' a short German error page to MyDocFolder and loads that instead. Closing the form writes its
''' position and size back to the local ini file.
''' </summary>
Public Class Wizard

    ''' <summary>
    ''' Shared and read only in the constructor, so it must be set before a Wizard is created.
    ''' </summary>
    Public Shared wizardURL As String = ""
    Public Sub New()

        ResumeLayout()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        On Error Resume Next

        Me.Opacity = WinOpacity
        r2lControls(Me)
        Me.TopMost = True

        Dim myurl As String = wizardURL & help_ext & ".html"

        Dim myrec As Rectangle
        myrec = ModLANLETRA.GetWinSizePos("WizardWin", "WinSize", "10,10,350,600")
        Me.Top = myrec.Y
        Me.Left = myrec.X
        Me.Width = myrec.Width
        Me.Height = myrec.Height


        Web1.ScriptErrorsSuppressed = True
        lastcheckTick = 0
        If (clsNetwork.AvailInternetSync(False) = True) Then 'geht nur synchron
            'don't do anything
        Else
            'immer nur seitenkopf; nur als info
            Dim msg As String = "<!DOCTYPE html PUBLIC " & Chr(34) & "-//W3C//DTD HTML 4.01 Transitional//EN" &
                    Chr(34) & " " & Chr(34) & "Http://www.w3.org/TR/html40/loose.dtd" & Chr(34) & ">" & vbLf
            msg += "<html lang=" & Chr(34) & "de" & Chr(34) & ">" & vbLf
            msg += "<head><title>" & "LANLETRA-Hilfe" & "</title></head>"
            msg += "<body><h3>Fehler</h3><p>Kein Zugriff auf das Internet möglich</p></body></html>"
            msg = cvtTxt2html(msg)

            PutTextFile(MyDocFolder & "noInternet.html", msg, False, 0, False, "")

            ' Replaces the online address, so the Navigate below shows the local error page.
            myurl = MyDocFolder & "noInternet.html"
        End If

        Web1.Navigate(myurl)
    End Sub

    Private Sub Wizard_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim tmpStr As String = MussGTInt(Me.Top, 10, False) & "," & MussGTInt(Me.Left, 10, False) & "," & Me.Width & "," & Me.Height
        WriteToIniFile(ModLANLETRA.localinifile, "WizardWin", "WinSize", tmpStr, 3, False, "", 0)
    End Sub

    Private Sub Wizard_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize

    End Sub

End Class
