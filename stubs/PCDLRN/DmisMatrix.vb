' Stand-in for PC-DMIS's automation interface (PCDLRN): a coordinate system held in memory.
' PrimaryAxis, SecondaryAxis and TertiaryAxis are the local X, Y and Z axes and Offset the local
' origin, all given in the outer system. Forward maps outer to local, Back local to outer.

Partial Public Class DmisMatrix

    Private ReadOnly m_Axes(2, 2) As Double
    Private ReadOnly m_Origin(2) As Double

    Public Sub New()
        m_Axes(0, 0) = 1
        m_Axes(1, 1) = 1
        m_Axes(2, 2) = 1
    End Sub

    Private Function GetRow(row As Integer) As PointData
        Dim p As New PointData
        p.XYZ(m_Axes(row, 0), m_Axes(row, 1), m_Axes(row, 2))
        Return p
    End Function

    Private Sub SetRow(row As Integer, p As PointData)
        m_Axes(row, 0) = p.X
        m_Axes(row, 1) = p.Y
        m_Axes(row, 2) = p.Z
    End Sub

    Public Property PrimaryAxis As PointData
        Get
            Return GetRow(0)
        End Get
        Set(value As PointData)
            SetRow(0, value)
        End Set
    End Property

    Public Property SecondaryAxis As PointData
        Get
            Return GetRow(1)
        End Get
        Set(value As PointData)
            SetRow(1, value)
        End Set
    End Property

    Public Property TertiaryAxis As PointData
        Get
            Return GetRow(2)
        End Get
        Set(value As PointData)
            SetRow(2, value)
        End Set
    End Property

    Public Property Offset As PointData
        Get
            Dim p As New PointData
            p.XYZ(m_Origin(0), m_Origin(1), m_Origin(2))
            Return p
        End Get
        Set(value As PointData)
            m_Origin(0) = value.X
            m_Origin(1) = value.Y
            m_Origin(2) = value.Z
        End Set
    End Property

    ''' <summary>Maps Point from the outer system into this one (a vector is only turned).</summary>
    Public Function TransformDataForward(Point As PointData, Optional TransformType As ENUM_TRANSFORMATION_TYPES = ENUM_TRANSFORMATION_TYPES.POSITIONDATA_TRANSFORMATION, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Dim v() As Double = {Point.X, Point.Y, Point.Z}
        If TransformType = ENUM_TRANSFORMATION_TYPES.POSITIONDATA_TRANSFORMATION Then
            For n = 0 To 2
                v(n) -= m_Origin(n)
            Next
        End If
        Point.XYZ(Dot(0, v), Dot(1, v), Dot(2, v))
        Return True
    End Function

    ''' <summary>Maps Point from this system back into the outer one (a vector is only turned).</summary>
    Public Function TransformDataBack(Point As PointData, Optional TransformType As ENUM_TRANSFORMATION_TYPES = ENUM_TRANSFORMATION_TYPES.POSITIONDATA_TRANSFORMATION, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Dim r(2) As Double
        For n = 0 To 2
            r(n) = m_Axes(0, n) * Point.X + m_Axes(1, n) * Point.Y + m_Axes(2, n) * Point.Z
            If TransformType = ENUM_TRANSFORMATION_TYPES.POSITIONDATA_TRANSFORMATION Then r(n) += m_Origin(n)
        Next
        Point.XYZ(r(0), r(1), r(2))
        Return True
    End Function

    Private Function Dot(row As Integer, v() As Double) As Double
        Return m_Axes(row, 0) * v(0) + m_Axes(row, 1) * v(1) + m_Axes(row, 2) * v(2)
    End Function

    ''' <summary>The system that maps back what this one maps forward.</summary>
    Public Function Inverse() As DmisMatrix
        Dim m As New DmisMatrix
        For r = 0 To 2
            For c = 0 To 2
                m.m_Axes(r, c) = m_Axes(c, r)
            Next
        Next
        ' The outer origin seen from inside this system.
        For r = 0 To 2
            m.m_Origin(r) = -Dot(r, m_Origin)
        Next
        Return m
    End Function

    ''' <summary>The system that maps forward first through Other, then through this one.</summary>
    Public Function Multiply(Other As DmisMatrix) As DmisMatrix
        Dim m As New DmisMatrix
        For r = 0 To 2
            For c = 0 To 2
                m.m_Axes(r, c) = m_Axes(r, 0) * Other.m_Axes(0, c) + m_Axes(r, 1) * Other.m_Axes(1, c) + m_Axes(r, 2) * Other.m_Axes(2, c)
            Next
        Next
        ' Origin of the product: this origin taken back through Other.
        Dim o As PointData = Offset
        Other.TransformDataBack(o)
        m.Offset = o
        Return m
    End Function

    Private Shared Function Unit(x As Double, y As Double, z As Double) As Double()
        Dim l As Double = System.Math.Sqrt(x * x + y * y + z * z)
        Return {x / l, y / l, z / l}
    End Function

    Private Shared Function CrossOf(a() As Double, b() As Double) As Double()
        Return {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
    End Function

    Private Sub SetAxes(p() As Double, s() As Double, t() As Double)
        For n = 0 To 2
            m_Axes(0, n) = p(n)
            m_Axes(1, n) = s(n)
            m_Axes(2, n) = t(n)
        Next
    End Sub

    Private Function Row(r As Integer) As Double()
        Return {m_Axes(r, 0), m_Axes(r, 1), m_Axes(r, 2)}
    End Function

    ''' <summary>A system whose third axis is Vector and whose origin is Origin.</summary>
    Public Function SetMatrix(Vector As PointData, Origin As PointData, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Dim t() As Double = Unit(Vector.I, Vector.J, Vector.K)
        ' The first axis starts from the world axis least along the third one.
        Dim w() As Double = If(System.Math.Abs(t(0)) <= System.Math.Abs(t(1)) AndAlso System.Math.Abs(t(0)) <= System.Math.Abs(t(2)), {1.0, 0, 0},
                               If(System.Math.Abs(t(1)) <= System.Math.Abs(t(2)), {0, 1.0, 0}, {0, 0, 1.0}))
        Dim s() As Double = CrossOf(t, w)
        s = Unit(s(0), s(1), s(2))
        SetAxes(CrossOf(s, t), s, t)
        Offset = Origin
        Return True
    End Function

    ''' <summary>Turns the first axis about the third so that it points along Vector.</summary>
    Public Function RotateToVector(Vector As PointData, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Dim t() As Double = Row(2)
        Dim d As Double = Vector.I * t(0) + Vector.J * t(1) + Vector.K * t(2)
        Dim p() As Double = Unit(Vector.I - d * t(0), Vector.J - d * t(1), Vector.K - d * t(2))
        SetAxes(p, CrossOf(t, p), t)
        Return True
    End Function

    ''' <summary>
    ''' Turns the system by Angle degrees about its own axis that PlaneType names (X, Y or Z; a
    ''' minus direction turns the other way); about the third axis when none is named.
    ''' </summary>
    Public Function RotateByAngle(Angle As Double, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Dim about As Integer = 2
        Select Case PlaneType
            Case ENUM_PLANE_TYPE.XPLUS, ENUM_PLANE_TYPE.XMINUS : about = 0
            Case ENUM_PLANE_TYPE.YPLUS, ENUM_PLANE_TYPE.YMINUS : about = 1
        End Select
        If PlaneType = ENUM_PLANE_TYPE.XMINUS OrElse PlaneType = ENUM_PLANE_TYPE.YMINUS OrElse PlaneType = ENUM_PLANE_TYPE.ZMINUS Then Angle = -Angle
        Dim a As Double = Angle * System.Math.PI / 180
        Dim u As Integer = (about + 1) Mod 3, v As Integer = (about + 2) Mod 3
        Dim ru() As Double = Row(u), rv() As Double = Row(v)
        For n = 0 To 2
            m_Axes(u, n) = System.Math.Cos(a) * ru(n) + System.Math.Sin(a) * rv(n)
            m_Axes(v, n) = -System.Math.Sin(a) * ru(n) + System.Math.Cos(a) * rv(n)
        Next
        Return True
    End Function

End Class
