Imports System.Windows

''' <summary>
''' State of one progress bar of the status bar, carried by ClsStatusBarInfo.
''' </summary>
Public Class ClsProgressbar
    Public Property Visibility As Visibility = Visibility.Collapsed
    Public Property IsIndeterminate As Boolean
    Public Property Maximum As Integer = 100
    Public Property Value As Integer
    ''' <summary>
    ''' Nothing keeps the text the status bar shows; an empty string clears it.
    ''' </summary>
    Public Property Text As String
End Class
