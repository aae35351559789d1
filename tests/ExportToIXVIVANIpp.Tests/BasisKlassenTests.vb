Imports System.Collections.Specialized
Imports Common.BasisKlassen
Imports Common.BasisKlassen.SharedMethods

''' <summary>
''' Pins the workload-to-thread-count rule of GetOptimalThreadCount and the order of change events
''' that ObservableDictionary raises.
''' </summary>
Public Class BasisKlassenTests

    <Fact>
    Public Sub OptimalThreadCountFollowsTheWorkload()
        ' Expectations come from the host's core count, so they hold on any machine; with 8 cores:
        ' 4 for no work, 8 for 1000 items, 16 for 10000 (capped at 64).
        Dim cores = Environment.ProcessorCount
        Assert.Equal(Math.Min(4, cores), ClsSharedMethods.GetOptimalThreadCount(0))
        Assert.Equal(cores, ClsSharedMethods.GetOptimalThreadCount(1000))
        Assert.Equal(Math.Min(cores * 2, 64), ClsSharedMethods.GetOptimalThreadCount(10000))
    End Sub

    <Fact>
    Public Sub ObservableDictionaryReportsAddReplaceAndRemove()
        Dim dict As New ObservableDictionary(Of String, Integer)
        Dim actions As New List(Of NotifyCollectionChangedAction)
        ' Each event's action is recorded in order, so the final check covers the sequence as well
        ' as the count.
        AddHandler dict.CollectionChanged, Sub(s, e) actions.Add(e.Action)

        dict.Add("a", 1)
        dict.Item("a") = 2
        ' Removing a key that is absent returns False and, as the expected list shows, raises no
        ' event.
        Assert.False(dict.Remove("missing"))
        Assert.True(dict.Remove("a"))

        Assert.Equal({NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Replace,
                      NotifyCollectionChangedAction.Remove}, actions)
        Assert.Empty(dict)
    End Sub

End Class
