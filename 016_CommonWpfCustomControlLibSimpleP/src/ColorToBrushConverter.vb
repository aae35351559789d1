Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' Converts a <see cref="Color"/> value to a <see cref="SolidColorBrush"/> for binding to UI elements.
''' </summary>
Public NotInheritable Class ColorToBrushConverter
    Implements IValueConverter

    ' ReSharper disable once UnusedParameter.Global
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Creates a new brush per call. Nothing or a non-Color value becomes Transparent
        ' rather than a null brush.
        Return If(TypeOf value Is Color, New SolidColorBrush(CType(value, Color)), Brushes.Transparent)
    End Function

    ' ReSharper disable once UnusedParameter.Global
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
