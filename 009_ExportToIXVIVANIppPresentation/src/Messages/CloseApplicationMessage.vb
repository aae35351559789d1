' Message object that carries one text value, set by its constructor, to its recipient.
Namespace Messages
Public Class CloseApplicationMessage
    Public Sub New(_someText As String)
        Me.SomeText = _someText
    End Sub
    Public Property SomeText As String
End Class
End Namespace
