Imports Common.PCDWrapper

Public Class Part007Tests

    Private Shared Function NewRoutine() As PCDLRN.PartProgram
        Return New PCDLRN.Application().PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "")
    End Function

    <Fact>
    Public Sub CommandWrapperWritesWhatTheRoutineReadsBack()
        Dim cmds = NewRoutine().Commands
        Dim w As New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True), Nothing)

        w.ID = "KRE_1"
        w.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 0)
        w.SetExpression("X + 1", PCDLRN.ENUM_FIELD_TYPES.X_VALUE, 0)
        Dim p As New PCDLRN.PointData
        p.XYZ(1, 2, 3)
        w.WFeature.FeatCmd.PutData(p, PCDLRN.FDATA_TYPES.FDATA_POS, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, "A0")

        Dim c = cmds.Item("kre_1")
        Dim q As New PCDLRN.PointData
        Assert.Equal(2, c.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 0))
        Assert.Equal("X + 1", c.GetExpression(PCDLRN.ENUM_FIELD_TYPES.X_VALUE, 0))
        Assert.True(New ClsCommandWrapper(c).WFeature.GetData(q, PCDLRN.FDATA_TYPES.FDATA_POS, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, "A0"))
        Assert.Equal(3, q.Z)
        Assert.Null(New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.COMMENT, True)).WFeature)
    End Sub

    <Fact>
    Public Sub GroupIsWrittenAroundItsCommandsAndDeletedWithThem()
        Dim cmds = NewRoutine().Commands
        Dim first = cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True)
        Dim last = cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE, True)
        Dim uid As New ClsUID(first)

        Dim grp = uid.CreateAndWriteGroupToPCD(first, "GRP_1")
        cmds.Add(PCDLRN.OBTYPE.MOVE_POINT, True)
        uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
        Dim order = cmds.Cast(Of PCDLRN.Command).Select(Function(c) c.Type).Skip(2).ToList()

        Assert.Equal({PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, PCDLRN.OBTYPE.OB_GROUP, PCDLRN.OBTYPE.MOVE_POINT, PCDLRN.OBTYPE.OB_ENDGROUP, PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE}, order)
        Assert.True(New ClsCommandWrapper(cmds.Item("GRP_1")).Uid.Group.Delete())
        Assert.Equal(4, cmds.Count)
        Dim behind = New ClsUID(first).FindCommandAndPositionCursorBehindIt()
        Assert.True(behind.Next())
        Assert.Equal(PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE, behind.Type)
        Assert.Equal(first.ID, cmds.CurrentCommand.ID)
    End Sub

    <Fact>
    Public Sub CommandsWrapperSortsTheRoutineAndFindsEachFeaturesAlignment()
        Dim pp = NewRoutine()
        Dim cmds = pp.Commands
        Dim a1 = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
        a1.ID = "A1"
        a1.AlignmentCommand.InitID = "A0"
        Dim iter = cmds.Add(CType(12, PCDLRN.OBTYPE), True)
        iter.AlignmentCommand.StartLabel = "L1"
        cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True).ID = "KRE_1"
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True).ID = "kre_1"
        cmds.Add(PCDLRN.OBTYPE.COMMENT, True).CommentCommand.SetLine(1, "FIDES: 4711")

        Dim wpp As New ClsPPWrapper(pp)
        wpp.WrappedCommands = New ClsCommandsWrapper(wpp)
        wpp.BrowseForAlignmentID()

        Dim all = wpp.WrappedCommands
        Dim kre = all.CommandIdDictionary("KRE_1")
        Assert.Equal(ENUM_MESSPROGRAMME_EINLESEN.ERFOLGREICH, all.ReadResult)
        Assert.Equal(6, kre.I)
        Assert.Equal(2, all.DuplicateFeaturesList.Count)
        Assert.Single(all.FidesCommentListWrapped)
        Assert.Equal("A1:A0", kre.AlignmentIDFromWrappedCommands)
        Assert.Equal("A1", kre.AlignmentID)
        Assert.True(kre.WFeature.WParent.IsFeatureInIteratAlignment)
        Dim iterUid = all.SortedAlignmentUidDictionary.Values.Single(Function(u) CInt(u.WrappedCmd.Type) = 12)
        Assert.Equal("L1", kre.WAlignment.WIteratAlignCommand.IterAligAttributes.StartLabel)
        Assert.Same(iterUid.WrappedCmd.WAlignment, kre.WAlignment)
        Assert.False(all.CommandIdDictionary("A0").IsFeatureInIteratAlignment)
    End Sub

    <Fact>
    Public Sub OnlyTheAxisLinesOfALocationDimensionAreLocationAxes()
        Dim cmds = NewRoutine().Commands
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
