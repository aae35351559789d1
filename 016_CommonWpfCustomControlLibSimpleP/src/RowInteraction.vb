' Provides an attached Boolean property that, when set to true on a FrameworkElement, makes a
' mouse press or keyboard focus on that element select its DataContext PropertyEntry in the
' nearest SimplePropertyGrid above it in the visual tree. Elements whose DataContext is not a
' PropertyEntry, or that have no such grid above them, are ignored.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Public NotInheritable Class RowInteraction
    Public Shared ReadOnly IsAttachedProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("IsAttached", GetType(Boolean), GetType(RowInteraction), _
        New PropertyMetadata(False, AddressOf OnIsAttachedChanged))

    Public Shared Function GetIsAttached(d As DependencyObject) As Boolean
        Return CBool(d.GetValue(IsAttachedProperty))
    End Function
    Public Shared Sub SetIsAttached(d As DependencyObject, value As Boolean)
        d.SetValue(IsAttachedProperty, value)
    End Sub

    Private Shared Sub OnIsAttachedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim fe = TryCast(d, FrameworkElement)
        If fe Is Nothing Then Return

        ' Both handlers are always removed first, so setting the value to true again never
        ' subscribes twice, and false just leaves them removed.
        RemoveHandler fe.PreviewMouseDown, AddressOf OnPreviewMouseDown
        RemoveHandler fe.GotKeyboardFocus, AddressOf OnGotKeyboardFocus

        If CBool(e.NewValue) Then
            AddHandler fe.PreviewMouseDown, AddressOf OnPreviewMouseDown
            AddHandler fe.GotKeyboardFocus, AddressOf OnGotKeyboardFocus
        End If
    End Sub

    ''' <summary>
    ''' The preview event fires during tunnelling, before child controls such as editors handle the
    ''' press, so the row is selected even when a child handles the click.
    ''' </summary>
    Private Shared Sub OnPreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        UpdateSelection(TryCast(sender, FrameworkElement))
    End Sub

    Private Shared Sub OnGotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        UpdateSelection(TryCast(sender, FrameworkElement))
    End Sub

    Private Shared Sub UpdateSelection(fe As FrameworkElement)
        If fe Is Nothing Then Return

        Dim item = TryCast(fe.DataContext, PropertyEntry)
        If item Is Nothing Then Return

        Dim grid = FindGrid(fe)
        If grid Is Nothing Then Return

        grid.SetSelectedPropertyItem(item)
    End Sub


    ''' <summary>
    ''' The check starts with the element itself and then walks up through visual parents. It
    ''' returns Nothing when no SimplePropertyGrid is found above it.
    ''' </summary>
    Private Shared Function FindGrid(start As DependencyObject) As SimplePropertyGrid
        Dim d As DependencyObject = start
        While d IsNot Nothing
            Dim g = TryCast(d, SimplePropertyGrid)
            If g IsNot Nothing Then Return g

            d = VisualTreeHelper.GetParent(d)
        End While

        Return Nothing
    End Function
End Class
