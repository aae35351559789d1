Namespace ViewModel
	''' <summary>
	''' Shared contract of the docking panes, documents and anchorables: the pane contract of the
	''' docking layout, which the measured-features pane implements too.
	''' </summary>
	Public Interface Interface_AvalonPane
		Inherits AvalonDock.Presentation.ViewModel.IAvalonPane
	End Interface
End Namespace
