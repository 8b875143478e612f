' Declares the UserControl3D class, which defines no members of its own.
Imports System.Windows.Media.Media3D

Public Class UserControl3D

End Class
