' Holds localized dialog button texts for binding, filled from the project resources when the
' object is constructed.
Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class Content

        Public Property Yes As String

        Public Property No As String

        Public Property Cancel As String

        Public Property Ok As String

        Public Property Silent As String

        Public Sub New()
            ' Only Yes and Silent are read here, so No, Cancel and Ok keep Nothing. A failure
            ' shows a warning instead of throwing.
            Try

                Yes = My.Resources.Resources.ResourceManager.GetString("Content_Yes")
                Silent = My.Resources.Resources.ResourceManager.GetString("Content_Silent")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Tooltip - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
