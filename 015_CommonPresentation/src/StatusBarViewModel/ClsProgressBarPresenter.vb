Imports System.ComponentModel
Imports System.Windows

Namespace StatusBarViewModel

    ''' <summary>
    ''' A progress bar of the status bar, bound by the view.
    ''' </summary>
    Public Class ClsProgressBarPresenter
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' A new presenter shows its bar until Visibility is set to Collapsed or Hidden.
        ''' </summary>
        Protected _Visibility As Visibility = Visibility.Visible
        Public Property Visibility() As Visibility
            Get
                Return _Visibility
            End Get
            Set
                ' Unlike ViewModelBaseCommon.SetProperty, these setters notify on every
                ' assignment, even when the value does not change.
                _Visibility = Value
                ' The string has to match the property name exactly, or a binding to it is not
                ' refreshed.
                OnPropertyChanged("Visibility")
            End Set
        End Property

        ''' <summary>
        ''' While False the bar shows Value against Maximum. While True it shows movement without a
        ''' position.
        ''' </summary>
        Protected _IsIndeterminate As Boolean
        Public Property IsIndeterminate() As Boolean
            Get
                Return _IsIndeterminate
            End Get
            Set
                _IsIndeterminate = Value
                OnPropertyChanged("IsIndeterminate")
            End Set
        End Property

        ''' <summary>
        ''' With the default of 100, Value "42" fills 42 of 100 parts of the bar.
        ''' </summary>
        Protected _Maximum As Integer = 100
        Public Property Maximum() As Integer
            Get
                Return _Maximum
            End Get
            Set
                _Maximum = Value
                OnPropertyChanged("Maximum")
            End Set
        End Property

        ''' <summary>
        ''' The bar's value as invariant text, e.g. "42".
        ''' </summary>
        Protected _Value As String = "0"
        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set
                ' Inside this setter Value is the implicit setter parameter, which hides the
                ' property of the same name, so this line stores the new text.
                _Value = Value
                OnPropertyChanged("Value")
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing, so no text is shown until it is set.
        ''' </summary>
        Protected _Text As String
        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set
                _Text = Value
                OnPropertyChanged("Text")
            End Set
        End Property

#Region "Implement INotifyPropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Overridable so that a derived presenter can react to changes. The event is raised with
        ''' this presenter as the sender.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

    End Class

End Namespace
