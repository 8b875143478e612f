Partial Public Class Form1

    ''' <summary>
    ''' A grid-line box (horizontal or vertical, or CheckBox1 switching the analysis mode) has
    ''' changed: the grid is drawn again with the directions now chosen, which also recalculates
    ''' the values in lblValues for them.
    ''' </summary>
    Private Sub cbHori_CheckedChanged(sender As Object, e As EventArgs)
        If kontextHilfe Then Exit Sub
        Try
            PicB1.Refresh()
        Catch ex As Exception
            WriteLog("Form1.cbHori_CheckedChanged: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

End Class
