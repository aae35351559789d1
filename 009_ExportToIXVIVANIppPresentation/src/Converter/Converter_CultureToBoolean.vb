' Returns True when the bound value is a CultureInfo whose Name equals the converter parameter and
' False otherwise. For example, parameter "de-DE" with a German culture gives True. Errors are
' shown in a message box, and the result then stays False.
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
Public Class Converter_CultureToBoolean
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim ret As Object = False

        Try
            Dim test As String = String.Empty
            If (parameter IsNot Nothing) Then
                test = parameter
            End If

            Dim uiCulture As Globalization.CultureInfo = TryCast(value, Globalization.CultureInfo)
            ' String.Equals is ordinal and case-sensitive, so "en-us" does not match a culture
            ' named "en-US". A value that is not a CultureInfo is False.
            If (uiCulture IsNot Nothing AndAlso String.Equals(test, uiCulture.Name)) Then
                ret = True
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_CultureToBoolean - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ret
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The exception object is thrown; no value is returned.
        Dim ret = New NotImplementedException("Converter_CultureToBoolean - ConvertBack()")
        Throw ret
    End Function

End Class
End Namespace
