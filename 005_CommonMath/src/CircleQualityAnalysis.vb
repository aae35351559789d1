Imports System.Math
Imports GeometRi

''' <summary>
''' Diese Klasse analysiert die Messpunkte und evaluiert deren Messungenauigkeit
''' </summary>
Public Class CircleQualityAnalysis

#Region "Properties"

#Region "Public"
    ''' <summary>
    ''' Errors of one point: PlanarError is the signed offset along the plane normal, RadialError is
    ''' positive outside the nominal radius.
    ''' </summary>
    Public Structure PointDeviation
        Public Point As Point3d
        Public PlanarError As Double
        Public RadialError As Double
        Public Total3DError As Double
    End Structure
    ''' <summary>
    ''' Refilled by every Analyze call; EvaluateSegmentQuality relies on it and on RmsError, so
    ''' Analyze must run first.
    ''' </summary>
    Public Property PointDeviations As New List(Of PointDeviation)

    Public Property AnalyzedPointsCount As Integer
    ''' <summary>
    ''' Maximaler Messfehler (Ausreißer)
    ''' </summary>
    Public Property Max3DError As Double
    ''' <summary>
    ''' Quadratisches Mittel aller Messfehler
    ''' </summary>
    Public Property RmsError As Double
    ''' <summary>
    ''' Wie viele Grad am Umfang haben wir tatsächlich abgemessen?
    ''' </summary>
    Public Property CoveredSegment As Double
    Public Enum SegmentQualityResult
        Exzellent
        Gut
        Maessig
        Schlecht
        Kritisch
    End Enum
    Public Property EnumSegmentQuality As SegmentQualityResult
    Public Property IsGoodQuality As Boolean
    Public Property AnglesOnCircle As New List(Of Double)
#End Region

#End Region

#Region "Constructor"

    Public Sub New()

        AnalyzedPointsCount = 0
        Max3DError = 0.0
        RmsError = 0.0

    End Sub

#End Region

#Region "Methods"

