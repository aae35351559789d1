' A fixed test document for the docking layout, titled, given an icon from a pack resource, and
' not closable by the user.
Imports System.Windows
Imports System.Windows.Media
Imports AvalonDock.Layout
Imports Common.WpfCustomControlLib

Public Class ViewModel_Test
	Inherits LayoutDocument
	''' <summary>
	''' Shared, so one converter serves every instance.
	''' </summary>
	Private Shared ISC As New ImageSourceConverter

	Sub New()
		Try
			Me.Title = "My Avalon Child Pane"
			' TryCast gives Nothing instead of throwing if the result is not an ImageSource.
			Me.IconSource = TryCast(ISC.ConvertFromInvariantString("pack://application:,,,/ExportToIXVIVANIpp.Presentation;component/Images/add.png"), ImageSource)
			Me.CanClose = False

		Catch ex As Exception
			' Errors are shown to the user rather than rethrown.
			CustomMessageBox.Show(ex.Message, "ViewModel_Test - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub
End Class
