' Stand-in for the docking library AvalonDock (package not served here): only what the parts
' call. The layout is a plain object tree: each group holds its children and is their parent.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Runtime.CompilerServices
Imports System.Windows.Media

Namespace Layout

    Public Interface ILayoutElement
        ReadOnly Property Parent As ILayoutContainer
    End Interface

    Public Interface ILayoutContainer
        Inherits ILayoutElement
        ReadOnly Property Children As IEnumerable(Of ILayoutElement)
    End Interface

    Public MustInherit Class LayoutElement
        Implements ILayoutElement

        Public Property Parent As ILayoutContainer Implements ILayoutElement.Parent
    End Class

    Public MustInherit Class LayoutGroup(Of T As LayoutElement)
        Inherits LayoutElement
        Implements ILayoutContainer

        Public ReadOnly Property Children As New ObservableCollection(Of T)

        Protected Sub New()
            ' A child added to the group gets the group as its parent.
            AddHandler Children.CollectionChanged,
                Sub(s As Object, e As NotifyCollectionChangedEventArgs)
                    If e.NewItems IsNot Nothing Then
                        For Each child As T In e.NewItems
                            child.Parent = Me
                        Next
                    End If
                End Sub
        End Sub

        Private ReadOnly Property ChildElements As IEnumerable(Of ILayoutElement) Implements ILayoutContainer.Children
            Get
                Return Children.Cast(Of ILayoutElement)()
            End Get
        End Property
    End Class

    Public Class LayoutRoot
        Inherits LayoutGroup(Of LayoutElement)
    End Class

    Public Class LayoutFloatingWindow
        Inherits LayoutGroup(Of LayoutElement)
    End Class

    Public Class LayoutAnchorablePane
        Inherits LayoutGroup(Of LayoutAnchorable)

        Public Property Name As String
    End Class

    Public MustInherit Class LayoutContent
        Inherits LayoutElement

        Public Property Title As String
        Public Property IconSource As ImageSource
        Public Property CanClose As Boolean = True
    End Class

    Public Class LayoutDocument
        Inherits LayoutContent
    End Class

    Public Class LayoutAnchorable
        Inherits LayoutContent

        Public Property AutoHideMinWidth As Double
        Public Property AutoHideMinHeight As Double
    End Class

    ''' <summary>
    ''' Lets the application place new anchorables and documents itself; returning True from a
    ''' Before... method means it has placed the content.
    ''' </summary>
    Public Interface ILayoutUpdateStrategy
        Function BeforeInsertAnchorable(layout As LayoutRoot, anchorableToShow As LayoutAnchorable, destinationContainer As ILayoutContainer) As Boolean
        Sub AfterInsertAnchorable(layout As LayoutRoot, anchorableShown As LayoutAnchorable)
        Function BeforeInsertDocument(layout As LayoutRoot, anchorableToShow As LayoutDocument, destinationContainer As ILayoutContainer) As Boolean
        Sub AfterInsertDocument(layout As LayoutRoot, anchorableShown As LayoutDocument)
    End Interface

    Public Module Extensions

        ''' <summary>All elements below the given one, depth first.</summary>
        <Extension>
        Public Iterator Function Descendents(element As ILayoutElement) As IEnumerable(Of ILayoutElement)
            Dim container = TryCast(element, ILayoutContainer)
            If container Is Nothing Then Return
            For Each child In container.Children
                Yield child
                For Each grandChild In child.Descendents()
                    Yield grandChild
                Next
            Next
        End Function

        ''' <summary>The nearest ancestor of type T, or Nothing.</summary>
        <Extension>
        Public Function FindParent(Of T)(element As ILayoutElement) As T
            Dim parent As ILayoutContainer = element.Parent
            While parent IsNot Nothing
                If TypeOf parent Is T Then Return DirectCast(parent, T)
                parent = parent.Parent
            End While
            Return Nothing
        End Function
    End Module

End Namespace
