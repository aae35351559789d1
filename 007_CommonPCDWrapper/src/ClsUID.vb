''' <summary>
''' Names one command of a routine by the unique numbers PC-DMIS gives it (Hi the sequence, Lo the
''' package), so that the command can be found again after the routine has changed.
''' </summary>
Public Class ClsUID

    Public Sub New()
    End Sub

    ''' <summary>Cmds defaults to the command's own routine.</summary>
    Public Sub New(_Cmd As PCDLRN.Command, Optional _Cmds As PCDLRN.Commands = Nothing)
        Cmds = If(_Cmds, _Cmd.Parent)
        _Cmd.GetUniqueID(_Hi, _Lo)
        ID = _Cmd.ID
        ' A group start command carries its group, so that the group can be closed or deleted.
        If _Cmd.Type = PCDLRN.OBTYPE.OB_GROUP Then Group = New ClsGroup(Me)
    End Sub

    Public Property Hi As Integer
    Public Property Lo As Integer

    Public Property ID As String
    Public Property Cmds As PCDLRN.Commands
    Public Property WrappedCmd As ClsCommandWrapper
    Public Property IndexInPP As Integer
    Public Property Group As ClsGroup

    ''' <summary>Nothing when the command is no longer in the routine.</summary>
    Public Function FindCommandFromUid() As PCDLRN.Command
        Return Cmds.FindByUniqueID(Hi, Lo)
    End Function

    ''' <summary>New commands then go directly behind this one.</summary>
    Public Function FindCommandAndPositionCursorBehindIt() As PCDLRN.Command
        Dim cmd As PCDLRN.Command = FindCommandFromUid()
        If cmd IsNot Nothing Then Cmds.InsertionPointAfter(cmd)
        Return cmd
    End Function

    ''' <summary>New commands then go directly in front of this one.</summary>
    Public Function FindCommandAndPositionCursorAboveIt() As PCDLRN.Command
        Dim cmd As PCDLRN.Command = FindCommandFromUid()
        If cmd Is Nothing Then Return Nothing
        Dim before As PCDLRN.Command = FindCommandFromUid()
        If before.Prev() Then Cmds.InsertionPointAfter(before)
        Return cmd
    End Function

    ''' <summary>Writes a group named _Name behind _Cmd; commands added next go into it.</summary>
    Public Function CreateAndWriteGroupToPCD(_Cmd As PCDLRN.Command, _Name As String) As PCDLRN.Command
        Group = New ClsGroup
        Return Group.WriteGroupAndPositionCursorBehindStartGroupCommand(_Cmd, _Name)
    End Function

    ''' <summary>The command in front of this one; Nothing at the start.</summary>
    Public Function GetFirstCommandOnContourPoint() As ClsCommandWrapper
        Dim cmd As PCDLRN.Command = FindCommandFromUid()
        If cmd Is Nothing OrElse Not cmd.Prev() Then Return Nothing
        Return New ClsCommandWrapper(cmd, WrappedCmd?.WPP)
    End Function

    ''' <summary>The command behind this one; Nothing at the end.</summary>
    Public Function GetLastCommandOnContourPoint() As ClsCommandWrapper
        Dim cmd As PCDLRN.Command = FindCommandFromUid()
        If cmd Is Nothing OrElse Not cmd.Next() Then Return Nothing
        Return New ClsCommandWrapper(cmd, WrappedCmd?.WPP)
    End Function

    Public Overrides Function ToString() As String
        Return $"{ID} ({Hi}, {Lo})"
    End Function

End Class

''' <summary>
''' A group of commands in a routine: its start command, written first, and its end command,
''' written once the commands of the group are in.
''' </summary>
Public Class ClsGroup

    Public Sub New()
    End Sub

    Friend Sub New(_Start As ClsUID)
        StartGroup = _Start
    End Sub

    Public Property StartGroup As ClsUID
    Public Property EndGroup As ClsUID

    Public Function WriteGroupAndPositionCursorBehindStartGroupCommand(_Cmd As PCDLRN.Command, _GroupName As String) As PCDLRN.Command
        Dim cmds As PCDLRN.Commands = _Cmd.Parent
        cmds.InsertionPointAfter(_Cmd)
        Dim grp As PCDLRN.Command = cmds.Add(PCDLRN.OBTYPE.OB_GROUP, True)
        grp.ID = _GroupName
        grp.ReDraw()
        StartGroup = New ClsUID(grp, cmds)
        Return grp
    End Function

    ''' <summary>Writes the end of the group at the insertion point; new commands go behind it.</summary>
    Public Function CloseGroupAndPositionCursonBehindEndGroupCommand() As PCDLRN.Command
        Dim cmds As PCDLRN.Commands = StartGroup.Cmds
        Dim endCmd As PCDLRN.Command = cmds.Add(PCDLRN.OBTYPE.OB_ENDGROUP, True)
        endCmd.ReDraw()
        EndGroup = New ClsUID(endCmd, cmds)
        Return endCmd
    End Function

    ''' <summary>Removes the group with everything in it, nested groups included.</summary>
    Public Function Delete() As Boolean
        Dim cmd As PCDLRN.Command = StartGroup?.FindCommandFromUid()
        If cmd Is Nothing Then Return False
        Dim toRemove As New List(Of PCDLRN.Command)
        Dim depth As Integer = 0
        Dim hi, lo As Integer
        Do
            cmd.GetUniqueID(hi, lo)
            toRemove.Add(StartGroup.Cmds.FindByUniqueID(hi, lo))
            If cmd.Type = PCDLRN.OBTYPE.OB_GROUP Then depth += 1
            If cmd.Type = PCDLRN.OBTYPE.OB_ENDGROUP Then depth -= 1
        Loop While depth > 0 AndAlso cmd.Next()
        For Each c In toRemove
            c.Remove()
        Next
        Return True
    End Function

End Class
