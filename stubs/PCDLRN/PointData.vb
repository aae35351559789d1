' Stand-in for PC-DMIS's automation interface (PCDLRN): a point or vector held in memory.
' I, J and K are the same three numbers as X, Y and Z, read as a direction.

Partial Public Class PointData

    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Property I As Double
        Get
            Return X
        End Get
        Set(value As Double)
            X = value
        End Set
    End Property

    Public Property J As Double
        Get
            Return Y
        End Get
        Set(value As Double)
            Y = value
        End Set
    End Property

    Public Property K As Double
        Get
            Return Z
        End Get
        Set(value As Double)
            Z = value
        End Set
    End Property

    Public Sub XYZ(x As Double, y As Double, z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Sub IJK(i As Double, j As Double, k As Double)
        XYZ(i, j, k)
    End Sub

End Class

''' <summary>The creatable class of a PointData.</summary>
Partial Public Class PointDataClass
    Inherits PointData
End Class
