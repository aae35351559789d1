' Holds three localized header texts for binding. Each is read from the project resources under
' Header_ plus the property name when the object is built.
Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class Header

        Public Property Ausgabedatei As String

        Public Property Kopfdaten As String

        Public Property MeasuredFeatures As String

        Public Sub New()

            ' Any exception is shown as a warning, and the properties not yet assigned stay
            ' Nothing.
            Try

                Ausgabedatei = My.Resources.Resources.ResourceManager.GetString("Header_Ausgabedatei")
                Kopfdaten = My.Resources.Resources.ResourceManager.GetString("Header_Kopfdaten")
                MeasuredFeatures = My.Resources.Resources.ResourceManager.GetString("Header_MeasuredFeatures")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Tooltip - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

    End Class

End Namespace
