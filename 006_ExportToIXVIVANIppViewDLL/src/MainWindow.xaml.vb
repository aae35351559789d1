Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports ExportToIXVIVANIpp.Presentation

''' <summary>
''' Main window of the tool. It shows the documents of the main view model (the main view and the
''' measured features) with the menu and the status bar, and hands its Loaded, Closing and
''' SizeChanged events to the view model's commands and its mouse wheel to the status bar's zoom.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

    Private ReadOnly ViewModel As MainViewModel

    Public Sub New(_MainViewModel As MainViewModel)
        InitializeComponent()
        ViewModel = _MainViewModel
        DataContext = _MainViewModel
    End Sub

    ''' <summary>
    ''' The min width is captured after Command_Loaded, which has raised it to the shown width.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ViewModel.Command_Loaded.Execute(Nothing)
        ViewModel.CaptureInitialMinWidth(ViewModel.VM_MainWindow.MinWidth)
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ViewModel.Command_Closing.Execute(e)
    End Sub

    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ViewModel.Command_SizeChanged.Execute(e)
    End Sub

    ''' <summary>
    ''' Ctrl+mouse wheel zooms the window (the command checks Ctrl and then marks the event
    ''' handled); the wheel alone keeps scrolling the content.
    ''' </summary>
    Private Sub MainWindow_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        ViewModel.VM_MainWindow?.VM_StatusBar?.Command_MouseWheelZoom.Execute(e)
    End Sub

    ''' <summary>
    ''' Only the measured features document can be closed.
    ''' </summary>
    Private Sub CloseDocument_Click(sender As Object, e As RoutedEventArgs)
        ViewModel.OnMeasuredFeaturesDocumentClosed()
    End Sub

End Class
