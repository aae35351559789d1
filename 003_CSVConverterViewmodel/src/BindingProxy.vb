' Holds any object in a Data dependency property on a Freezable, so it can sit where bindings are
' evaluated and pass that object on.
Imports System.Windows

Public Class BindingProxy
    Inherits Freezable

#Region "Ctor"

    Public Shared ReadOnly DataProperty As DependencyProperty =
                           DependencyProperty.Register("Data", GetType(Object), GetType(BindingProxy), New UIPropertyMetadata(Nothing))

#End Region

    ''' <summary>
    ''' Freezable requires this factory for cloning; returning a new BindingProxy keeps each copy
    ''' the same type.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New BindingProxy()
    End Function

    Public Property Data As Object
        Get
            Return GetValue(DataProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(DataProperty, value)
        End Set
    End Property

End Class
