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

    ''' <summary>
    ''' New commands then go directly in front of this one. Returns the command before it, behind
    ''' which they go; Nothing when this one is the first (or is gone).
    ''' </summary>
    Public Function FindCommandAndPositionCursorAboveIt() As PCDLRN.Command
        Dim cmd As PCDLRN.Command = FindCommandFromUid()
        If cmd Is Nothing Then Return Nothing
        If Not cmd.Prev() Then cmd = Nothing
        Cmds.InsertionPointAfter(cmd)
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

    ''' <summary>A group that stands in the routine already, with its end.</summary>
    Friend Sub New(_Start As ClsUID)
        StartGroup = _Start
        m_StoodInRoutine = True
    End Sub

    Private m_StoodInRoutine As Boolean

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

    ''' <summary>
    ''' Writes the end of a group written here at the insertion point; a group that stood in the
    ''' routine keeps its end. New commands go behind the end.
    ''' </summary>
    Public Function CloseGroupAndPositionCursonBehindEndGroupCommand() As PCDLRN.Command
        Dim cmds As PCDLRN.Commands = StartGroup.Cmds
        Dim endCmd As PCDLRN.Command = If(m_StoodInRoutine, Commands().LastOrDefault(), Nothing)
        If endCmd Is Nothing OrElse endCmd.Type <> PCDLRN.OBTYPE.OB_ENDGROUP Then
            endCmd = cmds.Add(PCDLRN.OBTYPE.OB_ENDGROUP, True)
            endCmd.ReDraw()
        Else
            cmds.InsertionPointAfter(endCmd)
        End If
        EndGroup = New ClsUID(endCmd, cmds)
        Return endCmd
    End Function

    ''' <summary>The commands from the start to its end, nested groups included; to the last one when the end is missing.</summary>
    Private Function Commands() As List(Of PCDLRN.Command)
        Dim result As New List(Of PCDLRN.Command)
        Dim cmd As PCDLRN.Command = StartGroup?.FindCommandFromUid()
        If cmd Is Nothing Then Return result
        Dim depth As Integer = 0
        Dim hi, lo As Integer
        Do
            cmd.GetUniqueID(hi, lo)
            result.Add(StartGroup.Cmds.FindByUniqueID(hi, lo))
            If cmd.Type = PCDLRN.OBTYPE.OB_GROUP Then depth += 1
            If cmd.Type = PCDLRN.OBTYPE.OB_ENDGROUP Then depth -= 1
        Loop While depth > 0 AndAlso cmd.Next()
        Return result
    End Function

    ''' <summary>Removes the group with everything in it, nested groups included.</summary>
    Public Function Delete() As Boolean
        Dim toRemove As List(Of PCDLRN.Command) = Commands()
        If toRemove.Count = 0 Then Return False
        For Each c In toRemove
            c.Remove()
        Next
        Return True
    End Function

End Class
