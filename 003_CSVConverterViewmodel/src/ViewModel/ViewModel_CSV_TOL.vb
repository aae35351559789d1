' Wraps a CSV_TOL object as a tree node under a ViewModel_CSV_TG, exposing the wrapped object and
' its CSV input line for binding.
Imports CSVConverter.Viewmodel.Base

Namespace ViewModel
    Public Class ViewModel_CSV_TOL
        Inherits ViewModelBase_TreeView

        Public Sub New(ByRef Tol As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TOL, ByRef Parent As ViewModel_CSV_TG)
            ' The node is created with a placeholder child, but because LoadChildren is not
            ' overridden, expanding it leaves Children empty.
            MyBase.New(Parent, True)

            _Tol = Tol

        End Sub

        ''' <summary>
        ''' This hides the field in the debugger so that only the Tol property shows.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _Tol As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TOL

        Public Property Tol As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TOL
            Get
                Return _Tol
            End Get
            Set(value As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TOL)
                _Tol = value
                OnPropertyChanged("Tol")
            End Set
        End Property

        Public Property CSVInputLine As String
            Get
                ' It reads and writes through the wrapped object, so a Tol must be set; replacing
                ' Tol raises only Tol, not CSVInputLine.
                Return _Tol.CSVInputLine
            End Get
            Set(value As String)
                _Tol.CSVInputLine = value
                OnPropertyChanged("CSVInputLine")
            End Set
        End Property


    End Class
End Namespace
