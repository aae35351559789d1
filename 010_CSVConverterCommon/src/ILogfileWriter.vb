''' <summary>
''' Operations on the log file and its folder, each returning a Boolean result.
''' </summary>
Public Interface ILogfileWriter
    Function OpenLogfile() As Boolean
    Function CloseOpenFileStream() As Boolean
    Function OpenLogfileFolder() As Boolean
End Interface
