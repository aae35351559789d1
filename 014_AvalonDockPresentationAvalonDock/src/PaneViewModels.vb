Imports System.Windows.Media
Imports CommunityToolkit.Mvvm.ComponentModel

Namespace Global.AvalonDock.Presentation.ViewModel

    ''' <summary>What the docking layout reads from and writes to the view model of a pane.</summary>
    Public Interface IAvalonPane
        ''' <summary>
        ''' Implementers raise PropertyChanged for each of these properties, so the layout items
        ''' bound to a pane follow changes made from either side.
        ''' </summary>
        Property Title As String
        Property IconSource As ImageSource
        ''' <summary>
        ''' Must be distinct among panes and the same on every run, because it is the key that
        ''' matches a pane to its entry in a saved layout.
        ''' </summary>
        Property ContentId As String
        Property IsSelected As Boolean
        ''' <summary>
        ''' IsSelected and IsActive are written by the layout as well as read, so a view model can
        ''' learn from them which pane the user picked.
        ''' </summary>
        Property IsActive As Boolean
        Property CanClose As Boolean
        Property IsVisible As Boolean
    End Interface

    ''' <summary>
    ''' Base of the view models of docked tool panes. ContentId identifies the pane when a
    ''' saved layout is loaded.
    ''' </summary>
    Public MustInherit Class ToolViewModel
        Inherits ObservableObject
        Implements IAvalonPane

        Private _title As String
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _title
            End Get
            Set(value As String)
                ' ObservableObject.SetProperty assigns and raises PropertyChanging and
                ' PropertyChanged only when the new value differs from the old one; its Boolean
                ' result is not used here.
                SetProperty(_title, value)
            End Set
        End Property

        Private _iconSource As ImageSource
        Public Property IconSource As ImageSource Implements IAvalonPane.IconSource
            Get
                Return _iconSource
            End Get
            Set(value As ImageSource)
                SetProperty(_iconSource, value)
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing, so a derived pane has to set it before a saved layout is loaded, or
        ''' it cannot be matched.
        ''' </summary>
        Private _contentId As String
        Public Property ContentId As String Implements IAvalonPane.ContentId
            Get
                Return _contentId
            End Get
            Set(value As String)
                SetProperty(_contentId, value)
            End Set
        End Property

        ''' <summary>
        ''' False until the layout or the code selects the pane.
        ''' </summary>
        Private _isSelected As Boolean
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                SetProperty(_isSelected, value)
            End Set
        End Property

        ''' <summary>
        ''' False until the pane becomes the active one.
        ''' </summary>
        Private _isActive As Boolean
        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _isActive
            End Get
            Set(value As Boolean)
                SetProperty(_isActive, value)
            End Set
        End Property

        ''' <summary>
        ''' The initializer is needed because a Boolean field would otherwise start False.
        ''' </summary>
        Private _canClose As Boolean = True
        ''' <summary>Tool panes can be closed by default.</summary>
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _canClose
            End Get
            Set(value As Boolean)
                SetProperty(_canClose, value)
            End Set
        End Property

        ''' <summary>
        ''' Same as for _canClose: without the initializer the pane would start hidden.
        ''' </summary>
        Private _isVisible As Boolean = True
        ''' <summary>Nothing shows a tool pane, so it starts visible.</summary>
        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _isVisible
            End Get
            Set(value As Boolean)
                SetProperty(_isVisible, value)
            End Set
        End Property
    End Class

End Namespace
