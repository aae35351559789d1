' Exposes the application's debug settings as a dockable tool panel whose properties read and
' write straight through to a shared DebugSettings object and raise change notifications for
' binding. The constructor stores the settings, the log-file writer and two fixed configuration
' flags, sets the panel's content id, title and icon, and then opens the log file if the settings
' ask for it. Category attributes group the properties in a property grid. Failures in the
' constructor and in opening the log file are shown in a warning box instead of being thrown.
Imports System.Windows
Imports Common.BasisKlassen.RelayCommand
Imports Common.WpfCustomControlLib
Imports AvalonDock.Presentation.ViewModel
Imports System.IO
Imports System.Windows.Media.Imaging

Public Class DebugSettingsPresenter
    Inherits ToolViewModel

#Region "Logfile Writing"
    Private LogfileWriter As CSVConverter.Common.ILogfileWriter
#End Region

#Region "New/Const/Finalize"
    Private Const ConstClassName As String = "DebugSettingsPresenter"
    ''' <summary>
    ''' These are assigned only in the constructor and exposed through IsInTestViewConfiguration and
    ''' IsInPerformanceViewConfiguration.
    ''' </summary>
    ReadOnly _IsInTestViewConfiguration As Boolean = False
    ReadOnly _IsInPerformanceViewConfiguration As Boolean = False
    Public Sub New(ByVal _DebugSettings As CSVConverter.Common.DebugSettings,
                   ByVal _LogfileWriter As CSVConverter.Common.ILogfileWriter,
                   _InTestViewConfiguration As Boolean,
                   _InPerformanceViewConfiguration As Boolean)
        Dim Msg As String = $"{ConstClassName} - Sub New()"

        Try

            ' Using the class name as ContentId gives every instance of this panel the same
            ' identifier.
            ContentId = ConstClassName

            DebugSettings = _DebugSettings
            LogfileWriter = _LogfileWriter
            _IsInTestViewConfiguration = _InTestViewConfiguration
            _IsInPerformanceViewConfiguration = _InPerformanceViewConfiguration

            Title = "Debug"
            Dim _ImageSource As BitmapImage = New BitmapImage(New Uri($"pack://application:,,,/CSVToPCDConverter;component/Images/Toolkit_4.png"))
            IconSource = _ImageSource

            ' This must run after DebugSettings and LogfileWriter are assigned, because it
            ' dereferences both.
            OpenLogfileIfRequested()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Msg, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region

#Region "Commands"
    Protected _Command_CloseDocument As RelayCommand

    Public ReadOnly Property Command_CloseDocument As RelayCommand
        Get
            Dim Msg As String = $"{ConstClassName}- {NameOf(Command_CloseDocument)}"
            If _Command_CloseDocument Is Nothing Then
                _Command_CloseDocument = New RelayCommand(Sub()
                                                          End Sub,
                                                          Function() True)
            End If
            Return _Command_CloseDocument
        End Get
    End Property
#End Region

#Region "Properties and Methods"

#Region "DebugSettings"
    ''' <summary>
    ''' It is hidden from the property grid, which shows its values through the wrapper properties
    ''' below instead.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property DebugSettings As CSVConverter.Common.DebugSettings

#Region "User Interface"
    ''' <summary>
    ''' Shadows hides any inherited member of this name, so subscribers see this event only through
    ''' a DebugSettingsPresenter reference.
    ''' </summary>
    Public Shadows Event ShowDebugControlPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
    Public Event PropertiesChangedEvent(ByVal sender As Object)
    <System.ComponentModel.Category("User Interface")>
    Public Property ShowDebugControls As Boolean
        Get
#If DEBUG Then
            ' In a non-DEBUG build this line is compiled out and the getter always returns False,
            ' although the setter still stores the value.
            Return DebugSettings.ShowDebugControls
#End If
            Return False
        End Get
        Set(value As Boolean)
            DebugSettings.ShowDebugControls = value

            ' Notifications go out in this order: PropertiesChangedEvent, then
            ' ShowDebugControlPropertyChanged, then the standard PropertyChanged.
            RaiseEvent PropertiesChangedEvent(Me)
            RaiseEvent ShowDebugControlPropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(CStr(ShowDebugControls)))

            OnPropertyChanged("ShowDebugControls")
        End Set
    End Property
#End Region ' User Interface


#Region "Application"
    <System.ComponentModel.Category("Application")>
    Public ReadOnly Property IsInTestViewConfiguration As Boolean
        Get
            Return _IsInTestViewConfiguration
        End Get
    End Property

    <System.ComponentModel.Category("Application")>
    Public ReadOnly Property IsInPerformanceViewConfiguration As Boolean
        Get
            Return _IsInPerformanceViewConfiguration
        End Get
    End Property

#Region "Performance Settings"
    <System.ComponentModel.Category("Performance Settings")>
    <System.ComponentModel.DisplayName("Number of Commands")>
    Public Property MaxNumberOfCommands As Integer
        Get
            ' The value is stored only in DebugSettings, and no range check is made here.
            Return DebugSettings.MaxNumberOfCommands
        End Get
        Set
            DebugSettings.MaxNumberOfCommands = Value
            OnPropertyChanged("MaxNumberOfCommands")
        End Set
    End Property
#End Region ' Performance Settings

    <System.ComponentModel.Category("Application")>
    Public ReadOnly Property IsInDebugConfiguration As Boolean
        Get
#If DEBUG Then
            ' This is decided at compile time: True in DEBUG builds and False otherwise.
            Return True
#End If
            Return False
        End Get
    End Property
#End Region ' Application

#Region "Log File"
    <System.ComponentModel.Category("Log File")>
    Public Property OpenLogfile As Boolean
        Get
            Return DebugSettings.OpenLogfile
        End Get
        Set
            DebugSettings.OpenLogfile = Value
            ' Only setting True acts at once; setting False just updates the flag and leaves an
            ' open log file alone.
            If Value Then
                OpenLogfileIfRequested()
            End If
            OnPropertyChanged("OpenLogfile")
        End Set
    End Property
    Private Sub OpenLogfileIfRequested()
        Dim Msg As String = $"{ConstClassName} - {NameOf(OpenLogfileIfRequested)}"
        Try
            ' The flag is read again from DebugSettings, so calling this while the flag is False
            ' does nothing.
            If DebugSettings.OpenLogfile Then LogfileWriter.OpenLogfile()
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Msg, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region ' Log File

#End Region

#End Region

End Class
