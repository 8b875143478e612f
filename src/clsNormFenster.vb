''' <summary>
''' Puts a dialog into its normal state: not minimised or maximised and fully inside the
''' working area of the screen it is on.
''' </summary>
Public Class clsNormFenster
    Public Shared Sub NormFensterSub(frm As Form)
        Try
            frm.WindowState = FormWindowState.Normal
            Dim area As Rectangle = Screen.FromControl(frm).WorkingArea
            If frm.Width > area.Width Then frm.Width = area.Width
            If frm.Height > area.Height Then frm.Height = area.Height
            If frm.Left < area.Left Then frm.Left = area.Left
            If frm.Top < area.Top Then frm.Top = area.Top
            If frm.Right > area.Right Then frm.Left = area.Right - frm.Width
            If frm.Bottom > area.Bottom Then frm.Top = area.Bottom - frm.Height
        Catch ex As Exception
            WriteLog("clsNormFenster.NormFensterSub: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Class
