' Lays out measurement points for three hole types (a rectangular slot in ClsEK and two round
' holes in ClsGA and ClsGB) on the shared ClsMP base, and writes the resulting hit sets into the
' measurement program through PCDLRN commands. Each type reads its sizes from the CSV feature's
' Var fields and asks base helpers for boundary points at fixed angle groups. It turns those
' points into hit sets stored on the shared ClsVWLochMessung object, and later writes them as
' vector points, planes, circles or an alignment line. ClsFeatureMoves builds approach moves from
' the same feature, with Flipped variants chosen by IsMarkedForFlipVector. Boundary points must
' exist before hits, and hits before any Schreibe method runs; every method shows its own
' exceptions in a message box and reports failure as False.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.Math.SOLLETIX
Imports HMS = Common.Math.HighGeometry
Imports Common.PCDWrapper.LRN

Namespace VWLochmessung

#Region "ClsEK"

    ''' <summary>
    ''' Rectangular slot feature whose constructor does the whole point calculation at once, unlike
    ''' ClsGA and ClsGB, which wait for an explicit BerechneMesspunkte call. IsDoneLayoutMesspunkte
    ''' and IsDoneBerechneMesspunkte record how far construction got.
    ''' </summary>
    Public Class ClsEK
        Inherits ClsMP

        Private Const ConstClassName As String = "ClsEK"

        Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            ' The base constructor runs first, so CSVFeature and VWLochmessung are already set
            ' when the layout below reads them.
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim CButtonContent As String = $"{"ClsMP"} - {"Sub New()"}"
            Try

                ' Construction stops at the first failed step, so after a failed layout
                ' IsDoneBerechneMesspunkte stays False and BerechneMesspunkte can later retry the
                ' layout itself.
                Me.IsDoneLayoutMesspunkte = LayoutMesspunkte()
                If Me.IsDoneLayoutMesspunkte = False Then Exit Sub

                Me.IsDoneBerechneMesspunkte = BerechneMesspunkte()
                If Me.IsDoneBerechneMesspunkte = False Then Exit Sub

            Catch ex As Exception
                ' The exception is swallowed here, so the object is still created; callers must
                ' check the IsDone flags rather than rely on an exception.
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Function LayoutMesspunkte() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{ConstClassName} - {"LayoutMesspunkte"}"
            Try
                ' W and L keep their previous values when the Var text is empty. CDbl parses with
                ' the current culture, and non-numeric text throws, which ends the layout with
                ' False.
                If String.IsNullOrEmpty(CSVFeature.Var1) = False Then W = CDbl(CSVFeature.Var1)
                If String.IsNullOrEmpty(CSVFeature.Var2) = False Then L = CDbl(CSVFeature.Var2)
                ' The shorter side decides the slot kind: W=6, L=12 gives min 6 and a short slot;
                ' W=8, L=12 gives min 8 > 7 and a long slot; a shorter side of exactly 7 still
                ' counts as short.
                Dim min As Double = If(W < L, W, L)
                ' Reset before the test so a feature laid out again with smaller sizes does not
                ' keep a stale True.
                CSVFeature.IsLangesRechteckloch = False
                If min > 7 Then
                    CSVFeature.IsLangesRechteckloch = True
                End If

                Dim CurrentCommand As PCDLRN.Command = CSVFeature.Cmds.CurrentCommand

                ' A single angle of 90 yields one VAP boundary point, reusing the round-slot
                ' helper for this rectangular slot.
                Dim AngleGroup() As Double = {90}
                Me.VWLochmessung.VapBP = GetVAPBoundaryPointForRoundSlot(AngleGroup)
                Me.VWLochmessung.LagebestHitsBP = GetLageBestBoundaryPointsForSquareSlot()
                ' Feature boundary points must be built before the next line, because the surface
                ' boundary points are derived from them.
                Me.VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForSquareSlot()
                Me.VWLochmessung.SurfHitsBP = GetSurfaceBoundaryPointsFromFeatureBoundaryPoints()
                ' Alignment boundary points are only rebuilt for long slots; for short slots
                ' AlignHitsBP keeps whatever it already held, while GetAlignHits below still runs
                ' every time.
                If CSVFeature.IsLangesRechteckloch = True Then
                    Me.VWLochmessung.AlignHitsBP = GetOrientationAlignmentPointsForSquareSlot()
                End If
                ' The hit sets are built from the boundary points assigned above, so these calls
                ' must follow them.
                Me.VWLochmessung.VapHits = GetVAPHits(5)
                Me.VWLochmessung.SurfHits = GetSurfaceHits()
                Me.VWLochmessung.FeatHits = GetFeatHits()
                Me.VWLochmessung.AlignHits = GetAlignHits()
                ' These two calls are made for their effect; no return value is used here.
                GetAlignmentSurfaceHits()
                GetLageBestHits()
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Runs the layout lazily when the constructor's layout did not succeed, then computes the
        ''' edge points. The result reflects only BerechneMesspunkteFürEdgePoints, so a layout retry
        ''' that fails does not by itself turn the result False.
        ''' </summary>
        Public Overrides Function BerechneMesspunkte() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"BerechneMesspunkte"}"
            Try
                If Me.IsDoneLayoutMesspunkte = False Then Me.IsDoneLayoutMesspunkte = Me.LayoutMesspunkte()
                Stat = BerechneMesspunkteFürEdgePoints()
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Moves is replaced on every call. ClsFeatureMoves catches its own constructor errors, so
        ''' this returns True even when its central moves could not be computed and are left
        ''' Nothing.
        ''' </summary>
        Public Overrides Function BerechneMoves() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"BerechneMoves"}"
            Try
                Moves = New ClsFeatureMoves(CSVFeature)
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function


        ''' <summary>
        ''' Writes the hit sets in a fixed order: VAP vector points, measured plane, search circle,
        ''' element circle at measure depth, then the alignment line. If one set is Nothing the
        ''' exception stops the sequence, and the items written before it stay in the program.
        ''' </summary>
        Public Function SchreibeFeature() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"SchreibeFeature"}"
            Try
                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                Me.VWLochmessung.AlignHits.SchreibeLineAlignmentOrientation("AusrichtGerade")
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Flipped counterpart of SchreibeFeature using the Flipped hit sets; here the alignment
        ''' hits are written as plain vector points rather than as a line alignment.
        ''' </summary>
        Public Function SchreibeFeatureFlipped() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"SchreibeFeatureFlipped"}"
            Try
                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                Me.VWLochmessung.AlignHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Used as the display text in lists: the feature ID followed by the CAD feature center.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"ID = {ID} - {CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
        End Function



    End Class

    ''' <summary>
    ''' Holds the approach moves for one feature, each in a normal and a Flipped form, plus
    ''' properties that pick the form matching the feature's flip flag.
    ''' </summary>
    <Serializable>
    Public Class ClsFeatureMoves


