''' <summary>
''' Holds a 3D point and builds rotated or perspective-projected copies of it. Every transform
''' returns a new Point3D_my and leaves the instance it was called on unchanged, so calls can be
''' chained, for example a RotateX result passed on to Project.
''' </summary>
Public Class Point3D_my

    Protected m_x As Double
    Protected m_y As Double
    Protected m_z As Double

    Protected m_BezierField2D() As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        ' Assigning through the properties rather than the fields keeps any later setter logic in
        ' effect for new points.
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Property X() As Double
        Get
            Return Me.m_x
        End Get
        Set(ByVal value As Double)
            Me.m_x = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return Me.m_y
        End Get
        Set(ByVal value As Double)
            Me.m_y = value
        End Set
    End Property

    Public Property Z() As Double
        Get
            Return Me.m_z
        End Get
        Set(ByVal value As Double)
            Me.m_z = value
        End Set
    End Property

    ''' <summary>
    ''' Converts whole degrees to radians and rotates in the Y-Z plane; (0,1,0) turned by 90 gives
    ''' about (0,0,1), since cos 90 leaves a tiny rounding remainder in Y.
    ''' </summary>
    Public Function RotateX(ByVal angle As Integer) As Point3D_my
        Dim rad = angle * Math.PI / 180

        Dim cosa As Double = Math.Cos(rad)
        Dim sina As Double = Math.Sin(rad)
        Dim newY As Double = Me.Y * cosa - Me.Z * sina
        Dim newZ As Double = Me.Y * sina + Me.Z * cosa
        Return New Point3D_my(Me.X, newY, newZ)

    End Function

    ''' <summary>
    ''' Rotation about the Y axis; (1,0,0) turned by 90 gives about (0,0,-1).
    ''' </summary>
    Public Function RotateY(ByVal angle As Integer) As Point3D_my
        Dim rad = angle * Math.PI / 180

        Dim cosa As Double = Math.Cos(rad)
        Dim sina As Double = Math.Sin(rad)
        Dim newZ As Double = Me.Z * cosa - Me.X * sina
        Dim newX As Double = Me.Z * sina + Me.X * cosa
        Return New Point3D_my(newX, Me.Y, newZ)
    End Function

    ''' <summary>
    ''' Rotation about the Z axis; (1,0,0) turned by 90 gives about (0,1,0).
    ''' </summary>
    Public Function RotateZ(ByVal angle As Integer) As Point3D_my
        Dim rad = angle * Math.PI / 180

        Dim cosa As Double = Math.Cos(rad)
        Dim sina As Double = Math.Sin(rad)
        Dim newX As Double = Me.X * cosa - Me.Y * sina
        Dim newY As Double = Me.X * sina + Me.Y * cosa
        Return New Point3D_my(newX, newY, Me.Z)
    End Function

    ''' <summary>
    ''' The result is typed Object but is always a Point3D_my, so callers need a cast.
    ''' </summary>
    Public Function Project(ByVal viewWidth As Integer, ByVal viewHeight As Integer, ByVal fov As Integer, ByVal viewDistance As Integer) As Object
        ' With fov 256, viewDistance 4, Z 0 and X 1 in a 640-wide view, factor is 64 and newX is
        ' 384. A sum of zero gives an infinite or NaN factor.
        Dim factor As Double = fov / (viewDistance + Me.Z)
        Dim newX As Double = Me.X * factor + viewWidth / 2
        Dim newY As Double = Me.Y * factor + viewHeight / 2

        Return New Point3D_my(newX, newY, Me.Z)
    End Function


End Class
