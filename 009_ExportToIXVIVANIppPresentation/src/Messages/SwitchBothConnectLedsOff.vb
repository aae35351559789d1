' Carries one connection view model for a receiver that switches its connect LEDs off.
Namespace Messages
Public Class SwitchBothConnectLedsOff
  Sub New(_ViewModel_PCDConnect As Common.PCDConnect.ViewModel.ViewModel_PCDConnect)
    Me.VM_PCDConnect = _ViewModel_PCDConnect
  End Sub
  Property VM_PCDConnect As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
End Class
End Namespace
