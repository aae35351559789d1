' Maps an age to a brush for WPF bindings. Null gives a transparent brush. A value whose text
' parses as an integer below 18 gives red, and 18 or more gives green. Unparsable text throws, and
' the conversion works only one way.
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converter
Public Class AgeToBrushConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type,
               parameter As Object, culture As Globalization.CultureInfo) _
               As Object Implements IValueConverter.Convert

        If value Is Nothing Then
            Return New SolidColorBrush(Colors.Transparent)
        End If

        Dim age As Integer = 0
        ' The value's text is parsed, so a string "17" and an Integer 17 both give red, while
        ' "17.5" fails to parse and reaches the exception.
        If Integer.TryParse(value.ToString, age) Then
            If (age < 18) Then
                Return New SolidColorBrush(Color.FromRgb(255, 0, 0))
            Else
                Return New SolidColorBrush(Color.FromRgb(0, 255, 0))
            End If
        Else
            Throw New ArgumentException("Value is not valid.")
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type,
                   parameter As Object,
                   culture As System.Globalization.CultureInfo) _
                   As Object Implements IValueConverter.ConvertBack

        Throw New NotImplementedException()

    End Function

End Class
End Namespace
