Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Attached behavior that enforces numeric-only input for a <see cref="TextBox"/>.
''' Allows optional decimal input and a single leading minus sign when allowed.
''' </summary>
Public NotInheritable Class NumericInputBehavior
    ''' <summary>
    ''' The private constructor keeps the class static-only; it is used only through its
    ''' attached properties.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Identifies the attached property that enables numeric input enforcement.
    ''' </summary>
    Public Shared ReadOnly IsAttachedProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
            "IsAttached",
            GetType(Boolean),
            GetType(NumericInputBehavior),
            New PropertyMetadata(False, AddressOf OnIsAttachedChanged))

    ''' <summary>
    ''' Gets a value indicating whether numeric input enforcement is attached to the element.
    ''' </summary>
    ''' <param name="obj">The dependency object.</param>
    ''' <returns><see langword="true"/> if attached; otherwise, <see langword="false"/>.</returns>
    Public Shared Function GetIsAttached(obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsAttachedProperty))
    End Function

    ''' <summary>
    ''' Sets a value indicating whether numeric input enforcement is attached to the element.
    ''' </summary>
    ''' <param name="obj">The dependency object.</param>
    ''' <param name="value"><see langword="true"/> to attach; otherwise, <see langword="false"/>.</param>
    Public Shared Sub SetIsAttached(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsAttachedProperty, value)
    End Sub

    ''' <summary>
    ''' Non-TextBox targets are ignored. WPF calls this only when the value actually changes, so
    ''' setting True twice does not add the handlers twice.
    ''' </summary>
    Private Shared Sub OnIsAttachedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim tb = TryCast(d, TextBox)
        If tb Is Nothing Then Return

        ' Text input, key and paste handlers work together: typing, Space and paste are each
        ' checked before they reach the text.
        If CBool(e.NewValue) Then
            AddHandler tb.PreviewTextInput, AddressOf OnPreviewTextInput
            AddHandler tb.PreviewKeyDown, AddressOf OnPreviewKeyDown
            DataObject.AddPastingHandler(tb, AddressOf OnPaste)
        Else
            RemoveHandler tb.PreviewTextInput, AddressOf OnPreviewTextInput
            RemoveHandler tb.PreviewKeyDown, AddressOf OnPreviewKeyDown
            DataObject.RemovePastingHandler(tb, AddressOf OnPaste)
        End If
    End Sub

    ''' <summary>
    ''' Identifies the attached property controlling whether a single decimal separator is permitted.
    ''' </summary>
    Public Shared ReadOnly AllowDecimalProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
            "AllowDecimal",
            GetType(Boolean),
            GetType(NumericInputBehavior),
            New PropertyMetadata(True))

    ''' <summary>
    ''' Gets a value indicating whether decimals are allowed for the element.
    ''' </summary>
    ''' <param name="obj">The dependency object.</param>
    ''' <returns><see langword="true"/> if decimals are allowed; otherwise, <see langword="false"/>.</returns>
    Public Shared Function GetAllowDecimal(obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(AllowDecimalProperty))
    End Function

    ''' <summary>
    ''' Sets a value indicating whether decimals are allowed for the element.
    ''' </summary>
    ''' <param name="obj">The dependency object.</param>
    ''' <param name="value"><see langword="true"/> to allow decimals; otherwise, <see langword="false"/>.</param>
    Public Shared Sub SetAllowDecimal(obj As DependencyObject, value As Boolean)
        obj.SetValue(AllowDecimalProperty, value)
    End Sub

    Private Shared Sub OnPreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        Dim tb = CType(sender, TextBox)
        Dim allowDecimal = GetAllowDecimal(tb)
        If Not IsValidInsert(tb, e.Text, allowDecimal) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Space is blocked at key level because a TextBox can accept it without raising
    ''' PreviewTextInput, which would bypass IsValidInsert.
    ''' </summary>
    Private Shared Sub OnPreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Space Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Data with no text form, even after conversion, is refused outright rather than inserted
    ''' unchecked.
    ''' </summary>
    Private Shared Sub OnPaste(sender As Object, e As DataObjectPastingEventArgs)
        If Not e.SourceDataObject.GetDataPresent(DataFormats.Text, True) Then
            e.CancelCommand()
            Return
        End If

        Dim tb = CType(sender, TextBox)
        Dim text = CStr(e.SourceDataObject.GetData(DataFormats.Text, True))
        Dim allowDecimal = GetAllowDecimal(tb)
        If Not IsValidInsert(tb, text, allowDecimal) Then e.CancelCommand()
    End Sub

    ''' <summary>
    ''' Validates the text as it would be after the insert, replacing any selection. Incomplete
    ''' states such as "", "-" or "1." (invariant culture) match so the user can keep typing.
    ''' "-12.5" passes, and "1.2.3" or "1-2" fail. An empty insert is refused.
    ''' </summary>
    Private Shared Function IsValidInsert(tb As TextBox, insert As String, allowDecimal As Boolean) As Boolean
        If String.IsNullOrEmpty(insert) Then Return False

        ' Uses the current culture's decimal separator and minus sign, so "1,5" is valid under
        ' a comma-decimal culture and "1.5" is not.
        Dim culture = CultureInfo.CurrentCulture
        Dim decSep = culture.NumberFormat.NumberDecimalSeparator
        Dim negSign = culture.NumberFormat.NegativeSign

        Dim start = tb.SelectionStart
        Dim len = tb.SelectionLength
        Dim currentText = If(tb.Text, String.Empty)

        Dim before = currentText.Substring(0, start)
        Dim after = currentText.Substring(start + len)

        Dim candidate = before & insert & after

        ' Separators are escaped because "." or "-" have regex meaning. The minus sign is
        ' allowed only at the start.
        Dim pattern As String
        If allowDecimal Then
            pattern = "^" & Regex.Escape(negSign) & "?\d*(" & Regex.Escape(decSep) & "\d*)?$"
        Else
            pattern = "^" & Regex.Escape(negSign) & "?\d*$"
        End If

        Return Regex.IsMatch(candidate, pattern)
    End Function
End Class
