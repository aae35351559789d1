''' <summary>
''' Log-file contract: open, close its stream, or open its folder, each reporting success as
''' Boolean, and report the file name.
''' </summary>
Public Interface ILogfileWriter
    Function OpenLogfile() As Boolean
    Function CloseOpenFileStream() As Boolean
    Function OpenLogfileFolder() As Boolean
    Property FileLoader As Global.CSVConverter.DataAccessFromXMLFile.XMLDataAccess.IXMLFileLoader
    Property FilePath As String
    Function GetFilename() As String
End Interface
