' Wraps the browsable properties of one source object as PropertyEntry items and keeps three views
' of them: a master list sorted by the chosen order source, a flat filtered list in which expanded
' children follow their parent, and category groups built from that flat list. Rebuild recreates
' every entry from TypeDescriptor, then calls Sort and Refilter, in that order. The search and
' read-only setters only refilter, while changing the order source runs a full Rebuild. Events
' raised by entries are merged into one deferred refilter, and groups are updated in place, so
' bound views keep the same group objects.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Threading

Public NotInheritable Class PropertyEntryCollection
    Implements IDisposable

    Private ReadOnly _allEntries As New List(Of PropertyEntry)()
    Private ReadOnly _filtered As New ObservableCollection(Of PropertyEntry)()
    Private ReadOnly _groups As New ObservableCollection(Of PropertyCategoryGroup)()

    Private _searchText As String = String.Empty
    Private _searchInDescription As Boolean = False
    Private _showReadOnly As Boolean = True
    Private _orderSource As PropertyOrderSource = PropertyOrderSource.AttributeThenDeclaration
    Private _disposed As Boolean
    ''' <summary>
    ''' True while a deferred refilter is queued, so a burst of entry events produces only one
    ''' Refilter call.
    ''' </summary>
    Private _refilterPending As Boolean
    Public Sub New(source As Object)
        _Source = source
        Rebuild()
    End Sub
    Public ReadOnly Property Source As Object
    Public ReadOnly Property AllEntries As IReadOnlyList(Of PropertyEntry)
        Get
            Return _allEntries
        End Get
    End Property

    Public ReadOnly Property FilteredEntries As ObservableCollection(Of PropertyEntry)
        Get
            Return _filtered
        End Get
    End Property

    Public ReadOnly Property Groups As ObservableCollection(Of PropertyCategoryGroup)
        Get
            Return _groups
        End Get
    End Property

    Public Property SearchText As String
        Get
            Return _searchText
        End Get
        Set(value As String)
            ' A null value is stored as an empty string, so setting null while the text is already
            ' empty does not refilter.
            Dim v = If(value, String.Empty)
            If Not String.Equals(v, _searchText, StringComparison.Ordinal) Then
                _searchText = v
                Refilter()
            End If
        End Set
    End Property

    Public Property SearchInDescription As Boolean
        Get
            Return _searchInDescription
        End Get
        Set(value As Boolean)
            If value <> _searchInDescription Then
                _searchInDescription = value
                Refilter()
            End If
        End Set
    End Property

    Public Property ShowReadOnly As Boolean
        Get
            Return _showReadOnly
        End Get
        Set(value As Boolean)
            If value <> _showReadOnly Then
                _showReadOnly = value
                Refilter()
            End If
        End Set
    End Property

    Public Property PropertyOrderSource As PropertyOrderSource
        Get
            Return _orderSource
        End Get
        Set(value As PropertyOrderSource)
            ' Changing the order disposes and recreates every entry through Rebuild rather than
            ' just re-sorting the existing ones.
            If value <> _orderSource Then
                _orderSource = value
                Rebuild()
            End If
        End Set
    End Property

    Public Sub Rebuild()
        ' Old entries are disposed and unhooked before the list is cleared. With a null Source the
        ' lists end up empty and every group is removed.
        DisposeEntries()
        _allEntries.Clear()
        If Source IsNot Nothing Then
            Dim properties = TypeDescriptor.GetProperties(Source) ' 拿到属性（类似反射）

            Dim index As Integer = 0
            For Each p As PropertyDescriptor In properties
                ' Properties that are not browsable get no entry at all, so no filter setting can
                ' bring them back.
                If Not p.IsBrowsable Then Continue For

                Dim e As New PropertyEntry(Source, p)
                AddHandler e.IsVisibleChanged, AddressOf OnEntryIsVisibleChanged
                AddHandler e.StructureChanged, AddressOf OnEntryStructureChanged
                _allEntries.Add(e)
                index += 1
            Next
        End If
        Sort()
        Refilter()
    End Sub

    Private Sub OnEntryIsVisibleChanged(sender As Object, e As EventArgs)
        ScheduleRefilter()
    End Sub

    Private Sub OnEntryStructureChanged(sender As Object, e As EventArgs)
        ScheduleRefilter()
    End Sub

    Private Sub ScheduleRefilter()
        If _disposed OrElse _refilterPending Then Return
        _refilterPending = True
        ' FromThread returns Nothing when the current thread has no dispatcher, and in that case
        ' the refilter runs at once.
        Dim d = Dispatcher.FromThread(System.Threading.Thread.CurrentThread)
        If d Is Nothing Then
            _refilterPending = False
            Refilter()
        Else
            ' Queued at Background priority so several changes are handled together. The flag is
            ' cleared before the refilter runs, and a collection disposed in the meantime skips
            ' it.
            d.BeginInvoke(DispatcherPriority.Background,
                          Sub()
                              _refilterPending = False
                              If Not _disposed Then Refilter()
                          End Sub)
        End If
    End Sub

    Private Sub Sort()
        ' OrderEntries is lazy over _allEntries, so it is made into a list first; clearing the
        ' list before that would leave the result empty.
        Dim list = OrderEntries(_allEntries).ToList()
        _allEntries.Clear()
        _allEntries.AddRange(list)
    End Sub

    Private Function OrderEntries(source As IEnumerable(Of PropertyEntry)) As IEnumerable(Of PropertyEntry)
        If source Is Nothing Then Return Enumerable.Empty(Of PropertyEntry)()
        Select Case _orderSource
            Case PropertyOrderSource.Declaration
                Return source
            Case PropertyOrderSource.Alphabetical
                Return source.OrderBy(Function(e) e.DisplayName, StringComparer.CurrentCultureIgnoreCase)
            ' AttributeThenDeclaration sorts by Order and breaks ties by original position. For
            ' example, A(2), B(1), C(1) becomes B, C, A.
            Case Else
                Return source.Select(Function(e, idx) New With {.Entry = e, .Index = idx}) _
                               .OrderBy(Function(x) x.Entry.Order) _
                               .ThenBy(Function(x) x.Index) _
                               .Select(Function(x) x.Entry)
        End Select
    End Function

    ''' <summary>
    ''' Only top-level entries are tested against the search text. Children of a matching, expanded
    ''' entry are added directly after it, depth first, and are checked only for visibility and the
    ''' read-only setting.
    ''' </summary>
    Private Sub Refilter()
        _filtered.Clear()
        For Each e In _allEntries
            If MatchesFilter(e) Then
                _filtered.Add(e)

                AppendVisibleChildren(e)
            End If
        Next

        RebuildGroups()
    End Sub

    Private Sub AppendVisibleChildren(parent As PropertyEntry)
        ' Recursion stops at any entry that cannot expand or is collapsed, so hidden subtrees
        ' never reach the flat list.
        If parent Is Nothing OrElse Not parent.IsExpandable OrElse Not parent.IsExpanded Then Return

        Dim children = parent.Children
        If children Is Nothing OrElse children.Count = 0 Then Return

        For Each child In OrderEntries(children)
            If child Is Nothing Then Continue For
            If Not child.IsVisible Then Continue For

            If _showReadOnly OrElse Not child.IsReadOnly Then
                _filtered.Add(child)

                AppendVisibleChildren(child)
            End If
        Next
    End Sub

    Private Function MatchesFilter(entry As PropertyEntry) As Boolean
        If Not entry.IsVisible Then Return False
        If Not _showReadOnly AndAlso entry.IsReadOnly Then Return False

        Dim text = _searchText
        ' An empty search matches every visible entry that passes the read-only check.
        If String.IsNullOrEmpty(text) Then Return True

        Dim co = StringComparison.CurrentCultureIgnoreCase

        If entry.DisplayName.IndexOf(text, co) >= 0 Then
            Return True
        End If

        If entry.Category.IndexOf(text, co) >= 0 Then
            Return True
        End If

        ' The description is searched only when SearchInDescription is set; the display name and
        ' category are always searched, ignoring case.
        If _searchInDescription AndAlso entry.Description.IndexOf(text, co) >= 0 Then
            Return True
        End If

        Return False
    End Function

    Private Sub RebuildGroups()
        ' Each entry is grouped under the category of its top-level ancestor, so a child stays in
        ' its parent's group even when its own category differs. Groups are sorted by name,
        ' ignoring case.
        Dim ordered = _filtered.GroupBy(Function(e) GetTopLevelCategory(e), StringComparer.CurrentCultureIgnoreCase).OrderBy(Function(g) g.Key, StringComparer.CurrentCultureIgnoreCase).ToList()

        Dim existing As New Dictionary(Of String, PropertyCategoryGroup)(StringComparer.CurrentCultureIgnoreCase)

        For Each g In _groups
            Dim k = If(g.Name, String.Empty)
            ' If two groups share a name under this comparer, only the first is reused and the
            ' others are left for removal below.
            If Not existing.ContainsKey(k) Then
                existing.Add(k, g)
            End If
        Next

        Dim newGroups As New List(Of PropertyCategoryGroup)(ordered.Count)

        For Each key In ordered
            Dim name = If(key.Key, String.Empty)
            Dim g As PropertyCategoryGroup = Nothing
            ' An existing group is reused and its Items are refilled, so bindings to that group
            ' object survive a refilter.
            If existing.TryGetValue(name, g) Then
                existing.Remove(name)
                g.Items.Clear()
            Else
                g = New PropertyCategoryGroup(name)
            End If

            For Each it In key
                g.Items.Add(it)
            Next

            newGroups.Add(g)
        Next

        ' Groups that no longer have any entries are removed before reordering begins.
        For Each left As PropertyCategoryGroup In existing.Values
            _groups.Remove(left)
        Next

        ' Walking the target indexes from 0, each group is inserted or moved into place. For
        ' example, [B, A] with target [A, B] gives Move(1, 0) and then no change at i = 1.
        For i = 0 To newGroups.Count - 1
            Dim g = newGroups(i)
            Dim oldIndex = _groups.IndexOf(g)

            If oldIndex = -1 Then
                _groups.Insert(i, g)
            ElseIf oldIndex <> i Then
                _groups.Move(oldIndex, i)
            End If
        Next
    End Sub

    Private Shared Function GetTopLevelCategory(entry As PropertyEntry) As String
        Dim current = entry
        ' Follows Parent links up to the root entry, whose category names the group.
        While current IsNot Nothing AndAlso current.Parent IsNot Nothing
            current = current.Parent
        End While

        If current Is Nothing Then Return String.Empty
        Return current.Category
    End Function

    Private Sub DisposeEntries()
        For Each e In _allEntries
            ' Each step is wrapped separately, so a failure on one entry does not stop the others
            ' from being unhooked and disposed.
            Try
                RemoveHandler e.IsVisibleChanged, AddressOf OnEntryIsVisibleChanged
                RemoveHandler e.StructureChanged, AddressOf OnEntryStructureChanged
            Catch
            End Try
            Try
                e.Dispose()
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Entries refresh their text first; the sort and filter then run again so ordering and search
    ''' use the refreshed values.
    ''' </summary>
    Public Sub RefreshLocalization()
        For Each e In _allEntries
            e.RefreshLocalization()
        Next
        Sort()
        Refilter()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A second call does nothing. The _disposed flag also cancels any refilter still waiting
        ' on the dispatcher.
        If _disposed Then Return
        _disposed = True
        DisposeEntries()
        _allEntries.Clear()
        _filtered.Clear()
        _groups.Clear()
    End Sub
End Class