#Region "Public"

    ''' <summary>
    ''' Returns True only for Exzellent or Gut.
    ''' </summary>
    Public Function Analyze(points As IEnumerable(Of Point3d), circle As Circle3d, plane As Plane3d) As Boolean

        Dim l_ret As Boolean = False

        ' Eingabedaten klonen, um sie sortieren zu können
        Dim analysisPoints = points.ToList()
        PointDeviations.Clear()
        AnalyzedPointsCount = analysisPoints.Count
        Max3DError = 0.0
        IsGoodQuality = False

        ' Empty input returns before rating, so EnumSegmentQuality, CoveredSegment and
        ' AnglesOnCircle keep their previous values.
        If analysisPoints.Count = 0 Then
            RmsError = 0.0
            Return False
        End If

        ' Normalenvektor der Ebene (virtuelle Messebene) 
        Dim planeNormal As Vector3d = plane.Normal.Normalized

        Dim secureCircleCenter As Point3d = circle.Center
        Dim secureCircleRadius As Double = circle.R

        Dim squaredErrorSum As Double = 0.0

        ' Iteration über die Messpunkte zur Abstandsberechnung
        For index = 0 To analysisPoints.Count - 1

            Dim p As Point3d = analysisPoints(index)

            ' Planare Verschiebung auf die Messebene
            Dim planeShift As Double = New Vector3d(secureCircleCenter, p).Dot(planeNormal)

            ' 1. Projektion des Punktes auf die Messebene
            Dim pX = p.X - (planeShift * planeNormal.X)
            Dim pY = p.Y - (planeShift * planeNormal.Y)
            Dim pZ = p.Z - (planeShift * planeNormal.Z)
            Dim pInPlane As New Point3d(pX, pY, pZ)

            ' Radiale Abweichung vom Sollradius
            Dim widthError As Double = secureCircleCenter.DistanceTo(pInPlane) - secureCircleRadius

            ' 2. Die Gesamtabweichung im Raum
            Dim totalError As Double = Sqrt(planeShift * planeShift + widthError * widthError)
            ' Example: offset 0.03 and radial error 0.04 give a total error of 0.05.
            squaredErrorSum += totalError * totalError

            If totalError > Max3DError Then
                Max3DError = totalError
            End If

            ' Das Ergebnis speichern
            Dim deviation As PointDeviation
            deviation.Point = p
            deviation.PlanarError = planeShift
            deviation.RadialError = widthError
            deviation.Total3DError = totalError
            PointDeviations.Add(deviation)

        Next

        ' Das quadratische Mittel der Messfehler berechnen
        RmsError = Sqrt(squaredErrorSum / analysisPoints.Count)

        ' Qualität der Messung bewerten
        EnumSegmentQuality = EvaluateSegmentQuality(circle, plane)
        Select Case EnumSegmentQuality
            Case SegmentQualityResult.Exzellent, SegmentQualityResult.Gut
                Trace.WriteLine("Kreis ist präzise genug für die Weiterverarbeitung.")
                l_ret = True
            Case SegmentQualityResult.Maessig
                Trace.WriteLine("Warnung: Kreis enthält Messausreißer.")
                l_ret = False
            Case SegmentQualityResult.Schlecht
                Trace.WriteLine("Fehler: Zu hohes Sensorrauschen.")
                l_ret = False
            Case SegmentQualityResult.Kritisch
                Trace.WriteLine("Fehler: Schlechte Punktverteilung im 90°-Bogen.")
                l_ret = False
        End Select

        Return l_ret

    End Function

    ''' <summary>
    ''' Diese Funktion bewertet die Messgenauigkeit und stuft sie in Kategorien ein
    ''' </summary>
    Public Function EvaluateSegmentQuality(circle As Circle3d, plane As Plane3d) As SegmentQualityResult

        ' Verhältnis des quadratischen Mittels zum Radius
        Dim percentageQuality = RmsError / circle.R

        ' Toleranzgrenze (Kreislinienband)
        ' 0.5% bezogen auf den Radius, mindestens jedoch 0.05 (in mm)
        Dim tolerance = Max(0.05, circle.R * 0.005)

        ' Checks run in this order and the first failing one decides; radius 20 gives a tolerance
        ' of 0.1, radius 5 the 0.05 floor.
        If RmsError > tolerance Then
            Return SegmentQualityResult.Schlecht
        End If

        ' The largest error is at most sqrt(N) times the RMS, so this cannot trigger with 12 or
        ' fewer points.
        If Max3DError > (RmsError * 3.5) Then
            Return SegmentQualityResult.Maessig
        End If

        If Not CheckPointDistribution(circle, plane) Then
            Return SegmentQualityResult.Kritisch
        End If

        IsGoodQuality = True

        ' The ratio is a fraction, not a percent: radius 10 with RMS 0.004 gives 0.0004, which is
        ' Exzellent.
        If percentageQuality < 0.0005 Then
            Return SegmentQualityResult.Exzellent
        Else
            Return SegmentQualityResult.Gut
        End If

    End Function

    ''' <summary>
    ''' Prüft die Abdeckung der Messpunkte über den Kreis und bewertet ihre Güte
    ''' </summary>
    Private Function CheckPointDistribution(circle As Circle3d, plane As Plane3d) As Boolean

        ' Fewer than three points rate as Kritisch.
        If PointDeviations.Count < 3 Then Return False

        ' Die Winkel werden in der Klassenvariablen gespeichert
        Dim angles = AnglesOnCircle
        angles.Clear()

        Dim secureCircleCenter As Point3d = circle.Center
        Dim planeNormal As Vector3d = plane.Normal.Normalized

        ' Wir benötigen zwei orthogonale Vektoren auf der Ebene, um die Winkel zu berechnen
        Dim v1 As Vector3d = plane.Normal.OrthogonalVector.Normalized
        Dim v2 As Vector3d = planeNormal.Cross(v1).Normalized

        ' 1. Punkte auf die Ebene projizieren und Winkel berechnen
        For Each d In PointDeviations

            ' Planar Verschiebung auf die Messebene
            Dim pX = d.Point.X - (d.PlanarError * planeNormal.X)
            Dim pY = d.Point.Y - (d.PlanarError * planeNormal.Y)
            Dim pZ = d.Point.Z - (d.PlanarError * planeNormal.Z)
            Dim projectedPoint As New Point3d(pX, pY, pZ)

            ' Vektor vom Mittelpunkt zum projizierten Punkt
            Dim toPoint As New Vector3d(secureCircleCenter, projectedPoint)

            ' Winkel zwischen v1 und toPoint bestimmen (0 bis 360 Grad)
            Dim dotV1 As Double = toPoint.Dot(v1)
            Dim angle As Double = Atan2(toPoint.Dot(v2), dotV1) * (180.0 / PI)
            If angle < 0 Then angle += 360.0
            angles.Add(angle)

        Next

        ' 2. Winkel sortieren
        angles.Sort()

        ' 3. Die größte Lücke im Kreis finden
        Dim maxGap As Double = -1.0
        Dim gapEndIndex As Integer = -1

        For index = 0 To angles.Count - 2
            Dim currentGap As Double = angles(index + 1) - angles(index)
            If currentGap > maxGap Then
                maxGap = currentGap
                gapEndIndex = index
            End If
        Next

        ' Über die Null-Grad-Linie gehen (Lücke vom letzten Punkt zum ersten Punkt + 360 Grad)
        Dim wrapAroundGap As Double = (360.0 - angles(angles.Count - 1)) + angles(0)
        If wrapAroundGap > maxGap Then
            maxGap = wrapAroundGap
            ' gapEndIndex marks the point before the largest gap; for the wrap gap that is the
            ' last sorted angle.
            gapEndIndex = angles.Count - 1
        End If

        ' 4. Die abgedeckte Segmentgröße berechnen (Vollkreis minus größte Lücke)
        Dim covered As Double = 360.0 - maxGap

        ' Sicherheitsscheck: Bleibt das gemessene Segment innerhalb der Grenzen eines Bogens?
        If covered < 30.0 Then Return False ' Zu wenig Punkte auf dem Umfang verteilt
        ' Coverage must lie between 30 and 150 degrees; CoveredSegment is only updated when it
        ' does.
        If covered > 150.0 Then Return False ' Widerspricht unserer Bogendefinition

        CoveredSegment = covered

        ' Winkel beginnend hinter der größten Lücke fortlaufend anordnen
        Dim gapSortedAngles As New List(Of Double)
        ' Restarts after the largest gap and adds 360 to wrapped angles: 10, 20, 340, 350 with the
        ' gap after 20 become 340, 350, 370, 380.
        For index = 1 To angles.Count
            Dim i = (gapEndIndex + index) Mod angles.Count
            Dim a = angles(i)
            If i <= gapEndIndex Then a += 360.0
            gapSortedAngles.Add(a)
        Next

        Dim maxOffsetGap As Double = 0.0
        For index = 0 To gapSortedAngles.Count - 2
            Dim currentOffset As Double = gapSortedAngles(index + 1) - gapSortedAngles(index)
            If currentOffset > maxOffsetGap Then maxOffsetGap = currentOffset
        Next

        ' Maximal zulässige Lücke zwischen benachbarten Punkten: 40 (°)
        If maxOffsetGap > 40.0 Then
            Return False

        Else
            ' Kreisumfang ok
            Return True
        End If

    End Function

    ''' <summary>
    ''' Erstellt einen Überblick über die wesentlichen Ergebnisse
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String

        Return String.Format("Max3DError: ({0:F3}{1}RmsError: {2:F3}{3}CoveredSegment: ({4:F3})", Max3DError, Environment.NewLine, RmsError, Environment.NewLine, CoveredSegment)

    End Function

#End Region

#End Region

End Class
