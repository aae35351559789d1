' Holds localized progress-report texts for binding, each read once from the project resources in
' the constructor for the current UI culture.
Imports System.Diagnostics
Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class Activity

        Public Property Von As String

        Public Property Fertig As String

        Public Property LeseElementAusMessprogamm As String

        Public Sub New()
            ' A missing key yields Nothing; an exception shows a warning and leaves any later
            ' properties unset.
            Try

                Von = My.Resources.Resources.ResourceManager.GetString("ReportProgress_Von")
                Fertig = My.Resources.Resources.ResourceManager.GetString("ReportProgress_Ready")
                LeseElementAusMessprogamm = My.Resources.Resources.ResourceManager.GetString("ReportProgress_ReadingFeature")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Tooltip - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
