''' <summary>
''' A helper window that Form1_FormClosed closes when the program ends.
''' </summary>
Public Class wa
End Class
