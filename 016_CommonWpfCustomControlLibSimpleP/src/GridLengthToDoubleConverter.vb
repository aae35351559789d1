' Maps an absolute GridLength to its pixel count and back; Auto and star lengths, or input that is
' not a GridLength, convert to NaN. ConvertBack accepts a Double or text parsed with the binding
' culture, and turns null, unparsable, NaN or infinite input into a zero-width absolute length.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Converts between an absolute <see cref="GridLength"/> and its pixel value.
''' </summary>
Public NotInheritable Class GridLengthToDoubleConverter
    Implements IValueConverter

    ' ReSharper disable once UnusedParameter.Global
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is GridLength Then
            Dim length = CType(value, GridLength)
            If length.IsAbsolute Then Return length.Value
        End If

        Return Double.NaN
    End Function

    ' ReSharper disable once UnusedParameter.Global
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing Then Return New GridLength(0)

        Dim number As Double
        If TypeOf value Is Double Then
            number = CDbl(value)
        ElseIf Not Double.TryParse(value.ToString(), NumberStyles.Float, culture, number) Then
            Return New GridLength(0)
        End If

        ' The GridLength constructor rejects NaN and infinity, so these collapse to 0 here.
        If Double.IsNaN(number) OrElse Double.IsInfinity(number) Then
            Return New GridLength(0)
        End If

        Return New GridLength(number)
    End Function
End Class
