' Holds localized texts for the save dialog of the output file, read from the project resources at
' construction.
Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class Title

        Public Property IXVIVANIppDatei As String

        Public Property SelectIXVIVANIppDatei As String

        Public Sub New()
            Try

                ' SelectIXVIVANIppDatei reads the _Filter key, so it holds the dialog's filter
                ' text, not a title.
                IXVIVANIppDatei = My.Resources.Resources.ResourceManager.GetString("SaveAsDialog_IXVIVANIppDatei_Title")
                SelectIXVIVANIppDatei = My.Resources.Resources.ResourceManager.GetString("SaveAsDialog_IXVIVANIppDatei_Filter")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Tooltip - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
