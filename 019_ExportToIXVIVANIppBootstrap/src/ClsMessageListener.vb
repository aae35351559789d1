' Shows message boxes on request from other components. On construction, it registers a handler
' for SentMessagboxMessage on its messenger. The handler shows a custom message box with the
' message's text, caption, buttons and image, then writes the clicked result back into the message
' object for the sender to read.
Imports System.Windows

Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging

Imports Common.BasisKlassen.Messages
Imports Common.WpfCustomControlLib
''' <summary>
''' this class is for MVVM message-objects
''' </summary>
Public Class ClsMessageListener : Inherits ObservableRecipient

  Public Sub New()
    InitMessenger()
  End Sub

  Private Sub InitMessenger()
    ' A failing show is tried once more with the same arguments. If that also throws, a warning is
    ' shown with the exception text and the original message, and MessageBoxResult is left unset.
    Messenger.Register(Of SentMessagboxMessage)(Me,
            Sub(r, m)
              Dim MessageTitle As String = $"{ConstClassName} - {NameOf(SentMessagboxMessage)}"
              Try
                Try
                  m.MessageBoxResult = CustomMessageBox.Show(m.Message, m.Caption, m.MessageBoxButton, m.MessageBoxImage)
                Catch ex1 As Exception
                  m.MessageBoxResult = CustomMessageBox.Show(m.Message, m.Caption, m.MessageBoxButton, m.MessageBoxImage)
                End Try
              Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine} Message = {m.Message}",
                                      MessageTitle,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
              End Try
            End Sub)
  End Sub

  Public ReadOnly Property BindableProperty As Boolean
    Get
      Return True
    End Get
  End Property

#Region "Constants"

  Private Const ConstClassName As String = NameOf(ClsMessageListener)

#End Region

End Class
