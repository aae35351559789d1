Imports System.Windows
Imports System.Windows.Controls

Namespace ViewModel

    ''' <summary>
    ''' Maps each pane view-model type to its DataTemplate. Add new pane types here and in
    ''' AvalonPaneSelectorStyle.
    ''' </summary>
    Public Class AvalonPanesTemplateSelector

        Inherits DataTemplateSelector

        ''' <summary>
        ''' A null item fails every TypeOf test and goes to the base selector, as does any unknown
        ''' type.
        ''' </summary>
        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

            If TypeOf item Is ViewModel_Test Then
                Return Me.DataTemplate_Test

            ElseIf TypeOf item Is ViewModel_Settings Then
                Return Me.DataTemplate_SettingsView

            ElseIf TypeOf item Is MeasuredFeatures.ClsMeasuredFeaturesPresenter Then
                Return Me.DataTemplate_MeasuredFeatures

            ElseIf TypeOf item Is MainViewModel Then
                Return Me.DataTemplate_MainModelView
            Else
                Return MyBase.SelectTemplate(item, container)
            End If

        End Function

        ''' <summary> Gets or sets the data template test. </summary>
        ''' <value> The data template test. </value>
        Public Property DataTemplate_Test As DataTemplate

        ''' <summary> Gets or sets the data template settings view. </summary>
        ''' <value> The data template settings view. </value>
        Public Property DataTemplate_SettingsView As DataTemplate

        ''' <summary> Gets or sets the data template main model view. </summary>
        ''' <value> The data template main model view. </value>
        Public Property DataTemplate_MainModelView As DataTemplate

        ''' <summary> Gets or sets the data template measured features. </summary>
        ''' <value> The data template measured features. </value>
        Public Property DataTemplate_MeasuredFeatures As DataTemplate

    End Class

End Namespace
