' Contract for saving an oCSVSettings object, reporting success as Boolean, with a settable file
' loader and path.
Imports Common.ProcessINSFile.ProcessINSFile

Public Interface ISettingsWriter
    Function SaveSettings(ByVal _Settings As oCSVSettings) As Boolean
    Property FileLoader As Global.CSVConverter.DataAccessFromXMLFile.XMLDataAccess.IXMLFileLoader
    Property FilePath As String
End Interface
