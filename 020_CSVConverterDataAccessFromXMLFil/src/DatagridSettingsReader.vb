' Reads the data grid settings from an XML file whose path comes from
' DatagridSettings.GetFilename. When deserialization yields Nothing, it falls back to a default
' DatagridSettings instance. The constructor fixes the path once and wraps it in an XMLFileLoader.
' GetSettings then deserializes from that path and writes the file's raw text to the trace output.
' Errors in either step are shown in a message box rather than thrown.
Imports System.IO
Imports System.Windows
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Public Class DatagridSettingsReader
    Implements CSVConverter.Common.IDatagridSettingsReader
    Public Property FileLoader As CSVConverter.DataAccessFromXMLFile.XMLDataAccess.IXMLFileLoader Implements CSVConverter.Common.IDatagridSettingsReader.FileLoader
    Public Property FilePath As String Implements CSVConverter.Common.IDatagridSettingsReader.FilePath
        
    ''' <summary>
    ''' If GetFilename throws, FilePath and FileLoader stay Nothing and the error is only shown, so
    ''' the object is still created.
    ''' </summary>
    Public Sub New()
        Dim Caption = $"{NameOf(DatagridSettingsReader)} - Sub New()"
        Try
            Me.FilePath = CSVConverter.Common.DatagridSettings.GetFilename
            Me.FileLoader = New XMLDataAccess.XMLFileLoader(Me.FilePath)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Function GetSettings() As CSVConverter.Common.DatagridSettings Implements CSVConverter.Common.IDatagridSettingsReader.GetSettings
        Dim _DatagridSettings As CSVConverter.Common.DatagridSettings = Nothing
        Dim Caption = $"{NameOf(DatagridSettingsReader)} - {NameOf(GetSettings)}"
        Try
            Trace.WriteLine(Caption)
            _DatagridSettings = CSVConverter.Common.DatagridSettings.XmlDeserialize(Me.FilePath)
            If _DatagridSettings Is Nothing Then
                _DatagridSettings = New CSVConverter.Common.DatagridSettings
            Else
                Dim fInfo = New FileInfo(Me.FilePath)
                If fInfo.Exists Then
                    Trace.WriteLine(File.ReadAllText(Me.FilePath))
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        ' Is Nothing only when an exception was caught before a value was assigned, because the
        ' catch leaves the initial value in place.
        Return _DatagridSettings
    End Function

End Class
