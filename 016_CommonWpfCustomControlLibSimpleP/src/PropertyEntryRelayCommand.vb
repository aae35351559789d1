' Implements ICommand by delegating Execute and CanExecute to the delegates given to the
' constructor. When no canExecute delegate is given, the command is always enabled.
Imports System.Windows.Input

Friend NotInheritable Class PropertyEntryRelayCommand
    Implements ICommand

    Private ReadOnly _execute As Action(Of Object)
    Private ReadOnly _canExecute As Func(Of Object, Boolean)

    Public Sub New(execute As Action(Of Object), Optional canExecute As Func(Of Object, Boolean) = Nothing)
        If execute Is Nothing Then
            Throw New ArgumentNullException(NameOf(execute))
        End If

        _execute = execute
        _canExecute = canExecute
    End Sub

    ''' <summary>
    ''' Raised only when RaiseCanExecuteChanged is called; nothing else triggers it.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' A missing predicate means enabled; otherwise the predicate's result decides.
        Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub

    Public Sub RaiseCanExecuteChanged()
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub
End Class
