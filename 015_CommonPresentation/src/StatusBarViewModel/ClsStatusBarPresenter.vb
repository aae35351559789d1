' Holds the bindable state of an application status bar: an activity text, timer and progress
' texts, two progress bar presenters, visibility flags for four items and a slider, and a zoom
' factor. Callers push updates through UpdateHauptaktivität, UpdateProgressBarOne and
' UpdateProgressBarTwo. The view binds to the properties and to two commands. A running operation
' hands its CancellationTokenSource to the presenter; Command_Abbruch cancels it and resets the
' progress display, and CanCancelOperation tracks whether cancelling is still possible. The slider
' value, changed directly or by Ctrl plus mouse wheel, drives a ScaleTransform and, when it is
' defined, the application-wide AppScaleTransform resource.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Common.BasisKlassen
Imports Common.BasisKlassen.CancelDiag
Imports Common.Helper.nRelayCommand
Imports Common.PCDConnect.ViewModel

Namespace StatusBarViewModel

    Public Class ClsStatusBarPresenter
        Implements INotifyPropertyChanged

        Private Const ConstClassName As String = "ClsStatusBarPresenter"

        ''' <summary>
        ''' Any exception from setup is shown in a warning box instead of propagating, so the
        ''' instance is still created.
        ''' </summary>
        Public Sub New()
            Const ConstMethodName As String = "Sub New()"
            Dim ProcedureName As String = $"{NameOf(StatusBarViewModel)}- {ConstMethodName}"
            Try
                InitializeView()
            Catch ex As Exception
                MessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' The connection presenter is stored before InitializeView runs. Its PropertyChanged is
        ''' raised while no handler can yet be attached, so bindings pick it up only when they first
        ''' read it.
        ''' </summary>
        Public Sub New(_PCDConnectPresenter As ViewModel_PCDConnect)
            Const ConstMethodName As String = "Sub New(1)"
            Dim ProcedureName As String = $"{NameOf(StatusBarViewModel)}- {ConstMethodName}"
            Try
                Me.PCDConnectPresenter = _PCDConnectPresenter

                InitializeView()
            Catch ex As Exception
                MessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _PCDConnectPresenter As ViewModel_PCDConnect
        Public Property PCDConnectPresenter As ViewModel_PCDConnect
            Get
                Return _PCDConnectPresenter
            End Get
            Set
                _PCDConnectPresenter = Value
                OnPropertyChanged("PCDConnectPresenter")
            End Set
        End Property

        ''' <summary>
        ''' Decided at compile time: True only in builds that define the DEBUG constant.
        ''' </summary>
        Public Shared ReadOnly Property IsInDebugConfiguration() As Boolean
            Get
#If DEBUG Then
                Return True
#Else
                Return False
