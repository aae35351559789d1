Imports System.Windows

Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' Message box body texts. Each one pairs with a title in Caption.
    ''' </summary>
    Public Class Message

        Public Property ExportToIXVIVANIppNotPossible As String

        Public Property TheseFeatureTypesAreNotSupported As String

        Public Property TheseFeatureTypesAreNotPresentInMeasurementRoutine As String

        Public Property TheMeasuredFeatureWereSuccessfullyExportedTo As String

        ''' <summary>
        ''' Reads Message_CloseApplication, a separate resource from the Caption_CloseApplication
        ''' title with the same property name.
        ''' </summary>
        Public Property CloseApplication As String

        Public Property DoYouWantToAnAddExternalCommand As String

        ''' <summary>
        ''' Texts are looked up with the UI culture current when the object is built, so a later
        ''' language switch needs a new Message.
        ''' </summary>
        Public Sub New()
            Try

                ' Property names and resource keys differ, for example
                ' TheseFeatureTypesAreNotSupported reads Message_FeatureTypesAreNotSupported. A
                ' renamed key must be updated here.
                ExportToIXVIVANIppNotPossible = My.Resources.Resources.ResourceManager.GetString("Message_ExportToIXVIVANIppNotPossible")
                TheseFeatureTypesAreNotSupported = My.Resources.Resources.ResourceManager.GetString("Message_FeatureTypesAreNotSupported")
                TheseFeatureTypesAreNotPresentInMeasurementRoutine = My.Resources.Resources.ResourceManager.GetString("Message_TheseFeaturesAreNotPresent")
                TheMeasuredFeatureWereSuccessfullyExportedTo = My.Resources.Resources.ResourceManager.GetString("Message_MeasuredFeaturesExportedTo")
                CloseApplication = My.Resources.Resources.ResourceManager.GetString("Message_CloseApplication")
                ' A key absent from the resources yields Nothing instead of an exception, so a
                ' wrong key shows up only as a Nothing property.
                DoYouWantToAnAddExternalCommand = My.Resources.Resources.ResourceManager.GetString("Message_DoYouWantToAnAddExternalCommand")

            Catch ex As Exception
                ' On failure a warning is shown and the constructor returns normally; properties
                ' set before the failing read keep their text, later ones remain Nothing.
                CustomMessageBox.Show(ex.Message, "Tooltip - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
