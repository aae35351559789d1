''' <summary>
''' Untyped settings-reader contract; GetSettings returns Object, so callers must cast the result.
''' </summary>
Public Interface ISettingsReader
    Function GetSettings() As Object
    Property FileLoader As Global.CSVConverter.DataAccessFromXMLFile.XMLDataAccess.IXMLFileLoader
    Property FilePath As String
End Interface
