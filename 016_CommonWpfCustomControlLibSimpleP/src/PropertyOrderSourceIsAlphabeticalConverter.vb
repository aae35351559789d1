Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Converts a <see cref="PropertyOrderSource"/> value to a boolean indicating whether it is alphabetical.
''' </summary>
''' <remarks>
''' Supports two-way conversion between <see cref="PropertyOrderSource.Alphabetical"/> and <see langword="True"/>.
''' </remarks>
Public NotInheritable Class PropertyOrderSourceIsAlphabeticalConverter
    Implements IValueConverter

    ' ReSharper disable once UnusedParameter.Global
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Compares underlying integer values. Any non-PropertyOrderSource value, including
        ' Nothing, gives False.
        If TypeOf value Is PropertyOrderSource Then
            Return CInt(value) = CInt(PropertyOrderSource.Alphabetical)
        End If

        Return False
    End Function

    ' ReSharper disable once UnusedParameter.Global
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Only a boxed True maps to Alphabetical. False, Nothing and non-Boolean values all
        ' map to Declaration.
        Return If(TypeOf value Is Boolean AndAlso CBool(value), CType(PropertyOrderSource.Alphabetical, PropertyOrderSource), CType(PropertyOrderSource.Declaration, PropertyOrderSource))
    End Function
End Class
