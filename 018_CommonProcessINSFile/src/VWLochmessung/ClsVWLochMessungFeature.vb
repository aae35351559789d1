' Lays out nominal probe points for three hole kinds that share the ClsMP base: ClsHK for a
' circular feature, and ClsIG and ClsII for a round slot whose width W and length L decide whether
' extra alignment points are added. Each constructor first fills the boundary-point lists on the
' shared ClsVWLochMessung object. It then fetches hits from CAD and runs the direction check, and
' ClsHK and ClsII also compute measurement points there. Later calls build the moves and write the
' VAP hits, the measured plane and two circles, each in a normal and a flipped version. Every
' method catches its own errors, shows them in a warning box and returns False.
Imports Common.CommonEnumerations
Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung
Imports PCDLRN
Namespace VWLochmessung

#Region "Class ClsHK"
  ''' <summary>
  ''' Circular feature layout: four surface, four feature, one VAP and four position-finding
  ''' boundary points, all at steps of -90 degrees starting from 0.
  ''' </summary>
  Public Class ClsHK
    Inherits ClsMP

#Region "Constructors"
    Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
      MyBase.New(_CSVFeature, _VWLochMessung)
      ' The context text only titles the warning box; the constructor never rethrows, so a partly
      ' built object is returned when a step fails.
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "Sub New()")
      Try
        ' The layout flag is stored but not tested before the CAD step; BerechneMesspunkte tests
        ' it later and repeats the layout when it is False.
        IsDoneLayoutMesspunkte = LayoutMesspunkte()
        'Alle Punkte auch von der CAD Zeichnung als denken
        '=================================================
        'Hole from CAD 
        IsDoneGetHitsFromCAD = GetHitsFromCADForPlungedHoles()
        ' Without CAD hits the direction check and point calculation are skipped, and
        ' IsDoneBerechneMesspunkte keeps its previous value.
        If Not IsDoneGetHitsFromCAD Then
          Exit Sub
        End If
        ' Runs after the CAD hits are fetched and before the measurement objects are built, so
        ' that order must be kept.
        Me.IsPlungedHoleIsDefinedInDurchzugsrichtung()
        IsDoneBerechneMesspunkte = BerechneMesspunkte() ' Be aware we have to be calculated the points before we need the the Flipped CAD feature points (FeaturePoint(17)
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
    End Sub
#End Region

