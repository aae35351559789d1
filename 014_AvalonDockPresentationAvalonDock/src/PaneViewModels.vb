Imports System.Windows.Media
Imports CommunityToolkit.Mvvm.ComponentModel

Namespace Global.AvalonDock.Presentation.ViewModel

    ''' <summary>What the docking layout reads from and writes to the view model of a pane.</summary>
    Public Interface IAvalonPane
        Property Title As String
        Property IconSource As ImageSource
        Property ContentId As String
        Property IsSelected As Boolean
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

        Private _title As String
        Public Property Title As String
            Get
                Return _title
            End Get
            Set(value As String)
                SetProperty(_title, value)
            End Set
        End Property

        Private _iconSource As ImageSource
        Public Property IconSource As ImageSource
            Get
                Return _iconSource
            End Get
            Set(value As ImageSource)
                SetProperty(_iconSource, value)
            End Set
        End Property

        Private _contentId As String
        Public Property ContentId As String
            Get
                Return _contentId
            End Get
            Set(value As String)
                SetProperty(_contentId, value)
            End Set
        End Property
    End Class

End Namespace
