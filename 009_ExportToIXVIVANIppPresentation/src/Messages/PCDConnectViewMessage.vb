' Message object that carries one ViewModel_PCDConnect reference, set by its constructor, to
' whichever recipient handles this message type.
Namespace Messages
Public Class PCDConnectViewMessage
    Public Sub New(_PCDConnectView As Common.PCDConnect.ViewModel.ViewModel_PCDConnect)
        MyBase.New()
        Me.PCDConnectView = _PCDConnectView
    End Sub
    Public Property PCDConnectView As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
End Class
End Namespace
