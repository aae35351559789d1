Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
Public Class Converter_InvertBoolean
    Implements IValueConverter

    ''' <summary>
    ''' The result type depends on the parameter. "WrapPanel_WriteHeader" and "Hidden" return a
    ''' Visibility; any other or missing parameter returns an inverted Boolean.
    ''' </summary>
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Collapsed is returned when the value is Nothing or a cast throws in a Visibility mode.
        Dim ret As Object = Visibility.Collapsed

        Try
            Dim test As String = String.Empty
            If (parameter IsNot Nothing) Then
                test = parameter
                Select Case test
                    ' False gives Visible and True gives Collapsed.
                    Case "WrapPanel_WriteHeader"
                        Dim test1 As Boolean = CType(value, Boolean)

                        If (Not test1) Then
                            ret = Visibility.Visible
                        Else
                            ret = Visibility.Collapsed
                        End If
                        Return ret
                    ' True gives Hidden and False gives Visible.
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

            ' this conversion indirect changes the client side control - client side bound property triggers converter change
            ret = DependencyProperty.UnsetValue
            If value IsNot Nothing Then
                ' For example True gives False. A value that cannot be cast shows a message box
                ' and yields UnsetValue.
                Return Not CType(value, Boolean)
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_InvertBoolean - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ret
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim ret = New NotImplementedException("Converter_BooleanToVisibility - ConvertBack()")
        Throw ret
    End Function
End Class
End Namespace
