' Wraps a single ClsVWEdgePoints value behind a read/write property and stores nothing else.
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports System.Globalization
Imports Common.SerializableCommentClasses


Namespace VWLochmessung
Public Class ClsVWEdgePointsMessung
    Private _VWEdgePoints As ClsVWEdgePoints
    ''' <summary>
    ''' The constructor assigns no field, so VWEdgePoints reads Nothing until a caller sets it.
    ''' </summary>
    Public Sub New()
        Dim mName As String = String.Format(CultureInfo.CurrentCulture,
                                            "{0} - {1}",
                                            "ClsVWEdgePoints",
                                            "Sub New()")
    End Sub

    Public Property VWEdgePoints As ClsVWEdgePoints
        Get
            Return (_VWEdgePoints)
        End Get
        Set(value As ClsVWEdgePoints)
            _VWEdgePoints = value
        End Set
    End Property

End Class
End Namespace
