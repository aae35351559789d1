Imports Common.PCDWrapper

Public Class Part018GapsTests

    <Fact>
    Public Sub OnlyTheAxisLinesOfALocationDimensionAreLocationAxes()
        Dim cmds = New PCDLRN.Application().PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "").Commands
        Dim alone = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim start = cmds.Add(PCDLRN.OBTYPE.DIMENSION_START_LOCATION, True)
        Dim x = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim y = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim [end] = cmds.Add(PCDLRN.OBTYPE.DIMENSION_END_LOCATION, True)
        Dim after = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)

        Dim flags = {alone, start, x, y, [end], after}.Select(Function(c) New ClsCommandWrapper(c).WDimension.IsLocationAxis)
        Assert.Equal({False, False, True, True, False, False}, flags)
        Assert.Null(New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.COMMENT, True)).WDimension)
    End Sub

End Class
