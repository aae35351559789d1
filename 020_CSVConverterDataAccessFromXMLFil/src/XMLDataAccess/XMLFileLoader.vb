Imports System.Windows
Imports System.Xml.Serialization
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Namespace XMLDataAccess
Partial Public Class XMLFileLoader
    Implements IXMLFileLoader

    Dim _filePath As String
    ''' <summary>
    ''' Only stores the path; nothing is read from disk here.
    ''' </summary>
    Public Sub New(filePath As String)
        _filePath = filePath
    End Sub

    ''' <summary>
    ''' Reads the whole file at the stored path as text.
    ''' </summary>
    Public Function LoadFile() As String Implements IXMLFileLoader.LoadFile
        Return IO.File.ReadAllText(_filePath)
    End Function
End Class
End Namespace
