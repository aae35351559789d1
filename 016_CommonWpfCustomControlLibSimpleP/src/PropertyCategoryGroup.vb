Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' Represents a category group of properties for display in a UI.
''' Provides an observable collection of items for data binding scenarios.
''' </summary>
Public NotInheritable Class PropertyCategoryGroup
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Groups start expanded.
    ''' </summary>
    Private _isExpanded As Boolean = True

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PropertyCategoryGroup"/> class with the specified category name.
    ''' </summary>
    ''' <param name="name">The name of the category. If null, the name is set to <see cref="String.Empty"/>.</param>
    Public Sub New(name As String)
        ' Name is never Nothing. The Items instance is created once and never replaced;
        ' callers change its contents, not the reference.
        _Name = If(name, String.Empty)
        _Items = New ObservableCollection(Of PropertyEntry)()
    End Sub

    ''' <summary>
    ''' Gets the name of the property category.
    ''' </summary>
    Public ReadOnly Property Name As String

    ''' <summary>
    ''' Gets or sets a value indicating whether the category group is expanded or collapsed.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' When True, the category is expanded and its items are visible.
    ''' When False, the category is collapsed and its items are hidden in the UI.
    ''' </para>
    ''' <para>The value is bindable and raises <see cref="PropertyChanged"/> when changed.</para>
    ''' </remarks>
    Public Property IsExpanded As Boolean
        Get
            Return _isExpanded
        End Get
        Set(value As Boolean)
            ' Unchanged values return early so no redundant PropertyChanged is raised to
            ' two-way bindings.
            If value = _isExpanded Then Return
            _isExpanded = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsExpanded)))
        End Set
    End Property

    ''' <summary>
    ''' Gets the collection of properties that belong to this category.
    ''' </summary>
    Public ReadOnly Property Items As ObservableCollection(Of PropertyEntry)

    ''' <summary>
    ''' Gets a value indicating whether the category contains any properties.
    ''' </summary>
    ''' <returns><c>True</c> if the collection is not empty; otherwise, <c>False</c>.</returns>
    Public ReadOnly Property HasItems As Boolean
        Get
            ' This value is computed on each read. No PropertyChanged is raised for it here
            ' when Items changes.
            Return Items.Count > 0
        End Get
    End Property
End Class
