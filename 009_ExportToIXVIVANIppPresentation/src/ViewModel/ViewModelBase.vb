Imports CommunityToolkit.Mvvm.ComponentModel

Namespace ViewModel

    ''' <summary>
    ''' ViewModelBase
    ''' </summary>
    ''' <remarks>
    ''' https://www.nuget.org/packages/CommunityToolkit.Mvvm
    ''' </remarks>
    Public Class ViewModelBase
        Inherits ObservableObject

    End Class


End Namespace
