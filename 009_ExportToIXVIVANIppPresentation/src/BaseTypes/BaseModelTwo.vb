Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports CommunityToolkit.Mvvm.ComponentModel

Namespace BaseTypes
''' <summary>
''' Base of the edit models. After every property change all properties are checked against their
''' validation attributes; the messages are offered per property (INotifyDataErrorInfo) and IsOk
''' is True while there are none.
''' </summary>
Public MustInherit Class BaseModelTwo
    Inherits ObservableObject
    Implements INotifyDataErrorInfo

    ''' <summary>
    ''' Keys exist only for properties with at least one failed check, so Count is the number of
    ''' failing properties.
    ''' </summary>
    Private ReadOnly _Errors As New Dictionary(Of String, List(Of String))

    Public Sub New()
        ' This runs inside the base constructor, before a derived class's field initializers and
        ' constructor body, so overrides must not depend on those.
        InitCommands()
    End Sub

    Protected Overridable Sub InitCommands()
    End Sub

    ''' <summary>
    ''' This is called after each check, once ErrorsChanged has been raised for every affected
    ''' property.
    ''' </summary>
    Protected Overridable Sub OnErrorsCollected()
    End Sub

    Public ReadOnly Property IsOk As Boolean
        Get
            Return _Errors.Count = 0
        End Get
    End Property

    Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
        Get
            Return _Errors.Count > 0
        End Get
    End Property

    Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

    Public Function GetErrors(propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
        ' An unknown name or Nothing yields an empty list, never Nothing.
        If propertyName IsNot Nothing AndAlso _Errors.ContainsKey(propertyName) Then Return _Errors(propertyName)
        Return New List(Of String)
    End Function

    Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' A change notice for IsOk does not start another check, so raising it from
        ' OnErrorsCollected does not recurse.
        If e.PropertyName <> NameOf(IsOk) Then CollectErrors()
    End Sub

    Private Sub CollectErrors()
        ' The previous keys are kept so that a property whose error has just cleared still gets
        ' ErrorsChanged. After that, GetErrors for it returns an empty list.
        Dim changed As New List(Of String)(_Errors.Keys)
        _Errors.Clear()
        For Each p In Me.GetType().GetProperties()
            ' Only properties that carry a validation attribute, inherited ones included, are
            ' checked.
            If Not p.IsDefined(GetType(ValidationAttribute), True) Then Continue For
            Dim results As New List(Of ValidationResult)
            Try
                ' TryValidateProperty checks only this property's own attributes, against its
                ' current value.
                Validator.TryValidateProperty(p.GetValue(Me), New ValidationContext(Me) With {.MemberName = p.Name}, results)
            Catch ex As InvalidOperationException
                ' An attribute that cannot check (e.g. a maximum length of 0) reports nothing.
                Trace.WriteLine($"BaseModelTwo - {p.Name}: {ex.Message}")
            End Try
            If results.Count > 0 Then
                _Errors(p.Name) = results.Select(Function(r) r.ErrorMessage).ToList()
                If Not changed.Contains(p.Name) Then changed.Add(p.Name)
            End If
        Next
        For Each name In changed
            RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(name))
        Next
        OnErrorsCollected()
    End Sub

End Class
End Namespace
