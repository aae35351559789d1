' Bindable hole-measurement holder tied to a single CSV feature. The constructor links the feature
' and this object in both directions and creates the ClsVWLochMessung, whose assignment raises
' PropertyChanged for bound views. A relay command is built lazily on first access and then
' reused.
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.ComponentModel
Namespace VWLochmessung
<Serializable> Public Class ClsHitPattern
    Implements INotifyPropertyChanged
    Property CSVFeature As ClsCSVFeature
    Property VWEdgePoint As ClsVWEdgePoint
    Private _VWLochMessung As ClsVWLochMessung
    Dim _Command_CreateHitPattern As Helper.nRelayCommand.RelayCommand

    Sub New()
        'Wird benötigt für XML Deserialization
    End Sub
    Sub New(_CSVFeature As ClsCSVFeature)
        Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ClsHitPattern), "Sub New()")

        Try
            CSVFeature = _CSVFeature
            ' Back-reference: after construction the feature and this pattern point to each other.
            _CSVFeature.Hitpattern = Me
            VWLochMessung = New ClsVWLochMessung(CSVFeature)
            If VWLochMessung Is Nothing Then
                Throw New Exception(String.Format("VWLochMessung Is Nothing for feature {0}", CSVFeature.ID))
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' The setter raises PropertyChanged so bindings refresh when the measurement object is
    ''' replaced; the constructor also assigns through this property, not the field.
    ''' </summary>
    Property VWLochMessung As ClsVWLochMessung
        Get
            Return _VWLochMessung
        End Get
        Set(value As ClsVWLochMessung)
            _VWLochMessung = value
            OnPropertyChanged("VWLochMessung")
        End Set
    End Property

    Public ReadOnly Property Command_CreateHitPattern() As Helper.nRelayCommand.RelayCommand
        Get
            ' Created once on first read, so every binding shares the same command instance.
            If _Command_CreateHitPattern Is Nothing Then
                _Command_CreateHitPattern = New Helper.nRelayCommand.RelayCommand(
                    Sub(obj)
                        Dim MethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ClsHitPattern), "Command_CreateHitPattern")
                        Try
                            ' The command parameter must be a ClsCSVFeature; anything else,
                            ' including Nothing, ends in the message box.
                            Dim CSVFeature As ClsCSVFeature = TryCast(obj, ClsCSVFeature)
                            If CSVFeature Is Nothing Then
                                Throw New ArgumentNullException("CSVFeature Is Nothing")
                            End If
                            Stop
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                        End Try
                    End Sub,
                    Function(obj)
                        ' CanExecute always returns True, so the command is never disabled.
                        Return True
                    End Function)
            End If
            Return _Command_CreateHitPattern
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
