''' <summary>
''' A settings holder only: it stores filter type, tolerances and distance reference but applies
''' no filtering itself.
''' </summary>
<Serializable()>
Public Class ClsFilterByDistance

    'filter the measured Points by distance from a Point or a line (1D or 3D)

#Region "Const"

    Private Const ConstClassName As String = "ClsFilterByDistance"

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Defaults are filter OFF, both tolerances 0 and reference D1.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(_DistanceFilter As ENUM_DISTANCE_FILTER, _Pos As Double, _Neg As Double, _DistanceProperty As ENUM_DISTANCE_PROPERTY)

        ' Initialisierung
        Me.SelectedDistanceFilter = _DistanceFilter
        Me.Pos = _Pos
        Me.Neg = _Neg
        Me.DistanceProperty = _DistanceProperty

    End Sub

#End Region

#Region "Properties, Attributes"

    ''' <summary>
    ''' This index is independent of SelectedDistanceFilter; neither setter updates the other.
    ''' </summary>
    Public Property SelectedDistanceFilterIndex As Integer = Array.IndexOf(System.Enum.GetNames(GetType(ENUM_DISTANCE_FILTER)), ENUM_DISTANCE_FILTER.OFF.ToString())

    Protected _SelectedDistanceFilter As ENUM_DISTANCE_FILTER = ENUM_DISTANCE_FILTER.OFF

    ''' <summary>
    ''' Filtertyp nach Abstand um den ersten Measpoint
    ''' </summary>
    ''' <returns></returns>
    Public Property SelectedDistanceFilter As ENUM_DISTANCE_FILTER
        Get
            Return _SelectedDistanceFilter
        End Get
        Set(value As ENUM_DISTANCE_FILTER)
            _SelectedDistanceFilter = value
        End Set
    End Property

    Private _Pos As Double = 0.0

    ''' <summary>
    ''' Filtertoleranz nach innen in [deg] oder [mm]
    ''' </summary>
    ''' <returns></returns>
    Public Property Pos As Double
        Get
            Return _Pos
        End Get
        Set(value As Double)
            ' Any value is accepted, including negative ones; no sign or range check is made.
            ' The same holds for Neg.
            _Pos = value
        End Set
    End Property

    Private _Neg As Double = 0.0

    ''' <summary>
    ''' Filtertoleranz nach außen in [deg] oder [mm]
    ''' </summary>
    ''' <returns></returns>
    Public Property Neg As Double
        Get
            Return _Neg
        End Get
        Set(value As Double)
            _Neg = value
        End Set
    End Property

    ''' <summary>
    ''' D1 is 0, so a DistanceProperty that was never set means D1.
    ''' </summary>
    Public Enum ENUM_DISTANCE_PROPERTY
        ''' <summary>
        ''' Abstand von D1
        ''' </summary>
        D1 = 0

        ''' <summary>
        ''' Abstand von D2
        ''' </summary>
        D2
    End Enum

    Private _DistanceProperty As ENUM_DISTANCE_PROPERTY

    ''' <summary>
    ''' Abstand von D1 oder D2
    ''' </summary>
    ''' <returns></returns>
    Public Property DistanceProperty As ENUM_DISTANCE_PROPERTY
        Get
            Return _DistanceProperty
        End Get
        Set(value As ENUM_DISTANCE_PROPERTY)
            _DistanceProperty = value
        End Set
    End Property

#End Region

End Class
