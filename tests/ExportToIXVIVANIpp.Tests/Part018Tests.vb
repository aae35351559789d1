Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CommonEnumerations
Imports Common.Math.SOLLETIX
Imports Common.ProcessINSFile.VWLochmessung

''' <summary>
''' Part 018: how a plan feature finds its measuring strategy and its TELRILIN parameters.
''' </summary>
Public Class Part018Tests

    ''' <summary>
    ''' Pairs are read two at a time as name then value. With an odd count the last string is
    ''' dropped, because the loop stops at Length - 2: three strings run only n = 0. With no pairs
    ''' the loop does not run and the MST holds just its strategy name.
    ''' </summary>
    Private Shared Function Mst(strategy As String, ParamArray pairs() As String) As oCSV_MST
        Dim m As New oCSV_MST With {.StrategyName = strategy}
        For n = 0 To pairs.Length - 2 Step 2
            m.ParamPairs.Add(New oParamPair(pairs(n), pairs(n + 1)))
        Next
        Return m
    End Function

    <Fact>
    Public Sub StrategyComesFromOwnMstThenContourThenCompanyNaming()
        Dim own As New ClsCSVFeature With {.MST = Mst("TELRILIN_CA")}
        Assert.Equal("TELRILIN_CA", own.GetMessStrategyName())

        Dim contour As New CSV_OPR With {.CSVFeature = New ClsCSVFeature With {.MST = Mst("TELRILIN_BK")}}
        ' This feature has no MST of its own, so the contour's MST can only be reached through the
        ' inside-a-contour flag.
        Dim inContour As New ClsCSVFeature With {.OPR = contour, .IsMeasuredAsFeatureInsideAContourPoint = True}
        Assert.Equal("TELRILIN_BK", inContour.GetMessStrategyName())

        Dim settings As New oCSVSettings With {.Firma = ENUM_COMPANIES.Chrysler}
        ' Under the Chrysler rule, the name ending "LA" is expected to give "TELRILIN_LA". A plane
        ' gives "TELRILIN___" whatever its name, and a point type gives no strategy at all.
        Dim named As New ClsCSVFeature With {.CSVSettings = settings, .CSVFeatureName = "ALBCD1234ABCLA"}
        Assert.Equal("TELRILIN_LA", named.GetMessStrategyName())
        Dim plane As New ClsCSVFeature With {.CSVSettings = settings, .CSVFeatureName = "PLANE1", .CSVFeatureType = "PLN"}
        Assert.Equal("TELRILIN___", plane.GetMessStrategyName())
        Dim other As New ClsCSVFeature With {.CSVSettings = settings, .CSVFeatureName = "PT1", .CSVFeatureType = "PT"}
        Assert.Null(other.GetMessStrategyName())
    End Sub

    <Fact>
    Public Sub TelrilinParametersAreReadAndTheStandardPartIsSetInTheMst()
        Dim f As New ClsCSVFeature With {.MST = Mst("TELRILIN_LC", "TELRILIN_OFFSET_PROBING_PT", "2.5")}
        Assert.Equal("2.5", f.GetTELRILIN_OFFSET_PROBING())

        ' The first call adds the pair and returns False. The second call finds that pair and
        ' replaces its value, returning True. The count of 2 (the offset pair plus one
        ' standard-part pair) shows the second call did not add a duplicate.
        Assert.False(f.SetTELRILIN_STANDARDPART("M6"))
        Assert.Equal("M6", f.GetTELRILIN_STANDARDPART())
        Assert.True(f.SetTELRILIN_STANDARDPART("M8"))
        Assert.Equal("M8", f.GetTELRILIN_STANDARDPART())
        Assert.Equal(2, f.MST.ParamPairs.Count)
    End Sub

    <Fact>
    Public Sub MeasureReferenceFallsBackToTheFeaturesOfTheContour()
        Dim contour As New CSV_OPR
        contour.FeatureInExecutionOrder.Add(New ClsCSVFeature With {.MST = Mst("TELRILIN_BA")})
        contour.FeatureInExecutionOrder.Add(New ClsCSVFeature With {.MST = Mst("TELRILIN_BA", "TELRILIN_MEASURE_REF", "RPS1")})
        ' The feature has no MST, and the contour holds two features. Only the second of them
        ' carries TELRILIN_MEASURE_REF.
        Dim f As New ClsCSVFeature With {.OPR = contour}
        ' Without the flag the contour is not searched, even though it holds "RPS1".
        Assert.Null(f.GetTELRILIN_MEASURE_REF())
        f.IsMeasuredAsFeatureInsideAContourPoint = True
        Assert.Equal("RPS1", f.GetTELRILIN_MEASURE_REF())
    End Sub

    <Fact>
    Public Sub PlanFileIsCleanedOfControlCharactersInPlace()
        Dim file As String = IO.Path.GetTempFileName()
        Try
            ' A tab sits inside the first line and character 1 inside the second. Both are
            ' expected to vanish while the rest of each line stays as it was.
            IO.File.WriteAllText(file, "TOL,T1" & vbTab & ",10" & vbCrLf & "TXT," & ChrW(1) & "MP" & vbCrLf)
            ClsCSVFeatures.SubCleanCSVDatei(file)
            Assert.Equal({"TOL,T1,10", "TXT,MP"}, IO.File.ReadAllLines(file))
            ' The cleaning must not leave a "_tmp" file beside the plan.
            Assert.False(IO.File.Exists(file & "_tmp"))

            ' A code page 1252 plan keeps its umlauts.
            Text.Encoding.RegisterProvider(Text.CodePagesEncodingProvider.Instance)
            Dim cp1252 = Text.Encoding.GetEncoding(1252)
            ' Writing in 1252 checks that cleaning keeps the ä byte as it is and does not
            ' re-encode it.
            IO.File.WriteAllText(file, "TXT,Gehäuse" & vbCrLf, cp1252)
            ClsCSVFeatures.SubCleanCSVDatei(file)
            Assert.Equal({"TXT,Gehäuse"}, IO.File.ReadAllLines(file, cp1252))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub LanromexSupportsOnlyItsFeatureTypes()
        Dim settings As New oCSVSettings With {.Firma = ENUM_COMPANIES.LANROMEX}
        Assert.True(New ClsCSVFeature With {.CSVSettings = settings, .CSVFeatureType = "SLT"}.IsFeatureSupported)
        Assert.False(New ClsCSVFeature With {.CSVSettings = settings, .CSVFeatureType = "CYL"}.IsFeatureSupported)
    End Sub
