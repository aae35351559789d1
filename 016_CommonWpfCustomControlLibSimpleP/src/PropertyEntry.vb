' Models one property of a live object as a row for a WPF property grid. It reads and writes the
' value through a PropertyDescriptor and re-raises the source's PropertyChanged as its own
' notifications. Attributes on the descriptor drive the rest: dependency and visibility rules
' recompute IsEnabled and IsVisible when the named sibling properties change, numeric attributes
' shape the spinner commands, and an items-source type supplies a lazily built choice list. When
' the value is an object or a collection, the entry lazily builds child entries, hands them its
' ancestor set to stop reference cycles, and bubbles their changes upward as StructureChanged.
' Each entry subscribes to its instance in the constructor and must be disposed to detach itself
' and any built children.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Represents a single row in a SimplePropertyGrid. Wraps a
''' System.ComponentModel.PropertyDescriptor and the instance it belongs to.
''' Values and children reflect the live state of the source.
''' </summary>
Public NotInheritable Class PropertyEntry
    Implements INotifyPropertyChanged, IDisposable

    ''' <summary>
    ''' Raised when the visibility of this entry changes.
    ''' </summary>
    Public Event IsVisibleChanged As EventHandler

    ''' <summary>
    ''' Raised when the visible tree shape changes, i.e. when this entry is
    ''' expanded or collapsed, when its cached children are rebuilt after an
    ''' external change, or when a child's visibility or structure changes.
    ''' Bubbled up from children.
    ''' </summary>
    Public Event StructureChanged As EventHandler

    ''' <summary>
    ''' The object whose property this row shows; for collection items it is the collection itself,
    ''' and it is also the sender whose PropertyChanged the entry listens to.
    ''' </summary>
    Private ReadOnly _instance As Object
    Private ReadOnly _descriptor As PropertyDescriptor
    ''' <summary>
    ''' Read once in the constructor; each attribute names a sibling property on the same instance
    ''' whose truthiness gates IsEnabled.
    ''' </summary>
    Private ReadOnly _dependencies As IReadOnlyList(Of DependsOnAttribute)
    Private ReadOnly _visibilityRules As IReadOnlyList(Of VisibleWhenAttribute)
    Private ReadOnly _itemsSourceAttribute As ItemsSourceAttribute
    ''' <summary>
    ''' Non-null whenever either a real ItemsSourceAttribute or a same-named foreign one supplied a
    ''' type; HasItemsSource and Items both key off this field rather than the attribute.
    ''' </summary>
    Private ReadOnly _itemsSourceType As Type
    ''' <summary>
    ''' Kept so Dispose can remove exactly the handler added in the constructor; Nothing when the
    ''' instance does not raise change notifications.
    ''' </summary>
    Private ReadOnly _sourceNotify As INotifyPropertyChanged
    ''' <summary>
    ''' Nothing for a root entry; children get their builder as parent and a depth one greater.
    ''' </summary>
    Private ReadOnly _parent As PropertyEntry
    Private ReadOnly _depth As Integer

    ''' <summary>Set of objects already represented by ancestor entries (cycle guard).</summary>
    Private ReadOnly _ancestors As HashSet(Of Object)

    ' Reference equality for the cycle guard - independent of the target's
    ' Equals/GetHashCode, which a nested object may override.
    Private Shared ReadOnly _refEq As IEqualityComparer(Of Object) = ReferenceEqualityComparer.Instance

    ''' <summary>
    ''' Both flags start True, so the constructor's recompute calls only raise notifications when a
    ''' rule turns the row off.
    ''' </summary>
    Private _isEnabled As Boolean = True
    Private _isVisible As Boolean = True
    ''' <summary>
    ''' Cached item list; Nothing means not built yet, and RefreshLocalization resets it to force a
    ''' rebuild.
    ''' </summary>
    Private _items As IReadOnlyList(Of ItemDescriptor)
    Private _disposed As Boolean

    ' Guards re-entrant local writes: when the entry itself sets the bound property,
    ' the source raises PropertyChanged and we must not echo it back as a change to
    ' the same property.
    Private _isWritingValue As Boolean

    ' Backing for Children when this entry represents an expandable sub-object.
    Private _children As IReadOnlyList(Of PropertyEntry)
    ''' <summary>
    ''' Stays as set when children are invalidated, so a rebuilt subtree of an expanded entry shows
    ''' again on the next Children read.
    ''' </summary>
    Private _isExpanded As Boolean
    ''' <summary>
    ''' Nothing means IsExpandable must be recomputed; an external change to this property clears
    ''' it.
    ''' </summary>
    Private _isExpandableCached As Boolean?

    ' Simple view-model commands.
    Private _incrementCommand As PropertyEntryRelayCommand
    ''' <summary>
    ''' Created lazily by their properties; RecomputeIsEnabled uses the null-conditional call
    ''' because a command may never have been requested.
    ''' </summary>
    Private _decrementCommand As PropertyEntryRelayCommand
    Private _resetCommand As PropertyEntryRelayCommand

    ''' <summary>Creates a root entry for the given instance and property.</summary>
    Public Sub New(ByVal instance As Object, ByVal descriptor As PropertyDescriptor)
        ' A root entry has no parent, depth 0 and no ancestors beyond its own instance.
        Me.New(instance, descriptor, Nothing, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Used by BuildPropertyChildren and BuildCollectionChildren, which pass their own ancestor set
    ''' so the chain grows by one object per level.
    ''' </summary>
    Friend Sub New(ByVal instance As Object, ByVal descriptor As PropertyDescriptor,
             ByVal parent As PropertyEntry, ByVal depth As Integer,
             ByVal ancestors As IEnumerable(Of Object))
        If instance Is Nothing Then Throw New ArgumentNullException(NameOf(instance))
        If descriptor Is Nothing Then Throw New ArgumentNullException(NameOf(descriptor))

        Me._instance = instance
        Me._descriptor = descriptor
        Me._parent = parent
        ' A negative depth is clamped to 0 so indentation derived from Depth is never negative.
        Me._depth = If(depth < 0, 0, depth)

        ' Build the local ancestor set: the chain above us plus our own target,
        ' so a child whose value is its own grandparent is safely skipped.
        Me._ancestors = New HashSet(Of Object)(_refEq)

        ' The incoming set is copied rather than shared, so adding this entry's instance does not
        ' leak into siblings built from the same parent set.
        If ancestors IsNot Nothing Then
            For Each a In ancestors
                If a IsNot Nothing Then Me._ancestors.Add(a)
            Next
        End If
        ' Including the own instance means a child whose value is this same object, such as a
        ' property returning Me, is treated as a cycle by ComputeIsExpandable and BuildChildren.
        Me._ancestors.Add(instance)

        ' Materialised once; the lists are scanned on every source change, so the attribute
        ' collection is not queried again.
        Me._dependencies = descriptor.Attributes.OfType(Of DependsOnAttribute)().ToList()
        Me._visibilityRules = descriptor.Attributes.OfType(Of VisibleWhenAttribute)().ToList()
        Me._itemsSourceAttribute = descriptor.Attributes.OfType(Of ItemsSourceAttribute)().FirstOrDefault()

        ' An attribute with the same name but a different type (e.g. loaded from
        ' another assembly) is not found by OfType; resolve its items-source type
        ' reflectively instead.
        If Me._itemsSourceAttribute IsNot Nothing Then
            ' A matching attribute of the real type takes precedence; the reflective lookup only
            ' runs when none is found.
            Me._itemsSourceType = Me._itemsSourceAttribute.ItemsSourceType
        Else
            Me._itemsSourceType = ResolveForeignItemsSourceType(descriptor)
        End If

        ' The handler is attached here, so the source holds a reference to this entry until
        ' Dispose removes it.
        Me._sourceNotify = TryCast(instance, INotifyPropertyChanged)
        If Me._sourceNotify IsNot Nothing Then
            AddHandler Me._sourceNotify.PropertyChanged, AddressOf OnSourcePropertyChanged
        End If

        ' Evaluated immediately so the first read reflects the rules; no parent has subscribed to
        ' IsVisibleChanged yet, so only later flips reach the tree.
        RecomputeIsEnabled()
        RecomputeIsVisible()
    End Sub

    Public ReadOnly Property Instance As Object
        Get
            Return Me._instance
        End Get
    End Property
    Public ReadOnly Property Descriptor As PropertyDescriptor
        Get
            Return Me._descriptor
        End Get
    End Property
    Public ReadOnly Property Parent As PropertyEntry
        Get
            Return Me._parent
        End Get
    End Property
    Public ReadOnly Property Depth As Integer
        Get
            Return Me._depth
        End Get
    End Property

    ''' <summary>True when this entry can be expanded (its value is an expandable reference type).</summary>
    Public ReadOnly Property IsExpandable As Boolean
        Get
            ' The first read computes and caches; later reads return the cached answer even if the
            ' value has changed without a notification.
            If Not Me._isExpandableCached.HasValue Then Me._isExpandableCached = ComputeIsExpandable()
            Return Me._isExpandableCached.Value
        End Get
    End Property

    ''' <summary>True when this entry's children are visible.</summary>
    Public Property IsExpanded As Boolean
        Get
            Return Me._isExpanded
        End Get
        Set(ByVal value As Boolean)
            ' Setting the current value again raises nothing, which avoids needless
            ' StructureChanged rebuilds.
            If value = Me._isExpanded Then Return
            ' Expanding a non-expandable entry is ignored, but collapsing is always allowed, so an
            ' entry that lost expandability can still be closed.
            If value AndAlso Not Me.IsExpandable Then Return
            Me._isExpanded = value
            RaisePropertyChanged(NameOf(IsExpanded))
            ' Expanding/collapsing changes the set of visible rows in the flat list.
            RaiseStructureChanged()
        End Set
    End Property

    ''' <summary>Child entries when this entry is expandable; Nothing otherwise.</summary>
    Public ReadOnly Property Children As IReadOnlyList(Of PropertyEntry)
        Get
            ' Returns Nothing, not an empty list, for a leaf, letting callers tell leaves from
            ' expandable entries with no children.
            If Not Me.IsExpandable Then Return Nothing
            ' Children are built on first access and then reused until an external change to this
            ' property invalidates them.
            If Me._children Is Nothing Then Me._children = BuildChildren()
            Return Me._children
        End Get
    End Property

    Public ReadOnly Property PropertyName As String
        Get
            Return Me._descriptor.Name
        End Get
    End Property
    Public ReadOnly Property PropertyType As Type
        Get
            Return Me._descriptor.PropertyType
        End Get
    End Property

    ''' <summary>Display name with fallback to the property name.</summary>
    Public ReadOnly Property DisplayName As String
        Get
            ' Both Nothing and an empty display name fall back to the raw property name.
            If Not String.IsNullOrEmpty(Me._descriptor.DisplayName) Then Return Me._descriptor.DisplayName
            Return Me._descriptor.Name
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            ' Nothing from the descriptor becomes an empty string so bindings never receive a
            ' null.
            Return If(Me._descriptor.Description, String.Empty)
        End Get
    End Property

    Public ReadOnly Property Category As String
        Get
            Return If(Me._descriptor.Category, String.Empty)
        End Get
    End Property

    Public ReadOnly Property Order As Integer
        Get
            ' The order is looked up on every read; without the attribute the result is
            ' Integer.MaxValue, so such entries sort after every attributed one in an ascending
            ' sort.
            Dim o As PropertyOrderAttribute = Me._descriptor.Attributes.OfType(Of PropertyOrderAttribute)().FirstOrDefault()
            If o IsNot Nothing Then Return o.Order
            Return Integer.MaxValue
        End Get
    End Property

    Public ReadOnly Property IsBrowsable As Boolean
        Get
            Return Me._descriptor.IsBrowsable
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return Me._descriptor.IsReadOnly
        End Get
    End Property

    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return Me._isEnabled
        End Get
    End Property

    Public ReadOnly Property IsVisible As Boolean
        Get
            Return Me._isVisible
        End Get
    End Property

    ''' <summary>True if this property is declared to be populated via an ItemsSourceAttribute.</summary>
    Public ReadOnly Property HasItemsSource As Boolean
        Get
            Return Me._itemsSourceType IsNot Nothing
        End Get
    End Property

    ''' <summary>Items provided by the ItemsSource instance; computed lazily.</summary>
    Public ReadOnly Property Items As IReadOnlyList(Of ItemDescriptor)
        Get
            ' Without an items-source type there is no list at all, as opposed to an empty one.
            If Me._itemsSourceType Is Nothing Then Return Nothing
            ' Built once and cached, including an empty result after a failure, so a failing
            ' source is not retried until RefreshLocalization clears the cache.
            If Me._items Is Nothing Then Me._items = BuildItems()
            Return Me._items
        End Get
    End Property

    Private Function BuildItems() As IReadOnlyList(Of ItemDescriptor)
        Try
            ' A new source instance is created per build, which needs a parameterless constructor;
            ' any exception from here down yields an empty list.
            Dim source As Object = Activator.CreateInstance(Me._itemsSourceType)
            If source Is Nothing Then Return Array.Empty(Of ItemDescriptor)()
            Dim typed As IItemsSource = TryCast(source, IItemsSource)
            If typed IsNot Nothing Then
                Dim result As IEnumerable(Of ItemDescriptor) = typed.GetValues()
                If result Is Nothing Then Return Array.Empty(Of ItemDescriptor)()
                ' Null descriptors from the source are dropped and the sequence is copied into a
                ' list, so later reads do not enumerate the source again.
                Return result.Where(Function(d) d IsNot Nothing).ToList()
            End If
            ' A source not implementing IItemsSource is read by convention instead of being
            ' rejected.
            Return ExtractForeignItems(source)
        Catch
            Return Array.Empty(Of ItemDescriptor)()
        End Try
    End Function

    ''' <summary>
    ''' Resolves the items-source type from an attribute that has the same name as
    ''' ItemsSourceAttribute but a distinct Type, reading its "Type" or
    ''' "ItemsSourceType" property reflectively.
    ''' </summary>
    Private Shared Function ResolveForeignItemsSourceType(ByVal descriptor As PropertyDescriptor) As Type
        ' Scans every attribute and returns the type from the first same-named foreign attribute
        ' that yields a non-null Type.
        For Each candidate As Attribute In descriptor.Attributes
            If candidate Is Nothing Then Continue For
            Dim attrType As Type = candidate.GetType()
            ' The real attribute type is skipped because the caller only reaches this path when
            ' OfType found none.
            If attrType Is GetType(ItemsSourceAttribute) Then Continue For
            ' Matching is by simple name with ordinal, case-sensitive comparison, so the namespace
            ' is ignored.
            If Not String.Equals(attrType.Name, NameOf(ItemsSourceAttribute), StringComparison.Ordinal) Then Continue For

            ' "Type" is tried before "ItemsSourceType"; a candidate with neither property is
            ' skipped.
            Dim propInfo As Reflection.PropertyInfo = attrType.GetProperty("Type")
            If propInfo Is Nothing Then propInfo = attrType.GetProperty("ItemsSourceType")
            If propInfo Is Nothing Then Continue For

            ' A property that exists but holds something other than a Type gives Nothing, and the
            ' scan moves on to the next attribute.
            Dim sourceType As Type = TryCast(propInfo.GetValue(candidate, Nothing), Type)
            If sourceType IsNot Nothing Then Return sourceType
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Extracts an item list from an items-source instance that does not implement
    ''' IItemsSource, by calling its parameterless GetValues() method reflectively
    ''' and reading each item's Value and DisplayName properties.
    ''' </summary>
    Private Shared Function ExtractForeignItems(ByVal instance As Object) As IReadOnlyList(Of ItemDescriptor)
        ' Only a public parameterless instance method named GetValues qualifies; without one the
        ' list is empty.
        Dim getValues As Reflection.MethodInfo = instance.GetType().GetMethod("GetValues", Type.EmptyTypes)
        If getValues Is Nothing Then Return Array.Empty(Of ItemDescriptor)()

        Dim result As Object = getValues.Invoke(instance, Nothing)

        Dim items As New List(Of ItemDescriptor)()
        Dim enumerable As IEnumerable = TryCast(result, IEnumerable)
        ' A non-enumerable or Nothing return yields an empty list rather than an error.
        If enumerable Is Nothing Then Return items

        For Each item As Object In enumerable
            If item Is Nothing Then Continue For
            Dim valueProp As Reflection.PropertyInfo = item.GetType().GetProperty("Value")
            Dim labelProp As Reflection.PropertyInfo = item.GetType().GetProperty("DisplayName")
            ' Items lacking either a Value or a DisplayName property are skipped, not added with
            ' placeholders.
            If valueProp Is Nothing OrElse labelProp Is Nothing Then Continue For

            Dim itemValue As Object = valueProp.GetValue(item, Nothing)
            Dim label As String = TryCast(labelProp.GetValue(item, Nothing), String)
            ' The label falls back to the value's ToString and then to an empty string; for
            ' example, a Nothing label with value 42 shows "42".
            items.Add(New ItemDescriptor(itemValue, If(label, If(itemValue IsNot Nothing, itemValue.ToString(), String.Empty))))
        Next
        Return items
    End Function

    ''' <summary>Current value (reflective get/set).</summary>
    Public Property Value As Object
        Get
            ' Getter exceptions are swallowed and read as Nothing, so a faulting property shows as
            ' empty instead of breaking the binding.
            Try
                Return Me._descriptor.GetValue(Me._instance)
            Catch
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Object)
            ' Writes to read-only descriptors are silently ignored and raise no notification.
            If Me._descriptor.IsReadOnly Then Return

            ' Set before SetValue so the PropertyChanged the source raises synchronously during
            ' the write is not echoed by OnSourcePropertyChanged; Finally clears it even when the
            ' write throws.
            Me._isWritingValue = True
            Try
                ' Conversion or write failures, such as an unknown enum name, are absorbed by the
                ' empty Catch and leave the source unchanged.
                Me._descriptor.SetValue(Me._instance, ConvertValue(value, Me._descriptor.PropertyType))
            Catch
            Finally
                Me._isWritingValue = False
            End Try

            ' Raised even after a failed write, so listeners re-read the getter and show the
            ' source's actual value.
            RaisePropertyChanged(NameOf(Value))
        End Set
    End Property

    ''' <summary>
    ''' Returns the first matching attribute or Nothing; the spinner, multiline and default-value
    ''' properties all go through it on each read.
    ''' </summary>
    Public Function GetAttribute(Of T As Attribute)() As T
        Return Me._descriptor.Attributes.OfType(Of T)().FirstOrDefault()
    End Function

    Public Function GetAttributes(Of T As Attribute)() As IEnumerable(Of T)
        Return Me._descriptor.Attributes.OfType(Of T)()
    End Function

    ' =====================================================================
    ' Numeric spinner support
    ' =====================================================================

    ''' <summary>True when this entry should render with the numeric spinner template.</summary>
    Public ReadOnly Property HasSpinner As Boolean
        Get
            ' Nullable numeric types also qualify because IsNumericType unwraps them.
            If Not IsNumericType(Me.PropertyType) Then Return False
            Dim spin As NumericIncrementAttribute = Me.GetAttribute(Of NumericIncrementAttribute)()
            ' A numeric property without the attribute still gets a spinner; only an explicit
            ' increment of 0 turns it off.
            If spin Is Nothing Then Return True
            Return spin.Increment <> 0
        End Get
    End Property

    ''' <summary>Increment used by the spinner buttons.</summary>
    Public ReadOnly Property NumericIncrement As Double
        Get
            Dim spin As NumericIncrementAttribute = Me.GetAttribute(Of NumericIncrementAttribute)()
            ' Without a usable attribute, integer types step by 1 and floating or Decimal types by
            ' 0.1.
            If spin IsNot Nothing AndAlso spin.Increment <> 0 Then Return spin.Increment
            Return If(IsIntegerType(Me.PropertyType), 1.0, 0.1)
        End Get
    End Property

    Public ReadOnly Property NumericMinimum As Double
        Get
            Dim r As NumericRangeAttribute = Me.GetAttribute(Of NumericRangeAttribute)()
            ' Without a range attribute the limits are the full Double range, so clamping in
            ' StepValue has no practical effect.
            Return If(r Is Nothing, Double.MinValue, r.Minimum)
        End Get
    End Property

    Public ReadOnly Property NumericMaximum As Double
        Get
            Dim r As NumericRangeAttribute = Me.GetAttribute(Of NumericRangeAttribute)()
            Return If(r Is Nothing, Double.MaxValue, r.Maximum)
        End Get
    End Property

    Public ReadOnly Property IncrementCommand As ICommand
        Get
            If Me._incrementCommand Is Nothing Then
                ' Both spinner commands are created once and share the same CanExecute test: a
                ' spinner, enabled, and writable.
                Me._incrementCommand = New PropertyEntryRelayCommand(
                    Sub(ByVal p As Object)
                        Me.StepValue(1)
                    End Sub,
                Function(ByVal p As Object) Me.HasSpinner AndAlso Me.IsEnabled AndAlso Not Me.IsReadOnly)
            End If
            Return Me._incrementCommand
        End Get
    End Property

    Public ReadOnly Property DecrementCommand As ICommand
        Get
            If Me._decrementCommand Is Nothing Then
                Me._decrementCommand = New PropertyEntryRelayCommand(
                    Sub(ByVal p As Object)
                        Me.StepValue(-1)
                    End Sub,
                Function(ByVal p As Object) Me.HasSpinner AndAlso Me.IsEnabled AndAlso Not Me.IsReadOnly)
            End If
            Return Me._decrementCommand
        End Get
    End Property

    Private Sub StepValue(ByVal direction As Integer)
        ' Rechecked here because Execute can be invoked without CanExecute being consulted first.
        If Not Me.HasSpinner OrElse Me.IsReadOnly Then Return

        Dim current As Double = 0
        Try
            ' A value that cannot be converted, including Nothing, counts as 0, so stepping up
            ' from an empty nullable gives the increment itself.
            current = System.Convert.ToDouble(Me.Value, CultureInfo.InvariantCulture)
        Catch
            current = 0
        End Try

        ' Only the sign of direction is used, so any positive argument steps by exactly one
        ' increment.
        Dim delta As Double = Me.NumericIncrement * Math.Sign(direction)
        Dim result As Double = current + delta
        ' Clamping happens before rounding; for example with range 0 to 10 and increment 1,
        ' stepping up from 10 stays at 10.
        result = Math.Min(Math.Max(result, Me.NumericMinimum), Me.NumericMaximum)

        ' Rounding to the increment's own precision removes floating-point noise; for example 0.1
        ' + 0.2 is 0.30000000000000004, and with increment 0.1 (one digit) it becomes 0.3.
        Dim displayDigits As Integer = GetDecimalDigits(Me.NumericIncrement)
        ' Math.Round accepts at most 15 digits, so an increment needing more is written unrounded.
        If displayDigits >= 0 AndAlso displayDigits <= 15 Then
            result = Math.Round(result, displayDigits, MidpointRounding.AwayFromZero)
        End If

        ' The setter converts the Double to the property type and raises the Value notification.
        Me.Value = result
        RaisePropertyChanged(NameOf(Value))
    End Sub

    Private Shared Function GetDecimalDigits(ByVal value As Double) As Integer
        ' NaN and infinity count as having no decimal digits.
        If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then Return 0

        ' The round-trip format gives the shortest text that reproduces the Double, which may use
        ' exponent notation for very small or large values.
        Dim formatted As String = Math.Abs(value).ToString("R", CultureInfo.InvariantCulture)
        Dim dot As Integer = formatted.IndexOf("."c)
        Dim exp As Integer = formatted.IndexOfAny(New Char() {"e"c, "E"c})
        If dot < 0 AndAlso exp < 0 Then Return 0

        ' Digits after the dot up to the exponent or end; for example "0.25" has its dot at 1 and
        ' length 4, giving 2.
        Dim digits As Integer = If(dot < 0, 0, (If(exp < 0, formatted.Length, exp)) - dot - 1)
        ' A negative exponent adds digits: "1.5E-07" has 1 digit after the dot, minus -7, giving
        ' 8; "1E-05" gives 0 minus -5, which is 5.
        If exp >= 0 Then
            Dim expValue As Integer = 0
            Integer.TryParse(formatted.Substring(exp + 1), NumberStyles.Integer, CultureInfo.InvariantCulture, expValue)
            digits -= expValue
        End If
        ' A positive exponent can push the count below zero, as with "1E+20" giving -20, which is
        ' treated as 0.
        If digits < 0 Then digits = 0

        Return digits
    End Function

    Private Shared Function IsNumericType(ByVal t As Type) As Boolean
        If t Is Nothing Then Return False
        ' Nullable types are judged by their underlying type, so Integer? counts as numeric.
        Dim underlying As Type = If(Nullable.GetUnderlyingType(t), t)
        Return IsIntegerType(underlying) OrElse underlying Is GetType(Single) OrElse underlying Is GetType(Double) OrElse underlying Is GetType(Decimal)
    End Function

    Private Shared Function IsIntegerType(ByVal t As Type) As Boolean
        If t Is Nothing Then Return False
        Dim underlying As Type = If(Nullable.GetUnderlyingType(t), t)
        Return underlying Is GetType(Byte) OrElse underlying Is GetType(SByte) OrElse underlying Is GetType(Int16) OrElse underlying Is GetType(UInt16) OrElse underlying Is GetType(Int32) OrElse underlying Is GetType(UInt32) OrElse underlying Is GetType(Int64) OrElse underlying Is GetType(UInt64)
    End Function

    ' =====================================================================
    ' Multiline string support
    ' =====================================================================

    Public ReadOnly Property MultilineMinLines As Integer
        Get
            Dim m As MultilineAttribute = Me.GetAttribute(Of MultilineAttribute)()
            ' Without the attribute the editor defaults to 3 minimum and 8 maximum lines.
            Return If(m Is Nothing, 3, m.MinLines)
        End Get
    End Property

    Public ReadOnly Property MultilineMaxLines As Integer
        Get
            Dim m As MultilineAttribute = Me.GetAttribute(Of MultilineAttribute)()
            Return If(m Is Nothing, 8, m.MaxLines)
        End Get
    End Property

    ' =====================================================================
    ' Reset to default
    ' =====================================================================

    Public ReadOnly Property HasDefaultValue As Boolean
        Get
            ' Presence alone counts, so a DefaultValueAttribute holding Nothing still enables
            ' reset.
            Return Me.GetAttribute(Of DefaultValueAttribute)() IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property DefaultValue As Object
        Get
            Dim d As DefaultValueAttribute = Me.GetAttribute(Of DefaultValueAttribute)()
            ' Returns the attribute's value as declared; the Value setter converts it to the
            ' property type when writing.
            Return If(d Is Nothing, Nothing, d.Value)
        End Get
    End Property

    Public ReadOnly Property ResetCommand As ICommand
        Get
            If Me._resetCommand Is Nothing Then
                Me._resetCommand = New PropertyEntryRelayCommand(
                    Sub(ByVal p As Object)
                        Me.ResetToDefault()
                    End Sub,
                Function(ByVal p As Object) Me.HasDefaultValue AndAlso Me.IsEnabled AndAlso Not Me.IsReadOnly)
            End If
            Return Me._resetCommand
        End Get
    End Property

    Private Sub ResetToDefault()
        ' Rechecked because Execute may be called while CanExecute would be false.
        If Not Me.HasDefaultValue OrElse Me.IsReadOnly Then Return
        ' A Nothing default written to a non-nullable value type becomes that type's default
        ' instance through ConvertValue, for example 0 for Integer.
        Me.Value = Me.DefaultValue
        RaisePropertyChanged(NameOf(Value))
    End Sub

    Private Sub OnSourcePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' Every source change can affect three independent things here: this row's value and
        ' subtree, its enabled state and its visibility.
        If e Is Nothing Then Return

        ' An empty or Nothing property name means all properties changed, so it is treated as a
        ' change to this property too.
        If String.IsNullOrEmpty(e.PropertyName) OrElse String.Equals(e.PropertyName, Me.PropertyName, StringComparison.Ordinal) Then
            ' Guard against a feedback loop: when we set Value locally the source
            ' will raise PropertyChanged for the same property. We must not echo
            ' that back as a value change. When a real external change happens we
            ' forward it as a value change.
            If Not Me._isWritingValue Then RaisePropertyChanged(NameOf(Value))

            ' External change may replace the inner object entirely, altering
            ' whether this entry is expandable and what it contains.
            If InvalidateChildren() OrElse Me._isExpandableCached.HasValue Then
                ' InvalidateChildren runs first because of its side effect; OrElse then only
                ' checks the cache when there were no children, so swapping the operands would
                ' skip disposal whenever a cached value existed.
                Me._isExpandableCached = Nothing
                RaisePropertyChanged(NameOf(IsExpandable))
                RaisePropertyChanged(NameOf(Children))
                ' Tree shape changed → tell the listeners to rebuild.
                RaiseStructureChanged()
            End If
        End If

        ' An empty name re-evaluates all rules, otherwise only when one of the dependencies names
        ' the changed property.
        If Me._dependencies.Count > 0 Then
            If String.IsNullOrEmpty(e.PropertyName) OrElse Me._dependencies.Any(Function(d) String.Equals(d.PropertyName, e.PropertyName, StringComparison.Ordinal)) Then
                RecomputeIsEnabled()
            End If
        End If

        ' Visibility is checked independently of enablement, so one change can flip both.
        If Me._visibilityRules.Count > 0 Then
            If String.IsNullOrEmpty(e.PropertyName) OrElse Me._visibilityRules.Any(Function(r) String.Equals(r.PropertyName, e.PropertyName, StringComparison.Ordinal)) Then
                RecomputeIsVisible()
            End If
        End If
    End Sub

    Private Sub RecomputeIsEnabled()
        Dim newValue As Boolean = True
        If Me._dependencies.Count > 0 Then
            ' All dependencies must be satisfied; a single falsy one disables the row.
            newValue = Me._dependencies.All(AddressOf EvaluateDependency)
        End If

        ' Notifications and CanExecuteChanged fire only on an actual flip, not on every
        ' re-evaluation.
        If newValue <> Me._isEnabled Then
            Me._isEnabled = newValue
            RaisePropertyChanged(NameOf(IsEnabled))

            ' Re-evaluate command CanExecute as IsEnabled has changed.
            Me._incrementCommand?.RaiseCanExecuteChanged()
            Me._decrementCommand?.RaiseCanExecuteChanged()
            Me._resetCommand?.RaiseCanExecuteChanged()
        End If
    End Sub

    Private Function EvaluateDependency(ByVal d As DependsOnAttribute) As Boolean
        ' The named property is looked up on the same instance each time, so rules only refer to
        ' siblings, not to parent or child objects.
        Dim dep As PropertyDescriptor = TypeDescriptor.GetProperties(Me._instance)(d.PropertyName)
        ' A misnamed dependency does not disable the row.
        If dep Is Nothing Then Return True

        Dim v As Object = Nothing
        Try
            v = dep.GetValue(Me._instance)
        Catch
            ' A dependency whose getter throws also counts as satisfied.
            Return True
        End Try

        Dim truthy As Boolean = IsTruthy(v)
        ' InvertCondition flips the test; for example a Boolean dependency set to False enables
        ' the row only when inverted.
        Return If(d.InvertCondition, Not truthy, truthy)
    End Function

    Private Sub RecomputeIsVisible()
        Dim newValue As Boolean = True
        If Me._visibilityRules.Count > 0 Then
            newValue = Me._visibilityRules.All(AddressOf EvaluateVisibility)
        End If

        If newValue <> Me._isVisible Then
            Me._isVisible = newValue
            RaisePropertyChanged(NameOf(IsVisible))
            RaiseEvent IsVisibleChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Function EvaluateVisibility(ByVal r As VisibleWhenAttribute) As Boolean
        Dim dep As PropertyDescriptor = TypeDescriptor.GetProperties(Me._instance)(r.PropertyName)
        If dep Is Nothing Then Return True

        Dim v As Object = Nothing
        Try
            v = dep.GetValue(Me._instance)
        Catch
            Return True
        End Try

        ' Object.Equals needs matching boxed types, so an Integer 1 does not equal a Long 1 in the
        ' Equal and NotEqual cases.
        Select Case r.Match
            Case VisibleWhenMatch.Equal
                Return Object.Equals(v, r.ExpectedValue)
            Case VisibleWhenMatch.NotEqual
                Return Not Object.Equals(v, r.ExpectedValue)
            Case VisibleWhenMatch.Truthy
                Return IsTruthy(v)
        End Select

        ' Any match value not handled above leaves the row visible.
        Return True
    End Function

    Private Shared Function IsTruthy(ByVal value As Object) As Boolean
        ' Nothing is falsy, Booleans use their own value, and strings are truthy when non-empty,
        ' so "0" and "False" as text are truthy.
        If value Is Nothing Then Return False
        If TypeOf value Is Boolean Then Return CBool(value)
        If TypeOf value Is String Then Return Not String.IsNullOrEmpty(CStr(value))
        Try
            ' Other values are truthy when their numeric value is non-zero; for example 0.0 and an
            ' enum with value 0 are falsy.
            Return System.Convert.ToDouble(value, CultureInfo.InvariantCulture) <> 0
        Catch
            ' Values that cannot be converted to Double, such as arbitrary objects, count as
            ' truthy.
            Return True
        End Try
    End Function

    Private Shared Function ConvertValue(ByVal value As Object, ByVal targetType As Type) As Object
        If targetType Is Nothing Then Return value
        If value Is Nothing Then
            ' Nothing for a non-nullable value type becomes its default instance, because the
            ' descriptor could not store Nothing there.
            If targetType.IsValueType AndAlso Nullable.GetUnderlyingType(targetType) Is Nothing Then
                Return Activator.CreateInstance(targetType)
            End If
            Return Nothing
        End If

        Dim underlying As Type = If(Nullable.GetUnderlyingType(targetType), targetType)
        ' A value already of the target or underlying type is passed through without conversion.
        If underlying.IsInstanceOfType(value) Then Return value
        ' Enum names parse case-insensitively; the parse is outside the Try, so an unknown name
        ' throws to the caller.
        If underlying.IsEnum AndAlso TypeOf value Is String Then Return [Enum].Parse(underlying, CStr(value), True)

        Try
            ' Converts with the current culture, unlike the invariant culture used when reading
            ' numbers for the spinner and truthiness.
            Return System.Convert.ChangeType(value, underlying, CultureInfo.CurrentCulture)
        Catch
            ' On failure the original value is returned unchanged, leaving the descriptor to
            ' accept or reject it.
            Return value
        End Try
    End Function

    ''' <summary>Raises PropertyChanged for the localized texts, e.g. after the UI culture changed.</summary>
    Public Sub RefreshLocalization()
        ' Clearing the cache makes the next Items read create a new source and re-read its labels.
        Me._items = Nothing

        RaisePropertyChanged(NameOf(DisplayName))
        RaisePropertyChanged(NameOf(Description))
        RaisePropertyChanged(NameOf(Category))
        If Me._itemsSourceType IsNot Nothing Then RaisePropertyChanged(NameOf(Items))

        ' Only children already built are refreshed; unbuilt ones read current texts when first
        ' created.
        If Me._children IsNot Nothing Then
            For Each c As PropertyEntry In Me._children
                c.RefreshLocalization()
            Next
        End If
    End Sub

    ''' <summary>Detaches this entry (and all descendants) from external events.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The flag is set first, so repeated or re-entrant calls do nothing.
        If Me._disposed Then Return
        Me._disposed = True
        ' Removing the handler releases the source's reference to this entry.
        If Me._sourceNotify IsNot Nothing Then
            RemoveHandler Me._sourceNotify.PropertyChanged, AddressOf OnSourcePropertyChanged
        End If
        ' Recursively disposes built descendants, so disposing the root detaches the whole tree.
        DisposeChildren()
    End Sub

    Private Function ComputeIsExpandable() As Boolean
        Dim expandable As ExpandableObjectAttribute = Me.GetAttribute(Of ExpandableObjectAttribute)()
        ' An explicit ExpandableObjectAttribute wins over every other rule, including the template
        ' and the type checks below.
        If expandable IsNot Nothing Then Return expandable.IsExpandable

        ' A custom template implies the consumer is bypassing the framework's
        ' built-in rendering of this property, so suppress the expand glyph.
        If Me.GetAttribute(Of CustomEditorTemplateAttribute)() IsNot Nothing Then Return False

        ' A property with a choice list is edited as a single value, never expanded.
        If Me.HasItemsSource Then Return False

        Dim t As Type = Me.PropertyType
        If t Is Nothing Then Return False
        Dim underlying As Type = If(Nullable.GetUnderlyingType(t), t)
        If underlying.IsPrimitive Then Return False
        If underlying.IsEnum Then Return False
        ' Types in the shared set below, such as String, Guid and Object, never expand, whatever
        ' the runtime value.
        If _expandBlacklist.Contains(underlying) Then Return False
        ' Any brush type is treated as a leaf.
        If GetType(Brush).IsAssignableFrom(underlying) Then Return False

        Dim current As Object = SafeGetValue()
        ' With no current value the decision falls back to the declared type, so a Nothing
        ' sub-object can still show an expand glyph.
        If current Is Nothing Then Return TypeHasBrowsableProperties(underlying)
        ' A value that is this entry's instance or any ancestor's is a reference cycle and is not
        ' expandable.
        If _ancestors IsNot Nothing AndAlso _ancestors.Contains(current) Then Return False

        ' Any non-null enumerable value expands, even an empty one.
        If TypeOf current Is IEnumerable Then Return True

        Try
            ' Otherwise the value expands only when it has at least one browsable property; errors
            ' from the type descriptor mean not expandable.
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(current)
            For Each candidate As PropertyDescriptor In props
                If candidate.IsBrowsable Then Return True
            Next
        Catch
            Return False
        End Try

        Return False
    End Function

    Private Shared Function TypeHasBrowsableProperties(ByVal type As Type) As Boolean
        If type Is Nothing Then Return False
        ' String is excluded explicitly because it implements IEnumerable and would otherwise
        ' count as a collection.
        If type Is GetType(String) Then Return False
        ' Any collection type counts as expandable without inspecting its properties.
        If GetType(IEnumerable).IsAssignableFrom(type) Then Return True

        Try
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(type)
            For Each candidate As PropertyDescriptor In props
                If candidate.IsBrowsable Then Return True
            Next
        Catch
            Return False
        End Try

        Return False
    End Function

    ''' <summary>Builds the child collection for this entry based on its current value.</summary>
    Private Function BuildChildren() As IReadOnlyList(Of PropertyEntry)
        Dim current As Object = SafeGetValue()
        ' A Nothing value gives an empty list, not Nothing, so Children stays distinct from the
        ' leaf case.
        If current Is Nothing Then Return Array.Empty(Of PropertyEntry)()

        ' Same cycle test as ComputeIsExpandable, repeated because the value may have changed
        ' since that answer was cached.
        If Me._ancestors IsNot Nothing AndAlso Me._ancestors.Contains(current) Then Return Array.Empty(Of PropertyEntry)()

        ' Collections are checked before ordinary properties, so a collection type with its own
        ' properties shows its items, not those properties.
        If TypeOf current Is IEnumerable Then Return BuildCollectionChildren(CType(current, IEnumerable))

        Return BuildPropertyChildren(current)
    End Function

    Private Function BuildPropertyChildren(ByVal v As Object) As IReadOnlyList(Of PropertyEntry)
        Dim list As New List(Of PropertyEntry)()
        Try
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(v)
            For Each d As PropertyDescriptor In props
                If Not d.IsBrowsable Then Continue For
                ' The child's instance is the sub-object, and it receives this entry's ancestor
                ' set, to which it adds the sub-object itself.
                Dim child As New PropertyEntry(v, d, Me, Me._depth + 1, Me._ancestors)
                ' Both handlers are removed again in DisposeChildren; a child's events reach this
                ' entry only through them.
                AddHandler child.IsVisibleChanged, AddressOf OnChildIsVisibleChanged
                AddHandler child.StructureChanged, AddressOf OnChildStructureChanged
                list.Add(child)
            Next
        Catch
            ' Any exception while reading the sub-object's properties discards the whole list in
            ' favour of an empty one.
            Return Array.Empty(Of PropertyEntry)()
        End Try
        Return list
    End Function

    Private Function BuildCollectionChildren(ByVal source As IEnumerable) As IReadOnlyList(Of PropertyEntry)
        Dim list As New List(Of PropertyEntry)()
        Try
            Dim i As Integer = 0
            For Each item In source
                ' Nothing items get Object as their type; the index still advances, so positions
                ' match the enumeration order.
                Dim t As Type = If(item Is Nothing, GetType(Object), item.GetType())
                ' Each item gets its own descriptor built from the collection type, its position
                ' and its runtime type.
                Dim d As New CollectionItemPropertyDescriptor(source.GetType(), i, t)
                ' Every item entry uses the collection as its instance, so each one listens to the
                ' collection's own PropertyChanged when it raises one.
                Dim child As New PropertyEntry(source, d, Me, Me._depth + 1, Me._ancestors)
                AddHandler child.IsVisibleChanged, AddressOf OnChildIsVisibleChanged
                AddHandler child.StructureChanged, AddressOf OnChildStructureChanged
                list.Add(child)
                i += 1
            Next
        Catch
            ' An exception during enumeration, such as a collection modified mid-loop, yields an
            ' empty list.
            Return Array.Empty(Of PropertyEntry)()
        End Try
        Return list
    End Function

    ''' <summary>Disposes and drops cached children; returns True if there were any.</summary>
    Private Function InvalidateChildren() As Boolean
        ' The return value tells OnSourcePropertyChanged whether a built subtree was discarded and
        ' the tree shape must be rebuilt.
        If Me._children Is Nothing Then Return False
        DisposeChildren()
        Me._children = Nothing
        Return True
    End Function

    Private Sub DisposeChildren()
        If Me._children Is Nothing Then Return
        ' Each step is guarded separately so a failing child does not stop the remaining children
        ' from being detached and disposed.
        For Each c In Me._children
            Try
                RemoveHandler c.IsVisibleChanged, AddressOf OnChildIsVisibleChanged
                RemoveHandler c.StructureChanged, AddressOf OnChildStructureChanged
            Catch
            End Try
            Try
                c.Dispose()
            Catch
            End Try
        Next
        Me._children = Nothing
    End Sub

    Private Sub OnChildIsVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Row-level flip: the visible flat list has structurally changed too.
        RaiseStructureChanged()
    End Sub

    Private Sub OnChildStructureChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Children rebuilt → bubble up.
        RaiseStructureChanged()
    End Sub

    Private Sub RaiseStructureChanged()
        ' Each level raises with itself as sender, so listeners on the root see the root
        ' regardless of which descendant changed.
        RaiseEvent StructureChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Reads the current value, swallowing all exceptions.</summary>
    Private Function SafeGetValue() As Object
        ' Same swallowing as the Value getter, used by the expansion logic to avoid raising Value
        ' notifications.
        Try
            Return Me._descriptor.GetValue(Me._instance)
        Catch
            Return Nothing
        End Try
    End Function

    Private Sub RaisePropertyChanged(ByVal propertyName As String)
        ' A new argument object is created per call; IsExpanded, Value, IsEnabled, IsVisible and
        ' the localized texts all go through here.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Declared last but used throughout; subscribers include both the bindings and, for the source
    ''' instance, nothing else in this type.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' Types whose instances have no meaningful browsable children to expand.
    Private Shared ReadOnly _expandBlacklist As New HashSet(Of Type) From {
    GetType(String),
    GetType(Decimal),
    GetType(Date),
    GetType(DateTimeOffset),
    GetType(TimeSpan),
    GetType(Guid),
    GetType(Uri),
    GetType(Type),
    GetType(Object),
    GetType(Color)
}
End Class