#Region "Declarations"
        Private _CSVFeature As ClsCSVFeature
        Public Property CSVFeature() As ClsCSVFeature
            Get
                Return Me._CSVFeature
            End Get
            Set(ByVal value As ClsCSVFeature)
                Me._CSVFeature = value
            End Set
        End Property

        Private _VWLochMessung As ClsVWLochMessung
        Public Property VWLochMessung() As ClsVWLochMessung
            Get
                Return Me._VWLochMessung
            End Get
            Set(ByVal value As ClsVWLochMessung)
                Me._VWLochMessung = value
            End Set
        End Property

        Private _Cmd As PCDLRN.Command
        Public Property Cmd() As PCDLRN.Command
            Get
                Return Me._Cmd
            End Get
            Set(ByVal value As PCDLRN.Command)
                Me._Cmd = value
            End Set
        End Property

        ''' <summary>
        ''' Built in the constructor as the intersection of the nominal hole-axis line with the
        ''' surface plane at prehit distance.
        ''' </summary>
        Private _CentralMoveToApproachFeature As ClsMove
        Public Property CentralMoveToApproachFeature() As ClsMove
            Get
                Return Me._CentralMoveToApproachFeature
            End Get
            Set(ByVal value As ClsMove)
                Me._CentralMoveToApproachFeature = value
            End Set
        End Property

        Private _CentralMoveToApproachFeatureFlipped As ClsMove
        Public Property CentralMoveToApproachFeatureFlipped() As ClsMove
            Get
                Return Me._CentralMoveToApproachFeatureFlipped
            End Get
            Set(ByVal value As ClsMove)
                Me._CentralMoveToApproachFeatureFlipped = value
            End Set
        End Property

        Private _MoveToApproachVap As ClsMove
        Public Property MoveToApproachVap() As ClsMove
            Get
                ' The getter prefers a move built from the edge-point approach hit and creates a
                ' new ClsMove on every read. Only when TELRILINEdgePoints or its approach hit is
                ' Nothing does it return the value last set, so a value assigned through the
                ' setter is ignored while edge points supply a hit. VWLochMessung must be set
                ' before this is read.
                If Me.VWLochMessung.TELRILINEdgePoints IsNot Nothing Then
                    If Me.VWLochMessung.TELRILINEdgePoints.MoveToApproachVapHit IsNot Nothing Then
                        Return New ClsMove(Me.VWLochMessung.TELRILINEdgePoints.MoveToApproachVapHit.VP.Point)
                    Else
                        Return _MoveToApproachVap
                    End If
                Else
                    Return _MoveToApproachVap
                End If
            End Get
            Set(ByVal value As ClsMove)
                Me._MoveToApproachVap = value
            End Set
        End Property
        Private _MoveToApproachVapFlipped As ClsMove
        ''' <summary>
        ''' Mirrors the getter of MoveToApproachVap but uses the flipped approach hit and falls back
        ''' to the flipped stored value.
        ''' </summary>
        Public Property MoveToApproachVapFlipped() As ClsMove
            Get
                If Me.VWLochMessung.TELRILINEdgePoints IsNot Nothing Then
                    If Me.VWLochMessung.TELRILINEdgePoints.MoveToApproachVapHitFlipped IsNot Nothing Then
                        Return New ClsMove(Me.VWLochMessung.TELRILINEdgePoints.MoveToApproachVapHitFlipped.VP.Point)
                    Else
                        Return _MoveToApproachVapFlipped
                    End If
                Else
                    Return _MoveToApproachVapFlipped
                End If
            End Get
            Set(ByVal value As ClsMove)
                Me._MoveToApproachVapFlipped = value
            End Set
        End Property

        ''' <summary>
        ''' Chooses the flipped move when IsMarkedForFlipVector is True and the normal one
        ''' otherwise; both paths need CSVFeature and VWLochMessung to be set.
        ''' </summary>
        Public ReadOnly Property MoveToApproachVapFlipDependent() As ClsMove
            Get
                If CSVFeature.IsMarkedForFlipVector = True Then
                    Return Me.MoveToApproachVapFlipped
                Else
                    Return Me.MoveToApproachVap
                End If
            End Get
        End Property


