' Holds the state of one export run as a WPF view model: locations, header values, culture, the
' queue of CSV lines, error lists and the part-program objects the other parts of the class work
' on. Init is the entry point. It loads or recreates the settings, validates the output path,
' captures the active part program and builds the column list, and the export methods rely on
' those fields. Many instance properties raise PropertyChanged through OnPropertyChanged, while
' shared ones hold values common to all instances, such as marker strings, directories and
' cultures. PerformanceDiagnostics collects per-feature timings for a traced summary.
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Threading
Imports System.Diagnostics.CodeAnalysis
Imports Common.PCDWrapper
Imports PCDLRN


Partial Public Class IXVIVANIppExport
    Inherits Common.Presentation.ViewModel.ViewModelBaseCommon
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Filled by ReadMeasuredFeaturesAsync from the per-program dictionaries. Each plan feature
    ''' maps to at most one command, the first found in wMRs order.
    ''' </summary>
    Private DictionaryWithFeaturesOfInterest As ConcurrentDictionary(Of ClsFeature, ClsCommandWrapper)
    ''' <summary>
    ''' These are the column names of the imported plan. Process_IXVIVANIppFeature resets this for
    ''' every feature, and every FeatureFields write looks up its position here, so it must be set
    ''' before ComputeDimensionDelta runs.
    ''' </summary>
    Private HeaderFieldsList As List(Of String)
    Private Const ConstClassName As String = "IXVIVANIppExport"

#Region "Initial properties"
    ''' <summary>
    ''' Init rebuilds this as the comment columns followed by the feature columns, which is eight
    ''' names with the default arrays.
    ''' </summary>
    Private Shared _IXVIVANIppExportColumns() As String
    Private Shared _IXVIVANIppExportColumnsFromComment() As String = New String() {
        "InspectionTask", "InspectionPlan", "PartSingle", "IPE.AxisLetter", "IPE.Type"}

    Private Shared _IXVIVANIppExportColumnsFromFeature() As String = New String() {"IPE.Origin.X", "IPE.Origin.Y", "IPE.Origin.Z"}

    Private Shared _IXVIVANIppDimensionPrefix() As String = New String() {"X_", "Y_", "Z_", "XY_", "YZ_", "ZX_", "3D_"}
    Private Shared _IXVIVANIppFeatureCommentIndicator As String = "BMWIPP:"
    ''' <summary>
    ''' The header label and the names of the header assignments are built from this prefix.
    ''' ReadCommentCommandToListOfString keeps only comment lines that start with it.
    ''' </summary>
    Private Shared _IXVIVANIppFeatureLabelIndicator As String = "BMWIPP_"
    Private Shared _IXVIVANImbeddedIppCSVFileLabel As String = "BMWIPP_IMPORT"
    Private Shared _IXVIVANIppFileAttributesIndicator As String = "BMWIPP."
    ''' <summary>
    ''' This directory holds cached copies of the plan CSV. ExportToIXVIVANIppAsync reuses a copy
    ''' here only if its write time and line count match the values recorded in the comment.
    ''' </summary>
    Private Shared _DIApplicationDirectory As DirectoryInfo = New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\Hexagon\IXVIVANIppExport")
    Private Shared _SeperatorFromHeader As String
#End Region

    ''' <summary>
    ''' This culture formats all exported numbers. Process_IXVIVANIppFeature copies it onto every
    ''' feature, so it must be assigned before an export runs.
    ''' </summary>
    Private Shared _CultureInfo As System.Globalization.CultureInfo
    ''' <summary>
    ''' Init assigns new instances for the same culture names, so values set on these properties
    ''' before Init are replaced.
    ''' </summary>
    Private Shared _CultureInfoDe As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("de")
    Private Shared _CultureInfoEn As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en")
    ''' <summary>
    ''' _LogFile and _SettingsFile read this value during type initialisation, which runs in
    ''' declaration order, so this declaration must stay above them.
    ''' </summary>
    Private Shared _DIExportToIXVIVANIpp As DirectoryInfo = New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) &
                                                                                  "\Hexagon\ExportToIXVIVANIpp")

    ''' <summary>
    ''' The path is built from the directory value when the type is initialised. Assigning
    ''' DIExportToIXVIVANIpp later does not move the log file or the settings file.
    ''' </summary>
    Private Shared _LogFile As String = DIExportToIXVIVANIpp.FullName & "\Logfile.txt"
    ''' <summary>
    ''' Init loads the settings from this path, and IsSilentExportFromDialog writes them back on
    ''' every change.
    ''' </summary>
    Private Shared _SettingsFile As String = DIExportToIXVIVANIpp.FullName & "\Settings.txt"
    Private _LCVFeatureOfInterestsCommands As ListCollectionView
    Private _LCVFeatureOfInterestsNotPresentInPPCommands As ListCollectionView
    Private _Settings As IXVIVANIppSettings
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ConnectedApplication As System.Windows.Application
    ''' <summary>
    ''' Init sets this to local time in the form dd.MM.yyyy HH:mm:ss. Process_IXVIVANIppFeature
    ''' copies it into the history column of every feature line.
    ''' </summary>
    Private _TimeStamp As String


    Private Shared _ResultOfExportToIPP As List(Of ENUM_ERROR)
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _FI As FileInfo
    Private _IsExportToIXVIVANIppPossible As Boolean
    Private _IsSilentExport As Boolean = False
    Private _IsExportFromCommandLine As Boolean = False
    Private _IsMultiThreadingEnabled As Boolean = False
    Private _NumberOfThreads As Integer = 1
    Private _IsHeaderLabelPresent As Boolean
    Private _IsInspectionFileCommentPresent As Boolean
    <Browsable(False)> Protected _FIOutputFileIXVIVANIpp As FileInfo
    <Browsable(False)> Protected _OutputFileFullName As String
    <Browsable(False)> Protected _OutputFileName As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PP As PartProgram
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCD As PCDLRN.Application
    <Browsable(False)> Protected _Partnumber As String
    <Browsable(False)> Protected _InspectionCategory As String
    <Browsable(False)> Protected _ComponentVariant As String
    Protected _InspectionGroup As String
    Protected _InspectionOrder As String
    Protected _ProductionDevice As String
    Protected _ProductionState As String
    <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _HeaderPresent As String

    ''' <summary>
    ''' ExportToIXVIVANIppAsync queues the plan's header line first, then one line per exported
    ''' feature in the order of ProcessFeatureList.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _CSVLinesForExport As ConcurrentQueue(Of String) = New ConcurrentQueue(Of String)()
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _UnsupportedFeatureTypes As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' Collects the missing operand IDs of ABS features. A bag keeps duplicates, so an ID
    ''' referenced by two features appears twice.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _CommandNotPresentInPPList As ConcurrentBag(Of String) = New ConcurrentBag(Of String)()
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _CommandPresentInPPButOfWrongCommandTypeList As List(Of String) = New List(Of String)()
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ReadMeasPointFromFeatureErrorList As List(Of String) = New List(Of String)()
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private Shared _AsynWorker As System.ComponentModel.BackgroundWorker
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ImportCSVFileFromComment As ClsImportIXVIVANIppCSVFileFromComment

    ''' <summary>
    ''' UNKNOW is the enum's default value. SingleOrDefault returns it when the searched error is
    ''' absent, and the checks against HEADER_COMMENT_NOT_FOUND rely on that.
    ''' </summary>
    Public Enum ENUM_ERROR
        UNKNOW = 0
        NO_ERROR_FOUND = 1
        HEADER_COMMENT_NOT_FOUND = 2
        HEADER_PARTNUMBER_MISSING = 3
        HEADER_INSPECTIONCATEGORY_MISSING = 4
        HEADER_BMWIPPHEADERLABEL_MISSING = 5
        IMPORTGROUPLABEL_MISSING = 6
        UNSUPPORTED_FEATURETYPES_FOUND = 7
        COMMAND_NOT_FOUND = 8
        COMMAND_OF_WRONG_COMMANDTYPE = 9
        READ_MEASPOINT_FROM_FEATURE_ERROR = 10
        IMBEDDED_INSPECTIONFILE_NOT_PRESENT = 11
        EXCEPTION_FOUND = 12
        OLD_BMWIPP_LABEL_DefinitionLabel_NOT_FOUND = 13
    End Enum

    Private _StatusInspectionFileComment As ENUM_ERROR = ENUM_ERROR.UNKNOW
    ''' <summary>
    ''' ExportToIXVIVANIppAsync overwrites this with its argument at the start of each run, even
    ''' when that argument is Nothing, and loads the program list only in that case.
    ''' </summary>
    Private _wMRs As ClsPPsWrapper

#Region "Constructors"
    ''' <summary>
    ''' Leaves every instance field unset. Init must be called before an export, since PP, PCD and
    ''' Settings come from it.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(_FullFileName As String, _PCDApplication As PCDLRN.Application, _IsSilentExport As Boolean, Optional _AsynWorker As System.ComponentModel.BackgroundWorker = Nothing)
        Dim SConstFunctionName As String = "ConstClassName - Sub New(1)"
        Try
            ' Init's False result, e.g. for an invalid path, is not passed on, so the object can
            ' exist without PP or an output file.
            Init(_FullFileName, _PCDApplication, _IsSilentExport, _AsynWorker)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region

