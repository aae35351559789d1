Imports Common.PCDWrapper

Public Class Part018GapsTests

    Private Shared Function NewCommands() As PCDLRN.Commands
        Return New PCDLRN.Application().PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "").Commands
    End Function

    <Fact>
    Public Sub OnlyTheAxisLinesOfALocationDimensionAreLocationAxes()
        Dim cmds = NewCommands()
        Dim alone = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim start = cmds.Add(PCDLRN.OBTYPE.DIMENSION_START_LOCATION, True)
        Dim x = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        x.DimensionCommand.AxisLetter = "X"
        Dim y = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim [end] = cmds.Add(PCDLRN.OBTYPE.DIMENSION_END_LOCATION, True)
        Dim after = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)

        Dim flags = {alone, start, x, y, [end], after}.Select(Function(c) New ClsCommandWrapper(c).WDimension.IsLocationAxis)
        Assert.Equal({False, False, True, True, False, False}, flags)
        Assert.Equal("X", New ClsCommandWrapper(x).WDimension.AxisLetter)
        Assert.Null(New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.COMMENT, True)).WDimension)
    End Sub

    <Fact>
    Public Sub SecondSafetyDistanceIsKeptOnlyForAnAvoidanceMoveBothWays()
        Dim cmds = NewCommands()
        Dim both = cmds.AddByCreationGuid("guid", True)
        both.PutToolkitData(5.0, "SafeDistance")
        both.PutToolkitData(3, "AvoidanceMove")
        both.PutToolkitData(8.0, "SafeDistance")
        Dim before = cmds.AddByCreationGuid("guid", True)
        before.PutToolkitData(5.0, "SafeDistance")
        before.PutToolkitData(1, "AvoidanceMove")

        Assert.Equal(8.0, New ClsCommandWrapper(both).WFeature.AutoMoveDistance2)
        Assert.Equal(0.0, New ClsCommandWrapper(before).WFeature.AutoMoveDistance2)
    End Sub

End Class
