Imports Common.PCDWrapper

Public Class Part007Tests

    ''' <summary>
    ''' Each call makes a new Application and routine, so commands never carry over from one test to
    ''' another.
    ''' </summary>
    Private Shared Function NewRoutine() As PCDLRN.PartProgram
        Return New PCDLRN.Application().PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "")
    End Function

    <Fact>
    Public Sub CommandWrapperWritesWhatTheRoutineReadsBack()
        Dim cmds = NewRoutine().Commands
        Dim w As New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True), Nothing)

        ' The ID is set through the wrapper; the lookup below uses lower case, so Item must match
        ' IDs without regard to case.
        w.ID = "KRE_1"
        w.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 0)
        w.SetExpression("X + 1", PCDLRN.ENUM_FIELD_TYPES.X_VALUE, 0)
        Dim p As New PCDLRN.PointData
        p.XYZ(1, 2, 3)
        ' The data goes straight into the feature command; the wrapper's GetData below must read
        ' the same slot back: position, actual data, part coordinates, alignment A0.
        w.WFeature.FeatCmd.PutData(p, PCDLRN.FDATA_TYPES.FDATA_POS, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, "A0")

        Dim c = cmds.Item("kre_1")
        Dim q As New PCDLRN.PointData
        Assert.Equal(2, c.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.efToggleFldState, 0))
        Assert.Equal("X + 1", c.GetExpression(PCDLRN.ENUM_FIELD_TYPES.X_VALUE, 0))
        Assert.True(New ClsCommandWrapper(c).WFeature.GetData(q, PCDLRN.FDATA_TYPES.FDATA_POS, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, "A0"))
        Assert.Equal(3, q.Z)
        ' A comment is no feature, so its WFeature is Nothing.
        Assert.Null(New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.COMMENT, True)).WFeature)
    End Sub

    <Fact>
    Public Sub GroupIsWrittenAroundItsCommandsAndDeletedWithThem()
        Dim cmds = NewRoutine().Commands
        Dim first = cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True)
        Dim last = cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE, True)
        ' The group is written right behind the first command, so commands added afterwards land
        ' inside it until it is closed.
        Dim uid As New ClsUID(first)

        Dim grp = uid.CreateAndWriteGroupToPCD(first, "GRP_1")
        cmds.Add(PCDLRN.OBTYPE.MOVE_POINT, True)
        uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
        ' Skip(2) passes over the two commands a new routine holds before those added here, as the
        ' count of 4 below bears out.
        Dim order = cmds.Cast(Of PCDLRN.Command).Select(Function(c) c.Type).Skip(2).ToList()

        Assert.Equal({PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, PCDLRN.OBTYPE.OB_GROUP, PCDLRN.OBTYPE.MOVE_POINT, PCDLRN.OBTYPE.OB_ENDGROUP, PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE}, order)
        ' Deleting the group takes the group, its MOVE_POINT and its end with it, leaving the two
        ' initial commands, the circle and the plane.
        Assert.True(New ClsCommandWrapper(cmds.Item("GRP_1")).Uid.Group.Delete())
        Assert.Equal(4, cmds.Count)
        ' The returned cursor stands on the first command, so Next reaches the plane, and the
        ' routine's current command becomes the first command.
        Dim behind = New ClsUID(first).FindCommandAndPositionCursorBehindIt()
        Assert.True(behind.Next())
        Assert.Equal(PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE, behind.Type)
        Assert.Equal(first.ID, cmds.CurrentCommand.ID)
    End Sub

    <Fact>
    Public Sub GroupWrittenWithItsEndIsFoundByNameFilledClosedBehindItsEndAndRemoved()
        Dim cmds = NewRoutine().Commands
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True)
        ' The start group and its end are written as a pair with nothing between them, and the
        ' plane follows them.
        cmds.Add(PCDLRN.OBTYPE.OB_STARTGROUP, True).ID = "HITS_H1"
        Dim wEndGroup As New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.OB_ENDGROUP, True))
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE, True)
        Dim wStartGroup As New ClsCommandWrapper(cmds.Item("hits_h1"))

        ' Called on the end group, this returns the command above it, the start group, and puts
        ' the cursor behind it, so the two vectors go inside the group.
        Dim groupCmd = wEndGroup.Uid.FindCommandAndPositionCursorAboveIt()
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_VECTOR, True)
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_VECTOR, True)
        ' Closing from the start group returns the end group and leaves the cursor behind it;
        ' counting from 1 (two initial commands, circle, group, two vectors), the end group is
        ' seventh.
        Dim endCmd = wStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()
        Dim types = cmds.Cast(Of PCDLRN.Command).Select(Function(c) c.Type).Skip(2).ToList()

        Assert.Equal("HITS_H1", groupCmd.ID)
        Assert.Equal({PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, PCDLRN.OBTYPE.OB_GROUP, PCDLRN.OBTYPE.OB_TYPE_VECTOR, PCDLRN.OBTYPE.OB_TYPE_VECTOR, PCDLRN.OBTYPE.OB_ENDGROUP, PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE}, types)
        Assert.Equal(7, cmds.IndexOf(endCmd))
        Assert.Equal(7, cmds.IndexOf(cmds.CurrentCommand))
        ' The delete takes the group, both vectors and the end group, leaving only the circle and
        ' the plane after the initial commands.
        Assert.True(New ClsUID(cmds.Item("HITS_H1")).Group.Delete())
        Assert.Equal({PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE}, cmds.Cast(Of PCDLRN.Command).Select(Function(c) c.Type).Skip(2))
    End Sub

    <Fact>
    Public Sub CursorAboveACommandStandsBehindTheOneBeforeItOrAtTheTop()
        Dim cmds = NewRoutine().Commands
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True).ID = "KRE_1"
        Dim plane = cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_PLANE, True)

        ' The command above the plane is KRE_1 and the cursor is put behind it, so the next add
        ' lands fourth, between KRE_1 and the plane.
        Assert.Equal("KRE_1", New ClsUID(plane).FindCommandAndPositionCursorAboveIt().ID)
        cmds.Add(PCDLRN.OBTYPE.COMMENT, True).ID = "ABOVE_PLANE"
        Assert.Equal("ABOVE_PLANE", cmds.Item(4).ID)

        ' The first command has none above it: Nothing comes back, yet the cursor goes to the top,
        ' so the next add becomes Item(1).
        Assert.Null(New ClsUID(cmds.Item(1)).FindCommandAndPositionCursorAboveIt())
        cmds.Add(PCDLRN.OBTYPE.COMMENT, True).ID = "TOP"
        Assert.Equal("TOP", cmds.Item(1).ID)
    End Sub

    <Fact>
    Public Sub CommandsWrapperSortsTheRoutineAndFindsEachFeaturesAlignment()
        Dim pp = NewRoutine()
        Dim cmds = pp.Commands
        Dim a1 = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
        a1.ID = "A1"
        a1.AlignmentCommand.InitID = "A0"
        ' The command of type 12 stands between the start and end of alignment A1; the features
        ' after it are expected to report IsFeatureInIteratAlignment and to share its WAlignment.
        Dim iter = cmds.Add(CType(12, PCDLRN.OBTYPE), True)
        iter.AlignmentCommand.StartLabel = "L1"
        cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True).ID = "KRE_1"
        ' The two IDs differ only in case and both land in DuplicateFeaturesList, so IDs are
        ' compared without regard to case.
        cmds.Add(PCDLRN.OBTYPE.OB_TYPE_AUTO_CIRCLE, True).ID = "kre_1"
        ' This comment with a FIDES line is the one entry expected in FidesCommentListWrapped.
        cmds.Add(PCDLRN.OBTYPE.COMMENT, True).CommentCommand.SetLine(1, "FIDES: 4711")

        Dim wpp As New ClsPPWrapper(pp)
        wpp.WrappedCommands = New ClsCommandsWrapper(wpp)
        ' Afterwards KRE_1 reads A1 as AlignmentID and A1:A0, the alignment with its init ID, from
        ' the wrapped commands.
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
        ' A0, which A1 starts from, is not flagged.
        Assert.False(all.CommandIdDictionary("A0").IsFeatureInIteratAlignment)
    End Sub

    <Fact>
    Public Sub OnlyTheAxisLinesOfALocationDimensionAreLocationAxes()
        Dim cmds = NewRoutine().Commands
        ' Only the dimension lines between DIMENSION_START_LOCATION and DIMENSION_END_LOCATION
        ' count; the lines before and after them, and the two markers themselves, do not.
        Dim alone = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim start = cmds.Add(PCDLRN.OBTYPE.DIMENSION_START_LOCATION, True)
        Dim x = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim y = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)
        Dim [end] = cmds.Add(PCDLRN.OBTYPE.DIMENSION_END_LOCATION, True)
        Dim after = cmds.Add(PCDLRN.OBTYPE.OBTYPE_DIM_CIRCLE, True)

        Dim flags = {alone, start, x, y, [end], after}.Select(Function(c) New ClsCommandWrapper(c).WDimension.IsLocationAxis)
        Assert.Equal({False, False, True, True, False, False}, flags)
        ' A comment has no dimension wrapper.
        Assert.Null(New ClsCommandWrapper(cmds.Add(PCDLRN.OBTYPE.COMMENT, True)).WDimension)
    End Sub

