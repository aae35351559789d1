Imports System.Windows
Imports System.Windows.Controls
Imports Common.BasisKlassen.RelayCommand
Imports AvalonDock.Presentation.ViewModel
Imports System.Windows.Media.Imaging

''' <summary>
''' Docked tool panel that shows data-grid options in a property grid.
''' </summary>
Public Class DatagridSettingsView
    Inherits ToolViewModel

#Region "New/Const/Finalize"
    ''' <summary>
    ''' Serves both as the caption prefix for error messages and as the dock ContentId, so renaming
    ''' it changes the panel's identity in the layout.
    ''' </summary>
    Private Const ConstClassName As String = "DatagridSettingsView"

    Public Sub New(ByVal _DatagridSettings As CSVConverter.Common.DatagridSettings)
        ' Built before the Try so that the Catch can use it as the message-box caption.
        Dim Msg As String = $"{ConstClassName} - Sub New()"

        Try

            ' The ContentId identifies this panel in the dock layout, so it must stay unique
            ' and stable.
            ContentId = ConstClassName

            ' The properties below read and write whatever object is assigned here, so edits made
            ' in the property grid go straight into it.
            DatagridSettings = _DatagridSettings

            Title = "Datagrid"
            ' The pack URI loads the icon from the resources of the CSVToPCDConverter assembly; if
            ' this throws, the Catch runs with ContentId, settings and Title already set and
            ' IconSource left unset.
            Dim _ImageSource As BitmapImage = New BitmapImage(New Uri($"pack://application:,,,/CSVToPCDConverter;component/Images/config-datagrid.png"))
            IconSource = _ImageSource

        Catch ex As Exception
            ' Errors are shown as a warning and not rethrown, so the panel is still created.
            Global.Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, Msg, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region


#Region "Commands"
    Protected _Command_CloseDocument As RelayCommand

    Public ReadOnly Property Command_CloseDocument As RelayCommand
        Get
            Dim Msg As String = $"{ConstClassName}- {NameOf(Command_CloseDocument)}"
            ' The command is made on first read and reused after that.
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

#Region "Show IOControl"
    ''' <summary>
    ''' Hidden from the property grid. Every property below reads and writes through it, so it
    ''' must not be Nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property DatagridSettings As CSVConverter.Common.DatagridSettings

#End Region

#Region "Datagrid"

    ''' <summary>
    ''' The Category attribute places this property under that heading in the property grid, while
    ''' the value itself lives in DatagridSettings.
    ''' </summary>
    <System.ComponentModel.Category("VirtualizingStackPanel")>
    Public Property VirtualizationMode As VirtualizationMode
        Get
            Return DatagridSettings.VirtualizingStackPanel_VirtualizationMode
        End Get
        Set
            DatagridSettings.VirtualizingStackPanel_VirtualizationMode = Value
            ' The name passed must match the property name exactly, or bound views will not
            ' refresh.
            OnPropertyChanged("VirtualizationMode")
        End Set
    End Property
    Dim test As VirtualizationMode = VirtualizationMode.Recycling

    ''' <summary>
    ''' Uses the same pass-through as VirtualizationMode: the getter reads and the setter writes the
    ''' matching DatagridSettings member, then notifies with its own name.
    ''' </summary>
    <System.ComponentModel.Category("ScrollViewer")>
    Public Property IsDeferredScrollingEnabled As Boolean
        Get
            Return DatagridSettings.ScrollViewer_IsDeferredScrollingEnabled
        End Get
        Set
            DatagridSettings.ScrollViewer_IsDeferredScrollingEnabled = Value
            OnPropertyChanged("IsDeferredScrollingEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Shares the ScrollViewer heading with IsDeferredScrollingEnabled in the property grid.
    ''' </summary>
    <System.ComponentModel.Category("ScrollViewer")>
    Public Property CanContentScroll As Boolean
        Get
            Return DatagridSettings.ScrollViewer_CanContentScroll
        End Get
        Set
            DatagridSettings.ScrollViewer_CanContentScroll = Value
            OnPropertyChanged("CanContentScroll")
        End Set
    End Property

#End Region ' Datagrid

#End Region

End Class
