' Contract for types that expose the measured-feature row list as a settable property.
Imports Common.BasisKlassen
Imports Common.MTObservableCollection

Namespace ViewModel

Public Interface IMeasuredFeaturesDataProvider

    Property MeasuredFeatureDataInstanceList As List(Of Object)

End Interface

End Namespace