#End If
            End Get
        End Property

        ''' <summary>
        ''' Each text and progress bar presenter field starts with its own instance, so bindings to
        ''' their sub-properties work before anything is assigned.
        ''' </summary>
        Protected _Hauptaktivität As ViewModel_TextBox = New ViewModel_TextBox
        Public Property Hauptaktivität As ViewModel_TextBox
            Get
                Return _Hauptaktivität
            End Get
            Set
                _Hauptaktivität = Value
                OnPropertyChanged("Hauptaktivität")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Timer As ViewModel_TextBox = New ViewModel_TextBox
        Public Property Timer As ViewModel_TextBox
            Get
                Return _Timer
            End Get
            Set
                _Timer = Value
                OnPropertyChanged("Timer")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Progress As ViewModel_TextBox = New ViewModel_TextBox
        Public Property Progress As ViewModel_TextBox
            Get
                Return _Progress
            End Get
            Set
                _Progress = Value
                OnPropertyChanged("Progress")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ProgressBar As ClsProgressBarPresenter = New ClsProgressBarPresenter
        Public Property ProgressBar As ClsProgressBarPresenter
            Get
                Return _ProgressBar
            End Get
            Set
                _ProgressBar = Value
                OnPropertyChanged("ProgressBar")
            End Set
        End Property

        ' CancellationTokenSource - alias for CancellationTokenSource (duplicate name for compatibility)
        Private _Cts As CancellationTokenSource
        ''' <summary>
        ''' Cts and CancellationTokenSource share one value: the getter reads
        ''' _CancellationTokenSource, and the setter goes through CancellationTokenSource, which
        ''' updates both backing fields and raises change events for both names.
        ''' </summary>
        Public Property Cts As CancellationTokenSource
            Get
                Return _CancellationTokenSource
            End Get
            Set(value As CancellationTokenSource)
                CancellationTokenSource = value
            End Set
        End Property

        Private _CancellationTokenSource As CancellationTokenSource
        Public Property CancellationTokenSource As CancellationTokenSource
            Get
                Return _CancellationTokenSource
            End Get
            Set(value As CancellationTokenSource)
                ' Both backing fields are written only here, so the two property names see the
                ' same source.
                _CancellationTokenSource = value
                _Cts = value
                OnPropertyChanged("CancellationTokenSource")
                ' Bindings to Cts are only refreshed here, when a new source is assigned.
                ' The cancel command also refreshes CanCancelOperation after Cancel().
                OnPropertyChanged("Cts")
                ' CanCancelOperation has no setter of its own, so replacing the source is one of
                ' the points where its binding must be told to re-read it.
                OnPropertyChanged("CanCancelOperation")
            End Set
        End Property

        ''' <summary>
        ''' Checks if the current operation in StatusBar can be cancelled. Command_Abbruch should be activated, when an operation is running.
        ''' </summary>
        Public ReadOnly Property CanCancelOperation As Boolean
            Get
                ' True only while a source is present and not yet cancelled; assigning Nothing or
                ' cancelling makes it False. Command_Abbruch_CanExecute repeats the same test.
                Return _CancellationTokenSource IsNot Nothing AndAlso Not _CancellationTokenSource.IsCancellationRequested
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ProgressBarTwo As ClsProgressBarPresenter = New ClsProgressBarPresenter
        Public Property ProgressBarTwo As ClsProgressBarPresenter
            Get
                Return _ProgressBarTwo
            End Get
            Set
                _ProgressBarTwo = Value
                OnPropertyChanged("ProgressBarTwo")
            End Set
        End Property

        <Browsable(False)> Protected _TooltipPCDConnect As String
        Public Property TooltipPCDConnect As String
            Get
                Return _TooltipPCDConnect
            End Get
            Set
                _TooltipPCDConnect = Value
                OnPropertyChanged("TooltipPCDConnect")
            End Set
        End Property

        <Browsable(False)> Protected _TooltipPPConnect As String
        Public Property TooltipPPConnect As String
            Get
                Return _TooltipPPConnect
            End Get
            Set
                _TooltipPPConnect = Value
                OnPropertyChanged("TooltipPPConnect")
            End Set
        End Property

        Private _StatusBarItem0Visibility As Visibility = Visibility.Visible

        Public Property StatusBarItem0Visibility As Visibility
            Get
                Return _StatusBarItem0Visibility
            End Get
            Set
                _StatusBarItem0Visibility = Value
                OnPropertyChanged("StatusBarItem0Visibility")
            End Set
        End Property

        Private _StatusBarItem1Visibility As Visibility = Visibility.Visible
        Public Property StatusBarItem1Visibility As Visibility
            Get
                Return _StatusBarItem1Visibility
            End Get
            Set
                _StatusBarItem1Visibility = Value
                OnPropertyChanged("StatusBarItem1Visibility")
            End Set
        End Property

        Private _StatusBarItem2Visibility As Visibility = Visibility.Visible
        Public Property StatusBarItem2Visibility As Visibility
            Get
                Return _StatusBarItem2Visibility
            End Get
            Set
                _StatusBarItem2Visibility = Value
                OnPropertyChanged("StatusBarItem2Visibility")
            End Set
        End Property

        Private _StatusBarItem3Visibility As Visibility = Visibility.Visible
        Public Property StatusBarItem3Visibility As Visibility
            Get
                Return _StatusBarItem3Visibility
            End Get
            Set
                _StatusBarItem3Visibility = Value
                OnPropertyChanged("StatusBarItem3Visibility")
            End Set
        End Property

        Private _SliderVisibility As Visibility = Visibility.Visible
        Public Property SliderVisibility As Visibility
            Get
                Return _SliderVisibility
            End Get
            Set
                _SliderVisibility = Value
                OnPropertyChanged("SliderVisibility")
            End Set
        End Property

        ''' <summary>
        ''' Zoom in percent; 100 means unscaled and matches the identity ScaleTransform created
        ''' below.
        ''' </summary>
        Protected _SliderValue As Double = 100
        Public Property SliderValue() As Double
            Get
                Return _SliderValue
            End Get
            Set
                ' Values outside 75 to 200 inclusive are dropped without any change event.
                ' Example: 125 sets both scale factors to 1.25, while 210 leaves the value and the
                ' scale untouched.
                If (Value >= 75 AndAlso Value <= 200) Then
                    _SliderValue = Value
                    ' The shared ScaleTransform instance is changed in place, so elements already
                    ' bound to it follow without getting a new object.
                    ScaleTransform.ScaleX = Value / 100
                    ScaleTransform.ScaleY = Value / 100
                    ' Update global AppScaleTransform resource so MainWindow and dialogs scale consistently
                    If TypeOf Application.Current.TryFindResource("AppScaleTransform") Is ScaleTransform Then
                        ' A new instance is stored rather than the existing resource being
                        ' mutated. This replaces the dictionary entry, so DynamicResource
                        ' references update. Nothing is stored if the resource is missing or of
                        ' another type.
                        Application.Current.Resources("AppScaleTransform") = New ScaleTransform(ScaleTransform.ScaleX, ScaleTransform.ScaleY)
                    End If
                    OnPropertyChanged("SliderValue")
                    ' ScaleTransform is raised as well, although the object is the same, so
                    ' bindings re-read its factors.
                    OnPropertyChanged("ScaleTransform")
                End If
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ScaleTransform As ScaleTransform = New ScaleTransform
        Public Property ScaleTransform As ScaleTransform
            Get
                Return _ScaleTransform
            End Get
            Set
                _ScaleTransform = Value
                OnPropertyChanged("ScaleTransform")
            End Set
        End Property

        ''' <summary>
        ''' Registers this instance under AppStatusBar only when that key can already be found.
        ''' Because the assignment goes to Application.Resources, it replaces or shadows the earlier
        ''' value. With no running application or no such key, nothing is registered. The fields are
        ''' then reset to their idle state.
        ''' </summary>
        Private Sub InitializeView()
            Const ConstMethodName As String = "InitializeView"
            Dim ProcedureName As String = $"{ConstClassName}- {ConstMethodName}"
            Try
                If Application.Current Is Nothing OrElse Application.Current.TryFindResource("AppStatusBar") Is Nothing Then
                Else
                    Application.Current.Resources("AppStatusBar") = Me
                End If
                Hauptaktivität.Visibility = Visibility.Visible
                ' The texts start as Nothing, so setting String.Empty here raises a change for
                ' each.
                Timer.Text = String.Empty
                Progress.Text = String.Empty
                ' UpdateProgressBarOne never changes the first bar's visibility, so showing that
                ' bar is left to other code.
                ProgressBar.Visibility = Visibility.Collapsed
                ProgressBarTwo.Visibility = Visibility.Collapsed
            Catch ex As Exception
                MessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Sub UpdateProgressBarOne(StatusBarInfo As ClsStatusBarInfo)
            Const ConstMethodName As String = "UpdateProgressBarOne"
            Dim ProcedureName As String = $"{ConstClassName}- {ConstMethodName}"
            Try
                ' Info addressed to another bar is ignored.
                If (StatusBarInfo.ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.One) Then
                    ProgressBar.Value = CStr(StatusBarInfo.Value)
                    ' A Nothing text keeps the previous progress text, while an empty string
                    ' clears it. A Nothing argument ends in the catch block with a warning box.
                    If (StatusBarInfo.ProgressbarOne.Text IsNot Nothing) Then
                        Progress.Text = StatusBarInfo.ProgressbarOne.Text
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' The parameter shadows the ProgressBarTwo property, hence the Me. qualifier on every
        ''' target. All four fields are copied unconditionally, including visibility and a Nothing
        ''' text, so the caller fully decides what the second bar shows.
        ''' </summary>
        Public Sub UpdateProgressBarTwo(ProgressBarTwo As ClsProgressbar)
            Const ConstMethodName As String = "UpdateProgressBarTwo"
            Dim ProcedureName As String = $"{ConstClassName}- {ConstMethodName}"
            Try
                Me.ProgressBarTwo.Visibility = ProgressBarTwo.Visibility
                Me.ProgressBarTwo.Maximum = ProgressBarTwo.Maximum
                Me.ProgressBarTwo.Value = CStr(ProgressBarTwo.Value)
                Me.ProgressBarTwo.Text = ProgressBarTwo.Text
            Catch ex As Exception
                MessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Sub UpdateHauptaktivität(StatusBarInfo As ClsStatusBarInfo)
            Const ConstMethodName As String = "UpdateHauptaktivität"
            Dim ProcedureName As String = $"{ConstClassName}- {ConstMethodName}"
            Try
                ' Only a non-Nothing activity text is applied; an empty string does clear the
                ' field.
                If (StatusBarInfo.Hauptaktivität IsNot Nothing) Then
                    Hauptaktivität.Text = StatusBarInfo.Hauptaktivität
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _Command_Abbruch As Helper.nRelayCommand.RelayCommand
        ''' <summary>
        ''' Command to cancel any running operation in StatusBar. Will set CancellationTokenSource to cancelled state.
        ''' =========XAML:============
        ''' Command="{Binding StatusBarPresenter.Command_Abbruch}"
        ''' CommandParameter="MyCancelToken"
        ''' </summary>
        Public ReadOnly Property Command_Abbruch() As Helper.nRelayCommand.RelayCommand
            Get
                ' Created on first read and then reused, so every binding shares one command whose
                ' enabled state comes from Command_Abbruch_CanExecute.
                If _Command_Abbruch Is Nothing Then
                    _Command_Abbruch = New Helper.nRelayCommand.RelayCommand(AddressOf Command_Abbruch_Executed, AddressOf Command_Abbruch_CanExecute)
                End If
                Return _Command_Abbruch
            End Get
        End Property

        Private _Command_MouseWheelZoom As RelayCommand(Of MouseWheelEventArgs)
        Public ReadOnly Property Command_MouseWheelZoom() As RelayCommand(Of MouseWheelEventArgs)
            Get
                ' Created once; its CanExecute always returns True, so the command is never
                ' disabled.
                If (_Command_MouseWheelZoom Is Nothing) Then
                    _Command_MouseWheelZoom = New RelayCommand(Of MouseWheelEventArgs)(
                    Sub(e As MouseWheelEventArgs)
                        Const ConstMethodName As String = "Command_MouseWheelZoom"
                        Dim ProcedureName As String = $"{ConstClassName} - {ConstMethodName}"

                        Try
                            ' Zoom reacts only when Ctrl is the sole modifier. With Ctrl+Shift or
                            ' no modifier, the event stays unhandled and normal scrolling goes on.
                            If (e Is Nothing) Then Return

                            ' Check if Ctrl key is pressed
                            If (Keyboard.Modifiers <> ModifierKeys.Control) Then Return

                            ' Each wheel event moves the zoom by 5 points, and a Delta of 0 counts
                            ' as zooming out. Steps past the range are rejected by SliderValue:
                            ' for example, 200 + 5 leaves the value at 200.
                            If (e.Delta > 0) Then
                                SliderValue += 5
                            Else
                                SliderValue -= 5
                            End If

                            ' Marked handled even when SliderValue rejected the step, so
                            ' Ctrl+wheel at the zoom limits does not scroll the content instead.
                            e.Handled = True

                        Catch ex As Exception
                            MessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
                        End Try
                    End Sub,
                    Function() True)
                End If
                Return _Command_MouseWheelZoom
            End Get
        End Property

        ''' <summary>
        ''' The parameter is not used. Cancel() only signals the token, and the running operation
        ''' must observe it. CanCancelOperation is raised by hand because IsCancellationRequested
        ''' changes without any notification. The source stays assigned, so CanExecute stays False
        ''' until a new source is set.
        ''' </summary>
        Private Sub Command_Abbruch_Executed(parameter As Object)
            Try
                ClsCancelDiagnostics.Start($"StatusBar Abbruch")

                CancellationTokenSource?.Cancel()
                OnPropertyChanged("CanCancelOperation")
                ClsCancelDiagnostics.Mark($"CancellationTokenSource.Cancel() returned")
                ' The activity text then comes from the Activity_DerVorgangWurdeBeendet resource,
                ' or from the fixed fallback when that resource is missing or not a string.
                Trace.WriteLine("User requested cancellation via StatusBar")

                ' Update UI to show cancellation
                Hauptaktivität.Text = If(TryCast(Application.Current?.TryFindResource("Activity_DerVorgangWurdeBeendet"), String), "Vorgang wurde abgebrochen")
                ' The progress text and both bars are cleared, returning the bar to the idle look
                ' set by InitializeView.
                Progress.Text = String.Empty
                ProgressBar.Visibility = Visibility.Collapsed
                ProgressBarTwo.Visibility = Visibility.Collapsed

            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(Command_Abbruch), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Mirrors CanCancelOperation, so the command and any binding to that property agree.
        ''' </summary>
        Private Function Command_Abbruch_CanExecute() As Boolean
            ' Dependency function: Command is enabled when CancellationTokenSource is not null and not cancelled
            Return CancellationTokenSource IsNot Nothing AndAlso Not CancellationTokenSource.IsCancellationRequested
        End Function

