Imports System.Windows

Namespace Messages

    ''' <summary>
    ''' Asks the recipient to show a message box; the recipient writes the result back.
    ''' </summary>
    Public Class SentMessagboxMessage
        Public Sub New()
        End Sub

        Public Sub New(_Message As String, _Caption As String, _MessageBoxButton As MessageBoxButton, _MessageBoxImage As MessageBoxImage)
            Message = _Message
            Caption = _Caption
            MessageBoxButton = _MessageBoxButton
            MessageBoxImage = _MessageBoxImage
        End Sub

        Public Property Message As String
        Public Property Caption As String
        Public Property MessageBoxButton As MessageBoxButton
        Public Property MessageBoxImage As MessageBoxImage
        Public Property MessageBoxResult As MessageBoxResult
    End Class

    ''' <summary>
    ''' Carries a progress report to the status bar.
    ''' </summary>
    Public Class UpdateStatusBarMessage
        Public Sub New(_StatusBarInfo As ClsStatusBarInfo)
            StatusBarInfo = _StatusBarInfo
        End Sub

        Public ReadOnly Property StatusBarInfo As ClsStatusBarInfo
    End Class

End Namespace

Namespace BasisMessages

    ''' <summary>
    ''' Asks the recipient to show the given cursor.
    ''' </summary>
    Public Class SwitchCursor
        Public Sub New(_Cursor As System.Windows.Input.Cursor)
            Cursor = _Cursor
        End Sub

        Public ReadOnly Property Cursor As System.Windows.Input.Cursor
    End Class

End Namespace
