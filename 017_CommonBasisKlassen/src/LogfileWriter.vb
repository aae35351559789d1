''' <summary>
''' Log file writer handed to the settings presenters.
''' </summary>
Public Class LogfileWriter
End Class
