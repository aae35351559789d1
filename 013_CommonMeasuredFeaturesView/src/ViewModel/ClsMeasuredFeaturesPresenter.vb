' View model that is itself a multi-thread observable collection and also exposes the
' measured-feature row list, file-info content and a filter presenter, plus the docking-pane
' properties required by IAvalonPane. Every setter stores its value and then raises
' PropertyChanged through the inherited OnPropertyChanged, so bindings refresh after each
' assignment. HasFeatures is computed rather than stored, so the row-list setter raises a second
' notification on its behalf. The constructor creates a filter presenter only in design mode; at
' runtime FilterPresenter stays Nothing until something assigns it.
Imports AvalonDock.Presentation.ViewModel
Imports Common.BasisKlassen
Imports Common.Localization.Extensions
Imports Common.MTObservableCollection
Imports System.ComponentModel
Imports System.Windows

Namespace ViewModel

Public Class ClsMeasuredFeaturesPresenter

    Inherits MTObservableCollection(Of Object)

    Implements IMeasuredFeaturesDataProvider
    Implements IAvalonPane

    Private _MeasuredFeatureDataInstanceList As List(Of Object)
    ''' <summary>
    ''' Notifications fire only when a new list is assigned; adding to or removing from the existing
    ''' list in place raises nothing, so HasFeatures bindings stay as they were.
    ''' </summary>
    Public Property MeasuredFeatureDataInstanceList As List(Of Object) Implements IMeasuredFeaturesDataProvider.MeasuredFeatureDataInstanceList
        Get
            Return _MeasuredFeatureDataInstanceList
        End Get
        Set(value As List(Of Object))
            _MeasuredFeatureDataInstanceList = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(MeasuredFeatureDataInstanceList)))
            ' HasFeatures has no setter of its own, so its notification must be raised here;
            ' without this line, bindings to it would keep the value computed for the previous
            ' list.
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasFeatures)))

        End Set
    End Property

    Public ReadOnly Property HasFeatures As Boolean
        Get
            ' False for both Nothing and an empty list; for example, Count 0 gives False and Count
            ' 3 gives True.
            Return _MeasuredFeatureDataInstanceList IsNot Nothing AndAlso _MeasuredFeatureDataInstanceList.Count > 0
        End Get
    End Property

    Private _FileInfoContent As Object
    Public Property FileInfoContent As Object
        Get
            Return _FileInfoContent
        End Get
        Set(value As Object)
            _FileInfoContent = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(FileInfoContent)))
        End Set
    End Property

    Private _FilterPresenter As ClsFilterMeasuredFeatures
    Public Property FilterPresenter As ClsFilterMeasuredFeatures
        Get
            Return _FilterPresenter
        End Get
        Set(value As ClsFilterMeasuredFeatures)
            _FilterPresenter = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(FilterPresenter)))
        End Set
    End Property

#Region "Dockpanes"

    Private _Title As String
    ''' <summary>
    ''' The properties in this region implement IAvalonPane, and each one follows the same
    ''' store-then-notify pattern.
    ''' </summary>
    Public Property Title As String Implements IAvalonPane.Title
        Get
            Return _Title
        End Get
        Set(value As String)

            _Title = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Title)))

        End Set
    End Property

    Private _IconSource As Media.ImageSource
    Public Property IconSource As Media.ImageSource Implements IAvalonPane.IconSource
        Get
            Return _IconSource
        End Get
        Set(value As Media.ImageSource)

            _IconSource = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IconSource)))

        End Set
    End Property

    Private _ContentId As String
    Public Property ContentId As String Implements IAvalonPane.ContentId
        Get
            Return _ContentId
        End Get
        Set(value As String)

            _ContentId = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ContentId)))

        End Set
    End Property

    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)

            _IsSelected = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsSelected)))

        End Set
    End Property

    Private _IsActive As Boolean
    Public Property IsActive As Boolean Implements IAvalonPane.IsActive
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)

            _IsActive = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsActive)))

        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so the pane can be closed unless a caller sets this to False.
    ''' </summary>
    Private _CanClose As Boolean = True
    Public Property CanClose As Boolean Implements IAvalonPane.CanClose
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)

            _CanClose = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanClose)))

        End Set
    End Property

    ''' <summary>
    ''' The pane starts hidden until IsVisible is set to True.
    ''' </summary>
    Private _IsVisible As Boolean = False
    Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)

            _IsVisible = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsVisible)))

        End Set
    End Property

#End Region

    Public Sub New()

        ' Checks design mode on a throwaway DependencyObject; only when a designer hosts the view
        ' does FilterPresenter get an instance to bind to.
        If ComponentModel.DesignerProperties.GetIsInDesignMode(New DependencyObject) Then
            FilterPresenter = New ClsFilterMeasuredFeatures
        End If

    End Sub

End Class

End Namespace
