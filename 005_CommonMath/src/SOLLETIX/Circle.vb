Imports GeometRi
Imports MathNet.Numerics.LinearAlgebra.Double

Namespace SOLLETIX
    ''' <summary>
    ''' A GeometRi circle with its centre as Point, its normal as Vektor3 and the quality analysis
    ''' of the fit it came from.
    ''' </summary>
    Public Class Circle
        Inherits Circle3d

        Public Sub New(ByVal C As Circle3d)
            MyBase.New(C.Center, C.R, C.Normal)
        End Sub

        Public Property QualityAnalysis As CircleQualityAnalysis

        Public ReadOnly Property CenterPoint As Point
            Get
                Return New Point(Center.X, Center.Y, Center.Z)
            End Get
        End Property

        Public ReadOnly Property Vector As Vektor3
            Get
                Return New Vektor3(Normal.X, Normal.Y, Normal.Z)
            End Get
        End Property

        ''' <summary>
        ''' Least-squares circle through points that need not be planar: best-fit plane, then an
        ''' algebraic circle fit in that plane. Nothing when CircleQualityAnalysis rejects the fit.
        ''' </summary>
        Public Shared Function CreateBFCircleFromPoints(ByVal Points As IEnumerable(Of Point3d)) As Circle
            Dim pts = Points.ToList()
            If pts.Count < 3 Then Throw New ArgumentException("Es werden mindestens 3 Punkte benötigt.")

            Dim plane As Plane3d = GeometRiExtensions.CalculateBestFitPlane(pts)
            Dim n As Vector3d = plane.Normal.Normalized
            Dim u As Vector3d = n.OrthogonalVector.Normalized
            Dim v As Vector3d = n.Cross(u).Normalized

            ' x² + y² = 2a·x + 2b·y + c per point; r = √(c + a² + b²).
            Dim A As New DenseMatrix(pts.Count, 3)
            Dim b As New DenseVector(pts.Count)
            For i = 0 To pts.Count - 1
                Dim d As New Vector3d(plane.Point, pts(i))
                Dim x As Double = d.Dot(u), y As Double = d.Dot(v)
                A(i, 0) = 2 * x : A(i, 1) = 2 * y : A(i, 2) = 1
                b(i) = x * x + y * y
            Next
            Dim r = A.Solve(b)
            Dim radius As Double = System.Math.Sqrt(r(2) + r(0) * r(0) + r(1) * r(1))
            Dim c As New Point3d(plane.Point.X + r(0) * u.X + r(1) * v.X,
                                 plane.Point.Y + r(0) * u.Y + r(1) * v.Y,
                                 plane.Point.Z + r(0) * u.Z + r(1) * v.Z)
            Dim fit As New Circle3d(c, radius, n)

            Dim quality As New CircleQualityAnalysis
            If Not quality.Analyze(pts, fit, plane) Then Return Nothing
            Return New Circle(fit) With {.QualityAnalysis = quality}
        End Function

    End Class
End Namespace
