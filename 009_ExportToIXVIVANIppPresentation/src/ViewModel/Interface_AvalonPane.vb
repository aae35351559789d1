Namespace ViewModel
	''' <summary>
	''' Shared contract of the docking panes: documents and anchorables.
	''' </summary>
	Public Interface Interface_AvalonPane
		Property Title As String
		Property IconSource As System.Windows.Media.ImageSource
		Property ContentId As String
		Property IsSelected As Boolean
		Property IsActive As Boolean
		Property CanClose As Boolean
		Property IsVisible As Boolean
	End Interface
End Namespace
