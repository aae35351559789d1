' Collects profile dimension wrappers with change notification and finds one by its first feature
' ID.
Namespace ProcessINSFile
<System.Serializable()> Public Class ChangeManager_ProfileDimensionCommands
    Inherits System.Collections.ObjectModel.ObservableCollection(Of ChangeManager_ProfileDimensionCommand)

    ''' <summary>
    ''' Returns the first match in collection order, or Nothing; VB string equality treats Nothing
    ''' and "" as equal.
    ''' </summary>
    Public Function FindByFeat1(ID As String) As ChangeManager_ProfileDimensionCommand
        For Each item As ChangeManager_ProfileDimensionCommand In Me
            If item.RefId1 = ID Then
                Return item
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