#Region "Methods"

    Public Function LayoutMesspunkte() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "LayoutMesspunkte")
      Try
        ' D changes only when Var1 has text; an empty or Nothing Var1 leaves the inherited value.
        ' CDbl reads with the current culture, so text it cannot parse throws and the layout
        ' returns False.
        If Not String.IsNullOrEmpty(CSVFeature.Var1) Then D = CDbl(CSVFeature.Var1)
        ' Surface hits.
        Dim surfaceAngles() As Double = {0, -90, -180, -270}
        ' The four angles 0, -90, -180 and -270 place the points a quarter turn apart around the
        ' circle.
        VWLochmessung.SurfHitsBP = GetSurfaceBoundaryPointsForCircle(surfaceAngles, Nothing)
        ' Feature hits.
        Dim featureAngle() As Double = {0, -90, -180, -270}
        VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForCircle(featureAngle)
        ' VAP hits.
        Dim vapAngle = New Double() {0} ' VAP angle.
        ' Only the VAP call passes a name; the surface call above passes Nothing.
        VWLochmessung.VapBP = GetSurfaceBoundaryPointsForCircle(vapAngle, "VapBP")
        ' LageBest hits.
        Dim lageBestAngle() As Double = {0, -90, -180, -270}
        VWLochmessung.LagebestHitsBP = GetFeatureBoundaryPointsForCircle(lageBestAngle)
        'Setzen aller Ist Positionen gleich den SollPositionen
        For Each FP In Me.VWLochmessung.FeatHitsBP
          Me.VWLochmessung.FeatHitsCALC.Add(TryCast(FP.Clone(), ClsVectorPoint))
        Next
        ' The layout feature is built last, once every boundary-point list on VWLochmessung has
        ' been filled.
        Me.VWLochmessung.LayoutFeature = New ClsMessungLayoutFeature(VWLochmessung)
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try

      Return MyReturn
    End Function


    ''' <summary>
    ''' Makes sure the layout exists, then creates the edge-point helper and four measurement
    ''' objects: the hole and the edge-point variant, each built once normal and once flipped, as
    ''' the Boolean argument selects.
    ''' </summary>
    Public Overrides Function BerechneMesspunkte() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
      Try
        If Not IsDoneLayoutMesspunkte Then IsDoneLayoutMesspunkte = LayoutMesspunkte()
        Dim Cmd_ = DirectCast(Me.CSVFeature.Cmds, ICommands).CurrentCommand
        ' VWEdgePoints is assigned here, and GetVAPFromFirstSurfaceHit needs it for the flipped
        ' VAP, so that method only works after this one has run.
        Me.VWEdgePoints = New ClsVWEdgePoints(CSVFeature, VWLochmessung, Me)
        Me.VWLochmessung.MessungFeature = New ClsMessungHoleTELRILIN(Me, False)
        Me.VWLochmessung.MessungFeatureFlipped = New ClsMessungHoleTELRILIN(Me, True)
        Me.VWLochmessung.MessungEdgePoints = New ClsMessungPlungedHoleWithEdgePoints(Me, False)
        Me.VWLochmessung.MessungEdgePointsFlipped = New ClsMessungPlungedHoleWithEdgePoints(Me, True)
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function


    ''' <summary>
    ''' Replaces any earlier moves with a new set built from the CSV feature; False means the
    ''' constructor threw.
    ''' </summary>
    Public Overrides Function BerechneMoves() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
      Try
        Me.Moves = New ClsFeatureMoves(CSVFeature)
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function
    ''' <summary> Schreibt das aktuelle Feature Element in ein Datei !!!!! </summary>
    ''' <returns></returns>
    Public Function SchreibeCAFeature() As Boolean
      ' Writes four items in a fixed order: the VAP hits as vector points through Cmd, the
      ' measured plane IstEbene1, the circle Suchlauf1 from the position hits and the circle
      ' Element from the hits at measuring depth. If one of these hit sets is Nothing, the call
      ' throws at that point, items already written stay written, and False is returned.
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeature")

      Try
        VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
        VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
        VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
        VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function

    ''' <summary> Schreibt das aktuelle Feature Element in ein Datei !!!!! </summary>
    ''' <returns></returns>
    Public Function SchreibeCAFeatureFlipped() As Boolean
      ' Same four writes in the same order as SchreibeCAFeature, but taken from the flipped hit
      ' sets and named with a Flipped suffix.
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeatureFlipped")

      Try
        VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
        VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
        VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
        VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function

    ''' <summary>
    ''' Derives the VAP hit from the first surface hit. The point is projected onto the feature
    ''' plane at pierce distance, pushed 2 units further out from that plane's point, and then
    ''' intersected with the CAD model along the reversed feature normal.
    ''' </summary>
    Private Function GetVAPFromFirstSurfaceHit() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsHK", "GetVAPFromFirstSurfaceHit")
      Try
        Dim SurfHits = Me.VWLochmessung.SurfHits
        ' SurfHits must hold at least one hit; an empty list throws here and the method returns
        ' False.
        Dim P0 = Me.VWLochmessung.SurfHits(0).Point
        Dim Pz = P0.ProjectToPlane(Me.VWLochmessung.FeaturePlaneInPierceDistance)
        ' Example: if the projected point lies 5 units from the plane point along X, D is (1,0,0)
        ' and Pl lies 7 units out, 2 beyond the projection.
        Dim D = (Pz - Me.VWLochmessung.FeaturePlaneInPierceDistance.Point).ToNormalizedVector
        Dim Pl = Pz + (2 * D)
        ' The new hit reuses the ID of the current VapHit, so VapHit must already exist before
        ' this runs.
        Dim VapHitPoint As New ClsVWHit(Pl, -Me.VWLochmessung.FeaturePlane.Vector, Me.VWLochmessung.VapHit.ID)
        ' The CAD result replaces VapHit and carries the label VAP_ followed by the feature ID.
        Me.VWLochmessung.VapHit = CADIntersectLine(VapHitPoint, True, ENUM_CAD_VECTOR_OPTION.VECTOR_OUT, ENUM_CAD_SURFACE_BOUNDARY_OPTION.STOPATNONE, String.Format("VAP_{0}", Me.CSVFeature.ID))
        ' The flipped VAP is derived from the new VapHit, so this line must follow the
        ' intersection.
        Me.VWLochmessung.VapHitFlipped = Me.VWEdgePoints.GetFlippeHitFromCAD(Me.VWLochmessung.VapHit, String.Format("VAPFLIPPED_{0}", Me.CSVFeature.ID))
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function

    Public Overrides Function ToString() As String
      ' Shows the ID followed by the CAD feature centre, formatted by that object's own ToString.
      Return String.Format("ID = {0} - {1}", ID, Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD)
    End Function
