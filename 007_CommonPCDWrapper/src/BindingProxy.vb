' Holds any object in the Data dependency property; deriving from Freezable lets it live in XAML
' resources and still take bindings, and CreateInstanceCore supplies the instance that freezable
' cloning needs.
Imports System.Windows

Public Class BindingProxy
    Inherits Freezable

    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(Object), GetType(BindingProxy), New UIPropertyMetadata(Nothing))

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New BindingProxy()
    End Function

    Public Property Data As Object
        Get
            Return GetValue(DataProperty)
        End Get
        Set(value As Object)
            SetValue(DataProperty, value)
        End Set
    End Property
End Class
