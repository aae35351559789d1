' Provides a dictionary that reports its own changes to bound listeners, a simple record for timed
' operations, and shared helpers that turn the local clock and elapsed spans into display strings.
' ObservableDictionary wraps a private Dictionary. Every mutation through it updates that store
' first and then raises its events. PropertyChanged for Count, Keys and Values is raised only when
' the set of keys changes, and a CollectionChanged event describes the change. Reads go straight
' to the backing store and raise no events. DateHelper returns preformatted text for display, not
' values meant to be parsed back.
Imports System.Collections.ObjectModel

''' <summary>
''' Events are raised synchronously on the calling thread after the backing store has changed, so
''' handlers already see the new state.
''' </summary>
Public Class ObservableDictionary(Of TKey, TValue)
    Implements IDictionary(Of TKey, TValue),
               IReadOnlyDictionary(Of TKey, TValue),
               Specialized.INotifyCollectionChanged,
               ComponentModel.INotifyPropertyChanged

    ' ---------------------------------------------------------------
    '  Backing store
    ' ---------------------------------------------------------------
    Private ReadOnly _dict As Dictionary(Of TKey, TValue)

    ''' <summary>
    ''' Uses the default equality comparer for TKey.
    ''' </summary>
    Public Sub New()
        _dict = New Dictionary(Of TKey, TValue)()
    End Sub

    ''' <summary>
    ''' Lets the caller define key equality; for example, StringComparer.OrdinalIgnoreCase makes "A"
    ''' and "a" address the same entry.
    ''' </summary>
    Public Sub New(comparer As IEqualityComparer(Of TKey))
        _dict = New Dictionary(Of TKey, TValue)(comparer)
    End Sub

    ''' <summary>
    ''' Copies the entries of source into a new store, so later changes to source are not seen here,
    ''' and no events are raised for the copied entries.
    ''' </summary>
    Public Sub New(source As IDictionary(Of TKey, TValue))
        _dict = New Dictionary(Of TKey, TValue)(source)
    End Sub

    ' ---------------------------------------------------------------
    '  Events
    ' ---------------------------------------------------------------
    Public Event CollectionChanged As _
        Specialized.NotifyCollectionChangedEventHandler _
        Implements Specialized.INotifyCollectionChanged.CollectionChanged

    Public Event PropertyChanged As _
        ComponentModel.PropertyChangedEventHandler _
        Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ' ---------------------------------------------------------------
    '  Indexer
    ' ---------------------------------------------------------------
    Public Property Item(key As TKey) As TValue _
        Implements IDictionary(Of TKey, TValue).Item
        Get
            ' A missing key throws KeyNotFoundException, as with Dictionary; use TryGetValue to
            ' probe.
            Return _dict(key)
        End Get
        Set(value As TValue)
            ' Checks existence before writing so the setter can tell a replace from an insert and
            ' capture the old value for the Replace event.
            Dim existed = _dict.ContainsKey(key)
            Dim oldValue As TValue = Nothing
            If existed Then oldValue = _dict(key)

            ' Dictionary's indexer inserts or overwrites, so a duplicate key never throws here.
            _dict(key) = value

            ' A replace leaves Count and Keys unchanged, so only CollectionChanged is raised with
            ' the new and old pairs; for example, setting "a" from 1 to 2 reports new (a,2) and
            ' old (a,1).
            If existed Then
                RaiseCollectionChanged(
                    Specialized.NotifyCollectionChangedAction.Replace,
                    New KeyValuePair(Of TKey, TValue)(key, value),
                    New KeyValuePair(Of TKey, TValue)(key, oldValue))
            Else
                ' A new key changes the size and both views, so all three property notifications
                ' are raised before the Add event.
                RaisePropertyChanged(NameOf(Count))
                RaisePropertyChanged(NameOf(Keys))
                RaisePropertyChanged(NameOf(Values))
                RaiseCollectionChanged(
                    Specialized.NotifyCollectionChangedAction.Add,
                    New KeyValuePair(Of TKey, TValue)(key, value))
            End If
        End Set
    End Property

    ' ---------------------------------------------------------------
    '  Key / Value collections
    ' ---------------------------------------------------------------
    Public ReadOnly Property Keys As ICollection(Of TKey) _
        Implements IDictionary(Of TKey, TValue).Keys
        Get
            ' Returns the backing store's live key view rather than a snapshot, so it tracks later
            ' additions and removals, and edits through it are rejected.
            Return _dict.Keys
        End Get
    End Property
    ''' <summary>
    ''' Explicit IReadOnlyDictionary member that returns the same live view as Keys.
    ''' </summary>
    Private ReadOnly Property IReadOnlyDictionary_Keys As IEnumerable(Of TKey) _
        Implements IReadOnlyDictionary(Of TKey, TValue).Keys
        Get
            Return _dict.Keys
        End Get
    End Property

    ''' <summary>
    ''' Live value view of the backing store, with the same behaviour as Keys.
    ''' </summary>
    Public ReadOnly Property Values As ICollection(Of TValue) _
        Implements IDictionary(Of TKey, TValue).Values
        Get
            Return _dict.Values
        End Get
    End Property
    Private ReadOnly Property IReadOnlyDictionary_Values As IEnumerable(Of TValue) _
        Implements IReadOnlyDictionary(Of TKey, TValue).Values
        Get
            Return _dict.Values
        End Get
    End Property

    ' ---------------------------------------------------------------
    '  ICollection / IReadOnly* size
    ' ---------------------------------------------------------------
    Public ReadOnly Property Count As Integer _
        Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count,
                   IReadOnlyCollection(Of KeyValuePair(Of TKey, TValue)).Count
        Get
            Return _dict.Count
        End Get
    End Property

    ''' <summary>
    ''' Always False, so generic consumers may call Add, Remove and Clear.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean _
        Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ' ---------------------------------------------------------------
    '  Mutating methods — each one raises change notifications
    ' ---------------------------------------------------------------
    Public Sub Add(key As TKey, value As TValue) _
        Implements IDictionary(Of TKey, TValue).Add
        ' Dictionary.Add throws ArgumentException on a duplicate key before any event is raised,
        ' so listeners never see a failed add.
        _dict.Add(key, value)
        RaisePropertyChanged(NameOf(Count))
        RaisePropertyChanged(NameOf(Keys))
        RaisePropertyChanged(NameOf(Values))
        RaiseCollectionChanged(
            Specialized.NotifyCollectionChangedAction.Add,
            New KeyValuePair(Of TKey, TValue)(key, value))
    End Sub

    Public Sub Add(item As KeyValuePair(Of TKey, TValue)) _
        Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add
        ' Delegates to the key/value overload so both Add paths raise identical notifications.
        Add(item.Key, item.Value)
    End Sub

    Public Function Remove(key As TKey) As Boolean _
        Implements IDictionary(Of TKey, TValue).Remove
        Dim removed As TValue = Nothing
        ' TryGetValue both tests for the key and captures the value to report in the Remove event;
        ' a missing key returns False with no events.
        If Not _dict.TryGetValue(key, removed) Then Return False

        _dict.Remove(key)
        RaisePropertyChanged(NameOf(Count))
        RaisePropertyChanged(NameOf(Keys))
        RaisePropertyChanged(NameOf(Values))
        RaiseCollectionChanged(
            Specialized.NotifyCollectionChangedAction.Remove,
            New KeyValuePair(Of TKey, TValue)(key, removed))
        Return True
    End Function

    Public Function Remove(item As KeyValuePair(Of TKey, TValue)) As Boolean _
        Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
        Dim v As TValue = Nothing
        If Not _dict.TryGetValue(item.Key, v) Then Return False
        ' Removes only when the stored value also equals item.Value under the default comparer for
        ' TValue; for example, with ("a",1) stored, Remove(("a",2)) returns False and leaves the
        ' entry in place.
        If Not Collections.Generic.EqualityComparer(Of TValue).Default.Equals(v, item.Value) _
            Then Return False
        Return Remove(item.Key)
    End Function

    Public Sub Clear() _
        Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
        ' An already empty dictionary returns without events, so repeated Clear calls stay silent.
        If _dict.Count = 0 Then Return
        _dict.Clear()
        RaisePropertyChanged(NameOf(Count))
        RaisePropertyChanged(NameOf(Keys))
        RaisePropertyChanged(NameOf(Values))
        ' Reset is used because the removed entries are not listed; listeners must re-read the
        ' whole collection.
        RaiseEvent CollectionChanged(Me,
            New Specialized.NotifyCollectionChangedEventArgs(
                Specialized.NotifyCollectionChangedAction.Reset))
    End Sub

    ' ---------------------------------------------------------------
    '  Read-only operations (no notifications needed)
    ' ---------------------------------------------------------------
    Public Function ContainsKey(key As TKey) As Boolean _
        Implements IDictionary(Of TKey, TValue).ContainsKey,
                   IReadOnlyDictionary(Of TKey, TValue).ContainsKey
        Return _dict.ContainsKey(key)
    End Function

    Public Function Contains(item As KeyValuePair(Of TKey, TValue)) As Boolean _
        Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
        ' Uses Dictionary's explicit ICollection implementation, which matches on both key and
        ' value, not on the key alone.
        Return CType(_dict, ICollection(Of KeyValuePair(Of TKey, TValue))).Contains(item)
    End Function

    Public Sub CopyTo(array() As KeyValuePair(Of TKey, TValue),
                   arrayIndex As Integer) _
        Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo
        ' Bounds and capacity checks on array and arrayIndex are left to the backing store's
        ' CopyTo.
        CType(_dict, ICollection(Of KeyValuePair(Of TKey, TValue))) _
            .CopyTo(array, arrayIndex)
    End Sub

    Public Function TryGetValue(key As TKey, ByRef value As TValue) As Boolean _
        Implements IDictionary(Of TKey, TValue).TryGetValue,
                   IReadOnlyDictionary(Of TKey, TValue).TryGetValue
        ' When the key is missing, value receives the default of TValue and the result is False.
        Return _dict.TryGetValue(key, value)
    End Function

    Private ReadOnly Property IReadOnlyDictionary_Item(key As TKey) As TValue _
      Implements IReadOnlyDictionary(Of TKey, TValue).Item
        Get
            ' Read-only indexer with the same semantics as the Item getter.
            Return _dict(key)
        End Get
    End Property


    ' ---------------------------------------------------------------
    '  Enumeration
    ' ---------------------------------------------------------------
    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) _
        Implements Collections.Generic.IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator

        ' Enumerates the backing store directly, so changing the dictionary during a For Each
        ' makes the next MoveNext throw InvalidOperationException.
        Return _dict.GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As Collections.IEnumerator _
        Implements Collections.IEnumerable.GetEnumerator
        Return _dict.GetEnumerator()
    End Function

    ' ---------------------------------------------------------------
    '  Helpers for firing events
    ' ---------------------------------------------------------------
    Private Sub RaisePropertyChanged(name As String)
        ' RaiseEvent does nothing when there are no subscribers, so callers need not check for
        ' handlers.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(name))
    End Sub

    Private Sub RaiseCollectionChanged(action As Specialized.NotifyCollectionChangedAction,
                                    changedItem As KeyValuePair(Of TKey, TValue))
        ' Single-item arguments without an index, used for Add and Remove.
        RaiseEvent CollectionChanged(Me,
            New Specialized.NotifyCollectionChangedEventArgs(action, changedItem))
    End Sub

    Private Sub RaiseCollectionChanged(
        action As Specialized.NotifyCollectionChangedAction,
        newItem As KeyValuePair(Of TKey, TValue),
        oldItem As KeyValuePair(Of TKey, TValue))

        ' Takes the new item before the old one, matching the
        ' NotifyCollectionChangedEventArgs(action, newItem, oldItem) constructor.
        RaiseEvent CollectionChanged(Me,
            New Specialized.NotifyCollectionChangedEventArgs(action, newItem, oldItem))
    End Sub
End Class
''' <summary>
''' Holds one timing record whose start, end and duration are kept as preformatted strings, plus a
''' nested collection of further records that notifies binding targets of additions and removals.
''' </summary>
Public Class ClsTimeItTakes
    ' Properties
    Public Property Operation As String
    Public Property StartAt As String
    Public Property EndAt As String
    Public Property TimeItTake As String
    ''' <summary>
    ''' Initialized at construction, so it is Nothing only if a caller assigns Nothing.
    ''' </summary>
    Public Property TimeItTakesList As New ObservableCollection(Of ClsTimeItTakes)

