Imports Common.Math
Imports Common.Math.SOLLETIX
Imports Common.Math.SOLLETIX.Structures
Imports GeometRi

Public Class Part005Tests

    ''' <summary>
    ''' Builds a DmisMatrix whose primary and secondary axes are X and Y turned about Z by the given
    ''' angle; at 90 degrees the primary axis is (0,1,0) and the secondary (-1,0,0).
    ''' </summary>
    Private Shared Function RotationAboutZ(degrees As Double) As PCDLRN.DmisMatrix
        Dim a As Double = degrees * System.Math.PI / 180
        Dim m As New PCDLRN.DmisMatrix
        Dim p As New PCDLRN.PointData
        p.XYZ(System.Math.Cos(a), System.Math.Sin(a), 0)
        m.PrimaryAxis = p
        ' A new PointData is taken for the second axis, so the primary axis stays as set whether
        ' or not the matrix keeps the object it is given.
        p = New PCDLRN.PointData
        p.XYZ(-System.Math.Sin(a), System.Math.Cos(a), 0)
        m.SecondaryAxis = p
        Return m
    End Function

    <Fact>
    Public Sub AnglesBetweenMatricesGiveTheKnownRotationBothWays()
        ' Against a default DmisMatrix, a 30 degree turn about Z must come out as -30 about Z
        ' forward and +30 in reverse, with nothing about X or Y.
        Dim angles As New AnglesBetweenMatricies_New With {.Matrix1 = RotationAboutZ(30), .Matrix2 = New PCDLRN.DmisMatrix}

        Dim fwd As PCDLRN.PointData = angles.AnglesForward
        Dim rev As PCDLRN.PointData = angles.AnglesReverse

        Assert.Equal(0, fwd.X, 9)
        Assert.Equal(0, fwd.Y, 9)
        Assert.Equal(-30, fwd.Z, 9)
        Assert.Equal(30, rev.Z, 9)
    End Sub

    ''' <summary>
    ''' Points at radius r about the centre, from fromDeg up to and including toDeg, all at the
    ''' centre's Z; 0 to 120 in steps of 10 gives 13 points.
    ''' </summary>
    Private Shared Function Arc(center As Point3d, r As Double, fromDeg As Integer, toDeg As Integer, stepDeg As Integer) As List(Of Point3d)
        Dim pts As New List(Of Point3d)
        For d = fromDeg To toDeg Step stepDeg
            Dim a As Double = d * System.Math.PI / 180
            pts.Add(New Point3d(center.X + r * System.Math.Cos(a), center.Y + r * System.Math.Sin(a), center.Z))
        Next
        Return pts
    End Function

    <Fact>
    Public Sub CircleFromPointsOnAnArcFindsCentreRadiusAndFormDeviation()
        ' Index 6 of these 13 points is the one at 60 degrees, which is then pushed 0.04 outward.
        Dim pts = Arc(New Point3d(5, -3, 2), 20, 0, 120, 10)
        ' One point lies 0.04 outside the circle.
        pts(6) = New Point3d(5 + 20.04 * System.Math.Cos(System.Math.PI / 3), -3 + 20.04 * System.Math.Sin(System.Math.PI / 3), 2)

        Dim c As SOLLETIX.Circle = SOLLETIX.Circle.CreateBFCircleFromPoints(pts)

        Assert.NotNull(c)
        ' Centre and radius are checked to one decimal because the outlying point pulls the fit; Z
        ' to six places since every point has z = 2.
        Assert.Equal(5, c.CenterPoint.X, 1)
        Assert.Equal(-3, c.CenterPoint.Y, 1)
        Assert.Equal(2, c.CenterPoint.Z, 6)
        Assert.Equal(20, c.R, 1)
        Assert.Equal(120, c.QualityAnalysis.CoveredSegment, 0)
        ' Assert.Same requires each deviation to keep the very point object it was computed from,
        ' here the one placed at index 6.
        Dim worst = c.QualityAnalysis.PointDeviations.OrderByDescending(Function(d) d.Total3DError).First()
        Assert.Same(pts(6), worst.Point)
        Assert.True(worst.RadialError > 0.02)
    End Sub

    <Fact>
    Public Sub CircleQualityRejectsTooFewPointsAndGaps()
        Dim center As New Point3d(0, 0, 0)
        Dim circle As New Circle3d(center, 10, New Vector3d(0, 0, 1))
        Dim plane As New Plane3d(center, New Vector3d(0, 0, 1))
        Dim q As New CircleQualityAnalysis

        ' Two points, at 0 and 10 degrees, are too few: Analyze returns False and rates the
        ' segment Kritisch.
        Assert.False(q.Analyze(Arc(center, 10, 0, 10, 10), circle, plane))
        Assert.Equal(CircleQualityAnalysis.SegmentQualityResult.Kritisch, q.EnumSegmentQuality)
        ' Two points 60 degrees apart leave a gap wider than 40 degrees.
        Dim gapped = Arc(center, 10, 0, 20, 10)
        ' An arc from 80 to 80 yields the single point at 80 degrees.
        gapped.Add(Arc(center, 10, 80, 80, 10)(0))
        Assert.False(q.Analyze(gapped, circle, plane))
        Assert.Equal(CircleQualityAnalysis.SegmentQualityResult.Kritisch, q.EnumSegmentQuality)
        ' Ten points over 0 to 90 degrees at 10 degree spacing pass.
        Assert.True(q.Analyze(Arc(center, 10, 0, 90, 10), circle, plane))
        ' The two-point input that Analyze rejects makes CreateBFCircleFromPoints throw instead.
        Assert.Throws(Of ArgumentException)(Function() SOLLETIX.Circle.CreateBFCircleFromPoints(Arc(center, 10, 0, 10, 10)))
    End Sub

    <Fact>
    Public Sub BestFitPlaneRunsThroughTheCentroidWithItsNormalUp()
        ' Points on the plane z = x, given with the normal pointing down.
        Dim pts As New List(Of Point3d) From {New Point3d(0, 0, 0), New Point3d(2, 0, 2), New Point3d(0, 2, 0), New Point3d(2, 2, 2)}

        ' The fit must pass through the centroid (1,1,1) and give the unit normal (-√0.5, 0,
        ' √0.5), signed so that Z is positive.
        Dim plane As Plane3d = GeometRiExtensions.CalculateBestFitPlane(pts)

        Assert.Equal(1, plane.Point.X, 9)
        Assert.Equal(1, plane.Point.Y, 9)
        Assert.Equal(-System.Math.Sqrt(0.5), plane.Normal.X, 9)
        Assert.Equal(System.Math.Sqrt(0.5), plane.Normal.Z, 9)
        ' Two points do not fix a plane, so fewer than three must throw.
        Assert.Throws(Of ArgumentException)(Function() GeometRiExtensions.CalculateBestFitPlane(pts.Take(2)))
    End Sub

    <Fact>
    Public Sub PointProjectsOntoPlaneAndLine()
        Dim p As New SOLLETIX.Point(3, 4, 5)
        ' The normal is given unnormalised as (0,0,2); (3,4,5) still projects to (3,4,1), so its
        ' length must not scale the result.
        Dim plane As New Plane(New SOLLETIX.Point(0, 0, 1), New Vektor3(0, 0, 2))
        Dim line As New Line(New SOLLETIX.Point(0, 0, 0), New SOLLETIX.Point(10, 0, 0))

        Assert.True(p.ProjectToPlane(plane).Equals(New SOLLETIX.Point(3, 4, 1)))
        ' The distance from (3,4,5) to the X axis is √(4² + 5²) = √41.
        Assert.Equal(System.Math.Sqrt(41), p.DistanceToLine(line), 9)
        ' The bounded line covers X from 0 to 10 only; -4 and 12 lie on the infinite line but
        ' outside the segment.
        Assert.True(New SOLLETIX.Point(4, 0, 0).IsPointLaysOnBoundedLine(line))
        Assert.False(New SOLLETIX.Point(-4, 0, 0).IsPointLaysOnBoundedLine(line))
        Assert.False(New SOLLETIX.Point(12, 0, 0).IsPointLaysOnBoundedLine(line))
    End Sub

    <Fact>
    Public Sub VectorsAndPointsGoIntoTheCurrentAlignment()
        Dim app As New PCDLRN.Application
        Dim cmds = app.PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "").Commands
        Dim align = cmds.CurrentAlignment.AlignmentCommand
        align.CadToPartMatrix = RotationAboutZ(90)
        Dim o As New PCDLRN.PointData
        o.XYZ(10, 0, 0)
        align.CadToPartMatrix.Offset = o
        Dim cmd = cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True)

        Dim v As Vektor3 = Transform.CADtoPART(cmd, New Vektor3(1, 0, 0))
        Dim back As Vektor3 = Transform.PARTtoCAD(cmd, v)
        ' Worked: (10,5,0) minus the offset (10,0,0) is (0,5,0), and turning that by -90 degrees
        ' about Z gives (5,0,0); vectors skip the offset, so (1,0,0) becomes (0,-1,0) and
        ' PARTtoCAD brings it back.
        Dim p As SOLLETIX.Point = New SOLLETIX.Point(10, 5, 0).ToLocalCoordinates(cmd)

        Assert.Equal(0, v.I, 9)
        Assert.Equal(-1, v.J, 9)
        Assert.Equal(1, back.I, 9)
        Assert.Equal(0, back.J, 9)
        Assert.True(p.Equals(New SOLLETIX.Point(5, 0, 0)))
    End Sub

End Class
