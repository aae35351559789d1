' Wraps a PCDLRN basic scan command so that callers can use it through the same BasicScan
' interface and also read its measured hits in a simple form. Each interface member forwards to
' the BasicScanCommand object, which is captured once when the object is built. Hit reading works
' differently: NumHits, GetHit, GetAllHits and toString resolve the command again through uid on
' every call, by way of TryGetFeatCmd. The constructors catch exceptions and show them in a
' warning message box instead of rethrowing, so the object is still created; in that case
' BasicScanCommand can stay Nothing. Both constructors must set uid before anything reads Command.
Imports System.Text
Imports System.Globalization
Imports System.Windows

''' <summary>
''' Because it implements PCDLRN.BasicScan, an instance can be passed wherever that scan interface
''' is expected, and every call still reaches the wrapped command.
''' </summary>
Public Class ClsBasicScanWrapper
    Implements PCDLRN.BasicScan

    '''<summary>Klassenname als string ohne "."</summary>
    Private Const ConstClassName As String = "ClsBasicScanWrapper"

    ''' <summary>
    ''' Set only in the constructors and never refreshed, even though Command resolves the command
    ''' anew on each read. All forwarding members and properties go through this object.
    ''' </summary>
    Private BasicScanCommand As PCDLRN.BasicScan

    ''' <summary>
    ''' Takes the scan object straight from the given command rather than resolving it through uid.
    ''' InitProperties runs last because it reads from BasicScanCommand, which is only set on the
    ''' line before it.
    ''' </summary>
    Public Sub New(_PCDCommand As PCDLRN.Command, _PCDCommands As PCDLRN.Commands)
        Try
            uid = New ClsUID(_PCDCommand, _PCDCommands)
            BasicScanCommand = _PCDCommand.BasicScanCommand
            Call InitProperties()
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, $"{ConstClassName} - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the command through the given uid, so uid must be assigned before Command is read.
    ''' If the lookup gives Nothing, reading BasicScanCommand throws, the message box appears, and
    ''' the field stays Nothing.
    ''' </summary>
    Public Sub New(_uid As ClsUID)
        Dim ClassMethodName As String = $"{ConstClassName} - Sub New()"
        Try
            Me.uid = _uid
            BasicScanCommand = Me.Command.BasicScanCommand
            Call InitProperties()
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, ClassMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The assignment goes through the Method property setter, so the value read from the scan is
    ''' written back to it unchanged. Any failure here is shown in this method's own message box and
    ''' does not reach the constructor's handler.
    ''' </summary>
    Private Sub InitProperties()
        Const MethodName As String = "InitProperties"
        Dim ClassMethodName As String = $"{ConstClassName} - {MethodName}"

        Try
            Method = BasicScanCommand.Method
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, ClassMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    '''<summary>ClsUID</summary>
    Public Property uid() As ClsUID

    ''' <summary>
    ''' Not cached: each read calls FindCommandFromUid again. If uid is Nothing this throws;
    ''' TryGetFeatCmd catches that case, but direct callers do not.
    ''' </summary>
    Public ReadOnly Property Command As PCDLRN.Command
        Get
            Return uid.FindCommandFromUid
        End Get
    End Property


    ''' <summary>
    ''' Returns 0 both when the command cannot be resolved or is not a feature and when the feature
    ''' really has no hits, so callers cannot tell these cases apart.
    ''' </summary>
    Public ReadOnly Property NumHits As Integer
        Get
            Dim feat As PCDLRN.FeatCmd = TryGetFeatCmd
            If feat Is Nothing Then Return 0
            Return feat.NumHits
        End Get
    End Property

    ''' <summary>
    ''' Plain data holder for one hit: X, Y and Z come from the first hit data read and I, J and K
    ''' from the second.
    ''' </summary>
    Public Class ScanHit
        Public Property Index As Integer
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Property I As Double
        Public Property J As Double
        Public Property K As Double

        ''' <summary>
        ''' Uses the invariant culture and fixed widths so that lines line up. For example, Index 5
        ''' and X 1.5 give "Hit    5: XYZ=(    1.5000 ...": the index is padded to 4 places and each
        ''' coordinate to 10 places with four decimals.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format(
            Globalization.CultureInfo.InvariantCulture,
            "Hit {0,4}: XYZ=({1,10:F4} {2,10:F4} {3,10:F4})  IJK=({4,7:F4} {5,7:F4} {6,7:F4})",
            Index, X, Y, Z, I, J, K)
        End Function
    End Class


    ''' <summary>
    ''' The default dataset and coordinate system are numeric casts of the enums. GetAllHits uses
    ''' the same defaults, so a hit read on its own and one read in a list agree. The index is
    ''' passed unchanged to the feature, and GetAllHits counts from 1.
    ''' </summary>
    Public Function GetHit(index As Integer,
                           Optional dataset As PCDLRN.FDATA_DATASET = CType(3, PCDLRN.FDATA_DATASET),
                           Optional coordSys As PCDLRN.FDATA_COORDSYS = CType(13, PCDLRN.FDATA_COORDSYS),
                           Optional alignment As String = "") As ScanHit

        Dim feat As PCDLRN.FeatCmd = TryGetFeatCmd
        ' Nothing, rather than an exception, tells the caller that there is no feature command;
        ' GetAllHits relies on this to skip the entry.
        If feat Is Nothing Then Return Nothing

        ' Two reads of the same index that differ only in the hit data type, 0 and then 1. The X,
        ' Y and Z of the first become the position, and those of the second become the I, J and K
        ' of the result.
        Dim pt As PCDLRN.PointData = feat.GetHit(index, CType(0, PCDLRN.FHITDATA_TYPES), dataset, coordSys, alignment, CType(0, PCDLRN.ENUM_PLANE_TYPE))
        Dim vec As PCDLRN.PointData = feat.GetHit(index, CType(1, PCDLRN.FHITDATA_TYPES), dataset, coordSys, alignment, CType(0, PCDLRN.ENUM_PLANE_TYPE))

        Return New ScanHit() With {
            .Index = index,
            .X = pt.X, .Y = pt.Y, .Z = pt.Z,
            .I = vec.X, .J = vec.Y, .K = vec.Z
        }
    End Function

    ''' <summary>
    ''' Always returns a list and never Nothing: it is empty when there is no feature command or
    ''' when NumHits is 0 or less, since the loop from 1 to count then does not run.
    ''' </summary>
    Public Function GetAllHits(Optional dataset As PCDLRN.FDATA_DATASET = CType(3, PCDLRN.FDATA_DATASET),
                           Optional coordSys As PCDLRN.FDATA_COORDSYS = CType(13, PCDLRN.FDATA_COORDSYS),
                           Optional alignment As String = "") As List(Of ScanHit)

        Dim list As New List(Of ScanHit)

        Dim feat As PCDLRN.FeatCmd = TryGetFeatCmd
        If feat Is Nothing Then Return list

        ' The count is taken once. For NumHits 3 it calls GetHit(1), GetHit(2) and GetHit(3), and
        ' each of those resolves the command again through TryGetFeatCmd.
        Dim count As Integer = feat.NumHits
        For i As Integer = 1 To count
            Dim hit As ScanHit = GetHit(i, dataset, coordSys, alignment)
            ' A hit can be Nothing if resolving the command fails partway through the loop. Such
            ' entries are dropped, so the list can be shorter than NumHits.
            If hit IsNot Nothing Then list.Add(hit)
        Next

        Return list
    End Function

    ''' <summary>
    ''' Swallows every exception from the uid lookup, including the one when uid is Nothing, and
    ''' returns Nothing for commands that are not features. All hit reading depends on this never
    ''' throwing.
    ''' </summary>
    Private Function TryGetFeatCmd() As PCDLRN.FeatCmd
        Try
            Dim cmd As PCDLRN.Command = Me.Command
            If cmd Is Nothing OrElse Not cmd.IsFeature Then Return Nothing
            Return cmd.FeatureCommand
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' The header line is written only when uid is set, so without uid the text starts with the
    ''' line break before the hit count. Method, HitType and BoundaryPointCount are read outside the
    ''' Try, so a failure there reaches the caller. The header uses the current culture, while the
    ''' hit lines use the invariant culture of ScanHit.
    ''' </summary>
    Public Overrides Function toString() As String
        Dim sb As New Text.StringBuilder()
        If uid IsNot Nothing Then
            sb.AppendFormat(cultureinfo.CurrentCulture,
                            "{0}  Method={1}  HitType={2}  BoundaryPoints={3}",
                            uid.ToString, Method, HitType, BoundaryPointCount)
        End If

        Try
            Dim hits As List(Of ScanHit) = GetAllHits()
            ' Shows the number of hits actually read, not NumHits, so it matches the lines that
            ' follow even when some were skipped.
            sb.AppendLine() : sb.AppendFormat(CultureInfo.CurrentCulture, "NumHits = {0}", hits.Count) : sb.AppendLine()
            For Each h In hits
                sb.AppendLine(h.ToString)
            Next
        Catch ex As Exception
            ' Whatever was appended before the failure stays in the result, and the message text
            ' is added after it.
            sb.AppendLine() : sb.AppendFormat("<Hits nicht lesbar: {0}>", ex.Message)
        End Try

        Return sb.ToString

    End Function

   

    ''' <summary>
    ''' Every forwarding member from here on passes its arguments unchanged to BasicScanCommand and
    ''' returns its result. The Boolean it returns comes only from that call, and the wrapper adds
    ''' no checks or error handling.
    ''' </summary>
    Public Overloads Function SetMethodParams(bIn As PCDLRN.ENUM_SCAN_INOUT_TYPES, bCenteringType As Boolean, nCenteringDirection As Integer, dDiameter As Double, dArcAngle As Double, dDepth As Double, dPitch As Double) As Boolean Implements PCDLRN.IBasicScan.SetMethodParams
        Return BasicScanCommand.SetMethodParams(bIn, bCenteringType, nCenteringDirection, dDiameter, dArcAngle, dDepth, dPitch)
    End Function

    ''' <summary>
    ''' The ByRef parameters are passed straight through, so the values filled in by the wrapped
    ''' scan reach the caller's variables.
    ''' </summary>
    Public Overloads Function GetMethodParams(ByRef bIn As PCDLRN.ENUM_SCAN_INOUT_TYPES, ByRef bCenteringType As Boolean, ByRef nCenteringDirection As Integer, ByRef dDiameter As Double, ByRef dArcAngle As Double, ByRef dDepth As Double, ByRef dPitch As Double) As Boolean Implements PCDLRN.IBasicScan.GetMethodParams
        Return BasicScanCommand.GetMethodParams(bIn, bCenteringType, nCenteringDirection, dDiameter, dArcAngle, dDepth, dPitch)
    End Function

    ''' <summary>
    ''' As with the other Get methods, the outputs come back through the ByRef arguments, and the
    ''' Boolean result comes from the wrapped call.
    ''' </summary>
    Public Overloads Function GetBoundaryConditionParams(ByRef nCrossings As Integer, ByRef dRadius As Double, ByRef dHalfAngle As Double) As Boolean Implements PCDLRN.IBasicScan.GetBoundaryConditionParams
        Return BasicScanCommand.GetBoundaryConditionParams(nCrossings, dRadius, dHalfAngle)
    End Function

    Public Overloads Function SetBoundaryConditionParams(nCrossings As Integer, dRadius As Double, dHalfAngle As Double) As Boolean Implements PCDLRN.IBasicScan.SetBoundaryConditionParams
        Return BasicScanCommand.SetBoundaryConditionParams(nCrossings, dRadius, dHalfAngle)
    End Function

    Public Overloads Function SetNomsParams(dFindNomsTolerance As Double, dSurfaceThickness As Double, dEdgeThickness As Double) As Boolean Implements PCDLRN.IBasicScan.SetNomsParams
        Return BasicScanCommand.SetNomsParams(dFindNomsTolerance, dSurfaceThickness, dEdgeThickness)
    End Function

    Public Overloads Function GetNomsParams(ByRef dFindNomsTolerance As Double, ByRef dSurfaceThickness As Double, ByRef dEdgeThickness As Double) As Boolean Implements PCDLRN.IBasicScan.GetNomsParams
        Return BasicScanCommand.GetNomsParams(dFindNomsTolerance, dSurfaceThickness, dEdgeThickness)
    End Function

    Public Overloads Function SetFilterParams(dCutAxisLocation As Double, nAxis As Integer, dMaxIncrement As Double, dMinIncrement As Double, dMaxAngle As Double, dMinAngle As Double) As Boolean Implements PCDLRN.IBasicScan.SetFilterParams
        Return BasicScanCommand.SetFilterParams(dCutAxisLocation, nAxis, dMaxIncrement, dMinIncrement, dMaxAngle, dMinAngle)
    End Function

    Public Overloads Function SetHitParams(nInitSamples As Integer, nPermSamples As Integer, dSpacer As Double, dIndent As Double, dDepth As Double) As Boolean Implements PCDLRN.IBasicScan.SetHitParams
        Return BasicScanCommand.SetHitParams(nInitSamples, nPermSamples, dSpacer, dIndent, dDepth)
    End Function

    Public Overloads Function GetHitParams(ByRef nInitSamples As Integer, ByRef nPermSamples As Integer, ByRef dSpacer As Double, ByRef dIndent As Double, ByRef dDepth As Double) As Boolean Implements PCDLRN.IBasicScan.GetHitParams
        Return BasicScanCommand.GetHitParams(nInitSamples, nPermSamples, dSpacer, dIndent, dDepth)
    End Function

    Public Overloads Function GetFilterParams(ByRef dCutAxisLocation As Double, ByRef nAxis As Integer, ByRef dMaxIncrement As Double, ByRef dMinIncrement As Double, ByRef dMaxAngle As Double, ByRef dMinAngle As Double) As Boolean Implements PCDLRN.IBasicScan.GetFilterParams
        Return BasicScanCommand.GetFilterParams(dCutAxisLocation, nAxis, dMaxIncrement, dMinIncrement, dMaxAngle, dMinAngle)
    End Function

    ''' <summary>
    ''' Takes plain Integers instead of the enum types used by the matching properties, and hands
    ''' them over without conversion or range checks.
    ''' </summary>
    Public Overloads Function SetParams(Method As Integer, Filter As Integer, OperationMode As Integer, HitType As Integer, NominalMode As Integer, BoundaryCondition As Integer) As Boolean Implements PCDLRN.IBasicScan.SetParams
        Return BasicScanCommand.SetParams(Method, Filter, OperationMode, HitType, NominalMode, BoundaryCondition)
    End Function

    Public Overloads Function GetParams(ByRef Method As Integer, ByRef Filter As Integer, ByRef OperationMode As Integer, ByRef HitType As Integer, ByRef NominalMode As Integer, ByRef BoundaryCondition As Integer) As Boolean Implements PCDLRN.IBasicScan.GetParams
        Return BasicScanCommand.GetParams(Method, Filter, OperationMode, HitType, NominalMode, BoundaryCondition)
    End Function

    Public Overloads Function SetMethodPointData(MethodStart As PCDLRN.PointData, MethodEnd As PCDLRN.PointData, MethodInitTouch As PCDLRN.PointData, MethodEndTouch As PCDLRN.PointData, MethodInitDir As PCDLRN.PointData, MethodInitTopSurf As PCDLRN.PointData, MethodCutPlane As PCDLRN.PointData) As Boolean Implements PCDLRN.IBasicScan.SetMethodPointData
        Return BasicScanCommand.SetMethodPointData(MethodStart, MethodEnd, MethodInitTouch, MethodEndTouch, MethodInitDir, MethodInitTopSurf, MethodCutPlane)
    End Function

    ''' <summary>
    ''' Unlike the other Get methods, these parameters are ByVal, so the caller's variables cannot
    ''' be reassigned; only the PointData objects passed in are handed on.
    ''' </summary>
    Public Overloads Function GetMethodPointData(MethodStart As PCDLRN.PointData, MethodEnd As PCDLRN.PointData, MethodInitTouch As PCDLRN.PointData, MethodEndTouch As PCDLRN.PointData, MethodInitDir As PCDLRN.PointData, MethodInitTopSurf As PCDLRN.PointData, MethodCutPlane As PCDLRN.PointData) As Boolean Implements PCDLRN.IBasicScan.GetMethodPointData
        Return BasicScanCommand.GetMethodPointData(MethodStart, MethodEnd, MethodInitTouch, MethodEndTouch, MethodInitDir, MethodInitTopSurf, MethodCutPlane)
    End Function

    ''' <summary>
    ''' If construction failed and BasicScanCommand is Nothing, this and every other forwarding
    ''' member throw instead of returning False.
    ''' </summary>
    Public Overloads Function CreateBasicScan() As Boolean Implements PCDLRN.IBasicScan.CreateBasicScan
        Return BasicScanCommand.CreateBasicScan()
    End Function

    ''' <summary>
    ''' The index is forwarded as given, with no bounds check against BoundaryPointCount; the
    ''' coordinates come back through the ByRef arguments.
    ''' </summary>
    Public Overloads Function GetBoundaryPoint(index As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) As Boolean Implements PCDLRN.IBasicScan.GetBoundaryPoint
        Return BasicScanCommand.GetBoundaryPoint(index, X, Y, Z)
    End Function

    Public Overloads Function SetBoundaryPoint(index As Integer, X As Double, Y As Double, Z As Double) As Boolean Implements PCDLRN.IBasicScan.SetBoundaryPoint
        Return BasicScanCommand.SetBoundaryPoint(index, X, Y, Z)
    End Function

    Public Overloads Function AddControlPoint(ControlPoint As PCDLRN.ControlPoint) As Boolean Implements PCDLRN.IBasicScan.AddControlPoint
        Return BasicScanCommand.AddControlPoint(ControlPoint)
    End Function

    ''' <summary>
    ''' Returns the control point object from the wrapped scan as it is, without wrapping it.
    ''' </summary>
    Public Overloads Function GetControlPoint(index As Integer) As PCDLRN.ControlPoint Implements PCDLRN.IBasicScan.GetControlPoint
        Return BasicScanCommand.GetControlPoint(index)
    End Function

    ''' <summary>
    ''' The index and control point are forwarded as given, and the Boolean comes from the wrapped
    ''' call.
    ''' </summary>
    Public Overloads Function SetControlPoint(index As Integer, ControlPoint As PCDLRN.ControlPoint) As Boolean Implements PCDLRN.IBasicScan.SetControlPoint
        Return BasicScanCommand.SetControlPoint(index, ControlPoint)
    End Function

    Public Overloads Function RemoveControlPoint(index As Integer) As Boolean Implements PCDLRN.IBasicScan.RemoveControlPoint
        Return BasicScanCommand.RemoveControlPoint(index)
    End Function

    Public Overloads Function GetHitTValue(index As Integer, ByRef T As Double) As Boolean Implements PCDLRN.IBasicScan.GetHitTValue
        Return BasicScanCommand.GetHitTValue(index, T)
    End Function

    Public Overloads Function GenerateScan() As Boolean Implements PCDLRN.IBasicScan.GenerateScan
        Return BasicScanCommand.GenerateScan()
    End Function

    Public Overloads Function CopyHitDataToPath() As Boolean Implements PCDLRN.IBasicScan.CopyHitDataToPath
        Return BasicScanCommand.CopyHitDataToPath()
    End Function

    ''' <summary>
    ''' A Sub in the interface, so nothing reports success or failure to the caller.
    ''' </summary>
    Public Overloads Sub SetLearnModeStatus(val As Integer) Implements PCDLRN.IBasicScan.SetLearnModeStatus
        BasicScanCommand.SetLearnModeStatus(val)
    End Sub

    ''' <summary>
    ''' Reads and writes the wrapped scan directly each time, with no value kept in the wrapper.
    ''' InitProperties and the toString header both go through this property.
    ''' </summary>
    Public Overloads Property Method As PCDLRN.BSCANMETH_ENUM Implements PCDLRN.IBasicScan.Method
        Get
            Return BasicScanCommand.Method
        End Get
        Set(value As PCDLRN.BSCANMETH_ENUM)
            BasicScanCommand.Method = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for all the properties that follow: the getter reads and the setter writes
    ''' BasicScanCommand at the moment of the call.
    ''' </summary>
    Public Overloads Property Filter As PCDLRN.BSF_ENUM Implements PCDLRN.IBasicScan.Filter
        Get
            Return BasicScanCommand.Filter
        End Get
        Set(value As PCDLRN.BSF_ENUM)
            BasicScanCommand.Filter = value
        End Set
    End Property

    Public Overloads Property OperationMode As PCDLRN.BSCANOPMODE_ENUM Implements PCDLRN.IBasicScan.OperationMode
        Get
            Return BasicScanCommand.OperationMode
        End Get
        Set(value As PCDLRN.BSCANOPMODE_ENUM)
            BasicScanCommand.OperationMode = value
        End Set
    End Property

    Public Overloads Property HitType As PCDLRN.BSCANHIT_ENUM Implements PCDLRN.IBasicScan.HitType
        Get
            Return BasicScanCommand.HitType
        End Get
        Set(value As PCDLRN.BSCANHIT_ENUM)
            BasicScanCommand.HitType = value
        End Set
    End Property

    Public Overloads Property NominalMode As PCDLRN.BSCANNMODE_ENUM Implements PCDLRN.IBasicScan.NominalMode
        Get
            Return BasicScanCommand.NominalMode
        End Get
        Set(value As PCDLRN.BSCANNMODE_ENUM)
            BasicScanCommand.NominalMode = value
        End Set
    End Property

    Public Overloads Property BoundaryCondition As PCDLRN.BSBOUNDCOND_ENUM Implements PCDLRN.IBasicScan.BoundaryCondition
        Get
            Return BasicScanCommand.BoundaryCondition
        End Get
        Set(value As PCDLRN.BSBOUNDCOND_ENUM)
            BasicScanCommand.BoundaryCondition = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the PointData object from the wrapped scan, and the setter hands the given object to
    ''' it.
    ''' </summary>
    Public Overloads Property MethodStart As PCDLRN.PointData Implements PCDLRN.IBasicScan.MethodStart
        Get
            Return BasicScanCommand.MethodStart
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.MethodStart = value
        End Set
    End Property

    Public Overloads Property MethodEnd As PCDLRN.PointData Implements PCDLRN.IBasicScan.MethodEnd
        Get
            Return BasicScanCommand.MethodEnd
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.MethodEnd = value
        End Set
    End Property

    Public Overloads Property MethodInitTouch As PCDLRN.PointData Implements PCDLRN.IBasicScan.MethodInitTouch
        Get
            Return BasicScanCommand.MethodInitTouch
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.MethodInitTouch = value
        End Set
    End Property

    Public Overloads Property MethodEndTouch As PCDLRN.PointData Implements PCDLRN.IBasicScan.MethodEndTouch
        Get
            Return BasicScanCommand.MethodEndTouch
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.MethodEndTouch = value
        End Set
    End Property

    Public Overloads Property MethodInitDir As PCDLRN.PointData Implements PCDLRN.IBasicScan.MethodInitDir
        Get
            Return BasicScanCommand.MethodInitDir
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.MethodInitDir = value
        End Set
    End Property

    Public Overloads Property MethodInitTopSurf As PCDLRN.PointData Implements PCDLRN.IBasicScan.MethodInitTopSurf
        Get
            Return BasicScanCommand.MethodInitTopSurf
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.MethodInitTopSurf = value
        End Set
    End Property

    Public Overloads Property MethodCutPlane As PCDLRN.PointData Implements PCDLRN.IBasicScan.MethodCutPlane
        Get
            Return BasicScanCommand.MethodCutPlane
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.MethodCutPlane = value
        End Set
    End Property

    Public Overloads Property BoundaryConditionCenter As PCDLRN.PointData Implements PCDLRN.IBasicScan.BoundaryConditionCenter
        Get
            Return BasicScanCommand.BoundaryConditionCenter
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.BoundaryConditionCenter = value
        End Set
    End Property

    Public Overloads Property BoundaryConditionPlaneV As PCDLRN.PointData Implements PCDLRN.IBasicScan.BoundaryConditionPlaneV
        Get
            Return BasicScanCommand.BoundaryConditionPlaneV
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.BoundaryConditionPlaneV = value
        End Set
    End Property

    Public Overloads Property BoundaryConditionAxisV As PCDLRN.PointData Implements PCDLRN.IBasicScan.BoundaryConditionAxisV
        Get
            Return BasicScanCommand.BoundaryConditionAxisV
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.BoundaryConditionAxisV = value
        End Set
    End Property

    Public Overloads Property BoundaryConditionEndApproach As PCDLRN.PointData Implements PCDLRN.IBasicScan.BoundaryConditionEndApproach
        Get
            Return BasicScanCommand.BoundaryConditionEndApproach
        End Get
        Set(value As PCDLRN.PointData)
            BasicScanCommand.BoundaryConditionEndApproach = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean options are also passed through unchanged in both directions.
    ''' </summary>
    Public Overloads Property SinglePoint As Boolean Implements PCDLRN.IBasicScan.SinglePoint
        Get
            Return BasicScanCommand.SinglePoint
        End Get
        Set(value As Boolean)
            BasicScanCommand.SinglePoint = value
        End Set
    End Property

    Public Overloads Property AutoClearPlane As Boolean Implements PCDLRN.IBasicScan.AutoClearPlane
        Get
            Return BasicScanCommand.AutoClearPlane
        End Get
        Set(value As Boolean)
            BasicScanCommand.AutoClearPlane = value
        End Set
    End Property

    Public Overloads Property DisplayHits As Boolean Implements PCDLRN.IBasicScan.DisplayHits
        Get
            Return BasicScanCommand.DisplayHits
        End Get
        Set(value As Boolean)
            BasicScanCommand.DisplayHits = value
        End Set
    End Property

    ''' <summary>
    ''' The toString header reports this value, which can differ from the number of measured hits
    ''' returned by NumHits.
    ''' </summary>
    Public Overloads Property BoundaryPointCount As Integer Implements PCDLRN.IBasicScan.BoundaryPointCount
        Get
            Return BasicScanCommand.BoundaryPointCount
        End Get
        Set(value As Integer)
            BasicScanCommand.BoundaryPointCount = value
        End Set
    End Property

End Class
