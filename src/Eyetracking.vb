''' <summary>
''' The webcam window (its menu item is kept disabled by the program).
''' </summary>
Public Class Eyetracking
End Class