#End Region ' Declarations

#Region "Constructor"

        ''' <summary>
        ''' Leaves every reference Nothing, so CSVFeature and VWLochMessung must be assigned before
        ''' the flip-dependent or approach properties are read, or they throw
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal _CSVFeature As ClsCSVFeature)
            Dim CButtonContent As String = $"{"ClsFeatureMoves"} - {"Sub New()"}"
            Try
                Me.CSVFeature = _CSVFeature
                ' CSVFeature has to be assigned first, because both the command and VWLochMessung
                ' are read from it; VWLochMessung comes from the feature's Hitpattern, not from
                ' the caller.
                Me.Cmd = Me.CSVFeature.Cmds.CurrentCommand
                Me.VWLochMessung = Me.CSVFeature.Hitpattern.VWLochMessung
                ' If this intersection throws, neither central move is set; if only the next line
                ' throws, the flipped move stays Nothing. In both cases the error is shown and
                ' construction completes.
                Me.CentralMoveToApproachFeature = New ClsMove(Me.CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Intersect(Me.VWLochMessung.SurfPlaneInPrehitDistance))
                Me.CentralMoveToApproachFeatureFlipped = New ClsMove(Me.CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.Intersect(Me.VWLochMessung.SurfPlaneInPrehitDistanceFlipped))
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region ' Constructor

#Region "Methods"
        ''' <summary>
        ''' Returns Nothing when CSVFeature is Nothing, because the resulting exception is caught
        ''' and rtnMove keeps its initial value.
        ''' </summary>
        Public Function GetCentralMoveToApproachFeatureFlipDependent() As ClsMove
            Dim rtnMove As ClsMove = Nothing
            Dim CButtonContent As String = $"{"ClsFeatureMoves"} - {"GetCentralMoveToApproachFeatureFlipDependent"}"
            Try
                If Me.CSVFeature.IsMarkedForFlipVector = True Then
                    rtnMove = Me.CentralMoveToApproachFeatureFlipped
                Else
                    rtnMove = Me.CentralMoveToApproachFeature
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return rtnMove
        End Function

        Private Function BerechneMovePunkte() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsFeatureMoves"} - {"BerechneMovePunkte"}"
            Try
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

#End Region ' Methods

    End Class

#End Region ' ClsEK

#Region "ClsGA"
    ''' <summary>
    ''' Round hole whose constructor only runs the base constructor; callers must call
    ''' BerechneMesspunkte and then BerechneMoves, since moves read the hit planes stored on
    ''' VWLochmessung.
    ''' </summary>
    Public Class ClsGA
        Inherits ClsMP

        Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim CButtonContent As String = $"{"ClsMP"} - {"Sub New()"}"
        End Sub

        Public Overrides Function BerechneMesspunkte() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"BerechneMesspunkte"}"
            Try

                ' D keeps its previous value when Var1 is empty; non-numeric text throws and the
                ' method returns False.
                If String.IsNullOrEmpty(Me.CSVFeature.Var1) = False Then Me.D = CDbl(Me.CSVFeature.Var1)
                ' Three surface points 120 degrees apart (30, -90, -210).
                Dim AngleGroup() As Double = {30, -90, -210}
                Me.VWLochmessung.SurfHitsBP = GetSurfaceBoundaryPointsForCircle(AngleGroup)
                ' Six feature points 60 degrees apart, starting at 30.
                AngleGroup = {30, -30, -90, -150, -210, -270}
                Me.VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForCircle(AngleGroup)
                AngleGroup = {30}
                ' A single VAP point at 30 degrees, built with the surface helper under the name
                ' VapBP.
                Me.VWLochmessung.VapBP = GetSurfaceBoundaryPointsForCircle(AngleGroup, "VapBP")
                Dim DThreshHold As Double = 10.0
                ' The diameter picks the location pattern: D=10 or more gives three points 120
                ' degrees apart, and D=9.5 gives four points 90 degrees apart starting at 30. The
                ' flag is only ever set True here, so a feature recalculated with a smaller D
                ' keeps an earlier True.
                If Me.D >= DThreshHold Then
                    Me.CSVFeature.IsDurchmesserGGZehn = True
                    AngleGroup = {30, -90, -210}
                    Me.VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(AngleGroup)
                Else
                    AngleGroup = {30, -60, -150, -240}
                    Me.VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(AngleGroup)
                End If

                ' FeatHitsCALC is not cleared in this method, so calling it a second time appends
                ' a second copy of the feature points.
                For Each BP As VectorPoint In Me.VWLochmessung.FeatHitsBP
                    Me.VWLochmessung.FeatHitsCALC.Add(CType(BP.Clone(), VectorPoint))
                Next

                ' The hit sets are derived from the boundary points above, so they must come after
                ' them.
                Me.VWLochmessung.VapHits = GetVAPHits(5.0)
                Me.VWLochmessung.SurfHits = GetSurfaceHits()
                Me.VWLochmessung.FeatHits = GetFeatHits()
                GetLageBestHits()

                ' Checks the direction of the plane hits, which only makes sense once
                ' GetSurfaceHits has filled SurfHits.
                Me.VWLochmessung.SurfHits.VerifyPlaneHitsDirection()

                Dim Cmd As PCDLRN.Command = Me.CSVFeature.Cmds.CurrentCommand
                Dim IsDoneGAFeature As Boolean = False
                If IsDoneGAFeature Then
                    Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.IstEbene1Hits.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung.InsMessprogrammSchreiben(Cmd, "VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung")
                    Me.VWLochmessung.LagebestHits.SchreibeHitsAlsVektorpunkt(Cmd)
                End If


                Dim IsDoneGAFeatureFlipped As Boolean = False
                If IsDoneGAFeatureFlipped Then
                    Me.VWLochmessung.SurfPlaneFlipped.InsMessprogrammSchreiben(Cmd, "SurfPlaneFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthFlipped.InsMessprogrammSchreiben(Cmd, "SurfPlaneAtMeasureDepthFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped.InsMessprogrammSchreiben(Cmd, "SurfPlaneAtMeasureDepthLageErkennungFlipped")
                    Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.LagebestHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                End If

                Dim IsDoneGA_GA As Boolean = False
                If IsDoneGA_GA Then SchreibeGAFeature()

                Dim IsDoneGA_GA_Fliped As Boolean = False
                If IsDoneGA_GA_Fliped Then SchreibeGAFeatureFlipped()
                ' Success means the boundary points and hits were built; writing them to the
                ' program is done separately by the Schreibe methods.
                Stat = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Same as in ClsEK: Moves is replaced on each call and the result is True even if the
        ''' moves' own constructor hit an error.
        ''' </summary>
        Public Overrides Function BerechneMoves() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"BerechneMoves"}"
            Try
                Me.Moves = New ClsFeatureMoves(Me.CSVFeature)
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Writes the round-hole hit sets in order: VAP vector points, measured plane, search
        ''' circle, element circle. Unlike ClsEK there is no alignment line, and an exception
        ''' part-way leaves the earlier items written.
        ''' </summary>
        Public Function SchreibeGAFeature() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"SchreibeGAFeature"}"
            Try
                Dim Cmd As PCDLRN.Command = Me.CSVFeature.Cmds.CurrentCommand
                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function
        ''' <summary>
        ''' Flipped counterpart of SchreibeGAFeature, writing the Flipped hit sets under Flipped
        ''' names.
        ''' </summary>
        Public Function SchreibeGAFeatureFlipped() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"SchreibeGAFeatureFlipped"}"
            Try
                Dim Cmd As PCDLRN.Command = Me.CSVFeature.Cmds.CurrentCommand
                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        Public Overrides Function ToString() As String
            Return $"ID = {ID} - {CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
        End Function

    End Class

#End Region ' ClsGA

#Region "ClsGB"
    ''' <summary>
    ''' Lays out its points with the same angle groups, 10 mm threshold and hit order as ClsGA, so a
    ''' change to one layout has to be checked against the other.
    ''' </summary>
    Public Class ClsGB
        Inherits ClsMP

        Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
            MyBase.New(_CSVFeature, _VWLochMessung)
            Dim CButtonContent As String = $"{"ClsMP"} - {"Sub New()"}"
        End Sub

        Public Overrides Function BerechneMesspunkte() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"BerechneMesspunkte"}"
            Try

                ' As in ClsGA, an empty Var1 leaves D unchanged and unparsable text makes the
                ' method return False.
                If String.IsNullOrEmpty(Me.CSVFeature.Var1) = False Then Me.D = CDbl(Me.CSVFeature.Var1)
                Dim AngleGroup() As Double = {30, -90, -210}
                Me.VWLochmessung.SurfHitsBP = GetSurfaceBoundaryPointsForCircle(AngleGroup)
                AngleGroup = {30, -30, -90, -150, -210, -270}
                Me.VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForCircle(AngleGroup)
                AngleGroup = {30}
                Me.VWLochmessung.VapBP = GetSurfaceBoundaryPointsForCircle(AngleGroup, "VapBP")
                Dim DThreshHold As Double = 10.0
                ' D of 10 or more selects three location points, and smaller D selects four; the
                ' flag is never reset to False here.
                If Me.D >= DThreshHold Then
                    Me.CSVFeature.IsDurchmesserGGZehn = True
                    AngleGroup = {30, -90, -210}
                    Me.VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(AngleGroup)
                Else
                    AngleGroup = {30, -60, -150, -240}
                    Me.VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(AngleGroup)
                End If

                ' Appends clones of the feature points without clearing FeatHitsCALC first, so
                ' repeated calls accumulate entries.
                For Each BP As VectorPoint In Me.VWLochmessung.FeatHitsBP
                    Me.VWLochmessung.FeatHitsCALC.Add(CType(BP.Clone(), VectorPoint))
                Next

                Me.VWLochmessung.VapHits = GetVAPHits(5.0)
                Me.VWLochmessung.SurfHits = GetSurfaceHits()
                Me.VWLochmessung.FeatHits = GetFeatHits()
                GetLageBestHits()

                ' Must follow GetSurfaceHits, because it works on the SurfHits just built.
                Me.VWLochmessung.SurfHits.VerifyPlaneHitsDirection()

                Dim Cmd As PCDLRN.Command = Me.CSVFeature.Cmds.CurrentCommand
                Dim IsDoneGAFeature As Boolean = False
                If IsDoneGAFeature Then
                    Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.IstEbene1Hits.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung.InsMessprogrammSchreiben(Cmd, "VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung")
                    Me.VWLochmessung.LagebestHits.SchreibeHitsAlsVektorpunkt(Cmd)
                End If


                Dim IsDoneGAFeatureFlipped As Boolean = False
                If IsDoneGAFeatureFlipped Then
                    Me.VWLochmessung.SurfPlaneFlipped.InsMessprogrammSchreiben(Cmd, "SurfPlaneFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthFlipped.InsMessprogrammSchreiben(Cmd, "SurfPlaneAtMeasureDepthFlipped")
                    Me.VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped.InsMessprogrammSchreiben(Cmd, "SurfPlaneAtMeasureDepthLageErkennungFlipped")
                    Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                    Me.VWLochmessung.LagebestHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                End If

                Dim IsDoneGB_GB As Boolean = False
                If IsDoneGB_GB Then SchreibeGBFeature()

                Dim IsDoneGB_GB_Fliped As Boolean = False
                If IsDoneGB_GB_Fliped Then SchreibeGAFeatureFlipped()
                Stat = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Rebuilds Moves from the current feature; this returns True even when ClsFeatureMoves
        ''' could not compute its central moves.
        ''' </summary>
        Public Overrides Function BerechneMoves() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"BerechneMoves"}"
            Try
                Me.Moves = New ClsFeatureMoves(Me.CSVFeature)
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Writes the same four items as SchreibeGAFeature, in the same order and with the same
        ''' names, for this hole type.
        ''' </summary>
        Public Function SchreibeGBFeature() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsGB"} - {"SchreibeGBFeature"}"
            Try
                Dim Cmd As PCDLRN.Command = Me.CSVFeature.Cmds.CurrentCommand
                Me.VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
                Me.VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
                Me.VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        ''' <summary>
        ''' Flipped write for this hole type, using the Flipped hit sets and Flipped names.
        ''' </summary>
        Public Function SchreibeGAFeatureFlipped() As Boolean
            Dim Stat As Boolean = False
            Dim CButtonContent As String = $"{"ClsMP"} - {"SchreibeGAFeatureFlipped"}"
            Try
                Dim Cmd As PCDLRN.Command = Me.CSVFeature.Cmds.CurrentCommand
                Me.VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
                Me.VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
                Me.VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
                Me.VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
                Stat = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, CButtonContent, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return Stat
        End Function

        Public Overrides Function ToString() As String
            Return $"ID = {ID} - {CSVFeature.MathAttibutesMTA.FeatureCenterCAD}"
        End Function

    End Class

#End Region ' ClsGB

End Namespace
