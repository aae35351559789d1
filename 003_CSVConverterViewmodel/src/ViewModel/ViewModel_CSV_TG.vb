' Wraps a CSV_TG object as a lazily loaded tree node whose children are ViewModel_CSV_TOL nodes,
' one per entry of its TolItems. The constructor also fills VM_TolItems eagerly with a separate
' set of ViewModel_CSV_TOL instances, so the flat list and the tree hold different objects for the
' same items. Name reads and writes the wrapped group directly.
Imports System.Windows
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter.Viewmodel.Base
Imports Common.MTObservableCollection

Namespace ViewModel
    Public Class ViewModel_CSV_TG
        Inherits ViewModelBase_TreeView

        Private _TG As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TG

        Public Sub New(ByRef TG As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TG, ByRef Parent As ViewModelBase_TreeView)
            MyBase.New(Parent, True)
            _TG = TG

            ' A Nothing group yields a node with no TOL items, and its Children end up empty once
            ' the placeholder is removed.
            If _TG IsNot Nothing Then
                Dim TolItem As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TOL
                For Each TolItem In _TG.TolItems
                    VM_TolItems.Add(New ViewModel_CSV_TOL(TolItem, Me))
                Next
            End If
        End Sub
        Public ReadOnly Property ID As String
            Get
                ' This requires a wrapped group. Example: Name "A" and input line "x;y" give "A -
                ' x;y".
                Return _TG.Name & " - " & _TG.CSVInputLine
            End Get
        End Property
        Private _VM_CSV_TOL As New MTObservableCollection(Of ViewModel_CSV_TOL)
        Public Property VM_TolItems() As MTObservableCollection(Of ViewModel_CSV_TOL)
            Get
                Return _VM_CSV_TOL
            End Get
            Set(value As MTObservableCollection(Of ViewModel_CSV_TOL))
                _VM_CSV_TOL = value
                OnPropertyChanged("VM_TolItems")
            End Set
        End Property
        ''' <summary>
        ''' Return name of the TOL group (TG)
        ''' </summary>
        Public Overridable Property Name As String
            Get
                Dim Ret As String = String.Empty
                If _TG IsNot Nothing Then
                    Ret = _TG.Name
                End If
                Return Ret
            End Get
            Set(value As String)
                If _TG IsNot Nothing Then
                    _TG.Name = value
                    ' With no wrapped group the assignment is dropped and nothing is raised; ID,
                    ' which also reads the name, is not announced again.
                    OnPropertyChanged("Name")
                End If
            End Set
        End Property
        ''' <summary>
        ''' This runs once, on first expansion, after the base has removed the placeholder; for
        ''' three TolItems, Children ends with three new nodes.
        ''' </summary>
        Protected Overrides Sub LoadChildren()
            Try
                If _TG IsNot Nothing Then
                    Dim TolItem As Global.Common.ProcessINSFile.ProcessINSFile.CSV_TOL
                    For Each TolItem In _TG.TolItems
                        Children.Add(New ViewModel_CSV_TOL(TolItem, Me))
                    Next
                End If
            Catch ex As Exception
                ' Items added before an exception stay in Children, and the error is shown rather
                ' than thrown.
                Global.Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, $"ViewModel_CSV_TG - LoadChildren()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
    End Class
End Namespace
