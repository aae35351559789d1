' Abstraction for reading a whole file's contents as one string.
Namespace Global.CSVConverter.DataAccessFromXMLFile.XMLDataAccess

    Public Interface IXMLFileLoader
        Function LoadFile() As String
    End Interface
End Namespace
