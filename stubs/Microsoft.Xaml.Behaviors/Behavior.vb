' Stand-in for the WPF behaviors library Microsoft.Xaml.Behaviors (package not served here):
' only what the parts call. Attach hands the element to the behavior, Detach takes it back.
Imports System.Windows

Public MustInherit Class Behavior(Of T As DependencyObject)

    Protected ReadOnly Property AssociatedObject As T

    Public Sub Attach(dependencyObject As DependencyObject)
        _AssociatedObject = DirectCast(dependencyObject, T)
        OnAttached()
    End Sub

    Public Sub Detach()
        OnDetaching()
        _AssociatedObject = Nothing
    End Sub

    Protected Overridable Sub OnAttached()
    End Sub

    Protected Overridable Sub OnDetaching()
    End Sub
End Class
