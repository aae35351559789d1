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
End Class
End Namespace
