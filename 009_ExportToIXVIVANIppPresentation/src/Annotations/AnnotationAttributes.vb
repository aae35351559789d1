Namespace Annotations
''' <summary>
''' Attribute for parameters. The condition type is passed to the constructor and has a private
''' setter, so it cannot change after construction.
''' </summary>
<AttributeUsage(AttributeTargets.Parameter)>
Public NotInheritable Class AssertionConditionAttribute
    Inherits Attribute
    ''' <summary>
    ''' The argument is copied unchanged into ConditionType.
    ''' </summary>
    Public Sub New(conditionType__1 As AssertionConditionType)
        ConditionType = conditionType__1
    End Sub

    Public Property ConditionType() As AssertionConditionType
        Get
            Return m_ConditionType
        End Get
        Private Set(value As AssertionConditionType)
            m_ConditionType = value
        End Set
    End Property
    Private m_ConditionType As AssertionConditionType
End Class


''' <summary>
''' Do not use this attribute. It is obsolete and should be replaced
''' with ContractAnnotation("=> halt")
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
<Obsolete("Use [ContractAnnotation('=> halt')] instead")>
Public NotInheritable Class TerminatesProgramAttribute
    Inherits Attribute
End Class


''' <summary>
''' Indicates that a Linq method propogates nullity from source collection to result
''' </summary>  
<AttributeUsage(AttributeTargets.Method)>
Public NotInheritable Class LinqTunnelAttribute
    Inherits Attribute
End Class

''' <summary>
''' Indicates that a method does not invalidate collection or string
''' passed as parameter when enumerating it, be it modification of the collection itself
''' or dereference of a string
'''
''' Used with standard BCL types only
''' </summary>  
<AttributeUsage(AttributeTargets.Parameter)>
Public NotInheritable Class NoEnumerationAttribute
    Inherits Attribute
End Class


''' <summary>
''' Indicates that the value represents RegEx pattern
'''
''' <para>When specified on a string parameter, the code editor can check its content is not 
''' invalid RegEx and provide warnings if it is.</para>
''' </summary>
<AttributeUsage(AttributeTargets.Parameter)>
Public NotInheritable Class RegexPatternAttribute
    Inherits Attribute
End Class


''' <summary>
''' Indicates that the marked class represents an ASP.Net or XAML ItemsControl. This allows to
''' resolve the type of <c>Item</c> in data bound scenarios.
''' </summary>  
<AttributeUsage(AttributeTargets.Class)>
Public NotInheritable Class XamlItemsControlAttribute
    Inherits Attribute
End Class


''' <summary>
''' Indicates that the marked property binds items of an <see cref="XamlItemsControlAttribute"/>.
''' </summary>  
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class XamlItemBindingOfItemsControlAttribute
    Inherits Attribute
End Class


''' <summary>
''' Indicates that the marked class represents an ASP.Net control. 
''' </summary>
''' <param name="tagName__1"><c>TagName</c> of the control.</param>
''' <param name="controlType__2"><c>Type</c> of the control.</param>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public NotInheritable Class AspChildControlTypeAttribute
    Inherits Attribute
    ''' <summary>
    ''' Arguments come in the order tag name, then control type. AllowMultiple lets one class carry
    ''' several of these pairs.
    ''' </summary>
    Public Sub New(tagName__1 As String, controlType__2 As Type)
        TagName = tagName__1
        ControlType = controlType__2
    End Sub

    ''' <summary>
    ''' Only the constructor sets ControlType and TagName, so both stay fixed once the attribute is
    ''' built.
    ''' </summary>
    Public Property ControlType() As Type
        Get
            Return m_ControlType
        End Get
        Private Set(value As Type)
            m_ControlType = value
        End Set
    End Property
    Private m_ControlType As Type
    Public Property TagName() As String
        Get
            Return m_TagName
        End Get
        Private Set(value As String)
            m_TagName = value
        End Set
    End Property
    Private m_TagName As String
End Class

''' <summary>
''' Indicates that the marked method is usinf some Asp.Net databinding mechanism
''' (e.g. <c>DataSource</c> control property)
''' </summary>  
<AttributeUsage((AttributeTargets.Method Or AttributeTargets.Property))>
Public NotInheritable Class AspDataFieldAttribute
    Inherits Attribute
End Class


