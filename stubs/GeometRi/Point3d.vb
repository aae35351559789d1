' Stand-in for the GeometRi geometry library: only the members that the parts call, with real
' math. Everything is in one global coordinate system.

''' <summary>A point in space.</summary>
Public Class Point3d

    Public Sub New(coord As Object)
    End Sub

    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Function DistanceTo(p As Point3d) As Double
        Return New Vector3d(Me, p).Norm
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("Point3d ({0}, {1}, {2})", X, Y, Z)
    End Function

End Class

''' <summary>A vector in space.</summary>
Public Class Vector3d

    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    ''' <summary>The vector from p1 to p2.</summary>
    Public Sub New(p1 As Point3d, p2 As Point3d)
        Me.New(p2.X - p1.X, p2.Y - p1.Y, p2.Z - p1.Z)
    End Sub

    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public ReadOnly Property Norm As Double
        Get
            Return System.Math.Sqrt(X * X + Y * Y + Z * Z)
        End Get
    End Property

    Public ReadOnly Property Normalized As Vector3d
        Get
            Dim n As Double = Norm
            Return New Vector3d(X / n, Y / n, Z / n)
        End Get
    End Property

    ''' <summary>A vector perpendicular to this one.</summary>
    Public ReadOnly Property OrthogonalVector As Vector3d
        Get
            ' Crossing with the axis least aligned with this vector never gives zero.
            Dim ax As Double = System.Math.Abs(X), ay As Double = System.Math.Abs(Y), az As Double = System.Math.Abs(Z)
            If ax <= ay AndAlso ax <= az Then Return Cross(New Vector3d(1, 0, 0))
            If ay <= az Then Return Cross(New Vector3d(0, 1, 0))
            Return Cross(New Vector3d(0, 0, 1))
        End Get
    End Property

    Public Function Dot(v As Vector3d) As Double
        Return X * v.X + Y * v.Y + Z * v.Z
    End Function

    Public Function Cross(v As Vector3d) As Vector3d
        Return New Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
    End Function

    Public Shared Operator -(v As Vector3d) As Vector3d
        Return New Vector3d(-v.X, -v.Y, -v.Z)
    End Operator

    Public Overrides Function ToString() As String
        Return String.Format("Vector3d ({0}, {1}, {2})", X, Y, Z)
    End Function

End Class

''' <summary>A plane through Point with the normal Normal.</summary>
Public Class Plane3d

    Public Sub New(p As Point3d, normal As Vector3d)
        Point = p
        Me.Normal = normal
    End Sub

    Public ReadOnly Property Point As Point3d
    Public ReadOnly Property Normal As Vector3d

End Class

''' <summary>A circle: centre, radius and the normal of its plane.</summary>
Public Class Circle3d

    Public Sub New(center As Point3d, radius As Double, normal As Vector3d)
        Me.Center = center
        R = radius
        Me.Normal = normal
    End Sub

    Public ReadOnly Property Center As Point3d
    Public ReadOnly Property R As Double
    Public ReadOnly Property Normal As Vector3d

End Class

''' <summary>A line through Point in the direction Direction.</summary>
Public Class Line3d

    Public Sub New(p As Point3d, direction As Vector3d)
        Point = p
        Me.Direction = direction
    End Sub

    Public ReadOnly Property Point As Point3d
    Public ReadOnly Property Direction As Vector3d

End Class
