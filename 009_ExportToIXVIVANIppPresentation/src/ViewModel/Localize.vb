' Gathers eight localized text groups under one object that views can bind to, and creates each
' group in the constructor.
Imports System.Diagnostics
Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class Localize

        Public Property Content As Content

        Public Property MenuItem As MenuItem

        Public Property Header As Header

        Public Property Tooltip As Tooltip

        Public Property Title As Title

        Public Property Activity As Activity

        Public Property Message As Message

        Public Property Caption As Caption

        Public Sub New()
            ' If one of these constructors throws, a warning is shown and the groups after it in
            ' this order stay Nothing.
            Try
                MenuItem = New MenuItem()
                Tooltip = New Tooltip()
                Title = New Title()
                Activity = New Activity()
                Header = New Header()
                Message = New Message()
                Caption = New Caption()
                Content = New Content()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Class Localize - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
