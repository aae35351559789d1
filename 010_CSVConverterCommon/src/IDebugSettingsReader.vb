''' <summary>
''' Typed source of DebugSettings, so callers need not know the file path.
''' </summary>
Public Interface IDebugSettingsReader
    Function GetSettings() As DebugSettings
End Interface
