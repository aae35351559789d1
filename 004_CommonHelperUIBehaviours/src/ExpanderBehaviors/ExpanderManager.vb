' Holds expander open/closed flags keyed by arbitrary objects. ExpanderManager is an in-memory map
' whose indexer treats unknown keys as False. PersistentExpanderStateStore is a full IDictionary
' that guards its map with a lock. It loads a JSON file once in its constructor and rewrites the
' whole file after every change. Keys are written as their ToString text, so after a reload every
' key is a String.
Imports System.Text.Json
Imports System.IO

Namespace ExpanderBehaviors
''' <summary>
''' In-memory only, with no locking and no file. The Default indexer allows manager(key) syntax.
''' </summary>
Public Class ExpanderManager
    Private expandStates As New Dictionary(Of Object, Boolean)
    Default Public Property State(key As Object) As Boolean
        Get
            ' A key never set reads as False without being added. The setter adds or overwrites. A
            ' Nothing key throws, as Dictionary does not accept Nothing keys.
            If Not expandStates.ContainsKey(key) Then Return False
            Return expandStates(key)
        End Get
        Set(value As Boolean)
            expandStates(key) = value
        End Set
    End Property
End Class

''' <summary>
''' A thread-safe, JSON-persisted IDictionary(Of Object, Boolean) used for UI expander states.
''' Keyed by small identifiers (Object types supported - they will be stringified for JSON).
''' Implements IDictionary(Of Object, Boolean) so it can be passed to methods expecting that interface.
''' </summary>
Public NotInheritable Class PersistentExpanderStateStore
    Implements IDictionary(Of Object, Boolean)

    ''' <summary>
    ''' Every public member reads or writes this map while holding _syncRoot.
    ''' </summary>
    Private ReadOnly _inner As Dictionary(Of Object, Boolean)
    Private ReadOnly _filePath As String
    Private ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' Set while Load copies file contents into _inner, so Persist returns at once during that
    ''' window.
    ''' </summary>
    Private _suppressPersist As Boolean

    ''' <summary>
    ''' The file is read immediately. A missing, empty or unreadable file leaves the store empty
    ''' rather than failing the constructor.
    ''' </summary>
    Public Sub New(filePath As String)
        _filePath = filePath
        _inner = New Dictionary(Of Object, Boolean)()
        Load()
    End Sub

    ''' <summary>
    ''' Returns the default file path under the current user's LocalApplicationData folder.
    ''' Caller may pass an appSubFolder to avoid collisions between applications.
    ''' </summary>
    Public Shared Function GetDefaultFilePath(appSubFolder As String, fileName As String) As String
        ' For appSubFolder "MyApp" and fileName "state.json", this returns the
        ' LocalApplicationData folder followed by MyApp\state.json. The folder is not created
        ' here; Persist creates it on the first write.
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Dim appFolder As String = IO.Path.Combine(folder, appSubFolder)
        Return IO.Path.Combine(appFolder, fileName)
    End Function

    Private Sub Load()
        Try
            ' An empty or Nothing path makes the store memory-only, since Persist checks the same
            ' condition.
            If String.IsNullOrEmpty(_filePath) OrElse Not IO.File.Exists(_filePath) Then Return
            Dim json As String = IO.File.ReadAllText(_filePath)
            If String.IsNullOrWhiteSpace(json) Then Return
            ' Keys come back as strings, so a value stored under the Integer 5 is found after a
            ' restart only by the key "5".
            Dim tmp As Dictionary(Of String, Boolean) = JsonSerializer.Deserialize(Of Dictionary(Of String, Boolean))(json)
            If tmp Is Nothing Then Return
            _suppressPersist = True
            Try
                ' Any entries present before loading are replaced by the file's contents.
                _inner.Clear()
                For Each kv In tmp
                    _inner(kv.Key) = kv.Value
                Next
            Finally
                ' Finally resets the flag even if copying throws, so later changes still persist.
                _suppressPersist = False
            End Try
        Catch
            ' Swallow load errors to avoid breaking UI on corrupted store
        End Try
    End Sub

    ''' <summary>
    ''' Every call serializes the whole map and overwrites the file; there is no incremental write.
    ''' </summary>
    Private Sub Persist()
        If _suppressPersist Then Return
        Try
            If String.IsNullOrEmpty(_filePath) Then Return
            Dim dir As String = IO.Path.GetDirectoryName(_filePath)
            If Not String.IsNullOrEmpty(dir) AndAlso Not IO.Directory.Exists(dir) Then IO.Directory.CreateDirectory(dir)
            Dim tmp As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)()
            ' The entries are copied under the lock, so serialization and file I/O run on the copy
            ' without holding it.
            SyncLock _syncRoot
                For Each kv In _inner
                    If kv.Key IsNot Nothing Then
                        ' Distinct keys with the same text collapse: Integer 1 and String "1" both
                        ' map to "1", and whichever is enumerated last wins in the file.
                        tmp(kv.Key.ToString()) = kv.Value
                    End If
                Next
            End SyncLock
            Dim options As JsonSerializerOptions = New JsonSerializerOptions() With {.WriteIndented = True}
            Dim json As String = JsonSerializer.Serialize(tmp, options)
            IO.File.WriteAllText(_filePath, json)
        Catch
            ' Swallow persistence errors; don't crash UI for disk issues.
        End Try
    End Sub

    ' IDictionary(Of Object, Boolean) implementations
    Public Property Item(key As Object) As Boolean Implements IDictionary(Of Object, Boolean).Item
        Get
            ' Unlike ExpanderManager, a missing key throws KeyNotFoundException here; use
            ' TryGetValue for a False-by-default read.
            SyncLock _syncRoot
                Return _inner(key)
            End SyncLock
        End Get
        Set(value As Boolean)
            SyncLock _syncRoot
                ' Adds or overwrites, then persists even when the value did not change.
                _inner(key) = value
            End SyncLock
            Persist()
        End Set
    End Property

    Public ReadOnly Property Keys As ICollection(Of Object) Implements IDictionary(Of Object, Boolean).Keys
        Get
            SyncLock _syncRoot
                ' Returns a copy, so editing the returned list does not affect the store.
                Return New List(Of Object)(_inner.Keys)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Values As ICollection(Of Boolean) Implements IDictionary(Of Object, Boolean).Values
        Get
            SyncLock _syncRoot
                Return New List(Of Boolean)(_inner.Values)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements IDictionary(Of Object, Boolean).Count
        Get
            SyncLock _syncRoot
                Return _inner.Count
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements IDictionary(Of Object, Boolean).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub Add(key As Object, value As Boolean) Implements IDictionary(Of Object, Boolean).Add
        SyncLock _syncRoot
            ' A duplicate key throws ArgumentException before Persist is reached, leaving the file
            ' untouched.
            _inner.Add(key, value)
        End SyncLock
        Persist()
    End Sub

    Public Sub Add(item As KeyValuePair(Of Object, Boolean)) Implements IDictionary(Of Object, Boolean).Add
        SyncLock _syncRoot
            CType(_inner, ICollection(Of KeyValuePair(Of Object, Boolean))).Add(item)
        End SyncLock
        Persist()
    End Sub

    Public Function ContainsKey(key As Object) As Boolean Implements IDictionary(Of Object, Boolean).ContainsKey
        SyncLock _syncRoot
            Return _inner.ContainsKey(key)
        End SyncLock
    End Function

    Public Function Contains(item As KeyValuePair(Of Object, Boolean)) As Boolean Implements IDictionary(Of Object, Boolean).Contains
        SyncLock _syncRoot
            Return CType(_inner, ICollection(Of KeyValuePair(Of Object, Boolean))).Contains(item)
        End SyncLock
    End Function

    Public Function Remove(key As Object) As Boolean Implements IDictionary(Of Object, Boolean).Remove
        Dim removed As Boolean
        SyncLock _syncRoot
            removed = _inner.Remove(key)
        End SyncLock
        ' The file is rewritten only when an entry was actually removed.
        If removed Then Persist()
        Return removed
    End Function

    Public Function Remove(item As KeyValuePair(Of Object, Boolean)) As Boolean Implements IDictionary(Of Object, Boolean).Remove
        Dim removed As Boolean
        SyncLock _syncRoot
            removed = CType(_inner, ICollection(Of KeyValuePair(Of Object, Boolean))).Remove(item)
        End SyncLock
        If removed Then Persist()
        Return removed
    End Function

    Public Sub Clear() Implements IDictionary(Of Object, Boolean).Clear
        SyncLock _syncRoot
            _inner.Clear()
        End SyncLock
        ' Persists even when the map was already empty, leaving an empty JSON object in the file.
        Persist()
    End Sub

    Public Function TryGetValue(key As Object, ByRef value As Boolean) As Boolean Implements IDictionary(Of Object, Boolean).TryGetValue
        SyncLock _syncRoot
            Return _inner.TryGetValue(key, value)
        End SyncLock
    End Function

    Public Sub CopyTo(array() As KeyValuePair(Of Object, Boolean), arrayIndex As Integer) Implements IDictionary(Of Object, Boolean).CopyTo
        SyncLock _syncRoot
            CType(_inner, ICollection(Of KeyValuePair(Of Object, Boolean))).CopyTo(array, arrayIndex)
        End SyncLock
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of Object, Boolean)) Implements IDictionary(Of Object, Boolean).GetEnumerator
        ' Return a snapshot enumerator to avoid enumerator issues while other threads modify the dictionary
        SyncLock _syncRoot
            ' The snapshot is taken under the lock, so enumeration sees a fixed copy while other
            ' threads keep changing the store.
            Dim snapshot As New List(Of KeyValuePair(Of Object, Boolean))(_inner)
            Return snapshot.GetEnumerator()
        End SyncLock
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' The non-generic enumerator forwards to the snapshot version.
        Return GetEnumerator()
    End Function

End Class
End Namespace
