Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Threading

Namespace Global.Common.MTObservableCollection

    ''' <summary>
    ''' ObservableCollection that may be changed from any thread: each CollectionChanged handler
    ''' that belongs to a dispatcher object (a view) is called on that object's thread.
    ''' </summary>
    Public Class MTObservableCollection(Of T)
        Inherits ObservableCollection(Of T)
        Implements INotifyCollectionChanged

        ''' <summary>
        ''' Shadows the base event, so handlers added through this type or through
        ''' INotifyCollectionChanged (as WPF views do) land here. Handlers added on the base event
        ''' are still raised by MyBase.OnCollectionChanged, on the thread that changed the
        ''' collection.
        ''' </summary>
        Public Shadows Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

        Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
            MyBase.OnCollectionChanged(e)
            ' CollectionChangedEvent is the hidden backing field of the shadowed event; copying it
            ' keeps the list fixed while it is walked.
            Dim Handlers As NotifyCollectionChangedEventHandler = CollectionChangedEvent
            If Handlers Is Nothing Then Return
            ' While this block is open, the base class counts the collection as busy, so its
            ' reentrancy check applies to changes made from inside a handler.
            Using BlockReentrancy()
                For Each Handler As NotifyCollectionChangedEventHandler In Handlers.GetInvocationList()
                    ' Only an instance handler whose object is a DispatcherObject has a thread to
                    ' switch to; static handlers have Nothing as Target.
                    Dim Owner As DispatcherObject = TryCast(Handler.Target, DispatcherObject)
                    If Owner IsNot Nothing AndAlso Not Owner.CheckAccess() Then
                        ' Invoke is synchronous, so the changing thread waits until the handler
                        ' has run on the owner's thread at DataBind priority, and each handler
                        ' sees the collection in the state e describes.
                        Owner.Dispatcher.Invoke(DispatcherPriority.DataBind, Handler, Me, e)
                    Else
                        ' Handlers with no dispatcher owner, or already on the owner's thread, run
                        ' here on the current thread.
                        Handler(Me, e)
                    End If
                Next
            End Using
        End Sub

    End Class

End Namespace
