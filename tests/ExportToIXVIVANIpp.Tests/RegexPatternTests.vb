Imports System.Text.RegularExpressions
Imports Common.ProcessThePPCommands.SharedPattern

Public Class RegexPatternTests

    ' IsIDMatchingPattern names MessageBox, so the patterns are matched here the way it matches them:
    ' exactly one occurrence counts.
    Private Shared Function MatchesOnce(id As String, pattern As String) As Boolean
        ' Regex.Matches counts non-overlapping matches, so an ID in which an unanchored pattern
        ' matches twice fails here as surely as one with no match.
        Return Regex.Matches(id, pattern).Count = 1
    End Function

    <Fact>
    Public Sub VWMeasuringPointIDMatches()
        ' The two IDs differ only in their first letter, M against X, and only the M ID is
        ' expected to match.
        Assert.True(MatchesOnce("MLABC1234_L_AA", RegexPattern.PatternVWMP))
        Assert.False(MatchesOnce("XLABC1234_L_AA", RegexPattern.PatternVWMP))
    End Sub

    <Fact>
    Public Sub LabelSuffixMatchesOnlyItsOwnPattern()
        ' The "_S" ID must not satisfy the "_E" pattern. The "_EK" ending is expected to be taken
        ' by the general label pattern.
        Assert.True(MatchesOnce("MLABC1234_L_AA_S", RegexPattern.PatternVW_Label_S))
        Assert.False(MatchesOnce("MLABC1234_L_AA_S", RegexPattern.PatternVW_Label_E))
        Assert.True(MatchesOnce("MLABC1234_L_AA_E", RegexPattern.PatternVW_Label_E))
        Assert.True(MatchesOnce("MLABC1234_L_AA_EK", RegexPattern.PatternVW_Label))
    End Sub

    <Fact>
    Public Sub SkodaFunctionDimensionIsAFunctionDimension()
        ' The same Skoda ID is expected to match both the Skoda pattern and the general
        ' function-dimension pattern, and the general pattern must also accept "ALABC1234".
        Assert.True(MatchesOnce("1_2_12_XY_P", RegexPattern.PatternFunktionsMassSKODA))
        Assert.True(MatchesOnce("1_2_12_XY_P", RegexPattern.PatternFunktionsMass))
        Assert.True(MatchesOnce("ALABC1234", RegexPattern.PatternFunktionsMass))
    End Sub

End Class
