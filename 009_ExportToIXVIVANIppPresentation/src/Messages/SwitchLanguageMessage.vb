' Turns a culture name into a CultureInfo; an unknown name throws from the constructor.
Imports System.Globalization

Namespace Messages
Public Class SwitchLanguageMessage
  Sub New(_CultureString As String)
    Me.CultureInfo = New CultureInfo(_CultureString)
  End Sub
  Property CultureInfo As CultureInfo
End Class
End Namespace
