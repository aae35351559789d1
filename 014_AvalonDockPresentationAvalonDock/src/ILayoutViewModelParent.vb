Namespace Global.AvalonDock.Presentation.Interfaces

    ''' <summary>
    ''' The view model that owns an AvalonDockLayoutViewModel: where the layout files lie, which
    ''' layout context is current, and whether a layout operation is running.
    ''' </summary>
    Public Interface ILayoutViewModelParent
        Property IsBusy As Boolean
        ReadOnly Property DirAppData As String
        ReadOnly Property LayoutContextKey As String
    End Interface

End Namespace
