' Backs the main window with bindable state. The constructor builds the settings view model and
' the window title. It then creates a ViewModel_PCDConnect, calls its instance lookup, and starts
' its PCD and PP timers using second counts read from the settings. A status bar presenter is
' built on that same connector and published as the AppStatusBar application resource. Private
' tick handlers send ConnectToPCDMessage and ConnectToPPMessage through WeakReferenceMessenger,
' copy the connector's tooltips into bindable properties, and keep the PCDLRN application events
' object attached. All setters here raise this class's own PropertyChanged event.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.WpfCustomControlLib
Imports Common.Presentation.StatusBarViewModel
Imports Common.PCDConnect.ViewModel
Namespace ViewModel
Public Class ViewModel_MainWindow
    Inherits ViewModelBase
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Starts True so that the first tick finding a PCD object forces IsPCDVisible to True once.
    ''' Every tick after that copies the application's actual Visible state instead.
    ''' </summary>
    Private IsFirstPCDConnectAfterStart As Boolean = True

    ''' <summary>
    ''' Declared WithEvents, so assigning a new events object moves the OnOpenPartProgram handler
    ''' onto it, and assigning Nothing detaches it. The PCD tick handler reassigns this field on
    ''' every tick.
    ''' </summary>
    Friend WithEvents i_EventsPCD As PCDLRN.ApplicationObjectEvents
    ''' <summary>
    ''' Filled only by the private Start_DispatcherTimer_* methods. The constructor starts the
    ''' timers owned by VM_PCDConnect instead.
    ''' </summary>
    Public Property DispatcherTimer_PCD As System.Windows.Threading.DispatcherTimer
    Public Property DispatcherTimer_PP As System.Windows.Threading.DispatcherTimer
    Public Property VM_PCDConnect As ViewModel_PCDConnect
    Public Property VM_Settings As ViewModel_Settings
    Public Property ForegroundBrush As System.Windows.Media.Brush = System.Windows.Media.Brushes.White
    Public Property BackgroundBrush As System.Windows.Media.Brush = System.Windows.Media.Brushes.Magenta
    Protected _MinWidth As Double = 0
    Public Property MinWidth() As Double
        Get
            Return _MinWidth
        End Get
        Set(ByVal value As Double)
            _MinWidth = value
            OnPropertyChanged("MinWidth")
        End Set
    End Property

    Protected _Window As System.Windows.Window
    Public Property Window() As System.Windows.Window
        Get
            Return _Window
        End Get
        Set(ByVal value As System.Windows.Window)
            _Window = value
            OnPropertyChanged("Window")
        End Set
    End Property

    Protected _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
            OnPropertyChanged("Title")
        End Set
    End Property

    Protected _VM_StatusBar As ClsStatusBarPresenter
    Public Property VM_StatusBar() As ClsStatusBarPresenter
        Get
            Return _VM_StatusBar
        End Get
        Set(ByVal value As ClsStatusBarPresenter)
            _VM_StatusBar = value
            OnPropertyChanged("VM_StatusBar")
        End Set
    End Property

    <Browsable(False)>
    Protected _TooltipPCDConnect As String
    Public Property TooltipPCDConnect() As String
        Get
            Return _TooltipPCDConnect
        End Get
        Set(ByVal value As String)
            _TooltipPCDConnect = value
            OnPropertyChanged("TooltipPCDConnect")
        End Set
    End Property

    <Browsable(False)>
    Protected _TooltipPPConnect As String
    Public Property TooltipPPConnect() As String
        Get
            Return _TooltipPPConnect
        End Get
        Set(ByVal value As String)
            _TooltipPPConnect = value
            OnPropertyChanged("TooltipPPConnect")
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides the inherited member of the same name. The setters in this class raise this
    ''' event, and it is the one bound to INotifyPropertyChanged.PropertyChanged.
    ''' </summary>
    Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the shadowing event above rather than any inherited one. Handlers must therefore be
    ''' attached through this class or the interface to see these changes.
    ''' </summary>
    Protected Overridable Shadows Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#Region "CTor"
    ''' <summary>
    ''' The order matters. VM_Settings must exist before the timers read their intervals from it,
    ''' and the status bar presenter needs the finished connector. If any step throws, a warning box
    ''' is shown and every later field stays Nothing.
    ''' </summary>
    Public Sub New()
        Try
            VM_Settings = New ViewModel_Settings

            ' Writes the backing field directly, so no PropertyChanged is raised while the object
            ' is still being built.
            Me._Title = Get_WindowTitle()

            VM_PCDConnect = New ViewModel_PCDConnect
            VM_PCDConnect.IsUpdateTooltipFromInside = False
            ' Called directly with Nothing for both arguments, in the sender/args shape of an
            ' event handler, so the first lookup happens during construction.
            VM_PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing)
            ' The TimeSpan arguments are days, hours, minutes and seconds, so the setting counts
            ' whole seconds. For example, IntervalTimer_PCD = 2 gives a two-second interval.
            VM_PCDConnect.Start_DispatcherTimer_PCD(New TimeSpan(0, 0, 0, VM_Settings.IntervalTimer_PCD))
            VM_PCDConnect.Start_DispatcherTimer_PP(New TimeSpan(0, 0, 0, VM_Settings.IntervalTimer_PP))

            Me._VM_StatusBar = New Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter(VM_PCDConnect)
            ' Application.Current is Nothing when no WPF Application object exists. In that case
            ' the presenter is kept only in _VM_StatusBar and is never published as a resource.
            If Application.Current IsNot Nothing Then
                Application.Current.Resources("AppStatusBar") = Me._VM_StatusBar
            End If

            Trace.WriteLine(Me.Title)

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_MainWindow - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the title in three steps: a fallback text, then the Title_MainWindow resource plus
    ''' Major.Minor.Build, then a bitness suffix. For example, version 1.4.7 in a 64-bit process
    ''' gives "&lt;Title_MainWindow&gt; 1.4.7 64".
    ''' </summary>
    Public Function Get_WindowTitle(Optional IsApplicationReady As Boolean = False) As String
        Dim WindowTitle As String = String.Empty

        Try
            Dim tmp As String = String.Empty

            tmp = "NORDEVIKIpp Export"
            ' The fallback text is kept only when My.Application is Nothing. Otherwise the
            ' resource title and version replace it.
            If Not My.Application Is Nothing Then
                With My.Application.Info.Version
                    tmp = My.Resources.ResourceManager.GetString("Title_MainWindow") & " " & .Major.ToString & "." & .Minor.ToString & "." & .Build.ToString
                End With
            End If
            ' Appends " 64" for a 64-bit process and " 86" for any other.
            If System.Environment.Is64BitProcess Then
                tmp &= " 64"
            Else
                tmp &= " 86"
            End If

            WindowTitle = tmp


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_MainWindow - Get_WindowTitle()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        ' WindowTitle is assigned only after the whole title is built. An exception above
        ' therefore returns String.Empty.
        Return WindowTitle
    End Function
#End Region

    Private Sub i_EventsPCD_OnOpenPartProgram(ByVal PartProg As PCDLRN.PartProgram) Handles i_EventsPCD.OnOpenPartProgram
        Try
            Trace.WriteLine("")
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_AvalonWorkspace - i_EventsPCD_OnOpenPartProgram()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub Start_DispatcherTimer_PCD()
        DispatcherTimer_PCD = New System.Windows.Threading.DispatcherTimer
        DispatcherTimer_PCD.Interval = New System.TimeSpan(0, 0, 0, VM_Settings.IntervalTimer_PCD)
        AddHandler DispatcherTimer_PCD.Tick, AddressOf DispatcherTimer_PCD_Tick
    End Sub
    ''' <summary>
    ''' WeakReferenceMessenger.Send runs recipients synchronously. The message goes out first, so
    ''' anything recipients change on the connector is already in place when PCD is checked below.
    ''' </summary>
    Private Sub DispatcherTimer_PCD_Tick(sender As Object, e As EventArgs)
        Try
            Dim ConnectMsg As New Messages.ConnectToPCDMessage(VM_PCDConnect)
            WeakReferenceMessenger.Default.Send(ConnectMsg)
            If Not VM_PCDConnect.PCD Is Nothing Then
                If IsFirstPCDConnectAfterStart Then
                    VM_PCDConnect.IsPCDVisible = True
                    IsFirstPCDConnectAfterStart = False
                End If
                TooltipPCDConnect = VM_PCDConnect.TooltipPCDConnect
                ' Reassigned on every tick, which rebinds the WithEvents handler to the current
                ' application's events object.
                Me.i_EventsPCD = VM_PCDConnect.PCD.ApplicationEvents
                VM_PCDConnect.IsPCDVisible = VM_PCDConnect.PCD.Visible
            Else
                ' With no PCD object, the connector is marked inaccessible and the event source is
                ' dropped so that no part-program events arrive.
                VM_PCDConnect.IsPCDAccessible = False
                Me.i_EventsPCD = Nothing
            End If

            ' Makes WPF re-run CanExecute on its commands so that buttons follow the connection
            ' state just updated.
            CommandManager.InvalidateRequerySuggested()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Start_DispatcherTimer_PP()
        DispatcherTimer_PP = New System.Windows.Threading.DispatcherTimer
        DispatcherTimer_PP.Interval = New System.TimeSpan(0, 0, 0, VM_Settings.IntervalTimer_PCD)
        AddHandler DispatcherTimer_PP.Tick, AddressOf DispatcherTimer_PP_Tick
    End Sub
    ''' <summary>
    ''' Sends the PP message before copying the tooltip, so the tooltip reflects whatever recipients
    ''' set during the synchronous Send.
    ''' </summary>
    Private Sub DispatcherTimer_PP_Tick(sender As Object, e As EventArgs)
        Try

            Dim ConnectMsg As New Messages.ConnectToPPMessage(VM_PCDConnect)
            WeakReferenceMessenger.Default.Send(ConnectMsg)
            TooltipPPConnect = VM_PCDConnect.TooltipPPConnect

            CommandManager.InvalidateRequerySuggested()
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
