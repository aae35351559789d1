' Attributes and contracts that a source class puts on its properties to steer the
' SimplePropertyGrid: order, enabling, visibility, item lists and editors.

''' <summary>How PropertyEntryCollection orders its entries.</summary>
Public Enum PropertyOrderSource
    AttributeThenDeclaration
    Declaration
    Alphabetical
End Enum

''' <summary>How a VisibleWhenAttribute compares the value of the property it names.</summary>
Public Enum VisibleWhenMatch
    Equal
    NotEqual
    Truthy
End Enum

''' <summary>Position of the property in the grid; lower comes first.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class PropertyOrderAttribute
    Inherits Attribute

    Public Sub New(order As Integer)
        _Order = order
    End Sub

    Public ReadOnly Property Order As Integer
End Class

''' <summary>The property is enabled only while the named property is truthy (or falsy when inverted).</summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=True)>
Public NotInheritable Class DependsOnAttribute
    Inherits Attribute

    Public Sub New(propertyName As String)
        _PropertyName = propertyName
    End Sub

    Public ReadOnly Property PropertyName As String
    Public Property InvertCondition As Boolean
End Class

''' <summary>The property is shown only while the named property matches the condition.</summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=True)>
Public NotInheritable Class VisibleWhenAttribute
    Inherits Attribute

    Public Sub New(propertyName As String, match As VisibleWhenMatch, Optional expectedValue As Object = Nothing)
        _PropertyName = propertyName
        _Match = match
        _ExpectedValue = expectedValue
    End Sub

    Public ReadOnly Property PropertyName As String
    Public Shadows ReadOnly Property Match As VisibleWhenMatch
    Public ReadOnly Property ExpectedValue As Object
End Class

''' <summary>Gives the items of a pick list; the type implements IItemsSource.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class ItemsSourceAttribute
    Inherits Attribute

    Public Sub New(itemsSourceType As Type)
        _ItemsSourceType = itemsSourceType
    End Sub

    Public ReadOnly Property ItemsSourceType As Type
End Class

''' <summary>Source of the items of a pick list.</summary>
Public Interface IItemsSource
    Function GetValues() As IEnumerable(Of ItemDescriptor)
End Interface

''' <summary>Step of the numeric spinner; 0 turns the spinner off.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class NumericIncrementAttribute
    Inherits Attribute

    Public Sub New(increment As Double)
        _Increment = increment
    End Sub

    Public ReadOnly Property Increment As Double
End Class

''' <summary>Bounds of a numeric value.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class NumericRangeAttribute
    Inherits Attribute

    Public Sub New(minimum As Double, maximum As Double)
        _Minimum = minimum
        _Maximum = maximum
    End Sub

    Public ReadOnly Property Minimum As Double
    Public ReadOnly Property Maximum As Double
End Class

''' <summary>A string edited over several lines.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class MultilineAttribute
    Inherits Attribute

    Public Sub New(Optional minLines As Integer = 3, Optional maxLines As Integer = 8)
        _MinLines = minLines
        _MaxLines = maxLines
    End Sub

    Public ReadOnly Property MinLines As Integer
    Public ReadOnly Property MaxLines As Integer
End Class

''' <summary>Forces a property to be expandable or not.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class ExpandableObjectAttribute
    Inherits Attribute

    Public Sub New(Optional isExpandable As Boolean = True)
        _IsExpandable = isExpandable
    End Sub

    Public ReadOnly Property IsExpandable As Boolean
End Class

''' <summary>Names the resource key of the DataTemplate that edits the property.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class CustomEditorTemplateAttribute
    Inherits Attribute

    Public Sub New(templateKey As String)
        _TemplateKey = templateKey
    End Sub

    Public ReadOnly Property TemplateKey As String
End Class
