' Builds, for one CSV feature, a collection of edge points that each pair a hit on the surrounding
' surface with a hit on the hole feature, and writes those points and related hits into the PCDLRN
' command list. The full constructor runs the whole chain in a fixed order. It takes surface and
' hole points from the CSV definition, or falls back to the hit lists held by ClsVWLochMessung. It
' passes each list through MP.GetHitsInPlane and MP.PierceHitsByLine, derives feature hits from
' boundary points offset by the measure depth, and computes approach moves on the prehit planes.
' Every list exists in a plain and a Flipped variant, and CreateTELRILINEdgePoints runs last,
' publishing the results back onto the shared ClsVWLochMessung and assembling the plain, flipped
' and align edge point collections. Almost every method catches its own exceptions, shows them in
' a message box and returns whatever partial result it had.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.Localization
Imports Common.Math.SOLLETIX
Imports MessageBox = System.Windows.MessageBox
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxImage = System.Windows.MessageBoxImage

#End Region ' Imports

Namespace VWLochmessung
    ''' <summary>
    ''' A collection of ClsVWEdgePoint that also owns the intermediate hit lists it was computed
    ''' from. Instances made by AssembleVWEdgePoints use the parameterless constructor, so only the
    ''' instance built by the full constructor holds computed hit lists; the assembled ones carry
    ''' just CSVFeature, VWLochMessung and their edge points.
    ''' </summary>
    Public Class ClsVWEdgePoints
        Inherits ObservableCollection(Of ClsVWEdgePoint)

#Region "Fields"

        ''' <summary>
        ''' Prefix for every message box title in this class, combined with the method name so a
        ''' shown error names its source.
        ''' </summary>
        Const ConstClassName As String = "ClsVWEdgePoints"
        ''' <summary>
        ''' Assigned only inside the full constructor, from CreateEdgePointHitsFromCSVFeature. It is
        ''' True when the CSV definition gave equal, non-zero counts of surface and hole points, and
        ''' it decides whether the constructor derives hits from CAD or keeps the CSV hits and their
        ''' IDs.
        ''' </summary>
        Public ReadOnly IsHitsPresentInCSVDefinition As Boolean
        ''' <summary>
        ''' Command the writing methods start from; refreshed from cmds.LastCommand by the
        ''' constructor, Initialize and WriteAllHitsToPCD.
        ''' </summary>
        Private cmd As PCDLRN.Command
        ''' <summary>
        ''' Command list taken from CSVFeature.Cmds. WriteAllHitsToPCD dereferences it without a
        ''' check, so the full constructor or Initialize with a feature whose Cmds is set must run
        ''' first.
        ''' </summary>
        Public cmds As PCDLRN.Commands
        ''' <summary>
        ''' Group name used by WriteAllHitsToPCD, set only by Initialize.
        ''' </summary>
        Public PCDGroupName As String
        ''' <summary>
        ''' Start-group wrapper kept after WriteAllHitsToPCD so the group can be found and closed
        ''' again.
        ''' </summary>
        Public WStartGroup As PCDWrapper.ClsCommandWrapper


#End Region ' Fields

