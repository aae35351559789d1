Namespace Global.AvalonDock.Presentation.RelayCommand

    ''' <summary>
    ''' The command of Common.BasisKlassen under the name the docking view models use: it runs the
    ''' given action; CanExecute asks the given function (always True without one) and is
    ''' re-queried whenever WPF re-queries its commands.
    ''' </summary>
    Public Class RelayCommand(Of T)
        Inherits Global.Common.Helper.nRelayCommand.RelayCommand(Of T)

        Public Sub New(execute As Action(Of T), Optional canExecute As Predicate(Of T) = Nothing)
            MyBase.New(execute, canExecute)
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
