' Holds ten ClsVWHits results as five pairs, each pairing a plain set with a Flipped counterpart.
' Every property is a plain get/set over its own private field, with no checks and no link between
' fields. No constructor fills the fields, so each property reads Nothing until a caller assigns
' it. Callers should check for that before use.
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.SerializableCommentClasses
Imports Common.ProcessINSFile.VWLochmessung


Namespace VWLochmessung
Public Class ClsVWEdgePointsHits
    Private _InDistance As ClsVWHits

    Public Property InDistance() As ClsVWHits
        Get
            Return _InDistance
        End Get
        Set(ByVal value As ClsVWHits)
            _InDistance = value
        End Set
    End Property

    ''' <summary>
    ''' Each Flipped field is stored independently of its unflipped partner, so setting one side
    ''' leaves the other unchanged.
    ''' </summary>
    Private _InDistanceFlipped As ClsVWHits

    Public Property InDistanceFlipped() As ClsVWHits
        Get
            Return _InDistanceFlipped
        End Get
        Set(ByVal value As ClsVWHits)
            _InDistanceFlipped = value
        End Set
    End Property


    ''' <summary>
    ''' Hits is kept apart from InDistance, and neither property is derived from the other.
    ''' </summary>
    Private _Hits As ClsVWHits


    Public Property Hits() As ClsVWHits
        Get
            Return _Hits
        End Get
        Set(ByVal value As ClsVWHits)
            _Hits = value
        End Set
    End Property


    Private _HitsFlipped As ClsVWHits

    Public Property HitsFlipped() As ClsVWHits
        Get
            Return _HitsFlipped
        End Get
        Set(ByVal value As ClsVWHits)
            _HitsFlipped = value
        End Set
    End Property

    ''' <summary>
    ''' Both boundary fields start as Nothing and keep whatever value was last assigned.
    ''' </summary>
    Private _AtBoundary As ClsVWHits
    Private _AtBoundaryFlipped As ClsVWHits

    Public Property AtBoundary() As ClsVWHits
        Get
            Return _AtBoundary
        End Get
        Set(ByVal value As ClsVWHits)
            _AtBoundary = value
        End Set
    End Property

    Public Property AtBoundaryFlipped() As ClsVWHits
        Get
            Return _AtBoundaryFlipped
        End Get
        Set(ByVal value As ClsVWHits)
            _AtBoundaryFlipped = value
        End Set
    End Property

    Private _NullEins As ClsVWHits
    Private _NullEinsFlipped As ClsVWHits

    Public Property NullEins() As ClsVWHits
        Get
            Return _NullEins
        End Get
        Set(ByVal value As ClsVWHits)
            _NullEins = value
        End Set
    End Property

    Public Property NullEinsFlipped() As ClsVWHits
        Get
            Return _NullEinsFlipped
        End Get
        Set(ByVal value As ClsVWHits)
            _NullEinsFlipped = value
        End Set
    End Property

    ''' <summary>
    ''' The NullEinsInDistance pair has its own fields, so NullEins and InDistance values are never
    ''' combined into it here.
    ''' </summary>
    Private _NullEinsInDistance As ClsVWHits
    Private _NullEinsInDistanceFlipped As ClsVWHits

    Public Property NullEinsInDistance() As ClsVWHits
        Get
            Return _NullEinsInDistance
        End Get
        Set(ByVal value As ClsVWHits)
            _NullEinsInDistance = value
        End Set
    End Property

    Public Property NullEinsInDistanceFlipped() As ClsVWHits
        Get
            Return _NullEinsInDistanceFlipped
        End Get
        Set(ByVal value As ClsVWHits)
            _NullEinsInDistanceFlipped = value
        End Set
    End Property

End Class
End Namespace
