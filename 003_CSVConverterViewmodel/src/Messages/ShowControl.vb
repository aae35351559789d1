' Wraps one Boolean visibility flag that is given at construction and can be read or replaced
' later through IsVisible, which just stores it in a private field.
Namespace Messages
    Public Class ShowControl

        Public Property IsVisible As Boolean
            Get
                Return _ShowControl
            End Get
            Set(value As Boolean)
                _ShowControl = value
            End Set
        End Property
        Public Sub New(_ShowControl As Boolean)
            IsVisible = _ShowControl

        End Sub
        Private _ShowControl As Boolean
    End Class
End Namespace
