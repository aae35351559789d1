Imports CommunityToolkit.Mvvm.ComponentModel

Namespace BaseTypes
''' <summary>
''' All ViewModels which need a base class should inherit from this class
''' </summary>
Public MustInherit Class BaseViewModel
    Inherits ObservableObject
    Private _ValidationOk As Boolean
    Private _WindowTitle As String

    ''' <summary>
    ''' A new view model counts as valid until something sets ValidationOk to False.
    ''' </summary>
    Public Sub New()
        ValidationOk = True
    End Sub

    ''' <summary>
    ''' The setters only assign the field and raise no PropertyChanged.
    ''' </summary>
    Public Property ValidationOk As Boolean
        Get
            Return _ValidationOk
        End Get
        Set
            _ValidationOk = Value
        End Set
    End Property

    Public Property WindowTitle As String
        Get
            Return _WindowTitle
        End Get
        Set
            _WindowTitle = Value
        End Set
    End Property

End Class

End Namespace
