' Observable XYZ point built from a PCD PointData. Each coordinate setter stores the value and
' raises PropertyChanged with that coordinate's name, so bound views refresh. The conversions to a
' new PCD PointData or to a SOLLETIX point show any failure in a warning box and return Nothing.
Imports System.ComponentModel

Namespace Ppmodel
Public Class Point
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The NaN initialisers are always overwritten, since the only constructor assigns all three
    ''' coordinates.
    ''' </summary>
    Private _X As Double = Double.NaN
    Private _Y As Double = Double.NaN
    Private _Z As Double = Double.NaN

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' A Nothing argument fails on the first member access. The events raised here reach no
    ''' handler, because none can be attached before construction ends.
    ''' </summary>
    Public Sub New(_XYZ As PCDLRN.PointData)
        X = _XYZ.X
        Y = _XYZ.Y
        Z = _XYZ.Z
    End Sub

    Public Property X As Double
        Get
            Return _X
        End Get
        Set(value As Double)
            _X = value
            OnPropertyChanged("X")
        End Set
    End Property

    Public Property Y As Double
        Get
            Return _Y
        End Get
        Set(value As Double)
            _Y = value
            OnPropertyChanged("Y")
        End Set
    End Property

    Public Property Z As Double
        Get
            Return _Z
        End Get
        Set(value As Double)
            _Z = value
            OnPropertyChanged("Z")
        End Set
    End Property

    ''' <summary>
    ''' Distance from the origin, e.g. (3, 4, 0) gives 5; any NaN coordinate makes it NaN.
    ''' </summary>
    Public ReadOnly Property Length As Double
        Get
            Return System.Math.Sqrt(X * X + Y * Y + Z * Z)
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Each coordinate is right-aligned in ten characters with four decimals, e.g. 1.5 becomes
        ' "    1.5000".
        Return String.Format("XYZ ({0,10:0.0000},{1,10:0.0000},{2,10:0.0000}))", X, Y, Z)
    End Function

    Public Function ToPcdPointData() As PCDLRN.PointData
        Dim result As PCDLRN.PointData
        Dim strFileName As String = $"{NameOf(Point)} - {NameOf(ToPcdPointData)}"
        result = Nothing
        Try
            ' A fresh PointData is created on each call and filled from the current coordinates.
            Dim pcdPoint As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
            pcdPoint.X = X
            pcdPoint.Y = Y
            pcdPoint.Z = Z
            result = pcdPoint
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, strFileName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return result
    End Function

    Public Function ToSolletixPoint() As Common.Math.SOLLETIX.Point
        Dim result As Common.Math.SOLLETIX.Point
        Dim strFileName As String = $"{NameOf(Point)} - {NameOf(ToSolletixPoint)}"
        result = Nothing
        Try
            result = New Common.Math.SOLLETIX.Point(X, Y, Z)
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, strFileName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Raised by every coordinate setter, even when the new value equals the old one.
    ''' </summary>
    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
