' Holds the planes, hit lists and orientation-dependent views needed to measure one hole feature
' through the PCDLRN automation interface, all derived from a single ClsCSVFeature. The
' constructor first reads the probe radius and the prehit setting from the part program's current
' command. It then builds the feature and surface planes from the feature's CAD attributes,
' creates each hit container on one of those planes, and finally picks an ENUM_VWMP-specific MP
' object that receives this instance. Most data exists twice, as a normal and a Flipped variant,
' and the Get...FlipDependent members choose between them by CSVFeature.IsMarkedForFlipVector, so
' CSVFeature must be set before they are read. The constructor and several helper methods report
' errors in warning message boxes instead of throwing to the caller.
Imports System.ComponentModel
Imports System.Windows.Data
Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports PCDLRN

Namespace VWLochmessung
    ''' <summary>
    ''' With binary serialization, every object reachable from the instance fields is serialized
    ''' with this one, so any type stored in a new field must be serializable as well.
    ''' </summary>
    <Serializable>
    Public Class ClsVWLochMessung : Implements INotifyPropertyChanged

        ''' <summary>
        ''' These category names are used only by CategoryAttribute to group properties in a
        ''' property grid; the measurement logic never reads them.
        ''' </summary>
        Private Const CategoryBoundaryPoints As String = "BoundaryPoints"
        Private Const CategoryPlanes As String = "Planes"
        Private Const CategoryCalc As String = "CalcPoints"
        Private Const CategoryMessung As String = "Messung"
        Private Const CategoryMessungFlipDependent As String = "MessungFlipDependent"
        Private Const CategoryCSVFeature As String = "CSVFeature"
        Private Const CategoryPlungedHole As String = "PlungedHole"
        ''' <summary>
        ''' Without an As clause the constant takes its type from the literal, so it is a String
        ''' like the others.
        ''' </summary>
        Private Const CategoryEdgePoints = "EdgePoints"

        ''' <summary>
        ''' Used as the first part of each warning message box caption, giving for example
        ''' "ClsVWLochMessung - GetCurrentPrehit".
        ''' </summary>
        Private Const ConstClassName As String = "ClsVWLochMessung"
        ''' <summary>
        ''' Not created by the constructor; the VWLochmessungCommands getter creates it on first
        ''' read.
        ''' </summary>
        Private _VWLochmessungCommands As ClsVWLochmessungCommands

        Private _IsAnzeigenImUI As Boolean = False

        ''' <summary>
        ''' Returns Nothing while CSVFeature is unset. The constructor replaces
        ''' CSVFeature.MathAttibutesMTA with a new ClsMathAttributes, so after construction this
        ''' returns that instance.
        ''' </summary>
        <CategoryAttribute(CategoryCSVFeature)>
        Public ReadOnly Property MathAttibutesMTA() As ClsMathAttributes
            Get
                If CSVFeature IsNot Nothing Then
                    Return CSVFeature.MathAttibutesMTA
                Else
                    Return Nothing
                End If
            End Get
        End Property
        <CategoryAttribute(CategoryCSVFeature)>
        Public ReadOnly Property VWLochmessungCommands As ClsVWLochmessungCommands
            Get
                ' The first read creates the commands object with this instance as its argument;
                ' every later read returns that same object.
                If _VWLochmessungCommands Is Nothing Then
                    _VWLochmessungCommands = New ClsVWLochmessungCommands(Me)
                End If
                Return _VWLochmessungCommands
            End Get
        End Property

        Public Property IsAnzeigenImUI() As Boolean
            Get
                Return _IsAnzeigenImUI
            End Get
            Set(value As Boolean)
                _IsAnzeigenImUI = value
                OnPropertyChanged("IsAnzeigenImUI")
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing until LayoutFeature is assigned from outside, because the constructor
        ''' never sets LayoutFeature.
        ''' </summary>
        <CategoryAttribute(CategoryBoundaryPoints)>
        Public ReadOnly Property LayoutSchnittebenen As ClsMessungLayoutSchnittebenen
            Get
                If LayoutFeature IsNot Nothing Then
                    Return LayoutFeature.LayoutSchnittebenen
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Holds the normal, flipped and align variants of the edge points, which the read-only
        ''' members below unwrap from this one outer object.
        ''' </summary>
        Private _TELRILINEdgePoints As ClsVWEdgePoints
        ''' <summary>
        ''' The setter also announces the four read-only properties derived from this object. A new
        ''' property computed from TELRILINEdgePoints needs its name added here, or bindings to it
        ''' will not refresh.
        ''' </summary>
        Public Property TELRILINEdgePoints As ClsVWEdgePoints
            Get
                Return _TELRILINEdgePoints
            End Get
            Set(value As ClsVWEdgePoints)
                _TELRILINEdgePoints = value
                OnPropertyChanged("TELRILINEdgePoints")
                OnPropertyChanged("FeatEdgePoints")
                OnPropertyChanged("FeatEdgePointsFlipped")
                OnPropertyChanged("GetVWEdgePointsFlipDependent")
                OnPropertyChanged("GetVWEdgePointsAlignFlipDependent")
            End Set
        End Property

        ''' <summary>
        ''' Unwraps the nested TELRILINEdgePoints member of the outer object of the same type; it is
        ''' Nothing while no outer object is set.
        ''' </summary>
        <CategoryAttribute(CategoryEdgePoints)>
        Public ReadOnly Property FeatEdgePoints() As ClsVWEdgePoints
            Get
                If TELRILINEdgePoints IsNot Nothing Then
                    Return TELRILINEdgePoints.TELRILINEdgePoints
                Else
                    Return Nothing
                End If
            End Get
        End Property
        <CategoryAttribute(CategoryEdgePoints)>
        Public ReadOnly Property FeatEdgePointsFlipped() As ClsVWEdgePoints
            Get
                If TELRILINEdgePoints IsNot Nothing Then
                    Return TELRILINEdgePoints.TELRILINEdgePointsFlipped
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' The setter neither notifies nor repeats the constructor's derivations, so assigning
        ''' another feature later leaves the planes and hit containers built from the old one.
        ''' </summary>
        Private _CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature

        ''' <summary>
        ''' Every FlipDependent member and the constructor read this feature; it is the single
        ''' source of the orientation flag and the CAD geometry.
        ''' </summary>
        Public Property CSVFeature() As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property

        Private _LayoutFeature As ClsMessungLayoutFeature
        <CategoryAttribute(CategoryBoundaryPoints)>
        Public Property LayoutFeature() As ClsMessungLayoutFeature
            Get
                Return _LayoutFeature
            End Get
            Set(value As ClsMessungLayoutFeature)
                _LayoutFeature = value
            End Set
        End Property
        ''' <summary>
        ''' The constructor does not set this pair, and unlike the hit lists no Get...FlipDependent
        ''' selector chooses between them.
        ''' </summary>
        Private _MessungFeature As ClsMessungHoleTELRILIN
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public Property MessungFeature() As ClsMessungHoleTELRILIN
            Get
                Return _MessungFeature
            End Get
            Set(value As ClsMessungHoleTELRILIN)
                _MessungFeature = value
            End Set
        End Property
        Private _MessungFeatureFlipped As ClsMessungHoleTELRILIN
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public Property MessungFeatureFlipped() As ClsMessungHoleTELRILIN
            Get
                Return _MessungFeatureFlipped
            End Get
            Set(value As ClsMessungHoleTELRILIN)
                _MessungFeatureFlipped = value
            End Set
        End Property
        Private _MessungEdgePoints As ClsMessungPlungedHoleWithEdgePoints
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public Property MessungEdgePoints() As ClsMessungPlungedHoleWithEdgePoints
            Get
                Return _MessungEdgePoints
            End Get
            Set(value As ClsMessungPlungedHoleWithEdgePoints)
                _MessungEdgePoints = value
            End Set
        End Property
        Private _MessungEdgePointsFlipped As ClsMessungPlungedHoleWithEdgePoints
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public Property MessungEdgePointsFlipped() As ClsMessungPlungedHoleWithEdgePoints
            Get
                Return _MessungEdgePointsFlipped
            End Get
            Set(value As ClsMessungPlungedHoleWithEdgePoints)
                _MessungEdgePointsFlipped = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike MathAttibutesMTA this has no Nothing guard, so reading it, or any member that
        ''' relies on it, with CSVFeature unset throws a NullReferenceException.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property IsMarkedForFlipVector As Boolean
            Get
                Return CSVFeature.IsMarkedForFlipVector
            End Get
        End Property
        ''' <summary>
        ''' Needs both CSVFeature and its MathAttibutesMTA. The nullable value is passed through
        ''' unchanged, so callers must treat Nothing as a third state besides True and False.
        ''' </summary>
        <CategoryAttribute(CategoryPlungedHole)>
        Public ReadOnly Property IsFeatureVektorGleichDurchzugsVektor As Boolean?
            Get
                Return CSVFeature.MathAttibutesMTA.IsDefiniertInDurchzugsrichtung
            End Get
        End Property

        ''' <summary>
        ''' Starts as NaN inside a nullable Double, not as Nothing, so HasValue is already True
        ''' before a height is stored and callers must test with Double.IsNaN. The property is
        ''' read-only, so values arrive only through this public field.
        ''' </summary>
        Public _PlungedHoleHeight As Double? = Double.NaN
        <CategoryAttribute(CategoryPlungedHole)>
        Public ReadOnly Property PlungedHoleHeight As Double?
            Get
                Return _PlungedHoleHeight
            End Get
        End Property

        ''' <summary>
        ''' Starts at 0 and, like PlungedHoleHeight, can be written only through its public field.
        ''' </summary>
        Public _PlungedHoleSaveDistance As Double = 0
        <CategoryAttribute(CategoryPlungedHole)>
        Public ReadOnly Property PlungedHoleSaveDistance As Double
            Get
                Return _PlungedHoleSaveDistance
            End Get
        End Property

        ''' <summary>
        ''' Wraps VWHitsObservableCollection and is created right after it in the constructor;
        ''' replacing only one of the two leaves the view tracking the old collection.
        ''' </summary>
        Private _LCVLochMessung As ListCollectionView

        Public Property LCVLochMessung As ListCollectionView
            Get
                Return _LCVLochMessung
            End Get
            Set(ByVal value As ListCollectionView)
                _LCVLochMessung = value
            End Set
        End Property

        ''' <summary>
        ''' Created empty in the constructor; the ListCollectionView in LCVLochMessung observes this
        ''' instance.
        ''' </summary>
        Public Property VWHitsObservableCollection As Collections.ObjectModel.ObservableCollection(Of Common.ProcessINSFile.VWLochmessung.ClsVWHits)

        ''' <summary>
        ''' The constructor sets this plane through the CAD feature center with FeatureVektorCAD as
        ''' its normal; the flipped plane shares that point and uses the negated vector.
        ''' </summary>
        Private _FeaturePlane As Plane
        <CategoryAttribute(CategoryPlanes)>
        Public Property FeaturePlane() As Plane
            Get
                Return _FeaturePlane
            End Get
            Set(value As Plane)
                _FeaturePlane = value
            End Set
        End Property

        Private _FeaturePlaneFlipped As Plane
        <CategoryAttribute(CategoryPlanes)>
        Public Property FeaturePlaneFlipped() As Plane
            Get
                Return _FeaturePlaneFlipped
            End Get
            Set(value As Plane)
                _FeaturePlaneFlipped = value
            End Set
        End Property

        ''' <summary>
        ''' Recomputed from the current FeaturePlane on each read through OffsetVerschiebung with
        ''' the fixed amount 12; it is Nothing while FeaturePlane is unset.
        ''' </summary>
        <CategoryAttribute(CategoryPlanes)>
        Public ReadOnly Property FeaturePlaneInPierceDistance() As Plane
            Get
                If FeaturePlane Is Nothing Then
                    Return Nothing
                Else
                    Return FeaturePlane.OffsetVerschiebung(12)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Same derivation as FeaturePlaneInPierceDistance, but starting from FeaturePlaneFlipped.
        ''' </summary>
        <CategoryAttribute(CategoryPlanes)>
        Public ReadOnly Property FeaturePlaneInPierceDistanceFlipped() As Plane
            Get
                If FeaturePlaneFlipped Is Nothing Then
                    Return Nothing
                Else
                    Return FeaturePlaneFlipped.OffsetVerschiebung(12)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Starts as an empty Plane, so readers and hit constructors see a non-Nothing plane unless
        ''' one is explicitly set to Nothing. The constructor then places it at the feature center
        ''' with the projected PlaneOnTopVektor as its normal, not with the feature vector.
        ''' </summary>
        Private _SurfPlane As New Plane
        <CategoryAttribute(CategoryPlanes)>
        Public Property SurfPlane() As Plane
            Get
                Return _SurfPlane
            End Get
            Set(value As Common.Math.SOLLETIX.Plane)
                _SurfPlane = value
            End Set
        End Property

        ''' <summary>
        ''' Declared without a category, so a property grid lists it uncategorized. The constructor
        ''' places it DThick away from the feature center with the reversed normal.
        ''' </summary>
        Public Property SurfPlaneFlipped() As Plane = New Plane

        ''' <summary>
        ''' Has no Nothing check, unlike FeaturePlaneInPierceDistance, and relies on SurfPlane
        ''' keeping its non-Nothing initial value or a later plane.
        ''' </summary>
        <CategoryAttribute(CategoryPlanes)>
        Public ReadOnly Property SurfPlaneInPierceDistance() As Plane
            Get
                Return SurfPlane.OffsetVerschiebung(12)
            End Get
        End Property
        <CategoryAttribute(CategoryPlanes)>
        Public ReadOnly Property SurfPlaneInPierceDistanceFlipped() As Plane
            Get
                Return SurfPlaneFlipped.OffsetVerschiebung(12)
            End Get
        End Property

        ''' <summary>
        ''' The constructor stores these as SurfPlane and SurfPlaneFlipped shifted by minus
        ''' MeasureDepth. They are not recomputed, so later changes to SurfPlane do not move them.
        ''' </summary>
        <CategoryAttribute(CategoryPlanes)>
        Public Property SurfPlaneAtMeasureDepth() As Plane = New Plane
        <CategoryAttribute(CategoryPlanes)>
        Public Property SurfPlaneAtMeasureDepthFlipped() As Plane = New Plane

        ''' <summary>
        ''' Shifted by minus LochSuchlauftiefe rather than MeasureDepth; the LagebestHits containers
        ''' are built on this pair.
        ''' </summary>
        <CategoryAttribute(CategoryPlanes)>
        Public Property SurfPlaneAtMeasureDepthLageErkennung() As Plane = New Plane
        ''' <summary>
        ''' sagt aus, mit welcher Ebene, der LageErkennung angefahren wird.
        ''' Auf Basis dieser Lage Erkennung wird dann die Messung der eigentlichen Bohrung durchgeführt
        ''' </summary>
        <CategoryAttribute(CategoryPlanes)>
        Public Property SurfPlaneAtMeasureDepthLageErkennungFlipped() As Plane = New Plane

        ''' <summary>
        ''' The constructor sets this pair to the surface planes shifted by Prehit plus
        ''' TheoProbeRad; GetMoveToApproachVapFlipDependent and GetPrehitDistanceFlipDependent read
        ''' them.
        ''' </summary>
        Private _SurfPlaneInPrehitDistance As New Plane
        <CategoryAttribute(CategoryPlanes)>
        Public Property SurfPlaneInPrehitDistance() As Plane
            Get
                Return _SurfPlaneInPrehitDistance
            End Get
            Set(value As Common.Math.SOLLETIX.Plane)
                _SurfPlaneInPrehitDistance = value
            End Set
        End Property
        Private _SurfPlaneInPrehitDistanceFlipped As New Plane
        <CategoryAttribute(CategoryPlanes)>
        Public Property SurfPlaneInPrehitDistanceFlipped() As Plane
            Get
                Return _SurfPlaneInPrehitDistanceFlipped
            End Get
            Set(value As Plane)
                _SurfPlaneInPrehitDistanceFlipped = value
            End Set
        End Property

        ''' <summary>
        ''' Half the probe's TDIAM, or 0 for an active laser probe or after a failed read. It is set
        ''' once in the constructor, before the prehit planes that depend on it.
        ''' </summary>
        Public Property TheoProbeRad As Double
        ''' <summary>
        ''' The part program's Prehit setting, or 0 when it cannot be read; it is added to
        ''' TheoProbeRad to shift the prehit planes.
        ''' </summary>
        Public Property Prehit As Double

        ''' <summary>
        ''' Set last in the constructor according to ENUM_VWMP; it stays Nothing for UNKNOWN, for
        ''' values without a Case, and when an earlier constructor step fails.
        ''' </summary>
        Private _MP As ClsMP

        Public Property MP() As ClsMP
            Get
                Return _MP
            End Get
            Set(value As ClsMP)
                _MP = value
            End Set
        End Property

        ''' <summary>
        ''' TryCast yields Nothing whenever MP is not a ClsCA, including when MP is Nothing, so one
        ''' call both tests the type and returns the typed object.
        ''' </summary>
        Public ReadOnly Property CA As ClsCA
            Get
                Return TryCast(MP, ClsCA)
            End Get
        End Property

        ''' <summary>
        ''' The ClsVectorPoints fields start as empty instances, so code iterating them needs no
        ''' Nothing check. They are Protected, so derived classes can replace them without going
        ''' through the properties.
        ''' </summary>
        Protected _VapBP As New ClsVectorPoints
        <CategoryAttribute(CategoryBoundaryPoints)>
        Public Property VapBP() As ClsVectorPoints
            Get
                Return _VapBP
            End Get
            Set(value As ClsVectorPoints)
                _VapBP = value
            End Set
        End Property

        Protected _LagebestHitsCALC As New ClsVectorPoints
        <CategoryAttribute(CategoryCalc)>
        Public Property LagebestHitsCALC() As ClsVectorPoints
            Get
                Return _LagebestHitsCALC
            End Get
            Set(value As ClsVectorPoints)
                _LagebestHitsCALC = value
            End Set
        End Property
        Protected _LagebestHitsBP As New ClsVectorPoints
        <CategoryAttribute(CategoryBoundaryPoints)>
        Public Property LagebestHitsBP() As ClsVectorPoints
            Get
                Return _LagebestHitsBP
            End Get
            Set(value As ClsVectorPoints)
                _LagebestHitsBP = value
            End Set
        End Property

        Protected _PlaneOnTopBP As New ClsVectorPoints
        Public Property PlaneOnTopBP() As ClsVectorPoints
            Get
                Return _PlaneOnTopBP
            End Get
            Set(value As ClsVectorPoints)
                _PlaneOnTopBP = value
            End Set
        End Property

        Protected _SurfHitsBP As New ClsVectorPoints
        <CategoryAttribute(CategoryBoundaryPoints)>
        Public Property SurfHitsBP() As ClsVectorPoints
            Get
                Return _SurfHitsBP
            End Get
            Set(value As ClsVectorPoints)
                _SurfHitsBP = value
            End Set
        End Property
        ''' <summary>
        ''' Not set by the constructor; it stays Nothing until assigned from outside.
        ''' </summary>
        Private _SurfHitsBPSectionCutPlanes As ClsVWHits
        Public Property SurfHitsBPSectionCutPlanes() As ClsVWHits
            Get
                Return _SurfHitsBPSectionCutPlanes
            End Get
            Set(value As ClsVWHits)
                _SurfHitsBPSectionCutPlanes = value
            End Set
        End Property
        Private _VapBPSectionCutPlanes As ClsVWHits
        Public Property VapBPSectionCutPlanes() As ClsVWHits
            Get
                Return _VapBPSectionCutPlanes
            End Get
            Set(value As ClsVWHits)
                _VapBPSectionCutPlanes = value
            End Set
        End Property

        Protected _FeatHitsCALC As New ClsVectorPoints
        <CategoryAttribute(CategoryCalc)>
        Public Property FeatHitsCALC() As ClsVectorPoints
            Get
                Return _FeatHitsCALC
            End Get
            Set(value As ClsVectorPoints)
                _FeatHitsCALC = value
            End Set
        End Property

        Protected _FeatHitsBP As New ClsVectorPoints
        <CategoryAttribute(CategoryBoundaryPoints)>
        Public Property FeatHitsBP() As ClsVectorPoints
            Get
                Return _FeatHitsBP
            End Get
            Set(value As ClsVectorPoints)
                _FeatHitsBP = value
            End Set
        End Property

        Protected _AlignHitsBP As New ClsVectorPoints
        <CategoryAttribute(CategoryBoundaryPoints)>
        Public Property AlignHitsBP() As ClsVectorPoints
            Get
                Return _AlignHitsBP
            End Get
            Set(value As ClsVectorPoints)
                _AlignHitsBP = value
            End Set
        End Property

        ''' <summary>
        ''' A view of the first entry of VapHits. The setter only replaces index 0 and does nothing
        ''' when VapHits is Nothing or empty, so it cannot add a first hit; it raises no
        ''' PropertyChanged either.
        ''' </summary>
        Public Property VapHit As ClsVWHit
            Get
                If VapHits IsNot Nothing AndAlso VapHits.Count > 0 Then
                    Return VapHits.Item(0)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As ClsVWHit)
                If VapHits IsNot Nothing AndAlso VapHits.Count > 0 Then
                    VapHits.Item(0) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same as VapHit, applied to VapHitsFlipped.
        ''' </summary>
        Public Property VapHitFlipped As ClsVWHit
            Get
                If VapHitsFlipped IsNot Nothing AndAlso VapHitsFlipped.Count > 0 Then
                    Return VapHitsFlipped.Item(0)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As ClsVWHit)
                If VapHitsFlipped IsNot Nothing AndAlso VapHitsFlipped.Count > 0 Then
                    VapHitsFlipped.Item(0) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Like the other NullEins containers, these are ClsVWSurfaceHits tied to the unshifted
        ''' surface planes, not to a depth-shifted plane.
        ''' </summary>
        Protected _VAPHitNullEins As ClsVWSurfaceHits
        Public Property VAPHitsNullEins() As ClsVWSurfaceHits
            Get
                Return _VAPHitNullEins
            End Get
            Set(value As ClsVWSurfaceHits)
                _VAPHitNullEins = value
                OnPropertyChanged("VAPHitsNullEins")
            End Set
        End Property
        Protected _VAPHitNullEinsFlipped As ClsVWSurfaceHits
        Public Property VAPHitsNullEinsFlipped() As ClsVWSurfaceHits
            Get
                Return _VAPHitNullEinsFlipped
            End Get
            Set(value As ClsVWSurfaceHits)
                _VAPHitNullEinsFlipped = value
                OnPropertyChanged("VAPHitsNullEinsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' The constructor builds VapHits on SurfPlane and VapHitsFlipped on SurfPlaneFlipped.
        ''' These setters notify, but VapHit and VapHitFlipped, which read from them, are not
        ''' announced.
        ''' </summary>
        Protected _VapHits As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property VapHits() As ClsVWHits
            Get
                Return _VapHits
            End Get
            Set(value As ClsVWHits)
                _VapHits = value
                OnPropertyChanged("VapHits")
            End Set
        End Property
        Protected _VapHitsFlipped As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property VapHitsFlipped() As ClsVWHits
            Get
                Return _VapHitsFlipped
            End Get
            Set(value As ClsVWHits)
                _VapHitsFlipped = value
                OnPropertyChanged("VapHitsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' Built on SurfPlaneAtMeasureDepthLageErkennung and its flipped twin, so these hits lie at
        ''' the LochSuchlauftiefe depth rather than the measure depth.
        ''' </summary>
        Protected _LagebestHits As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property LagebestHits() As ClsVWHits
            Get
                Return _LagebestHits
            End Get
            Set(value As ClsVWHits)
                _LagebestHits = value
                OnPropertyChanged("LagebestHits")
            End Set
        End Property
        Protected _LagebestHitsFlipped As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property LagebestHitsFlipped() As ClsVWHits
            Get
                Return _LagebestHitsFlipped
            End Get
            Set(value As ClsVWHits)
                _LagebestHitsFlipped = value
                OnPropertyChanged("LagebestHitsFlipped")
            End Set
        End Property

        Protected _LagebestHitsNullEins As ClsVWSurfaceHits
        Public Property LagebestHitsNullEins() As ClsVWSurfaceHits
            Get
                Return _LagebestHitsNullEins
            End Get
            Set(value As ClsVWSurfaceHits)
                _LagebestHitsNullEins = value
                OnPropertyChanged("LagebestHitsNullEins")
            End Set
        End Property
        Protected _LagebestHitsNullEinsFlipped As ClsVWSurfaceHits
        Public Property LagebestHitsNullEinsFlipped() As ClsVWSurfaceHits
            Get
                Return _LagebestHitsNullEinsFlipped
            End Get
            Set(value As ClsVWSurfaceHits)
                _LagebestHitsNullEinsFlipped = value
                OnPropertyChanged("LagebestHitsNullEinsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' Built on SurfPlane with no flipped twin; GetPointsForPlaneOnTop reads it in stored
        ''' order. Its setter does not notify.
        ''' </summary>
        Protected _PlaneOnTopHits As ClsVWHits

        Public Property PlaneOnTopHits() As ClsVWHits
            Get
                Return _PlaneOnTopHits
            End Get
            Set(value As ClsVWHits)
                _PlaneOnTopHits = value
            End Set
        End Property

        Protected _SurfHitsNullEins As ClsVWSurfaceHits
        Public Property SurfHitsNullEins() As ClsVWSurfaceHits
            Get
                Return _SurfHitsNullEins
            End Get
            Set(value As ClsVWSurfaceHits)
                _SurfHitsNullEins = value
                OnPropertyChanged("SurfHitsNullEins")
            End Set
        End Property
        Protected _SurfHitsNullEinsFlipped As ClsVWSurfaceHits
        Public Property SurfHitsNullEinsFlipped() As ClsVWSurfaceHits
            Get
                Return _SurfHitsNullEinsFlipped
            End Get
            Set(value As ClsVWSurfaceHits)
                _SurfHitsNullEinsFlipped = value
                OnPropertyChanged("SurfHitsNullEinsFlipped")
            End Set
        End Property

        Protected _FeatHitsNullEins As ClsVWSurfaceHits
        Public Property FeatHitsNullEins() As ClsVWSurfaceHits
            Get
                Return _FeatHitsNullEins
            End Get
            Set(value As ClsVWSurfaceHits)
                _FeatHitsNullEins = value
                OnPropertyChanged("FeatHitsNullEins")
            End Set
        End Property
        Protected _FeatHitsNullEinsFlipped As ClsVWSurfaceHits
        Public Property FeatHitsNullEinsFlipped() As ClsVWSurfaceHits
            Get
                Return _FeatHitsNullEinsFlipped
            End Get
            Set(value As ClsVWSurfaceHits)
                _FeatHitsNullEinsFlipped = value
                OnPropertyChanged("FeatHitsNullEinsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' The field is typed ClsVWHits, but the constructor stores a ClsVWSurfaceHits instance
        ''' built on SurfPlane in it.
        ''' </summary>
        Protected _SurfHits As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property SurfHits() As ClsVWHits
            Get
                Return _SurfHits
            End Get
            Set(value As ClsVWHits)
                _SurfHits = value
                OnPropertyChanged("SurfHits")
            End Set
        End Property
        Protected _SurfHitsFlipped As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property SurfHitsFlipped() As ClsVWHits
            Get
                Return _SurfHitsFlipped
            End Get
            Set(value As ClsVWHits)
                _SurfHitsFlipped = value
                OnPropertyChanged("SurfHitsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' Surface hit containers on SurfPlane and SurfPlaneFlipped, while AlignHits of the same
        ''' purpose lie on the measure-depth planes.
        ''' </summary>
        Protected _AlignSurfHits As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property AlignSurfHits() As ClsVWHits
            Get
                Return _AlignSurfHits
            End Get
            Set(value As ClsVWHits)
                _AlignSurfHits = value
                OnPropertyChanged("AlignSurfHits")
            End Set
        End Property

        Protected _AlignSurfHitsFlipped As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property AlignSurfHitsFlipped() As ClsVWHits
            Get
                Return _AlignSurfHitsFlipped
            End Get
            Set(value As ClsVWHits)
                _AlignSurfHitsFlipped = value
                OnPropertyChanged("AlignSurfHitsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' Read by GetIstebene1HitsFlipDependent and, for some ENUM_VWMP types, by
        ''' GetPointsForHitsOnSurfaceFlipDependent in place of SurfHits.
        ''' </summary>
        Protected _IstEbene1Hits As ClsVWSurfaceHits
        Public Property IstEbene1Hits() As ClsVWSurfaceHits
            Get
                Return _IstEbene1Hits
            End Get
            Set(value As ClsVWSurfaceHits)
                _IstEbene1Hits = value
                OnPropertyChanged("IstEbene1Hits")
            End Set
        End Property
        Protected _IstEbene1HitsFlipped As ClsVWSurfaceHits
        Public Property IstEbene1HitsFlipped() As ClsVWSurfaceHits
            Get
                Return _IstEbene1HitsFlipped
            End Get
            Set(value As ClsVWSurfaceHits)
                _IstEbene1HitsFlipped = value
                OnPropertyChanged("IstEbene1HitsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' Built on the measure-depth planes. For CK, II, DK, HK, EK, GK and IK the flipped plane
        ''' takes the non-flipped plane's point, so both containers lie at the same position.
        ''' </summary>
        Protected _FeatureHitsAtMeasureDepth As ClsVWHits
        Public Property FeatureHitsAtMeasureDepth() As ClsVWHits
            Get
                Return _FeatureHitsAtMeasureDepth
            End Get
            Set(value As ClsVWHits)
                _FeatureHitsAtMeasureDepth = value
                OnPropertyChanged("FeatureHitsAtMeasureDepth")
            End Set
        End Property

        Protected _FeatureHitsAtMeasureDepthFlipped As ClsVWHits
        Public Property FeatureHitsAtMeasureDepthFlipped() As ClsVWHits
            Get
                Return _FeatureHitsAtMeasureDepthFlipped
            End Get
            Set(value As ClsVWHits)
                _FeatureHitsAtMeasureDepthFlipped = value
                OnPropertyChanged("FeatureHitsAtMeasureDepthFlipped")
            End Set
        End Property

        ''' <summary>
        ''' Built on SurfPlaneAtMeasureDepth; GetHitsOnFeature reads this non-flipped list
        ''' regardless of the flip flag.
        ''' </summary>
        Protected _FeatHits As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property FeatHits() As ClsVWHits
            Get
                Return _FeatHits
            End Get
            Set(value As ClsVWHits)
                _FeatHits = value
                OnPropertyChanged("FeatHits")
            End Set
        End Property

        Protected _FeatHitsFlipped As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property FeatHitsFlipped() As ClsVWHits
            Get
                Return _FeatHitsFlipped
            End Get
            Set(value As ClsVWHits)
                _FeatHitsFlipped = value
                OnPropertyChanged("FeatHitsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' The constructor assigns these backing fields directly, so no PropertyChanged fires
        ''' during construction; only later assignments through the setter notify.
        ''' </summary>
        Protected _AlignHits As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property AlignHits() As ClsVWHits
            Get
                Return _AlignHits
            End Get
            Set(value As ClsVWHits)
                _AlignHits = value
                OnPropertyChanged("AlignHits")
            End Set
        End Property

        Protected _AlignHitsFlipped As ClsVWHits
        <CategoryAttribute(CategoryMessung)>
        Public Property AlignHitsFlipped() As ClsVWHits
            Get
                Return _AlignHitsFlipped
            End Get
            Set(value As ClsVWHits)
                _AlignHitsFlipped = value
                OnPropertyChanged("AlignHitsFlipped")
            End Set
        End Property
        Protected _AlignHitsNullEins As ClsVWSurfaceHits
        Public Property AlignHitsNullEins() As ClsVWSurfaceHits
            Get
                Return _AlignHitsNullEins
            End Get
            Set(value As ClsVWSurfaceHits)
                _AlignHitsNullEins = value
                OnPropertyChanged("AlignHitsNullEins")
            End Set
        End Property
        Protected _AlignHitsNullEinsFlipped As ClsVWSurfaceHits
        Public Property AlignHitsNullEinsFlipped() As ClsVWSurfaceHits
            Get
                Return _AlignHitsNullEinsFlipped
            End Get
            Set(value As ClsVWSurfaceHits)
                _AlignHitsNullEinsFlipped = value
                OnPropertyChanged("AlignHitsNullEinsFlipped")
            End Set
        End Property

        ''' <summary>
        ''' Unlike VapHit, this returns a hit only when the chosen list holds exactly one entry;
        ''' zero or several entries give Nothing. In the non-flipped branch, reading it also writes
        ''' MP.Moves.MoveToApproachVapFlipDependent into that hit's MoveToApproachHit.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetVAPFlipDependent() As ClsVWHit
            Get
                Dim VAP As ClsVWHit = Nothing
                If CSVFeature.IsMarkedForFlipVector Then
                    If VapHitsFlipped IsNot Nothing AndAlso VapHitsFlipped.Count = 1 Then
                        VAP = VapHitsFlipped.Item(0)
                    End If
                Else
                    If VapHits IsNot Nothing AndAlso VapHits.Count = 1 Then
                        VAP = VapHits.Item(0)
                    End If
                    ' Skips the assignment when MP or its Moves is Nothing, for example with
                    ' ENUM_VWMP UNKNOWN; the hit is then returned unchanged.
                    If VAP IsNot Nothing AndAlso MP IsNot Nothing AndAlso MP.Moves IsNot Nothing Then
                        VAP.MoveToApproachHit = MP.Moves.MoveToApproachVapFlipDependent
                    End If
                End If
                Return VAP
            End Get
        End Property

        ''' <summary>
        ''' Each Get...FlipDependent selector returns the Flipped member when IsMarkedForFlipVector
        ''' is True and the normal one otherwise. The stored object itself is returned, so changes
        ''' made through it affect this instance.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetLageBestHitsFlipDependent() As ClsVWHits
            Get
                Dim LagebestHits As ClsVWHits = Nothing
                If CSVFeature.IsMarkedForFlipVector Then
                    LagebestHits = LagebestHitsFlipped
                Else
                    LagebestHits = _LagebestHits
                End If
                Return LagebestHits
            End Get
        End Property

        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetAlignHitsFlipDependent() As ClsVWHits
            Get
                Dim AlignHits As ClsVWHits = Nothing
                If CSVFeature.IsMarkedForFlipVector Then
                    AlignHits = AlignHitsFlipped
                Else
                    AlignHits = _AlignHits
                End If
                Return AlignHits
            End Get
        End Property

        ''' <summary>
        ''' Checks TELRILINEdgePoints before touching CSVFeature, so with no edge points it returns
        ''' Nothing even when CSVFeature is unset.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetVWEdgePointsFlipDependent() As ClsVWEdgePoints
            Get
                Dim VWEdgePoints As ClsVWEdgePoints = Nothing
                If TELRILINEdgePoints Is Nothing Then
                    VWEdgePoints = Nothing
                Else
                    If CSVFeature.IsMarkedForFlipVector Then
                        VWEdgePoints = (TELRILINEdgePoints.TELRILINEdgePointsFlipped)
                    Else
                        VWEdgePoints = TELRILINEdgePoints.TELRILINEdgePoints
                    End If
                End If
                Return VWEdgePoints
            End Get
        End Property

        ''' <summary>
        ''' Same guard as GetVWEdgePointsFlipDependent, but picks the two Align variants.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetVWEdgePointsAlignFlipDependent() As ClsVWEdgePoints
            Get
                Dim VWEdgePoints As ClsVWEdgePoints = Nothing
                If TELRILINEdgePoints Is Nothing Then
                    VWEdgePoints = Nothing
                Else
                    If CSVFeature.IsMarkedForFlipVector Then
                        VWEdgePoints = TELRILINEdgePoints.TELRILINEdgePointsAlignFlipped
                    Else
                        VWEdgePoints = TELRILINEdgePoints.TELRILINEdgePointsAlign
                    End If
                End If
                Return VWEdgePoints
            End Get
        End Property

        ''' <summary>
        ''' Reads the flipped property but the non-flipped backing field; both hold whatever was
        ''' last assigned, because the setters only store and notify.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetSurfHitsFlipDependent() As ClsVWHits
            Get
                Dim SurfHits As ClsVWHits = Nothing
                If CSVFeature.IsMarkedForFlipVector Then
                    SurfHits = SurfHitsFlipped
                Else
                    SurfHits = _SurfHits
                End If
                Return SurfHits
            End Get
        End Property

        ''' <summary>
        ''' The length of the vector from the CAD feature center to the point of the prehit plane
        ''' for the current orientation. For example, a center at (0,0,0) and a plane point at
        ''' (0,0,3.5) give 3.5. The flipped plane was derived from a base DThick away from the
        ''' center, so the two results can differ by that thickness.
        ''' </summary>
        Public ReadOnly Property GetPrehitDistanceFlipDependent As Double
            Get
                Dim Result As Double
                If CSVFeature.IsMarkedForFlipVector Then
                    Result = (Me.SurfPlaneInPrehitDistanceFlipped.Point - CSVFeature.MathAttibutesMTA.FeatureCenterCAD).Lenght
                Else
                    Result = (Me.SurfPlaneInPrehitDistance.Point - CSVFeature.MathAttibutesMTA.FeatureCenterCAD).Lenght
                End If
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' Same selection pattern; the non-flipped case returns the FeatHits container built on
        ''' SurfPlaneAtMeasureDepth.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetFeatfHitsFlipDependent() As ClsVWHits
            Get
                Dim FeatHits As ClsVWHits = Nothing
                If CSVFeature.IsMarkedForFlipVector Then
                    FeatHits = FeatHitsFlipped
                Else
                    FeatHits = _FeatHits
                End If
                Return FeatHits
            End Get
        End Property


        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetFeatureHitsAtMeasureDepthFlipDependent() As ClsVWHits
            Get
                Dim FeatureHitsAtMeasureDepth As ClsVWHits = Nothing
                If CSVFeature.IsMarkedForFlipVector Then
                    FeatureHitsAtMeasureDepth = FeatureHitsAtMeasureDepthFlipped
                Else
                    FeatureHitsAtMeasureDepth = _FeatureHitsAtMeasureDepth
                End If
                Return FeatureHitsAtMeasureDepth
            End Get
        End Property

        Protected _MoveBetweenSurfaceAndFeatureHit As New Point
        Public Property MoveBetweenSurfaceAndFeatureHit() As Point
            Get
                Return _MoveBetweenSurfaceAndFeatureHit
            End Get
            Set(value As Point)
                _MoveBetweenSurfaceAndFeatureHit = value
            End Set
        End Property

        Protected _MoveToApproachVAP As Point

        Public Property MoveToApproachVAP() As Point
            Get
                Return _MoveToApproachVAP
            End Get
            Set(value As Point)
                _MoveToApproachVAP = value
            End Set
        End Property
        ''' <summary>
        ''' Builds a line through the first VAP hit along FeatureVektorCAD and returns its
        ''' intersection with the prehit plane of the current orientation. It returns Nothing when
        ''' the chosen list is Nothing or empty, and it accepts lists of several hits, unlike
        ''' GetVAPFlipDependent.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public ReadOnly Property GetMoveToApproachVapFlipDependent() As Point
            Get
                Dim l As Line
                Dim PointVapAnlauf As Point
                Dim Vap As ClsVWHit
                If CSVFeature.IsMarkedForFlipVector Then
                    If VapHitsFlipped Is Nothing OrElse VapHitsFlipped.Count = 0 Then
                        Return Nothing
                    Else
                        ' A local holds the flipped VAP, so VapHits keeps its own first hit.
                        Vap = VapHitsFlipped.Item(0)
                    End If
                    ' The sign of a line's direction does not change where it meets a plane, so
                    ' reusing the unflipped FeatureVektorCAD is enough; only the target plane
                    ' distinguishes the branches.
                    l = New Line(Vap.Point, CSVFeature.MathAttibutesMTA.FeatureVektorCAD)
                    PointVapAnlauf = l.Intersect(SurfPlaneInPrehitDistanceFlipped)
                Else
                    If VapHits Is Nothing OrElse VapHits.Count = 0 Then
                        Return Nothing
                    Else
                        Vap = VapHits.Item(0)
                    End If
                    l = New Line(Vap.Point, CSVFeature.MathAttibutesMTA.FeatureVektorCAD)
                    PointVapAnlauf = l.Intersect(SurfPlaneInPrehitDistance)
                End If
                Return PointVapAnlauf

            End Get
        End Property

        ''' <summary>
        ''' Copies the IDs into a new list, so callers can change the result without altering
        ''' ProjectedPointsOnPlaneID; it throws if that list was set to Nothing.
        ''' </summary>
        Public Function GetProjectedFeatureHits() As List(Of String)
            Dim Result As New List(Of String)
            For Each item As String In ProjectedPointsOnPlaneID
                Result.Add(item)
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Liste der die attachted Points die auf der aktuellen Ebene des TELRILIN Flächen-Punktes liegen
        ''' </summary>
        Protected _ProjectedPointsOnPlaneID As New List(Of String)
        ''' <summary>
        ''' The getter hands out the stored list itself, so callers who need an independent copy use
        ''' GetProjectedFeatureHits.
        ''' </summary>
        Public Property ProjectedPointsOnPlaneID() As List(Of String)
            Get
                Return _ProjectedPointsOnPlaneID
            End Get
            Set(value As List(Of String))
                _ProjectedPointsOnPlaneID = value
            End Set
        End Property
        ''' <summary>
        ''' For the listed types, the flipped case returns the points of IstEbene1HitsFlipped rather
        ''' than SurfHitsFlipped. The non-flipped case reverses a copy, so the stored SurfHits keep
        ''' their order. For all other types the SurfHits order is used as stored. A Nothing SurfHits
        ''' throws.
        ''' </summary>
        <CategoryAttribute(CategoryMessungFlipDependent)>
        Public Function GetPointsForHitsOnSurfaceFlipDependent() As List(Of Point)
            ' Has no Try block, so a Nothing CSVFeature or a hit without VP throws to the caller,
            ' unlike GetIstebene1HitsFlipDependent.
            Dim Result As New List(Of Point)
            ' ClsVWHits converts to List(Of ClsVWHit) here, and the same variable can later hold
            ' IstEbene1HitsFlipped, a ClsVWSurfaceHits.
            Dim VWHits As List(Of ClsVWHit) = SurfHits
            Select Case CSVFeature.EnumVWMP

                ' Only these six types are handled specially; GetIstebene1HitsFlipDependent also
                ' covers GA, GB, HA, HB and IG.
                Case ENUM_VWMP.CA, ENUM_VWMP.CB, ENUM_VWMP.DG, ENUM_VWMP.DH, ENUM_VWMP.EG, ENUM_VWMP.EH
                    If CSVFeature.IsMarkedForFlipVector Then
                        VWHits = IstEbene1HitsFlipped
                    Else
                        ' Example: stored hits A, B, C yield the points of C, B, A.
                        VWHits = New List(Of ClsVWHit)(VWHits)
                        VWHits.Reverse()
                    End If
            End Select
            For Each VWHit As ClsVWHit In VWHits
                ' Takes the Point of each hit's VP, so every hit must carry a VP.
                Result.Add(VWHit.VP.Point)
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Only the listed types are handled. Any other type shows a warning and returns the
        ''' non-flipped IstEbene1Hits in their stored order. In the non-flipped case a reversed copy
        ''' is returned, and the stored hits keep their order.
        ''' </summary>
        Public Function GetIstebene1HitsFlipDependent() As ClsVWSurfaceHits
            ' The caption built here is used only if the Select below fails.
            Dim methodName = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWHits", "GetIstebene1HitsFlipDependent")
            Dim IstEbene1Hits As ClsVWSurfaceHits
            IstEbene1Hits = Me.IstEbene1Hits
            Try
                ' Any exception, including one from a Nothing CSVFeature, is caught below. The
                ' method then returns whatever IstEbene1Hits held at that moment, which is the
                ' stored non-flipped container.
                Select Case CSVFeature.EnumVWMP
                    Case ENUM_VWMP.CA, ENUM_VWMP.CB, ENUM_VWMP.DG, ENUM_VWMP.DH, ENUM_VWMP.EG, ENUM_VWMP.EH, ENUM_VWMP.GA, ENUM_VWMP.GB, ENUM_VWMP.HA, ENUM_VWMP.HB, ENUM_VWMP.IG
                        If CSVFeature.IsMarkedForFlipVector Then
                            IstEbene1Hits = IstEbene1HitsFlipped
                        Else
                            ' Example: stored order P1, P2, P3 comes back as P3, P2, P1 in a new
                            ' ClsVWSurfaceHits built from the stored one.
                            IstEbene1Hits = New ClsVWSurfaceHits(IstEbene1Hits)
                            IstEbene1Hits.Reverse()
                        End If
                    Case Else
                        ' Thrown only to reach the Catch, which turns it into a warning box while
                        ' the method still returns a value.
                        Throw New Exception("Not yet supported - " & CSVFeature.EnumVWMP.ToString())
                End Select
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return IstEbene1Hits
        End Function

        ''' <summary>
        ''' No flip selection: the points come from PlaneOnTopHits in stored order, and a Nothing
        ''' PlaneOnTopHits throws.
        ''' </summary>
        Public Function GetPointsForPlaneOnTop() As List(Of Point)
            Dim Result As New List(Of Point)
            For Each VWHit As ClsVWHit In PlaneOnTopHits
                Result.Add(VWHit.VP.Point)
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Always reads the non-flipped FeatHits, whatever IsMarkedForFlipVector says, and collects
        ''' each hit's VP into a new ClsVectorPoints.
        ''' </summary>
        Public Function GetHitsOnFeature() As ClsVectorPoints
            Dim Result As New ClsVectorPoints
            For Each VWHit As ClsVWHit In FeatHits
                Result.Add(VWHit.VP)
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Leaves CSVFeature, MP and all hit containers Nothing, with only the field initializers
        ''' applied, so the FlipDependent members cannot be used until CSVFeature is assigned.
        ''' </summary>
        Public Sub New()
            InitFields()
        End Sub
        ''' <summary>
        ''' Derives everything in a fixed order: feature link, PCDLRN command, probe data, CAD
        ''' attributes, planes, hit containers, and MP. Each step reads values set by the earlier
        ''' ones, so reordering can leave planes or containers built from unset data.
        ''' </summary>
        Public Sub New(ByVal _CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)
            Const NameOfMethod As String = "Sub New()"
            Dim MethodeloggingName As String = String.Format("{0} - {1}", ConstClassName, NameOfMethod)
            Try
                InitFields()
                ' Assigned first because every later step reads it; the next two lines link the
                ' feature's Hitpattern back to this instance and give the feature a new writer
                ' object.
                Me.CSVFeature = _CSVFeature
                Me.CSVFeature.Hitpattern.VWLochMessung = Me
                Me.CSVFeature.Schreibe = New Common.ProcessINSFile.ProcessINSFile.ClsSchreibeNachPCD(Me.CSVFeature)
                Dim Cmd As PCDLRN.Command
                Dim FeaturePoint As Point
                Dim FeatureEbeneVektor As Vektor3
                Dim PlaneOnTopVektor As Vektor3
                Dim FeatureVektor As Vektor3
                Dim ObserverVektor As Vektor3
                Dim tiefe As Double
                Dim measureDepth As Double
                Dim Entdurchzugstiefe As Double
                Dim DTHick As Double
                ' Cmds is looked up only when missing, from the "AppPcd" application resource and
                ' its active part program. A missing application or program throws into the Catch,
                ' so nothing after this point is set.
                If Me.CSVFeature.Cmds Is Nothing Then
                    Dim pcdApp As PCDLRN.Application = TryCast(System.Windows.Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
                    If pcdApp Is Nothing Then Throw New Exception("AppPCD Is Nothing")
                    Dim PP As PCDLRN.PartProgram = pcdApp.ActivePartProgram
                    If PP Is Nothing Then Throw New Exception("PP Is Nothing")
                    Me.CSVFeature.Cmds = PP.Commands
                End If
                ' The current command supplies both the probe radius and the prehit value; both
                ' must be known before the prehit planes below.
                Cmd = Me.CSVFeature.Cmds.CurrentCommand
                TheoProbeRad = GetCurrentTheoProbeRad(Cmd)
                Prehit = GetCurrentPrehit(Cmd)
                ' The attributes are rebuilt before any CAD value is read, so the point and
                ' vectors below come from this new instance.
                Me.CSVFeature.MathAttibutesMTA = New ClsMathAttributes(Me.CSVFeature)
                FeaturePoint = Me.CSVFeature.MathAttibutesMTA.FeatureCenterCAD
                FeatureEbeneVektor = Me.CSVFeature.MathAttibutesMTA.PlaneVektorCAD
                FeatureVektor = Me.CSVFeature.MathAttibutesMTA.FeatureVektorCAD
                PlaneOnTopVektor = Me.CSVFeature.MathAttibutesMTA.PlaneVektorCAD
                ' MeasureDepth and LochSuchlauftiefe are applied with a minus sign and Prehit plus
                ' radius with a plus sign, so for positive values the depth planes lie on the
                ' opposite side of SurfPlane from the prehit plane.
                measureDepth = Me.CSVFeature.MeasureDepth()
                Entdurchzugstiefe = Me.CSVFeature.LochSuchlauftiefe
                tiefe = 0

                DTHick = Me.CSVFeature.DThick
                ' SurfPlane and every plane derived from it use this projected vector as their
                ' normal, while FeaturePlane uses FeatureVektor directly.
                PlaneOnTopVektor = FeatureVektor.ProjectedToVector(FeatureEbeneVektor)
                FeaturePlane = New Plane(FeaturePoint, FeatureVektor, String.Format("{0}", "FeaturePlane"))
                FeaturePlaneFlipped = New Plane(FeaturePoint, -FeatureVektor, "")

                SurfPlane = New Plane(FeaturePoint, PlaneOnTopVektor, "")
                ' Example: a center at (0,0,0), PlaneOnTopVektor (0,0,1) and DThick 1.5 give a
                ' flipped plane through (0,0,-1.5) with normal (0,0,-1).
                SurfPlaneFlipped = New Plane(FeaturePoint - PlaneOnTopVektor * CSVFeature.DThick, -PlaneOnTopVektor, "")
                ' Example: a MeasureDepth of 3 shifts SurfPlane by -3; the flipped plane is
                ' shifted by the same amount from its own base.
                SurfPlaneAtMeasureDepth = SurfPlane.OffsetVerschiebung(-measureDepth)

                SurfPlaneAtMeasureDepthFlipped = SurfPlaneFlipped.OffsetVerschiebung(-measureDepth)
                Select Case CSVFeature.EnumVWMP
                    Case ENUM_VWMP.CK, ENUM_VWMP.II,
                         ENUM_VWMP.DK,
                         ENUM_VWMP.HK,
                         ENUM_VWMP.EK,
                         ENUM_VWMP.GK,
                         ENUM_VWMP.IK
                        ' For these types the flipped measure-depth plane takes the non-flipped
                        ' plane's point but keeps its reversed normal, so both measure-depth
                        ' planes pass through one point.
                        SurfPlaneAtMeasureDepthFlipped.Point = SurfPlaneAtMeasureDepth.Point
                    Case Else

                End Select
                ' Uses LochSuchlauftiefe as its depth, giving the planes on which the LagebestHits
                ' containers are built.
                SurfPlaneAtMeasureDepthLageErkennung = SurfPlane.OffsetVerschiebung(-Entdurchzugstiefe)

                SurfPlaneAtMeasureDepthLageErkennungFlipped = SurfPlaneFlipped.OffsetVerschiebung(-Entdurchzugstiefe)
                ' Example: Prehit 2 and TheoProbeRad 1.5 shift by 3.5; with a laser probe the
                ' radius is 0 and the shift equals Prehit.
                SurfPlaneInPrehitDistance = SurfPlane.OffsetVerschiebung(Prehit + TheoProbeRad)

                SurfPlaneInPrehitDistanceFlipped = SurfPlaneFlipped.OffsetVerschiebung(Prehit + TheoProbeRad)
                ' Backing fields are assigned directly, so no PropertyChanged fires while
                ' constructing. Each container receives the plane it belongs to, which is why all
                ' planes are computed before this point.
                _AlignHits = New ClsVWHits(Me.CSVFeature, SurfPlaneAtMeasureDepth, "AlignHits")

                _AlignHitsFlipped = New ClsVWHits(Me.CSVFeature, SurfPlaneAtMeasureDepthFlipped, "AlignHitsFlipped")

                _AlignHitsNullEins = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlane, "AlignHitsNullEins")

                _AlignHitsNullEinsFlipped = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlaneFlipped, "AlignHitsNullEinsFlipped")

                _AlignSurfHits = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlane, "AlignSurfHits")
                _AlignSurfHitsFlipped = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlaneFlipped, "AlignSurfHitsFlipped")

                _LagebestHits = New ClsVWHits(Me.CSVFeature, SurfPlaneAtMeasureDepthLageErkennung, "LagebestHits")
                _LagebestHitsFlipped = New ClsVWHits(Me.CSVFeature, SurfPlaneAtMeasureDepthLageErkennungFlipped, "LagebestHitsFlipped")

                _LagebestHitsNullEins = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlane, "LagebestHitsNullEins")
                _LagebestHitsNullEinsFlipped = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlaneFlipped, "LagebestHitsNullEinsFlipped")

                _SurfHits = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlane, "SurfHits")
                _IstEbene1Hits = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlane, "IstEbene1Hits")
                _IstEbene1HitsFlipped = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlaneFlipped, "IstEbene1HitsFlipped")

                _SurfHitsNullEins = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlane, "SurfHitsNullEins")

                _SurfHitsNullEinsFlipped = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlaneFlipped, "SurfHitsNullEinsFlipped")

                _FeatHitsNullEins = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlane, "FeatHitsNullEins")

                _FeatHitsNullEinsFlipped = New ClsVWSurfaceHits(Me.CSVFeature, SurfPlaneFlipped, "FeatHitsNullEinsFlipped")

                _FeatHits = New ClsVWHits(Me.CSVFeature, SurfPlaneAtMeasureDepth, "FeatHits")

                _FeatureHitsAtMeasureDepth = New ClsVWHits(Me.CSVFeature, SurfPlaneAtMeasureDepth, "FeatureHitsAtMeasureDepth")
                _FeatureHitsAtMeasureDepthFlipped = New ClsVWHits(Me.CSVFeature, SurfPlaneAtMeasureDepthFlipped, "FeatureHitsAtMeasureDepthFlipped")

                _PlaneOnTopHits = New ClsVWHits(Me.CSVFeature, SurfPlane, "PlaneOnTopHits")

                _VapHits = New ClsVWHits(Me.CSVFeature, SurfPlane, "VapHits")

                _VapHitsFlipped = New ClsVWHits(Me.CSVFeature, SurfPlaneFlipped, "VapHitsFlipped")

                ' Created empty; LCVLochMessung is created on the next line to observe exactly
                ' this instance.
                Me.VWHitsObservableCollection = New System.Collections.ObjectModel.ObservableCollection(Of Common.ProcessINSFile.VWLochmessung.ClsVWHits)
                LCVLochMessung = New ListCollectionView(VWHitsObservableCollection)
                ' MP is created last because its constructor receives Me, and it then gets an
                ' instance whose planes and containers are already in place. Several enum values
                ' share one class, for example CD with CK, DI with DK, and EG with EH.
                Select Case CSVFeature.EnumVWMP
                    Case ENUM_VWMP.CA
                        MP = New ClsCA(_CSVFeature, Me)
                    Case ENUM_VWMP.CB
                        MP = New ClsCB(_CSVFeature, Me)
                    Case ENUM_VWMP.CD, ENUM_VWMP.CK
                        MP = New ClsCK(_CSVFeature, Me)
                    Case ENUM_VWMP.DG
                        MP = New ClsDG(_CSVFeature, Me)
                    Case ENUM_VWMP.DH
                        MP = New ClsDH(_CSVFeature, Me)
                    Case ENUM_VWMP.DI, ENUM_VWMP.DK
                        MP = New ClsDK(_CSVFeature, Me)
                    Case ENUM_VWMP.EG, ENUM_VWMP.EH
                        MP = New Cls_EG_EH(_CSVFeature, Me)
                    Case ENUM_VWMP.EI, ENUM_VWMP.EK
                        MP = New ClsEK(_CSVFeature, Me)
                    Case ENUM_VWMP.GA
                        MP = New ClsGA(_CSVFeature, Me)
                    Case ENUM_VWMP.GB
                        MP = New ClsGB(_CSVFeature, Me)
                    Case ENUM_VWMP.GD, ENUM_VWMP.GK
                        MP = New ClsGK(_CSVFeature, Me)
                    Case ENUM_VWMP.HA
                        MP = New ClsHA(_CSVFeature, Me)
                    Case ENUM_VWMP.HB
                        MP = New ClsHB(_CSVFeature, Me)
                    Case ENUM_VWMP.HD, ENUM_VWMP.HK
                        MP = New ClsHK(_CSVFeature, Me)
                    Case ENUM_VWMP.IK
                        MP = New ClsIK(_CSVFeature, Me)
                    Case ENUM_VWMP.II
                        MP = New ClsII(_CSVFeature, Me)
                    Case ENUM_VWMP.IG, ENUM_VWMP.IH
                        MP = New ClsIG(_CSVFeature, Me)
                    ' UNKNOWN, like any value without a Case, leaves MP Nothing without a warning.
                    Case ENUM_VWMP.UNKNOWN
                End Select
            Catch ex As Exception
                ' Any failure shows a warning and the constructor still returns normally. Fields
                ' after the failing step keep their initial values, which are Nothing or empty
                ' planes.
                System.Windows.MessageBox.Show(ex.Message, MethodeloggingName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Reads the probe's TDIAM through SolveExpression and halves it. A laser probe gives 0, a
        ''' Nothing command gives 0 silently, and a failed read or a zero diameter shows a warning
        ''' and returns 0.
        ''' </summary>
        Public Function GetCurrentTheoProbeRad(Cmd As PCDLRN.Command) As Double
            Dim Result As Double = 0
            Const NameOfMethod As String = "GetCurrentTheoProbeRad"
            Dim MethodeloggingName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOfMethod)
            Try
                ' For an active laser probe TDIAM is not read at all, and the radius counts as 0.
                If ProcessINSFile.VerifyIf.IsLaserProbeActive(Cmd) Then
                    Result = 0
                    Exit Function
                Else
                    If Cmd IsNot Nothing Then
                        ' Example: a TDIAM of 3.0 gives a radius of 1.5.
                        Result = Cmd.SolveExpression("PROBEDATA(""TDIAM"")").DoubleValue / 2.0
                        ' A zero diameter is treated as an error, so the warning box shows up;
                        ' Result is still 0 and is returned.
                        If Result = 0 Then
                            Throw New Exception("GetCurrentTheoProbeRad = 0")
                        End If
                    End If
                End If
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeloggingName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Evaluates the Prehit setting through SolveExpression. A Nothing command returns 0
        ''' silently; a failed evaluation shows a warning and returns 0.
        ''' </summary>
        Public Function GetCurrentPrehit(Cmd As PCDLRN.Command) As Double
            Dim Result As Double
            Const NameOfMethod As String = "GetCurrentPrehit"
            Dim MethodeloggingName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOfMethod)
            Result = 0
            Try
                If Cmd IsNot Nothing Then
                    Result = Cmd.SolveExpression("GetSetting(""Prehit"")").DoubleValue
                End If
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeloggingName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Positions the parent's insertion point right after Cmd and lets the hit container write
        ''' its hits. It returns the container's result, or Nothing when Cmd is Nothing or writing
        ''' fails.
        ''' </summary>
        Public Function SchreibeAlleHits(Cmd As PCDLRN.Command, ByVal VWHits As ClsVWHits) As PCDLRN.Command
            Dim Result As PCDLRN.Command
            Const NameOfMethod As String = "SchreibeAlleHits"
            Dim MethodeloggingName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOfMethod)
            Result = Nothing
            Try
                If Cmd Is Nothing Then
                    Result = Nothing
                    Exit Function
                End If
                Dim CmdUID As New ClsUID(Cmd)
                ' Must come before the write, so the commands written by VWHits.SchreibeAlleHits
                ' land directly after Cmd in the part program.
                Cmd.Parent.InsertionPointAfter(Cmd)
                Result = VWHits.SchreibeAlleHits(Cmd)
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, MethodeloggingName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' With no handler attached, RaiseEvent does nothing, so notifications during construction
        ''' have no effect on listeners added later.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The name is passed unchecked, so it must match the property name exactly, or WPF
        ''' bindings ignore the notification; derived classes can override it.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Private Sub InitFields()
            Const NameOfMethod As String = "InitFields"
            Dim MethodeloggingName As String = String.Format("{0} - {1}", ConstClassName, NameOfMethod)
        End Sub

    End Class
End Namespace
