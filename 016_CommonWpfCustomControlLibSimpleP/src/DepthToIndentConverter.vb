' Turns a tree depth into a horizontal offset: depth times a per-level step, returned as a plain
' Double when the binding target is Double and otherwise as a left-only Thickness. The step comes
' from the converter parameter when it parses as an invariant-culture number, else DefaultStep;
' converting back is not supported.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Converts a tree depth value into horizontal indentation.
''' </summary>
Public NotInheritable Class DepthToIndentConverter
    Implements IValueConverter

    ''' <summary>
    ''' The default indentation step applied per depth level.
    ''' </summary>
    Public Const DefaultStep As Double = 12.0

    ' ReSharper disable once UnusedParameter.Global
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim depth As Integer = 0
        If value IsNot Nothing Then
            ' Values that cannot convert, such as a non-numeric string, fall back to depth 0
            ' instead of failing the binding.
            Try
                depth = Global.System.Convert.ToInt32(value, CultureInfo.InvariantCulture)
            Catch
                depth = 0
            End Try
        End If

        If depth < 0 Then depth = 0

        Dim [step] As Double = DefaultStep
        If parameter IsNot Nothing Then
            Dim parsed As Double
            If Double.TryParse(parameter.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, parsed) Then
                [step] = parsed
            End If
        End If

        ' Example: depth 3 with parameter "8" gives 24, and with no parameter gives 36.
        Dim offset = depth * [step]
        If targetType Is GetType(Double) Then
            Return offset
        End If

        Return New Thickness(offset, 0, 0, 0)

    End Function

    ' ReSharper disable once UnusedParameter.Global
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
