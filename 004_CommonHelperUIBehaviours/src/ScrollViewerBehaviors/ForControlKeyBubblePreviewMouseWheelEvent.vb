' Attaches to an element and, while only Ctrl is held, swallows the wheel preview and re-raises it
' as a new MouseWheel event on the element's logical parent.
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.Xaml.Behaviors

Namespace ScrollViewerBehaviors

    Public Class ForControlKeyBubblePreviewMouseWheelEvent
        Inherits Behavior(Of UIElement)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.PreviewMouseWheel, AddressOf AssociatedObject_PreviewMouseWheel
            MyBase.OnAttached()
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.PreviewMouseWheel, AddressOf AssociatedObject_PreviewMouseWheel
            MyBase.OnDetaching()
        End Sub

        Private Sub AssociatedObject_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
            Try
                ' Equality needs Ctrl alone, so Ctrl+Shift does not match.
                If Keyboard.Modifiers = ModifierKeys.Control Then
                    If Not e.Handled Then
                        ' Marking the preview handled keeps the original wheel event away from
                        ' this element's own handlers.
                        e.Handled = True

                        Dim mwe As New MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
                        mwe.RoutedEvent = Mouse.MouseWheelEvent
                        mwe.Source = sender

                        ' DirectCast throws if sender is not a FrameworkElement, which lands in
                        ' the Catch. Without a parent, nothing is raised.
                        Dim parent = TryCast(DirectCast(sender, FrameworkElement).Parent, UIElement)
                        parent?.RaiseEvent(mwe)

                    End If

                End If

            Catch ex As Exception

                ' Failures are shown in a warning box titled with class and handler names instead
                ' of propagating.
                Dim dt As String = $"{NameOf(ForControlKeyBubblePreviewMouseWheelEvent)} - {NameOf(AssociatedObject_PreviewMouseWheel)}"
                MessageBox.Show(ex.Message, dt, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

    End Class

End Namespace
