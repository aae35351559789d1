' Titles a plain child window and holds a string passed from its parent.
Imports ExportToIXVIVANIpp.Presentation.BaseTypes

Public Class ChildViewModel

  Inherits BaseViewModel

  Sub New()
    WindowTitle = "ChildWindow"
  End Sub

  Property MessageFromParent As String

End Class
