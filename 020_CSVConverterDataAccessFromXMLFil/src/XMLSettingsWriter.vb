' Saves the CSV settings as XML to the path given by oCSVSettings.GetFilename, the same file
' XMLSettingsReader loads from.
Imports System.Windows
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Public Class XMLSettingsWriter
    Implements CSVConverter.Common.ISettingsWriter
    
    Public Property FileLoader As XMLDataAccess.IXMLFileLoader Implements CSVConverter.Common.ISettingsWriter.FileLoader

    Public Property FilePath As String Implements CSVConverter.Common.ISettingsWriter.FilePath

    Public Sub New()
        Dim Caption = $"{NameOf(XMLSettingsWriter)} - Sub New()"
        Try
            Me.FilePath = ProcessINSFile.oCSVSettings.GetFilename
            Me.FileLoader = New XMLDataAccess.XMLFileLoader(Me.FilePath)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' There is no Try here, so serialization errors reach the caller instead of a message box;
    ''' True means only that XMLSerialize returned.
    ''' </summary>
    Public Function SaveSettings(_Settings As ProcessINSFile.oCSVSettings) As Boolean Implements CSVConverter.Common.ISettingsWriter.SaveSettings
        _Settings.XMLSerialize(Me.FilePath)
        Return True
    End Function
End Class
