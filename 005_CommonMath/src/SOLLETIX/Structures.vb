Imports PCDLRN

Namespace SOLLETIX

    ''' <summary>
    ''' The geometric building blocks. Its types are also reached by their own names in
    ''' SOLLETIX (e.g. SOLLETIX.Vektor3).
    ''' </summary>
    Public Module Structures

        ''' <summary>
        ''' A direction vector I, J, K. Normalize changes the vector itself and returns it.
        ''' </summary>
        <Serializable()>
        Public Class Vektor3
            Implements ICloneable

            Public Sub New()
            End Sub

            Public Sub New(ByVal I As Double, ByVal J As Double, ByVal K As Double)
                Me.I = I
                Me.J = J
                Me.K = K
            End Sub

            Public Sub New(ByVal PointData As PCDLRN.PointData)
                Me.New(PointData.I, PointData.J, PointData.K)
            End Sub

            Public Property I As Double
            Public Property J As Double
            Public Property K As Double

            Public Sub IJK(ByVal I As Double, ByVal J As Double, ByVal K As Double)
                Me.I = I
                Me.J = J
                Me.K = K
            End Sub

            Public ReadOnly Property Lenght As Double
                Get
                    Return System.Math.Sqrt(I * I + J * J + K * K)
                End Get
            End Property

            Public Function Normalize() As Vektor3
                Dim l As Double = Lenght
                IJK(I / l, J / l, K / l)
                Return Me
            End Function

            Public Function Clone() As Object Implements ICloneable.Clone
                Return MemberwiseClone()
            End Function

            Public Shared Operator +(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Vektor3
                Return New Vektor3(V1.I + V2.I, V1.J + V2.J, V1.K + V2.K)
            End Operator

            Public Shared Operator -(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Vektor3
                Return New Vektor3(V1.I - V2.I, V1.J - V2.J, V1.K - V2.K)
            End Operator

            Public Shared Operator -(ByVal V As Vektor3) As Vektor3
                Return New Vektor3(-V.I, -V.J, -V.K)
            End Operator

            Public Shared Operator *(ByVal V As Vektor3, ByVal D As Double) As Vektor3
                Return New Vektor3(V.I * D, V.J * D, V.K * D)
            End Operator

            Public Shared Operator *(ByVal D As Double, ByVal V As Vektor3) As Vektor3
                Return V * D
            End Operator

            Public Shared Operator +(ByVal V As Vektor3) As Vektor3
                Return V
            End Operator

            Public Shared Operator /(ByVal V As Vektor3, ByVal D As Double) As Vektor3
                Return New Vektor3(V.I / D, V.J / D, V.K / D)
            End Operator

            ''' <summary>The vector turned the other way; this one stays.</summary>
            Public Function Reverse() As Vektor3
                Return -Me
            End Function

            ''' <summary>The point reached from the origin along this vector.</summary>
            Public Function ToPoint() As Point
                Return New Point(I, J, K)
            End Function

            Public Shared Function Dot(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Double
                Return V1.I * V2.I + V1.J * V2.J + V1.K * V2.K
            End Function

            Public Shared Function Cross(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Vektor3
                Return New Vektor3(V1.J * V2.K - V1.K * V2.J, V1.K * V2.I - V1.I * V2.K, V1.I * V2.J - V1.J * V2.I)
            End Function

            Public Function DotProduct(ByVal V As Vektor3) As Double
                Return Dot(Me, V)
            End Function

            ''' <summary>The part of this vector that lies along V.</summary>
            Public Function ProjectedToVector(ByVal V As Vektor3) As Vektor3
                Return V * (Dot(Me, V) / Dot(V, V))
            End Function

            ''' <summary>Angle between the two vectors in degrees, 0 to 180.</summary>
            Public Shared Function WinkelZwischen(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Double
                Dim c As Double = Dot(V1, V2) / (V1.Lenght * V2.Lenght)
                Return System.Math.Acos(System.Math.Max(-1.0, System.Math.Min(1.0, c))) * 180.0 / System.Math.PI
            End Function

            ''' <summary>True for vectors of the same direction (a zero vector counts as such), False for opposite ones.</summary>
            Public Shared Function SindVektorenParallel(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Boolean
                Return Cross(V1, V2).Lenght <= 0.000001 * V1.Lenght * V2.Lenght AndAlso Dot(V1, V2) >= 0
            End Function

            ''' <summary>V1 projected orthogonally onto the line of V2: along V2, with the sense V1 has along it.</summary>
            Public Shared Function GetOrthoganalProjectedVector(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Vektor3
                Return V1.ProjectedToVector(V2)
            End Function

            ''' <summary>V turned about Axis by Angle degrees (right-hand rule).</summary>
            Public Shared Function RotateVectorAboutVector(ByVal V As Vektor3, ByVal Axis As Vektor3, ByVal Angle As Double) As Vektor3
                Dim k As Vektor3 = CType(Axis.Clone(), Vektor3).Normalize()
                Dim a As Double = Angle * System.Math.PI / 180.0
                Return V * System.Math.Cos(a) + Cross(k, V) * System.Math.Sin(a) + k * (Dot(k, V) * (1 - System.Math.Cos(a)))
            End Function

            ''' <summary>The axis direction V points along most, with its sign.</summary>
            Public Shared Function GetPCDLevelAxis(ByVal V As Vektor3) As ENUM_AXIS_TYPE
                Return AxisOf(V, {0, 1, 2}, True)
            End Function

            ''' <summary>The axis V points along most; with bSigned False always its plus direction.</summary>
            Public Shared Function GetPCDLevelAxisForVW(ByVal V As Vektor3, ByVal bSigned As Boolean) As ENUM_AXIS_TYPE
                Return AxisOf(V, {0, 1, 2}, bSigned)
            End Function

            ''' <summary>The axis other than LevelAxis that V points along most, with its sign.</summary>
            Public Shared Function GetPCDRotateAxisForVW(ByVal V As Vektor3, ByVal LevelAxis As ENUM_AXIS_TYPE) As ENUM_AXIS_TYPE
                Dim level As Integer = CInt(LevelAxis) \ 2
                Return AxisOf(V, {0, 1, 2}.Where(Function(n) n <> level).ToArray(), True)
            End Function

            Public Shared Function GetPCDFeatureVectorAxisForVW(ByVal V As Vektor3) As ENUM_AXIS_TYPE
                Return AxisOf(V, {0, 1, 2}, True)
            End Function

            Private Shared Function AxisOf(V As Vektor3, axes() As Integer, signed As Boolean) As ENUM_AXIS_TYPE
                Dim c() As Double = {V.I, V.J, V.K}
                Dim best As Integer = axes.OrderByDescending(Function(n) System.Math.Abs(c(n))).First()
                Dim minus As Boolean = signed AndAlso c(best) < 0
                Return CType(best * 2 + If(minus, 1, 0), ENUM_AXIS_TYPE)
            End Function

            ''' <summary>The vector of the feature Cmd in CAD coordinates, where 018 writes its plane alignment's vector.</summary>
            Public Shared Function GetVektorInCADCoordinates(ByVal Cmd As PCDLRN.Command) As Vektor3
                Dim pd As New PCDLRN.PointData
                Cmd.FeatureCommand.GetData(pd, FDATA_TYPES.FDATA_VECTOR, CType(100, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", ENUM_PLANE_TYPE.PLANE_NONE)
                Return New Vektor3(pd)
            End Function

            ''' <summary>True when the two vectors point into opposite half-spaces.</summary>
            Public Function IstGegenläufig(ByVal V As Vektor3) As Boolean
                Return Dot(Me, V) < 0
            End Function

            ''' <summary>V without its part along the plane normal N, normalized when asked.</summary>
            Public Shared Function GetOrthoganalProjectedVectorToPlane(ByVal V As Vektor3, ByVal N As Vektor3, Optional ByVal bNormalize As Boolean = False) As Vektor3
                Dim n1 As Vektor3 = CType(N.Clone(), Vektor3).Normalize()
                Dim r As Vektor3 = V - n1 * Dot(V, n1)
                If bNormalize Then r.Normalize()
                Return r
            End Function

            Public Function ProjectIntoPlane(ByVal E As Plane) As Vektor3
                Return GetOrthoganalProjectedVectorToPlane(Me, E.Vector)
            End Function

            Public Function ToLocalCoordinates(ByVal Cmd As PCDLRN.Command) As Vektor3
                If Cmd Is Nothing Then Return Nothing
                Dim Cmnd As Commands = Cmd.Parent
                Cmnd.InsertionPointAfter(Cmd)
                Return ToLocalCoordinates(Cmnd.CurrentAlignment.AlignmentCommand.CadToPartMatrix)
            End Function

            Public Function ToLocalCoordinates(ByVal KSDmisMatrix As DmisMatrix) As Vektor3
                If KSDmisMatrix Is Nothing Then Return Nothing
                Dim pd As PointData = ToPCDPointData()
                KSDmisMatrix.TransformDataForward(pd, ENUM_TRANSFORMATION_TYPES.VECTORDATA_TRANSFORMATION, ENUM_PLANE_TYPE.PLANE_NONE)
                Return New Vektor3(pd)
            End Function

            Public Function ToPCDPointData() As PCDLRN.PointData
                Dim erg As New PCDLRN.PointData
                erg.IJK(I, J, K)
                Return erg
            End Function

            Public Function ToGeometRiVector3d() As GeometRi.Vector3d
                Return New GeometRi.Vector3d(I, J, K)
            End Function

            Public Overrides Function ToString() As String
                Return String.Format("{0,-8}[{1,12:F6}, {2,12:F6}, {3,12:F6}]", "IJK = ", I, J, K)
            End Function

        End Class

        ''' <summary>Point constructions with lines and planes.</summary>
        Public NotInheritable Class Point3

            Public Shared Function ConvertPointData(ByVal PointData As PCDLRN.PointData) As Point
                Return New Point(PointData)
            End Function

            ''' <summary>Where L meets E; Nothing when L runs parallel to E.</summary>
            Public Shared Function IntersectLinePlane(ByVal L As Line, ByVal E As Plane) As Point
                Dim d As Double = Vektor3.Dot(L.Vector, E.Vector)
                If System.Math.Abs(d) < 0.000000000001 Then Return Nothing
                Dim t As Double = Vektor3.Dot((E.Point - L.Point).ToVector(), E.Vector) / d
                Return L.Point + L.Vector * t
            End Function

            Public Shared Function ProjectPointToPlane(ByVal P As Point, ByVal E As Plane) As Point
                Return IntersectLinePlane(New Line(P, E.Vector), E)
            End Function

            ''' <summary>Foot of the perpendicular from P onto L.</summary>
            Public Shared Function ProjectPointToLine(ByVal P As Point, ByVal L As Line) As Point
                Dim t As Double = Vektor3.Dot((P - L.Point).ToVector(), L.Vector) / Vektor3.Dot(L.Vector, L.Vector)
                Return L.Point + L.Vector * t
            End Function

            ''' <summary>Signed distance of P from E, positive on the side the normal points to.</summary>
            Public Shared Function DistancePointPlane(ByVal P As Point, ByVal E As Plane) As Double
                Return Vektor3.Dot((P - E.Point).ToVector(), E.Vector) / E.Vector.Lenght
            End Function

            ''' <summary>
            ''' Crossing point of two lines in space: the midpoint of their shortest connection.
            ''' Nothing when the lines are parallel.
            ''' </summary>
            Public Shared Function IntersectLineLine(ByVal L1 As Line, ByVal L2 As Line) As Point
                Dim w As Vektor3 = (L1.Point - L2.Point).ToVector()
                Dim a As Double = Vektor3.Dot(L1.Vector, L1.Vector)
                Dim b As Double = Vektor3.Dot(L1.Vector, L2.Vector)
                Dim c As Double = Vektor3.Dot(L2.Vector, L2.Vector)
                Dim d As Double = Vektor3.Dot(L1.Vector, w)
                Dim e As Double = Vektor3.Dot(L2.Vector, w)
                Dim den As Double = a * c - b * b
                If System.Math.Abs(den) < 0.000000000001 * a * c Then Return Nothing
                Dim s As Double = (b * e - c * d) / den
                Dim t As Double = (a * e - b * d) / den
                Dim P1 As Point = L1.Point + L1.Vector * s
                Dim P2 As Point = L2.Point + L2.Vector * t
                Return (P1 + P2) / 2
            End Function

            Public Shared Function GetOrthoganalProjectedVector(ByVal V1 As Vektor3, ByVal V2 As Vektor3) As Vektor3
                Return Vektor3.GetOrthoganalProjectedVector(V1, V2)
            End Function

            Public Shared Function IntersectLineLine_New(ByVal L1 As Line, ByVal L2 As Line) As Point
                Return IntersectLineLine(L1, L2)
            End Function

        End Class

    End Module

End Namespace