#Region "All Hit Results"

        Private _MP As ClsMP
        Private _CSVFeature As ClsCSVFeature
        Private _VWLochMessung As ClsVWLochMessung

        ''' <summary>
        ''' Results of the hit chain; each name has a Flipped twin computed against the flipped
        ''' plane of VWLochMessung and read by the flip-dependent writers.
        ''' </summary>
        Private _VapHitsInDistance As ClsVWHits
        Private _VapHitsInDistanceFlipped As ClsVWHits
        ''' <summary>
        ''' The ClsVWEdgePointsHits holders group the stages of one chain (InDistance, NullEins,
        ''' AtBoundary, Hits), each again plain and Flipped. The constructors create these four
        ''' holders up front so later stages can assign into them.
        ''' </summary>
        Private _AlignFeatHits As ClsVWEdgePointsHits
        Private _AlignSurfHits As ClsVWEdgePointsHits
        Private _SurfaceHits As ClsVWEdgePointsHits
        Private _FeatureHits As ClsVWHits
        Private _FeatureHitsFlipped As ClsVWHits
        Private _MovesToApproachVapHits As ClsVWHits
        Private _MovesToApproachVapHitsFlipped As ClsVWHits
        Private _MovesToApproachSurfaceHits As ClsVWHits
        Private _MovesToApproachSurfaceHitsFlipped As ClsVWHits
        Private _MovesToApproachFeatureHits As ClsVWHits
        Private _MovesToApproachFeatureHitsFlipped As ClsVWHits
        Private _MovesToApproachAlignFeatureHits As ClsVWHits
        Private _MovesToApproachAlignFeatureHitsFlipped As ClsVWHits
        Private _MovesToApproachAlignSurfaceHits As ClsVWHits
        Private _MovesToApproachAlignSurfaceHitsFlipped As ClsVWHits

        ''' <summary>
        ''' VAP hits chosen by the constructor, either the pierced in-distance hits or the lists
        ''' already on VWLochMessung; CreateTELRILINEdgePoints copies them back.
        ''' </summary>
        Private _VapHits As ClsVWHits
        Private _VapHitsFlipped As ClsVWHits
        ''' <summary>
        ''' Filled early by CreateEdgePointHitsFromCSVFeature for HK features. The constructor skips
        ''' its own LageBest computation once both lists are set.
        ''' </summary>
        Private _LageBestHits As ClsVWEdgePointsHits

#End Region 'All Hit Results

#Region "VWEdgePOints"

        ''' <summary>
        ''' Collections built by CreateTELRILINEdgePoints through AssembleVWEdgePoints. They are
        ''' separate ClsVWEdgePoints instances, not this one, and stay Nothing when the constructor
        ''' leaves early.
        ''' </summary>
        Private _TELRILINEdgePoints As ClsVWEdgePoints
        Private _TELRILINEdgePointsFlipped As ClsVWEdgePoints
        Private _TELRILINEdgePointsAlign As ClsVWEdgePoints
        Private _TELRILINEdgePointsAlignFlipped As ClsVWEdgePoints

#End Region '"VWEdgePoints"

#Region "Constructors"

        ''' <summary>
        ''' Parameterless constructor used for the assembled collections. It only creates the four
        ''' grouped hit holders; CSVFeature, VWLochMessung, MP and cmds stay Nothing until assigned
        ''' or until Initialize runs.
        ''' </summary>
        Public Sub New()
            _AlignFeatHits = New ClsVWEdgePointsHits()
            _AlignSurfHits = New ClsVWEdgePointsHits()
            _SurfaceHits = New ClsVWEdgePointsHits
            _LageBestHits = New ClsVWEdgePointsHits

        End Sub

        ''' <summary>
        ''' The parameter names shadow the private fields of the same name, so inside this
        ''' constructor _MP, _CSVFeature and _VWLochMessung are the arguments and the fields are
        ''' reached only through the Me. properties.
        ''' </summary>
        Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByVal _VWLochMessung As ClsVWLochMessung, ByVal _MP As ClsMP)

            ' Created before the Try so that an early exit still leaves non-null holders for the
            ' properties and for the writers.
            _AlignFeatHits = New ClsVWEdgePointsHits()
            _AlignSurfHits = New ClsVWEdgePointsHits()
            _SurfaceHits = New ClsVWEdgePointsHits
            _LageBestHits = New ClsVWEdgePointsHits

            Dim strMethodeName As String = $"{ConstClassName} - Sub New()"
            Try

                ' CSVFeature must be set first because the next lines read its Cmds. A feature
                ' without Cmds raises an exception here, which is shown and ends the constructor
                ' with nothing computed.
                Me.CSVFeature = _CSVFeature

                Me.cmds = Me.CSVFeature.Cmds
                Me.cmd = cmds.LastCommand
                Me.VWLochMessung = _VWLochMessung
                Me.MP = _MP
                ' Registers this collection on the shared VWLochMessung before any hits exist, so
                ' that object can reach the collection while the rest of the chain runs.
                Me.VWLochMessung.TELRILINEdgePoints = Me


                ' Must run before the ID capture below, because it fills FeatureHits and
                ' SurfaceHits.Hits. It must also run before GetVapHitFromSurfHit, which reads
                ' SurfaceHits.Hits at index 0 or 1.
                Me.IsHitsPresentInCSVDefinition = CreateEdgePointHitsFromCSVFeature()

                ' The IDs are captured before any CAD work. The piercing and CreateTELRILINHitId calls
                ' further down replace the surface hit IDs, and the loop after the feature hit
                ' computation puts the CSV IDs back by index.
                Dim listFeatureHitsID As List(Of String) = Me.FeatureHits.Select(Function(X) X.ID).ToList()
                Dim listSurfaceHits As List(Of String) = Me.SurfaceHits.Hits.Select(Function(X) X.ID).ToList()

                ' _MP is the constructor argument, the same object just stored in MP. Exit Try
                ' skips everything up to CreateTELRILINEdgePoints, so the edge point collections
                ' stay Nothing.
                If _MP.HasErrorsDuringAccessCAD = True Then Exit Try

                Dim resultGetVapHitFromSurfHit As Boolean
                ' Plunged holes take their VAP hits unchanged from VWLochMessung, so no CAD search
                ' runs for them.
                If Me.CSVFeature.IsVWPlungedHole = False Then
                    resultGetVapHitFromSurfHit = GetVapHitFromSurfHit()
                End If
                If _MP.HasErrorsDuringAccessCAD = True Then Exit Try

                ' VAP hits are rebuilt from the pierce-distance plane only when the CSV gave no
                ' points, the hole is not plunged, and GetVapHitFromSurfHit returned False. A True
                ' result covers the CD, HD and IG cases and a found CAD intersection. All other
                ' cases reuse the VWLochMessung lists as they are.
                If (IsHitsPresentInCSVDefinition = False AndAlso
                                Me.CSVFeature.IsVWPlungedHole = False AndAlso
                                resultGetVapHitFromSurfHit = False) Then
                    ' The string argument is the label the result list carries; the same literal
                    ' pattern recurs for every stage below.
                    Me.VapHitsInDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.VapHits, "VapHitsInDistance")
                    Me.VapHitsInDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.VapHitsFlipped, "VapHitsInDistanceFlipped")
                    Me.VapHits = MP.PierceHitsByLine(VWLochMessung.SurfPlane, Me.VapHitsInDistance, "VapHits")
                    Me.VapHitsFlipped = MP.PierceHitsByLine(VWLochMessung.SurfPlaneFlipped, Me.VapHitsInDistanceFlipped, "VapHitsFlipped")
                Else
                    Me.VapHits = VWLochMessung.VapHits
                    Me.VapHitsFlipped = VWLochMessung.VapHitsFlipped
                End If


                ' Align feature chain for non-plunged holes: it takes the in-distance hits,
                ' pierces the NullEins hits onto the surface plane, projects them onto the CAD
                ' boundary, and then offsets the boundary points into the feature.
                If Me.CSVFeature.IsVWPlungedHole = False Then
                    Me.AlignFeatHits.InDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.AlignHits, "AlignFeatHitsInDistance")
                    Me.AlignFeatHits.InDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.AlignHitsFlipped, "AlignFeatHitsInDistanceFlipped")

                    Me.AlignFeatHits.NullEinsInDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.AlignHitsNullEins, "AlignFeatHitsNullEinsInDistance")
                    Me.AlignFeatHits.NullEinsInDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.AlignHitsNullEinsFlipped, "AlignFeatHitsNullEinsInDistanceFlipped")

                    Me.AlignFeatHits.NullEins = MP.PierceHitsByLine(VWLochMessung.SurfPlane, Me.AlignFeatHits.NullEinsInDistance, "AlignFeatHitsNullEins")
                    Me.AlignFeatHits.NullEinsFlipped = MP.PierceHitsByLine(VWLochMessung.SurfPlaneFlipped, Me.AlignFeatHits.NullEinsInDistanceFlipped, "AlignFeatHitsNullEinsFlipped")
                    ' NOTDEFINED keeps the vectors CADProjectPointToBoundary produced, the
                    ' normalized direction from each input point to its boundary point, rather
                    ' than projecting them into SurfPlane.
                    Me.AlignFeatHits.AtBoundary = ProjectedHitsAtBoundary(VWLochMessung.SurfPlane, Me.AlignFeatHits.NullEins, ENUM_PROJECTVECTOR.NOTDEFINED, "AlignFeatHitsAtBoundary")
                    Me.AlignFeatHits.AtBoundaryFlipped = ProjectedHitsAtBoundary(VWLochMessung.SurfPlaneFlipped, Me.AlignFeatHits.NullEinsFlipped, ENUM_PROJECTVECTOR.NOTDEFINED, "AlignFeatHitsAtBoundaryFlipped")
                    ' Vectors come from VWLochMessung.AlignHits by index. The label expression
                    ' removes "Hits" from "AlignFeatHits", giving "AlignFeat", and appends "Hits"
                    ' again, so the label is "AlignFeatHits".
                    Me.AlignFeatHits.Hits = ComputeFeatureHitsFromHitsAtBoundary(VWLochMessung.SurfPlane, Me.AlignFeatHits.AtBoundary, VWLochMessung.AlignHits, ("AlignFeatHits".Replace("Hits", String.Empty)) & "Hits")
                    Me.AlignFeatHits.HitsFlipped = ComputeFeatureHitsFromHitsAtBoundary(VWLochMessung.SurfPlaneFlipped, Me.AlignFeatHits.AtBoundaryFlipped, VWLochMessung.AlignHits, ("AlignFeatHits".Replace("Hits", String.Empty)) & "HitsFlipped")
                Else

                    ' For plunged holes both variants reference the one AlignHits list of
                    ' VWLochMessung, so anything set on its hits later (such as MoveToApproachHit)
                    ' is seen through both.
                    Me.AlignFeatHits.Hits = VWLochMessung.AlignHits
                    Me.AlignFeatHits.HitsFlipped = VWLochMessung.AlignHits
                End If

                ' The align surface chain has no boundary step; pierced hits are used directly.
                If Me.CSVFeature.IsVWPlungedHole = False Then
                    Me.AlignSurfHits.InDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.AlignSurfHits, "AlignSurfHitsInDistance")
                    Me.AlignSurfHits.InDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.AlignSurfHitsFlipped, "AlignSurfHitsInDistanceFlipped")
                    Me.AlignSurfHits.Hits = MP.PierceHitsByLine(VWLochMessung.SurfPlane, Me.AlignSurfHits.InDistance, ("AlignSurfHits".Replace("Hits", String.Empty)) & "Hits")
                    Me.AlignSurfHits.HitsFlipped = MP.PierceHitsByLine(VWLochMessung.SurfPlaneFlipped, Me.AlignSurfHits.InDistanceFlipped, ("AlignSurfHits".Replace("Hits", String.Empty)) & "HitsFlipped")
                Else
                    Me.AlignSurfHits.Hits = VWLochMessung.AlignSurfHits
                    Me.AlignSurfHits.HitsFlipped = VWLochMessung.AlignSurfHitsFlipped
                End If

                ' Surface chain for non-plunged holes; its AtBoundary points are the input for
                ' FeatureHits further down.
                If Me.CSVFeature.IsVWPlungedHole = False Then
                    Me.SurfaceHits.InDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.IstEbene1Hits, "SurfaceHitsInDistance")
                    Me.SurfaceHits.InDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.IstEbene1HitsFlipped, "SurfaceHitsInDistanceFlipped")
                    Me.SurfaceHits.Hits = MP.PierceHitsByLine(VWLochMessung.SurfPlane, Me.SurfaceHits.InDistance, ("SurfaceHits".Replace("Hits", String.Empty)) & "Hits")
                    ' A Nothing pierce result ends the whole constructor through Exit Try, leaving
                    ' feature hits, moves and edge points uncomputed.
                    If Me.SurfaceHits.Hits Is Nothing Then
                        Exit Try
                    End If
                    Me.SurfaceHits.HitsFlipped = MP.PierceHitsByLine(VWLochMessung.SurfPlaneFlipped, Me.SurfaceHits.InDistanceFlipped, ("SurfaceHits".Replace("Hits", String.Empty)) & "HitsFlipped")
                    If Me.SurfaceHits.HitsFlipped Is Nothing Then
                        Exit Try
                    End If
                    ' CreateTELRILINHitId is called with 1 for surface lists and 2 for feature
                    ' lists. It rewrites IDs, which is why the CSV IDs were captured before this
                    ' point.
                    Me.SurfaceHits.Hits.CreateTELRILINHitId(Me.CSVFeature, 1)
                    Me.SurfaceHits.HitsFlipped.CreateTELRILINHitId(Me.CSVFeature, 1)

                    ' The NullEins hits take a separate path from the surface hits: their
                    ' in-distance subset is pierced, and the same subset also feeds the boundary
                    ' piercing.
                    Me.SurfaceHits.NullEinsInDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.SurfHitsNullEins, "SurfaceHitsNullEinsInDistance")
                    Me.SurfaceHits.NullEinsInDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.SurfHitsNullEinsFlipped, "SurfaceHitsNullEinsInDistanceFlipped")


                    Me.SurfaceHits.NullEins = MP.PierceHitsByLine(VWLochMessung.SurfPlane, Me.SurfaceHits.NullEinsInDistance, "SurfaceHitsNullEins")
                    If Me.SurfaceHits.NullEins Is Nothing Then
                        Exit Try
                    End If
                    Me.SurfaceHits.NullEinsFlipped = MP.PierceHitsByLine(VWLochMessung.SurfPlaneFlipped, Me.SurfaceHits.NullEinsInDistanceFlipped, "SurfaceHitsNullEinsFlipped")
                    If Me.SurfaceHits.NullEinsFlipped Is Nothing Then
                        Exit Try
                    End If

                    ' The boundary points are pierced from the NullEins in-distance hits, not from
                    ' the pierced NullEins hits. These AtBoundary lists become the base of
                    ' FeatureHits and FeatureHitsFlipped.
                    Me.SurfaceHits.AtBoundary = MP.PierceBoundaryPointsByLine(VWLochMessung.SurfPlane, Me.SurfaceHits.NullEinsInDistance, "SurfaceHitsAtBoundary")
                    Me.SurfaceHits.AtBoundaryFlipped = MP.PierceBoundaryPointsByLine(VWLochMessung.SurfPlaneFlipped, Me.SurfaceHits.NullEinsInDistanceFlipped, "SurfaceHitsAtBoundaryFlipped")

                End If

                If Me.CSVFeature.IsVWPlungedHole = False Then
                    ' Skipped when CreateEdgePointHitsFromCSVFeature already set both lists for an
                    ' HK feature.
                    If (Me.LageBestHits.Hits Is Nothing OrElse Me.LageBestHits.HitsFlipped Is Nothing) Then
                        Me.LageBestHits.InDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.LagebestHits, "LageBestHitsInDistance")
                        Me.LageBestHits.InDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.LagebestHitsFlipped, "LageBestHitsInDistanceFlipped")

                        Me.LageBestHits.NullEinsInDistance = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistance, VWLochMessung.LagebestHitsNullEins, "AlignFeatHitsNullEinsInDistance")
                        Me.LageBestHits.NullEinsInDistanceFlipped = MP.GetHitsInPlane(VWLochMessung.SurfPlaneInPierceDistanceFlipped, VWLochMessung.LagebestHitsNullEinsFlipped, "LageBestHitsNullEinsInDistanceFlipped")
                        Me.LageBestHits.NullEins = MP.PierceHitsByLine(VWLochMessung.SurfPlane, Me.LageBestHits.NullEinsInDistance, "LageBestHitsNullEins")
                        If Me.LageBestHits.NullEins Is Nothing Then
                            Exit Try
                        End If
                        Me.LageBestHits.NullEinsFlipped = MP.PierceHitsByLine(VWLochMessung.SurfPlaneFlipped, Me.LageBestHits.NullEinsInDistanceFlipped, "LageBestHitsNullEinsFlipped")
                        If Me.LageBestHits.NullEinsFlipped Is Nothing Then
                            Exit Try
                        End If
                        ' LageBest hits are offset from the pierced NullEins hits by
                        ' LochSuchlauftiefe, and each takes its vector from the LagebestHits entry
                        ' at the same index.
                        Me.LageBestHits.Hits = ComputeLageBestHitsFromHitsAtBoundary(VWLochMessung.SurfPlane, Me.LageBestHits.NullEins, VWLochMessung.LagebestHits, ("LageBestHits".Replace("Hits", String.Empty)) & "Hits")
                        Me.LageBestHits.HitsFlipped = ComputeLageBestHitsFromHitsAtBoundary(VWLochMessung.SurfPlaneFlipped, Me.LageBestHits.NullEinsFlipped, VWLochMessung.LagebestHits, ("LageBestHits".Replace("Hits", String.Empty)) & "HitsFlipped")
                    End If
                Else
                    ' Plunged holes: an HK feature with CSV points measures its LageBest hits at
                    ' the feature hits themselves; everything else reuses
                    ' VWLochMessung.LagebestHits. In both cases one list serves the plain and the
                    ' flipped variant.
                    Dim resultOK As Boolean = False
                    If (IsHitsPresentInCSVDefinition = True) Then
                        Select Case Me.CSVFeature.EnumVWMP
                            Case ENUM_VWMP.HK
                                resultOK = True
                            Case Else
                        End Select
                    End If

                    If resultOK = True Then
                        Me.LageBestHits.Hits = Me.FeatureHits
                        Me.LageBestHits.HitsFlipped = Me.FeatureHits
                    Else
                        Me.LageBestHits.Hits = VWLochMessung.LagebestHits
                        Me.LageBestHits.HitsFlipped = VWLochMessung.LagebestHits
                    End If

                End If


                ' Without CSV points the feature hits come from the surface boundary points offset
                ' by MeasureDepth. The flipped variant reads its vectors from a clone of
                ' VWLochMessung.FeatHits.
                If (IsHitsPresentInCSVDefinition = False AndAlso
                    Me.CSVFeature.IsVWPlungedHole = False) Then
                    Me.FeatureHits = ComputeFeatureHitsFromHitsAtBoundary(VWLochMessung.SurfPlane, Me.SurfaceHits.AtBoundary, VWLochMessung.FeatHits, "FeatureHits")
                    Me.FeatureHitsFlipped = ComputeFeatureHitsFromHitsAtBoundary(VWLochMessung.SurfPlaneFlipped, Me.SurfaceHits.AtBoundaryFlipped, VWLochMessung.FeatHits.Clone(), "FeatureHitsFlipped")
                    Me.FeatureHits.CreateTELRILINHitId(Me.CSVFeature, 2)
                    Me.FeatureHitsFlipped.CreateTELRILINHitId(Me.CSVFeature, 2)
                End If

                ' The index loop requires SurfaceHits.HitsFlipped, FeatureHits and
                ' FeatureHitsFlipped to be at least as long as SurfaceHits.Hits. A shorter list
                ' raises an out-of-range exception, which is shown and ends the constructor before
                ' CreateTELRILINEdgePoints.
                If IsHitsPresentInCSVDefinition = True Then
                    For Each hitItem As ClsVWHit In Me.SurfaceHits.Hits
                        Dim index As Integer = Me.SurfaceHits.Hits.IndexOf(hitItem)
                        Me.SurfaceHits.Hits(index).ID = listSurfaceHits(index)
                        Me.SurfaceHits.HitsFlipped(index).ID = listSurfaceHits(index)

                        Me.FeatureHits(index).ID = listFeatureHitsID(index)
                        Me.FeatureHitsFlipped(index).ID = listFeatureHitsID(index)

                    Next

                    ' FeatureHits and FeatureHitsFlipped are passed as ByRef property arguments,
                    ' so the sorted lists are written back into the properties after the call. The
                    ' debugger breaks only when the order changed and a debugger is attached.
                    If SortTheInputFeaturesFromTheCSVFile(
                        Me.SurfaceHits.Hits, Me.SurfaceHits.HitsFlipped, Me.FeatureHits, Me.FeatureHitsFlipped) = True AndAlso Debugger.IsAttached Then Debugger.Break()
                End If

                ' For plunged holes the prehit plane is moved to PlungedHoleSaveDistance from the
                ' CAD feature center along its own vector. Only the plane matching
                ' IsFeatureVektorGleichDurchzugsVektor is moved; the other keeps its point.
                If Me.CSVFeature.IsVWPlungedHole = True Then
                    If VWLochMessung.IsFeatureVektorGleichDurchzugsVektor Then
                        VWLochMessung.SurfPlaneInPrehitDistance.Point = Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD + (VWLochMessung.PlungedHoleSaveDistance * VWLochMessung.SurfPlaneInPrehitDistance.Vector)
                    Else
                        VWLochMessung.SurfPlaneInPrehitDistanceFlipped.Point = Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD + (VWLochMessung.PlungedHoleSaveDistance * VWLochMessung.SurfPlaneInPrehitDistanceFlipped.Vector)
                    End If
                End If

                ' These calls also set MoveToApproachHit on every input hit, so they must run
                ' after the hit lists are final.
                Me.MovesToApproachAlignFeatureHits = ComputeMovesToApprachFeatureHits(VWLochMessung.SurfPlaneInPrehitDistance, Me.AlignFeatHits.Hits, "MovesToApproachAlignFeatureHits")
                Me.MovesToApproachAlignFeatureHitsFlipped = ComputeMovesToApprachFeatureHits(VWLochMessung.SurfPlaneInPrehitDistanceFlipped, Me.AlignFeatHits.HitsFlipped, "MovesToApproachAlignFeatureHitsFlipped")
                Me.MovesToApproachAlignSurfaceHits = ComputeMovesToApprachSurfaceHits(VWLochMessung.SurfPlaneInPrehitDistance, Me.AlignSurfHits.Hits, "MovesToApproachAlignSurfaceHits")
                Me.MovesToApproachAlignSurfaceHitsFlipped = ComputeMovesToApprachSurfaceHits(VWLochMessung.SurfPlaneInPrehitDistanceFlipped, Me.AlignSurfHits.HitsFlipped, "MovesToApproachAlignSurfaceHitsFlipped")

                ' Surface and VAP approach moves are computed only here, so for non-plunged holes
                ' MovesToApproachSurfaceHits and MovesToApproachVapHits stay Nothing.
                ' AssembleVWEdgePoints then leaves MoveToMeasureSurfaceHit unset, and
                ' MoveToApproachVapHit returns Nothing.
                If Me.CSVFeature.IsVWPlungedHole = True Then
                    Me.SurfaceHits.Hits = VWLochMessung.SurfHits
                    Me.SurfaceHits.HitsFlipped = VWLochMessung.SurfHitsFlipped

                    Me.MovesToApproachSurfaceHits = ComputeMovesToApprachSurfaceHits(VWLochMessung.SurfPlaneInPrehitDistance, VWLochMessung.SurfHits, "MovesToApproachSurfaceHits")
                    Me.MovesToApproachSurfaceHitsFlipped = ComputeMovesToApprachSurfaceHits(VWLochMessung.SurfPlaneInPrehitDistanceFlipped, VWLochMessung.SurfHitsFlipped, "MovesToApproachSurfaceHitsFlipped")
                    Me.MovesToApproachVapHits = ComputeMovesToApprachSurfaceHits(VWLochMessung.SurfPlaneInPrehitDistance, Me.VapHits, "MovesToApproachVapHits")
                    Me.MovesToApproachVapHitsFlipped = ComputeMovesToApprachSurfaceHits(VWLochMessung.SurfPlaneInPrehitDistanceFlipped, Me.VapHitsFlipped, "MovesToApproachVapHitsFlipped")
                End If

                ' Feature approach moves run after the sort, so the moves follow the final order
                ' of the feature hits.
                Me.MovesToApproachFeatureHits = ComputeMovesToApprachFeatureHits(VWLochMessung.SurfPlaneInPrehitDistance, Me.FeatureHits, "MovesToApproachFeatureHits")
                Me.MovesToApproachFeatureHitsFlipped = ComputeMovesToApprachFeatureHits(VWLochMessung.SurfPlaneInPrehitDistanceFlipped, Me.FeatureHitsFlipped, "MovesToApproachFeatureHitsFlipped")

                ' For these cases the IDs are generated again after the CSV IDs were restored and
                ' sorted, so the generated IDs win.
                Select Case CSVFeature.EnumVWMP
                    Case ENUM_VWMP.CD, ENUM_VWMP.DI, ENUM_VWMP.EI, ENUM_VWMP.GD, ENUM_VWMP.HD, ENUM_VWMP.II
                        SurfaceHits.Hits.CreateTELRILINHitId(CSVFeature, 1)
                        SurfaceHits.HitsFlipped.CreateTELRILINHitId(CSVFeature, 1)
                        FeatureHits.CreateTELRILINHitId(CSVFeature, 2)
                        FeatureHitsFlipped.CreateTELRILINHitId(CSVFeature, 2)
                End Select

                ' Must be last; it publishes every list to VWLochMessung and builds the edge point
                ' collections from the final hits and moves.
                CreateTELRILINEdgePoints()

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                          strMethodeName,
                          MessageBoxButton.OK,
                          MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Reorders each feature list so its entries line up with the surface hits by index; the
        ''' surface lists are only read. It returns True when either list changed order, and False
        ''' when an exception was shown.
        ''' </summary>
        Public Function SortTheInputFeaturesFromTheCSVFile(ByVal hits As ClsVWHits, ByVal hitsFlipped As ClsVWHits,
                                                           ByRef featureHits As ClsVWHits, ByRef featureHitsFlipped As ClsVWHits) As Boolean
            Dim isOrderChanged As Boolean = False
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(SortTheInputFeaturesFromTheCSVFile)}"
            Try
                Dim isOrderChanged1 As Boolean = False
                Dim isOrderChanged2 As Boolean = False

                featureHits = SortFeatureHitsByNearestHit(hits, featureHits, isOrderChanged1)
                featureHitsFlipped = SortFeatureHitsByNearestHit(hitsFlipped, featureHitsFlipped, isOrderChanged2)

                ' Equivalent to isOrderChanged1 OrElse isOrderChanged2.
                isOrderChanged = If(isOrderChanged1, True, isOrderChanged2)

            Catch ex As Exception

                MessageBox.Show(ex.Message,
                        strMethodeName,
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
            End Try

            Return isOrderChanged
        End Function

        ''' <summary>
        ''' Sorts the feature hits so that each surface hit is paired with its nearest unused feature hit.
        ''' Feature hits left over are appended in their original order.
        ''' </summary>
        Private Function SortFeatureHitsByNearestHit(ByVal hits As ClsVWHits,
                                                     ByVal featureHits As ClsVWHits,
                                                     ByRef isOrderChanged As Boolean) As ClsVWHits
            isOrderChanged = False
            ' A Nothing feature list comes back as Nothing with isOrderChanged False.
            If featureHits Is Nothing Then Return featureHits

            ' The new list keeps the plane and label of the input, so callers see the same list
            ' identity apart from order.
            Dim sortedFeatureHits As ClsVWHits = New ClsVWHits(Me.CSVFeature, featureHits.Plane, featureHits.SHitsId)

            ' With no surface hits to match against, the feature hits are copied in their original
            ' order and isOrderChanged stays False.
            If hits Is Nothing OrElse hits.Count = 0 OrElse featureHits.Count = 0 Then
                For Each item As ClsVWHit In featureHits
                    sortedFeatureHits.Add(item)
                Next
                Return sortedFeatureHits
            End If

            ' Marks feature indices already paired; its length equals the feature count, so every
            ' index checked below is in range.
            Dim usedFeatureIndizes(featureHits.Count - 1) As Boolean

            ' Greedy pairing in surface order, where each surface hit takes its nearest unused
            ' feature hit. Example: surface S0 at (0,0,0) and S1 at (10,0,0) with feature F0 at
            ' (9,0,0) and F1 at (1,0,0). S0 takes F1 at distance 1 and S1 takes F0 at distance 1,
            ' giving [F1, F0] with isOrderChanged True.
            For Each hit In hits
                Dim bestIndex As Integer = -1
                Dim bestDistance As Double = Double.MaxValue

                For i As Integer = 0 To featureHits.Count - 1
                    If usedFeatureIndizes(i) Then Continue For

                    Dim dist As Double = (featureHits(i).Point - hit.Point).Lenght
                    ' The strict less-than keeps the lower index when two feature hits are equally
                    ' near.
                    If dist < bestDistance Then
                        bestDistance = dist
                        bestIndex = i
                    End If
                Next

                ' With more surface hits than feature hits, all indices are used after the feature
                ' count is reached; bestIndex stays -1 and pairing stops.
                If bestIndex < 0 Then Exit For
                sortedFeatureHits.Add(featureHits(bestIndex))
                usedFeatureIndizes(bestIndex) = True
            Next

            ' Leftovers keep their original relative order, so the result always has exactly as
            ' many entries as the input.
            For i As Integer = 0 To featureHits.Count - 1
                If Not usedFeatureIndizes(i) Then sortedFeatureHits.Add(featureHits(i))
            Next

            ' Compared by reference because both lists hold the same hit objects. Equal lengths
            ' keep the index valid.
            For i As Integer = 0 To sortedFeatureHits.Count - 1
                If Not Object.ReferenceEquals(sortedFeatureHits(i), featureHits(i)) Then
                    isOrderChanged = True
                    Exit For
                End If
            Next

            Return sortedFeatureHits
        End Function

#End Region 'Constructors

#Region "Properties"

        Public Property MP As ClsMP
            Get
                Return _MP
            End Get
            Set(ByVal value As ClsMP)
                _MP = value
            End Set
        End Property

        Public Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(ByVal value As ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property

        Public Property VWLochMessung As ClsVWLochMessung
            Get
                Return _VWLochMessung
            End Get
            Set(ByVal value As ClsVWLochMessung)
                _VWLochMessung = value
            End Set
        End Property

#Region "All Hit Results"

        Public Property VapHitsInDistance As ClsVWHits
            Get
                Return _VapHitsInDistance
            End Get
            Set(ByVal value As ClsVWHits)
                _VapHitsInDistance = value
            End Set
        End Property

        Public Property VapHitsInDistanceFlipped As ClsVWHits
            Get
                Return _VapHitsInDistanceFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _VapHitsInDistanceFlipped = value
            End Set
        End Property

        Public Property AlignFeatHits As ClsVWEdgePointsHits
            Get
                Return _AlignFeatHits
            End Get
            Set(ByVal value As ClsVWEdgePointsHits)
                _AlignFeatHits = value
            End Set
        End Property

        Public Property AlignSurfHits As ClsVWEdgePointsHits
            Get
                Return _AlignSurfHits
            End Get
            Set(ByVal value As ClsVWEdgePointsHits)
                _AlignSurfHits = value
            End Set
        End Property

        Public Property SurfaceHits As ClsVWEdgePointsHits
            Get
                Return _SurfaceHits
            End Get
            Set(ByVal value As ClsVWEdgePointsHits)
                _SurfaceHits = value
            End Set
        End Property

        Public Property FeatureHits As ClsVWHits
            Get
                Return _FeatureHits
            End Get
            Set(ByVal value As ClsVWHits)
                _FeatureHits = value
            End Set
        End Property

        Public Property FeatureHitsFlipped As ClsVWHits
            Get
                Return _FeatureHitsFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _FeatureHitsFlipped = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the first approach move for the VAP. It is Nothing whenever the list was never
        ''' computed, which the constructor does only for plunged holes; an empty list would raise
        ''' an out-of-range exception.
        ''' </summary>
        Public ReadOnly Property MoveToApproachVapHit As ClsVWHit
            Get

                If Not MovesToApproachVapHits Is Nothing Then
                    Return MovesToApproachVapHits.Item(0)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property MoveToApproachVapHitFlipped As ClsVWHit
            Get

                If Not MovesToApproachVapHitsFlipped Is Nothing Then
                    Return MovesToApproachVapHitsFlipped.Item(0)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property MovesToApproachVapHits As ClsVWHits
            Get
                Return _MovesToApproachVapHits
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachVapHits = value
            End Set
        End Property

        Public Property MovesToApproachVapHitsFlipped As ClsVWHits
            Get
                Return _MovesToApproachVapHitsFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachVapHitsFlipped = value
            End Set
        End Property

        Public Property MovesToApproachSurfaceHits As ClsVWHits
            Get
                Return _MovesToApproachSurfaceHits
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachSurfaceHits = value
            End Set
        End Property


        Public Property MovesToApproachSurfaceHitsFlipped As ClsVWHits
            Get
                Return _MovesToApproachSurfaceHitsFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachSurfaceHitsFlipped = value
            End Set
        End Property

        Public Property MovesToApproachFeatureHits As ClsVWHits
            Get
                Return _MovesToApproachFeatureHits
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachFeatureHits = value
            End Set
        End Property


        Public Property MovesToApproachFeatureHitsFlipped As ClsVWHits
            Get
                Return _MovesToApproachFeatureHitsFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachFeatureHitsFlipped = value
            End Set
        End Property

        Public Property MovesToApproachAlignFeatureHits As ClsVWHits
            Get
                Return _MovesToApproachAlignFeatureHits
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachAlignFeatureHits = value
            End Set
        End Property


        Public Property MovesToApproachAlignFeatureHitsFlipped As ClsVWHits
            Get
                Return _MovesToApproachAlignFeatureHitsFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachAlignFeatureHitsFlipped = value
            End Set
        End Property
        Public Property MovesToApproachAlignSurfaceHits As ClsVWHits
            Get
                Return _MovesToApproachAlignSurfaceHits
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachAlignSurfaceHits = value
            End Set
        End Property


        Public Property MovesToApproachAlignSurfaceHitsFlipped As ClsVWHits
            Get
                Return _MovesToApproachAlignSurfaceHitsFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _MovesToApproachAlignSurfaceHitsFlipped = value
            End Set
        End Property
        Public Property VapHits As ClsVWHits
            Get
                Return _VapHits
            End Get
            Set(ByVal value As ClsVWHits)
                _VapHits = value
            End Set
        End Property

        Public Property VapHitsFlipped As ClsVWHits
            Get
                Return _VapHitsFlipped
            End Get
            Set(ByVal value As ClsVWHits)
                _VapHitsFlipped = value
            End Set
        End Property


        Public Property LageBestHits As ClsVWEdgePointsHits
            Get
                Return _LageBestHits
            End Get
            Set(ByVal value As ClsVWEdgePointsHits)
                _LageBestHits = value
            End Set
        End Property

