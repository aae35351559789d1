' Supplies a common observable base type for view models through the toolkit's ObservableObject.
Imports CommunityToolkit.Mvvm.ComponentModel

Namespace Base
    Public Class ViewModelBase
        Inherits ObservableObject
    End Class
End Namespace
