' Message object that carries one ViewModel_Settings instance, set by its constructor, to
' whichever recipient handles this message type.
Imports ExportToIXVIVANIpp.Presentation.ViewModel

Namespace Messages
Public Class OpenAvalonChildWindowMessage
    Public Sub New(_SettingsView As ViewModel_Settings)
        MyBase.New()
        Me.SettingsView = _SettingsView
    End Sub
    Public Property SettingsView As ViewModel_Settings
End Class
End Namespace
