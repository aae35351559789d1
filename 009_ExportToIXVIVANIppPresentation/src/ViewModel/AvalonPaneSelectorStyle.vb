' Chooses the style for each AvalonDock pane by the runtime type of its view model. The test, main
' and measured-features view models get DocumentStyle. The settings view model gets
' AnchorableStyle. Any other item goes to the base StyleSelector. ToolStyle, LayoutAnchorableStyle
' and FileStyle are settable, but SelectStyle never returns them.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class AvalonPaneSelectorStyle

        Inherits StyleSelector

        Public Sub New()
        End Sub

        Public Property ToolStyle As Style

        Public Property LayoutAnchorableStyle As Style

        Public Property AnchorableStyle As Style

        Public Property DocumentStyle As Style

        Public Property FileStyle As Style

        Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style

            ' A Nothing item gets no style instead of failing on GetType.
            If item Is Nothing Then
                Return Nothing
            End If

            Dim type As Object = item.GetType()

            If TypeOf item Is ViewModel_Test Then
                Return DocumentStyle

            ElseIf TypeOf item Is MainViewModel Then
                Return DocumentStyle

            ElseIf TypeOf item Is MeasuredFeatures.ClsMeasuredFeaturesPresenter Then
                Return DocumentStyle

            ElseIf TypeOf item Is ViewModel_Settings Then
                Return AnchorableStyle

            Else
                ' Unknown view-model types get whatever the base selector returns, which for WPF's
                ' StyleSelector is Nothing unless it is overridden.
                Return MyBase.SelectStyle(item, container)
            End If


        End Function

    End Class

End Namespace
