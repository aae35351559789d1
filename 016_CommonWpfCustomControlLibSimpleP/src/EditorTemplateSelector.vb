Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Selects a <see cref="DataTemplate"/> for a given <see cref="PropertyEntry"/> based on type and attributes.
''' Falls back to framework-level resources and a standard <see cref="ResourceDictionary"/> embedded in the assembly.
''' 
''' Selection logic:
''' 
''' - Content inspection:
'''   1. If the item is a <see cref="PropertyEntry"/> carrying a <see cref="CustomEditorTemplateAttribute"/>,
'''      the attribute's <c>TemplateKey</c> is used to resolve a custom template.
'''   2. If the property's value(type) is expandable, the <c>SimplePropertyGrid.Editor.ExpandableObject</c> template is used.
'''   3. If the property is read-only, the <c>SimplePropertyGrid.Editor.ReadOnly</c> template is used.
'''   4. If the normalized CLR type is bool, enum integer or number string DateTime color or an item descriptor is found then
'''      the corresponding template is used.
''' 
''' - Template Resolution:
'''   1. First, the presenter's <see cref="ResourceDictionary"/> (<see cref="EditorTemplates"/>) is searched
'''      for a <see cref="DataTemplate"/> keyed either by the resource name or a specific <see cref="Type"/>.
'''   2. If not found, the lookup delegates to <see cref="FrameworkElement.TryFindResource(Object)"/>
'''      of the current container, allowing for style- and window-level overrides.
'''   3. If still not resolved, the global <see cref="Application.Resources"/> are consulted.
''' </summary>
''' <remarks>
''' Resource keys follow the naming convention <c>SimplePropertyGrid.Editor.*</c>. Consumers can override 
''' individual templates by adding <see cref="DataTemplate"/> under these keys either in 
''' the presenter's inline <see cref="ResourceDictionary"/> <see cref="EditorTemplates"/>, 
''' app-global <see cref="Application.Resources"/>, or container <see cref="ResourceDictionary"/>.
''' </remarks>
Public NotInheritable Class EditorTemplateSelector

    Inherits DataTemplateSelector

    ''' <summary>
    ''' Default template keys.
    ''' </summary>
    Public Const KeyBoolean As String = "SimplePropertyGrid.Editor.Boolean"
    Public Const KeyString As String = "SimplePropertyGrid.Editor.String"
    Public Const KeyMultilineString As String = "SimplePropertyGrid.Editor.MultilineString"
    Public Const KeyInteger As String = "SimplePropertyGrid.Editor.Integer"
    Public Const KeyNumber As String = "SimplePropertyGrid.Editor.Number"
    Public Const KeyEnum As String = "SimplePropertyGrid.Editor.Enum"
    Public Const KeyItemsSource As String = "SimplePropertyGrid.Editor.ItemsSource"
    Public Const KeyDateTime As String = "SimplePropertyGrid.Editor.DateTime"
    Public Const KeyColor As String = "SimplePropertyGrid.Editor.Color"
    Public Const KeyExpandableObject As String = "SimplePropertyGrid.Editor.ExpandableObject"
    Public Const KeyReadOnly As String = "SimplePropertyGrid.Editor.ReadOnly"

    ''' <summary>
    ''' Inline <see cref="ResourceDictionary"/> used as the first lookup scope for editor templates.
    ''' </summary>
    Public Property EditorTemplates As ResourceDictionary

    ''' <summary>
    ''' Chooses a <see cref="DataTemplate"/> for a <see cref="PropertyEntry"/> produced from 
    ''' <paramref name="item"/> and <paramref name="container"/>.
    ''' Falls back to base implementation if the item is not a <see cref="PropertyEntry"/>.
    ''' </summary>
    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        ' Anything other than a PropertyEntry is left to the base selector.
        Dim entry As PropertyEntry = TryCast(item, PropertyEntry)
        If entry Is Nothing Then Return MyBase.SelectTemplate(item, container)

        Dim element As FrameworkElement = TryCast(container, FrameworkElement)

        'Check for custom editor template attribute and resolve it if a key is given
        Dim custom = entry.GetAttribute(Of CustomEditorTemplateAttribute)()
        ' A custom key that resolves to no DataTemplate falls through to the normal selection
        ' instead of returning Nothing.
        If custom IsNot Nothing AndAlso Not String.IsNullOrEmpty(custom.TemplateKey) Then
            Dim customTemplate = LookupTemplate(custom.TemplateKey, element)
            If customTemplate IsNot Nothing Then Return customTemplate
        End If

        ' Expandable is checked before read-only, so a read-only object property still gets
        ' the expandable editor.
        If entry.IsExpandable Then Return LookupTemplate(KeyExpandableObject, element)
        If entry.IsReadOnly Then Return LookupTemplate(KeyReadOnly, element)

        ' Check for direct type mapping in EditorTemplates
        Dim propertyType = entry.PropertyType
        ' Nullable types are unwrapped, so Nullable(Of Integer) selects the Integer editor.
        Dim normalized = If(Nullable.GetUnderlyingType(propertyType), propertyType)
        ' Type-keyed templates are looked up only in EditorTemplates, not in container or
        ' application resources. They override the string keys below but not the checks above.
        If EditorTemplates IsNot Nothing AndAlso EditorTemplates.Contains(normalized) Then
            Dim direct = TryCast(EditorTemplates(normalized), DataTemplate)
            If direct IsNot Nothing Then Return direct
        End If

        Dim key As String
        ' An items source wins over the type, so an enum or string with an items source gets
        ' the ItemsSource editor. Types not matched below, such as Char, fall back to the
        ' ReadOnly editor.
        If entry.HasItemsSource Then
            key = KeyItemsSource
        ElseIf normalized Is GetType(Boolean) Then
            key = KeyBoolean
        ElseIf normalized.IsEnum Then
            key = KeyEnum
        ElseIf normalized Is GetType(String) Then
            key = If(entry.GetAttribute(Of MultilineAttribute)() IsNot Nothing, KeyMultilineString, KeyString)
        ElseIf normalized Is GetType(DateTime) Then
            key = KeyDateTime
        ElseIf normalized Is GetType(Color) Then
            key = KeyColor
        ElseIf IsIntegerType(normalized) Then
            key = KeyInteger
        ElseIf IsFloatingType(normalized) Then
            key = KeyNumber
        Else
            key = KeyReadOnly
        End If

        Return LookupTemplate(key, element)
    End Function

    ''' <summary>
    ''' Search order is inline dictionary, then the container's resource tree, then application
    ''' resources. A resource under the key that is not a DataTemplate is skipped. Returns
    ''' Nothing when no scope has one.
    ''' </summary>
    Private Function LookupTemplate(key As Object, element As FrameworkElement) As DataTemplate

        If EditorTemplates IsNot Nothing AndAlso EditorTemplates.Contains(key) Then
            Dim fromInline = TryCast(EditorTemplates(key), DataTemplate)
            If fromInline IsNot Nothing Then Return fromInline
        End If

        If element IsNot Nothing Then
            Dim fromContainer = TryCast(element.TryFindResource(key), DataTemplate)
            If fromContainer IsNot Nothing Then Return fromContainer
        End If

        If Application.Current IsNot Nothing Then
            Dim fromApp = TryCast(Application.Current.TryFindResource(key), DataTemplate)
            If fromApp IsNot Nothing Then Return fromApp
        End If

        Return Nothing
    End Function

    Private Shared Function IsIntegerType(t As Type) As Boolean
        Return t Is GetType(Byte) OrElse t Is GetType(SByte) OrElse t Is GetType(Short) OrElse t Is GetType(UShort) OrElse
               t Is GetType(Integer) OrElse t Is GetType(UInteger) OrElse t Is GetType(Long) OrElse t Is GetType(ULong)
    End Function

    ''' <summary>
    ''' Decimal counts as floating here, so it gets the Number editor rather than the Integer
    ''' editor.
    ''' </summary>
    Private Shared Function IsFloatingType(t As Type) As Boolean
        Return t Is GetType(Single) OrElse t Is GetType(Double) OrElse t Is GetType(Decimal)
    End Function

End Class
