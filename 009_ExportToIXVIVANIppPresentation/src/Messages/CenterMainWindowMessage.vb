' Message object that carries one MainViewModel reference, set by its constructor, to whichever
' recipient handles this message type.
Namespace Messages
Public Class CenterMainWindowMessage
    Public Sub New(_MainViewModel As MainViewModel)
        MyBase.New()
        Me.MainViewModel = _MainViewModel
    End Sub
    Public Property MainViewModel As MainViewModel
End Class
End Namespace
