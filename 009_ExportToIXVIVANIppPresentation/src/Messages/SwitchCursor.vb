' Carries the cursor to show; a failure while storing it is shown in a message box instead of
' thrown.
Imports System.Windows
Imports System.Windows.Input
Imports Common.WpfCustomControlLib

Namespace Messages
Public Class SwitchCursor
  Sub New(_Cursor As Cursor)
    Try
      Me.Cursor = _Cursor
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, "SwitchCursor - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Try
  End Sub
  Property Cursor As Cursor
End Class
End Namespace