#End Region 'All Hit Results

#Region "TELRILINEdgPoints"

        Public Property TELRILINEdgePoints As ClsVWEdgePoints
            Get
                Return _TELRILINEdgePoints
            End Get
            Set(ByVal value As ClsVWEdgePoints)
                _TELRILINEdgePoints = value
            End Set
        End Property


        Public Property TELRILINEdgePointsFlipped As ClsVWEdgePoints
            Get
                Return _TELRILINEdgePointsFlipped
            End Get
            Set(ByVal value As ClsVWEdgePoints)
                _TELRILINEdgePointsFlipped = value
            End Set
        End Property


        Public Property TELRILINEdgePointsAlign As ClsVWEdgePoints
            Get
                Return _TELRILINEdgePointsAlign
            End Get
            Set(ByVal value As ClsVWEdgePoints)
                _TELRILINEdgePointsAlign = value
            End Set
        End Property


        Public Property TELRILINEdgePointsAlignFlipped As ClsVWEdgePoints
            Get
                Return _TELRILINEdgePointsAlignFlipped
            End Get
            Set(ByVal value As ClsVWEdgePoints)
                _TELRILINEdgePointsAlignFlipped = value
            End Set
        End Property


#End Region ' "TELRILINEdgPoints"

        ''' <summary>
        ''' Reads the IDs of this collection's edge points, not of the FeatureHits property, so it
        ''' is empty for the instance built by the full constructor, which holds no edge points
        ''' itself.
        ''' </summary>
        Public ReadOnly Property FeatureHitsList As List(Of String)
            Get
                Dim liste As List(Of String) = Me.Select(Function(X) X.HitOnFeatureID).ToList

                Return liste
            End Get
        End Property

        ''' <summary>
        ''' Chooses between the plain and flipped assembled collections by IsMarkedForFlipVector;
        ''' the result is Nothing if CreateTELRILINEdgePoints never assigned it.
        ''' </summary>
        Public ReadOnly Property GetTELRILINEdgePointHitsListFlipDependent As ClsVWEdgePoints
            Get
                Dim TELRILINEdgePointsFlipDepTmp As ClsVWEdgePoints = Me.TELRILINEdgePoints
                If CSVFeature.IsMarkedForFlipVector = True Then
                    TELRILINEdgePointsFlipDepTmp = TELRILINEdgePointsFlipped
                End If
                Return TELRILINEdgePointsFlipDepTmp
            End Get
        End Property


        ''' <summary>
        ''' This property takes precedence over the LINQ ToList extension on the collection and
        ''' returns a new list, so later changes to the collection do not reach the returned copy.
        ''' </summary>
        Public ReadOnly Property ToList() As List(Of ClsVWEdgePoint)
            Get
                Dim ErgItem As New List(Of ClsVWEdgePoint)
                For Each item As ClsVWEdgePoint In Me
                    ErgItem.Add(item)
                Next
                Return ErgItem
            End Get
        End Property

        ''' <summary>
        ''' Prepares a collection that did not come from the full constructor for WriteAllHitsToPCD.
        ''' With display name "Edge" and feature ID "A1" the group name becomes "Edge_A1". When the
        ''' feature has no Cmds, cmds and cmd keep their previous values.
        ''' </summary>
        Public Sub Initialize(ByVal _CSVFeature As ClsCSVFeature, ByVal _DisplayName As String)
            Me.CSVFeature = _CSVFeature
            Me.PCDGroupName = $"{_DisplayName}_{_CSVFeature.ID}"
            If Me.CSVFeature.Cmds IsNot Nothing Then
                Me.cmds = _CSVFeature.Cmds
                Me.cmd = cmds.LastCommand
            End If
        End Sub

        ''' <summary>
        ''' Yields two wrapped hits per edge point, surface first and then feature, so three edge
        ''' points give the order S0, F0, S1, F1, S2, F2.
        ''' </summary>
        Public Function GetHitsInExecutionOrder() As ClsVWHits

            Dim VWHits As New ClsVWHits

            For Each _VWEdgePoint As ClsVWEdgePoint In Me
                VWHits.Add(New ClsVWHit(_VWEdgePoint.HitOnSurface, _VWEdgePoint.HitOnSurface.ID))
                VWHits.Add(New ClsVWHit(_VWEdgePoint.HitOnFeature, _VWEdgePoint.HitOnFeature.ID))
            Next
            Return VWHits
        End Function

        ''' <summary>
        ''' One ID per edge point, in collection order; an exception is shown and the IDs gathered
        ''' so far are returned.
        ''' </summary>
        Public Function SurfaceHitsIDList() As List(Of String)

            Dim ResultsIDList As List(Of String)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(SurfaceHitsIDList)}"

            ResultsIDList = New List(Of String)
            Try
                For Each ClsVWEdgePoint As ClsVWEdgePoint In Me
                    ResultsIDList.Add(ClsVWEdgePoint.HitOnSurfaceID)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                strMethodeName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Exclamation)
            End Try

            Return ResultsIDList
        End Function

        ''' <summary>
        ''' Same pattern as SurfaceHitsIDList for the feature side.
        ''' </summary>
        Public Function FeatureHitsIDList() As List(Of String)

            Dim ResultsIDList As List(Of String)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(FeatureHitsIDList)}"

            ResultsIDList = New List(Of String)
            Try
                For Each ClsVWEdgePoint As ClsVWEdgePoint In Me
                    ResultsIDList.Add(ClsVWEdgePoint.HitOnFeatureID)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                strMethodeName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Exclamation)
            End Try
            Return ResultsIDList
        End Function
        ''' <summary>
        ''' Writes the flip-dependent measurement as one named group placed at the feature's "_SK"
        ''' command. The group holds the VAP point, the LageBest hits, the align edge points and
        ''' then the surface and feature hits. It returns the command found behind the end group, or
        ''' Nothing when any step fails.
        ''' </summary>
        Public Function SchreibeFeatureMessungFlipDependent() As PCDLRN.Command
            Dim ResultsIDList As List(Of String)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(SchreibeFeatureMessungFlipDependent)}"

            SchreibeFeatureMessungFlipDependent = Nothing

            Try
                If CSVFeature.Cmds Is Nothing Then Throw New Exception("CSVFeature.Cmds Is Nothing")

                Dim cmds As PCDLRN.Commands = CSVFeature.Cmds
                Dim cmd As PCDLRN.Command = cmds.CurrentCommand

                ' The current command is captured and the cursor placed after it. The insertion
                ' point is then moved to the "_SK" location before anything is added.
                Dim uID As New ClsUID(cmd)
                cmds.InsertionPointAfter(cmd)

                Dim uIDStart As New ClsUID
                Dim uIDEnd As New ClsUID
                Dim cmdTmp As PCDLRN.Command = Nothing
                Dim TELRILIN_2_ID As String = $"{CSVFeature.ID}_SK"

                cmdTmp = cmds.Item(TELRILIN_2_ID)

                ' A feature without a "_SK" command aborts the whole write, and the function
                ' returns Nothing.
                If cmdTmp Is Nothing Then Throw New Exception($"{CSVFeature.ID}_SK not found")

                ' Prev is called on cmdTmp before it becomes the insertion anchor, so the group is
                ' added relative to the command Prev leaves cmdTmp on.
                cmdTmp.Prev()
                cmds.InsertionPointAfter(cmdTmp)

                ' Start and end group are added back to back and remembered by UID. The cursor is
                ' then put behind the start group so every following write lands between the two.
                Dim StartGroupCmd As PCDLRN.Command = cmds.Add(PCDLRN.OBTYPE.OB_GROUP, True)
                uIDStart = New ClsUID(StartGroupCmd)

                Dim EndGroupCmd As PCDLRN.Command = cmds.Add(PCDLRN.OBTYPE.OB_ENDGROUP, True)
                uIDEnd = New ClsUID(EndGroupCmd)
                ' The start group ID combines the method name and feature ID, for example
                ' "SchreibeFeatureMessungFlipDependent_A1" for feature ID "A1".
                StartGroupCmd.ID = $"SchreibeFeatureMessungFlipDependent_{CSVFeature.ID}"

                cmd = uIDStart.FindCommandAndPositionCursorBehindIt
                Dim move As ClsMove = VWLochMessung.MP.Moves.GetCentralMoveToApproachFeatureFlipDependent
                VWLochMessung.GetVAPFlipDependent.SchreibeVectorpunkt(cmd)
                move.WriteMoveCommand(cmd)
                ' The reset to maximum prehit and retract must stay paired with
                ' SetPrehitAndRetractToPreviousValues below. An exception between them is caught
                ' after the reset, so the previous values are not written back.
                CSVFeature.Schreibe.PrehitRetract.ResetPrehitAndRetractToMaxValues(cmd)
                VWLochMessung.GetLageBestHitsFlipDependent.SchreibeHitsAlsVektorpunkt(cmd)
                ' The same central move is written again after the LageBest hits, before the edge
                ' points are measured.
                move.WriteMoveCommand(cmd)

                VWLochMessung.GetVWEdgePointsAlignFlipDependent.SchreibeEdgePointHitsMessung(cmd)

                ' With a measured plane the surface and feature hits are written as separate
                ' vector points; otherwise they are written as edge point pairs.
                If CSVFeature.HasMeasuredPlane Then
                    VWLochMessung.GetSurfHitsFlipDependent.SchreibeHitsAlsVektorpunkt(cmd)
                    VWLochMessung.GetFeatfHitsFlipDependent.SchreibeHitsAlsVektorpunkt(cmd)
                Else
                    VWLochMessung.GetVWEdgePointsFlipDependent.SchreibeEdgePointHitsMessung(cmd)
                End If


                CSVFeature.Schreibe.PrehitRetract.SetPrehitAndRetractToPreviousValues(cmd)

                ResultsIDList = FeatureHits.Select(Function(x) x.ID).ToList()


                ' The cursor is positioned behind the end group before the toggle string is set,
                ' and again afterwards, so the returned command is the one found behind the end
                ' group.
                cmd = uIDEnd.FindCommandAndPositionCursorBehindIt
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FT_MESSAGE, 0)

                cmd = uIDEnd.FindCommandAndPositionCursorBehindIt

                SchreibeFeatureMessungFlipDependent = cmd

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                       strMethodeName,
                       MessageBoxButton.OK,
                       MessageBoxImage.Exclamation)
            End Try

        End Function

        ''' <summary>
        ''' Adds one marked message command per edge point after cmd and sets toggle string 2 of
        ''' each. Because cmd is ByRef, the caller's variable ends on the last added command, which
        ''' is also the return value. With no edge points both stay the command passed in.
        ''' </summary>
        Public Function SchreibeProjecktionFeaturHitsInSollebene1(ByRef cmd As PCDLRN.Command) As PCDLRN.Command
            Dim ResultsIDList As List(Of String)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(SchreibeFeatureMessungFlipDependent)}"

            SchreibeProjecktionFeaturHitsInSollebene1 = cmd
            Try
                If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")

                Dim cmds As PCDLRN.Commands = cmd.Parent
                cmds.InsertionPointAfter(cmd)

                For Each item As ClsVWEdgePoint In Me
                    cmd = cmds.Add(PCDLRN.OBTYPE.OB_MESSAGE, True)
                    cmd.Marked = True
                    cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FT_COMMENT, 0)
                    Dim featureCmd = cmd.FeatureCommand

                Next

                SchreibeProjecktionFeaturHitsInSollebene1 = cmd

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                       strMethodeName,
                       MessageBoxButton.OK,
                       MessageBoxImage.Exclamation)
            End Try

        End Function

        ''' <summary>
        ''' Finds the VAP hit on the CAD surface next to the hole and stores it and its flipped twin
        ''' on VWLochMessung. It returns True when the hit was found without CAD access errors, and
        ''' always True for CD, HD and IG, which return before any CAD work.
        ''' </summary>
        Public Function GetVapHitFromSurfHit() As Boolean
            Dim result As Boolean = False
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(GetVapHitFromSurfHit)}"

            Try
                Dim VapHits As ClsVWHits = VWLochMessung.VapHits
                Dim Offset As Double = 0.0

                Select Case Me.CSVFeature.EnumVWMP
                    Case ENUM_VWMP.CD, ENUM_VWMP.HD, ENUM_VWMP.IG
                        result = True
                        Exit Try
                    ' Offset is the distance from the pierce-distance feature plane point to the
                    ' first surface hit projected into that plane, so SurfaceHits.Hits needs at
                    ' least one entry.
                    Case ENUM_VWMP.CK, ENUM_VWMP.GD, ENUM_VWMP.GK, ENUM_VWMP.HK
                        Dim SurfHit As Point = SurfaceHits.Hits(0).Point.ProjectToPlane(VWLochMessung.FeaturePlaneInPierceDistance)
                        Dim SurfHitVec As Vektor3 = (SurfHit - VWLochMessung.FeaturePlaneInPierceDistance.Point).ToNormalizedVector
                        Offset = (SurfHit - VWLochMessung.FeaturePlaneInPierceDistance.Point).Lenght

                    ' These cases use the second surface hit, so at least two are required; fewer
                    ' raises an exception that is shown and returns False.
                    Case ENUM_VWMP.DI, ENUM_VWMP.DK, ENUM_VWMP.EI, ENUM_VWMP.EK, ENUM_VWMP.II, ENUM_VWMP.IK

                        Dim SurfHit As Point = SurfaceHits.Hits(1).Point.ProjectToPlane(VWLochMessung.FeaturePlaneInPierceDistance)
                        Dim SurfHitVec As Vektor3 = (SurfHit - VWLochMessung.FeaturePlaneInPierceDistance.Point).ToNormalizedVector
                        Offset = (SurfHit - VWLochMessung.FeaturePlaneInPierceDistance.Point).Lenght

                        ' The offset is corrected by half of MP.L and half of MP.W. Example: a
                        ' distance of 10 with L = 4 and W = 2 gives 10 - 2 + 1 = 9.
                        Offset -= MP.L / 2

                        Offset += MP.W / 2

                End Select

                ' The start points lie Offset + 2 on either side of the plane point along the
                ' first VapBP vector; enum values not listed keep Offset 0, giving 2. With Offset
                ' 9 both start points are 11 from the plane point.
                Dim pointPluzMinus As Point = ((Offset + 2) * -VWLochMessung.VapBP(0).Vector).ToPoint
                Dim pointMinus As Point = VWLochMessung.FeaturePlaneInPierceDistance.Point + pointPluzMinus
                Dim pointPlus As Point = VWLochMessung.FeaturePlaneInPierceDistance.Point - pointPluzMinus

                Dim hitProjected As New ClsVWHit(pointMinus, -VWLochMessung.FeaturePlane.Vector, VWLochMessung.VapHit.ID)

                ' First attempt starts from pointMinus. Only if it yields Nothing is the opposite
                ' side tried, with a different label and the boolean argument set to True.
                Dim vapCADSurfaceIntersection As ClsVWHit = MP.CADIntersectLine(hitProjected, False, PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_PRESERVE, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_ALLOW_BOUNDARY_POINT, $"VAP_{Me.CSVFeature.ID}")

                If vapCADSurfaceIntersection Is Nothing Then
                    hitProjected = New ClsVWHit(pointPlus, -VWLochMessung.FeaturePlane.Vector, VWLochMessung.VapHit.ID)
                    vapCADSurfaceIntersection = MP.CADIntersectLine(hitProjected, True, PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_PRESERVE, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_ALLOW_BOUNDARY_POINT, $"VAP_OTHERSIDE_{Me.CSVFeature.ID}")
                End If
                If vapCADSurfaceIntersection IsNot Nothing Then
                    VWLochMessung.VapHit = vapCADSurfaceIntersection
                    result = True
                End If
                ' CAD access errors override a found intersection, so result is False and no
                ' flipped VAP hit is computed.
                If _MP.HasErrorsDuringAccessCAD = True Then
                    result = False
                    Exit Try
                End If
                ' Runs only after the error check. It uses VWLochMessung.VapHit, which is the new
                ' intersection when one was found and otherwise the value it already held.
                VWLochMessung.VapHitFlipped = GetFlippeHitFromCAD(VWLochMessung.VapHit, $"VAPFLIPPED_{Me.CSVFeature.ID}")

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                strMethodeName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Exclamation)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Surface and hole points are picked by the role name prefix. Unequal counts, or no CSV
        ''' points at all, fall back to the VWLochMessung hits and return False.
        ''' </summary>
        Public Function CreateEdgePointHitsFromCSVFeature() As Boolean
            Dim result As Boolean = False
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(CreateEdgePointHitsFromCSVFeature)}"
            Try
                ' Feature hits carry the feature plane and surface hits the surface plane; the
                ' labels "FeatHits" and "SurfHits" match those of the VWLochMessung lists used as
                ' fallback.
                Dim FeatHits As ClsVWHits = New ClsVWHits(Me.CSVFeature, Me.VWLochMessung.FeaturePlane, "FeatHits")
                Dim SurHits As ClsVWHits = New ClsVWHits(Me.CSVFeature, Me.VWLochMessung.SurfPlane, "SurfHits")
                Dim Opr As CSV_OPR = Me.CSVFeature.OPR
                Dim Parent = Me.CSVFeature.Parent
                ' Pairs are sorted into the two lists only by role name prefix; every other role
                ' is ignored. The order of surface and hole points therefore follows the order of
                ' the pairs in the CSV.
                For Each Pair As oPair In Opr.Pairs
                    If Pair.RoleName.StartsWith("TELRILIN_SUR_PT") Then

                        Dim hit As New ClsVWHit(Pair.CSVFeature)
                        hit.Point -= Me.CSVFeature.MeasureDepth * Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD
                        SurHits.Add(New ClsVWHit(Pair.CSVFeature))
                    ElseIf Pair.RoleName.StartsWith("TELRILIN_HOLE_PT") Then
                        FeatHits.Add(New ClsVWHit(Pair.CSVFeature))
                    End If

                Next
                ' Unequal counts fall back to the VWLochMessung lists and return False, so the
                ' constructor treats the feature as having no CSV points.
                If FeatHits.Count <> SurHits.Count Then
                    result = False
                    SurHits = VWLochMessung.SurfHits
                    FeatHits = VWLochMessung.FeatHits
                ElseIf SurHits.Count = 0 Then
                    SurHits = VWLochMessung.SurfHits
                    FeatHits = VWLochMessung.FeatHits
                Else
                    result = True
                    For I As Integer = 0 To FeatHits.Count - 1
                        Dim VWEdgePoint As New ClsVWEdgePoint
                        Dim fh As ClsVWHit = FeatHits.Item(I)
                        VWEdgePoint.HitOnFeature = fh.VP
                        VWEdgePoint.HitOnFeatureID = fh.ID
                        Dim hp As ClsVWHit = SurHits.Item(I)
                        VWEdgePoint.HitOnSurface = hp.VP
                        VWEdgePoint.HitOnSurfaceID = hp.ID
                    Next

                End If



                ' Whichever source was chosen, FeatureHits gets it and FeatureHitsFlipped a clone.
                ' SurfaceHits.HitsFlipped starts empty with the flipped surface plane.
                Me.FeatureHits = FeatHits
                Me.FeatureHitsFlipped = FeatHits.Clone
                Me.SurfaceHits.Hits = SurHits
                Me.SurfaceHits.HitsFlipped = New ClsVWHits(Me.CSVFeature, VWLochMessung.SurfPlaneFlipped, "SurfHits")

                ' The flipped surface hits are filled only for features marked for flip; otherwise
                ' HitsFlipped stays empty. For each surface hit, only a flipped hit that comes
                ' back with the same ID as its source is kept; GetFlippeHitFromCAD copies that ID
                ' on success.
                If Me.CSVFeature.IsMarkedForFlipVector = True Then
                    For Each _VWHit As ClsVWHit In SurfaceHits.Hits
                        Dim _HitFlipped As ClsVWHit = Me.GetFlippeHitFromCAD(_VWHit, Nothing)
                        If _HitFlipped.ID IsNot Nothing AndAlso _HitFlipped.ID = _VWHit.ID Then
                            SurfaceHits.HitsFlipped.Add(_HitFlipped)
                        End If
                    Next
                End If


                ' For HK the LageBest hits are the feature hits in both variants. Because both
                ' lists are now set, the constructor skips its own LageBest computation.
                If Me.CSVFeature.EnumVWMP = ENUM_VWMP.HK Then
                    Me.LageBestHits.Hits = FeatHits
                    Me.LageBestHits.HitsFlipped = FeatHits
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                               strMethodeName,
                               MessageBoxButton.OK,
                               MessageBoxImage.Exclamation)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Lets each edge point write its own surface and feature hit, passing the same cmd to each
        ''' in turn. The return value is set once from cmd on entry and not reassigned.
        ''' </summary>
        Public Function SchreibeEdgePointHitsMessung(ByRef cmd As PCDLRN.Command) As PCDLRN.Command
            Dim ResultsIDList As List(Of String)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(SchreibeEdgePointHitsMessung)}"

            SchreibeEdgePointHitsMessung = cmd

            Try
                If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")

                Dim cmds As PCDLRN.Commands = cmd.Parent
                cmds.InsertionPointAfter(cmd)

                For Each item As ClsVWEdgePoint In Me
                    item.SchreibeEdgePointHitMessung(cmd)
                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message,
                       strMethodeName,
                       MessageBoxButton.OK,
                       MessageBoxImage.Exclamation)
            End Try

        End Function

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Numbers the feature hits with even suffixes. index is raised before use and added to the
        ''' position, so position k gets 2k + 2: positions 0, 1, 2 give "_02", "_04", "_06" for
        ''' feature ID "A1" as "A1_02" and so on. The flipped list is numbered the same way.
        ''' </summary>
        Public Function CreateVWFeatureHitIds(ByVal CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature) As Boolean
            Dim result As Boolean
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(CreateVWFeatureHitIds)}"

            result = False
            Try
                Dim index As Integer = 1

                Dim TELRILINNumber As Integer

                index = 1
                TELRILINNumber = 1
                For Each item As ClsVWHit In FeatureHits
                    index += 1
                    Dim index1 As Integer = FeatureHits.IndexOf(item)
                    Dim TELRILINNuberTemp As Integer = index + index1
                    item.ID = $"{CSVFeature.ID}_{TELRILINNuberTemp:00}"
                Next

                index = 1
                If FeatureHitsFlipped IsNot Nothing Then

                    For Each item As ClsVWHit In FeatureHitsFlipped
                        index += 1
                        Dim index1 As Integer = FeatureHitsFlipped.IndexOf(item)
                        Dim TELRILINNuberTemp As Integer = index + index1
                        item.ID = $"{CSVFeature.ID}_{TELRILINNuberTemp:00}"
                    Next
                End If

                result = True
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                        strMethodeName,
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Looks up the hit on the opposite side of the sheet. The start point lies 2 * DThick
        ''' behind the hit against its vector, and the line runs along the reversed vector. Example:
        ''' a hit at (0,0,0) with vector (0,0,1) and DThick 1.5 starts at (0,0,-3) with direction
        ''' (0,0,-1).
        ''' </summary>
        Public Function GetFlippeHitFromCAD(ByVal _VWHitItem As ClsVWHit,
                                            Optional ByVal _HitID As String = Nothing) As ClsVWHit
            Dim result As New ClsVWHit
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(GetFlippeHitFromCAD)}"

            Try
                Dim hitItem As ClsVWHit = _VWHitItem
                Dim pointProjected As Point = hitItem.Point - (2 * CSVFeature.DThick * hitItem.Vector)
                Dim hitProjected As ClsVWHit = New ClsVWHit(pointProjected, -hitItem.Vector, hitItem.ID)
                Dim hitItemFlipped = New ClsVWHit

                hitItemFlipped = Me.MP.CADIntersectLine(hitProjected, True, PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_PRESERVE, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_ALLOW_BOUNDARY_POINT, Nothing)
                ' A failed intersection is shown in a message box, and the caller receives the new
                ' ClsVWHit created at the start, not Nothing. Callers that need to tell success
                ' apart must check its ID.
                If hitItemFlipped Is Nothing Then Throw New ArgumentNullException($"Flipped hit not found for {hitItem.ID}")
                ' An explicit ID wins; otherwise the flipped hit keeps the source hit's ID, which
                ' is what CreateEdgePointHitsFromCSVFeature relies on to accept it.
                If _HitID IsNot Nothing Then
                    hitItemFlipped.ID = _HitID
                Else
                    hitItemFlipped.ID = hitItem.ID
                End If

                result = hitItemFlipped

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                               strMethodeName,
                               MessageBoxButton.OK,
                               MessageBoxImage.Exclamation)
            End Try

            Return result
        End Function


        ''' <summary>Findet die Schnittpunkt entlang einer Linie und einer Oberfläche an der CAD Grenze (0.5mm hinter der Grenze)</summary>
        ''' <param name="VWHitItem"></param>
        ''' <remarks></remarks>
        Private Function CADIntersectLineForCADBoundary(ByVal VWHitItem As ClsVWHit) As ClsVWHit
            Dim result As New ClsVWHit
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(CADIntersectLineForCADBoundary)}"
            Try
                If CSVFeature.Cmds Is Nothing Then Throw New Exception("CSVFeature.Cmds")
                Dim PartProgram As PCDLRN.PartProgram = CSVFeature.Cmds.Parent()
                ' Application aus der Erbschaft laden
                Dim App As PCDLRN.Application = PartProgram.Parent.Parent
                Dim CadModel As PCDLRN.CadModel = PartProgram.CadModel
                Dim CadHandle As PCDLRN.CadHandle = CadModel.GetEmptyCadHandle()
                ' The geometry filter is passed through GetCADGeometryFilter so older applications
                ' get a filter they accept.
                Dim CAD_GeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS = GetCADGeometryFilter(App, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOMETRY_FILTER_BOUNDARY)
                Dim CadPunkt As Point = VWHitItem.Point

                Dim CadVektor As Vektor3 = VWHitItem.Vector
                ' The output coordinates are passed from the Point and Vector of result; the
                ' method returns result itself.
                Dim EdgePoint As Point = result.Point


                Dim EdgeVektor As Vektor3 = result.Vector
                ' The line starts at the hit point and runs along the reversed hit vector, with no
                ' probing direction restriction.
                Dim Result_CadModelIntersectline As PCDLRN.ENUM_CAD_RESULT = CadModel.CADIntersectLine(CadPunkt.X, CadPunkt.Y, CadPunkt.z, -CadVektor.I, -CadVektor.J, -CadVektor.K,
                                                                        CAD_GeometryFilter, PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_PRESERVE,
                                                                        PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_ALLOW_BOUNDARY_POINT,
                                                                        PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS.CAD_INTERSECT_NO_PROBING_DIRECTION,
                                                                        EdgePoint.X, EdgePoint.Y, EdgePoint.z,
                                                                        EdgeVektor.I, EdgeVektor.J, EdgeVektor.K, CadHandle)
                ' Any result other than CAD_OK sets the return value to Nothing before the
                ' exception is shown, so callers get Nothing on failure.
                If Result_CadModelIntersectline <> PCDLRN.ENUM_CAD_RESULT.CAD_OK Then
                    result = Nothing
                    Throw New Exception($"Couldn't find InterSectPoint Point 0.5 mm behind Boundary - {CSVFeature.CSVFeatureName}{Environment.NewLine}{Environment.NewLine}Please verify that a CAD model is loaded.")
                End If
            Catch ex As Exception

                MessageBox.Show(ex.Message,
                       strMethodeName,
                       MessageBoxButton.OK,
                       MessageBoxImage.Exclamation)
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Drops the hit point onto boundary geometry of the CAD model. On success the vector is
        ''' replaced by the normalized direction from the input point to result.Point; for input
        ''' (0,0,0) and a result point at (3,4,0) that is (0.6,0.8,0). On failure it returns Nothing
        ''' after the message box.
        ''' </summary>
        Private Function CADProjectPointToBoundary(ByVal VWHitItem As ClsVWHit) As ClsVWHit
            Dim result As New ClsVWHit
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(CADProjectPointToBoundary)}"
            Try
                If CSVFeature.Cmds Is Nothing Then Throw New Exception("CSVFeature.Cmds")
                Dim PartProgram As PCDLRN.PartProgram = CSVFeature.Cmds.Parent()
                ' Application aus der Erbschaft laden
                Dim App As PCDLRN.Application = PartProgram.Parent.Parent
                Dim CadModel As PCDLRN.CadModel = PartProgram.CadModel
                Dim CadHandle As PCDLRN.CadHandle = CadModel.GetEmptyCadHandle()
                Dim resultCAD As PCDLRN.ENUM_CAD_RESULT
                Dim CAD_GeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS = GetCADGeometryFilter(App, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOMETRY_FILTER_BOUNDARY)
                Dim CadPunkt As Point = VWHitItem.Point
                Dim CadVektor As Vektor3 = VWHitItem.Vector
                Dim pointResult As Point = result.Point

                Dim vectorResult As Vektor3 = result.Vector
                Dim ergs As PCDLRN.ENUM_CAD_RESULT = CadModel.CADProjectPoint(CadPunkt.X, CadPunkt.Y, CadPunkt.z,
                                                                        CAD_GeometryFilter, PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_VECTOR_PRESERVE,
                                                                        PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_ALLOW_BOUNDARY_POINT,
                                                                        pointResult.X, pointResult.Y, pointResult.z,
                                                                        vectorResult.I, vectorResult.J, vectorResult.K, CadHandle)
                resultCAD = ergs
                If resultCAD = PCDLRN.ENUM_CAD_RESULT.CAD_OK Then
                    result.Vector = (result.Point - CadPunkt).ToNormalizedVector
                Else
                    result = Nothing
                    Throw New Exception($"Couldn't find dropped Boundary Point - {CSVFeature.CSVFeatureName}{Environment.NewLine}{Environment.NewLine}Please verify that a CAD model is loaded")
                End If
            Catch ex As Exception

                MessageBox.Show(ex.Message,
                       strMethodeName,
                       MessageBoxButton.OK,
                       MessageBoxImage.Exclamation)
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Swaps the boundary filter for the boundary-union-surface filter when the application's
        ''' major version is below 10, or exactly 10 with minor version 0. Later versions and every
        ''' other requested filter pass through unchanged. If the version cannot be read, the error
        ''' is shown and the requested filter is returned.
        ''' </summary>
        Private Function GetCADGeometryFilter(ByVal PCD As PCDLRN.Application, ByVal _CAD_GeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS) As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS
            Dim result As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(GetCADGeometryFilter)}"

            Dim MajorVersion As Integer
            Dim MinorVersion As Integer
            result = _CAD_GeometryFilter
            Try
                MajorVersion = PCD.MajorVersion
                MinorVersion = PCD.MinorVersion
                ' Or evaluates both sides, which changes nothing here because both operands are
                ' plain comparisons.
                If MajorVersion < 10 Or (MajorVersion = 10 AndAlso MinorVersion = 0) Then
                    Select Case _CAD_GeometryFilter
                        Case PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOMETRY_FILTER_BOUNDARY
                            result = PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_GEOMETRY_FILTER_BOUNDARY_UNION_SURFACE

                    End Select
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
            Return result
        End Function


        ''' <summary>
        ''' Publishes every final hit list to the shared VWLochMessung and then assembles the plain,
        ''' flipped and align edge point collections. It returns True only when every step
        ''' completed.
        ''' </summary>
        Private Function CreateTELRILINEdgePoints() As Boolean

            Dim result As Boolean
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(CreateTELRILINEdgePoints)}"
            result = False
            Try

                ' These assignments replace the VWLochMessung lists with the ones chosen here, so
                ' later readers of VWLochMessung see the pierced, sorted and renamed hits.
                VWLochMessung.VapHits = Me.VapHits
                VWLochMessung.VapHitsFlipped = Me.VapHitsFlipped

                VWLochMessung.LagebestHits = Me.LageBestHits.Hits
                VWLochMessung.LagebestHitsFlipped = Me.LageBestHits.HitsFlipped

                VWLochMessung.AlignHits = Me.AlignFeatHits.Hits
                VWLochMessung.AlignHitsFlipped = Me.AlignFeatHits.HitsFlipped

                VWLochMessung.AlignSurfHits = Me.AlignSurfHits.Hits
                VWLochMessung.AlignSurfHitsFlipped = Me.AlignSurfHits.HitsFlipped

                VWLochMessung.SurfHits = Me.SurfaceHits.Hits
                VWLochMessung.SurfHitsFlipped = Me.SurfaceHits.HitsFlipped


                VWLochMessung.FeatHits = Me.FeatureHits
                VWLochMessung.FeatHitsFlipped = Me.FeatureHitsFlipped

                ' Without a measured plane the edge points are assembled for every feature type;
                ' the listed cases below assemble them again regardless of the measured plane.
                If Me.CSVFeature.HasMeasuredPlane = False Then
                    TELRILINEdgePoints = AssembleVWEdgePoints(SurfaceHits.Hits, FeatureHits, Me.MovesToApproachFeatureHits, Me.MovesToApproachSurfaceHits)
                    TELRILINEdgePointsFlipped = AssembleVWEdgePoints(SurfaceHits.HitsFlipped, FeatureHitsFlipped, Me.MovesToApproachFeatureHitsFlipped, Me.MovesToApproachSurfaceHitsFlipped)
                End If


                Select Case Me.CSVFeature.EnumVWMP
                    Case ENUM_VWMP.CD, ENUM_VWMP.DI, ENUM_VWMP.EI, ENUM_VWMP.GD, ENUM_VWMP.HD
                        TELRILINEdgePoints = AssembleVWEdgePoints(SurfaceHits.Hits, FeatureHits, Me.MovesToApproachFeatureHits, Me.MovesToApproachSurfaceHits)
                        TELRILINEdgePointsFlipped = AssembleVWEdgePoints(SurfaceHits.HitsFlipped, FeatureHitsFlipped, Me.MovesToApproachFeatureHitsFlipped, Me.MovesToApproachSurfaceHitsFlipped)

                End Select

                Select Case Me.CSVFeature.EnumVWMP
                    ' EI needs at least six edge points. They are reordered as 1, 3, 2, 4, 0, 5
                    ' and renamed by position, so the former item 1 becomes position 0 with
                    ' suffixes "_01" and "_02". The flipped collection is reordered the same way.
                    Case ENUM_VWMP.EI
                        Dim clsVWEdgePoints As New ClsVWEdgePoints
                        clsVWEdgePoints.Add(Me.TELRILINEdgePoints.Item(1))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePoints.Item(3))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePoints.Item(2))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePoints.Item(4))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePoints.Item(0))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePoints.Item(5))

                        clsVWEdgePoints.RenameHits(Me.CSVFeature)

                        Me.TELRILINEdgePoints = clsVWEdgePoints

                        clsVWEdgePoints = New ClsVWEdgePoints
                        clsVWEdgePoints.Add(Me.TELRILINEdgePointsFlipped.Item(1))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePointsFlipped.Item(3))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePointsFlipped.Item(2))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePointsFlipped.Item(4))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePointsFlipped.Item(0))
                        clsVWEdgePoints.Add(Me.TELRILINEdgePointsFlipped.Item(5))

                        clsVWEdgePoints.RenameHits(Me.CSVFeature)
                        Me.TELRILINEdgePointsFlipped = clsVWEdgePoints
                End Select
                ' Align edge points are assembled for every feature; a Nothing hit list yields an
                ' empty collection.
                TELRILINEdgePointsAlign = AssembleVWEdgePoints(AlignSurfHits.Hits, AlignFeatHits.Hits, MovesToApproachAlignFeatureHits, MovesToApproachAlignSurfaceHits)
                TELRILINEdgePointsAlignFlipped = AssembleVWEdgePoints(AlignSurfHits.HitsFlipped, AlignFeatHits.HitsFlipped, MovesToApproachAlignFeatureHitsFlipped, MovesToApproachAlignSurfaceHitsFlipped)

                result = True
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
            Return result

        End Function
        ''' <summary>
        ''' Renames by position in this collection: position p gets surface suffix 2p + 1 and
        ''' feature suffix 2p + 2. Position 0 gives "_01"/"_02" and position 2 gives "_05"/"_06". D2
        ''' pads to two digits only, so position 50 gives "_101".
        ''' </summary>
        Private Sub RenameHits(ByVal _CSVFeature As ClsCSVFeature)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(RenameHits)}"
            Try
                For Each VWEdgePoint As ClsVWEdgePoint In Me
                    Dim myIndex As Integer = Me.IndexOf(VWEdgePoint)
                    VWEdgePoint.HitOnSurfaceID = $"{_CSVFeature.ID}_{myIndex * 2 + 1:D2}"
                    VWEdgePoint.HitOnFeatureID = $"{_CSVFeature.ID}_{myIndex * 2 + 2:D2}"
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Pairs surface and feature hits by index into a new collection that carries CSVFeature
        ''' and VWLochMessung. FeatHits and MovesToApproachFeatHits must be at least as long as
        ''' SurHits. A shorter or Nothing list raises an exception that is shown, and the edge
        ''' points added so far are returned.
        ''' </summary>
        Private Function AssembleVWEdgePoints(ByVal SurHits As ClsVWHits, ByVal FeatHits As ClsVWHits,
                                              ByVal MovesToApproachFeatHits As ClsVWHits,
                                              ByVal MovesToApproachSurfHits As ClsVWHits) As ClsVWEdgePoints
            Dim result As New ClsVWEdgePoints
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(AssembleVWEdgePoints)}"
            Try
                result.CSVFeature = Me.CSVFeature
                result.VWLochMessung = Me.VWLochMessung
                ' A Nothing surface or feature list gives an empty collection rather than Nothing,
                ' so callers can iterate the result directly.
                If SurHits Is Nothing OrElse FeatHits Is Nothing Then
                    Return result
                End If


                Select Case Me.CSVFeature.EnumVWMP
                    Case ENUM_VWMP.CD, ENUM_VWMP.CK, ENUM_VWMP.DI, ENUM_VWMP.DK, ENUM_VWMP.EI, ENUM_VWMP.EK,
                    ENUM_VWMP.GD, ENUM_VWMP.GK, ENUM_VWMP.HD, ENUM_VWMP.HK, ENUM_VWMP.II, ENUM_VWMP.IK

                        For Each hitSur As ClsVWHit In SurHits
                            Dim index As Integer = SurHits.IndexOf(hitSur)
                            Dim hitFeat As ClsVWHit = FeatHits.Item(index)
                            Dim MoveToapproachHit As ClsVWHit = MovesToApproachFeatHits.Item(index)
                            Dim edgePoint As New ClsVWEdgePoint
                            edgePoint.HitOnFeature = hitFeat.VP
                            edgePoint.HitOnSurface = hitSur.VP
                            edgePoint.HitOnFeatureID = hitFeat.ID
                            edgePoint.HitOnSurfaceID = hitSur.ID
                            ' Surface approach moves are optional;
                            ' ComputeMovesToApprachSurfaceHits can return Nothing, and then
                            ' MoveToMeasureSurfaceHit stays unset.
                            If Not MovesToApproachSurfHits Is Nothing Then
                                Dim MoveToapproachHitSurface As ClsVWHit = MovesToApproachSurfHits.Item(index)
                                edgePoint.MoveToMeasureSurfaceHit = New ClsMove(MoveToapproachHitSurface.Point)
                            End If
                            ' The feature approach point is stored as the move between the surface
                            ' and feature hit of the pair.
                            edgePoint.MoveBetweenSurfaceAndFeatureHit = MoveToapproachHit.Point

                            result.Add(edgePoint)

                        Next
                    ' Feature types not listed produce an empty collection.
                    Case Else
                        Exit Try

                End Select
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                strMethodeName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Exclamation)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Projects each hit onto the CAD boundary. Hits whose projection fails are left out, so
        ''' the result can be shorter than the input and later index pairing shifts. IDs take the
        ''' input index, for example "AlignFeatHitsAtBoundaryHit_0".
        ''' </summary>
        Private Function ProjectedHitsAtBoundary(ByVal Plane As Plane, ByVal VWHits As ClsVWHits, ByVal enumVectorProjection As ENUM_PROJECTVECTOR, ByVal sPlaneID As String) As ClsVWHits
            Dim result As New ClsVWHits(Me.CSVFeature, Plane, "ProjectedHitsAtBoundary")
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(ProjectedHitsAtBoundary)}"

            Try
                For Each _VWHitItem As ClsVWHit In VWHits
                    Dim hitAtBoundary As New ClsVWHit
                    hitAtBoundary = CADProjectPointToBoundary(_VWHitItem)
                    If Not hitAtBoundary Is Nothing Then
                        hitAtBoundary.ID = sPlaneID & "Hit_" & CType(VWHits.IndexOf(_VWHitItem), String)
                        If enumVectorProjection = ENUM_PROJECTVECTOR.TOPLANE Then
                            hitAtBoundary.Vector = hitAtBoundary.Vector.ProjectIntoPlane(Plane)
                        End If
                        result.Add(hitAtBoundary)
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Prüft in Debug-Builds, dass zwei index-gekoppelte Trefferlisten gleich lang sind.
        ''' </summary>
        <Global.System.Diagnostics.Conditional("DEBUG")> _
        Private Shared Sub AssertSameCount(ByVal boundaryHits As ClsVWHits, ByVal computedHits As ClsVWHits, ByVal caller As String)
            ' Nothing counts as -1, so a Nothing list and an empty list are reported as different
            ' lengths. Because of the Conditional attribute, calls exist only in DEBUG builds.
            Dim boundaryCount As Integer = If(boundaryHits Is Nothing, -1, boundaryHits.Count)
            Dim computedCount As Integer = If(computedHits Is Nothing, -1, computedHits.Count)
            If boundaryCount <> computedCount Then
                Dim msg As String = $"{ConstClassName}.{caller}: Längen-Divergenz der index-gekoppelten Collections - BoundaryHits={boundaryCount}, ComputedHits={computedCount}. Es werden nur die überlappenden Indizes verarbeitet."
                Debug.Print(msg)
                Debug.Assert(boundaryCount = computedCount, msg)
            End If
        End Sub

        ''' <summary>
        ''' Moves each boundary hit into the feature by MeasureDepth along the plane vector
        ''' projected onto the CAD feature vector, and takes the vector from ComputedFeatureHits at
        ''' the same index. Example: boundary point (5,0,0), projected vector (0,0,1) and
        ''' MeasureDepth 2 give (5,0,-2), labelled "FeatureHits_0".
        ''' </summary>
        Private Function ComputeFeatureHitsFromHitsAtBoundary(ByVal Plane As Plane, ByVal VWHits As ClsVWHits, ByVal ComputedFeatureHits As ClsVWHits, ByVal sHitID As String) As ClsVWHits
            Dim result As New ClsVWHits(Me.CSVFeature, Plane, sHitID)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(ComputeFeatureHitsFromHitsAtBoundary)}"
            Try
                Dim vektor As Vektor3 = Plane.Vector.ProjectedToVector(Me.CSVFeature.MathAttibutesMTA.FeatureVektorCAD)
                For Each _VWHitItem As ClsVWHit In VWHits
                    Dim index As Integer = VWHits.IndexOf(_VWHitItem)
                    ' Only indices present in both lists produce hits, so the result is as long as
                    ' the shorter list.
                    If (ComputedFeatureHits IsNot Nothing AndAlso index >= 0 AndAlso index < ComputedFeatureHits.Count) Then
                        Dim NewHit As New ClsVWHit(_VWHitItem.Point, _VWHitItem.Vector, sHitID & "_" & CType(index, String))
                        NewHit.Point -= Me.CSVFeature.MeasureDepth * vektor
                        NewHit.Vector = ComputedFeatureHits.Item(index).Vector
                        result.Add(NewHit)
                    End If
                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Same offset scheme as ComputeFeatureHitsFromHitsAtBoundary, but it uses
        ''' LochSuchlauftiefe as the depth and projects the vector into the plane. IDs follow the
        ''' pattern "LageBestHitsHit_0".
        ''' </summary>
        Private Function ComputeLageBestHitsFromHitsAtBoundary(ByVal Plane As Plane, ByVal VWHits As ClsVWHits, ByVal ComputedLageBestHits As ClsVWHits, ByVal sPlaneID As String) As ClsVWHits
            Dim result As New ClsVWHits(Me.CSVFeature, Plane, sPlaneID)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(ComputeLageBestHitsFromHitsAtBoundary)}"
            Try
                Dim vektor As Vektor3 = Plane.Vector.ProjectedToVector(Me.CSVFeature.MathAttibutesMTA.FeatureVektorCAD)
                For Each _VWHitItem As ClsVWHit In VWHits
                    Dim index As Integer = VWHits.IndexOf(_VWHitItem)
                    If (ComputedLageBestHits IsNot Nothing AndAlso index >= 0 AndAlso index < ComputedLageBestHits.Count) Then
                        Dim NewHit As New ClsVWHit(_VWHitItem.Point, _VWHitItem.Vector, sPlaneID & "Hit_" & CType(index, String))
                        NewHit.Point -= Me.CSVFeature.LochSuchlauftiefe * vektor
                        Dim newVektor As Vektor3 = ComputedLageBestHits.Item(index).Vector
                        NewHit.Vector = newVektor.ProjectIntoPlane(Plane)
                        result.Add(NewHit)
                    End If
                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Each approach point lies TotalOffset out along the hit vector and is then carried along
        ''' the plane vector onto the plane. Example: a hit at (0,0,0) with vector (1,0,0) and
        ''' TotalOffset 3 gives (3,0,0); on a plane through (0,0,10) with vector (0,0,1) the move
        ''' point is (3,0,10).
        ''' </summary>
        Private Function ComputeMovesToApprachFeatureHits(ByVal Plane As Plane, ByVal VWHits As ClsVWHits,
                                                          ByVal sPlaneID As String) As ClsVWHits
            Dim result As New ClsVWHits(Me.CSVFeature, Plane, sPlaneID)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(ComputeMovesToApprachFeatureHits)}"

            Try
                Dim Prehit As Double = VWLochMessung.Prehit
                Dim TheoProbeRad As Double = VWLochMessung.TheoProbeRad
                ' TotalOffset is the feature's maximum prehit and retract at the current command,
                ' so the approach clears the largest retract.
                Dim TotalOffset As Double = Me.CSVFeature.GetMaximumPrehitAndRetract(CSVFeature.Cmds.CurrentCommand)

                ' A Nothing hit list gives an empty result.
                If VWHits IsNot Nothing Then
                    For Each _VWHitItem As ClsVWHit In VWHits
                        Dim movePoint As New Point

                        movePoint = _VWHitItem.Point + TotalOffset * _VWHitItem.Vector

                        Dim line As Line = New Line(movePoint, Plane.Vector)
                        Dim projectionMoveHit As New ClsVWHit
                        projectionMoveHit.Point = line.Intersect(Plane)
                        projectionMoveHit.ID = sPlaneID & "Hit_" & CType(VWHits.IndexOf(_VWHitItem), String)
                        result.Add(projectionMoveHit)

                        ' Each input hit also keeps its move. When two calls get the same list, as
                        ' in the plunged branch, the later call's moves are the ones left on the
                        ' hits.
                        _VWHitItem.MoveToApproachHit = New ClsMove(projectionMoveHit.Point)
                    Next
                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Overload that builds a plane through each surface hit and places the matching feature
        ''' hit's approach point on it. VWHits must be at least as long as SurfHits.
        ''' </summary>
        Private Function ComputeMovesToApprachFeatureHits(ByVal Plane As Plane, ByVal SurfHits As ClsVWHits,
            ByVal VWHits As ClsVWHits,
                                                          ByVal sPlaneID As String) As ClsVWHits
            Dim result As New ClsVWHits(Me.CSVFeature, New Plane, sPlaneID)
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(ComputeMovesToApprachFeatureHits)}"

            Try
                Dim Prehit As Double = VWLochMessung.Prehit
                Dim TheoProbeRad As Double = VWLochMessung.TheoProbeRad
                Dim TotalOffset As Double = Me.CSVFeature.GetMaximumPrehitAndRetract(CSVFeature.Cmds.CurrentCommand)
                Dim yOffset = TotalOffset

                For Each _VWHitItem As ClsVWHit In SurfHits
                    Dim index As Integer = SurfHits.IndexOf(_VWHitItem)
                    Dim VWHit As ClsVWHit = VWHits.Item(index)
                    ' When the feature is not measured in the plunge direction, the plane lies
                    ' PlungedHoleHeight above each surface hit instead of TotalOffset.
                    If CSVFeature.IsMeasuredInDurchzugsRichtung = False Then
                        yOffset = VWLochMessung.PlungedHoleHeight.Value
                    End If

                    ' The plane point is moved for each hit before intersecting, so each move lies
                    ' on the plane through its own surface hit.
                    Plane.Point = _VWHitItem.Point + yOffset * Plane.Vector
                    Dim movePoint As New Point

                    movePoint = VWHit.Point + TotalOffset * VWHit.Vector

                    Dim line As Line = New Line(movePoint, Plane.Vector)
                    Dim projectionMoveHit As New ClsVWHit
                    projectionMoveHit.Point = line.Intersect(Plane)
                    projectionMoveHit.ID = sPlaneID & "Hit_" & CType(index, String)
                    result.Add(projectionMoveHit)

                    VWHit.MoveToApproachHit = New ClsMove(projectionMoveHit.Point)
                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try
            Return result
        End Function


        ''' <summary>
        ''' Same pairing as GetHitsInExecutionOrder, surface before feature, but as ClsVectorPoint
        ''' built from the edge points' stored IDs.
        ''' </summary>
        Public Function GetAllHits() As List(Of ClsVectorPoint)
            Dim HitList As New List(Of ClsVectorPoint)

            For Each _VWEdgePoint As ClsVWEdgePoint In Me
                HitList.Add(New ClsVectorPoint(_VWEdgePoint.HitOnSurface, _VWEdgePoint.HitOnSurfaceID))
                HitList.Add(New ClsVectorPoint(_VWEdgePoint.HitOnFeature, _VWEdgePoint.HitOnFeatureID))
            Next


            Return HitList
        End Function

        ''' <summary>
        ''' Writes all edge points into one group named PCDGroupName after the last command. There
        ''' is no Try here, so exceptions reach the caller; cmds must be set by Initialize or the
        ''' full constructor.
        ''' </summary>
        Public Function WriteAllHitsToPCD() As Boolean
            Dim result As Boolean = True
            cmd = cmds.LastCommand


            ' wStartGroup is read from ClsSchreibeGruppe right after SchreibeGruppe, so it refers
            ' to the group just written; it must be taken before another group is written.
            ClsSchreibeGruppe.SchreibeGruppe(cmd, Me.PCDGroupName)
            ClsSchreibeGruppe.wStartGroup.Uid.FindCommandAndPositionCursorBehindIt()

            Me.WStartGroup = ClsSchreibeGruppe.wStartGroup
            cmd = cmds.CurrentCommand


            For Each _VWEdgePoint As ClsVWEdgePoint In Me


                _VWEdgePoint.SchreibeEdgePointHitMessung(cmd)
                ' cmd is checked after every write. Once it is Nothing the result is False, but
                ' the loop continues and the group is still closed.
                If cmd Is Nothing Then
                    result = False
                End If

            Next


            WStartGroup.Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()


            Return result
        End Function
        ''' <summary>
        ''' Computes surface approach moves only when IsFeatureVektorGleichDurchzugsVektor and
        ''' IsMarkedForFlipVector differ, and returns Nothing otherwise. And binds tighter than
        ''' OrElse. Example: equal to plunge vector and not marked for flip gives moves; both True
        ''' gives Nothing.
        ''' </summary>
        Private Function ComputeMovesToApprachSurfaceHits(ByVal Plane As Plane, ByVal VWHits As ClsVWHits, ByVal sPlaneID As String) As ClsVWHits
            Dim result As New ClsVWHits(Me.CSVFeature, Plane, sPlaneID)

            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(ComputeMovesToApprachSurfaceHits)}"

            Try

                If VWLochMessung.IsFeatureVektorGleichDurchzugsVektor = True And Me.CSVFeature.IsMarkedForFlipVector = False OrElse
                        VWLochMessung.IsFeatureVektorGleichDurchzugsVektor = False AndAlso Me.CSVFeature.IsMarkedForFlipVector = True Then
                    Dim Prehit As Double = VWLochMessung.Prehit
                    Dim TheoProbeRad As Double = VWLochMessung.TheoProbeRad
                    Dim TotalOffset As Double = Me.CSVFeature.GetMaximumPrehitAndRetract(CSVFeature.Cmds.CurrentCommand)

                    If VWHits IsNot Nothing Then
                        For Each _VWHitItem As ClsVWHit In VWHits
                            Dim movePoint As New Point

                            ' Same approach construction as ComputeMovesToApprachFeatureHits:
                            ' TotalOffset along the hit vector, then along the plane vector onto
                            ' the plane.
                            movePoint = _VWHitItem.Point + TotalOffset * _VWHitItem.Vector

                            Dim line As Line = New Line(movePoint, Plane.Vector)
                            Dim projectionMoveHit As New ClsVWHit
                            projectionMoveHit.Point = line.Intersect(Plane)
                            projectionMoveHit.ID = sPlaneID & "Hit_" & CType(VWHits.IndexOf(_VWHitItem), String)
                            result.Add(projectionMoveHit)

                            _VWHitItem.MoveToApproachHit = New ClsMove(projectionMoveHit.Point)
                        Next
                    End If

                    Return result
                End If

                Return Nothing


            Catch ex As Exception
                MessageBox.Show(ex.Message,
                    strMethodeName,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)
            End Try

            Return result
        End Function


#End Region 'Methods

#Region "Declarations"

        ''' <summary>
        ''' Chooses what ProjectedHitsAtBoundary does with the vector of a boundary hit: TOPLANE
        ''' projects it into the plane, and NOTDEFINED keeps the vector from the CAD projection.
        ''' </summary>
        Enum ENUM_PROJECTVECTOR
            TOPLANE
            NOTDEFINED
        End Enum

#End Region 'Declarations


    End Class
End Namespace