#Region "Properties"
    Public Shared Property IXVIVANIppExportColumns As String()
        Get
            Return _IXVIVANIppExportColumns
        End Get
        Set(value As String())
            _IXVIVANIppExportColumns = value
        End Set
    End Property

    Public Shared Property IXVIVANIppExportColumnsFromComment As String()
        Get
            Return _IXVIVANIppExportColumnsFromComment
        End Get
        Set(value As String())
            _IXVIVANIppExportColumnsFromComment = value
        End Set
    End Property

    Public Shared Property IXVIVANIppExportColumnsFromFeature As String()
        Get
            Return _IXVIVANIppExportColumnsFromFeature
        End Get
        Set(value As String())
            _IXVIVANIppExportColumnsFromFeature = value
        End Set
    End Property

    Public Shared Property IXVIVANIppDimensionPrefix As String()
        Get
            Return _IXVIVANIppDimensionPrefix
        End Get
        Set(value As String())
            _IXVIVANIppDimensionPrefix = value
        End Set
    End Property

    Public Shared Property IXVIVANIppFeatureCommentIndicator As String
        Get
            Return _IXVIVANIppFeatureCommentIndicator
        End Get
        Set(value As String)
            _IXVIVANIppFeatureCommentIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' The header label and assignment names are built from this value at the time of each call, so
    ''' changing it changes which header block is found or written.
    ''' </summary>
    Public Shared Property IXVIVANIppFeatureLabelIndicator As String
        Get
            Return _IXVIVANIppFeatureLabelIndicator
        End Get
        Set(value As String)
            _IXVIVANIppFeatureLabelIndicator = value
        End Set
    End Property

    Public Shared Property IXVIVANImbeddedIppCSVFileLabel As String
        Get
            Return _IXVIVANImbeddedIppCSVFileLabel
        End Get
        Set(value As String)
            _IXVIVANImbeddedIppCSVFileLabel = value
        End Set
    End Property

    Public Shared Property IXVIVANIppFileAttributesIndicator As String
        Get
            Return _IXVIVANIppFileAttributesIndicator
        End Get
        Set(value As String)
            _IXVIVANIppFileAttributesIndicator = value
        End Set
    End Property

    Public Shared Property DIApplicationDirectory As DirectoryInfo
        Get
            Return _DIApplicationDirectory
        End Get
        Set(value As DirectoryInfo)
            _DIApplicationDirectory = value
        End Set
    End Property

    Public Shared Property SeperatorFromHeader As String
        Get
            Return _SeperatorFromHeader
        End Get
        Set(value As String)
            _SeperatorFromHeader = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until the host assigns it. Process_IXVIVANIppFeature copies whatever instance is set
    ''' at that moment onto each feature.
    ''' </summary>
    Public Shared Property CultureInfo As System.Globalization.CultureInfo
        Get
            Return _CultureInfo
        End Get
        Set(value As System.Globalization.CultureInfo)
            _CultureInfo = value
        End Set
    End Property

    Public Shared Property CultureInfoDe As System.Globalization.CultureInfo
        Get
            Return _CultureInfoDe
        End Get
        Set(value As System.Globalization.CultureInfo)
            _CultureInfoDe = value
        End Set
    End Property

    Public Shared Property CultureInfoEn As System.Globalization.CultureInfo
        Get
            Return _CultureInfoEn
        End Get
        Set(value As System.Globalization.CultureInfo)
            _CultureInfoEn = value
        End Set
    End Property

    Public Shared Property DIExportToIXVIVANIpp As DirectoryInfo
        Get
            Return _DIExportToIXVIVANIpp
        End Get
        Set(value As DirectoryInfo)
            _DIExportToIXVIVANIpp = value
        End Set
    End Property

    Public Shared Property LogFile As String
        Get
            Return _LogFile
        End Get
        Set(value As String)
            _LogFile = value
        End Set
    End Property

    Public Shared Property SettingsFile As String
        Get
            Return _SettingsFile
        End Get
        Set(value As String)
            _SettingsFile = value
        End Set
    End Property

    Public Property LCVFeatureOfInterestsCommands As ListCollectionView
        Get
            Return _LCVFeatureOfInterestsCommands
        End Get
        Set(value As ListCollectionView)
            _LCVFeatureOfInterestsCommands = value
            OnPropertyChanged(NameOf(LCVFeatureOfInterestsCommands))
        End Set
    End Property

    Public Property LCVFeatureOfInterestsNotPresentInPPCommands As ListCollectionView
        Get
            Return _LCVFeatureOfInterestsNotPresentInPPCommands
        End Get
        Set(value As ListCollectionView)
            _LCVFeatureOfInterestsNotPresentInPPCommands = value
            OnPropertyChanged(NameOf(LCVFeatureOfInterestsNotPresentInPPCommands))
        End Set
    End Property

    Public Property Settings As IXVIVANIppSettings
        Get
            Return _Settings
        End Get
        Set(value As IXVIVANIppSettings)
            _Settings = value
        End Set
    End Property

    Public Property ConnectedApplication As System.Windows.Application
        Get
            Return _ConnectedApplication
        End Get
        Set(value As System.Windows.Application)
            _ConnectedApplication = value
        End Set
    End Property

    Public Property TimeStamp As String
        Get
            Return _TimeStamp
        End Get
        Set(value As String)
            _TimeStamp = value
        End Set
    End Property

    Public Shared Property ResultOfExportToIPP As List(Of ENUM_ERROR)
        Get
            Return _ResultOfExportToIPP
        End Get
        Set(value As List(Of ENUM_ERROR))
            _ResultOfExportToIPP = value
        End Set
    End Property

    Public Property FI As FileInfo
        Get
            Return _FI
        End Get
        Set(value As FileInfo)
            _FI = value
            OnPropertyChanged(NameOf(FI))
        End Set
    End Property

    Public Property IsExportToIXVIVANIppPossible As Boolean
        Get
            Return _IsExportToIXVIVANIppPossible
        End Get
        Set(value As Boolean)
            _IsExportToIXVIVANIppPossible = value
        End Set
    End Property

    Public Property IsSilentExport As Boolean
        Get
            Return _IsSilentExport
        End Get
        Set(value As Boolean)
            _IsSilentExport = value
        End Set
    End Property

    Public Property IsExportFromCommandLine As Boolean
        Get
            Return _IsExportFromCommandLine
        End Get
        Set(value As Boolean)
            _IsExportFromCommandLine = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes through Settings, so Init must have run first. Each assignment serialises
    ''' the whole settings object to SettingsFile at once.
    ''' </summary>
    Public Property IsSilentExportFromDialog As Boolean
        Get
            Return Settings.IsSilentExportFromDialog
        End Get
        Set(value As Boolean)
            Settings.IsSilentExportFromDialog = value
            Settings.XMLSerialize(SettingsFile)
        End Set
    End Property

    ''' <summary>
    ''' This is True when either the caller or the stored dialog setting asked for silent export.
    ''' Header validation in ExportToIXVIVANIppAsync checks only IsSilentExport.
    ''' </summary>
    Public ReadOnly Property IsSilentFromCommandOrDialog As Boolean
        Get
            Dim blnResult As Boolean
            If IsSilentExport OrElse IsSilentExportFromDialog Then
                blnResult = True
            Else
                blnResult = False
            End If
            Return blnResult
        End Get
    End Property

    Public Property IsMultiThreadingEnabled As Boolean
        Get
            Return _IsMultiThreadingEnabled
        End Get
        Set(value As Boolean)
            ' The value is mirrored into the application resources only where that key already
            ' exists. Application.Current must not be Nothing when this setter runs.
            If System.Windows.Application.Current.Resources.Contains("IsMultiThreadingEnabled") Then
                System.Windows.Application.Current.Resources("IsMultiThreadingEnabled") = value
            End If
            _IsMultiThreadingEnabled = value
            OnPropertyChanged(NameOf(IsMultiThreadingEnabled))
        End Set
    End Property

    Public Property NumberOfThreads As Integer
        Get
            Return _NumberOfThreads
        End Get
        Set(value As Integer)
            If System.Windows.Application.Current.Resources.Contains("NumberOfThreads") Then
                System.Windows.Application.Current.Resources("NumberOfThreads") = value
            End If
            _NumberOfThreads = value
            OnPropertyChanged(NameOf(NumberOfThreads))
        End Set
    End Property

    Public Property IsHeaderLabelPresent As Boolean
        Get
            Return _IsHeaderLabelPresent
        End Get
        Set(value As Boolean)
            _IsHeaderLabelPresent = value
            OnPropertyChanged(NameOf(IsHeaderLabelPresent))
        End Set
    End Property

    Public Property IsInspectionFileCommentPresent As Boolean
        Get
            Return _IsInspectionFileCommentPresent
        End Get
        Set(value As Boolean)
            _IsInspectionFileCommentPresent = value
            OnPropertyChanged(NameOf(IsInspectionFileCommentPresent))
        End Set
    End Property

    Public Property FIOutputFileIXVIVANIpp As FileInfo
        Get
            Return _FIOutputFileIXVIVANIpp
        End Get
        Set(value As FileInfo)
            _FIOutputFileIXVIVANIpp = value
            ' Setting the file also sets both name properties, so three change notifications
            ' follow. A Nothing value is stored and then throws at FullName.
            OutputFileFullName = value.FullName
            OutputFileName = value.Name
            OnPropertyChanged(NameOf(FIOutputFileIXVIVANIpp))
        End Set
    End Property

    Public Property OutputFileFullName As String
        Get
            Return _OutputFileFullName
        End Get
        Set(value As String)
            _OutputFileFullName = value
            OnPropertyChanged(NameOf(OutputFileFullName))
        End Set
    End Property

    Public Property OutputFileName As String
        Get
            Return _OutputFileName
        End Get
        Set(value As String)
            _OutputFileName = value
            OnPropertyChanged(NameOf(OutputFileName))
        End Set
    End Property

    Public Property PP As PartProgram
        Get
            Return _PP
        End Get
        Set(value As PartProgram)
            _PP = value
        End Set
    End Property

    Public Property PCD As PCDLRN.Application
        Get
            Return _PCD
        End Get
        Set(value As PCDLRN.Application)
            _PCD = value
        End Set
    End Property

    ''' <summary>
    ''' Process_IXVIVANIppHeader resets this to Nothing and fills it from the header assignment. A
    ''' Nothing or empty value makes the header check fail.
    ''' </summary>
    Public Property Partnumber As String
        Get
            Return _Partnumber
        End Get
        Set(value As String)
            _Partnumber = value
            OnPropertyChanged(NameOf(Partnumber))
        End Set
    End Property

    Public Property InspectionCategory As String
        Get
            Return _InspectionCategory
        End Get
        Set(value As String)
            _InspectionCategory = value
            OnPropertyChanged(NameOf(InspectionCategory))
        End Set
    End Property

    Public Property ComponentVariant As String
        Get
            Return _ComponentVariant
        End Get
        Set(value As String)
            _ComponentVariant = value
            OnPropertyChanged(NameOf(ComponentVariant))
        End Set
    End Property

    Public Property InspectionGroup As String
        Get
            Return _InspectionGroup
        End Get
        Set(value As String)
            _InspectionGroup = value
            OnPropertyChanged(NameOf(InspectionGroup))
        End Set
    End Property

    Public Property InspectionOrder As String
        Get
            Return _InspectionOrder
        End Get
        Set(value As String)
            _InspectionOrder = value
            OnPropertyChanged(NameOf(InspectionOrder))
        End Set
    End Property

    Public Property ProductionDevice As String
        Get
            Return _ProductionDevice
        End Get
        Set(value As String)
            _ProductionDevice = value
            OnPropertyChanged(NameOf(ProductionDevice))
        End Set
    End Property

    Public Property ProductionState As String
        Get
            Return _ProductionState
        End Get
        Set(value As String)
            _ProductionState = value
            OnPropertyChanged(NameOf(ProductionState))
        End Set
    End Property

    Public Property HeaderPresent As String
        Get
            Return _HeaderPresent
        End Get
        Set(value As String)
            _HeaderPresent = value
            OnPropertyChanged(NameOf(HeaderPresent))
        End Set
    End Property

    Public Property CSVLinesForExport As ConcurrentQueue(Of String)
        Get
            Return _CSVLinesForExport
        End Get
        Set(value As ConcurrentQueue(Of String))
            _CSVLinesForExport = value
        End Set
    End Property

    Public Property UnsupportedFeatureTypes As List(Of String)
        Get
            Return _UnsupportedFeatureTypes
        End Get
        Set(value As List(Of String))
            _UnsupportedFeatureTypes = value
        End Set
    End Property

    Public Property CommandNotPresentInPPList As ConcurrentBag(Of String)
        Get
            Return _CommandNotPresentInPPList
        End Get
        Set(value As ConcurrentBag(Of String))
            _CommandNotPresentInPPList = value
        End Set
    End Property

    Public Property CommandPresentInPPButOfWrongCommandTypeList As List(Of String)
        Get
            Return _CommandPresentInPPButOfWrongCommandTypeList
        End Get
        Set(value As List(Of String))
            _CommandPresentInPPButOfWrongCommandTypeList = value
        End Set
    End Property

    Public Property ReadMeasPointFromFeatureErrorList As List(Of String)
        Get
            Return _ReadMeasPointFromFeatureErrorList
        End Get
        Set(value As List(Of String))
            _ReadMeasPointFromFeatureErrorList = value
        End Set
    End Property

    Public Shared Property AsynWorker As System.ComponentModel.BackgroundWorker
        Get
            Return _AsynWorker
        End Get
        Set(value As System.ComponentModel.BackgroundWorker)
            _AsynWorker = value
        End Set
    End Property

    Public Property ImportCSVFileFromComment As ClsImportIXVIVANIppCSVFileFromComment
        Get
            Return _ImportCSVFileFromComment
        End Get
        Set(value As ClsImportIXVIVANIppCSVFileFromComment)
            _ImportCSVFileFromComment = value
        End Set
    End Property

    Public Property StatusInspectionFileComment As ENUM_ERROR
        Get
            Return _StatusInspectionFileComment
        End Get
        Set(value As ENUM_ERROR)
            _StatusInspectionFileComment = value
        End Set
    End Property

    Public Property wMRs As ClsPPsWrapper
        Get
            Return _wMRs
        End Get
        Set(value As ClsPPsWrapper)
            _wMRs = value
        End Set
    End Property
