' Pairs the main view model with size-change event arguments for a receiver that handles minimum
' width.
Imports System.Windows

Namespace Messages
Public Class SetMainWindowMinWidthMessage
  Sub New(_MainViewModel As MainViewModel, _e As System.Windows.SizeChangedEventArgs)
    Me.MainViewModel = _MainViewModel
    Me.E = _e
  End Sub
  Property MainViewModel As MainViewModel
  Property E As SizeChangedEventArgs
End Class
End Namespace
