' Carries the chosen docking theme value to the receiver that applies it.
Namespace Messages
Public Class SwitchThemeMessage
  Sub New(_Theme As ExportToIXVIVANIpp.Presentation.ViewModel.ENUM_AVALONTHEME)
    Me.Theme = _Theme
  End Sub
  Property Theme As ExportToIXVIVANIpp.Presentation.ViewModel.ENUM_AVALONTHEME
End Class
End Namespace
