Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The property grid control; its rows select their PropertyEntry through RowInteraction.
''' </summary>
Public Class SimplePropertyGrid
    Inherits Control

    ''' <summary>
    ''' Registered without metadata, so the default value is Nothing and a binding to this property
    ''' is one-way unless the binding itself asks for two-way.
    ''' </summary>
    Public Shared ReadOnly SelectedPropertyItemProperty As DependencyProperty =
        DependencyProperty.Register("SelectedPropertyItem", GetType(PropertyEntry), GetType(SimplePropertyGrid))

    Public Property SelectedPropertyItem As PropertyEntry
        Get
            ' WPF bindings, styles and animations call GetValue and SetValue directly, so code
            ' added to this wrapper does not run for them.
            Return CType(GetValue(SelectedPropertyItemProperty), PropertyEntry)
        End Get
        Set(value As PropertyEntry)
            SetValue(SelectedPropertyItemProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Friend keeps selection changes from outside the assembly on the public property, while the
    ''' rows inside it use this method; it ends in the same SetValue as the public setter.
    ''' </summary>
    Friend Sub SetSelectedPropertyItem(item As PropertyEntry)
        SelectedPropertyItem = item
    End Sub
End Class
