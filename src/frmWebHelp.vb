''' <summary>
''' Shows the help page that showHelp puts into the Shared WebHtmlCode.
''' </summary>
Public Class frmWebHelp
    Public Shared WebHtmlCode As String = ""

    Private Sub frmWebHelp_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Web1.DocumentText = WebHtmlCode
        Catch ex As Exception
            WriteLog("frmWebHelp.Load: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Class
