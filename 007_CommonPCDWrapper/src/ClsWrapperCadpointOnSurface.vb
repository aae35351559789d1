' Represents one CAD surface point as an in-process object that can also stand in for the PC-DMIS
' COM point interface. Both real constructors copy coordinates and the surface normal once into
' private fields. One constructor reads them from a COM point and the other from an edge point.
' The constructors then build Point, Vector and VP from those copies, and the X to K getters serve
' the stored values without going back to COM. The remaining properties are in-process state that
' other code assigns, such as IDs, indices, helper lines, flags and D1 to D4. Only some of those
' setters raise PropertyChanged for data binding.
Imports System.ComponentModel
Imports System.Windows
Imports Common.Math

''' <summary>
''' Represents a single CAD point on a surface and exposes both COM cadpoint data (via <see cref="PCDLRN.CadPointOnSurface"/>)
''' and additional in-process convenience properties (IDs, line segments, handles, etc.).
''' </summary>
<DebuggerDisplay("{ToString}")>
Public Class ClsWrapperCadPointOnSurface
    Implements PCDLRN.CadPointOnSurface
    Implements INotifyPropertyChanged

    Public Event IsSelectedHasChanged(ID As String)

    ''' <summary>
    ''' Set only by the COM constructor; Application and Parent read through it.
    ''' </summary>
    Private CadPointOnSurface As PCDLRN.CadPointOnSurface

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads the six COM coordinate properties here, once, so later reads of X to K cost no COM
    ''' call.
    ''' </summary>
    Public Sub New(_CadPointOnSurface As PCDLRN.CadPointOnSurface)
        Try
            CadPointOnSurface = _CadPointOnSurface

            _X = CadPointOnSurface.X
            _Y = CadPointOnSurface.Y
            _Z = CadPointOnSurface.Z
            _I = CadPointOnSurface.I
            _J = CadPointOnSurface.J
            _K = CadPointOnSurface.K

            ' Point, Vector and VP are built from the X to K getters, which return the fields
            ' assigned just above, so these lines must stay after the copies.
            _Point = New SOLLETIX.Point(X, Y, Z)
            _Vector = New SOLLETIX.Vektor3(I, J, K)
            _VP = New SOLLETIX.VectorPoint(_Point, _Vector)

        Catch ex As Exception
            ' On failure the wrapper keeps the values copied so far; the rest stay 0 or Nothing.
            MessageBox.Show(ex.Message, "ClsWrapperCADPolyLinesOnSurface", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a point from an edge point's position and surface vector; CadPointOnSurface stays
    ''' Nothing here.
    ''' </summary>
    Public Sub New(_EdgePoint As ClsEdgePoint)
        Try

            ' With Nothing the object stays empty: IsEdgePoint is False, coordinates are 0, and
            ' Point, Vector, VP and EdgeVector are Nothing.
            If _EdgePoint Is Nothing Then Exit Sub

            _EdgeVector = _EdgePoint
            IsEdgePoint = True

            _X = _EdgePoint.Point.X
            _Y = _EdgePoint.Point.Y
            _Z = _EdgePoint.Point.Z
            _I = _EdgePoint.SurfaceVektor.I
            _J = _EdgePoint.SurfaceVektor.J
            _K = _EdgePoint.SurfaceVektor.K

            _Point = New SOLLETIX.Point(X, Y, Z)
            _Vector = New SOLLETIX.Vektor3(I, J, K)
            _VP = New SOLLETIX.VectorPoint(_Point, _Vector)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsWrapperCadPointOnSurface", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Only the edge-point constructor sets this to True.
    ''' </summary>
    Public IsEdgePoint As Boolean

    Private _ID As String
    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
        End Set
    End Property
    ''' <summary>
    ''' -1 marks an index that has not been assigned; the collection constructor does not set this
    ''' or IndexInPolyline.
    ''' </summary>
    Private _IndexInAllPoints As Integer = -1
    Public Property IndexInAllPoints As Integer
        Get
            Return _IndexInAllPoints
        End Get
        Set(value As Integer)
            _IndexInAllPoints = value
        End Set
    End Property

    Private _IndexInPolyline As Integer = -1
    Public Property IndexInPolyline As Integer
        Get
            Return _IndexInPolyline
        End Get
        Set(value As Integer)
            _IndexInPolyline = value
        End Set
    End Property
    Private _CadPolyLineOnSurfaceID As String
    Public Property CadPolyLineOnSurfaceID As String
        Get
            Return _CadPolyLineOnSurfaceID
        End Get
        Set(value As String)
            _CadPolyLineOnSurfaceID = value
        End Set
    End Property

    ''' <summary>
    ''' Filled by the collection constructor with the polyline index passed to it, so all points of
    ''' one collection share it.
    ''' </summary>
    Private _CadPolyLineIndex As Integer = -1
    Public Property CadPolyLineIndex As Integer
        Get
            Return _CadPolyLineIndex
        End Get
        Set(value As Integer)
            _CadPolyLineIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new empty VectorPoint rather than Nothing, so readers can use it before it is
    ''' assigned; the helper lines below follow the same pattern.
    ''' </summary>
    Private _OnAutoLine As New SOLLETIX.VectorPoint

    Public Property OnAutoLine As SOLLETIX.VectorPoint
        Get
            Return _OnAutoLine
        End Get
        Set(value As SOLLETIX.VectorPoint)
            _OnAutoLine = value
        End Set
    End Property

    Private _OnRetractPrehitLine As New SOLLETIX.VectorPoint
    Public Property OnRetractPrehitLine As SOLLETIX.VectorPoint
        Get
            Return _OnRetractPrehitLine
        End Get
        Set(value As SOLLETIX.VectorPoint)
            _OnRetractPrehitLine = value
        End Set
    End Property
    ''' <summary>
    ''' Linie von PF bzw PREHIT nach PointOnAutoLine 
    ''' </summary>
    ''' <remarks></remarks>
    Private _LineMovePFPrehitToOnAutoLine As New SOLLETIX.Line

    Public Property LineMovePFPrehitToOnAutoLine As SOLLETIX.Line
        Get
            Return _LineMovePFPrehitToOnAutoLine
        End Get
        Set(value As SOLLETIX.Line)
            _LineMovePFPrehitToOnAutoLine = value
        End Set
    End Property

    ''' <summary>
    ''' Linie von RETRACT bzw CAD Punkt nach ONAUTOLINE
    ''' </summary>
    ''' <remarks></remarks>
    Private _LineMoveCFRetractToOnAutoLine As New SOLLETIX.Line

    Public Property LineMoveCFRetractToOnAutoLine As SOLLETIX.Line
        Get
            Return _LineMoveCFRetractToOnAutoLine
        End Get
        Set(value As SOLLETIX.Line)
            _LineMoveCFRetractToOnAutoLine = value
        End Set
    End Property

    Private _LineCADPointToPointOnAutoLine As New SOLLETIX.Line

    Public Property LineCADPointToPointOnAutoLine As SOLLETIX.Line
        Get
            Return _LineCADPointToPointOnAutoLine
        End Get
        Set(value As SOLLETIX.Line)
            _LineCADPointToPointOnAutoLine = value
        End Set
    End Property

    ''' <summary>
    ''' Indicate, if MoveUp (to retract) is possible. If not, add a prehit
    ''' </summary>
    ''' <remarks></remarks>
    Private _IsFinalMoveUpPossible As Boolean

    Public Property IsFinalMoveUpPossible As Boolean
        Get
            Return _IsFinalMoveUpPossible
        End Get
        Set(value As Boolean)
            _IsFinalMoveUpPossible = value
        End Set
    End Property

    ''' <summary>
    ''' Indicate, if MoveDown (to postFinish) is possible. If not, add a postfinish
    ''' </summary>
    ''' <remarks></remarks>
    Private _IsFinalMoveDownPossible As Boolean

    Public Property IsFinalMoveDownPossible As Boolean
        Get
            Return _IsFinalMoveDownPossible
        End Get
        Set(value As Boolean)
            _IsFinalMoveDownPossible = value
        End Set
    End Property

    Private _WCADPolyLineOnSurface As ClsWrapperCADPolyLineOnSurface

    Public Property WCADPolyLineOnSurface As ClsWrapperCADPolyLineOnSurface
        Get
            Return _WCADPolyLineOnSurface
        End Get
        Set(value As ClsWrapperCADPolyLineOnSurface)
            _WCADPolyLineOnSurface = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as UNDEFINED; unlike ID, the indices or the helper lines, this setter raises
    ''' PropertyChanged.
    ''' </summary>
    Private _CADPointAttribute As ENUM_CADPOINT_ATTRIBUTE = ENUM_CADPOINT_ATTRIBUTE.UNDEFINED

    Public Property CADPointAttribute As ENUM_CADPOINT_ATTRIBUTE
        Get
            Return _CADPointAttribute
        End Get
        Set(value As ENUM_CADPOINT_ATTRIBUTE)
            _CADPointAttribute = value
            OnPropertyChanged("CADPointAttribute")
        End Set
    End Property

    ''' <summary>
    ''' X,Y,Z,  
    ''' I,J,K Vector
    ''' </summary>
    ''' <remarks></remarks>
    Private _VP As SOLLETIX.VectorPoint

    ''' <summary>
    ''' Read-only; it is assigned only in the constructors, from the copied coordinates and normal.
    ''' </summary>
    Public ReadOnly Property VP As SOLLETIX.VectorPoint
        Get
            Return _VP
        End Get
    End Property
    Private _Point As SOLLETIX.Point

    Public ReadOnly Property Point As SOLLETIX.Point
        Get
            Return _Point
        End Get
    End Property
    Private _Vector As SOLLETIX.Vektor3

    ''' <summary>
    ''' The setter replaces only _Vector; I, J, K and VP are not recomputed from it.
    ''' </summary>
    Public Property Vector As SOLLETIX.Vektor3
        Get
            Return _Vector
        End Get
        Set(value As SOLLETIX.Vektor3)
            _Vector = value
        End Set
    End Property
    Private _EdgeVector As ClsEdgePoint

    ''' <summary>
    ''' Holds the edge point passed to the second constructor; otherwise it is Nothing.
    ''' </summary>
    Public ReadOnly Property EdgeVector As ClsEdgePoint
        Get
            Return _EdgeVector
        End Get
    End Property

    Private _IsSelected As Boolean

    ''' <summary>
    ''' PropertyChanged is raised on every set, even when the value is unchanged; the same holds for
    ''' the other notifying setters.
    ''' </summary>
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property

    Private _CadPointOnCircleAttributes As ClsPointOnCircleAttributes

    Public Property CadPointOnCircleAttributes As ClsPointOnCircleAttributes
        Get
            Return _CadPointOnCircleAttributes
        End Get
        Set(value As ClsPointOnCircleAttributes)
            _CadPointOnCircleAttributes = value
            OnPropertyChanged("CadPointOnCircleAttributes")

        End Set
    End Property


    ''' <summary>
    ''' NaN until assigned, so an unset distance can be told apart from 0; D2 to D4 start the same
    ''' way.
    ''' </summary>
    Private _D1 As Double = Double.NaN

    Public Property D1 As Double
        Get
            Return _D1
        End Get
        Set(value As Double)
            _D1 = value
            OnPropertyChanged("D1")
        End Set
    End Property

    Private _CADHandle As ClsCadHandleWrapper = Nothing

    Public Property CADHandle As ClsCadHandleWrapper
        Get
            Return _CADHandle
        End Get
        Set(value As ClsCadHandleWrapper)
            _CADHandle = value
            OnPropertyChanged("CADHandle")
        End Set
    End Property


    Private _D2 As Double = Double.NaN

    Public Property D2 As Double
        Get
            Return _D2
        End Get
        Set(value As Double)
            _D2 = value
            OnPropertyChanged("D2")
        End Set
    End Property
    Private _D3 As Double = Double.NaN

    Public Property D3 As Double
        Get
            Return _D3
        End Get
        Set(value As Double)
            _D3 = value
            OnPropertyChanged("D3")
        End Set
    End Property
    Private _D4 As Double = Double.NaN

    Public Property D4 As Double
        Get
            Return _D4
        End Get
        Set(value As Double)
            _D4 = value
            OnPropertyChanged("D4")
        End Set
    End Property

    Private _IsPointOnLine As Boolean

    Public Property IsPointOnLine As Boolean
        Get
            Return _IsPointOnLine
        End Get
        Set(value As Boolean)
            _IsPointOnLine = value
            OnPropertyChanged("IsPointOnLine")
        End Set
    End Property

    Private _IsHighestPoint As Boolean

    Public Property IsHighestPoint As Boolean
        Get
            Return _IsHighestPoint
        End Get
        Set(value As Boolean)
            _IsHighestPoint = value
            OnPropertyChanged("IsHighestPoint")

        End Set
    End Property

    Private _IsPointOnLineOfInterest As Boolean

    Public Property IsPointOnLineOfInterest As Boolean
        Get
            Return _IsPointOnLineOfInterest
        End Get
        Set(value As Boolean)
            _IsPointOnLineOfInterest = value
            OnPropertyChanged("IsPointOnLineOfInterest")
        End Set
    End Property

    ''' <summary>
    ''' ID is right-aligned in 12 characters, coordinates use 8 characters with 3 decimals and the
    ''' vector uses 10 with 7. For example, X=1.5 gives "   1.500". DebuggerDisplay shows this
    ''' string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{ID,12} - XYZ=[{X,8:f3},{Y,8:f3},{Z,8:f3}], " &
                $"IJK=[{I,10:f7},{J,10:f7},{K,10:f7}]"
    End Function

    ' Implement the Public Interface ICadPointOnSurface
    Public Property X As Double Implements PCDLRN.CadPointOnSurface.X
        Get
            ' Returns the value copied at construction; no COM call is made. The same holds for Y
            ' through K.
            Return _X
        End Get
        Set(value As Double)
            Throw New NotImplementedException
        End Set
    End Property

    Public Property Y As Double Implements PCDLRN.CadPointOnSurface.Y
        Get
            Return _Y
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property Z As Double Implements PCDLRN.CadPointOnSurface.Z
        Get
            Return _Z
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property I As Double Implements PCDLRN.CadPointOnSurface.I
        Get
            Return _I
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property J As Double Implements PCDLRN.CadPointOnSurface.J
        Get
            Return _J

        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property K As Double Implements PCDLRN.CadPointOnSurface.K
        Get
            Return _K
        End Get
        Set(value As Double)
            Throw New NotImplementedException
        End Set
    End Property

    ReadOnly Property Application As PCDLRN.Application Implements PCDLRN.CadPointOnSurface.Application
        Get
            ' Goes to the wrapped COM point, so it requires an instance built by the COM
            ' constructor.
            Return CadPointOnSurface.Application
        End Get
    End Property

    ReadOnly Property Parent As PCDLRN.CadPointsOnSurface Implements PCDLRN.CadPointOnSurface.Parent
        Get
            Return CadPointOnSurface.Parent
        End Get
    End Property

    ''' <summary>
    ''' Raised only through OnPropertyChanged, by the setters that call it.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Backing store for the interface coordinates and normal; the fields are written only by the
    ''' constructors.
    ''' </summary>
    Private _X As Double
    Private _Y As Double
    Private _Z As Double
    Private _I As Double
    Private _J As Double
    Private _K As Double
    ''' <summary>
    ''' Takes the property name as a string, so a renamed property must have its string argument
    ''' updated to match.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Classifies a point for circle handling; every new instance starts as UNDEFINED.
    ''' </summary>
    Public Enum ENUM_CADPOINT_ATTRIBUTE
        UNDEFINED
        IS_POINT_ON_CIRCLE
        CIRCLE_POINT
    End Enum


End Class
