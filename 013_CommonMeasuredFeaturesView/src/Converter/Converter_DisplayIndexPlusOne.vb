' Converts a zero-based index into a one-based display string, so 3 becomes "4"; null or
' non-numeric input gives an empty string.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converter
    Public Class Converter_DisplayIndexPlusOne
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing Then Return String.Empty
            Dim idx As Integer
            ' Parsing the ToString result accepts both an Integer and numeric text such as "0".
            If Integer.TryParse(value.ToString(), idx) Then
                Return (idx + 1).ToString()
            End If
            Return String.Empty
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Display-only converter: two-way bindings back to the source throw here.
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