End Class


Public Class DateHelper
    Public Shared Function GetDateAndTime() As String
        ' Date.Now is already local, so ToLocalTime leaves it unchanged. The result starts with a
        ' space so it can be appended directly to a label, and it uses the current culture's short
        ' date and long time patterns.
        Return " " & Date.Now.ToLocalTime.ToShortDateString & " " & Date.Now.ToLocalTime.ToLongTimeString
    End Function
    Public Shared Function GetTime() As String
        Return " " & Date.Now.ToLocalTime.ToLongTimeString
    End Function
    Public Shared Function GetTimeStampedString(_TimeStampedString As String) As String
        ' Appends the date and time to the given text; because GetDateAndTime begins with a space,
        ' "Saved" becomes "Saved" followed by a space, the date and the time.
        Return String.Format("{0}{1}", _TimeStampedString, GetDateAndTime)
    End Function
    Public Shared Function FormatTimeSpan(Timespan As TimeSpan) As String
        ' Uses only the Hours, Minutes and Seconds components, each padded to two digits, so a
        ' span of 1 day 2 h 3 min 4 s yields "02:03:04".
        Return String.Format("{0}:{1}:{2}",
                             Timespan.Hours.ToString.PadLeft(2, "0"),
                             Timespan.Minutes.ToString.PadLeft(2, "0"),
                             Timespan.Seconds.ToString.PadLeft(2, "0"))
    End Function
    Public Shared Function GetFormattedTimeSpan(_DateTimeBefore As Date) As String
        ' The custom format escapes the colons, and hh is the hours component, so days and
        ' fractional seconds are not shown.
        Dim CmdTimeSpan As String = (Now - _DateTimeBefore).ToString("hh\:mm\:ss")
        Return CmdTimeSpan
    End Function
    Public Shared Function GetFormattedTime() As String
        ' TimeOfDay is the time since local midnight, formatted the same way, for example
        ' 14:05:09.
        Return Now.TimeOfDay.ToString("hh\:mm\:ss")
    End Function

End Class
