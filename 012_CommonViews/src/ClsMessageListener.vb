' A listener built on ObservableRecipient whose constructor calls InitializeMessageListeners,
' which in turn calls InitMessenger for messenger setup.
Imports CommunityToolkit.Mvvm.ComponentModel

Public Class ClsMessageListener
    Inherits ObservableRecipient
    Private Const ConstClassName As String = "ClsMessageListener"

    Public Sub New()
        InitializeMessageListeners()
    End Sub

    Private Sub InitializeMessageListeners()
        InitMessenger()
    End Sub

    Private Sub InitMessenger()
    End Sub
End Class
