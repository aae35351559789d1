''' <summary>
''' Code-behind class for the main view user control, holding nothing beyond its XAML.
''' </summary>
Public Class UcMainView

End Class
