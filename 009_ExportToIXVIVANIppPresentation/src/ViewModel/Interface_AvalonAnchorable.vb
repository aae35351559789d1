' Extends the pane contract with a hide permission and minimum auto-hide sizes for anchorable
' panes.
Namespace ViewModel
	Public Interface Interface_AvalonAnchorable
		Inherits Interface_AvalonPane

		Property CanHide As Boolean
		Property AutoHideMinWidth As Double
		Property AutoHideMinHeight As Double
	End Interface
End Namespace
