Public Class SplashScreen1
    ''' <summary>
    ''' False: the start-up splash with its progress bar. True: the About box, closed with OK.
    ''' </summary>
    Public Property btnOkShow As Boolean
        Get
            Return btnOk.Visible
        End Get
        Set(value As Boolean)
            btnOk.Visible = value
            SplashProgressBar.Visible = Not value
            Me.ControlBox = value
        End Set
    End Property

    Private Sub SplashScreen1_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Return
        ' A start that asks the first password leaves this instance hidden but not closed, and Mono's ShowDialog
        ' disables every open form, this one too: About would open greyed out and could not be closed.
        If Me.Modal Then Me.Enabled = True
        Try
            lblTitle.Text = SplashScreenTitle
            lblMotto.Text = SplashScreenMotto
            Me.Text = MyShortTitle
            lblVersion.Text = "Version " & clsUpdate.GetAssemblyVersion()
        Catch ex As Exception
            WriteLog("SplashScreen1.VisibleChanged: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub
End Class
