' Turns an ENUM_AVALONTHEME value into the matching AvalonDock theme instance. Other enum members
' are returned unchanged. A value that is not an ENUM_AVALONTHEME yields Binding.DoNothing, which
' leaves the target as it was.
Imports System.Windows.Data
Imports ExportToIXVIVANIpp.Presentation.ViewModel
Imports AvalonDock.Themes

Namespace Converter
Public Class Converter_EnumToAnyValue
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        If TypeOf value Is ENUM_AVALONTHEME Then
            Select Case CType(value, ENUM_AVALONTHEME)
                Case ENUM_AVALONTHEME.AERO
                    ' A new theme object is created on each conversion, so two updates with the
                    ' same enum value still produce distinct instances.
                    Return New AeroTheme
                Case ENUM_AVALONTHEME.VS2010
                    Return New VS2010Theme
                Case ENUM_AVALONTHEME.METRO
                    Return New MetroTheme
                Case Else
                    Return value
            End Select
        Else
            Return Binding.DoNothing
        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack

        'https://msdn.microsoft.com/en-us/library/ms132079(v=VS.90).aspx
        'Return Binding.DoNothing to cancel the change. No value from the target is transferred
        ' to the source, and no change occurs in the view.

        If TypeOf value Is Integer Then
            ' Only Integer values pass back to the source. Anything else, including a theme object
            ' produced by Convert, is dropped through DoNothing.
            Return value
        Else
            Return Binding.DoNothing
        End If

    End Function

End Class
End Namespace
