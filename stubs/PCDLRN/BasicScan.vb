' Stand-in for PC-DMIS's automation interface (PCDLRN): the settings of a basic scan command,
' held in memory so that what is set can be read back.

Public Interface IBasicScan
    Function SetMethodParams(bIn As ENUM_SCAN_INOUT_TYPES, bCenteringType As Boolean, nCenteringDirection As Integer, dDiameter As Double, dArcAngle As Double, dDepth As Double, dPitch As Double) As Boolean
    Function GetMethodParams(ByRef bIn As ENUM_SCAN_INOUT_TYPES, ByRef bCenteringType As Boolean, ByRef nCenteringDirection As Integer, ByRef dDiameter As Double, ByRef dArcAngle As Double, ByRef dDepth As Double, ByRef dPitch As Double) As Boolean
    Function GetBoundaryConditionParams(ByRef nCrossings As Integer, ByRef dRadius As Double, ByRef dHalfAngle As Double) As Boolean
    Function SetBoundaryConditionParams(nCrossings As Integer, dRadius As Double, dHalfAngle As Double) As Boolean
    Function SetNomsParams(dFindNomsTolerance As Double, dSurfaceThickness As Double, dEdgeThickness As Double) As Boolean
    Function GetNomsParams(ByRef dFindNomsTolerance As Double, ByRef dSurfaceThickness As Double, ByRef dEdgeThickness As Double) As Boolean
    Function SetFilterParams(dCutAxisLocation As Double, nAxis As Integer, dMaxIncrement As Double, dMinIncrement As Double, dMaxAngle As Double, dMinAngle As Double) As Boolean
    Function SetHitParams(nInitSamples As Integer, nPermSamples As Integer, dSpacer As Double, dIndent As Double, dDepth As Double) As Boolean
    Function GetHitParams(ByRef nInitSamples As Integer, ByRef nPermSamples As Integer, ByRef dSpacer As Double, ByRef dIndent As Double, ByRef dDepth As Double) As Boolean
    Function GetFilterParams(ByRef dCutAxisLocation As Double, ByRef nAxis As Integer, ByRef dMaxIncrement As Double, ByRef dMinIncrement As Double, ByRef dMaxAngle As Double, ByRef dMinAngle As Double) As Boolean
    Function SetParams(Method As Integer, Filter As Integer, OperationMode As Integer, HitType As Integer, NominalMode As Integer, BoundaryCondition As Integer) As Boolean
    Function GetParams(ByRef Method As Integer, ByRef Filter As Integer, ByRef OperationMode As Integer, ByRef HitType As Integer, ByRef NominalMode As Integer, ByRef BoundaryCondition As Integer) As Boolean
    Function SetMethodPointData(MethodStart As PointData, MethodEnd As PointData, MethodInitTouch As PointData, MethodEndTouch As PointData, MethodInitDir As PointData, MethodInitTopSurf As PointData, MethodCutPlane As PointData) As Boolean
    Function GetMethodPointData(MethodStart As PointData, MethodEnd As PointData, MethodInitTouch As PointData, MethodEndTouch As PointData, MethodInitDir As PointData, MethodInitTopSurf As PointData, MethodCutPlane As PointData) As Boolean
    Function CreateBasicScan() As Boolean
    Function GetBoundaryPoint(index As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) As Boolean
    Function SetBoundaryPoint(index As Integer, X As Double, Y As Double, Z As Double) As Boolean
    Function AddControlPoint(ControlPoint As ControlPoint) As Boolean
    Function GetControlPoint(index As Integer) As ControlPoint
    Function SetControlPoint(index As Integer, ControlPoint As ControlPoint) As Boolean
    Function RemoveControlPoint(index As Integer) As Boolean
    Function GetHitTValue(index As Integer, ByRef T As Double) As Boolean
    Function GenerateScan() As Boolean
    Function CopyHitDataToPath() As Boolean
    Sub SetLearnModeStatus(val As Integer)
    Property Method As BSCANMETH_ENUM
    Property Filter As BSF_ENUM
    Property OperationMode As BSCANOPMODE_ENUM
    Property HitType As BSCANHIT_ENUM
    Property NominalMode As BSCANNMODE_ENUM
    Property BoundaryCondition As BSBOUNDCOND_ENUM
    Property MethodStart As PointData
    Property MethodEnd As PointData
    Property MethodInitTouch As PointData
    Property MethodEndTouch As PointData
    Property MethodInitDir As PointData
    Property MethodInitTopSurf As PointData
    Property MethodCutPlane As PointData
    Property BoundaryConditionCenter As PointData
    Property BoundaryConditionPlaneV As PointData
    Property BoundaryConditionAxisV As PointData
    Property BoundaryConditionEndApproach As PointData
    Property SinglePoint As Boolean
    Property AutoClearPlane As Boolean
    Property DisplayHits As Boolean
    Property BoundaryPointCount As Integer
