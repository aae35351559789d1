' Loads the general CSV settings (type oCSVSettings) from the XML file named by
' oCSVSettings.GetFilename, the same path the settings writer saves to. Unlike the grid and debug
' readers, GetSettings checks that a path is set and the file exists before deserializing. It
' returns the result typed as Object.
Imports System.IO
Imports System.Windows
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Public Class XMLSettingsReader
    Implements CSVConverter.Common.ISettingsReader

    Public Property FileLoader As XMLDataAccess.IXMLFileLoader Implements CSVConverter.Common.ISettingsReader.FileLoader

    Public Property FilePath As String Implements CSVConverter.Common.ISettingsReader.FilePath
    
    Public Sub New()
        Dim Caption = $"{NameOf(XMLSettingsReader)} - Sub New()"
        Try
            Me.FilePath = ProcessINSFile.oCSVSettings.GetFilename
            Me.FileLoader = New XMLDataAccess.XMLFileLoader(Me.FilePath)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Function GetSettings() As Object Implements CSVConverter.Common.ISettingsReader.GetSettings
        Dim _settings As Object = Nothing
        Dim Caption = $"{NameOf(XMLSettingsReader)} - {NameOf(GetSettings)}"
        Try
            Trace.WriteLine(Caption)
            Trace.WriteLine($"FilePath - {Me.FilePath}")
            ' An empty path or a missing file skips deserialization and falls through to the
            ' default instance below.
            If Not String.IsNullOrEmpty(Me.FilePath) Then
                Dim fInfo = New FileInfo(Me.FilePath)
                If fInfo.Exists Then
                    _settings = ProcessINSFile.oCSVSettings.XmlDeserialize(fInfo.FullName)
                    Trace.WriteLine(File.ReadAllText(fInfo.FullName))
                End If
            End If
            If _settings Is Nothing Then
                _settings = New ProcessINSFile.oCSVSettings
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        ' Callers must cast to oCSVSettings; the value can be Nothing only after a caught
        ' exception, because the fallback at the end of the Try is then skipped.
        Return _settings
    End Function

End Class
