''' <summary>
''' Typed source of DatagridSettings, so callers need not know the file path.
''' </summary>
Public Interface IDatagridSettingsReader
    Function GetSettings() As DatagridSettings
End Interface
