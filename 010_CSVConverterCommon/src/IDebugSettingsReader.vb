''' <summary>
''' Contract for obtaining DebugSettings from a settable file path through a supplied file loader.
''' </summary>
Public Interface IDebugSettingsReader
    Function GetSettings() As DebugSettings
    Property FileLoader As Global.CSVConverter.DataAccessFromXMLFile.XMLDataAccess.IXMLFileLoader
    Property FilePath As String
End Interface
