' Bridges messages sent through the toolkit messenger to WPF window actions. This lets view models
' open or close the progress window, show message boxes, hide or close the main window, raise its
' minimum width, switch cursors, change language and start connections, all without holding window
' references. Every handler is registered once in the constructor, with this instance as
' recipient. Each handler finds its target window by searching Application.Current.Windows by
' type, and does nothing when that window is not open. Results go back through the message object,
' and most handlers catch exceptions and show them in a warning box captioned with the class name
' and message type.
Imports System.Globalization
Imports System.Threading
Imports System.Windows
Imports Common.PCDConnect
Imports Common.WpfCustomControlLib
Imports Common.PCDConnect.ViewModel
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports ExportToIXVIVANIpp.Presentation.Messages

''' <summary>
''' The base class supplies the Messenger used below. With the parameterless base constructor that
''' is the shared weak-reference messenger, so these registrations do not keep the listener alive on
''' their own.
''' </summary>
Public Class ClsMessageListener
    Inherits ObservableRecipient



    ''' <summary>
    ''' Prefix for the labels used as message box captions and trace output.
    ''' </summary>
    Private Const ConstClassName As String = "ClsMessageListener"

    ''' <summary>
    ''' Registration happens here rather than in OnActivated, so the handlers are live as soon as
    ''' the object is constructed, whatever IsActive says.
    ''' </summary>
    Public Sub New()
        InitMessenger()
    End Sub

    Private Sub InitMessenger()
        Messenger.Register(Of OpenShowProgressWindowMessage)(Me,
        Sub(r, msg)
            ' SingleOrDefault throws if two progress windows are open; the Nothing check below
            ' keeps this handler from ever creating a second one.
            Dim ShowProgressWindowInstance As WindowShowProgress = (From win In Application.Current.Windows.OfType(Of WindowShowProgress)).SingleOrDefault
            If ShowProgressWindowInstance Is Nothing Then
                ' The new window binds to the VM_MainWindow view model carried on the message.
                ShowProgressWindowInstance = New WindowShowProgress() With {.DataContext = msg.MainViewModel.VM_MainWindow}
                ShowProgressWindowInstance.Show()
            End If
        End Sub)
        Messenger.Register(Of CloseProgressWindowMessage)(Me,
        Sub(r, msg)
            Dim ShowProgressWindowInstance As WindowShowProgress = (From win In Application.Current.Windows.OfType(Of WindowShowProgress)).SingleOrDefault
            If ShowProgressWindowInstance IsNot Nothing Then
                ShowProgressWindowInstance.Close()
            End If
        End Sub)
        Messenger.Register(Of SentMessagboxMessage)(Me,
        Sub(r, msg)
            ' Without an Application, the box is shown without an owner.
            If Application.Current Is Nothing Then
                msg.Result = CustomMessageBox.Show(msg.Message, msg.Caption, msg.MessageBoxButton, msg.MessageBoxImage)
                Return
            End If
            ' When no MainWindow is open, no box appears and msg.Result keeps whatever value it
            ' already had.
            Dim MainInst As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault
            If MainInst IsNot Nothing Then
                msg.Result = CustomMessageBox.Show(MainInst, msg.Message, msg.Caption, msg.MessageBoxButton, msg.MessageBoxImage)
            End If
        End Sub)
        Messenger.Register(Of CloseApplicationMessage)(Me,
        Sub(r, msg)
            ' Closing the main window is the only step taken here; whether the process then exits
            ' depends on the application's ShutdownMode.
            Dim MainInst As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault
            If MainInst IsNot Nothing Then
                MainInst.Close()
            End If
        End Sub)
        Messenger.Register(Of HideMainWindowMessage)(Me,
        Sub(r, msg)
            Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "HideMainWindowMessage")
            Try
                Dim MainInstance As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault
                If MainInstance IsNot Nothing Then
                    ' Visibility is set and Hide is called, then DoEvents pumps pending Windows
                    ' messages so the hide is processed before the trace line is written and the
                    ' handler returns.
                    MainInstance.Visibility = Visibility.Hidden
                    MainInstance.Hide()
                    Forms.Application.DoEvents()
                    Trace.WriteLine(CurrentMethode)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub)
        Messenger.Register(Of GetMainWindowMinWidthMessage)(Me,
        Sub(r, msg)
            Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "GetMainWindowMinWidthMessage")
            Try
                Dim MainInst As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault
                If MainInst IsNot Nothing Then
                    ' Only a window in normal state is measured, so a maximized or minimized width
                    ' never becomes the minimum. Example: MinWidth 800 and ActualWidth 950 give
                    ' 950; ActualWidth 700 leaves 800, so MinWidth can only grow.
                    If MainInst.WindowState = WindowState.Normal Then
                        msg.MainViewModel.VM_MainWindow.MinWidth = Math.Max(msg.MainViewModel.VM_MainWindow.MinWidth, MainInst.ActualWidth)
                    End If
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub)
        Messenger.Register(Of SetMainWindowMinWidthMessage)(Me,
        Sub(r, msg)
            Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "SetMainWindowMinWidthMessage")
            Try
                Dim MainInst As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault
                If MainInst IsNot Nothing AndAlso MainInst.WindowState = WindowState.Normal Then
                    ' msg.E carries NewSize from a size change of the main window.
                    Dim e = msg.E
                    Dim windowWidth As Double = e.NewSize.Width
                    Dim windowHeight As Double = e.NewSize.Height

                    Dim maxWindowWidth = msg.MainViewModel.VM_MainWindow.MinWidth
                    ' maxWindowWidth holds the current MinWidth; the new width replaces it only
                    ' when larger. Example: MinWidth 900 and NewSize.Width 1024 give 1024, while a
                    ' width of 850 changes nothing.
                    If windowWidth > maxWindowWidth Then
                        msg.MainViewModel.VM_MainWindow.MinWidth = Math.Max(windowWidth, maxWindowWidth)
                    End If
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub)
        Messenger.Register(Of SwitchCursor)(Me,
        Sub(r, msg)
            Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "SwitchCursor")
            Try
                Dim MainInst As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault
                If MainInst IsNot Nothing Then
                    ' The cursor is applied to both the main window and the progress window, each
                    ' only if it is open.
                    MainInst.Cursor = msg.Cursor
                End If
                Dim ShowProgressWindowInstance As WindowShowProgress = (From win In Application.Current.Windows.OfType(Of WindowShowProgress)).SingleOrDefault
                If ShowProgressWindowInstance IsNot Nothing Then
                    ShowProgressWindowInstance.Cursor = msg.Cursor
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub)
        Messenger.Register(Of SwitchLanguageMessage)(Me,
        Sub(r, msg)
            Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "SwitchLanguageMessage")
            Try
                ' The culture is set on the current thread and as the default for threads created
                ' later in this process.
                Thread.CurrentThread.CurrentCulture = msg.CultureInfo
                Thread.CurrentThread.CurrentUICulture = msg.CultureInfo
                CultureInfo.DefaultThreadCurrentCulture = msg.CultureInfo
                CultureInfo.DefaultThreadCurrentUICulture = msg.CultureInfo
                ' Application restarten
                Dim exepath As String = Environment.ProcessPath
                Dim info As New ProcessStartInfo
                ' cmd runs choice with a one-second timeout that defaults to Y, purely as a delay.
                ' START with an empty title then launches the same executable again, quoted so
                ' paths with spaces work.
                info.Arguments = "/C choice /C Y /N /D Y /T 1 & START """" """ & exepath & """"
                info.WindowStyle = ProcessWindowStyle.Hidden
                info.CreateNoWindow = True
                info.FileName = "cmd.exe"
                ' Shutdown is requested first, then cmd is started, then the current process is
                ' killed outright. The one-second delay in cmd gives this process time to end
                ' before the new instance starts.
                Application.Current.Shutdown()
                Process.Start(info)
                Process.GetCurrentProcess.Kill()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub)
        Messenger.Register(Of ConnectToPCDMessage)(Me, Sub(r, msg)
                                                           Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "ConnectToPCDMessage")
                                                           Try
                                                               Dim MainWindowInstance As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault
                                                               Dim vm = MainWindowInstance.DataContext


                                                               ' The connection result is stored on
                                                               ' msg.VM_PCDConnect.PCD, so it lives on the view
                                                               ' model passed in by the sender.
                                                               msg.VM_PCDConnect.PCD = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing, msg.VM_PCDConnect, "")
                                                           Catch ex As Exception
                                                               CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                           End Try
                                                       End Sub)
        Messenger.Register(Of ConnectToPPMessage)(Me, Sub(r, msg)
                                                          Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "ConnectToPPMessage")
                                                          Try
                                                              Dim MainWindowInstance As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault

                                                              ' Makes the same call as the ConnectToPCDMessage
                                                              ' handler, so both messages lead to the same
                                                              ' connection attempt.
                                                              msg.VM_PCDConnect.PCD = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing, msg.VM_PCDConnect, "")
                                                          Catch ex As Exception
                                                              CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                          End Try
                                                      End Sub)
        Messenger.Register(Of SwitchBothConnectLedsOff)(Me, Sub(r, msg)
                                                                Dim CurrentMethode As String = String.Format("{0} - {1}", ConstClassName, "SwitchBothConnectLedsOff")
                                                                Try
                                                                    Dim MainWindowInstance As MainWindow = (From win In Application.Current.Windows.OfType(Of MainWindow)).SingleOrDefault


                                                                    ' The LEDs are switched through the shared
                                                                    ' PCDConnect helper, using the view model carried by
                                                                    ' the message.
                                                                    PCDConnect.TurnLedsOff(Nothing, Nothing, msg.VM_PCDConnect, "")
                                                                Catch ex As Exception
                                                                    CustomMessageBox.Show(ex.Message, CurrentMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                End Try
                                                            End Sub)
    End Sub

    ''' <summary>
    ''' Returns True on every read.
    ''' </summary>
    Public ReadOnly Property BindableProperty As Boolean
        Get
            Return True
        End Get
    End Property

End Class
