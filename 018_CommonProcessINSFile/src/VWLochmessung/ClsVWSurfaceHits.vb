' Builds measurement hits for a hole by probing the CAD model, starting from the surface hits held
' in this collection. Two profile methods work per hit. Each walks step by step inside a section
' plane, intersecting lines with the model until hits from three distinct CadSequence values are
' gathered. It then takes the first hit of the middle and of the last group as boundary points and
' pierces the model once more at a point offset from the last one. Both read the boundary point at
' the same index as the hit, so that list must align with this collection. A third method projects
' each hit onto a boundary and shifts it half a unit along the target hole direction.
Imports System.Runtime.CompilerServices
Imports Common.PCDWrapper
Imports Common.Math.SOLLETIX
Imports PCDLRN
Imports Common.ProcessINSFile.ProcessINSFile

Namespace VWLochmessung

''' <summary>
''' Hit collection for surface hits; list behaviour (Add, IndexOf, enumeration) and the CSVFeature,
''' Plane and SHitsId members come from ClsVWHits, and all three hit-building methods read
''' CSVFeature, so it must be set first.
''' </summary>
Public Class ClsVWSurfaceHits
    Inherits ClsVWHits
    ''' <summary>
    ''' Leaves the base state at its defaults, so CSVFeature has to be assigned before any
    ''' hit-building method is called.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(_CSVFeature As ClsCSVFeature, ByVal _Plane As Plane, ByVal sHitsID As String)
        MyBase.New(_CSVFeature, _Plane, sHitsID)
    End Sub

    ''' <summary>
    ''' Takes feature, plane and id from another hit collection and adds its hits in their order;
    ''' the optional plane replaces the copied one only when it is supplied.
    ''' </summary>
    Public Sub New(_VWHits As ClsVWHits, Optional _Plane As Plane = Nothing)
        MyBase.New(_VWHits.CSVFeature, _VWHits.Plane, _VWHits.SHitsId)
        If _Plane IsNot Nothing Then Plane = _Plane
        For Each Hit In _VWHits
            Add(Hit)
        Next
    End Sub
    Public Property BoundaryPoints As ClsVWSurfaceHits
    ''' <summary>
    ''' Returns at most one pierced hit per hit in this collection. A hit yields a result only when
    ''' its profile walk reaches three CadSequence groups and the final intersection succeeds.
    ''' Distance moves the final pierce start away from the boundary, against the boundary normal.
    ''' </summary>
    Public Function PiercePlungedHoleFromNullEinsHits(ByVal _VWLochmessung As ClsVWLochMessung, ByVal _BoundaryPoints As ClsVectorPoints, ByVal sHitsId As String, ByVal Distance As Double) As ClsVWHits
        Dim retHitsMove As New ClsVWHits

        Dim sMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWSurfaceHits", "PiercePlungedHoleFromNullEinsHits")
        Try
            ' Step size for the walk: each probe start is the current plane shifted by e, then
            ' shifted again by Thickness through a plane whose normal is the step direction.
            Dim e As Double = 1.0
            ' Second shift of every probe start; for example DVar1 = 15 gives 1.5.
            Dim Thickness = CSVFeature.DVar1 / 10

            System.Diagnostics.Trace.WriteLine($"PiercePlungedHoleFromNullEinsHits")
            retHitsMove.SHitsId = sHitsId
            retHitsMove.CSVFeature = CSVFeature
            Dim retHitsRadienauslauf As New ClsVWHits(CSVFeature, New Plane, $"{sHitsId}_PointsOnRadienAuslauf")
            Dim retHitsNextIntersect As New ClsVWHits(CSVFeature, New Plane, $"{sHitsId}_PointsInDistanceBehindRadienauslauf")
            Dim retHitsPierced As New ClsVWHits(CSVFeature, New Plane, $"{sHitsId}_PiercedPoints")

            Dim AxisPlaneRichtung = Structures.Vektor3.Cross(CSVFeature.MathAttibutesMTA.FeatureOrientVektorCAD, CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector)
            Dim AxisPlane As New Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, AxisPlaneRichtung)
            For Each VWHit In Me
                ' The position serves both as the ID suffix and as the index into the boundary
                ' points, so the two lists must correspond entry by entry.
                Dim Index As Integer = IndexOf(VWHit)
                Dim ProfileId As String = $"{Me.SHitsId}_{Index + 1}_Profile_"
                Dim OPPProfileId As String = $"OPP_{Me.SHitsId}_{Index + 1}_Profile_"

                ' Moves the matching boundary point into the plane through this hit with the hit's
                ' vector as normal; the walk starts from that projected point.
                Dim AchsnahenPoint As VectorPoint = _BoundaryPoints.Item(Index).ProjectIntoToPlane(VWHit.VP.ToPlane)
                AchsnahenPoint.SchreibeVektorpunkt(CSVFeature.Cmds.CurrentCommand, $"{AchsnahenPoint}")

                'Derzeitige PlaneAchsnahe
                Dim PlaneAchsnaheInAntastrichtung As Plane = AchsnahenPoint.ToPlane
                ' The walk plane faces against the boundary normal, so the first shift by e runs
                ' opposite to that normal.
                PlaneAchsnaheInAntastrichtung.Vector = -AchsnahenPoint.Vector

                ' The cross product is perpendicular to both the boundary normal and the hole
                ' direction, so the profile plane contains both and every probe is later projected
                ' into this one section.
                Dim DurchzugsrichtungAchsnahePlane = Structures.Vektor3.Cross(AchsnahenPoint.Vector, CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector)
                Dim ProfilePlaneDurchzug As New Plane(AchsnahenPoint.Point, DurchzugsrichtungAchsnahePlane)

                Dim retHitsMoveProfile As New ClsVWHits(CSVFeature, ProfilePlaneDurchzug, ProfileId)
                Dim retHitsMoveProfileGegenLaufrichtung As New ClsVWHits(CSVFeature, ProfilePlaneDurchzug, OPPProfileId)

                ' The first probe line points against the target hole direction.
                Dim PierceVector As Vektor3 = -CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector
                Dim Index1 As Integer = 0
                VWHit.SchreibeVectorpunkt(CSVFeature.Cmds.CurrentCommand)
                Dim RichtungNextPoint As Vektor3 = PierceVector
                Do
                    System.Diagnostics.Trace.WriteLine($"PlaneInAntastrichtung.Vector - {PlaneAchsnaheInAntastrichtung.Vector}")
                    Index1 = Index1 + 1
                    System.Diagnostics.Trace.WriteLine($"RichtungNextPoint - {RichtungNextPoint}")
                    System.Diagnostics.Trace.WriteLine($"PierceVector - {PierceVector}")
                    If Not (_VWLochmessung.IsFeatureVektorGleichDurchzugsVektor) Then
                        RichtungNextPoint *= -1
                    End If
                    Dim PlaneNextPoint As Plane = New Plane(PlaneAchsnaheInAntastrichtung.OffsetVerschiebung(e).Point, RichtungNextPoint).OffsetVerschiebung(Thickness)
                    Dim HitId As String = $"{ProfileId}{Index1}"
                    Dim HitNextPoint As New ClsVWHit(PlaneNextPoint.Point, PierceVector, HitId)
                    ' Intersects the line from the probe start along PierceVector with the CAD
                    ' model; no hit ends the walk for this surface hit.
                    Dim HitAntaste As ClsVWHit = HitNextPoint.CADIntersectLine(CSVFeature.Cmds.Parent.CadModel, HitNextPoint.ID)
                    System.Diagnostics.Trace.WriteLine($"{HitAntaste}")
                    If HitAntaste IsNot Nothing Then
                        If IsWinkelÄnderungInExpectedRange(HitAntaste.Vector, PierceVector, 40) Then
                            HitAntaste.Winkel = Structures.Vektor3.WinkelZwischen(CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector, HitAntaste.Vector)
                            retHitsMoveProfile.Add(HitAntaste)
                        End If
                        HitAntaste.SchreibeVectorpunkt(CSVFeature.Cmds.CurrentCommand)
                    Else
                        If Debugger.IsAttached Then Stop
                        Exit Do
                    End If
                    ' Projecting into the profile plane keeps the next plane, step direction and
                    ' pierce direction inside the same section.
                    HitAntaste.VP = HitAntaste.VP.ProjectIntoToPlane(ProfilePlaneDurchzug)
                    PlaneAchsnaheInAntastrichtung = HitAntaste.VP.ToPlane
                    ' The cross of the surface normal with the profile normal lies in the profile
                    ' plane and along the surface, so the next probe moves along the surface
                    ' contour.
                    RichtungNextPoint = Structures.Vektor3.Cross(PlaneAchsnaheInAntastrichtung.Vector, ProfilePlaneDurchzug.Vector)
                    PierceVector = HitAntaste.VP.Vector
                    ' At most 15 probes. Hits are added one at a time, so the group count grows by
                    ' at most one per pass; the loop therefore stops at exactly three groups
                    ' unless the limit hits first.
                    If Index1 = 15 Then Exit Do
                Loop Until retHitsMoveProfile.GroupBy(Function(x) x.WCadHandle.CadSequence).ToList.Count = 3

                ' GroupBy keeps keys in order of first appearance, so index 1 is the second entity
                ' reached on the walk and index 2 the third.
                Dim lstGroupProfile = retHitsMoveProfile.GroupBy(Function(x) x.WCadHandle.CadSequence).ToList

                If lstGroupProfile.Count = 3 Then
                    ' The middle entity holds the profile between the other two; its first and
                    ' last hits in walk order bound the arc.
                    Dim FeatureProfile As IGrouping(Of Integer, ClsVWHit) = lstGroupProfile.ElementAt(1)
                    Dim StartPoint As ClsVWHit = FeatureProfile.First
                    Dim EndPoint As ClsVWHit = FeatureProfile.Last

                    Dim LineStartPoint As Line = StartPoint.VP.ToLine
                    Dim LineEndPoint As Line = EndPoint.VP.ToLine
                    ' Lines along the normals at both arc ends meet at the arc centre, so the mean
                    ' distance from there to every middle-group hit estimates the radius. For
                    ' instance, three hits on an arc of radius 2 give distances 2, 2 and 2, hence
                    ' 2.0.
                    Dim Schnittpunkt As Point = Structures.Point3.IntersectLineLine(LineStartPoint, LineEndPoint)
                    If Schnittpunkt Is Nothing AndAlso Debugger.IsAttached Then Stop
                    Dim ListDIstanzPoints As New List(Of Double)
                    If Schnittpunkt IsNot Nothing Then
                        For Each TmpARPoint In FeatureProfile
                            ListDIstanzPoints.Add((Schnittpunkt - TmpARPoint.Point).Lenght)
                        Next
                    End If
                    ' With no intersection point the list stays empty, and 0 divided by a count of
                    ' 0 gives NaN rather than an exception.
                    Dim RadiusFromArc As Double = System.Math.Round(ListDIstanzPoints.Sum / ListDIstanzPoints.Count, 5)
                    ' Both boundary points come from projecting the first hit of the middle and of
                    ' the last group onto a CAD boundary.
                    Dim HitRadiusNullSechs As ClsVWHit = lstGroupProfile.ElementAt(1).First.CADProjectPointOnBoundary(CSVFeature.Cmds.Parent.CadModel, "PointOnRadienauslaufForFeatureHit")
                    Dim HitRadiusBehindNullEins As ClsVWHit = lstGroupProfile.ElementAt(2).First.CADProjectPointOnBoundary(CSVFeature.Cmds.Parent.CadModel, "PointOnRadienauslaufForSurfaceHit")

                    retHitsRadienauslauf.Add(HitRadiusBehindNullEins)
                    ' Pierce start = boundary point + Distance against the boundary normal + 2 ×
                    ' DThick along the hole direction. For example, Distance = 3 and DThick = 1.5
                    ' move it 3 units each way.
                    Dim PointInDistanceBehindRadienauslauf As Point = HitRadiusBehindNullEins.Point + Distance * -AchsnahenPoint.Vector + 2 * CSVFeature.DThick * CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector
                    ' Aims back against the hole direction, across the 2 × DThick offset, to reach
                    ' the surface.
                    Dim HitPointBehindRadienauslauf As New ClsVWHit(PointInDistanceBehindRadienauslauf, -CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector, "PointInDistanceBehindRadienauslauf")
                    retHitsNextIntersect.Add(HitPointBehindRadienauslauf)
                    Dim HitBehindRadienauslauf As ClsVWHit = HitPointBehindRadienauslauf.CADIntersectLine(CSVFeature.Cmds.Parent.CadModel, HitPointBehindRadienauslauf.ID)
                    If HitBehindRadienauslauf IsNot Nothing Then
                        ' Renamed after the input position, so a hit whose profile fails leaves a
                        ' gap in the numbering, for instance _1 then _3.
                        HitBehindRadienauslauf.ID = $"{sHitsId}_{Index + 1}"
                        retHitsMove.Add(HitBehindRadienauslauf)
                        retHitsPierced.Add(HitBehindRadienauslauf)
                        HitBehindRadienauslauf.PointOnRadienauslaufForFeatureHit = HitRadiusNullSechs
                        HitBehindRadienauslauf.PointOnRadienauslaufForSurfaceHit = HitRadiusBehindNullEins
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop for all remaining hits; the hits collected so far are
            ' still returned.
            System.Windows.MessageBox.Show(ex.Message, sMethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return retHitsMove
    End Function

    ''' <summary>
    ''' Same result shape as PiercePlungedHoleFromNullEinsHits, with three differences. The probe
    ''' line follows each hit's own vector. The shift is 0.8 × DThick, for example 1.6 for DThick =
    ''' 2. The CSVFeature.MP code chooses between slicing the model and walking it step by step.
    ''' </summary>
    Public Function CADSliceExPlungedHoleFromNullEinsHits(ByVal _VWLochmessung As ClsVWLochMessung, ByVal _BoundaryPoints As ClsVectorPoints, ByVal sHitsId As String, ByVal Distance As Double) As ClsVWHits
        Dim retHitsMove As New ClsVWHits

        Dim sMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWSurfaceHits", "PiercePlungedHoleFromNullEinsHits")
        Try
            Dim e As Double = 1.0
            Dim Thickness = CSVFeature.DThick * 0.8
            Dim PcdCadModel As CadModel = CSVFeature.Cmds.Parent.CadModel
            System.Diagnostics.Trace.WriteLine($"{"CADSliceExPlungedHoleFromNullEinsHits"}")
            retHitsMove.SHitsId = sHitsId
            retHitsMove.CSVFeature = CSVFeature
            Dim retHitsRadienauslauf As New ClsVWHits(CSVFeature, New Plane, $"{sHitsId}_PointsOnRadienAuslauf")
            Dim retHitsNextIntersect As New ClsVWHits(CSVFeature, New Plane, $"{sHitsId}_PointsInDistanceBehindRadienauslauf")
            Dim retHitsPierced As New ClsVWHits(CSVFeature, New Plane, $"{sHitsId}_PiercedPoints")

            Dim AxisPlaneRichtung = Structures.Vektor3.Cross(CSVFeature.MathAttibutesMTA.FeatureOrientVektorCAD, CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector)
            Dim AxisPlane As New Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, AxisPlaneRichtung)
            For Each VWHit In Me
                Dim Index As Integer = IndexOf(VWHit)
                Dim ProfileId As String = $"{Me.SHitsId}_{Index + 1}_Profile_"
                Dim OPPProfileId As String = $"OPP_{Me.SHitsId}_{Index + 1}_Profile_"

                Dim AchsnahenPoint As VectorPoint = _BoundaryPoints.Item(Index).ProjectIntoToPlane(VWHit.VP.ToPlane)

                'Derzeitige PlaneAchsnahe
                Dim PlaneAchsnaheInAntastrichtung As Plane = AchsnahenPoint.ToPlane
                PlaneAchsnaheInAntastrichtung.Vector = -AchsnahenPoint.Vector

                Dim DurchzugsrichtungAchsnahePlane = Structures.Vektor3.Cross(AchsnahenPoint.Vector, CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector)
                Dim ProfilePlaneDurchzug As New Plane(AchsnahenPoint.Point, DurchzugsrichtungAchsnahePlane)

                Dim retHitsMoveProfile As New ClsVWHits(CSVFeature, ProfilePlaneDurchzug, ProfileId)
                Dim retHitsMoveProfileGegenLaufrichtung As New ClsVWHits(CSVFeature, ProfilePlaneDurchzug, OPPProfileId)

                ' The first pierce follows the hit's own vector rather than the reversed hole
                ' direction.
                Dim PierceVector As Vektor3 = VWHit.Vector
                Dim Index1 As Integer = 0
                Dim RichtungNextPoint As Vektor3 = PierceVector
                ' Section point at the projected boundary point with the profile-plane normal;
                ' only the slicing branch uses it.
                Dim CADSectionPoint As New ClsVWHit(AchsnahenPoint.Point, ProfilePlaneDurchzug.Vector, $"CADSectionPoint_{Index1 + 1}")
                Dim MinDistance As Double = 9999
                Dim MaxDistance As Double = 9999

                ' For IG or IH, both distance limits become 5 × DThick; for example DThick = 1.2
                ' gives a range of exactly 6.0.
                Select Case CSVFeature.MP
                    Case "HA"
                        Stop
                    Case "IG", "IH"
                        MinDistance = CSVFeature.DThick * 5
                        MaxDistance = MinDistance
                    Case Else
                        Stop
                End Select

                ' Only the exact code IG_XXXX takes the slicing branch; every other code runs the
                ' stepwise walk.
                Select Case CSVFeature.MP

                    Case "IG_XXXX"
                        Dim Filter As New ClsFilterByDistance(ENUM_DISTANCE_FILTER.by_range, MinDistance, MaxDistance, ClsFilterByDistance.ENUM_DISTANCE_PROPERTY.D1)
                        Dim SurfacePoints As ClsWrapperCADPolyLinesOnSurface = CADSectionPoint.CADSliceEx(CSVFeature, Nothing)
                        ' D1 of each slice point is measured along the line from the boundary
                        ' point against its normal, and the distance filter below works on that
                        ' value.
                        SurfacePoints.ComputeD1DistanceAlongLine(AchsnahenPoint.Point, -AchsnahenPoint.Vector)
                        SurfacePoints.FindCADHandle(PcdCadModel)
                        SurfacePoints.GroupByCADHandle()
                        Dim FilteredSurfacePoints As ObjectModel.ObservableCollection(Of ClsWrapperCadPointOnSurface) = SurfacePoints.FilterPointsByDistance(Filter)
                        ' Points are grouped per CAD entity, the groups are ordered by their
                        ' smallest D1, and each group is sorted by D1. With exactly three groups,
                        ' the middle one runs from its start to its end point across the arc.
                        Dim ListOfGroupedByCADHandleD1 As List(Of IGrouping(Of Integer, ClsWrapperCadPointOnSurface)) = FilteredSurfacePoints.GroupBy(Function(x) x.CADHandle.CadSequence).OrderBy(Function(g) g.Min(Function(p) p.D1)).ToList
                        Dim listOfListOrderbyD1 As List(Of List(Of ClsWrapperCadPointOnSurface)) = ListOfGroupedByCADHandleD1.Select(Function(g) g.OrderBy(Function(p) p.D1).ToList).ToList
                        If listOfListOrderbyD1.Count = 3 Then
                            Dim SurfaceHitNullEins As List(Of ClsWrapperCadPointOnSurface) = listOfListOrderbyD1.ElementAt(1).ToList
                            Dim SurfacePointStart As ClsWrapperCadPointOnSurface = SurfaceHitNullEins.First
                            Dim SurfacePointEnd As ClsWrapperCadPointOnSurface = SurfaceHitNullEins.Last

                            Dim LineStartPoint As Line = SurfacePointStart.VP.ToLine
                            Dim LineEndPoint As Line = SurfacePointEnd.VP.ToLine
                            Dim Schnittpunkt As Point = Structures.Point3.IntersectLineLine(LineStartPoint, LineEndPoint)
                            If Schnittpunkt Is Nothing Then Stop
                            Dim ListDIstanzPoints As New List(Of Double)
                            For Each TmpARPoint In SurfaceHitNullEins
                                ListDIstanzPoints.Add((Schnittpunkt - TmpARPoint.Point).Lenght)
                            Next
                            Dim RadiusFromArc As Double = System.Math.Round(ListDIstanzPoints.Sum / ListDIstanzPoints.Count, 5)
                            System.Diagnostics.Trace.Write($"Radius = {RadiusFromArc}")
                            ' Here the two boundary points come straight from the slice points
                            ' instead of from a boundary projection.
                            Dim HitRadiusNullSechs As New ClsVWHit(SurfacePointStart.VP, "PointOnRadienauslaufForFeatureHit")
                            Dim HitRadiusBehindNullEins As New ClsVWHit(SurfacePointEnd.VP, "PointOnRadienauslaufForSurfaceHit")

                            Dim PointInDistanceBehindRadienauslauf As Point = HitRadiusBehindNullEins.Point + Distance * -AchsnahenPoint.Vector + 2 * CSVFeature.DThick * CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector
                            Dim HitPointBehindRadienauslauf As New ClsVWHit(PointInDistanceBehindRadienauslauf, -CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector, "PointInDistanceBehindRadienauslauf")
                            retHitsNextIntersect.Add(HitPointBehindRadienauslauf)
                            Dim HitBehindRadienauslauf As ClsVWHit = HitPointBehindRadienauslauf.CADIntersectLine(PcdCadModel, HitPointBehindRadienauslauf.ID)
                            If HitBehindRadienauslauf IsNot Nothing Then
                                HitBehindRadienauslauf.ID = $"{sHitsId}_{Index + 1}"
                                retHitsMove.Add(HitBehindRadienauslauf)
                                retHitsPierced.Add(HitBehindRadienauslauf)
                                HitBehindRadienauslauf.PointOnRadienauslaufForFeatureHit = HitRadiusNullSechs
                                HitBehindRadienauslauf.PointOnRadienauslaufForSurfaceHit = HitRadiusBehindNullEins
                                ' In this branch retHitsMoveProfile stays empty, so the shared
                                ' block after End Select is skipped and each result is produced
                                ' only here.
                                HitBehindRadienauslauf.SchreibeVectorpunkt(CSVFeature.Cmds.CurrentCommand)
                            End If
                        End If

                    Case Else
                        Do
                            System.Diagnostics.Trace.WriteLine($"PlaneInAntastrichtung.Vector - {PlaneAchsnaheInAntastrichtung.Vector}")
                            Index1 = Index1 + 1
                            System.Diagnostics.Trace.WriteLine($"RichtungNextPoint - {RichtungNextPoint}")
                            System.Diagnostics.Trace.WriteLine($"PierceVector - {PierceVector}")
                            If Not (_VWLochmessung.IsFeatureVektorGleichDurchzugsVektor) Then
                                RichtungNextPoint *= -1
                            End If
                            Dim PlaneNextPoint As Plane = New Plane(PlaneAchsnaheInAntastrichtung.OffsetVerschiebung(e).Point, RichtungNextPoint).OffsetVerschiebung(Thickness)
                            Dim HitId As String = $"{ProfileId}{Index1}"
                            ' Every probe line uses the original hit's vector, while the angle
                            ' test compares against the previous hit's normal held in
                            ' PierceVector.
                            Dim HitNextPoint As New ClsVWHit(PlaneNextPoint.Point, VWHit.Vector, HitId)
                            Dim HitAntaste As ClsVWHit = HitNextPoint.CADIntersectLine(CSVFeature.Cmds.Parent.CadModel, HitNextPoint.ID)
                            System.Diagnostics.Trace.WriteLine($"{HitAntaste}")
                            If HitAntaste IsNot Nothing Then
                                If IsWinkelÄnderungInExpectedRange(HitAntaste.Vector, PierceVector, 40) Then
                                    HitAntaste.Winkel = Structures.Vektor3.WinkelZwischen(CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector, HitAntaste.Vector)
                                    retHitsMoveProfile.Add(HitAntaste)
                                End If
                                ' State only advances on a hit. On a miss the probe start is
                                ' written out and the plane stays the same. When the flag is
                                ' false, the step direction still flips, so retries alternate
                                ' direction until the 15-step limit.
                                HitAntaste.VP = HitAntaste.VP.ProjectIntoToPlane(ProfilePlaneDurchzug)
                                PlaneAchsnaheInAntastrichtung = HitAntaste.VP.ToPlane
                                RichtungNextPoint = Structures.Vektor3.Cross(PlaneAchsnaheInAntastrichtung.Vector, ProfilePlaneDurchzug.Vector)
                                PierceVector = HitAntaste.VP.Vector
                            Else
                                HitNextPoint.SchreibeVectorpunkt(CSVFeature.Cmds.CurrentCommand)
                                If Debugger.IsAttached Then Stop
                            End If
                            If Index1 = 15 Then Exit Do
                        Loop Until retHitsMoveProfile.GroupBy(Function(x) x.WCadHandle.CadSequence).ToList.Count = 3

                End Select

                ' Groups again in first-appearance order; the block below only runs when the walk
                ' reached exactly three entities.
                Dim lstGroupProfile = retHitsMoveProfile.GroupBy(Function(x) x.WCadHandle.CadSequence).ToList

                If lstGroupProfile.Count = 3 Then
                    Dim FeatureProfile As IGrouping(Of Integer, ClsVWHit) = lstGroupProfile.ElementAt(1)
                    Dim StartPoint As ClsVWHit = FeatureProfile.First
                    Dim EndPoint As ClsVWHit = FeatureProfile.Last

                    Dim LineStartPoint As Line = StartPoint.VP.ToLine
                    Dim LineEndPoint As Line = EndPoint.VP.ToLine
                    Dim Schnittpunkt As Point = Structures.Point3.IntersectLineLine(LineStartPoint, LineEndPoint)
                    If Schnittpunkt Is Nothing AndAlso Debugger.IsAttached Then Stop
                    Dim ListDIstanzPoints As New List(Of Double)
                    If Schnittpunkt IsNot Nothing Then
                        For Each TmpARPoint In FeatureProfile
                            ListDIstanzPoints.Add((Schnittpunkt - TmpARPoint.Point).Lenght)
                        Next
                    End If
                    Dim RadiusFromArc As Double = System.Math.Round(ListDIstanzPoints.Sum / ListDIstanzPoints.Count, 5)
                    Dim HitRadiusNullSechs As ClsVWHit = lstGroupProfile.ElementAt(1).First.CADProjectPointOnBoundary(CSVFeature.Cmds.Parent.CadModel, "PointOnRadienauslaufForFeatureHit")
                    Dim HitRadiusBehindNullEins As ClsVWHit = lstGroupProfile.ElementAt(2).First.CADProjectPointOnBoundary(CSVFeature.Cmds.Parent.CadModel, "PointOnRadienauslaufForSurfaceHit")

                    retHitsRadienauslauf.Add(HitRadiusBehindNullEins)
                    ' Same pierce start as in the other method: the surface-side boundary point,
                    ' moved by Distance against the boundary normal and 2 × DThick along the hole
                    ' direction.
                    Dim PointInDistanceBehindRadienauslauf As Point = HitRadiusBehindNullEins.Point + Distance * -AchsnahenPoint.Vector + 2 * CSVFeature.DThick * CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector
                    Dim HitPointBehindRadienauslauf As New ClsVWHit(PointInDistanceBehindRadienauslauf, -CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector, "PointInDistanceBehindRadienauslauf")
                    retHitsNextIntersect.Add(HitPointBehindRadienauslauf)
                    Dim HitBehindRadienauslauf As ClsVWHit = HitPointBehindRadienauslauf.CADIntersectLine(CSVFeature.Cmds.Parent.CadModel, HitPointBehindRadienauslauf.ID)
                    If HitBehindRadienauslauf IsNot Nothing Then
                        HitBehindRadienauslauf.ID = $"{sHitsId}_{Index + 1}"
                        retHitsMove.Add(HitBehindRadienauslauf)
                        retHitsPierced.Add(HitBehindRadienauslauf)
                        HitBehindRadienauslauf.PointOnRadienauslaufForFeatureHit = HitRadiusNullSechs
                        HitBehindRadienauslauf.PointOnRadienauslaufForSurfaceHit = HitRadiusBehindNullEins
                    End If
                End If

            Next
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, sMethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return retHitsMove
    End Function
    ''' <summary>
    ''' For each hit, projects it onto a CAD boundary under the ID sHitsId_n, with n counted from 1.
    ''' It then moves the result 0.5 along the hole direction, forward when the feature vector
    ''' equals the draw direction and backward otherwise, and gives it the vector of the boundary
    ''' point at the same index. For example, with a hole direction of (0,0,1) and the flag true, z
    ''' grows by 0.5.
    ''' </summary>
    Public Function FeatureHitsNullFünfBelowRadienauslauf(ByVal _VWLochmessung As ClsVWLochMessung, ByVal _BoundaryHits As ClsVectorPoints, ByVal sHitsId As String) As ClsVWHits
        Dim retHits As New ClsVWHits
        Dim sMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWSurfaceHits", "FeatureHitsNullFünfBelowRadienauslauf")
        Try
            Dim Thickness = CSVFeature.DVar1 / 10
            retHits.SHitsId = sHitsId
            retHits.CSVFeature = CSVFeature

            For Each Hit In Me
                Dim Index As Integer = IndexOf(Hit)
                Dim HitId As String = $"{sHitsId}_{Index + 1}"
                Dim BoundaryHit As ClsVectorPoint = _BoundaryHits.Item(Index)
                Dim FeatureHit As ClsVWHit = Hit.CADProjectPointOnBoundary(CSVFeature.Cmds.Parent.CadModel, HitId)
                If _VWLochmessung.IsFeatureVektorGleichDurchzugsVektor Then
                    FeatureHit.Point += 0.5 * CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector
                Else
                    FeatureHit.Point -= 0.5 * CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Vector
                End If
                ' The normal of the result comes from the boundary point, not from the projection.
                FeatureHit.Vector = BoundaryHit.Vector
                retHits.Add(FeatureHit)
            Next
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, sMethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return retHits
    End Function

    ''' <summary>
    ''' True when the absolute angle between the two vectors is at most the range, in the unit
    ''' WinkelZwischen returns; if the calculation throws, the result stays False after the message.
    ''' </summary>
    Private Function IsWinkelÄnderungInExpectedRange(_V1 As Vektor3, _V2 As Vektor3, _ExpectedRange As Double)
        IsWinkelÄnderungInExpectedRange = False
        Try
            If System.Math.Abs(Structures.Vektor3.WinkelZwischen(_V1, _V2)) <= _ExpectedRange Then IsWinkelÄnderungInExpectedRange = True
        Catch ex As Exception
            Dim sMethodeName As String = "NameOf(ClsVWSurfaceHits) - NameOf(IsWinkelÄnderungInExpectedRange)"
            System.Windows.MessageBox.Show(ex.Message, sMethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return IsWinkelÄnderungInExpectedRange
    End Function

    ''' <summary>
    ''' Maps a thickness to a radius by steps: 0.3 gives 1, 0.7 gives 2, 1.5 gives 3 and 2.5 gives
    ''' 5. From 3 upward the result is three times the thickness, for example 4 gives 12. Zero and
    ''' negative values also take the last branch (0 gives 0, -1 gives -3), and NaN comes back
    ''' unchanged.
    ''' </summary>
    Private Function GetRadiusFromThickness(Thickness As Double) As Double
        GetRadiusFromThickness = Thickness
        Try
            If Double.IsNaN(Thickness) = False Then
                If Thickness > 0.0 And Thickness < 0.5 Then
                    GetRadiusFromThickness = 1.0
                ElseIf Thickness >= 0.5 And Thickness < 1.0 Then
                    GetRadiusFromThickness = 2.0
                ElseIf Thickness >= 1.0 And Thickness < 2.0 Then
                    GetRadiusFromThickness = 3.0
                ElseIf Thickness >= 2.0 And Thickness < 3.0 Then
                    GetRadiusFromThickness = 5.0
                Else
                    GetRadiusFromThickness = 3 * Thickness
                End If
            End If
        Catch ex As Exception
            Dim sMethodeName As String = String.Format("{0} - {1}", "ClsVWSurfaceHits", "GetRadiusFromThickness")
            System.Windows.MessageBox.Show(ex.Message, sMethodeName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return GetRadiusFromThickness
    End Function

End Class
End Namespace
'Group the ClsWrapperCadPointOnSurface by their CADHandle and order each group by their D1 value.So the lowest value of D1 corresponsds to the lowest
'ClsWrapperCadPointOnSurface and his predcesor in CAD.Then order the list D1 to D1 to ascending. If the In Zustellrichtung the lowest D1 value inverse
'than is the start of the feature result about the GroupBy CadHandle
