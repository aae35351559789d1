' Provides the tree-node base for the view models: each node keeps its parent, an observable child
' collection, and selection and expansion state that a bound tree view reads and writes. Nodes
' created with lazy loading start with one shared placeholder child so they look expandable. The
' first time IsExpanded is assigned, the placeholder is removed and the overridable LoadChildren
' fills in the real children. Expanding a node also expands every ancestor up to the root, and the
' image, icon and selected-object properties raise change notifications for binding.
Imports System.ComponentModel
Imports Common.MTObservableCollection
Imports CommunityToolkit.Mvvm.ComponentModel

Namespace Base
    Public Class ViewModelBase_TreeView
        Inherits ObservableObject

        Implements IEditableObject
        Protected ReadOnly _children As MTObservableCollection(Of ViewModelBase_TreeView)

        Private ReadOnly _parent As ViewModelBase_TreeView
        Private _isExpanded As Boolean
        Private _isSelected As Boolean
        ''' <summary>
        ''' One placeholder instance is shared by all nodes; it is built with the private
        ''' constructor, so its own child collection and parent stay Nothing.
        ''' </summary>
        Private Shared ReadOnly DummyChild As New ViewModelBase_TreeView()
        Public ReadOnly Property HasDummyChild As Boolean
            Get
                ' This is True only while the placeholder is the sole child; once real children
                ' are loaded it never matches, because the placeholder is removed before loading.
                Return Children.Count = 1 AndAlso Children(0) Is DummyChild
            End Get
        End Property
        Public Overloads Property IsExpanded As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                If value <> _isExpanded Then
                    _isExpanded = value
                    OnPropertyChanged("IsExpanded")
                End If

                ' Expand all the way up to the root.
                If _isExpanded AndAlso _parent IsNot Nothing Then
                    ' The recursion climbs one level per call and stops at the root, whose parent
                    ' is Nothing; it runs even when the value did not change.
                    _parent.IsExpanded = True
                End If

                ' Lazy load the child items, if necessary.
                If HasDummyChild Then
                    ' The placeholder check runs whatever value was assigned, so collapsing an
                    ' unloaded node also loads it. Removing the placeholder before LoadChildren
                    ' keeps it out of the final list.
                    Children.Remove(DummyChild)
                    LoadChildren()
                End If
            End Set
        End Property
        Public Overridable Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(ByVal value As Boolean)
                If value <> _isSelected Then
                    _isSelected = value
                    OnPropertyChanged("IsSelected")
                End If
            End Set
        End Property
        ''' <summary>
        ''' This is empty here, so a lazily created node whose subclass does not override it ends up
        ''' with no children after its first expansion.
        ''' </summary>
        Protected Overridable Sub LoadChildren()

        End Sub
        Public Overridable ReadOnly Property Children As MTObservableCollection(Of ViewModelBase_TreeView)
            Get
                Return _children
            End Get
        End Property
        Public ReadOnly Property Parent As ViewModelBase_TreeView
            Get
                Return _parent
            End Get
        End Property

        Public Property Image As System.Windows.Media.Imaging.BitmapImage
            Get
                Return _Image
            End Get
            Set(value As System.Windows.Media.Imaging.BitmapImage)
                _Image = value
                OnPropertyChanged("Image")
            End Set
        End Property

        Public Property IconSource As System.Windows.Media.ImageSource
            Get
                Return _IconSource
            End Get
            Set(value As System.Windows.Media.ImageSource)
                _IconSource = value
                OnPropertyChanged("IconSource")
            End Set
        End Property
        Public Property SelectedObject As ViewModelBase_TreeView
            Get
                Return _SelectedObject
            End Get
            Set(value As ViewModelBase_TreeView)
                _SelectedObject = value
                OnPropertyChanged("SelectedObject")
            End Set
        End Property

#Region "Ctor"
        Private Sub New() ' This is used to create the DummyChild instance.
        End Sub
        ''' <summary>
        ''' Example: a node created with lazyLoadChildren True has Count 1 (the placeholder) until
        ''' it is expanded; with False it starts empty and its children must be added directly.
        ''' </summary>
        Protected Sub New(parent As ViewModelBase_TreeView, lazyLoadChildren As Boolean)
            _parent = parent

            _children = New MTObservableCollection(Of ViewModelBase_TreeView)

            If lazyLoadChildren Then
                _children.Add(DummyChild)
            End If
        End Sub
#End Region

#Region "Private Members"

        Private _Image As System.Windows.Media.Imaging.BitmapImage
        Private _IconSource As System.Windows.Media.ImageSource
        Private _SelectedObject As ViewModelBase_TreeView
        ''' <summary>
        ''' The editing methods do nothing, so no state is saved or restored when an edit is begun,
        ''' ended or cancelled.
        ''' </summary>
        Public Sub BeginEdit() Implements IEditableObject.BeginEdit

        End Sub

        Public Sub EndEdit() Implements IEditableObject.EndEdit

        End Sub

        Public Sub CancelEdit() Implements IEditableObject.CancelEdit

        End Sub
#End Region
    End Class
End Namespace
