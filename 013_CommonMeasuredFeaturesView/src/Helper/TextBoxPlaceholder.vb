' Shows hint text over a TextBox that is empty and does not hold keyboard focus, drawing it in an
' adorner rather than changing the Text. Setting PlaceholderText hooks the box's Loaded,
' TextChanged, GotFocus and LostFocus events. Each of these events calls UpdatePlaceholder, which
' adds or removes a single PlaceholderAdorner on the box's adorner layer. The adorner draws the
' text with the box's own font settings.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace Helper
    Public NotInheritable Class TextBoxPlaceholder

        Public Shared ReadOnly PlaceholderTextProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
            "PlaceholderText",
            GetType(String),
            GetType(TextBoxPlaceholder),
            New FrameworkPropertyMetadata(String.Empty, AddressOf OnPlaceholderTextChanged))

        Private Sub New()
        End Sub

        Public Shared Function GetPlaceholderText(element As DependencyObject) As String
            Return CStr(element.GetValue(PlaceholderTextProperty))
        End Function

        Public Shared Sub SetPlaceholderText(element As DependencyObject, value As String)
            element.SetValue(PlaceholderTextProperty, value)
        End Sub

        Private Shared Sub OnPlaceholderTextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

            Dim tb = TryCast(d, TextBox)
            If tb Is Nothing Then Exit Sub

            ' Unhook first so repeated changes never attach the handlers twice. An empty value
            ' leaves the box unhooked.
            RemoveHandler tb.Loaded, AddressOf OnTextBoxStateChanged
            RemoveHandler tb.TextChanged, AddressOf OnTextBoxStateChanged
            RemoveHandler tb.GotFocus, AddressOf OnTextBoxStateChanged
            RemoveHandler tb.LostFocus, AddressOf OnTextBoxStateChanged

            If Not String.IsNullOrEmpty(CStr(e.NewValue)) Then
                ' Loaded matters because the adorner layer can be missing before the box is in the
                ' visual tree; this gives a second chance once it is.
                AddHandler tb.Loaded, AddressOf OnTextBoxStateChanged
                AddHandler tb.TextChanged, AddressOf OnTextBoxStateChanged
                AddHandler tb.GotFocus, AddressOf OnTextBoxStateChanged
                AddHandler tb.LostFocus, AddressOf OnTextBoxStateChanged
            End If

            ' Applies the new state right away instead of waiting for the next event.
            UpdatePlaceholder(tb)

        End Sub

        Private Shared Sub OnTextBoxStateChanged(sender As Object, e As RoutedEventArgs)
            UpdatePlaceholder(TryCast(sender, TextBox))
        End Sub

        Private Shared Sub UpdatePlaceholder(textBox As TextBox)

            If textBox Is Nothing Then Exit Sub

            Dim layer = AdornerLayer.GetAdornerLayer(textBox)
            ' No layer yet, for example before load: do nothing and rely on the Loaded handler to
            ' retry.
            If layer Is Nothing Then Exit Sub

            Dim existing = FindPlaceholderAdorner(layer, textBox)

            ' IsKeyboardFocusWithin hides the hint as soon as focus enters, even before anything
            ' is typed.
            Dim shouldShow = String.IsNullOrEmpty(textBox.Text) AndAlso Not textBox.IsKeyboardFocusWithin

            If shouldShow Then

                ' Checking for an existing adorner keeps the layer from stacking duplicate
                ' placeholders.
                If existing Is Nothing Then
                    layer.Add(New PlaceholderAdorner(textBox))
                End If

            Else

                If existing IsNot Nothing Then
                    layer.Remove(existing)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Returns the first PlaceholderAdorner attached to this box, or Nothing when the layer has
        ''' none for it.
        ''' </summary>
        Private Shared Function FindPlaceholderAdorner(layer As AdornerLayer, textBox As TextBox) As PlaceholderAdorner

            Dim adorners = layer.GetAdorners(textBox)
            If adorners Is Nothing Then Return Nothing

            For Each ad In adorners
                Dim pa = TryCast(ad, PlaceholderAdorner)
                If pa IsNot Nothing Then Return pa
            Next

            Return Nothing

        End Function

        Private NotInheritable Class PlaceholderAdorner
            Inherits Adorner

            Private ReadOnly _textBox As TextBox

            Public Sub New(textBox As TextBox)
                MyBase.New(textBox)
                _textBox = textBox
                ' Mouse clicks pass through the hint to the TextBox underneath.
                IsHitTestVisible = False
            End Sub

            Protected Overrides Sub OnRender(drawingContext As DrawingContext)

                Dim text = GetPlaceholderText(_textBox)
                If String.IsNullOrEmpty(text) Then Exit Sub

                ' Looks up the brush through the box's resource chain. If no Brush is found, it
                ' falls back to gray.
                Dim placeholderBrush = TryCast(_textBox.TryFindResource("MeasuredFeatures.Brush.Placeholder"), Brush)
                If placeholderBrush Is Nothing Then placeholderBrush = Brushes.Gray

                Dim ft As New FormattedText(
                text,
                CultureInfo.CurrentUICulture,
                _textBox.FlowDirection,
                New Typeface(_textBox.FontFamily, _textBox.FontStyle, _textBox.FontWeight, _textBox.FontStretch),
                _textBox.FontSize,
                placeholderBrush,
                VisualTreeHelper.GetDpi(_textBox).PixelsPerDip)

                ' Indents the text by the left padding plus 3. It is centred vertically: with
                ' ActualHeight 30 and text height 16, y = (30 - 16) / 2 = 7.
                Dim x = _textBox.Padding.Left + 3
                Dim y = (_textBox.ActualHeight - ft.Height) / 2

                drawingContext.DrawText(ft, New Point(x, y))

            End Sub
        End Class
    End Class
End Namespace
