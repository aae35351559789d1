' Turns a theme enum value into an image for WPF bindings by loading a JPEG embedded in the
' presentation assembly through a pack URI. Convert picks the image for each theme after
' PacketUri.CanCreateImageFrom accepts the URI. ConvertBack is not supported.
Imports System.Windows
Imports System.Windows.Media.Imaging

Imports ExportToIXVIVANIpp.Presentation.ViewModel
Imports Common.Helper
Imports Common.Helper.Validation
Imports Common.WpfCustomControlLib

Namespace Converter


    Public Class Converter_ThemeEnumToImage
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            ' Binding.DoNothing is returned for any value that is not ENUM_AVALONTHEME, so the
            ' binding leaves its target as it is.
            Dim result As Object = System.Windows.Data.Binding.DoNothing
            Try

                If TypeOf value Is ENUM_AVALONTHEME Then
                    ' This is the fallback for a theme with no case below, or whose image cannot
                    ' be created: a BitmapImage with no source set.
                    Dim img As New BitmapImage()

                    Select Case DirectCast(value, ENUM_AVALONTHEME)

                        Case ENUM_AVALONTHEME.AERO
                            Dim temp As New System.Uri("pack://application:,,,/ExportToIXVIVANIpp.Presentation;component/Images/ThemeAero.jpg")
                            If PacketUri.CanCreateImageFrom(temp) Then
                                result = New BitmapImage(temp)
                                ' Exit Try skips the fallback assignment below, so the loaded
                                ' image is what gets returned.
                                Exit Try
                            End If

                        Case ENUM_AVALONTHEME.METRO
                            Dim temp As New System.Uri("pack://application:,,,/ExportToIXVIVANIpp.Presentation;component/Images/ThemeMetro.jpg")
                            If PacketUri.CanCreateImageFrom(temp) Then
                                result = New BitmapImage(temp)
                                Exit Try
                            End If

                        Case ENUM_AVALONTHEME.VS2010
                            Dim temp As New System.Uri("pack://application:,,,/ExportToIXVIVANIpp.Presentation;component/Images/ThemeVS2010.jpg")
                            If PacketUri.CanCreateImageFrom(temp) Then
                                result = New BitmapImage(temp)
                                Exit Try
                            End If

                    End Select

                    result = img

                End If

            Catch ex As Exception
                ' Errors are shown as a warning instead of being thrown. Every throwing call comes
                ' before result is assigned, so the binding then receives DoNothing.
                CustomMessageBox.Show(ex.Message, "Converter_ThemeEnumToImage - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            ' Only source-to-target bindings are supported; any binding that writes back reaches
            ' this exception.
            Throw New NotImplementedException("Converter_ThemeEnumToImage - ConvertBack()")
        End Function

    End Class

End Namespace
