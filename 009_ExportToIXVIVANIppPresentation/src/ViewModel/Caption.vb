Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' Message box titles. CloseApplication also exists in Message, but each one reads its own key
    ''' (Caption_ versus Message_).
    ''' </summary>
    Public Class Caption

        Public Property UnsupportedFeatureTypes As String

        Public Property MissingFeatures As String

        Public Property CloseApplication As String

        Public Property ErrorInMeasurementRoutine As String

        ''' <summary>
        ''' Each title is read once here with the UI culture current at construction, so a later
        ''' language switch needs a new Caption.
        ''' </summary>
        Public Sub New()
            Try

                ' GetString returns Nothing for a key missing from the resources rather than
                ' throwing, so a misspelled key leaves its title Nothing.
                UnsupportedFeatureTypes = My.Resources.Resources.ResourceManager.GetString("Caption_UnsupportedFeatureTypes")
                MissingFeatures = My.Resources.Resources.ResourceManager.GetString("Caption_MissingFeatures")
                CloseApplication = My.Resources.Resources.ResourceManager.GetString("Caption_CloseApplication")
                ErrorInMeasurementRoutine = My.Resources.Resources.ResourceManager.GetString("Caption_ErrorInMeasurementRoutine")

            Catch ex As Exception
                ' Reads run in order, so if one throws, earlier titles keep their text and later
                ' ones stay Nothing; the warning replaces the exception and construction still
                ' completes.
                CustomMessageBox.Show(ex.Message, "Caption - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
