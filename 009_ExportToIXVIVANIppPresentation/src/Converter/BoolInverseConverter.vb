Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' WPF binding converter that negates a Boolean; bad input yields Nothing after a warning dialog
''' rather than an exception reaching the binding.
''' </summary>
Public Class BoolInverseConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type,
               parameter As Object, culture As Globalization.CultureInfo) _
               As Object Implements IValueConverter.Convert
        ' Stays Nothing unless parsing succeeds, so every failure path returns Nothing.
        Dim ret As Object = Nothing

        Try
            If value Is Nothing Then
                ' Thrown only to reach the Catch below, which reports it; it never leaves this
                ' method.
                Throw New ArgumentNullException("value")
            End If

            Dim boolVal As Boolean = False
            ' The value's text is parsed, so both a Boolean and the string "false" work. For
            ' example "false" gives True.
            If Boolean.TryParse(value.ToString, boolVal) Then
                ret = Not boolVal
            Else
                ' Text such as "yes" or "1" fails TryParse and lands here.
                Throw New ArgumentException("Value is not a bool.")
            End If

        Catch ex As Exception
            ' Every failed call shows its own dialog.
            CustomMessageBox.Show(ex.Message, "BoolInverseConverter - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ret
    End Function

    Public Function ConvertBack(value As Object, targetType As Type,
                   parameter As Object,
                   culture As System.Globalization.CultureInfo) _
                   As Object Implements IValueConverter.ConvertBack

        ' One-way only.
        Throw New NotImplementedException()

    End Function

End Class
End Namespace
