' A multi-binding converter that returns True only when the first two bound values are the same
' non-null instance, for example a row's item and the grid's selected item.
Imports System.Globalization
Imports System.Windows.Data

Public NotInheritable Class RowIsSelectedConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        If values Is Nothing OrElse values.Length < 2 Then Return False
        ' Uses reference identity, so two different but equal objects do not match, and null never
        ' matches.
        Return values(0) IsNot Nothing AndAlso ReferenceEquals(values(0), values(1))
    End Function

    ''' <summary>
    ''' One-way only; converting back always throws.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
