Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace ViewModel
    ''' <summary>
    ''' Base of the view models: raises PropertyChanged when SetProperty changes a value.
    ''' </summary>
    Public Class ViewModelBaseCommon
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Assigns val to member and notifies, unless both are equal.
        ''' </summary>
        Protected Overridable Sub SetProperty(Of T)(ByRef member As T, val As T, <CallerMemberName> Optional propertyName As String = Nothing)
            If EqualityComparer(Of T).Default.Equals(member, val) Then Return
            member = val
            OnPropertyChanged(propertyName)
        End Sub
    End Class
End Namespace