End Class

Public Class Part018RoutineTests
    <Fact>
    Public Sub OnlyCommandsMeasuredInTheRpsAlignmentsCountAsWrittenInIt()
        Dim cmds = New PCDLRN.Application().PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "").Commands
        ' Each circle is judged by the alignment command just before it. The one after
        ' "wks_reference" counts as written in the RPS alignment; the one after "WKS_HRPS" does
        ' not.
        cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True).ID = "wks_reference"
        Dim inRps As New Common.PCDWrapper.ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True), Nothing)
        cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True).ID = "WKS_HRPS"
        Dim outside As New Common.PCDWrapper.ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True), Nothing)

        Assert.True(VerifyIf.IsCommandWrittenInRPSAlignment(inRps))
        Assert.False(VerifyIf.IsCommandWrittenInRPSAlignment(outside))
        Assert.False(VerifyIf.IsCommandWrittenInRPSAlignment(Nothing))
    End Sub
    ''' <summary>
    ''' Every hit gets the normal (0, 0, 1) and the ID "Z" followed by its Z value, so Z = 5 gives
    ''' "Z5". This lets the test tell which hit set a result came from.
    ''' </summary>
    Private Shared Function Hits(ParamArray points() As Point) As ClsVWHits
        Dim result As New ClsVWHits
        For Each p In points
            result.Add(New ClsVWHit With {.VP = New VectorPoint(p, New Vektor3(0, 0, 1)), .ID = $"Z{p.Z}"})
        Next
        Return result
    End Function

    ''' <summary>
    ''' The hole measurement reads its stored hit sets for the side it measures from; a read must
    ''' give the same answer every time and leave the stored sets as they were.
    ''' </summary>
    <Fact>
    Public Sub HoleHitSetsAreReadWithoutChangingThem()
        Dim hole As New ClsVWLochMessung With {.CSVFeature = New ClsCSVFeature With {.EnumVWMP = ENUM_VWMP.CA}}
        hole.SurfHits = Hits(New Point(1, 0, 0), New Point(2, 0, 0))
        ' The stored order 1, 2 comes back as 2, 1. The second identical call shows the stored
        ' list was not reversed in place; otherwise it would return 1, 2.
        Assert.Equal({2.0, 1.0}, hole.GetPointsForHitsOnSurfaceFlipDependent().Select(Function(p) p.X))
        Assert.Equal({2.0, 1.0}, hole.GetPointsForHitsOnSurfaceFlipDependent().Select(Function(p) p.X))

        hole.CSVFeature.IsMarkedForFlipVector = True
        hole.CSVFeature.MathAttibutesMTA = New Common.ProcessINSFile.ClsMathAttributes With {.FeatureVektorCAD = New Vektor3(0, 0, 1)}
        hole.VapHits = Hits(New Point(0, 0, 0))
        hole.VapHitsFlipped = Hits(New Point(0, 0, 5))
        hole.SurfPlaneInPrehitDistanceFlipped = New Plane(New Point(0, 0, 10), New Vektor3(0, 0, 1))
        ' With the flip marked, the approach Z of 10 comes from the flipped surface plane at Z 10.
        ' The vap hit "Z0" comes from VapHits, not from VapHitsFlipped at Z 5.
        Assert.Equal(10.0, hole.GetMoveToApproachVapFlipDependent.Z)
        Assert.Equal("Z0", hole.VapHit.ID)
    End Sub
End Class
