' Message object that carries one ViewModel_PCDConnect reference; ViewModel_MainWindow builds it
' and sends it through WeakReferenceMessenger from its PCD timer tick handler.
Namespace Messages
Public Class ConnectToPCDMessage
    Public Sub New(_ViewModel_PCDConnect As Common.PCDConnect.ViewModel.ViewModel_PCDConnect)
        MyBase.New()
        Me.VM_PCDConnect = _ViewModel_PCDConnect
    End Sub
    Public Property VM_PCDConnect As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
End Class
End Namespace
