' Adapts the shared measured-features presenter for use as a closable AvalonDock pane with a
' title, an icon and the content id "MeasuredFeaturesPane". The pane's visibility is tied to the
' base HasFeatures property through the PropertyChanged event. LoadFeatures turns a dictionary of
' features into dynamically built row objects, numbered from 1, and stores them in
' MeasuredFeatureDataInstanceList.
Imports System.Windows.Media.Imaging
Imports Common.EllaVel
Imports Common.MeasuredFeatures.View.ViewModel
Imports Common.WpfCustomControlLib

Namespace ViewModel.MeasuredFeatures

    ''' <summary>
    ''' Presenter for the measured features pane in the main application.
    ''' Hides the pane when no features are present.
    ''' </summary>
    Public Class ClsMeasuredFeaturesPresenter
        Inherits Common.MeasuredFeatures.View.ViewModel.ClsMeasuredFeaturesPresenter

        Public Sub New()
            ' The filter presenter is handed this presenter, so it is created first, before any
            ' features are loaded.
            Me.FilterPresenter = New ClsFilterMeasuredFeatures(Me)

            Me.Title = My.Resources.Header_MeasuredFeatures
            Try
                ' If the packed icon resource cannot be loaded, the exception is swallowed, and
                ' the pane is still built, just without an icon.
                Me.IconSource = New BitmapImage(New Uri("pack://application:,,,/Common.MeasuredFeatures.View;component/Images/measuring_icon.png"))

            Catch ex As Exception
            End Try
            Me.ContentId = "MeasuredFeaturesPane"
            Me.CanClose = True
            ' Visibility follows HasFeatures only once the base class raises PropertyChanged for
            ' it. Until then IsVisible keeps whatever value it already had.
            AddHandler Me.PropertyChanged, AddressOf OnBasePropertyChanged
        End Sub

        Private Sub OnBasePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            ' NameOf on the base property keeps this check tied to the real property name if that
            ' property is renamed.
            If e IsNot Nothing AndAlso e.PropertyName = NameOf(Common.MeasuredFeatures.View.ViewModel.ClsMeasuredFeaturesPresenter.HasFeatures) Then
                Me.IsVisible = MyBase.HasFeatures
            End If
        End Sub

        ''' <summary>
        ''' Features that are Nothing, or that have no FeatureDictionary, are skipped. When
        ''' orderedHeaderFields is given, those keys are inserted first: keys that are Nothing are
        ''' ignored, repeated keys are added once, and keys the feature lacks get String.Empty. The
        ''' feature's remaining keys are added after them. For example, fields {"B","X"} with a
        ''' feature {A:1, B:2} give B=2, then X="", then A=1.
        ''' </summary>
        Public Sub LoadFeatures(featureList As Dictionary(Of String, ClsFeature), Optional orderedHeaderFields As IList(Of String) = Nothing)
            Dim dataList As List(Of Object) = New List(Of Object)()

            If featureList IsNot Nothing Then
                Dim i As Integer = 1

                For Each fd As KeyValuePair(Of String, ClsFeature) In featureList
                    Dim feature As ClsFeature = fd.Value

                    If feature IsNot Nothing AndAlso feature.FeatureDictionary IsNot Nothing Then
                        Dim dataDict As Dictionary(Of String, String)

                        If orderedHeaderFields IsNot Nothing AndAlso orderedHeaderFields.Count > 0 Then
                            dataDict = New Dictionary(Of String, String)()

                            For Each key In orderedHeaderFields

                                If key IsNot Nothing Then
                                    Dim value As String = Nothing
                                    feature.FeatureDictionary.TryGetValue(key, value)
                                    If Not dataDict.ContainsKey(key) Then dataDict.Add(key, If(value, String.Empty))
                                End If

                            Next

                            For Each kvp In feature.FeatureDictionary
                                If Not dataDict.ContainsKey(kvp.Key) Then dataDict.Add(kvp.Key, kvp.Value)
                            Next

                        Else
                            ' Without header fields, a copy of the feature's dictionary is passed
                            ' on, so the factory never receives the feature's own dictionary
                            ' instance.
                            dataDict = New Dictionary(Of String, String)(feature.FeatureDictionary)
                        End If

                        Dim instance As Object = MeasuredFeatureDataFactory.BuildDynamicTypeWithProperties(dataDict, i)

                        If instance IsNot Nothing Then
                            dataList.Add(instance)
                            ' i goes up only when an instance was built, so row numbers stay
                            ' consecutive. If the second feature yields Nothing, the third feature
                            ' gets number 2.
                            i += 1
                        End If
                    End If
                Next
            End If

            ' The list is replaced even when featureList is Nothing, which leaves the pane with an
            ' empty list.
            Me.MeasuredFeatureDataInstanceList = dataList
        End Sub



    End Class

End Namespace
