Imports GeometRi
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.[Double]

''' <summary>
''' Erweiterungsmodul für die GeometRI-Bibliothek
''' </summary>
Public Module GeometRiExtensions

#Region "Ebenenfunktionen"

    ''' <summary>
    ''' Berechnet eine Best-Fit-Plane durch die Punkte
    ''' </summary>
    Public Function CalculateBestFitPlane(points As IEnumerable(Of Point3d)) As Plane3d

        ' The points are enumerated twice, so the input is materialized once into a list.
        Dim pointsList = points.ToList()

        ' Validierung: Mindestens 3 Punkte erforderlich
        If pointsList.Count < 3 Then
            Throw New ArgumentException("Es werden mindestens 3 Punkte benötigt.")
        End If

        ' 1. Geometrischen Schwerpunkt (Centroid) berechnen
        Dim sumX As Double = 0.0
        Dim sumY As Double = 0.0
        Dim sumZ As Double = 0.0

        For Each p In pointsList
            sumX += p.X
            sumY += p.Y
            sumZ += p.Z
        Next

        Dim pointCount As Double = pointsList.Count
        Dim centroid = New Point3d(sumX / pointCount, sumY / pointCount, sumZ / pointCount)

        ' 2. Kovarianzmatrix aufbauen (Summen der Abweichungen)
        Dim sumXX As Double = 0.0
        Dim sumXY As Double = 0.0
        Dim sumXZ As Double = 0.0
        Dim sumYY As Double = 0.0
        Dim sumYZ As Double = 0.0
        Dim sumZZ As Double = 0.0

        ' The sums are not divided by the point count; scaling the matrix leaves its eigenvectors
        ' unchanged.
        For Each p In pointsList
            Dim dx As Double = p.X - centroid.X
            Dim dy As Double = p.Y - centroid.Y
            Dim dz As Double = p.Z - centroid.Z

            sumXX += dx * dx
            sumXY += dx * dy
            sumXZ += dx * dz
            sumYY += dy * dy
            sumYZ += dy * dz
            sumZZ += dz * dz
        Next

        ' Symmetrische 3x3 Matrix aufstellen
        Dim covMatrix = DenseMatrix.OfArray(New Double(,) {
            {sumXX, sumXY, sumXZ},
            {sumXY, sumYY, sumYZ},
            {sumXZ, sumYZ, sumZZ}
        })

        ' 3. Eigendekomposition durch MathNet.Numerics
        ' Für symmetrische Matrizen berechnet EVD schnell die Eigenvektoren
        Dim evd = covMatrix.Evd()

        ' Die Eigenwerte
        Dim eigenValues = evd.EigenValues

        ' Index des kleinsten Eigenwerts suchen
        Dim minEigenIndex As Integer = 0
        Dim minEigenValue As Double = Double.MaxValue
        For index = 0 To 2
            ' The smallest eigenvalue marks the direction of least spread, which is the plane
            ' normal; with collinear points two are near zero and the points do not fix which one
            ' is chosen.
            Dim ev As Double = eigenValues(index).Real
            If ev < minEigenValue Then
                minEigenValue = ev
                minEigenIndex = index
            End If
        Next

        ' Denjenigen Eigenvektor nehmen, der zum kleinsten Eigenwert gehört
        ' Der kleinste Eigenwert ist der "rauschige" Sensor-Streuweg
        Dim normalArray = evd.EigenVectors.Column(minEigenIndex)
        Dim normalVector = New Vector3d(normalArray(0), normalArray(1), normalArray(2))

        ' 4. Die Normale normalisieren und stabil ausrichten
        normalVector = normalVector.Normalized

        ' Einheitliche Flächenausrichtung erzwingen (Normale zeigt in positive Z-Richtung)
        If normalVector.Z < 0 OrElse (normalVector.Z = 0 AndAlso normalVector.Y < 0) OrElse (normalVector.Z = 0 AndAlso normalVector.Y = 0 AndAlso normalVector.X < 0) Then
            ' The eigenvector sign is arbitrary; this makes Z positive, or Y then X when Z is
            ' zero, e.g. (0, 0, -1) becomes (0, 0, 1).
            normalVector = -normalVector
        End If

        ' The plane passes through the centroid, which always lies on the least-squares plane.
        Return New Plane3d(centroid, normalVector)

    End Function

#End Region

End Module