#End Region
  End Class


#End Region

#Region "Class ClsIG"
  ''' <summary>
  ''' Round slot layout from width W and length L. Unlike ClsHK and ClsII, the constructor stops
  ''' after the direction check and leaves point calculation to a later BerechneMesspunkte call.
  ''' </summary>
  Public Class ClsIG
    Inherits ClsMP

#Region "Constants"
    ''' <summary>
    ''' Used only for the constructor's message-box title; the methods below pass fixed text
    ''' instead.
    ''' </summary>
    Private Const ConstClassName As String = "ClsIG"
#End Region

#Region "Fields"
    ''' <summary>
    ''' Backing fields for InnerCircle and OuterCircle; in this class they are assigned only through
    ''' the property setters.
    ''' </summary>
    Private _InnerCircle As ClsCADCircle
    Private _OuterCircle As ClsCADCircle
#End Region

#Region "Constructors"
    Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
      MyBase.New(_CSVFeature, _VWLochMessung)
      Dim ContextInfo As String = String.Format("{0} - Sub New()", ConstClassName)
      Try
        IsDoneLayoutMesspunkte = LayoutMesspunkte()
        ' Unlike ClsHK, a failed layout ends construction before any CAD lookup.
        If Not IsDoneLayoutMesspunkte Then Exit Sub
        'Alle Punkte auch von der CAD Zeichnung als denken
        '=================================================
        'Hole from CAD 
        IsDoneGetHitsFromCAD = GetHitsFromCADForPlungedHoles()
        If Not IsDoneGetHitsFromCAD Then
          Exit Sub
        End If

        Me.IsPlungedHoleIsDefinedInDurchzugsrichtung()

      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
    End Sub
#End Region

