Imports System.ComponentModel
Imports System.Windows
Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' Holds the localized tooltip texts, read once in the constructor. Only
    ''' ReaderHeaderFromMeasurementRoutine raises PropertyChanged, so a binding picks up later
    ''' changes to that property and to no other.
    ''' </summary>
    Public Class Tooltip
        Implements INotifyPropertyChanged

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Tooltip" /> class.
        ''' </summary>
        Public Sub New()

            ' If a resource lookup throws, a warning is shown and every property after it stays
            ' Nothing. The assignment order therefore decides which tooltips are still set.
            Try

                Me.FirstnameNotEmpty = My.Resources.Resources.TooltipFirstnameNotEmpty
                Me.LastnameNotEmpty = My.Resources.Resources.TooltipLastnameNotEmpty
                Me.PartnumberNotEmpty = My.Resources.Resources.TooltipPartnumberNotEmpty
                Me.InspectionCategoryNotEmpty = My.Resources.Resources.TooltipInspectionCategoryNotEmpty
                Me.ExportToIXVIVANIpp = My.Resources.Resources.Tooltip_ExportToIXVIVANIpp
                Me.WriteIXVIVANIppHeader = My.Resources.Resources.Tooltip_WriteHeaderInformationToMR
                ' Sets the backing field directly, so no PropertyChanged is raised while the
                ' object is being built.
                Me._ReaderHeaderFromMeasurementRoutine = My.Resources.Resources.Tooltip_ReadHeaderFromMeasurementRoutine
                Me.SelectOutputFile = My.Resources.Resources.Tooltip_SelectOutputFile

                Me.HeaderInformationNotFound = My.Resources.Resources.Tooltip_HeaderInformationIsMissing
                ' Reads the same resource as WriteIXVIVANIppHeader, so editing that text changes
                ' both tooltips.
                Me.CreateInformation = My.Resources.Resources.Tooltip_WriteHeaderInformationToMR
                Me.AddExternalCommandTooltip = My.Resources.Resources.Tooltip_AddExternalCommandToMR

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Tooltip - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

#End Region

#Region "Properties"

        ''' <summary> Gets or sets the first name not empty. </summary>
        ''' <value> The first name not empty. </value>
        Public Property FirstnameNotEmpty As String

        ''' <summary> Gets or sets the last name not empty. </summary>
        ''' <value> The last name not empty. </value>
        Public Property LastnameNotEmpty As String

        ''' <summary> Gets or sets the HeaderInformationNotFound. </summary>
        ''' <value> The not found. </value>
        Public Property HeaderInformationNotFound As String

        ''' <summary> Gets or sets the CreateInformation. </summary>
        ''' <value> The CreateInformation. </value>
        Public Property CreateInformation As String

        ''' <summary> Gets or sets the AddExternalCommandTooltip. </summary>
        ''' <value> The AddExternalCommandTooltip. </value>
        Public Property AddExternalCommandTooltip As String


        ''' <summary> Gets or sets the partnumber not empty. </summary>
        ''' <value> The partnumber not empty. </value>
        Public Property PartnumberNotEmpty As String

        ''' <summary> Gets or sets the inspection category not empty. </summary>
        ''' <value> The inspection category not empty. </value>
        Public Property InspectionCategoryNotEmpty As String

        Public Property ExportToIXVIVANIpp As String

        Public Property WriteIXVIVANIppHeader As String
        Protected _ReaderHeaderFromMeasurementRoutine As String
        ''' <summary>
        ''' This is the only property here that notifies bound views when it is set.
        ''' </summary>
        Public Property ReaderHeaderFromMeasurementRoutine As String
            Get
                Return _ReaderHeaderFromMeasurementRoutine
            End Get
            Set(value As String)
                _ReaderHeaderFromMeasurementRoutine = value
                OnPropertyChanged("ReaderHeaderFromMeasurementRoutine")
            End Set
        End Property

        Public Property SelectOutputFile As String


#End Region


#Region "INotifyPropertyChanged Member"

        ''' <summary> Occurs when a property value changes. </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raises the <see cref="E:PropertyChanged" /> event.
        ''' </summary>
        ''' <param name="propertyName">Name of the property.</param>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)

            ' RaiseEvent does nothing when no handler is attached, so calling this before binding
            ' is harmless.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

    End Class

End Namespace
