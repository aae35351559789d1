' Wraps a PC-DMIS COM collection of surface points in an observable collection of point wrappers.
' The collection reads each COM point once, at construction, into an in-process wrapper. The
' constructor walks the COM items by 1-based index, tags each wrapper with a polyline ID and
' index, and adds it to the local list. The interface members (Item, Count, Application, Parent,
' NewEnum) still delegate to the live COM object kept in CadPointsOnSurface. CreateAsync runs the
' same constructor on a thread-pool thread.
Imports System.Collections.ObjectModel
Imports System.Threading
Imports System.Windows

''' <summary>
''' An observable collection of <see cref="ClsWrapperCadPointOnSurface"/> instances that wraps a <see cref="PCDLRN.CadPointsOnSurface"/> 
''' instance and provides asynchronous construction via <see cref="CreateAsync"/>.
''' </summary>
Public Class ClsWrapperCadPointsOnSurface
    Inherits ObservableCollection(Of ClsWrapperCadPointOnSurface)
    Implements PCDLRN.CadPointsOnSurface

    Const ConstClassName As String = "ClsWrapperCadPointsOnSurface"

    Private PolyLineID As String

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Builds one wrapper per COM item and times the COM read, the wrapping and the local add
    ''' separately; the Stopwatches are started and stopped each pass, so they accumulate over the
    ''' whole loop.
    ''' </summary>
    Public Sub New(_CadPointsOnSurface As PCDLRN.CadPointsOnSurface, _PolyLineID As String, _I As Integer)
        MyBase.new()
        Dim Mess As String = $"{ConstClassName} - Sub New({_PolyLineID})"
        Try
            Dim swTotal = System.Diagnostics.Stopwatch.StartNew()
            Dim swComItem = New System.Diagnostics.Stopwatch()
            Dim swWrap = New System.Diagnostics.Stopwatch()
            Dim swLocalAdd = New System.Diagnostics.Stopwatch()

            ' Must be assigned before Count is read, because Count reads through this COM object.
            CadPointsOnSurface = _CadPointsOnSurface
            PolyLineID = _PolyLineID
            ' Count here is the COM count, not the number of local items, and it is read only once
            ' before the loop.
            Dim End1 As Integer = Count
            ' The COM collection is indexed from 1, so C runs from 1 to Count inclusive.
            For C = 1 To End1

                ' COM
                swComItem.Start()
                Dim Item As PCDLRN.CadPointOnSurface = CadPointsOnSurface.Item(C)
                swComItem.Stop()

                ' wrap (reads 6 COM properties!)
                swWrap.Start()
                ' The ID joins the polyline ID and the 1-based position, e.g. "L3" and C=2 give
                ' "L3_2". _I is copied unchanged into every point of this collection.
                Dim pr As New ClsWrapperCadPointOnSurface(Item) With {
                    .ID = $"{_PolyLineID}_{C}",
                    .CadPolyLineOnSurfaceID = _PolyLineID,
                    .CadPolyLineIndex = _I}
                swWrap.Stop()

                ' in-process add
                swLocalAdd.Start()
                ' Adding to the underlying Items list raises no CollectionChanged or
                ' PropertyChanged event, so no handlers run while the collection is built.
                Me.Items.Add(pr)
                swLocalAdd.Stop()
            Next
            swTotal.Stop()

            Trace.WriteLine($"{Mess} - Count={End1}, Item(COM)={swComItem.ElapsedMilliseconds} ms, Wrap(6xCOM/Point)={swWrap.ElapsedMilliseconds} ms, LocalAdd={swLocalAdd.ElapsedMilliseconds} ms, Total={swTotal.ElapsedMilliseconds} ms")
        Catch ex As Exception
            ' The exception is shown rather than rethrown, so the caller gets the collection with
            ' whatever items were added before the failure.
            MessageBox.Show(ex.Message, Mess, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private _CadPointsOnSurface As PCDLRN.CadPointsOnSurface

    Public Property CadPointsOnSurface As PCDLRN.CadPointsOnSurface
        Get
            Return _CadPointsOnSurface
        End Get
        Set(value As PCDLRN.CadPointsOnSurface)
            _CadPointsOnSurface = value
        End Set
    End Property

    Public Overrides Function ToString() As String

        Return $"Count={Count}"

    End Function

    ''' <summary>
    ''' Returns the COM point at that index, not the local wrapper.
    ''' </summary>
    Public Function Item(Num As Integer) As PCDLRN.CadPointOnSurface Implements PCDLRN.CadPointsOnSurface.Item
        Return CadPointsOnSurface.Item(Num)
    End Function

    Public Function _Item(Num As Integer) As PCDLRN.CadPointOnSurface Implements PCDLRN.CadPointsOnSurface._Item
        Return CadPointsOnSurface._Item(Num)
    End Function

    ReadOnly Property Application As PCDLRN.Application Implements PCDLRN.CadPointsOnSurface.Application
        Get
            Return CadPointsOnSurface.Application
        End Get
    End Property

    ''' <summary>
    ''' Shadows the inherited Count, so ToString and the constructor loop report the COM count.
    ''' </summary>
    ReadOnly Property Count As Integer Implements PCDLRN.CadPointsOnSurface.Count
        Get
            Return CadPointsOnSurface.Count
        End Get
    End Property

    Property NewEnum As Object Implements PCDLRN.CadPointsOnSurface.NewEnum
        Get
            Return CadPointsOnSurface.NewEnum
        End Get
        Set(value As Object)
            CadPointsOnSurface.NewEnum = value
        End Set
    End Property

    ReadOnly Property Parent As PCDLRN.CadPolyLineOnSurface Implements PCDLRN.CadPointsOnSurface.Parent
        Get
            Return CadPointsOnSurface.Parent
        End Get
    End Property

    ''' <summary>
    ''' Asynchronously creates a wrapper collection by moving the construction off the UI thread.
    ''' </summary>
    Public Shared Async Function CreateAsync(_CadPointsOnSurface As PCDLRN.CadPointsOnSurface, _PolyLineID As String, _I As Integer, Optional cancellationToken As CancellationToken = Nothing) As Task(Of ClsWrapperCadPointsOnSurface)

        ' The token only stops Task.Run from starting the work; once the constructor is running,
        ' it is not interrupted.
        Dim wrapped = Await Task.Run(Function() New ClsWrapperCadPointsOnSurface(_CadPointsOnSurface, _PolyLineID, _I), cancellationToken)
        Return wrapped

    End Function
End Class
