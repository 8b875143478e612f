Partial Public Class Form1

    ''' <summary>
    ''' Mono sends the wheel to the control that has the focus, not to the one under the pointer as
    ''' a current Windows does: the grid takes the focus when the pointer enters it, so the wheel
    ''' over the grid reaches PicB1_MouseWheel (its keys go on to Form1_KeyUp).
    ''' </summary>
    Private Sub PicB1_MouseEnter(sender As Object, e As EventArgs) Handles PicB1.MouseEnter
        PicB1.Focus()
    End Sub

End Class
