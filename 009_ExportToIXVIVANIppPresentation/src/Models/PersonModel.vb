Imports CommunityToolkit.Mvvm.ComponentModel

Namespace Models
''' <summary>
''' A row of PersonsView: a person with first and last name.
''' </summary>
Public Class PersonModel
    Inherits ObservableObject

    Private _Firstname As String
    Public Property Firstname As String
        Get
            Return _Firstname
        End Get
        Set(value As String)
            SetProperty(_Firstname, value)
        End Set
    End Property

    Private _Lastname As String
    Public Property Lastname As String
        Get
            Return _Lastname
        End Get
        Set(value As String)
            SetProperty(_Lastname, value)
        End Set
    End Property

End Class
End Namespace
