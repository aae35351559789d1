Imports System.Windows.Input

Namespace Global.AvalonDock.Presentation.RelayCommand

    ''' <summary>
    ''' A command that runs the given action; CanExecute asks the given function (always True
    ''' without one) and is re-queried whenever WPF re-queries its commands.
    ''' </summary>
    Public Class RelayCommand(Of T)
        Implements ICommand

        Private ReadOnly _execute As Action(Of T)
        Private ReadOnly _canExecute As Func(Of T, Boolean)

        Public Sub New(execute As Action(Of T), Optional canExecute As Func(Of T, Boolean) = Nothing)
            _execute = execute
            _canExecute = canExecute
        End Sub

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
            Return _canExecute Is Nothing OrElse _canExecute(CType(parameter, T))
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            _execute(CType(parameter, T))
        End Sub
    End Class

    ''' <summary>A RelayCommand that takes no parameter.</summary>
    Public Class RelayCommand
        Inherits RelayCommand(Of Object)

        Public Sub New(execute As Action, Optional canExecute As Func(Of Boolean) = Nothing)
            MyBase.New(Sub(p) execute(), If(canExecute Is Nothing, Nothing, Function(p) canExecute()))
        End Sub
    End Class

End Namespace