''' <summary>
''' Applies to the same targets as AspDataFieldAttribute: methods or properties.
''' </summary>
<AttributeUsage((AttributeTargets.Method Or AttributeTargets.Property))>
Public NotInheritable Class AspDataFieldsAttribute
    Inherits Attribute
End Class

''' <summary>
''' Indicates that a property refers to a server-side HTML control.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class AspMethodPropertyAttribute
    Inherits Attribute
End Class


''' <param name="attribute__1">Specify the attribute this method is requiring</param>  
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public NotInheritable Class AspRequiredAttributeAttribute
    Inherits System.Attribute
    ''' <summary>
    ''' The parameter is marked NotNull, so analysis tools expect a value to be passed here.
    ''' </summary>
    Public Sub New(<NotNull> attribute__1 As String)
        Attribute = attribute__1
    End Sub

    ''' <summary>
    ''' The brackets escape the identifier, so the property can share the name of the base type
    ''' Attribute.
    ''' </summary>
    Public Property [Attribute]() As String
        Get
            Return m_Attribute
        End Get
        Private Set(value As String)
            m_Attribute = value
        End Set
    End Property
    Private m_Attribute As String
End Class

''' <summary>
''' Indicates that the property could be used in data binding
''' </summary>  
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class AspTypePropertyAttribute
    Inherits Attribute
    ''' <summary>
    ''' The flag is fixed at construction and applies only to properties.
    ''' </summary>
    Public Sub New(createConstructorReferences__1 As Boolean)
        CreateConstructorReferences = createConstructorReferences__1
    End Sub

    Public Property CreateConstructorReferences() As Boolean
        Get
            Return m_CreateConstructorReferences
        End Get
        Private Set(value As Boolean)
            m_CreateConstructorReferences = value
        End Set
    End Property
    Private m_CreateConstructorReferences As Boolean
End Class


''' <summary>
''' Add this namespace to to view 
''' </summary>  
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
Public NotInheritable Class RazorImportNamespaceAttribute
    Inherits Attribute
    ''' <summary>
    ''' Assembly-level and AllowMultiple. Each instance names one namespace, so several namespaces
    ''' need several attributes.
    ''' </summary>
    Public Sub New(name__1 As String)
        Name = name__1
    End Sub

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Private Set(value As String)
            m_Name = value
        End Set
    End Property
    Private m_Name As String
End Class

''' <summary>
''' Injected object 
''' </summary>  
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
Public NotInheritable Class RazorInjectionAttribute
    Inherits Attribute
    ''' <summary>
    ''' Arguments come in the order type, then field name. The type is stored as a string, not as a
    ''' Type object.
    ''' </summary>
    Public Sub New(type__1 As String, fieldName__2 As String)
        Type = type__1
        FieldName = fieldName__2
    End Sub

    Public Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Private Set(value As String)
            m_FieldName = value
        End Set
    End Property
    Private m_FieldName As String
    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Private Set(value As String)
            m_Type = value
        End Set
    End Property
    Private m_Type As String
End Class

''' <summary>
''' Razor section 
''' </summary>  
<AttributeUsage(AttributeTargets.Method)>
Public NotInheritable Class RazorHelperCommonAttribute
    Inherits Attribute
End Class


''' <summary>
''' Applies only to properties, unlike the method-level Razor attributes around it.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public NotInheritable Class RazorLayoutAttribute
    Inherits Attribute
End Class

''' <summary>
''' Razor attribute
''' </summary>  
<AttributeUsage(AttributeTargets.Method)>
Public NotInheritable Class RazorWriteLiteralMethodAttribute
    Inherits Attribute
End Class


''' <summary>
''' Razor attribute
''' </summary>  
<AttributeUsage(AttributeTargets.Method)>
Public NotInheritable Class RazorWriteMethodAttribute
    Inherits Attribute
End Class

''' <summary>
''' Razor attribute
''' </summary>  
<AttributeUsage(AttributeTargets.Parameter)>
Public NotInheritable Class RazorWriteMethodParameterAttribute
    Inherits Attribute
End Class

''' <summary>
''' AttributeTargets.All allows it on any code element. The class name has no Attribute suffix, so
''' it is written in full as &lt;NoReorder&gt;.
''' </summary>
<System.AttributeUsage(System.AttributeTargets.All)> _
Public NotInheritable Class NoReorder
    Inherits Attribute
End Class

End Namespace
