' Sets up the CSV import log file and provides helpers around it. The constructor makes sure a
' folder under the user's local application data exists, creates or truncates the log file there,
' and registers a TextWriterTraceListener on it. From then on, Trace.WriteLine calls elsewhere in
' the program land in this file. The shared folder and path fields are computed once per process
' and used by every instance. CloseOpenFileStream ends writing, while OpenLogfile and
' OpenLogfileFolder hand the file or the folder to the Windows shell.
Imports System.Diagnostics
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib

Public Class LogfileCSVImportWriter
    Implements CSVConverter.Common.ILogfileWriter
    Private fileStreamLogfile As FileStream
    Public Property FileLoader As XMLDataAccess.IXMLFileLoader Implements CSVConverter.Common.ILogfileWriter.FileLoader
    Public Property FilePath As String Implements CSVConverter.Common.ILogfileWriter.FilePath

    ''' <summary>
    ''' ByRef lets the caller's variable receive the new listener, so the caller holds the same
    ''' object that is registered in Trace.Listeners.
    ''' </summary>
    Public Sub New(ByRef _TL As TextWriterTraceListener)
        Dim Caption = $"{NameOf(LogfileCSVImportWriter)} - Sub New()"
        Try

            If Not LocalApplicationDataDirectoryInfo.Exists Then
                LocalApplicationDataDirectoryInfo.Create()
            End If

            Me.FilePath = GetFilename()
            Me.FileLoader = New XMLDataAccess.XMLFileLoader(Me.FilePath)

            ' FileMode.Create overwrites any log from an earlier run, so each construction starts
            ' with an empty file.
            fileStreamLogfile = New FileStream(LogfileFullNane, FileMode.Create)

            _TL = New TextWriterTraceListener(fileStreamLogfile)
            Trace.Listeners.Add(_TL)
            ' AutoFlush pushes each trace line to the file immediately, so the log stays complete
            ' even if the program stops unexpectedly.
            Trace.AutoFlush = True
            Trace.WriteLine($"{NameOf(LogfileCSVImportWriter)} - {LogfileFullNane} {DateHelper.GetTimeStampedString("Logfile created")} ")
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Shared initializers run in declaration order, so this must stay above LogfileFullNane, which
    ''' reads its FullName.
    ''' </summary>
    Private Shared LocalApplicationDataDirectoryInfo As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ExampleCompany\CSV-Converter")
    Private Shared LogfileFullNane As String = LocalApplicationDataDirectoryInfo.FullName & "\VerifyDistances_CSVImport_Logfile.txt"


    Public Function CloseOpenFileStream() As Boolean Implements CSVConverter.Common.ILogfileWriter.CloseOpenFileStream
        Dim ReturnValue As Boolean = False
        Dim Caption = $"{NameOf(LogfileCSVImportWriter)} - {NameOf(CloseOpenFileStream)}"
        Try
            Trace.WriteLine(DateHelper.GetTimeStampedString("CloseOpenFileStream"))
            ' Also returns True when no stream was opened; False comes only from an exception
            ' while tracing or closing.
            If Me.fileStreamLogfile IsNot Nothing Then
                fileStreamLogfile.Close()
            End If
            ReturnValue = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return ReturnValue
    End Function

    Public Function OpenLogfile() As Boolean Implements CSVConverter.Common.ILogfileWriter.OpenLogfile
        Dim ReturnValue As Boolean = False
        Dim Caption = $"{NameOf(LogfileCSVImportWriter)} - {NameOf(OpenLogfile)}"
        Try
            Trace.WriteLine(DateHelper.GetTimeStampedString("OpenLogfile"))
            If Not String.IsNullOrEmpty(LogfileFullNane) Then

                Dim hProc As New ProcessStartInfo()
                hProc.ErrorDialog = True
                hProc.FileName = LogfileFullNane
                ' With shell execution the path opens in whatever application Windows associates
                ' with .txt files; ErrorDialog lets the system show its own dialog when that
                ' fails.
                hProc.UseShellExecute = True
                Process.Start(hProc)
                ReturnValue = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return ReturnValue
    End Function

    Public Function OpenLogfileFolder() As Boolean Implements CSVConverter.Common.ILogfileWriter.OpenLogfileFolder
        Dim ReturnValue As Boolean = False
        Dim Caption = $"{NameOf(LogfileCSVImportWriter)} - {NameOf(OpenLogfileFolder)}"
        Try
            If Not String.IsNullOrEmpty(LocalApplicationDataDirectoryInfo.FullName) Then

                Dim hProc As New ProcessStartInfo()
                hProc.ErrorDialog = True
                hProc.FileName = LocalApplicationDataDirectoryInfo.FullName
                hProc.UseShellExecute = True

                ' A folder path started through the shell opens in the file explorer.
                Process.Start(hProc)
                ReturnValue = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return ReturnValue
    End Function

    Public Function GetFilename() As String Implements CSVConverter.Common.ILogfileWriter.GetFilename
        Dim ReturnValue As String = Nothing
        Dim Caption = $"{NameOf(LogfileCSVImportWriter)} - {NameOf(GetFilename)}"
        Try
            ReturnValue = LogfileFullNane
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return ReturnValue
    End Function
End Class
