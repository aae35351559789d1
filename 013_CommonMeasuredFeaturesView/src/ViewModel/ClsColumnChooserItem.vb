' One row of a column chooser, wrapping a DataGridColumn with its header text, a visibility flag
' and an enabled flag. When IsVisible is toggled, it raises a change notification and passes the
' new value to the owning filter's SetColumnManualVisibility. IsEnabled only notifies. Column and
' Header are plain properties with no notification.
Imports CommunityToolkit.Mvvm.ComponentModel
Imports System.Windows.Controls

Namespace ViewModel
    Public Class ClsColumnChooserItem
        Inherits ObservableObject

        Private ReadOnly _Filter As ClsFilterMeasuredFeatures
        Private _Column As DataGridColumn
        Private _Header As String
        Private _IsVisible As Boolean
        ''' <summary>
        ''' Rows start enabled unless set otherwise.
        ''' </summary>
        Private _IsEnabled As Boolean = True
        Public Sub New(filter As ClsFilterMeasuredFeatures, column As DataGridColumn, header As String, isVisible As Boolean)
            _Filter = filter
            Me.Column = column
            Me.Header = header
            ' The field is written directly, so building the row neither raises PropertyChanged
            ' nor calls the filter.
            _IsVisible = isVisible
        End Sub

        Public Property Column As DataGridColumn
            Get
                Return _Column
            End Get
            Set(value As DataGridColumn)
                _Column = value
            End Set
        End Property

        ''' <summary>
        ''' The setter raises no PropertyChanged, so later changes do not refresh bound UI.
        ''' </summary>
        Public Property Header As String
            Get
                Return _Header
            End Get
            Set(value As String)
                _Header = value
            End Set
        End Property

        Public Property IsVisible As Boolean
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                ' The equality guard skips both the notification and the filter call when the
                ' value is unchanged.
                If _IsVisible <> value Then
                    _IsVisible = value
                    OnPropertyChanged(NameOf(IsVisible))
                    ' With no filter, only the local flag and the notification change.
                    _Filter?.SetColumnManualVisibility(Column, value)
                End If
            End Set
        End Property

        Public Property IsEnabled As Boolean
            Get
                Return _IsEnabled
            End Get
            Set(value As Boolean)
                If _IsEnabled <> value Then
                    _IsEnabled = value
                    OnPropertyChanged(NameOf(IsEnabled))
                End If
            End Set
        End Property
    End Class
End Namespace
