Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Converts an enum <see cref="Type"/> (or a nullable enum type) to the array of its values.
''' </summary>
Public NotInheritable Class EnumValuesConverter
    Implements IValueConverter

    ' ReSharper disable once UnusedParameter.Global
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A value that is not a Type gives an empty array rather than Nothing, so an
        ' ItemsSource bound to it stays valid.
        Dim enumType = TryCast(value, Type)
        If enumType Is Nothing Then Return Array.Empty(Of Object)()

        ' Nullable enums are unwrapped, so Nullable(Of DayOfWeek) lists the DayOfWeek values.
        Dim underlying = If(Nullable.GetUnderlyingType(enumType), enumType)
        If Not underlying.IsEnum Then Return Array.Empty(Of Object)()

        Return [Enum].GetValues(underlying)
    End Function

    ' ReSharper disable once UnusedParameter.Global
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