End Class

Public Class Part018ChangeManagerTests

    <Fact>
    Public Sub FeatureNominalsAndMovesThatTheWritersPutAreKeptAndRestored()
        Dim cmds = New PCDLRN.Application().PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "").Commands
        Dim line = cmds.Add(PCDLRN.OBTYPE.OBTYPE_LINE, True)
        Dim vectorPoint = cmds.Add(PCDLRN.OBTYPE.OB_TYPE_VECTOR, True)
        Dim move = cmds.Add(PCDLRN.OBTYPE.OB_MOVETOPOINT, True)
        ' Lines as the feature writers put them, vector points as 005's VectorPoint does.
        Dim put = Sub(cmd As PCDLRN.Command, type As PCDLRN.FDATA_TYPES, x As Double, y As Double, z As Double)
                      Dim p As New PCDLRN.PointData
                      p.XYZ(x, y, z)
                      If cmd Is line Then
                          cmd.FeatureCommand.PutData(p, type, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, "")
                      Else
                          cmd.FeatureCommand.PutData(p, CType(If(type = PCDLRN.FDATA_TYPES.FDATA_POINT, 0, 1), PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), "A0")
                      End If
                  End Sub
        put(line, PCDLRN.FDATA_TYPES.FDATA_POINT, 10, 20, 30)
        put(line, PCDLRN.FDATA_TYPES.FDATA_VECTOR, 0, 0, 1)
        put(vectorPoint, PCDLRN.FDATA_TYPES.FDATA_POINT, 5, 6, 7)
        put(vectorPoint, PCDLRN.FDATA_TYPES.FDATA_VECTOR, 0, 1, 0)
        ' As clsSchreibeMove writes a move.
        move.PutText(CStr(110.5), PCDLRN.ENUM_FIELD_TYPES.FLD_X, 0)
        move.PutText(CStr(210), PCDLRN.ENUM_FIELD_TYPES.FLD_Y, 0)
        move.PutText(CStr(330), PCDLRN.ENUM_FIELD_TYPES.FLD_Z, 0)
        ' As 005's Point writes the VW hole measurement's approach move: fields 7, 8 and 9 by number.
        Dim approach = cmds.Add(CType(150, PCDLRN.OBTYPE), True)
        For Each f In {7, 8, 9}
            approach.PutText({"250", "80", "22"}(f - 7), CType(f, PCDLRN.ENUM_FIELD_TYPES), 0)
        Next
        ' The comment in the set must be passed over without error; ReadNominals keeps what the
        ' line and the vector point hold so that RestoreNominals can write it back.
        Dim cm As New Common.ProcessINSFile.ProcessINSFile.ChangeManager_FeatCmd(New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass From {line, vectorPoint, cmds.Add(PCDLRN.OBTYPE.COMMENT, True)}, Nothing, Nothing)
        Dim moves As New Common.ProcessINSFile.ProcessINSFile.ChangeManager_Move(New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass From {move, approach}, Nothing)

        ' Reading must come before the overwrite, so it captures the values put above.
        cm.ReadNominals()
        moves.ReadNominals()
        put(line, PCDLRN.FDATA_TYPES.FDATA_POINT, 0, 0, 0)
        put(line, PCDLRN.FDATA_TYPES.FDATA_VECTOR, 1, 0, 0)
        put(vectorPoint, PCDLRN.FDATA_TYPES.FDATA_POINT, 0, 0, 0)
        put(vectorPoint, PCDLRN.FDATA_TYPES.FDATA_VECTOR, 1, 0, 0)
        ' A new PointData holds (0,0,0), wiping both positions so that RestoreNominals has
        ' something to undo.
        move.MoveCommand.XYZ = New PCDLRN.PointData
        approach.MoveCommand.XYZ = New PCDLRN.PointData
        cm.RestoreNominals()
        moves.RestoreNominals()

        Dim read = Function(cmd As PCDLRN.Command, type As PCDLRN.FDATA_TYPES, dataSet As PCDLRN.FDATA_DATASET) As Double()
                       Dim q As New PCDLRN.PointData
                       Assert.True(cmd.FeatureCommand.GetData(q, type, dataSet, PCDLRN.FDATA_COORDSYS.CS_MACHINE, ""))
                       Return {q.X, q.Y, q.Z}
                   End Function
        Assert.Equal({10.0, 20.0, 30.0}, read(line, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED))
        Assert.Equal({0.0, 0.0, 1.0}, read(line, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED))
        Assert.Equal({5.0, 6.0, 7.0}, read(vectorPoint, CType(0, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET)))
        Assert.Equal({0.0, 1.0, 0.0}, read(vectorPoint, PCDLRN.FDATA_TYPES.FDATA_VECTOR, CType(100, PCDLRN.FDATA_DATASET)))
        ' Only what was there is put back: nothing under the nominal data set of the vector point.
        Assert.False(vectorPoint.FeatureCommand.GetData(New PCDLRN.PointData, PCDLRN.FDATA_TYPES.FDATA_POINT, PCDLRN.FDATA_DATASET.DATASET_NOMINAL_SPECIFIED, PCDLRN.FDATA_COORDSYS.CS_MACHINE, ""))
        Dim m = move.MoveCommand.XYZ
        ' The move comes back from its three text fields as 110.5, 210, 330, and the approach from
        ' fields 7, 8 and 9 as 250, 80, 22.
        Assert.Equal({110.5, 210.0, 330.0}, {m.X, m.Y, m.Z})
        m = approach.MoveCommand.XYZ
        Assert.Equal({250.0, 80.0, 22.0}, {m.X, m.Y, m.Z})
    End Sub

End Class