End Interface

Public Interface BasicScan
    Inherits IBasicScan
End Interface

''' <summary>A basic scan's settings, kept as set.</summary>
Partial Public Class BasicScanCmd
    Implements BasicScan

    ' Parameter groups by name, each a list of the values last set.
    Private ReadOnly m_Groups As New Dictionary(Of String, Object())
    Private ReadOnly m_BoundaryPoints As New Dictionary(Of Integer, Double())
    Private ReadOnly m_ControlPoints As New List(Of ControlPoint)
    Private m_LearnModeStatus As Integer

    Private Function PutGroup(name As String, ParamArray values() As Object) As Boolean
        m_Groups(name) = values
        Return True
    End Function

    Private Function GetGroup(name As String) As Object()
        Dim v() As Object = Nothing
        Return If(m_Groups.TryGetValue(name, v), v, Nothing)
    End Function

    Public Function SetMethodParams(bIn As ENUM_SCAN_INOUT_TYPES, bCenteringType As Boolean, nCenteringDirection As Integer, dDiameter As Double, dArcAngle As Double, dDepth As Double, dPitch As Double) As Boolean Implements IBasicScan.SetMethodParams
        Return PutGroup("MethodParams", bIn, bCenteringType, nCenteringDirection, dDiameter, dArcAngle, dDepth, dPitch)
    End Function

    Public Function GetMethodParams(ByRef bIn As ENUM_SCAN_INOUT_TYPES, ByRef bCenteringType As Boolean, ByRef nCenteringDirection As Integer, ByRef dDiameter As Double, ByRef dArcAngle As Double, ByRef dDepth As Double, ByRef dPitch As Double) As Boolean Implements IBasicScan.GetMethodParams
        Dim v() As Object = GetGroup("MethodParams")
        If v Is Nothing Then Return False
        bIn = v(0)
        bCenteringType = v(1)
        nCenteringDirection = v(2)
        dDiameter = v(3)
        dArcAngle = v(4)
        dDepth = v(5)
        dPitch = v(6)
        Return True
    End Function

    Public Function GetBoundaryConditionParams(ByRef nCrossings As Integer, ByRef dRadius As Double, ByRef dHalfAngle As Double) As Boolean Implements IBasicScan.GetBoundaryConditionParams
        Dim v() As Object = GetGroup("BoundaryConditionParams")
        If v Is Nothing Then Return False
        nCrossings = v(0)
        dRadius = v(1)
        dHalfAngle = v(2)
        Return True
    End Function

    Public Function SetBoundaryConditionParams(nCrossings As Integer, dRadius As Double, dHalfAngle As Double) As Boolean Implements IBasicScan.SetBoundaryConditionParams
        Return PutGroup("BoundaryConditionParams", nCrossings, dRadius, dHalfAngle)
    End Function

    Public Function SetNomsParams(dFindNomsTolerance As Double, dSurfaceThickness As Double, dEdgeThickness As Double) As Boolean Implements IBasicScan.SetNomsParams
        Return PutGroup("NomsParams", dFindNomsTolerance, dSurfaceThickness, dEdgeThickness)
    End Function

    Public Function GetNomsParams(ByRef dFindNomsTolerance As Double, ByRef dSurfaceThickness As Double, ByRef dEdgeThickness As Double) As Boolean Implements IBasicScan.GetNomsParams
        Dim v() As Object = GetGroup("NomsParams")
        If v Is Nothing Then Return False
        dFindNomsTolerance = v(0)
        dSurfaceThickness = v(1)
        dEdgeThickness = v(2)
        Return True
    End Function

    Public Function SetFilterParams(dCutAxisLocation As Double, nAxis As Integer, dMaxIncrement As Double, dMinIncrement As Double, dMaxAngle As Double, dMinAngle As Double) As Boolean Implements IBasicScan.SetFilterParams
        Return PutGroup("FilterParams", dCutAxisLocation, nAxis, dMaxIncrement, dMinIncrement, dMaxAngle, dMinAngle)
    End Function

    Public Function SetHitParams(nInitSamples As Integer, nPermSamples As Integer, dSpacer As Double, dIndent As Double, dDepth As Double) As Boolean Implements IBasicScan.SetHitParams
        Return PutGroup("HitParams", nInitSamples, nPermSamples, dSpacer, dIndent, dDepth)
    End Function

    Public Function GetHitParams(ByRef nInitSamples As Integer, ByRef nPermSamples As Integer, ByRef dSpacer As Double, ByRef dIndent As Double, ByRef dDepth As Double) As Boolean Implements IBasicScan.GetHitParams
        Dim v() As Object = GetGroup("HitParams")
        If v Is Nothing Then Return False
        nInitSamples = v(0)
        nPermSamples = v(1)
        dSpacer = v(2)
        dIndent = v(3)
        dDepth = v(4)
        Return True
    End Function

    Public Function GetFilterParams(ByRef dCutAxisLocation As Double, ByRef nAxis As Integer, ByRef dMaxIncrement As Double, ByRef dMinIncrement As Double, ByRef dMaxAngle As Double, ByRef dMinAngle As Double) As Boolean Implements IBasicScan.GetFilterParams
        Dim v() As Object = GetGroup("FilterParams")
        If v Is Nothing Then Return False
        dCutAxisLocation = v(0)
        nAxis = v(1)
        dMaxIncrement = v(2)
        dMinIncrement = v(3)
        dMaxAngle = v(4)
        dMinAngle = v(5)
        Return True
    End Function

    Public Function SetParams(Method As Integer, Filter As Integer, OperationMode As Integer, HitType As Integer, NominalMode As Integer, BoundaryCondition As Integer) As Boolean Implements IBasicScan.SetParams
        Return PutGroup("Params", Method, Filter, OperationMode, HitType, NominalMode, BoundaryCondition)
    End Function

    Public Function GetParams(ByRef Method As Integer, ByRef Filter As Integer, ByRef OperationMode As Integer, ByRef HitType As Integer, ByRef NominalMode As Integer, ByRef BoundaryCondition As Integer) As Boolean Implements IBasicScan.GetParams
        Dim v() As Object = GetGroup("Params")
        If v Is Nothing Then Return False
        Method = v(0)
        Filter = v(1)
        OperationMode = v(2)
        HitType = v(3)
        NominalMode = v(4)
        BoundaryCondition = v(5)
        Return True
    End Function

    Public Function SetMethodPointData(MethodStart As PointData, MethodEnd As PointData, MethodInitTouch As PointData, MethodEndTouch As PointData, MethodInitDir As PointData, MethodInitTopSurf As PointData, MethodCutPlane As PointData) As Boolean Implements IBasicScan.SetMethodPointData
        Me.MethodStart = MethodStart : Me.MethodEnd = MethodEnd
        Me.MethodInitTouch = MethodInitTouch : Me.MethodEndTouch = MethodEndTouch
        Me.MethodInitDir = MethodInitDir : Me.MethodInitTopSurf = MethodInitTopSurf
        Me.MethodCutPlane = MethodCutPlane
        Return True
    End Function

    Public Function GetMethodPointData(MethodStart As PointData, MethodEnd As PointData, MethodInitTouch As PointData, MethodEndTouch As PointData, MethodInitDir As PointData, MethodInitTopSurf As PointData, MethodCutPlane As PointData) As Boolean Implements IBasicScan.GetMethodPointData
        Dim src() As PointData = {Me.MethodStart, Me.MethodEnd, Me.MethodInitTouch, Me.MethodEndTouch, Me.MethodInitDir, Me.MethodInitTopSurf, Me.MethodCutPlane}
        Dim dst() As PointData = {MethodStart, MethodEnd, MethodInitTouch, MethodEndTouch, MethodInitDir, MethodInitTopSurf, MethodCutPlane}
        For n = 0 To 6
            If src(n) Is Nothing Then Return False
            If dst(n) IsNot Nothing Then dst(n).XYZ(src(n).X, src(n).Y, src(n).Z)
        Next
        Return True
    End Function

    ''' <summary>
    ''' In PC-DMIS this builds the scan command from its settings. This stub builds nothing and
    ''' returns True only once SetParams has been called or Method has been given a nonzero value,
    ''' so a fresh object gives False.
    ''' </summary>
    Public Function CreateBasicScan() As Boolean Implements IBasicScan.CreateBasicScan
        ' The scan is its settings; in memory there is nothing more to build.
        Return GetGroup("Params") IsNot Nothing OrElse Method <> 0
    End Function

    Public Function GetBoundaryPoint(index As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) As Boolean Implements IBasicScan.GetBoundaryPoint
        Dim v() As Double = Nothing
        If Not m_BoundaryPoints.TryGetValue(index, v) Then Return False
        X = v(0) : Y = v(1) : Z = v(2)
        Return True
    End Function

    Public Function SetBoundaryPoint(index As Integer, X As Double, Y As Double, Z As Double) As Boolean Implements IBasicScan.SetBoundaryPoint
        m_BoundaryPoints(index) = {X, Y, Z}
        BoundaryPointCount = System.Math.Max(BoundaryPointCount, index)
        Return True
    End Function

    Public Function AddControlPoint(ControlPoint As ControlPoint) As Boolean Implements IBasicScan.AddControlPoint
        m_ControlPoints.Add(ControlPoint)
        Return True
    End Function

    Public Function GetControlPoint(index As Integer) As ControlPoint Implements IBasicScan.GetControlPoint
        If index < 1 OrElse index > m_ControlPoints.Count Then Return Nothing
        Return m_ControlPoints(index - 1)
    End Function

    Public Function SetControlPoint(index As Integer, ControlPoint As ControlPoint) As Boolean Implements IBasicScan.SetControlPoint
        If index < 1 OrElse index > m_ControlPoints.Count Then Return False
        m_ControlPoints(index - 1) = ControlPoint
        Return True
    End Function

    Public Function RemoveControlPoint(index As Integer) As Boolean Implements IBasicScan.RemoveControlPoint
        If index < 1 OrElse index > m_ControlPoints.Count Then Return False
        m_ControlPoints.RemoveAt(index - 1)
        Return True
    End Function

    Public Function GetHitTValue(index As Integer, ByRef T As Double) As Boolean Implements IBasicScan.GetHitTValue
        ' Scan hits come from the machine's path over the CAD surfaces, which are not worked out in memory.
        Return False
    End Function

    ''' <summary>
    ''' PC-DMIS computes the scan's hits here. In this stub all three hit members always return
    ''' False, so no hit data ever exists for a caller to read back.
    ''' </summary>
    Public Function GenerateScan() As Boolean Implements IBasicScan.GenerateScan
        ' Scan hits come from the machine's path over the CAD surfaces, which are not worked out in memory.
        Return False
    End Function

    Public Function CopyHitDataToPath() As Boolean Implements IBasicScan.CopyHitDataToPath
        ' Scan hits come from the machine's path over the CAD surfaces, which are not worked out in memory.
        Return False
    End Function

    Public Sub SetLearnModeStatus(val As Integer) Implements IBasicScan.SetLearnModeStatus
        m_LearnModeStatus = val
    End Sub

    Public Property Method As BSCANMETH_ENUM Implements IBasicScan.Method
    Public Property Filter As BSF_ENUM Implements IBasicScan.Filter
    Public Property OperationMode As BSCANOPMODE_ENUM Implements IBasicScan.OperationMode
    Public Property HitType As BSCANHIT_ENUM Implements IBasicScan.HitType
    Public Property NominalMode As BSCANNMODE_ENUM Implements IBasicScan.NominalMode
    Public Property BoundaryCondition As BSBOUNDCOND_ENUM Implements IBasicScan.BoundaryCondition
    Public Property MethodStart As PointData Implements IBasicScan.MethodStart
    Public Property MethodEnd As PointData Implements IBasicScan.MethodEnd
    Public Property MethodInitTouch As PointData Implements IBasicScan.MethodInitTouch
    Public Property MethodEndTouch As PointData Implements IBasicScan.MethodEndTouch
    Public Property MethodInitDir As PointData Implements IBasicScan.MethodInitDir
    Public Property MethodInitTopSurf As PointData Implements IBasicScan.MethodInitTopSurf
    Public Property MethodCutPlane As PointData Implements IBasicScan.MethodCutPlane
    Public Property BoundaryConditionCenter As PointData Implements IBasicScan.BoundaryConditionCenter
    Public Property BoundaryConditionPlaneV As PointData Implements IBasicScan.BoundaryConditionPlaneV
    Public Property BoundaryConditionAxisV As PointData Implements IBasicScan.BoundaryConditionAxisV
    Public Property BoundaryConditionEndApproach As PointData Implements IBasicScan.BoundaryConditionEndApproach
    Public Property SinglePoint As Boolean Implements IBasicScan.SinglePoint
    Public Property AutoClearPlane As Boolean Implements IBasicScan.AutoClearPlane
    Public Property DisplayHits As Boolean Implements IBasicScan.DisplayHits
    Public Property BoundaryPointCount As Integer Implements IBasicScan.BoundaryPointCount
End Class

''' <summary>A control point of a scan path.</summary>
Partial Public Class ControlPoint
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double
End Class
