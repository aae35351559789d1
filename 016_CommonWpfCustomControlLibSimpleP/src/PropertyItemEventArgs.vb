' Routed event arguments that also carry the PropertyEntry the event refers to.
Imports System.Windows

Public NotInheritable Class PropertyItemEventArgs
    Inherits RoutedEventArgs

    Public Sub New(routedEvent As RoutedEvent, source As Object, item As PropertyEntry)
        MyBase.New(routedEvent, source)
        _Item = item
    End Sub
    Public ReadOnly Property Item As PropertyEntry
End Class
