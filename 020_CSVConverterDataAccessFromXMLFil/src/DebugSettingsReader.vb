' Loads debug settings from the XML file named by DebugSettings.GetFilename, in the same way as
' the data grid settings reader. The constructor fixes the path and an XMLFileLoader for it.
' GetSettings deserializes, substitutes a default DebugSettings when the result is Nothing, and
' traces the file's text. Failures are reported in a message box and not rethrown.
Imports System.IO
Imports System.Windows
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Public Class DebugSettingsReader
    Implements CSVConverter.Common.IDebugSettingsReader

    Public Property FileLoader As XMLDataAccess.IXMLFileLoader Implements CSVConverter.Common.IDebugSettingsReader.FileLoader

    Public Property FilePath As String Implements CSVConverter.Common.IDebugSettingsReader.FilePath
    
    Public Sub New()
        Dim Caption = $"{NameOf(DebugSettingsReader)} - Sub New()"
        Try
            Me.FilePath = CSVConverter.Common.DebugSettings.GetFilename
            Me.FileLoader = New XMLDataAccess.XMLFileLoader(Me.FilePath)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Function GetSettings() As CSVConverter.Common.DebugSettings Implements CSVConverter.Common.IDebugSettingsReader.GetSettings
        Dim _DebugSettings As CSVConverter.Common.DebugSettings = Nothing
        Dim Caption = $"{NameOf(DebugSettingsReader)} - {NameOf(GetSettings)}"
        Try
            Trace.WriteLine(Caption)
            _DebugSettings = CSVConverter.Common.DebugSettings.XmlDeserialize(Me.FilePath)
            If _DebugSettings Is Nothing Then
                _DebugSettings = New CSVConverter.Common.DebugSettings
            Else
                ' The raw file is traced only after deserialization returned an object, so the log
                ' shows the text that produced the loaded settings.
                Dim fInfo = New FileInfo(Me.FilePath)
                If fInfo.Exists Then
                    Trace.WriteLine(File.ReadAllText(Me.FilePath))
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        ' Can be Nothing when deserialization throws, since the fallback instance is created only
        ' on a Nothing result.
        Return _DebugSettings
    End Function

End Class
