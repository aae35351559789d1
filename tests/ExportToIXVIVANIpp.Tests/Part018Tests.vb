Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CommonEnumerations

''' <summary>
''' Part 018: how a plan feature finds its measuring strategy and its TELRILIN parameters.
''' </summary>
Public Class Part018Tests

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
        Dim inContour As New ClsCSVFeature With {.OPR = contour, .IsMeasuredAsFeatureInsideAContourPoint = True}
        Assert.Equal("TELRILIN_BK", inContour.GetMessStrategyName())

        Dim settings As New oCSVSettings With {.Firma = ENUM_COMPANIES.Chrysler}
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
        Dim f As New ClsCSVFeature With {.OPR = contour}
        Assert.Null(f.GetTELRILIN_MEASURE_REF())
        f.IsMeasuredAsFeatureInsideAContourPoint = True
        Assert.Equal("RPS1", f.GetTELRILIN_MEASURE_REF())
    End Sub

    <Fact>
    Public Sub PlanFileIsCleanedOfControlCharactersInPlace()
        Dim file As String = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(file, "TOL,T1" & vbTab & ",10" & vbCrLf & "TXT," & ChrW(1) & "MP" & vbCrLf)
            ClsCSVFeatures.SubCleanCSVDatei(file)
            Assert.Equal({"TOL,T1,10", "TXT,MP"}, IO.File.ReadAllLines(file))
            Assert.False(IO.File.Exists(file & "_tmp"))

            ' A code page 1252 plan keeps its umlauts.
            Text.Encoding.RegisterProvider(Text.CodePagesEncodingProvider.Instance)
            Dim cp1252 = Text.Encoding.GetEncoding(1252)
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
        cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True).ID = "wks_reference"
        Dim inRps As New Common.PCDWrapper.ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True), Nothing)
        cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True).ID = "WKS_HRPS"
        Dim outside As New Common.PCDWrapper.ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True), Nothing)

        Assert.True(VerifyIf.IsCommandWrittenInRPSAlignment(inRps))
        Assert.False(VerifyIf.IsCommandWrittenInRPSAlignment(outside))
        Assert.False(VerifyIf.IsCommandWrittenInRPSAlignment(Nothing))
    End Sub
End Class