#Region "Implement INotifyPropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Property names are passed as literals throughout the class, so a renamed property needs
        ''' its string updated too, or its bindings stop refreshing.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Pairs a text with a visibility for one status bar field; both setters skip the event when
    ''' the value is unchanged.
    ''' </summary>
    Public Class ViewModel_TextBox
        Implements INotifyPropertyChanged

        Public Sub New()
            Const ConstMethodName As String = "ViewModel_TextBox - Sub New()"
            Try
                _Visibility = Visibility.Visible
            Catch ex As Exception
                MessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Text As String
        Property Text() As String
            Get
                Return _Text
            End Get
            Set
                ' String.Equals treats two Nothing values as equal but Nothing and an empty string
                ' as different, so switching between those two still raises Text.
                If String.Equals(_Text, Value) Then Return
                _Text = Value
                OnPropertyChanged("Text")
            End Set
        End Property

        ''' <summary>
        ''' Nothing gives the enum's default, Visible; the constructor also sets Visible explicitly.
        ''' </summary>
        Protected _Visibility As Visibility = Nothing
        Property Visibility() As Visibility
            Get
                Return _Visibility
            End Get
            Set
                If _Visibility = Value Then Return
                _Visibility = Value
                OnPropertyChanged("Visibility")
            End Set
        End Property

#Region "Implement INotifyPropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

    End Class

End Namespace
