Partial Public Class Properties
    ''' <summary>
    ''' Gives every control that has a help text (hp) but no tooltip (tt1) that text as its tooltip.
    ''' </summary>
    Private Sub setTT()
        Try
            setTTControls(Me.Controls)
        Catch ex As Exception
            WriteLog("Properties.setTT: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub setTTControls(ctrls As Control.ControlCollection)
        For Each c As Control In ctrls
            Dim h As String = hp.GetHelpString(c)
            If Not String.IsNullOrEmpty(h) AndAlso String.IsNullOrEmpty(tt1.GetToolTip(c)) Then tt1.SetToolTip(c, h)
            If c.HasChildren Then setTTControls(c.Controls)
        Next
    End Sub
End Class
