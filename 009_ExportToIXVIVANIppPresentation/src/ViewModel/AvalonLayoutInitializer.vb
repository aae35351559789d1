' Implements AvalonDock's layout update strategy, which AvalonDock consults before and after it
' inserts a pane into the layout. Anchorables that are not headed for a floating window go into
' the anchorable pane named "ToolsPane", with a minimum auto-hide size. If that pane is missing,
' AvalonDock's own placement is used instead. Documents are never placed here, so AvalonDock
' positions them itself. Errors in each hook are shown in a warning box and are not rethrown.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports AvalonDock
Imports AvalonDock.Controls
Imports AvalonDock.Layout
Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' ViewModel_AvalonLayoutInitializer
    ''' </summary>
    ''' <remarks>
    ''' https://www.codeproject.com/articles/1067856/avalondock-2-0-for-dummies
    ''' </remarks>
    Public Class AvalonLayoutInitializer

        Implements ILayoutUpdateStrategy

        ''' <summary>
        ''' Returning True tells AvalonDock that this method has already inserted the anchorable.
        ''' Returning False lets AvalonDock's default placement run.
        ''' </summary>
        Function BeforeInsertAnchorable(layout As LayoutRoot, anchorableToShow As LayoutAnchorable, destinationContainer As ILayoutContainer) As Boolean Implements ILayoutUpdateStrategy.BeforeInsertAnchorable
            Dim result As Boolean = False
            Try

                ' An anchorable whose target sits inside a floating window is left to the default
                ' handling, so it stays in that window rather than being pulled into ToolsPane.
                If destinationContainer IsNot Nothing AndAlso destinationContainer.FindParent(Of LayoutFloatingWindow) IsNot Nothing Then
                    Return False
                End If

                ' Searches every descendant of the layout and takes the first LayoutAnchorablePane
                ' whose Name is exactly "ToolsPane". If the layout has no such pane, it falls back
                ' to default placement.
                Dim elementToSearchAReplacement = layout.Descendents.OfType(Of LayoutAnchorablePane)().FirstOrDefault(Function(d) d.Name = "ToolsPane")
                If elementToSearchAReplacement Is Nothing Then
                    Return False
                End If

                ' The 280 by 280 minimum is set before the Add, so it is already in place when the
                ' anchorable joins the pane.
                anchorableToShow.AutoHideMinWidth = 280
                anchorableToShow.AutoHideMinHeight = 280
                elementToSearchAReplacement.Children.Add(anchorableToShow)
                result = True
            Catch ex As Exception

                ' If Add throws, result stays False, so AvalonDock still tries its default
                ' placement after the warning.
                CustomMessageBox.Show(ex.Message, "ViewModel_AvalonLayoutInitializer - BeforeInsertAnchorable()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        Sub AfterInsertAnchorable(layout As LayoutRoot, anchorableShown As LayoutAnchorable) Implements ILayoutUpdateStrategy.AfterInsertAnchorable

        End Sub

        ''' <summary>
        ''' result is only ever False, so every document goes through AvalonDock's default
        ''' insertion.
        ''' </summary>
        Function BeforeInsertDocument(layout As LayoutRoot, anchorableToShow As LayoutDocument, destinationContainer As ILayoutContainer) As Boolean Implements ILayoutUpdateStrategy.BeforeInsertDocument
            Dim result As Boolean = False
            Try

                result = False
            Catch ex As Exception

                CustomMessageBox.Show(ex.Message, "ViewModel_AvalonLayoutInitializer - BeforeInsertDocument()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        Sub AfterInsertDocument(layout As LayoutRoot, anchorableShown As LayoutDocument) Implements ILayoutUpdateStrategy.AfterInsertDocument

            Try
                Trace.WriteLine("")
            Catch ex As Exception

                CustomMessageBox.Show(ex.Message, "ViewModel_AvalonLayoutInitializer - AfterInsertDocument()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

    End Class

End Namespace
