''' <summary>
''' Wraps the feature view of a PC-DMIS command: its data by type and data set, and the automatic
''' moves and relative measurement kept with it.
''' </summary>
Public Class ClsFeatureCommandWrapper

    ''' <summary>Feature data that PCDLRN.FDATA_TYPES does not name.</summary>
    Public Enum ENUM_FDATA_TYPES
        FDATA_DIAMETER = 9001
        FDATA_SLOTD = 9002
        FDATA_SLOTL = 9003
        FDATA_THICKNESS = 9004
    End Enum

    Public Sub New(_FeatCmd As PCDLRN.FeatCmd, _WParent As ClsCommandWrapper)
        FeatCmd = _FeatCmd
        WParent = _WParent
    End Sub

    Public ReadOnly Property FeatCmd As PCDLRN.FeatCmd
    Public ReadOnly Property WParent As ClsCommandWrapper

    Public ReadOnly Property Parent As PCDLRN.Command
        Get
            Return WParent.Cmd
        End Get
    End Property

    Public Property ID As String
        Get
            Return FeatCmd.ID
        End Get
        Set(value As String)
            FeatCmd.ID = value
        End Set
    End Property

    Public Function GetData(PointData As PCDLRN.PointData, DataType As PCDLRN.FDATA_TYPES, DataSet As PCDLRN.FDATA_DATASET, CoordSys As PCDLRN.FDATA_COORDSYS, AlignID As String, Optional PlaneType As PCDLRN.ENUM_PLANE_TYPE = PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Return FeatCmd.GetData(PointData, DataType, DataSet, CoordSys, AlignID, PlaneType)
    End Function

    Public Function GetData(PointData As PCDLRN.PointData, DataType As ENUM_FDATA_TYPES, DataSet As PCDLRN.FDATA_DATASET, CoordSys As PCDLRN.FDATA_COORDSYS, AlignID As String, Optional PlaneType As PCDLRN.ENUM_PLANE_TYPE = PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Return FeatCmd.GetData(PointData, CType(CInt(DataType), PCDLRN.FDATA_TYPES), DataSet, CoordSys, AlignID, PlaneType)
    End Function

    Public Function GetData(PointData As ClsPCDPointDataWrapper, DataType As PCDLRN.FDATA_TYPES, DataSet As PCDLRN.FDATA_DATASET, CoordSys As PCDLRN.FDATA_COORDSYS, AlignID As String, Optional PlaneType As PCDLRN.ENUM_PLANE_TYPE = PCDLRN.ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
        Return FeatCmd.GetData(PointData.PointData, DataType, DataSet, CoordSys, AlignID, PlaneType)
    End Function

    Public Function PutPoint(PointType As PCDLRN.FPOINT_TYPES, DataSet As PCDLRN.FDATA_DATASET, X As Double, Y As Double, Z As Double) As Boolean
        Return FeatCmd.PutPoint(PointType, DataSet, X, Y, Z)
    End Function

    Public Function PutVector(VectorType As PCDLRN.FVECTOR_TYPES, DataSet As PCDLRN.FDATA_DATASET, I As Double, J As Double, K As Double) As Boolean
        Return FeatCmd.PutVector(VectorType, DataSet, I, J, K)
    End Function

    Public Function Evaluate(Optional EvalType As PCDLRN.EVALUATION_TYPES = PCDLRN.EVALUATION_TYPES.EVAluateCreate) As Boolean
        Return FeatCmd.Evaluate(EvalType)
    End Function

    ''' <summary>The safety distance kept with the feature; 0 when none is.</summary>
    Public ReadOnly Property AutoMoveDistance As Double
        Get
            Dim v As Object = Parent.GetToolkitData("SafeDistance")
            Return If(v Is Nothing, 0.0, CDbl(v))
        End Get
    End Property

    ''' <summary>
    ''' The safety distance after the feature: with an avoidance move both ways (3) the distance
    ''' kept is the second one written; 0 otherwise.
    ''' </summary>
    Public ReadOnly Property AutoMoveDistance2 As Double
        Get
            Return If(AutoMoveType = 3, AutoMoveDistance, 0.0)
        End Get
    End Property

    ''' <summary>The measured thickness of a thickness command.</summary>
    Public ReadOnly Property Thickness As Double
        Get
            Dim pd As New PCDLRN.PointData
            GetData(pd, ENUM_FDATA_TYPES.FDATA_THICKNESS, PCDLRN.FDATA_DATASET.FDATA_ACTDATA, PCDLRN.FDATA_COORDSYS.FDATA_PART, "")
            Return pd.X
        End Get
    End Property

    ''' <summary>The kind of avoidance move kept with the feature; 0 when none is.</summary>
    Public ReadOnly Property AutoMoveType As Integer
        Get
            Dim v As Object = Parent.GetToolkitData("AvoidanceMove")
            Return If(v Is Nothing, 0, CInt(v))
        End Get
    End Property

    ''' <summary>Automatic moves belong to features the machine measures on its own.</summary>
    Public ReadOnly Property IsAutoMovesCanBeWrittenToFeature As Boolean
        Get
            Return WParent.IsDCCFeature
        End Get
    End Property

    ''' <summary>The feature the measurement is relative to, as ReadRmeasFeature last read it.</summary>
    Public Property RMeasFeature As String

    Public Function ReadRmeasFeature() As String
        RMeasFeature = Parent.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
        Return RMeasFeature
    End Function

    ''' <summary>The end of the first location dimension behind the feature; Nothing when there is none.</summary>
    Public Function FindFeatureLocationEndDimensionCommand() As PCDLRN.Command
        Dim c As PCDLRN.Command = WParent.Uid.FindCommandFromUid()
        Do While c IsNot Nothing AndAlso c.Next()
            If c.Type = PCDLRN.OBTYPE.DIMENSION_END_LOCATION Then Return c
        Loop
        Return Nothing
    End Function

End Class

''' <summary>A PC-DMIS point or vector with its coordinates at hand.</summary>
Public Class ClsPCDPointDataWrapper

    Public Sub New()
        Me.New(New PCDLRN.PointData)
    End Sub

    Public Sub New(_PointData As PCDLRN.PointData)
        PointData = _PointData
    End Sub

    Public Property PointData As PCDLRN.PointData

    Public Shared Widening Operator CType(W As ClsPCDPointDataWrapper) As PCDLRN.PointData
        Return W?.PointData
    End Operator

    Public Property X As Double
        Get
            Return PointData.X
        End Get
        Set(value As Double)
            PointData.X = value
        End Set
    End Property

    Public Property Y As Double
        Get
            Return PointData.Y
        End Get
        Set(value As Double)
            PointData.Y = value
        End Set
    End Property

    Public Property Z As Double
        Get
            Return PointData.Z
        End Get
        Set(value As Double)
            PointData.Z = value
        End Set
    End Property

    Public ReadOnly Property I As Double
        Get
            Return PointData.I
        End Get
    End Property

    Public ReadOnly Property J As Double
        Get
            Return PointData.J
        End Get
    End Property

    Public ReadOnly Property K As Double
        Get
            Return PointData.K
        End Get
    End Property

    ''' <summary>Hands a COM point back at once; the wrapper holds no point afterwards.</summary>
    Public Sub FinalReleasePointDataComObject()
        Common.Math.PCDPointDataExtensions.ReleasePointData(PointData)
        PointData = Nothing
    End Sub

End Class
