Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Defines a basic property descriptor for an item contained in an enumerable or list.
''' </summary>
Friend NotInheritable Class CollectionItemPropertyDescriptor
    Inherits PropertyDescriptor

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CollectionItemPropertyDescriptor"/> class.
    ''' </summary>
    ''' <param name="componentType">The type of the collection/list containing the item.</param>
    ''' <param name="index">The zero-based index of the item in the collection/list.</param>
    ''' <param name="propertyType">The type of the item.</param>
    Public Sub New(componentType As Type, index As Integer, propertyType As Type)
        ' The name is built with the invariant culture, so index 3 is always named "[3]"
        ' whatever the UI locale.
        MyBase.New(
            "[" & index.ToString(CultureInfo.InvariantCulture) & "]",
            Array.Empty(Of Attribute))

        ' A null type falls back to Object, so ComponentType and PropertyType never return
        ' Nothing.
        _componentType = If(componentType, GetType(Object))
        _propertyType = If(propertyType, GetType(Object))
        _index = index
    End Sub

#Region "Properties"

    ''' <summary>
    ''' The type of the collection/list containing the item.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentType As Type
        Get
            Return _componentType
        End Get
    End Property
    Private ReadOnly _componentType As Type

    ''' <summary>
    ''' The type of the item.
    ''' </summary>
    Public Overrides ReadOnly Property PropertyType As Type
        Get
            Return _propertyType
        End Get
    End Property
    Private ReadOnly _propertyType As Type

    ''' <summary>
    ''' Always true.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gets the value from the collection at the indexed location, if possible.
    ''' </summary>
    ''' <param name="component">An instance of <see cref="ComponentType"/>, cannot be <see langword="null"/>.</param>
    ''' <returns>The value from <paramref name="component"/> at the indexed location.</returns>
    Public Overrides Function GetValue(component As Object) As Object
        ' Lists are read by index. An out-of-range index returns Nothing, which cannot be told
        ' apart from a stored Nothing.
        Dim list = TryCast(component, IList)
        If list IsNot Nothing Then
            If _index >= 0 AndAlso _index < list.Count Then
                Return list(_index)
            End If
            Return Nothing
        End If

        ' Plain enumerables are walked from the start up to the index, so cost grows with the
        ' index. A component that is not enumerable yields Nothing.
        Dim enumerable = TryCast(component, IEnumerable)
        If enumerable Is Nothing Then
            Return Nothing
        End If

        Dim i = 0
        For Each obj In enumerable
            If i = _index Then
                Return obj
            End If
            i += 1
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the value in the collection at the indexed location, if possible.
    ''' </summary>
    ''' <param name="component">An instance of <see cref="ComponentType"/>, cannot be <see langword="null"/>.</param>
    ''' <param name="value">The value to set.</param>
    Public Overrides Sub SetValue(component As Object, value As Object)
        ' ReSharper disable once SuspiciousTypeConversion.Global
        Dim list = TryCast(component, IList)
        ' Writes only to resizable, writable lists, so arrays and read-only wrappers are left
        ' untouched. An out-of-range index is ignored silently.
        If list IsNot Nothing AndAlso Not list.IsFixedSize AndAlso Not list.IsReadOnly Then
            If _index >= 0 AndAlso _index < list.Count Then
                list(_index) = value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Never true.
    ''' </summary>
    ''' <param name="component">An instance of <see cref="ComponentType"/>, cannot be <see langword="null"/>.</param>
    ''' <returns><see langword="false"/></returns>
    Public Overrides Function CanResetValue(component As Object) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Does nothing because <see cref="CanResetValue"/> always returns <see langword="false"/>.
    ''' </summary>
    ''' <param name="component">An instance of <see cref="ComponentType"/>, cannot be <see langword="null"/>.</param>
    Public Overrides Sub ResetValue(component As Object)
    End Sub

    ''' <summary>
    ''' Always false.
    ''' </summary>
    ''' <param name="component">An instance of <see cref="ComponentType"/>, cannot be <see langword="null"/>.</param>
    ''' <returns><see langword="false"/></returns>
    Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
        Return False
    End Function

#End Region

#Region "Fields"

    Private ReadOnly _index As Integer

#End Region

End Class