#Region "Methods"

    Public Function LayoutMesspunkte() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "LayoutMesspunkte")
      Try
        ' W and L keep their inherited values when Var1 or Var2 is empty; text that cannot be
        ' parsed throws and the layout returns False.
        If Not String.IsNullOrEmpty(CSVFeature.Var1) Then W = CDbl(CSVFeature.Var1)
        If Not String.IsNullOrEmpty(CSVFeature.Var2) Then L = CDbl(CSVFeature.Var2)

        ' The flag is reset first so a repeated layout never keeps a long-slot result from earlier
        ' values.
        CSVFeature.IsLangesLangloch = False
        Dim Halb As Double = (L - W)
        ' A slot counts as long when Halb (L minus W) exceeds W, or when Halb is at least 7 with W
        ' under 10, or at least 12 with W of 10 or more. Examples: W=8, L=16 gives Halb=8, which
        ' is not above 8 but is at least 7 with W<10, so long. W=12, L=22 gives Halb=10, below
        ' both 12 and W, so not long. W=10, L=25 gives Halb=15, which exceeds 10, so long.
        If Halb > W Then
          CSVFeature.IsLangesLangloch = True
        Else
          If Halb >= 7 AndAlso W < 10 Then
            CSVFeature.IsLangesLangloch = True
          Else
            If Halb >= 12 AndAlso W >= 10 Then
              CSVFeature.IsLangesLangloch = True
            End If
          End If
        End If

        ' Surface hits.
        Dim surfaceAngles() As Double = {0, -90, -180, -270}
        ' Four surface points here, against six in ClsII, which reuses the feature angles for its
        ' surface hits.
        VWLochmessung.SurfHitsBP = GetFourSurfaceBoundaryPointsForRoundSlot(surfaceAngles)
        ' Feature hits.
        Dim featureAngle() As Double = {-70, 0, 70, 110, 180, -110}
        ' The six feature angles -70, 0, 70 and 110, 180, -110 mirror each other about the
        ' 90-degree axis, three on each side.
        VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForRoundSlot(featureAngle)
        ' VAP hits.
        Dim vapAngle = New Double() {90}
        ' The single VAP point sits at 90 degrees here, where ClsHK uses 0.
        VWLochmessung.VapBP = GetVAPBoundaryPointForRoundSlot(vapAngle)
        ' LageBestHitsBP
        Dim lageBestAngle() As Double = {90, 180, -90, 0}
        VWLochmessung.LagebestHitsBP = LayoutFourLageBestBoundaryPointsForRoundSlot(lageBestAngle)

        ' Alignment points exist only for long slots; otherwise AlignHitsBP is not assigned and
        ' keeps whatever it held before.
        If CSVFeature.IsLangesLangloch Then
          'AlignHitsBP
          Dim AlignAngle() As Double = {90, 90, 0, 180}
          VWLochmessung.AlignHitsBP = LayoutFourOrientationAlignmentPointsForRoundSlot(AlignAngle)
        End If

        For Each FP In Me.VWLochmessung.FeatHitsBP
        Next
        Me.VWLochmessung.LayoutFeature = New ClsMessungLayoutFeature(VWLochmessung)
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function


    ''' <summary>
    ''' Builds no measurement objects, unlike ClsHK; besides the edge-point helper, it only creates
    ''' the measured-plane hit sets, normal and flipped.
    ''' </summary>
    Public Overrides Function BerechneMesspunkte() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
      Try
        If Not IsDoneLayoutMesspunkte Then IsDoneLayoutMesspunkte = LayoutMesspunkte()
        Dim Cmd_ = DirectCast(Me.CSVFeature.Cmds, ICommands).CurrentCommand
        ' Each IstEbene1 set pairs the surface hits with the surface plane at prehit distance, and
        ' the flipped set uses the flipped counterparts of both. SchreibeCAFeature and its flipped
        ' twin write these as IstEbene1 and IstEbene1Flipped.
        Me.VWEdgePoints = New ClsVWEdgePoints(CSVFeature, VWLochmessung, Me)

        ' Surface Hits
        Me.VWLochmessung.IstEbene1Hits = New ClsVWSurfaceHits(VWLochmessung.SurfHits, VWLochmessung.SurfPlaneInPrehitDistance)
        Me.VWLochmessung.IstEbene1HitsFlipped = New ClsVWSurfaceHits(VWLochmessung.SurfHitsFlipped, VWLochmessung.SurfPlaneInPrehitDistanceFlipped)
        MyReturn = True

      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function

    ''' <summary>
    ''' As in ClsHK, a fresh ClsFeatureMoves built from CSVFeature replaces Moves.
    ''' </summary>
    Public Overrides Function BerechneMoves() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")

      Try
        Me.Moves = New ClsFeatureMoves(CSVFeature)
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function
    ''' <summary> Schreibt das aktuelle Feature Element in ein Datei !!!!! </summary>
    ''' <returns></returns>
    Public Function SchreibeCAFeature() As Boolean
      ' The hit sets written here are all read from VWLochmessung; any that is Nothing makes the
      ' call throw partway and return False.
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeature")

      Try
        VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
        VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
        VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
        VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function
    ''' <summary> Schreibt das aktuelle Feature Element in ein Datei !!!!! </summary>
    ''' <returns></returns>
    Public Function SchreibeCAFeatureFlipped() As Boolean
      ' Flipped variant: same write order, using the flipped hit sets and Flipped-suffixed names.
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeatureFlipped")

      Try
        VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
        VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
        VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
        VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("ID = {0} - {1}", ID, Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD)
    End Function

#End Region

#Region "Properties"
    ''' <summary> Innner Lenght of the Rund Langloch </summary>
    Public Property InnerCircle() As ClsCADCircle
      Get
        Return _InnerCircle
      End Get
      Set(ByVal value As ClsCADCircle)
        _InnerCircle = value
      End Set
    End Property
    ''' <summary> Outer Lenght of the Rund Langloch </summary>
    Public Property OuterCircle() As ClsCADCircle
      Get
        Return _OuterCircle
      End Get
      Set(ByVal value As ClsCADCircle)
        _OuterCircle = value
      End Set
    End Property
#End Region

  End Class
#End Region

#Region "Class ClsII"

  ''' <summary>
  ''' Round slot layout like ClsIG, but with six surface points at the feature angles. Like ClsHK,
  ''' it computes measurement points in its constructor.
  ''' </summary>
  Public Class ClsII
    Inherits ClsMP

#Region "Constructors"
    Public Sub New(ByVal _CSVFeature As ClsCSVFeature, ByRef _VWLochMessung As ClsVWLochMessung)
      MyBase.New(_CSVFeature, _VWLochMessung)
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "Sub New()")
      Try
        IsDoneLayoutMesspunkte = LayoutMesspunkte()
        ' A failed layout ends construction here, before the CAD lookup.
        If Not IsDoneLayoutMesspunkte Then Exit Sub
        'Alle Punkte auch von der CAD Zeichnung als denken
        '=================================================
        'Hole from CAD 
        IsDoneGetHitsFromCAD = GetHitsFromCADForPlungedHoles()
        If Not IsDoneGetHitsFromCAD Then
          Exit Sub
        End If
        Me.IsPlungedHoleIsDefinedInDurchzugsrichtung()
        IsDoneBerechneMesspunkte = BerechneMesspunkte() ' Be aware we have to be calculated the points before we need the the Flipped CAD feature points (FeaturePoint(17)
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
    End Sub
#End Region

#Region "Methods"

    Public Function LayoutMesspunkte() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "LayoutMesspunkte")
      Try
        ' Same W and L parsing and the same long-slot test as ClsIG; the worked examples there
        ' apply unchanged.
        If Not String.IsNullOrEmpty(CSVFeature.Var1) Then W = CDbl(CSVFeature.Var1)
        If Not String.IsNullOrEmpty(CSVFeature.Var2) Then L = CDbl(CSVFeature.Var2)

        CSVFeature.IsLangesLangloch = False
        Dim Halb As Double = (L - W)
        If Halb > W Then
          CSVFeature.IsLangesLangloch = True
        Else
          If Halb >= 7 AndAlso W < 10 Then
            CSVFeature.IsLangesLangloch = True
          Else
            If Halb >= 12 AndAlso W >= 10 Then
              CSVFeature.IsLangesLangloch = True
            End If
          End If
        End If


        ' Surface hits.
        Dim surfaceAngles() As Double
        surfaceAngles = New Double() {-70, 0, 70, 110, 180, -110}
        ' Surface hits use the same six angles as the feature hits, so each surface point matches
        ' a feature point in angle.
        VWLochmessung.SurfHitsBP = GetSixSurfaceBoundaryPointsForRoundSlot(surfaceAngles)
        ' Feature hits.
        Dim featureAngle() As Double
        featureAngle = New Double() {-70, 0, 70, 110, 180, -110}
        VWLochmessung.FeatHitsBP = GetFeatureBoundaryPointsForRoundSlot(featureAngle)
        ' VAP hits.
        Dim vapAngle = New Double() {90}
        VWLochmessung.VapBP = GetVAPBoundaryPointForRoundSlot(vapAngle)
        ' LageBestHitsBP
        Dim lageBestAngle() As Double = {90, 180, -90, 0}
        ' Position hits and the optional alignment hits use exactly the angles ClsIG uses.
        VWLochmessung.LagebestHitsBP = LayoutFourLageBestBoundaryPointsForRoundSlot(lageBestAngle)
        If CSVFeature.IsLangesLangloch Then
          'AlignHitsBP
          Dim AlignAngle() As Double = {90, 90, 0, 180}
          VWLochmessung.AlignHitsBP = LayoutFourOrientationAlignmentPointsForRoundSlot(AlignAngle)
        End If
        Me.VWLochmessung.LayoutFeature = New ClsMessungLayoutFeature(VWLochmessung)
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function


    Public Overrides Function BerechneMesspunkte() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMesspunkte")
      Try
        If Not IsDoneLayoutMesspunkte Then IsDoneLayoutMesspunkte = LayoutMesspunkte()
        ' Point calculation is handed to the edge-point routine, whose result becomes this
        ' method's result. That routine runs even if a repeated layout just failed.
        MyReturn = BerechneMesspunkteFürEdgePoints()
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function

    Public Overrides Function BerechneMoves() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "BerechneMoves")
      Try
        ' Moves are rebuilt from the CSV feature on every call, replacing any earlier set.
        Me.Moves = New ClsFeatureMoves(CSVFeature)
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function
    ''' <summary> Schreibt das aktuelle Feature Element in ein Datei !!!!! </summary>
    ''' <returns></returns>
    Public Function SchreibeCAFeature() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeature")

      Try
        ' Same four writes in the same order as in ClsHK and ClsIG, read from the shared
        ' VWLochmessung object.
        VWLochmessung.VapHits.SchreibeHitsAlsVektorpunkt(Cmd)
        VWLochmessung.IstEbene1Hits.SchreibeMeasPlane("IstEbene1")
        VWLochmessung.LagebestHits.SchreibeMeasCircke("Suchlauf1")
        VWLochmessung.FeatureHitsAtMeasureDepth.SchreibeMeasCircke("Element")
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function
    ''' <summary> Schreibt das aktuelle Feature Element in ein Datei !!!!! </summary>
    ''' <returns></returns>
    Public Function SchreibeCAFeatureFlipped() As Boolean
      Dim MyReturn = False
      Dim ContextInfo As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsMP", "SchreibeCAFeatureFlipped")

      Try
        ' Flipped counterpart of the writes above, with Flipped-suffixed names.
        VWLochmessung.VapHitsFlipped.SchreibeHitsAlsVektorpunkt(Cmd)
        VWLochmessung.IstEbene1HitsFlipped.SchreibeMeasPlane("IstEbene1Flipped")
        VWLochmessung.LagebestHitsFlipped.SchreibeMeasCircke("Suchlauf1Flipped")
        VWLochmessung.FeatureHitsAtMeasureDepthFlipped.SchreibeMeasCircke("ElementFlipped")
        MyReturn = True
      Catch ex As Exception
        System.Windows.MessageBox.Show(ex.Message, ContextInfo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
      End Try
      Return MyReturn
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("ID = {0} - {1}", ID, Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD)
    End Function

#End Region


  End Class
#End Region

End Namespace
