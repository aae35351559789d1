' Converts a Boolean binding value to a Visibility, and the converter parameter chooses the
' mapping. "WrapPanel_WriteHeader" inverts it, so False shows. "WrapPanel_HeaderMandatory" shows
' on True, and "Hidden" hides instead of collapsing on True. Any other or missing parameter falls
' through to the default, where True is Visible. A failed cast is shown in a message box instead
' of being thrown, and the result then stays Collapsed.
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
Public Class Converter_BooleanToVisibility
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Collapsed is the result for False, for an unrecognised parameter that falls to the
        ' default, and for any cast failure caught below.
        Dim ret As Object = Visibility.Collapsed

        Try
            Dim test As String = String.Empty
            If (parameter IsNot Nothing) Then
                test = parameter
                Select Case test
                    Case "Test1"
                        ' "Test1" only casts the value, so a non-Boolean still raises the message
                        ' box; otherwise it falls through to the default mapping.
                        Dim invertBoolean As Boolean = CType(value, Boolean)
                    Case "WrapPanel_WriteHeader"
                        Dim test1 As Boolean = CType(value, Boolean)

                        If (Not test1) Then
                            ret = Visibility.Visible
                        Else
                            ret = Visibility.Collapsed
                        End If
                        Return ret
                    Case "WrapPanel_HeaderMandatory"
                        Dim test1 As Boolean = CType(value, Boolean)
                        If (test1) Then
                            ret = Visibility.Visible
                        Else
                            ret = Visibility.Collapsed
                        End If
                        Return ret
                    Case "Hidden"
                        Dim test1 As Boolean = CType(value, Boolean)
                        If (test1) Then
                            ret = Visibility.Hidden
                        Else
                            ret = Visibility.Visible
                        End If
                        Return ret
                    Case Else
                End Select
            End If

            ' CType of Nothing to Boolean is False, so a null value stays Collapsed here.
            If CType(value, Boolean) Then
                ret = Visibility.Visible
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_BooleanToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ret
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack always throws, so only one-way bindings can use this converter.
        Dim ret = New NotImplementedException("Converter_BooleanToVisibility - ConvertBack()")
        Throw ret
    End Function
End Class
End Namespace
