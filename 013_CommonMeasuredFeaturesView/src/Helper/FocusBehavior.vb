' Provides an attached Boolean property that makes a FrameworkElement take keyboard focus each
' time it becomes visible. Setting the property to True subscribes to the element's
' IsVisibleChanged event, and setting it to False unsubscribes. The focus call is queued on the
' element's dispatcher, not run inside the visibility event.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading

Namespace Helper

    Public NotInheritable Class FocusBehavior

        Public Shared ReadOnly FocusOnVisibleProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
            "FocusOnVisible",
            GetType(Boolean),
            GetType(FocusBehavior),
            New PropertyMetadata(False, AddressOf OnFocusOnVisibleChanged))

        Private Sub New()
        End Sub

        Public Shared Function GetFocusOnVisible(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(FocusOnVisibleProperty))
        End Function

        Public Shared Sub SetFocusOnVisible(element As DependencyObject, value As Boolean)
            element.SetValue(FocusOnVisibleProperty, value)
        End Sub

        Private Shared Sub OnFocusOnVisibleChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

            Dim fe = TryCast(d, FrameworkElement)
            If fe Is Nothing Then Return

            ' The handler is always removed first, so setting True twice still leaves one
            ' subscription. Removing a handler that was never added does nothing.
            RemoveHandler fe.IsVisibleChanged, AddressOf OnIsVisibleChanged

            If CBool(e.NewValue) Then
                AddHandler fe.IsVisibleChanged, AddressOf OnIsVisibleChanged
            End If

        End Sub

        Private Shared Sub OnIsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

            Dim fe = TryCast(sender, FrameworkElement)
            If fe Is Nothing Then Exit Sub

            If CBool(e.NewValue) Then
                ' Input priority is lower than Loaded and Render, so pending layout and rendering
                ' for the newly visible element run before focus is requested.
                fe.Dispatcher.BeginInvoke(New Action(Sub()
                                                         fe.Focus()
                                                         Keyboard.Focus(fe)
                                                     End Sub), DispatcherPriority.Input)
            End If

        End Sub

    End Class

End Namespace
