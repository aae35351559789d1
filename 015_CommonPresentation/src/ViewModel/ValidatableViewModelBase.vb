' Adds per-property validation to ViewModelBaseCommon through INotifyDataErrorInfo. Setters store
' the value through the base SetProperty and then validate it, either against data annotation
' attributes or, for file name properties, by checking that the file exists. Messages are kept per
' property name, and each validation raises ErrorsChanged so bound controls query GetErrors again.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.ComponentModel.DataAnnotations

Namespace ViewModel
    Public Class ValidatableViewModelBase
        Inherits ViewModelBaseCommon
        Implements INotifyDataErrorInfo

        ''' <summary>
        ''' Holds only properties that have at least one message; a property that passes is removed,
        ''' which keeps HasErrors equal to whether any key is present.
        ''' </summary>
        Private _errors As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()

        Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

        ''' <summary>
        ''' Nothing is returned for a Nothing name or for a property without errors, so no
        ''' object-level errors are reported.
        ''' </summary>
        Public Function GetErrors(ByVal propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
            If propertyName IsNot Nothing AndAlso _errors.ContainsKey(propertyName) Then
                Return _errors(propertyName)
            Else
                Return Nothing
            End If
        End Function

        Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
            Get
                Return _errors.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Every property set through this override is validated with the new value, and
        ''' ErrorsChanged is raised even when the errors are unchanged.
        ''' </summary>
        Protected Overrides Sub SetProperty(Of T)(ByRef member As T, val As T, <CallerMemberName> Optional propertyName As String = Nothing)
            MyBase.[SetProperty](member, val, propertyName)
            Me.ValidateProperty(propertyName, val)
        End Sub

        ''' <summary>
        ''' Calls the base SetProperty directly, bypassing the override above, so
        ''' ValidatePropertyFilename takes the place of the plain annotation check.
        ''' </summary>
        Protected Sub SetFilenameProperty(Of T)(ByRef member As T, val As T, <CallerMemberName> Optional propertyName As String = Nothing)
            MyBase.SetProperty([member], val, propertyName)
            ValidatePropertyFilename(propertyName, val)
        End Sub

        Private Sub ValidateProperty(Of T)(ByVal propertyName As String, ByVal value As T)
            Dim results As New List(Of ValidationResult)()
            Dim context As ValidationContext = New ValidationContext(Me)

            context.MemberName = propertyName

            ' The Boolean result is unused; the results list alone decides what is stored.
            Dim validationResult As Boolean = Validator.TryValidateProperty(value, context, results)

            If results.Any() Then
                _errors(propertyName) = results.[Select](Function(c) c.ErrorMessage).ToList()
            Else
                _errors.Remove(propertyName)
            End If

            RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(propertyName))
        End Sub

        Public Sub ValidatePropertyFilename(Of T)(ByVal propertyName As String, ByVal value As T)
            Dim results As New List(Of ValidationResult)()
            Dim context As ValidationContext = New ValidationContext(Me)

            context.MemberName = propertyName

            ' A Nothing or empty value is checked
            ' only against data annotation attributes. A non-empty value is checked only for
            ' existence, and attributes are skipped.
            If value Is Nothing OrElse String.IsNullOrEmpty(value.ToString) Then
                ' Dieser Teil war schlicht FALSCH! 'TryValidateProperty' prüft auf Attribute, aber 'FileInfo.Exists' kümmert die gar nicht.
                ' TryValidateProperty prüft, ob eine Eigenschaft bestimmte Kriterien erfüllt, die zuvor mit Datenkommentaren definiert wurden. 
                ' Wenn du eine Eigenschaft im Modell mit Datenkommentaren wie [Required](https://msdn.microsoft.com/de-de/library/system.componentmodel.dataannotations.requiredattribute.aspx) dekorierst, prüft TryValidateProperty, ob dieses Kriterium erfüllt ist. 
                Dim validationResult As Boolean = Validator.TryValidateProperty(value, context, results)

            ElseIf Not New FileInfo(value.ToString).Exists Then
                ' FileInfo.Exists is False for a directory path, so naming a folder also produces
                ' this message.
                results.Add(New ValidationResult("File does not exist"))
            End If

            If results.Any() Then
                _errors(propertyName) = results.[Select](Function(c) c.ErrorMessage).ToList()
            Else
                _errors.Remove(propertyName)
            End If

            RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(propertyName))
        End Sub

    End Class
End Namespace
