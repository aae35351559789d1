#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
#End Region ' Imports

Partial Public Class WindowShowProgress
    Inherits Window

#Region "Constructors"
    Public Sub New()
        InitializeComponent()
        ' The window handle exists only from SourceInitialized on, so the corner request cannot be
        ' made in the constructor.
        AddHandler SourceInitialized, AddressOf ShellView_SourceInitialized
    End Sub
#End Region ' Constructors

#Region "Event Handlers"

    Private Sub ShellView_SourceInitialized(ByVal sender As Object, ByVal e As EventArgs)

        Dim hwnd As IntPtr = New WindowInteropHelper(Me).Handle
        If hwnd <> IntPtr.Zero Then
            Try
                ' A 4-byte Integer matches the ByRef parameter and the size passed.
                Dim attribute As Integer = DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_ROUND
                ' Failure mostly comes back as the returned HRESULT, which is dropped, so
                ' unsupported systems keep square corners. The Catch covers call errors such as a
                ' missing dwmapi.dll.
                DwmSetWindowAttribute(hwnd, DWMWA_WINDOW_CORNER_PREFERENCE, attribute, Marshal.SizeOf(GetType(Integer)))
            Catch
            End Try
        End If

    End Sub

#End Region ' Event Handlers

#Region "DWM Titlebar Rounded corner"

    Private Const DWMWA_WINDOW_CORNER_PREFERENCE As Integer = 33
    <DllImport("dwmapi.dll")>
    Private Shared Function DwmSetWindowAttribute(hwnd As IntPtr, attr As Integer, ByRef attrValue As Integer, attrSize As Integer) As Integer
    End Function


    'dwm lib
    'Defines window corner preference constants, applicable on Windows 11
    'DWMWCP_DEFAULT Let the system decide whether or not to round window corners
    'DWMWCP_DONOTROUND Never round window corners
    'DWMWCP_ROUND Round the corners if appropriate
    'DWMWCP_ROUNDSMALL Round the corners if appropriate with a small radius

    Private Enum DWM_WINDOW_CORNER_PREFERENCE
        DWMWCP_DEFAULT = 0
        DWMWCP_DONOTROUND = 1
        DWMWCP_ROUND = 2
        DWMWCP_ROUNDSMALL = 3
    End Enum


#End Region ' DWM Titlebar Rounded corner

End Class
