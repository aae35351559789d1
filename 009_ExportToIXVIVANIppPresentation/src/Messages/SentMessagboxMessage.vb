' Carries a message box request (text, caption, buttons and icon), plus a Result that the
' constructor leaves at its default.
Imports System.Windows

Namespace Messages
Public Class SentMessagboxMessage
  Sub New(_Message$, _Caption$, _MessageBoxButon As MessageBoxButton, _MessageBoxImage As MessageBoxImage)
    Message = _Message
    Caption = _Caption
    MessageBoxButton = _MessageBoxButon
    MessageBoxImage = _MessageBoxImage
  End Sub
  Property Message As String
  Property Caption As String
  Property MessageBoxButton As MessageBoxButton
  Property MessageBoxImage As MessageBoxImage
  Property Result As MessageBoxResult
End Class
End Namespace
