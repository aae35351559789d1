Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' Provides standard system colors.
''' </summary>
Public NotInheritable Class StandardColorsConverter
    Implements IValueConverter

    ''' <summary>
    ''' An array of the standard system colors.
    ''' </summary>
    Private Shared ReadOnly _values As Color() =
        GetType(Colors) _
        .GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static) _
        .Where(Function(p) p.PropertyType Is GetType(Color)) _
        .Select(Function(p) CType(If(p.GetValue(Nothing), New Color()), Color)) _
        .ToArray()

    ''' <summary>
    ''' Returns the standard system colors.
    ''' </summary>
    ' ReSharper disable once UnusedParameter.Global
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The input value is ignored; this converter only serves as a source of the color
        ' list.
        Return _values
    End Function

    ' ReSharper disable once UnusedParameter.Global
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
