''' <summary>
''' Immutable pair pairing a value with its UI-facing label.
''' </summary>
Public NotInheritable Class ItemDescriptor
    ''' <summary>
    ''' Creates a new <see cref="ItemDescriptor"/>.
    ''' </summary>
    ''' <param name="value">Underlying value.</param>
    ''' <param name="displayName">Display string; <c>Nothing</c> becomes <c>String.Empty</c>.</param>
    Public Sub New(value As Object, displayName As String)
        ' Value may be Nothing, but the label never is.
        _Value = value
        _DisplayName = If(displayName, String.Empty)
    End Sub

    ''' <summary>
    ''' The value associated with this descriptor.
    ''' </summary>
    Public ReadOnly Property Value As Object

    ''' <summary>
    ''' Display string, never <c>Nothing</c>.
    ''' </summary>
    Public ReadOnly Property DisplayName As String

    ''' <inheritdoc/>
    Public Overrides Function ToString() As String
        ' Returns the label, so controls that fall back to ToString show the display name
        ' without a DisplayMemberPath.
        Return DisplayName
    End Function
End Class
