Imports System.Collections.Concurrent
Imports Common.EllaVel
Imports Common.Math.SOLLETIX
Imports Common.Math.SOLLETIX.Structures
Imports Common.PCDWrapper

Public Class Part002Tests

    Private Shared Function Measured(nominal As Point, meas As Point) As ClsFeature
        Return New ClsFeature With {.NominalPoint = nominal, .MeasuredPoint = meas}
    End Function

    ' The FRM group range along one axis: the largest deviation on each side of the nominal,
    ' added; sideways offsets and members that were not measured play no part.
    <Fact>
    Public Sub FrmRangeAddsTheDeviationsOnBothSidesOfTheAxis()
        Dim group As New ClsFeatures From {
            Measured(New Point(0, 0, 0), New Point(0.2, 1, 0)),
            Measured(New Point(0, 0, 0), New Point(-0.3, 0, 2)),
            New ClsFeature With {.NominalPoint = New Point(0, 0, 0)}
        }

        Assert.Equal(0.5, group.GetRangeInDirection(New Vektor3(1, 0, 0)), 9)
    End Sub

    ' Nominals away from the origin: each side is taken from the nominal, and the largest
    ' deviation on each side counts.
    <Fact>
    Public Sub FrmRangeMeasuresBothSidesFromTheNominal()
        Dim group As New ClsFeatures From {
            Measured(New Point(10, 0, 0), New Point(10.2, 0, 0)),
            Measured(New Point(10, 0, 0), New Point(9.7, 0, 0)),
            Measured(New Point(10, 0, 0), New Point(9.9, 0, 0))
        }

        Assert.Equal(0.5, group.GetRangeInDirection(New Vektor3(1, 0, 0)), 9)
    End Sub

    ' A plan feature matched to no command, or to a command that is no feature, cannot be read.
    <Fact>
    Public Sub ReadingAMeasuredFeatureNeedsAFeatureCommand()
        Dim feature As New ClsFeature With {
            .FeatureDictionary = New ConcurrentDictionary(Of String, String)({New KeyValuePair(Of String, String)("IPE.Name", "KRE_1")})
        }
        Dim cmds = New PCDLRN.Application().PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "").Commands
        Dim comment As New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.COMMENT, True))

        Assert.Throws(Of ArgumentNullException)(Function() feature.ReadMeasuredFeature(CType(Nothing, ClsCommandWrapper), New PCDLRN.PointData))
        Dim ex = Assert.Throws(Of InvalidOperationException)(Function() feature.ReadMeasuredFeature(comment, New PCDLRN.PointData))
        Assert.Contains("KRE_1", ex.Message)
    End Sub

End Class
