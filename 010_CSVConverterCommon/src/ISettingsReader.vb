''' <summary>
''' Untyped counterpart of the typed readers. Callers must cast the returned Object.
''' </summary>
Public Interface ISettingsReader
    Function GetSettings() As Object
End Interface
