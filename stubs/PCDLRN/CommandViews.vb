' Stand-in for PC-DMIS's automation interface (PCDLRN): the typed views of a command (feature,
' alignment, dimension, flow control, comment). Each keeps what is put into it, in memory.

Public Interface IFeatCmd
    Property ID As String
    Function GetData(PointData As PointData, DataType As FDATA_TYPES, DataSet As FDATA_DATASET, CoordSys As FDATA_COORDSYS, AlignID As String, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
    Function PutData(PointData As PointData, DataType As FDATA_TYPES, DataSet As FDATA_DATASET, CoordSys As FDATA_COORDSYS, AlignID As String, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean
End Interface

''' <summary>A feature's data: points and vectors by data type and data set.</summary>
Partial Public Class FeatCmd
    Implements IFeatCmd

    Private ReadOnly m_Command As Command
    ' Keyed by the data type's name and the data set, so that PutPoint/PutVector and
    ' GetData/PutData reach the same values.
    Private ReadOnly m_Data As New Dictionary(Of String, Double())

    Friend Sub New(cmd As Command)
        m_Command = cmd
    End Sub

    Public Property ID As String Implements IFeatCmd.ID
        Get
            Return m_Command.ID
        End Get
        Set(value As String)
            m_Command.ID = value
        End Set
    End Property

    ''' <summary>Works the feature out from the data put into it; in memory the data stands as put.</summary>
    Public Function Evaluate(Optional EvalType As EVALUATION_TYPES = EVALUATION_TYPES.EVAluateCreate) As Boolean
        Return m_Command.Compute()
    End Function

    ''' <summary>The nominal diameter, as put under FDATA_DIA1 into the theoretical data.</summary>
    Public ReadOnly Property TheoDiam As Double
        Get
            Dim d, y, z As Double
            Read(Key(FDATA_TYPES.FDATA_DIA1, FDATA_DATASET.FDATA_THEO), d, y, z)
            Return d
        End Get
    End Property

    Private Shared Function Key(DataType As [Enum], DataSet As FDATA_DATASET) As String
        Return $"{DataType}|{CInt(DataSet)}"
    End Function

    Private Function Read(k As String, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
        Dim v() As Double = Nothing
        If Not m_Data.TryGetValue(k, v) Then Return False
        x = v(0) : y = v(1) : z = v(2)
        Return True
    End Function

    Public Function GetData(PointData As PointData, DataType As FDATA_TYPES, DataSet As FDATA_DATASET, CoordSys As FDATA_COORDSYS, AlignID As String, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean Implements IFeatCmd.GetData
        Dim x, y, z As Double
        If Not Read(Key(DataType, DataSet), x, y, z) Then Return False
        PointData.XYZ(x, y, z)
        Return True
    End Function

    Public Function PutData(PointData As PointData, DataType As FDATA_TYPES, DataSet As FDATA_DATASET, CoordSys As FDATA_COORDSYS, AlignID As String, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As Boolean Implements IFeatCmd.PutData
        m_Data(Key(DataType, DataSet)) = {PointData.X, PointData.Y, PointData.Z}
        Return True
    End Function

    ' Hits by number (1-based), hit data type and data set.
    Private ReadOnly m_Hits As New Dictionary(Of String, Double())
    Private m_NumHits As Integer

    Public ReadOnly Property NumHits As Integer
        Get
            Return m_NumHits
        End Get
    End Property

    Public Function SetHit(Index As Integer, HitType As FHITDATA_TYPES, DataSet As FDATA_DATASET, X As Double, Y As Double, Z As Double) As Boolean
        m_Hits($"{Index}|{CInt(HitType)}|{CInt(DataSet)}") = {X, Y, Z}
        m_NumHits = System.Math.Max(m_NumHits, Index)
        Return True
    End Function

    ''' <summary>Takes the hits set into the feature; in memory they are in it as set.</summary>
    Public Function GenerateHits() As Boolean
        Return m_NumHits > 0
    End Function

    ''' <summary>The hit as set; Nothing when that hit was never set.</summary>
    Public Function GetHit(Index As Integer, HitType As FHITDATA_TYPES, DataSet As FDATA_DATASET, CoordSys As FDATA_COORDSYS, AlignID As String, Optional PlaneType As ENUM_PLANE_TYPE = ENUM_PLANE_TYPE.PLANE_NONE) As PointData
        Dim v() As Double = Nothing
        If Not m_Hits.TryGetValue($"{Index}|{CInt(HitType)}|{CInt(DataSet)}", v) Then Return Nothing
        Dim p As New PointData
        p.XYZ(v(0), v(1), v(2))
        Return p
    End Function

    Public Function PutPoint(PointType As FPOINT_TYPES, DataSet As FDATA_DATASET, X As Double, Y As Double, Z As Double) As Boolean
        m_Data(Key(PointType, DataSet)) = {X, Y, Z}
        Return True
    End Function

    Public Function PutVector(VectorType As FVECTOR_TYPES, DataSet As FDATA_DATASET, I As Double, J As Double, K As Double) As Boolean
        m_Data(Key(VectorType, DataSet)) = {I, J, K}
        Return True
    End Function

    Public Function GetVector(VectorType As FVECTOR_TYPES, DataSet As FDATA_DATASET, ByRef I As Double, ByRef J As Double, ByRef K As Double) As Boolean
        Return Read(Key(VectorType, DataSet), I, J, K)
    End Function

End Class

''' <summary>An alignment: its CAD-to-part and machine-to-part systems.</summary>
Partial Public Class AlignCmnd

    Private ReadOnly m_Command As Command

    Friend Sub New(cmd As Command)
        m_Command = cmd
    End Sub

    Public ReadOnly Property ID As String
        Get
            Return m_Command.ID
        End Get
    End Property

    ''' <summary>A command can stand where its alignment view is given.</summary>
    Public Shared Widening Operator CType(Align As AlignCmnd) As Command
        Return If(Align Is Nothing, Nothing, New Command(Align.m_Command.Parent, Align.m_Command.m_Data))
    End Operator

    ''' <summary>For an offset alignment: the axis it works along.</summary>
    Public Property AXIS As ENUM_AXIS_TYPE

    ''' <summary>For an iterative alignment: the axes that its level, rotate and origin features set.</summary>
    Public Property IterativeLevelAxis As PAXISTYPE
    Public Property IterativeRotateAxis As PAXISTYPE
    Public Property IterativeOriginAxis As PAXISTYPE

    Public Property CadToPartMatrix As New DmisMatrix
    Public Property MachineToPartMatrix As New DmisMatrix

    ''' <summary>The ID of the alignment this one starts from.</summary>
    Public Property InitID As String = ""

    ''' <summary>For an iterative alignment: the label its loop starts at.</summary>
    Public Property StartLabel As String = ""

End Class

''' <summary>A dimension: nominal, tolerances, measured value and the features it refers to.</summary>
Partial Public Class DimensionCmd

    Private ReadOnly m_Command As Command

    Friend Sub New(cmd As Command)
        m_Command = cmd
    End Sub

    Public Property ID As String
        Get
            Return m_Command.ID
        End Get
        Set(value As String)
            m_Command.ID = value
        End Set
    End Property

    ''' <summary>The command of this dimension.</summary>
    Public ReadOnly Property Parent As Command
        Get
            Return New Command(m_Command.Parent, m_Command.m_Data)
        End Get
    End Property

    Public Property Nominal As Double
    Public Property Plus As Double
    Public Property Minus As Double
    Public Property Feat1 As String = ""
    Public Property Feat2 As String = ""

    ''' <summary>For an axis line of a location dimension: its axis (X, Y, Z, RT ...).</summary>
    Public Property AxisLetter As String = ""

End Class

''' <summary>A flow-control command; an assignment keeps its two sides.</summary>
Partial Public Class FlowControlCmd

    Private ReadOnly m_Command As Command
    Private m_Left As String = ""
    Private m_Right As String = ""

    Friend Sub New(cmd As Command)
        m_Command = cmd
    End Sub

    Public Function SetLeftSideOfAssignment(Expression As String) As Boolean
        m_Left = Expression
        Return True
    End Function

    Public Function SetRightSideOfAssignment(Expression As String) As Boolean
        m_Right = Expression
        Return True
    End Function

    Public Function GetLeftSideOfExpression() As String
        Return m_Left
    End Function

    Public Function GetRightSideOfExpression() As String
        Return m_Right
    End Function

End Class

''' <summary>A comment: its lines of text, 1-based.</summary>
Partial Public Class Comment

    Private ReadOnly m_Command As Command
    Private ReadOnly m_Lines As New List(Of String)

    Friend Sub New(cmd As Command)
        m_Command = cmd
    End Sub

    Public Function SetLine(Index As Integer, Text As String) As Boolean
        While m_Lines.Count < Index
            m_Lines.Add("")
        End While
        m_Lines(Index - 1) = Text
        Return True
    End Function

    ''' <summary>The line; an empty string past the last one.</summary>
    Public Function GetLine(Index As Integer) As String
        Return If(Index >= 1 AndAlso Index <= m_Lines.Count, m_Lines(Index - 1), "")
    End Function

    Public ReadOnly Property Comment As String
        Get
            Return String.Join(vbCrLf, m_Lines)
        End Get
    End Property

End Class

''' <summary>A move command: the position it moves to.</summary>
Partial Public Class MoveCmd

    Private ReadOnly m_Command As Command

    Friend Sub New(cmd As Command)
        m_Command = cmd
    End Sub

    ''' <summary>The position, held in the command's FLD_X, FLD_Y and FLD_Z fields (texts in the user's culture).</summary>
    Public Property XYZ As PointData
        Get
            Dim p As New PointData
            p.XYZ(Coordinate(ENUM_FIELD_TYPES.FLD_X), Coordinate(ENUM_FIELD_TYPES.FLD_Y), Coordinate(ENUM_FIELD_TYPES.FLD_Z))
            Return p
        End Get
        Set(value As PointData)
            m_Command.PutText(CStr(value.X), ENUM_FIELD_TYPES.FLD_X, 0)
            m_Command.PutText(CStr(value.Y), ENUM_FIELD_TYPES.FLD_Y, 0)
            m_Command.PutText(CStr(value.Z), ENUM_FIELD_TYPES.FLD_Z, 0)
        End Set
    End Property

    Private Function Coordinate(Field As ENUM_FIELD_TYPES) As Double
        Dim s As String = m_Command.GetText(Field, 0)
        Return If(s = "", 0, CDbl(s))
    End Function

End Class
