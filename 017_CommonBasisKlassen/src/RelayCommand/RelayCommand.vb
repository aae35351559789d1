Imports System.Windows.Input

Namespace Global.Common.Helper.nRelayCommand

    ''' <summary>
    ''' ICommand over an execute action and an optional can-execute predicate. CanExecuteChanged
    ''' follows CommandManager.RequerySuggested.
    ''' </summary>
    Public Class RelayCommand
        Inherits RelayCommand(Of Object)

        ''' <summary>
        ''' Object-typed form: CType to Object passes the parameter through unchanged.
        ''' </summary>
        Public Sub New(execute As Action(Of Object), Optional canExecute As Predicate(Of Object) = Nothing)
            MyBase.New(execute, canExecute)
        End Sub
    End Class

    ''' <summary>
    ''' RelayCommand with a typed parameter.
    ''' </summary>
    Public Class RelayCommand(Of T)
        Implements ICommand

        ''' <summary>
        ''' Never Nothing, because the constructor rejects a missing action.
        ''' </summary>
        Private ReadOnly _Execute As Action(Of T)
        ''' <summary>
        ''' May be Nothing, which CanExecute reads as "always executable".
        ''' </summary>
        Private ReadOnly _CanExecute As Predicate(Of T)

        Public Sub New(execute As Action(Of T), Optional canExecute As Predicate(Of T) = Nothing)
            If execute Is Nothing Then Throw New ArgumentNullException(NameOf(execute))
            _Execute = execute
            _CanExecute = canExecute
        End Sub

        ''' <summary>
        ''' Subscribers are handed on to CommandManager.RequerySuggested, which holds them weakly,
        ''' so a subscriber must keep its own reference to the handler. The RaiseEvent part is
        ''' empty, so a new query is triggered only by CommandManager, for example through
        ''' CommandManager.InvalidateRequerySuggested.
        ''' </summary>
        Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
            AddHandler(value As EventHandler)
                AddHandler CommandManager.RequerySuggested, value
            End AddHandler
            RemoveHandler(value As EventHandler)
                RemoveHandler CommandManager.RequerySuggested, value
            End RemoveHandler
            RaiseEvent(sender As Object, e As EventArgs)
            End RaiseEvent
        End Event

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            ' The parameter is cast to T before the predicate sees it: Nothing becomes the default
            ' of T (0 for Integer), and a value of another type throws InvalidCastException.
            Return _CanExecute Is Nothing OrElse _CanExecute(CType(parameter, T))
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' Same cast as in CanExecute, so Execute with Nothing passes the default of T to the
            ' action.
            _Execute(CType(parameter, T))
        End Sub
    End Class

End Namespace

Namespace RelayCommand

    ''' <summary>
    ''' The same command under the name Common.BasisKlassen.RelayCommand.RelayCommand.
    ''' </summary>
    Public Class RelayCommand
        Inherits Global.Common.Helper.nRelayCommand.RelayCommand

        ''' <summary>
        ''' Behaves the same as the base command; only the namespace differs, so code using either
        ''' name gets the same command.
        ''' </summary>
        Public Sub New(execute As Action(Of Object), Optional canExecute As Predicate(Of Object) = Nothing)
            MyBase.New(execute, canExecute)
        End Sub
    End Class

End Namespace