#End Region

#Region "Init"
    ''' <summary>
    ''' Sets the instance up for one part program: it loads settings, fills in a missing path,
    ''' validates it, captures the active program of the given application, rebuilds the shared
    ''' column list, stamps the time and records whether the embedded inspection file is present. It
    ''' returns False after a message box for an invalid path or extension, and also when an
    ''' exception is shown.
    ''' </summary>
    Public Function Init(_FullFileName As String, _PCDApplication As PCDLRN.Application, _IsSilentExport As Boolean, Optional _AsynWorker As System.ComponentModel.BackgroundWorker = Nothing) As Boolean
        Dim blnResult As Boolean = False
        Dim SConstFunctionName As String = String.Format("{0} - {1}", ConstClassName, NameOf(Init))
        Try
            AsynWorker = _AsynWorker

            ' The roaming cache directory is created up front because ExportToIXVIVANIppAsync
            ' copies plan files into it.
            If Not DIApplicationDirectory.Exists Then
                DIApplicationDirectory.Create()
            End If

            ' Einstellungen laden; eine defekte Datei wird gelöscht und durch Standardwerte ersetzt
            Dim FISettings As New FileInfo(SettingsFile)
            If FISettings.Exists Then
                Try
                    ' A settings file that cannot be read is deleted and replaced by defaults, and
                    ' it is not rewritten here.
                    Settings = IXVIVANIppSettings.XmlDeserialize(FISettings.FullName)
                Catch ex As Exception
                    FISettings.Delete()
                    Settings = New IXVIVANIppSettings()
                End Try
            Else
                Settings = New IXVIVANIppSettings()
            End If

            If String.IsNullOrEmpty(_FullFileName) Then
                ' An empty argument falls back to the last selected file stored in the settings.
                _FullFileName = Settings.LastSelectedIXVIVANIppExportFile
            End If

            If Not IsValidFilePath(_FullFileName) Then
                Trace.WriteLine($"{SConstFunctionName} : Ungültiger Dateipfad -> '{_FullFileName}'")
                CustomMessageBox.Show($"Der Dateipfad ist ungültig:{Environment.NewLine}{Environment.NewLine}{_FullFileName}", SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If

            ' The extension check ignores case, so plan.csv and PLAN.CSV both pass, while plan.txt
            ' is rejected.
            If Not String.Equals(System.IO.Path.GetExtension(_FullFileName), ".CSV", StringComparison.OrdinalIgnoreCase) Then
                Trace.WriteLine($"{SConstFunctionName} : Ungültige Dateiendung -> '{_FullFileName}'")
                CustomMessageBox.Show($"Ungültige Dateiendung. Es wird eine .CSV-Datei erwartet:{Environment.NewLine}{Environment.NewLine}{_FullFileName}", SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If

            ' FI is set through its field, so no change notification is raised for it, while
            ' FIOutputFileIXVIVANIpp goes through its property and notifies.
            _FI = New FileInfo(_FullFileName)
            _OutputFileFullName = FI.FullName
            FIOutputFileIXVIVANIpp = New FileInfo(_FullFileName)
            ' PP is the application's active part program at this moment. Switching programs later
            ' does not update it.
            _PP = _PCDApplication.ActivePartProgram
            _PCD = _PCDApplication
            IsSilentExport = _IsSilentExport

            Dim ColumnList As New List(Of String)
            For Each sColumn As String In IXVIVANIppExportColumnsFromComment
                ColumnList.Add(sColumn)
            Next
            For Each sColumn As String In IXVIVANIppExportColumnsFromFeature
                ColumnList.Add(sColumn)
            Next
            IXVIVANIppExportColumns = ColumnList.ToArray()

            CultureInfoDe = New System.Globalization.CultureInfo("de")
            CultureInfoEn = New System.Globalization.CultureInfo("en")

            TimeStamp = DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss")

            ' Its result is not used; only StatusInspectionFileComment carries the outcome.
            VerifyAtStartUpThatMRHasMandatroryCommands()

            Trace.WriteLine($"{SConstFunctionName} : {TimeStamp}")
            blnResult = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, SConstFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Accepts only rooted paths without invalid characters and without a colon after the root. For
    ''' example, C:\data\plan.csv passes, plan.csv fails for lacking a root, and C:\data\a:b.csv
    ''' fails for the second colon. GetFullPath then rejects whatever the checks above let through
    ''' by throwing, which the Catch turns into False.
    ''' </summary>
    Private Shared Function IsValidFilePath(_filename As String) As Boolean
        If String.IsNullOrWhiteSpace(_filename) Then
            Return False
        End If
        Try
            Dim invalidChars As Char() = System.IO.Path.GetInvalidPathChars()
            If _filename.IndexOfAny(invalidChars) >= 0 Then
                Return False
            End If

            Dim root As String = System.IO.Path.GetPathRoot(_filename)
            If String.IsNullOrEmpty(root) Then
                Return False
            End If

            ' Ein Doppelpunkt ist nur im Laufwerksteil erlaubt
            If _filename.Substring(root.Length).Contains(":") Then
                Return False
            End If

            System.IO.Path.GetFullPath(_filename)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "INotifyPropertyChanged"
    ''' <summary>
    ''' INotifyPropertyChanged member raises PropertyChanged event to notify listeners of property changes at runtime
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' This method raises the PropertyChanged event
    ''' </summary>
    ''' <param name="propertyName">Name of the changed property</param>
    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

#Region "PerformanceDiagnostics"
    ''' <summary>
    ''' Holds one timing record per feature. Only features that reach the end of
    ''' Process_IXVIVANIppFeature are added; early exits and exceptions leave no record, so the
    ''' counts can be below the number of plan features.
    ''' </summary>
    Private Class PerformanceDiagnostics
        ''' <summary>
        ''' Each time field sums the stopwatch spans of one stage for a single feature, while
        ''' CaseBlockTime and TotalTime are assigned once at the end of Process_IXVIVANIppFeature.
        ''' </summary>
        Public Property HeaderIndexOfTime As TimeSpan
        Public Property CmdsItemTime As TimeSpan
        Public Property GetMeasuredFeatureTime As TimeSpan
        Public Property StringFormatTime As TimeSpan
        Public Property DictionaryAccessTime As TimeSpan
        Public Property ComputeDeltaTime As TimeSpan
        Public Property CaseBlockTime As TimeSpan
        Public Property TotalTime As TimeSpan
        Public Property FeatureType As String
        Public Property FeatureID As String

        ''' <summary>
        ''' ExportToIXVIVANIppAsync replaces this with a fresh bag at the start of each run, so the
        ''' summary covers only the latest export.
        ''' </summary>
        Public Shared AllDiagnostics As New ConcurrentBag(Of PerformanceDiagnostics)()

        ''' <summary>
        ''' Writes nothing when no feature was recorded. Otherwise it averages each stage per
        ''' feature type and then sums every stage over all records.
        ''' </summary>
        Public Shared Sub ReportSummary()
            If AllDiagnostics.Count <> 0 Then
                Trace.WriteLine("=== PERFORMANCE DIAGNOSTICS SUMMARY ===")
                Trace.WriteLine($"Total Features Processed: {AllDiagnostics.Count}")
                Trace.WriteLine("")

                Dim groups = AllDiagnostics.GroupBy(Function(d) d.FeatureType)
                For Each grp In groups
                    Trace.WriteLine($"Feature Type: {grp.Key} (Count: {grp.Count()})")
                    Trace.WriteLine($"  Avg Total Time:              {FmtTs(grp.Average(Function(d) d.TotalTime.TotalMilliseconds))}")
                    Trace.WriteLine($"  Avg HeaderIndexOf Time:      {FmtTs(grp.Average(Function(d) d.HeaderIndexOfTime.TotalMilliseconds))}")
                    Trace.WriteLine($"  Avg CmdsItem Time:           {FmtTs(grp.Average(Function(d) d.CmdsItemTime.TotalMilliseconds))}")
                    Trace.WriteLine($"  Avg GetMeasuredFeature Time: {FmtTs(grp.Average(Function(d) d.GetMeasuredFeatureTime.TotalMilliseconds))}")
                    Trace.WriteLine($"  Avg StringFormat Time:       {FmtTs(grp.Average(Function(d) d.StringFormatTime.TotalMilliseconds))}")
                    Trace.WriteLine($"  Avg DictionaryAccess Time:   {FmtTs(grp.Average(Function(d) d.DictionaryAccessTime.TotalMilliseconds))}")
                    Trace.WriteLine($"  Avg ComputeDelta Time:       {FmtTs(grp.Average(Function(d) d.ComputeDeltaTime.TotalMilliseconds))}")
                    Trace.WriteLine($"  Avg CaseBlock Time:          {FmtTs(grp.Average(Function(d) d.CaseBlockTime.TotalMilliseconds))}")
                    Trace.WriteLine("")
                Next

                Trace.WriteLine("=== OVERALL STATISTICS ===")
                Trace.WriteLine($"Total HeaderIndexOf Time:      {FmtTs(AllDiagnostics.Sum(Function(d) d.HeaderIndexOfTime.TotalMilliseconds))}")
                Trace.WriteLine($"Total CmdsItem Time:           {FmtTs(AllDiagnostics.Sum(Function(d) d.CmdsItemTime.TotalMilliseconds))}")
                Trace.WriteLine($"Total GetMeasuredFeature Time: {FmtTs(AllDiagnostics.Sum(Function(d) d.GetMeasuredFeatureTime.TotalMilliseconds))}")
                Trace.WriteLine($"Total StringFormat Time:       {FmtTs(AllDiagnostics.Sum(Function(d) d.StringFormatTime.TotalMilliseconds))}")
                Trace.WriteLine($"Total DictionaryAccess Time:   {FmtTs(AllDiagnostics.Sum(Function(d) d.DictionaryAccessTime.TotalMilliseconds))}")
                Trace.WriteLine($"Total ComputeDelta Time:       {FmtTs(AllDiagnostics.Sum(Function(d) d.ComputeDeltaTime.TotalMilliseconds))}")
                Trace.WriteLine($"Total CaseBlock Time:          {FmtTs(AllDiagnostics.Sum(Function(d) d.CaseBlockTime.TotalMilliseconds))}")
                Trace.WriteLine($"Total Processing Time:         {FmtTs(AllDiagnostics.Sum(Function(d) d.TotalTime.TotalMilliseconds))}")
                Trace.WriteLine("=======================================")
            End If
        End Sub

        ''' <summary>
        ''' Below one second the value is shown as whole milliseconds right-aligned in six places,
        ''' e.g. 250.4 gives "   250 ms". From one second on it shows minutes and seconds with four
        ''' trailing spaces, e.g. 75300 gives "01:15    ".
        ''' </summary>
        Private Shared Function FmtTs(ms As Double) As String
            Dim Result As String
            Dim ts As TimeSpan = TimeSpan.FromMilliseconds(ms)
            If ts.TotalSeconds < 1 Then
                Result = $"{CInt(ms),6} ms"
            Else
                Result = $"{CInt(System.Math.Floor(ts.TotalMinutes)):D2}:{ts.Seconds:D2}    "
            End If
            Return Result
        End Function
    End Class
#End Region
End Class
