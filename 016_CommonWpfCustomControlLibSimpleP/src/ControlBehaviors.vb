Imports System.Windows

Namespace Global.Common.WpfCustomControlLib.Behaviors

    ''' <summary>
    ''' Attached properties for controls. ToolTip puts its value as the element's tool tip, so it
    ''' can be set from a style or a dynamic resource like any attached property.
    ''' </summary>
    Public NotInheritable Class ControlBehaviors

        Private Sub New()
        End Sub

        Public Shared ReadOnly ToolTipProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ToolTip", GetType(Object), GetType(ControlBehaviors),
                                                New PropertyMetadata(Nothing, AddressOf OnToolTipChanged))

        Public Shared Function GetToolTip(d As DependencyObject) As Object
            Return d.GetValue(ToolTipProperty)
        End Function

        Public Shared Sub SetToolTip(d As DependencyObject, value As Object)
            d.SetValue(ToolTipProperty, value)
        End Sub

        Private Shared Sub OnToolTipChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim fe = TryCast(d, FrameworkElement)
            If fe IsNot Nothing Then fe.ToolTip = e.NewValue
        End Sub
    End Class

End Namespace
