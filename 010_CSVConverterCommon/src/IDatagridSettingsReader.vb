''' <summary>
''' Contract for obtaining DatagridSettings from a settable file path through a supplied file
''' loader.
''' </summary>
Public Interface IDatagridSettingsReader
    Function GetSettings() As DatagridSettings
    Property FileLoader As Global.CSVConverter.DataAccessFromXMLFile.XMLDataAccess.IXMLFileLoader
    Property FilePath As String
End Interface
