' Builds the nominal boundary points, CAD-pierced hits and part-program commands for the measuring
' points of one hole feature, and stores most results on the shared ClsVWLochMessung object rather
' than on itself. The constructor copies the feature's center, normal, orientation vector, PCD
' level axis and alignment matrix. The layout functions place boundary points by rotating the
' orientation vector about the level axis and stepping out by D, DAussen, W or L. The
' GetHitsFromCAD functions then turn the boundary point lists on VWLochmessung into hits in the
' fixed order VAP, surface, feature, align, Lagebest, each through a CAD section cut and a line
' pierce, and create the measurement objects. Most methods catch their own exceptions, show a
' warning or write a trace line, and return an empty or False result instead of throwing.
Imports System.Globalization
Imports System.Linq

Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports System.Diagnostics
Imports PCDLRN
Imports System.Windows.Threading

Namespace VWLochmessung
    ''' <summary>
    ''' Abstract base for one measuring point set of a hole feature; derived classes supply
    ''' BerechneMesspunkte and BerechneMoves. Several methods only work after VWLochmessung already
    ''' holds the boundary point lists, planes and hit collections they read, and they write their
    ''' results back into that object.
    ''' </summary>
    Public MustInherit Class ClsMP
        Implements ICloneable

        ''' <summary>
        ''' Prefix for warning titles and trace lines; several methods build their title from other
        ''' literals such as ClsVWEdgePoints or ClsIG instead, so search for those too when tracing
        ''' a message.
        ''' </summary>
        Private Const ConstClassName As String = "ClsMP"

        ''' <summary>
        ''' When True, the measuring points also write their debug elements into the routine.
        ''' </summary>
        Protected Shared Property DEBUG As Boolean

        ''' <summary>
        ''' This is set to TRUE at the end of the LayoutMesspunkte()-Function called by ProcessINSFile.CalculateParameters()
        ''' </summary>
        Private _IsDoneLayoutMesspunkte As Boolean = False
        ''' <summary>
        ''' None of the methods in this class set the three IsDone flags; their values only reflect
        ''' what callers recorded.
        ''' </summary>
        Public Property IsDoneLayoutMesspunkte As Boolean
            Get
                Return _IsDoneLayoutMesspunkte
            End Get
            Set(value As Boolean)
                _IsDoneLayoutMesspunkte = value
            End Set
        End Property

        ''' <summary>
        ''' This is set to TRUE as soon at die function GetHitsFromCad() does not crash.
        ''' </summary>
        Private _IsDoneGetHitsFromCAD As Boolean = False
        Public Property IsDoneGetHitsFromCAD As Boolean
            Get
                Return _IsDoneGetHitsFromCAD
            End Get
            Set(value As Boolean)
                _IsDoneGetHitsFromCAD = value
            End Set
        End Property

        ''' <summary>
        ''' This is set to TRUE as soon as BerechneMesspunkte() function retuns TRUE
        ''' </summary>
        Private _IsDoneBerechneMesspunkte As Boolean = False
        Public Property IsDoneBerechneMesspunkte As Boolean
            Get
                Return _IsDoneBerechneMesspunkte
            End Get
            Set(value As Boolean)
                _IsDoneBerechneMesspunkte = value
            End Set
        End Property

        ' UI-Refresh während langer Arbeitsschritte
        Private Shared _UIRefreshCallback As System.Action
        ''' <summary>
        ''' Shared across every instance and derived class, so one assignment changes what every
        ''' PumpUI call in the process invokes.
        ''' </summary>
        Public Shared Property UIRefreshCallback As System.Action
            Get
                Return _UIRefreshCallback
            End Get
            Set(value As System.Action)
                _UIRefreshCallback = value
            End Set
        End Property

        ''' <summary>
        ''' Invokes the refresh callback between long CAD steps. The callback is read once into a
        ''' local so that a reset to Nothing between the check and the call cannot cause a null
        ''' call. Any exception from it is swallowed, so a failing refresh never stops hit
        ''' computation; with no callback set nothing happens.
        ''' </summary>
        Protected Shared Sub PumpUI()
            ' planmäßigen Repaint anstoßen (veto-freier Fallback)
            Dim cb = UIRefreshCallback
            If cb IsNot Nothing Then
                Try
                    cb.Invoke()
                Catch
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Copies the command, the alignment matrix and the CAD geometry of the feature into the
        ''' properties that the layout and pierce methods read later. SchreibeVonMPNachPCD is
        ''' created last and receives Me, so it is built after these properties are filled. An
        ''' exception shows a warning and leaves the remaining properties at their defaults, so a
        ''' partly initialised object is returned rather than an error.
        ''' </summary>
        Sub New(_CSVFeature As ProcessINSFile.ClsCSVFeature, ByRef _VWLochmessung As ClsVWLochMessung)
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Sub New()")
            Try
                CSVFeature = _CSVFeature
                VWLochmessung = _VWLochmessung
                Me.ID = _CSVFeature.CSVFeatureName
                ' Cmd keeps the command that was current at construction; the writing and pierce
                ' methods read CSVFeature.Cmds.CurrentCommand again, which may differ by then.
                Me.Cmd = CSVFeature.Cmds.CurrentCommand
                KS = CSVFeature.AlignmentMatrix.NominalFeatureKSWrapped

                FeatureCenter = CSVFeature.MathAttibutesMTA.FeatureCenterCAD
                ' The level axis comes from the CAD feature vector; Get_RotatedVectorInCADRefernce
                ' maps it to the plane in which every layout angle is applied.
                FeaturePCDLevelAxis = Math.SOLLETIX.Structures.Vektor3.GetPCDLevelAxisForVW(CSVFeature.MathAttibutesMTA.FeatureVektorCAD, False)
                FeatureNormalVector = CSVFeature.MathAttibutesMTA.FeatureVektorCAD
                'CSVFeature.MathAttibutesMTA.FeatureOrientVektorCAD ist bei normalen Bohrungen durch den TauchVektor definiert. Im schlimmsten Fall ist die OrientVektorCAD damit nicht senkrecht zu FeatureNormalVectorCAD.
                FeatureOrientVector = CSVFeature.MathAttibutesMTA.FeatureOrientVektorCAD

                SchreibeVonMPNachPCD = New ClsSchreibeHitPatternForMP(Me)

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try


        End Sub


        Public MustOverride Function BerechneMesspunkte() As Boolean
        Public MustOverride Function BerechneMoves() As Boolean
        Public Property VWEdgePoints As ClsVWEdgePoints
        ''' <summary>
        ''' These three lists start empty so derived code can add to them without a null check; no
        ''' method in this class reads or writes them.
        ''' </summary>
        Public Property RLKFeatureHitsAufKurzerSeiteList As List(Of String) = New List(Of String)

        Public Property RLKFeatureHitsFürBerechnung As List(Of String) = New List(Of String)

        Public Property RLKSymmetriePunktList As List(Of String) = New List(Of String)

        Public Property VWLochmessung As ClsVWLochMessung
        Public Property Moves As ClsFeatureMoves
        Public Property SchreibeVonMPNachPCD As ClsSchreibeHitPatternForMP


        Public Property FeaturePCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE
        ''' <summary>
        ''' FeatureOrientVector is the zero-angle direction of every layout below; each boundary
        ''' point lies along a rotation of it.
        ''' </summary>
        Public Property FeatureOrientVector As Math.SOLLETIX.Vektor3
        Public Property FeatureNormalVector As Math.SOLLETIX.Vektor3
        Public Property FeatureCenter As Math.SOLLETIX.Point

        Public Property CSVFeature As ProcessINSFile.ClsCSVFeature
        Public Property ID As String
        ''' <summary>
        ''' KS is the matrix that every layout rotation uses; Get_RotatedVectorInCADRefernce rotates
        ''' it in place and rotates it back afterwards.
        ''' </summary>
        Public Property KS As ClsDmisMatrixWrapper

        ''' <summary>
        ''' D, DAussen, W and L start as NaN, so a layout method called before the derived class
        ''' sets them yields NaN coordinates instead of failing.
        ''' </summary>
        Public Property D As Double = Double.NaN
        ''' <summary>
        ''' Alias of D; the hexagon layout reads it for its inner points.
        ''' </summary>
        Public ReadOnly Property DInnen As Double
            Get
                Return D
            End Get
        End Property
        Public Property DAussen As Double = Double.NaN
        Public Property W As Double = Double.NaN
        Public Property L As Double = Double.NaN

        Public Property Cmd As PCDLRN.Command
        ''' <summary>
        ''' MemberwiseClone is a shallow copy: the clone shares the lists, CSVFeature,
        ''' VWLochmessung, KS and Moves with the original, so a hit added through either object is
        ''' seen through both.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone

            Return Me.MemberwiseClone()

        End Function

        ''' <summary>
        ''' Set to True by the CAD pierce and section-cut methods on failure; nothing in this class
        ''' resets it, so once set it stays True for the life of the object.
        ''' </summary>
        Public Property HasErrorsDuringAccessCAD As Boolean = False

        Public Overrides Function ToString() As String

            ' Throws if CSVFeature is Nothing, for example after a constructor that failed early.
            Return String.Format("ID = {0} - {1}", ID, CSVFeature.MathAttibutesMTA.FeatureCenterCAD)
        End Function

        ''' <summary>
        ''' Rotates VectorToRotate by Angle about the feature's PCD level axis in the frame of
        ''' LocalKS; callers pass values such as 90, -180 or -270. The matrix is rotated, the vector
        ''' is transformed forward through it, the matrix is rotated back by the same angle, and the
        ''' result is transformed backward through the unrotated matrix, so the returned vector is
        ''' expressed in the CAD frame again and LocalKS ends where it started.
        ''' </summary>
        Public Function Get_RotatedVectorInCADRefernce(LocalKS As PCDLRN.DmisMatrix, VectorToRotate As Math.SOLLETIX.Vektor3, Angle As Double) As Math.SOLLETIX.Vektor3
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Get_RotatedVectorInCADRefernce")
            Dim curVector As New Math.SOLLETIX.Vektor3
            Try

                ' Axis value 1 maps to plane value 4 and axis 4 to plane 1; axes 0, 2, 3 and 5
                ' keep their number, and any other axis value leaves the plane at 0.
                Dim PLTYP_PCDLevel As PCDLRN.ENUM_PLANE_TYPE = 0
                Select Case FeaturePCDLevelAxis

                    Case CType(1, ENUM_AXIS_TYPE)
                        PLTYP_PCDLevel = CType(4, ENUM_PLANE_TYPE)

                    Case CType(4, ENUM_AXIS_TYPE)
                        PLTYP_PCDLevel = CType(1, ENUM_PLANE_TYPE)

                    Case CType(2, ENUM_AXIS_TYPE)
                        PLTYP_PCDLevel = CType(2, ENUM_PLANE_TYPE)

                    Case CType(5, ENUM_AXIS_TYPE)
                        PLTYP_PCDLevel = CType(5, ENUM_PLANE_TYPE)

                    Case CType(0, ENUM_AXIS_TYPE)
                        PLTYP_PCDLevel = CType(0, ENUM_PLANE_TYPE)

                    Case CType(3, ENUM_AXIS_TYPE)
                        PLTYP_PCDLevel = CType(3, ENUM_PLANE_TYPE)

                End Select

                ' LocalKS is changed in place. If the forward transform throws, the catch is
                ' reached before the back rotation and the caller's matrix stays rotated by Angle
                ' for every later layout call.
                LocalKS.RotateByAngle(Angle, PLTYP_PCDLevel)
                Dim tempVector As New Math.SOLLETIX.Vektor3


                tempVector = Transform_VectorForward_CADToPart(LocalKS, VectorToRotate)

                ' The backward transform has to run through the unrotated matrix; without this
                ' line KS would also stay rotated for the next call.
                LocalKS.RotateByAngle(-Angle, PLTYP_PCDLevel)

                curVector = Transform_VectorBackward_CADToPart(LocalKS, tempVector)


            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            ' On failure the warning is shown and the freshly constructed Vektor3 is returned, so
            ' callers cannot tell a failed rotation from a result.
            Return curVector

        End Function


        ''' <summary>
        ''' Passes the IJK of the vector through the matrix with the PPS vector transformation,
        ''' using a PCDLRN.PointData that carries only the IJK part. curVector is ByRef but only
        ''' read.
        ''' </summary>
        Public Function Transform_VectorForward_CADToPart(curCADToPartDMISMatrix As PCDLRN.DmisMatrix, ByRef curVector As Math.SOLLETIX.Vektor3) As Math.SOLLETIX.Vektor3

            Dim resultVector As New Math.SOLLETIX.Vektor3
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Transform_VectorForward_CADToPart")

            Try
                Dim curPoint As PCDLRN.PointData = New PCDLRN.PointData
                curPoint.IJK(curVector.I, curVector.J, curVector.K)

                curCADToPartDMISMatrix.TransformDataForward(curPoint, ENUM_TRANSFORMATION_TYPES.TRANSFORMATION_PPS_VECTOR, ENUM_PLANE_TYPE.DMISNONE)

                resultVector.IJK(curPoint.I, curPoint.J, curPoint.K)
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return resultVector

        End Function

        ''' <summary>
        ''' Inverse direction of Transform_VectorForward_CADToPart: TransformDataBack with the same
        ''' transformation type and plane option; on failure the new Vektor3 is returned after the
        ''' warning.
        ''' </summary>
        Public Function Transform_VectorBackward_CADToPart(curCADToPartDMISMatrix As PCDLRN.DmisMatrix, ByRef curVector As Math.SOLLETIX.Vektor3) As Math.SOLLETIX.Vektor3

            Dim resultVector As New Math.SOLLETIX.Vektor3
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Transform_VectorBackward_CADToPart")

            Try
                Dim curPoint As PCDLRN.PointData = New PCDLRN.PointData
                curPoint.IJK(curVector.I, curVector.J, curVector.K)

                curCADToPartDMISMatrix.TransformDataBack(curPoint, ENUM_TRANSFORMATION_TYPES.TRANSFORMATION_PPS_VECTOR, ENUM_PLANE_TYPE.DMISNONE)

                resultVector.IJK(curPoint.I, curPoint.J, curPoint.K)
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return resultVector
        End Function

        ''' <summary>
        ''' Works out the plunge height and safe distance from a set of boundary points. Two cutting
        ''' planes pass through the CAD center, one with the feature vector and one with its
        ''' reverse; hits placed 0.1 behind every boundary point on their offset planes are pierced
        ''' against the CAD. The pierced hit farthest from the center in the first set and the hit
        ''' at the same index in the reversed set are projected onto the nominal hole line, and the
        ''' longer of the two center offsets is stored as the plunge height.
        ''' </summary>
        Public Function IsPlungedHoleDefinedInDurchzugsrichtungFromBP(_BoundaryPoints As ClsVectorPoints) As Boolean
            Dim IsTauchen As Boolean = False
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsIG", "IsPlungedHoleDefinedInDurchzugsrichtungFromBP")
            Try

                Dim SchnittPlaneSmallerCircle As New Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, CSVFeature.MathAttibutesMTA.FeatureVektorCAD, "")
                Dim SchnittPlaneLargerCircle As New Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, -CSVFeature.MathAttibutesMTA.FeatureVektorCAD, "")

                ' The hits behind the boundary are intersected with these offset planes, not with
                ' the center planes.
                Dim PlanePierceD12SmallerCircle = SchnittPlaneSmallerCircle.OffsetVerschiebung(12)
                Dim PlanePierceD12LargerCircle = SchnittPlaneLargerCircle.OffsetVerschiebung(12)

                Dim PointsNullEinsD12 As New ClsVWSurfaceHits(CSVFeature, SchnittPlaneSmallerCircle, "HitsNullEinsInPierceDistance")
                Dim PointsNullEinsFlippedD12 As New ClsVWSurfaceHits(CSVFeature, SchnittPlaneLargerCircle, "HitsNullEinsFlippedInPierceDistance")
                ' Both sets start from the same boundary points in the same order, which is what
                ' lets the index found in the first set be reused for the second.
                GetHitsInDistanceBehindBoundary(_BoundaryPoints, PointsNullEinsD12, PlanePierceD12SmallerCircle, "HitsNullEinsInPierceDistance", 0.1)
                GetHitsInDistanceBehindBoundary(_BoundaryPoints, PointsNullEinsFlippedD12, PlanePierceD12LargerCircle, "HitsNullEinsFlippedInPierceDistance", 0.1)

                Dim PierceMP As New ClsVWHits(CSVFeature, SchnittPlaneSmallerCircle, "HitsNullEinsPierced")
                Dim PierceMPFlipped As New ClsVWHits(CSVFeature, SchnittPlaneLargerCircle, "HitsNullEinsFlippedPierced")
                ' This overload pierces without a plane; a miss makes CADIntersectLine warn and
                ' return Nothing, the ID assignment inside PierceHitsByLine then throws, and only
                ' the hits found before the miss come back.
                PierceMP = PierceHitsByLine(PointsNullEinsD12, "HitsNullEinsPierced")
                PierceMPFlipped = PierceHitsByLine(PointsNullEinsFlippedD12, "HitsNullEinsFlippedPierced")

                If False Then
                    PierceMP.SchreibeHitsAlsVektorpunkt(CSVFeature.Cmds.CurrentCommand)
                    PierceMPFlipped.SchreibeHitsAlsVektorpunkt(CSVFeature.Cmds.CurrentCommand)
                End If

                ' The index is taken from PierceMP and read from PierceMPFlipped too, so both
                ' lists must have the same length; a shorter flipped list ends in the catch with
                ' False.
                Dim IndexMaxDistanceToCenter As Integer = PierceMP.FindPointWithMaxDistanceToCenter()

                ' Subtracting the plane point from the projection leaves the vector from the
                ' center to the projected pierce point; its length is the height of that side.
                Dim ADiff As Point = PierceMP(IndexMaxDistanceToCenter).Point.ProjectToLine(CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD) - SchnittPlaneSmallerCircle.Point
                Dim ADiffFlipped As Point = PierceMPFlipped(IndexMaxDistanceToCenter).Point.ProjectToLine(CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD) - SchnittPlaneSmallerCircle.Point

                Dim HtSmallerCircle As Double = ADiff.Lenght
                Dim HtLargerCircle As Double = ADiffFlipped.Lenght

                ' Example: heights 3 and 1.2 make the comparison True and the first set's offset
                ' is used; with 1.2 and 3 the reversed set's offset is used, so the longer one is
                ' always taken.
                Dim KleinereZeigtinDurchzugsrichtung As Boolean = HtSmallerCircle > HtLargerCircle


                Dim SmallerCircle As Point
                If KleinereZeigtinDurchzugsrichtung Then
                    SmallerCircle = ADiff
                Else
                    SmallerCircle = ADiffFlipped
                End If

                Dim DE As Math.SOLLETIX.Vektor3 = SmallerCircle.ToVector.ProjectedToVector(SchnittPlaneSmallerCircle.Vector)

                ' Für den Messorientvektor des Lochs
                VWLochmessung._PlungedHoleHeight = SmallerCircle.Lenght

                ' Prehit and theoretical probe radius are read for the current command, so the
                ' stored safe distance follows the probe settings active at that point of the
                ' routine.
                Dim Prehit As Double = VWLochmessung.GetCurrentPrehit(CSVFeature.Cmds.CurrentCommand)
                Dim TheoRadius As Double = VWLochmessung.GetCurrentTheoProbeRad(CSVFeature.Cmds.CurrentCommand)

                ' Safe distance is prehit plus probe radius plus the chosen height; a prehit of 2,
                ' a radius of 1.5 and a height of 3 give 6.5.
                VWLochmessung._PlungedHoleSaveDistance = Prehit + TheoRadius + SmallerCircle.Lenght
                ' The returned flag is VWLochmessung.IsFeatureVektorGleichDurchzugsVektor, not the
                ' height comparison; .Value throws when that flag has no value, which ends in the
                ' catch and returns False.
                IsTauchen = VWLochmessung.IsFeatureVektorGleichDurchzugsVektor.Value

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return IsTauchen
        End Function

        ''' <summary>
        ''' Runs the boundary-point version of the plunge check on VWLochmessung.FeatHitsBP, which
        ''' must be filled before this call; any exception gives False.
        ''' </summary>
        Public Function IsPlungedHoleIsDefinedInDurchzugsrichtung() As Boolean

            Dim IsTauchen As Boolean = False
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "IsPlungedHoleIsDefinedInDurchzugsrichtung")
            Try

                Dim SchnittPlaneSmallerCircle As New Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, CSVFeature.MathAttibutesMTA.FeatureVektorCAD, "")
                Dim SchnittPlaneLargerCircle As New Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, -CSVFeature.MathAttibutesMTA.FeatureVektorCAD, "")

                Dim PlanePierceD12SmallerCircle = SchnittPlaneSmallerCircle.OffsetVerschiebung(12)
                Dim PlanePierceD12LargerCircle = SchnittPlaneLargerCircle.OffsetVerschiebung(12)


                ' 1. Pierce Hits On Surface
                ' 2. Project MP on Current  MP
                ' 3. Find MP for which the the distance between the pierced MP and the pierced MP on the oposite side is maximum.
                ' 4. Determine if penetration point in Plane1 is greater than penetration point in Plane2

                IsTauchen = IsPlungedHoleDefinedInDurchzugsrichtungFromBP(VWLochmessung.FeatHitsBP)
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return IsTauchen

        End Function
        ''' <summary>
        ''' Hits placed 0.1 behind every boundary point on two offset planes are pierced against
        ''' VWLochmessung.SurfPlane, named from PointsID and returned through _PointsNullEins and
        ''' _PointsNullEinsFlipped. When IsFeatureVektorGleichDurchzugsVektor is True and the
        ''' TELRILIN attributes do not ask to examine a plunged hole, the first set is sliced; when
        ''' it is False or unknown, the reversed set is sliced. The slice becomes _VWHits and the
        ''' return value, and its CAD pierce becomes _VWHitsFlipped. On failure the empty NewItem is
        ''' returned, and the ByRef outputs keep whatever had been assigned up to that point.
        ''' </summary>
        Public Function GetCADSliceFromBoundaryPoints(PointsID As String, ByRef _VWHits As ClsVWHits, ByRef _VWHitsFlipped As ClsVWHits, ByRef _PointsNullEins As ClsVWSurfaceHits,
                                             ByRef _PointsNullEinsFlipped As ClsVWSurfaceHits,
                                             _BoundaryPoints As ClsVectorPoints, _Distance As Double) As ClsVWHits
            Dim NewItem As New ClsVWHits
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "GetCADSliceFromBoundaryPoints")
            Try

                Dim SchnittPlaneSmallerCircle As New Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, CSVFeature.MathAttibutesMTA.FeatureVektorCAD, "")
                Dim SchnittPlaneLargerCircle As New Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD, -CSVFeature.MathAttibutesMTA.FeatureVektorCAD, "")

                Dim PlanePierceD12SmallerCircle = SchnittPlaneSmallerCircle.OffsetVerschiebung(12)
                Dim PlanePierceD12LargerCircle = SchnittPlaneLargerCircle.OffsetVerschiebung(12)


                ' All IDs derive from PointsID, so calls with different PointsID give
                ' distinguishable names; PointsID Surf yields SurfNullEins and
                ' SurfNullEinsFlipped.
                Dim HitsNullEinsInPierceDistanceID = PointsID & "NullEinsInPierceDistance"
                Dim HitsNullEinsFlippedInPierceDistanceID = PointsID & "NullEinsFlippedInPierceDistance"
                Dim PointsNullEinsID = PointsID & "NullEins"
                Dim PointsNullEinsFlippedID = PointsID & "NullEinsFlipped"
                Dim PointsNullEinsD12 As New ClsVWSurfaceHits(CSVFeature, SchnittPlaneSmallerCircle, HitsNullEinsInPierceDistanceID)
                Dim PointsNullEinsFlippedD12 As New ClsVWSurfaceHits(CSVFeature, SchnittPlaneSmallerCircle, HitsNullEinsFlippedInPierceDistanceID)

                Dim PierceMP As New ClsVWHits(CSVFeature, SchnittPlaneSmallerCircle, PointsNullEinsID)
                Dim PierceMPFlipped As New ClsVWHits(CSVFeature, SchnittPlaneLargerCircle, PointsNullEinsFlippedID)


                GetHitsInDistanceBehindBoundary(_BoundaryPoints, PointsNullEinsD12, PlanePierceD12SmallerCircle, PointsNullEinsID, 0.1)
                GetHitsInDistanceBehindBoundary(_BoundaryPoints, PointsNullEinsFlippedD12, PlanePierceD12LargerCircle, PointsNullEinsFlippedID, 0.1)

                ' The plane overload returns Nothing on the first missed hit, so the next line
                ' then throws and the method ends in its warning with an empty result.
                PierceMP = PierceHitsByLine(VWLochmessung.SurfPlane, PointsNullEinsD12, PointsNullEinsID)
                PierceMPFlipped = PierceHitsByLine(VWLochmessung.SurfPlane, PointsNullEinsFlippedD12, PointsNullEinsFlippedID)

                PierceMP.SHitsId = PointsNullEinsID
                PierceMPFlipped.SHitsId = PointsNullEinsFlippedID

                _PointsNullEins = New ClsVWSurfaceHits(PierceMP, Nothing)
                _PointsNullEinsFlipped = New ClsVWSurfaceHits(PierceMPFlipped, Nothing)


                ' GetValueOrDefault makes an unknown direction count as False, so in that case the
                ' reversed set is sliced.
                If VWLochmessung.IsFeatureVektorGleichDurchzugsVektor.GetValueOrDefault Then
                    If VWLochmessung.CSVFeature.TELRILINAttributes IsNot Nothing AndAlso VWLochmessung.CSVFeature.TELRILINAttributes.IsExaminePlungedHole Then
                        Dim CADPolylinesOnSurface As New Common.PCDWrapper.ClsWrapperCADPolyLinesOnSurface
                        Debugger.Break()
                    Else
                        _VWHits = _PointsNullEins.CADSliceExPlungedHoleFromNullEinsHits(VWLochmessung, _BoundaryPoints, PointsID, _Distance)

                    End If
                Else
                    _VWHits = _PointsNullEinsFlipped.CADSliceExPlungedHoleFromNullEinsHits(VWLochmessung, _BoundaryPoints, PointsID, _Distance)
                End If

                ' The flipped output is the CAD pierce of the chosen slice with Flipped appended
                ' to the ID, not a slice of the other set.
                Dim HitsID As String = PointsID & "Flipped"
                _VWHitsFlipped = _VWHits.PierceHitsOnCAD(HitsID)
                NewItem = _VWHits


            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return NewItem
        End Function

        ''' <summary>
        ''' Places one boundary point per angle on a circle of diameter D around FeatureCenter, at
        ''' half the diameter along the rotated orientation vector, with the edge vector pointing
        ''' back toward the center. IDs run FeatBP_0, FeatBP_1 and onward in array order. Example: D
        ''' = 10 and angles 0, 90, 180 and 270 give four points 5 from the center, each pointing
        ''' inward. An empty array gives an empty collection; a Nothing array makes the loop throw,
        ''' shows the warning and also returns an empty one.
        ''' </summary>
        Public Function GetFeatureBoundaryPointsForCircle(WinkelArray() As Double) As ClsVectorPoints

            ' Hier wird im Gegensatz zu den anderen Funktionen die Koordinate in der Achse gelegt

            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetFeatureBoundaryPointsForCircle")
            Try

                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim counter As Integer = 0
                For Each Winkel As Double In WinkelArray

                    curVector = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, Winkel)
                    curPoint = New Math.SOLLETIX.Point(FeatureCenter + (D / 2) * curVector)
                    VectorPoints.Add(New ClsVectorPoint(curPoint, -curVector, "FeatBP_" & counter))
                    counter += 1
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints

        End Function
        ''' <summary>
        ''' Like the circle layout, but the radius alternates by position in the array: even
        ''' positions use DInnen / 2 and odd positions DAussen / 2. Example: DInnen 8, DAussen 10
        ''' and angles 0, 30 and 60 give radii 4, 5 and 4, so the angle list has to alternate inner
        ''' and outer directions for the points to follow the hexagon.
        ''' </summary>
        Public Function GetFeatureBoundaryPointsForHexagon(WinkelArray() As Double) As ClsVectorPoints
            ' Hier wird im Gegensatz zu den anderen Funktionen die Koordinate in der Achse gelegt
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetFeatureBoundaryPointsForHexagon")
            Try
                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim counter As Integer = 0
                For Each Winkel As Double In WinkelArray

                    curVector = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, Winkel)
                    If counter Mod 2 = 0 Then
                        'Punkte innen
                        curPoint = New Math.SOLLETIX.Point(FeatureCenter + (DInnen / 2) * curVector)
                    Else
                        'Punkte außen
                        curPoint = New Math.SOLLETIX.Point(FeatureCenter + (DAussen / 2) * curVector)
                    End If
                    VectorPoints.Add(New ClsVectorPoint(curPoint, -curVector, "FeatBP_" & counter))
                    counter += 1
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try
            Return VectorPoints
        End Function
        ''' <summary>
        ''' Same positions as GetFeatureBoundaryPointsForCircle for the same angles and D, but the
        ''' vector points outward, and IDs use _Name, or SurfBP when it is Nothing, with a
        ''' zero-based suffix such as SurfBP_0.
        ''' </summary>
        Public Function GetSurfaceBoundaryPointsForCircle(WinkelArray() As Double, Optional _Name As String = Nothing) As ClsVectorPoints
            '  Diese Punkte haben Ihre EdgeVektoren nach außen. Sie werden in der Bohrung bestimmt. Das sind die BP für die ProbeRadiusKorrektur der Bohrung

            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetSurfaceBoundaryPointsForCircle")
            Try

                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim Name As String = "SurfBP"
                If _Name IsNot Nothing Then
                    Name = _Name
                End If
                Dim counter As Integer = 0

                For Each Winkel As Double In WinkelArray

                    curVector = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, Winkel)
                    curPoint = New Math.SOLLETIX.Point(FeatureCenter + (D / 2) * curVector)
                    VectorPoints.Add(New ClsVectorPoint(curPoint, curVector, Name & "_" & counter))
                    counter += 1
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' Lays out up to six outward surface points on a round slot. The first three angles place
        ''' points at W / 2 around the front arc center and the next three around the rear one; a
        ''' shorter array gives fewer points and angles beyond the sixth are ignored. IDs are
        ''' SurfBP_1 to SurfBP_6.
        ''' </summary>
        Public Function GetSixSurfaceBoundaryPointsForRoundSlot(WinkelArray() As Double) As ClsVectorPoints

            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetSixSurfaceBoundaryPointsForRoundSlot")
            Try

                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim counter As Integer = 0
                Dim Vector1 As New Math.SOLLETIX.Vektor3
                Dim Vector2 As New Math.SOLLETIX.Vektor3
                Dim Vector3 As New Math.SOLLETIX.Vektor3
                Dim Vector4 As New Math.SOLLETIX.Vektor3
                Dim Vector5 As New Math.SOLLETIX.Vektor3
                Dim Vector6 As New Math.SOLLETIX.Vektor3

                ' PunktI lies (L - W) / 2 ahead of the center along the orientation vector and
                ' PunktII the same distance behind; L = 30 and W = 10 put them 10 from the center,
                ' and every point lies 5 from its arc center.
                Dim PunktI As Point = FeatureCenter + ((L - W) / 2) * FeatureOrientVector
                Dim PunktII As Point = FeatureCenter - ((L - W) / 2) * FeatureOrientVector

                ' Each position is guarded by the array length on its own, so points 1 to 3 always
                ' use PunktI and points 4 to 6 PunktII, whatever the angles are.
                If WinkelArray.Length >= 1 Then
                    Vector1 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(0))
                    Dim NewItem As New ClsVectorPoint(PunktI + (W / 2) * Vector1, Vector1, "SurfBP_1")
                    VectorPoints.Add(NewItem)
                End If
                If WinkelArray.Length >= 2 Then
                    Vector2 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(1))
                    Dim NewItem As New ClsVectorPoint(PunktI + (W / 2) * Vector2, Vector2, "SurfBP_2")
                    VectorPoints.Add(NewItem)
                End If
                If WinkelArray.Length >= 3 Then
                    Vector3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(2))
                    Dim NewItem As New ClsVectorPoint(PunktI + (W / 2) * Vector3, Vector3, "SurfBP_3")
                    VectorPoints.Add(NewItem)

                End If
                If WinkelArray.Length >= 4 Then
                    Vector4 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(3))
                    Dim NewItem As New ClsVectorPoint(PunktII + (W / 2) * Vector4, Vector4, "SurfBP_4")
                    VectorPoints.Add(NewItem)

                End If
                If WinkelArray.Length >= 5 Then
                    Vector5 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(4))
                    Dim NewItem As New ClsVectorPoint(PunktII + (W / 2) * Vector5, Vector5, "SurfBP_5")
                    VectorPoints.Add(NewItem)
                End If
                If WinkelArray.Length >= 6 Then
                    Vector6 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(5))
                    Dim NewItem As New ClsVectorPoint(PunktII + (W / 2) * Vector6, Vector6, "SurfBP_6")
                    VectorPoints.Add(NewItem)
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' Lays out inward feature boundary points for a rectangular slot. A slot that is not long
        ''' gets four points, two at W / 2 along the 90 and -90 rotations and two at L / 2 along the
        ''' -180 and 0 rotations, and returns early. A long slot gets six: four side points shifted
        ''' DistanceCenterToPuntC along the orientation vector and then W / 2 sideways, and two end
        ''' points on the axis.
        ''' </summary>
        Public Function GetFeatureBoundaryPointsForSquareSlot() As ClsVectorPoints


            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetFeatureBoundaryPointsForSquareSlot")
            Try


                Dim TauchProbeRadWinkel90Grad As Double = W / 2
                Dim TaschenProbeRadWinkel0Grad As Double = VWLochmessung.TheoProbeRad
                ' Keeps the side points 1 plus the theoretical probe radius away from each end; L
                ' = 40 and TheoProbeRad = 1.5 give 20 - 1 - 1.5 = 17.5.
                Dim DistanceCenterToPuntC As Double = (L / 2) - 1 - VWLochmessung.TheoProbeRad
                Dim DistanceCenterToPuntD As Double = (L - W) / 2


                If Not CSVFeature.IsLangesRechteckloch Then
                    Dim Winkel90Vektor = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 90)
                    Dim WinkelMinus90Vector = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -90)
                    Dim VectorMinus180grad = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -180)
                    Dim Vector0grad = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 0)


                    Dim curPointA = New ClsVectorPoint(FeatureCenter + (W / 2) * Winkel90Vektor, -Winkel90Vektor, "FeatBP_1")
                    Dim curPointB = New ClsVectorPoint(FeatureCenter + (W / 2) * WinkelMinus90Vector, -WinkelMinus90Vector, "FeatBP_2")
                    Dim curPointC = New ClsVectorPoint(FeatureCenter + (L / 2) * VectorMinus180grad, -VectorMinus180grad, "FeatBP_3")
                    Dim curPointD = New ClsVectorPoint(FeatureCenter + (L / 2) * Vector0grad, -Vector0grad, "FeatBP_4")

                    VectorPoints.Add(curPointA)
                    VectorPoints.Add(curPointB)
                    VectorPoints.Add(curPointC)
                    VectorPoints.Add(curPointD)

                    Return VectorPoints
                End If

                If CSVFeature.IsLangesRechteckloch Then
                    Dim Winkel90Vektor = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -90)
                    Dim WinkelMinus90Vector = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -90)
                    Dim VectorMinus180grad = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 0)
                    Dim Vector0grad = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -270)

                    Dim Vector270grad = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -270)
                    Dim Vector260grad = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -180)


                    Dim curPointA = New ClsVectorPoint(FeatureCenter - DistanceCenterToPuntC * FeatureOrientVector + (W / 2) * Winkel90Vektor, -Winkel90Vektor, "FeatBP_1")
                    Dim curPointB = New ClsVectorPoint(FeatureCenter + DistanceCenterToPuntC * FeatureOrientVector + (W / 2) * WinkelMinus90Vector, -WinkelMinus90Vector, "FeatBP_2")
                    ' End points C and F lie on the slot axis at plus and minus L / 2; their
                    ' vectors come from the 0 and -180 rotations and are negated to point inward.
                    Dim curPointC = New ClsVectorPoint(FeatureCenter + (L / 2) * FeatureOrientVector, -VectorMinus180grad, "FeatBP_3")
                    Dim curPointD = New ClsVectorPoint(FeatureCenter + DistanceCenterToPuntC * FeatureOrientVector + (W / 2) * Vector0grad, -Vector0grad, "FeatBP_4")
                    Dim curPointE = New ClsVectorPoint(FeatureCenter - DistanceCenterToPuntC * FeatureOrientVector + (W / 2) * Vector270grad, -Vector270grad, "FeatBP_5")
                    Dim curPointF = New ClsVectorPoint(FeatureCenter - (L / 2) * FeatureOrientVector, -Vector260grad, "FeatBP_6")

                    VectorPoints.Add(curPointA)
                    VectorPoints.Add(curPointB)
                    VectorPoints.Add(curPointC)
                    VectorPoints.Add(curPointD)
                    VectorPoints.Add(curPointE)
                    VectorPoints.Add(curPointF)


                End If
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' Lays out six inward feature boundary points on a round slot: three at W / 2 around the
        ''' front arc center and three around the rear one, each arc center lying (L - W) / 2 from
        ''' FeatureCenter along the orientation vector. WinkelArray needs at least six entries; with
        ''' fewer, the index error occurs before any point is added and an empty collection is
        ''' returned after the warning.
        ''' </summary>
        Public Function GetFeatureBoundaryPointsForRoundSlot(WinkelArray() As Double) As ClsVectorPoints

            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetFeatureBoundaryPointsForRoundSlot")
            Try


                Dim L6 As Double = (L - W) / 2
                Dim Vector1 As New Math.SOLLETIX.Vektor3
                Dim Vector2 As New Math.SOLLETIX.Vektor3
                Dim Vector3 As New Math.SOLLETIX.Vektor3
                Dim Vector4 As New Math.SOLLETIX.Vektor3
                Dim Vector5 As New Math.SOLLETIX.Vektor3
                Dim Vector6 As New Math.SOLLETIX.Vektor3

                ' Entries 0 to 5 are read without a length check; the trailing notes give the
                ' angles the layout expects.
                Vector1 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(0)) '(0 grad WP)
                Vector2 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(1)) '(60 grad WP)
                Vector3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(2)) '(120 grad WP)
                Vector4 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(3)) '(180 grad WP)
                Vector5 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(4)) '(240 grad WP)
                Vector6 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(5)) '(300 grad WP)

                ' HasMeasuredPlane changes only order and numbering, not the six positions: with a
                ' measured plane the points around the rear arc center, from angles 4 to 6, become
                ' FeatBP_1 to FeatBP_3, otherwise the front points from angles 1 to 3 do.
                If CSVFeature.HasMeasuredPlane Then
                    ' Die Vektorpunkte sind alle in die MPlane hineingelegt
                    ' Bei diesen muss die Zustellung aufgehoben werden
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L6 * FeatureOrientVector + (W / 2) * Vector4, -Vector4, "FeatBP_1"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L6 * FeatureOrientVector + (W / 2) * Vector5, -Vector5, "FeatBP_2"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L6 * FeatureOrientVector + (W / 2) * Vector6, -Vector6, "FeatBP_3"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L6 * FeatureOrientVector + (W / 2) * Vector1, -Vector1, "FeatBP_4"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L6 * FeatureOrientVector + (W / 2) * Vector2, -Vector2, "FeatBP_5"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L6 * FeatureOrientVector + (W / 2) * Vector3, -Vector3, "FeatBP_6"))

                Else
                    ' Hier muss die Zustellung dem vektorpunkt hinzugefügt werden
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L6 * FeatureOrientVector + (W / 2) * Vector1, -Vector1, "FeatBP_1"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L6 * FeatureOrientVector + (W / 2) * Vector2, -Vector2, "FeatBP_2"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L6 * FeatureOrientVector + (W / 2) * Vector3, -Vector3, "FeatBP_3"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L6 * FeatureOrientVector + (W / 2) * Vector4, -Vector4, "FeatBP_4"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L6 * FeatureOrientVector + (W / 2) * Vector5, -Vector5, "FeatBP_5"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L6 * FeatureOrientVector + (W / 2) * Vector6, -Vector6, "FeatBP_6"))
                End If


            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' Builds a single outward VAP point at W / 2 from FeatureCenter along the first angle,
        ''' named Vap_1; further angles are ignored, and an empty array ends in the warning with an
        ''' empty result.
        ''' </summary>
        Public Function GetVAPBoundaryPointForRoundSlot(WinkelArray() As Double) As ClsVectorPoints

            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetVAPBoundaryPointForRoundSlot")
            Try


                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim counter As Integer = 0
                Dim Vector1 As New Math.SOLLETIX.Vektor3


                Vector1 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(0))
                Dim NewItem As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector1, Vector1, "Vap_1")
                VectorPoints.Add(NewItem)

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function


        ''' <summary>
        ''' Lays out up to four outward surface points from FeatureCenter, alternating L / 2 for the
        ''' first and third angle and W / 2 for the second and fourth. Example: L = 40, W = 10 and
        ''' angles 0, 90, 180 and 270 give points 20, 5, 20 and 5 from the center; a shorter array
        ''' gives fewer points.
        ''' </summary>
        Public Function GetSurfaceBoundaryPointsForSquareSlot(WinkelArray() As Double) As ClsVectorPoints
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetFourSurfaceBoundaryPointsForRoundSlot")
            Try
                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim counter As Integer = 0
                Dim Vector1 As New Math.SOLLETIX.Vektor3
                Dim Vector2 As New Math.SOLLETIX.Vektor3
                Dim Vector3 As New Math.SOLLETIX.Vektor3
                Dim Vector4 As New Math.SOLLETIX.Vektor3
                If WinkelArray.Length >= 1 Then
                    Vector1 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(0))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector1, Vector1, "SurfBP_1")
                    VectorPoints.Add(NewItem)
                End If
                If WinkelArray.Length >= 2 Then
                    Vector2 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(1))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector2, Vector2, "SurfBP_2")
                    VectorPoints.Add(NewItem)

                End If
                If WinkelArray.Length >= 3 Then
                    Vector3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(2))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector3, Vector3, "SurfBP_3")
                    VectorPoints.Add(NewItem)
                End If
                If WinkelArray.Length >= 4 Then
                    Vector4 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(3))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector4, Vector4, "SurfBP_4")
                    VectorPoints.Add(NewItem)
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function
        ''' <summary>
        ''' Same geometry, IDs and length guards as GetSurfaceBoundaryPointsForSquareSlot:
        ''' alternating L / 2 and W / 2 radii from FeatureCenter, outward vectors, at most four
        ''' points.
        ''' </summary>
        Public Function GetFourSurfaceBoundaryPointsForRoundSlot(WinkelArray() As Double) As ClsVectorPoints
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetFourSurfaceBoundaryPointsForRoundSlot")
            Try
                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim counter As Integer = 0
                Dim Vector1 As New Math.SOLLETIX.Vektor3
                Dim Vector2 As New Math.SOLLETIX.Vektor3
                Dim Vector3 As New Math.SOLLETIX.Vektor3
                Dim Vector4 As New Math.SOLLETIX.Vektor3


                If WinkelArray.Length >= 1 Then
                    Vector1 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(0))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector1, Vector1, "SurfBP_1")
                    VectorPoints.Add(NewItem)
                End If
                If WinkelArray.Length >= 2 Then
                    Vector2 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(1))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector2, Vector2, "SurfBP_2")
                    VectorPoints.Add(NewItem)

                End If
                If WinkelArray.Length >= 3 Then
                    Vector3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(2))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector3, Vector3, "SurfBP_3")
                    VectorPoints.Add(NewItem)
                End If
                If WinkelArray.Length >= 4 Then
                    Vector4 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(3))
                    Dim NewItem As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector4, Vector4, "SurfBP_4")
                    VectorPoints.Add(NewItem)
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' Builds four inward LageBest points from the first four angles, alternating W / 2 and L /
        ''' 2 from FeatureCenter. All four rotations run before the first Add, so fewer than four
        ''' angles end in the warning with an empty result.
        ''' </summary>
        Public Function LayoutFourLageBestBoundaryPointsForRoundSlot(WinkelArray() As Double) As ClsVectorPoints
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "LayoutFourLageBestBoundaryPointsForRoundSlot")
            Try
                Dim curVector As New Math.SOLLETIX.Vektor3
                Dim curPoint As New Math.SOLLETIX.Point
                Dim counter As Integer = 0
                Dim Vector1 As New Math.SOLLETIX.Vektor3
                Dim Vector2 As New Math.SOLLETIX.Vektor3
                Dim Vector3 As New Math.SOLLETIX.Vektor3
                Dim Vector4 As New Math.SOLLETIX.Vektor3

                Vector1 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(0))
                Vector2 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(1))
                Vector3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(2))
                Vector4 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(3))
                Dim NewItem1 As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector1, -Vector1, "LageBestBP_1")
                Dim NewItem2 As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector2, -Vector2, "LageBestBP_2")
                Dim NewItem3 As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector3, -Vector3, "LageBestBP_3")
                Dim NewItem4 As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector4, -Vector4, "LageBestBP_4")
                VectorPoints.Add(NewItem1)
                VectorPoints.Add(NewItem2)
                VectorPoints.Add(NewItem3)
                VectorPoints.Add(NewItem4)

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' The long slot gets six inward points: four lie W / 2 sideways of the positions 2 ahead
        ''' of and 2 behind the center along the orientation vector, and two lie at L / 2 along the
        ''' -180 and 0 rotations. The other slot gets four points at 90, 180, 270 and 0, alternating
        ''' W / 2 and L / 2. The two If blocks test the same flag with opposite sense, so only one
        ''' of them fills the result.
        ''' </summary>
        Public Function GetLageBestBoundaryPointsForSquareSlot() As ClsVectorPoints
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "LayoutFourLageBestBoundaryPointsForRoundSlot")
            Try
                If CSVFeature.IsLangesRechteckloch Then

                    Dim Vector1 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -90)
                    Dim Vector2 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -270)
                    Dim Vector3 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -270)
                    Dim Vector4 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -90)
                    Dim Vector5 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -180)
                    Dim Vector6 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 0)

                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + 2 * FeatureOrientVector + (W / 2) * Vector1, -Vector1, "LageBestBP_1"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + 2 * FeatureOrientVector + (W / 2) * Vector2, -Vector2, "LageBestBP_2"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - 2 * FeatureOrientVector + (W / 2) * Vector3, -Vector3, "LageBestBP_3"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter - 2 * FeatureOrientVector + (W / 2) * Vector4, -Vector4, "LageBestBP_4"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + (L / 2) * Vector5, -Vector5, "LageBestBP_5"))
                    VectorPoints.Add(New ClsVectorPoint(FeatureCenter + (L / 2) * Vector6, -Vector6, "LageBestBP_6"))


                End If
                If Not CSVFeature.IsLangesRechteckloch Then

                    Dim Vector1 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 90)
                    Dim Vector2 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 180)
                    Dim Vector3 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 270)
                    Dim Vector4 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 0)
                    Dim NewItem1 As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector1, -Vector1, "LageBestBP_1")
                    Dim NewItem2 As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector2, -Vector2, "LageBestBP_2")
                    Dim NewItem3 As New ClsVectorPoint(FeatureCenter + (W / 2) * Vector3, -Vector3, "LageBestBP_3")
                    Dim NewItem4 As New ClsVectorPoint(FeatureCenter + (L / 2) * Vector4, -Vector4, "LageBestBP_4")
                    VectorPoints.Add(NewItem1)
                    VectorPoints.Add(NewItem2)
                    VectorPoints.Add(NewItem3)
                    VectorPoints.Add(NewItem4)
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function
        ' Bspw. die Align-Punkte für Rund- und Langloch-Vap-Rückweg
        Public Function LayoutFourOrientationAlignmentPointsForRoundSlot(WinkelArray() As Double) As ClsVectorPoints
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "LayoutFourOrientationAlignmentPointsForRoundSlot")
            Try
                Dim Vector1 As New Math.SOLLETIX.Vektor3
                Dim Vector2 As New Math.SOLLETIX.Vektor3
                Dim Vector3 As New Math.SOLLETIX.Vektor3
                Dim Vector4 As New Math.SOLLETIX.Vektor3

                Vector1 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(0))
                Vector2 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(1))
                Vector3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(2))
                Vector4 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, WinkelArray(3))
                ' L3 keeps the two side points 1 short of the arc centers; L = 30 and W = 10 give
                ' 10 - 1 = 9. The third and fourth points lie on the axis at plus and minus L / 2
                ' and take their inward vectors from the third and fourth angles; WinkelArray
                ' needs four entries.
                Dim L3 As Double = (L - W) / 2 - 1

                VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L3 * FeatureOrientVector + (W / 2) * Vector1, -Vector1, "AlignBP_1"))
                VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L3 * FeatureOrientVector + (W / 2) * Vector2, -Vector2, "AlignBP_2"))
                VectorPoints.Add(New ClsVectorPoint(FeatureCenter + (L / 2) * FeatureOrientVector, -Vector3, "AlignBP_3"))
                VectorPoints.Add(New ClsVectorPoint(FeatureCenter - (L / 2) * FeatureOrientVector, -Vector4, "AlignBP_4"))
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' Rectangular-slot variant with fixed angles: two side points at minus and plus L3 along
        ''' the axis, each moved W / 2 along the -90 rotation, and two end points on the axis at
        ''' plus and minus L / 2 whose vectors come from the 0 and 180 rotations.
        ''' </summary>
        Public Function GetOrientationAlignmentPointsForSquareSlot() As ClsVectorPoints
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetOrientationAlignmentPointsForSquareSlot")
            Try

                Dim Vector1 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -90)
                Dim Vector2 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, -90)
                Dim Vector3 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 0)
                Dim Vector4 As Math.SOLLETIX.Vektor3 = Get_RotatedVectorInCADRefernce(KS, FeatureOrientVector, 180)

                ' L3 = L / 2 - 1 - TheoProbeRad; L = 40 and a radius of 1.5 give 17.5, the same
                ' spacing as the long rectangular feature layout.
                Dim L3 As Double = (L / 2) - 1 - VWLochmessung.TheoProbeRad
                VectorPoints.Add(New ClsVectorPoint(FeatureCenter - L3 * FeatureOrientVector + (W / 2) * Vector1, -Vector1, "AlignBP_1"))
                VectorPoints.Add(New ClsVectorPoint(FeatureCenter + L3 * FeatureOrientVector + (W / 2) * Vector2, -Vector2, "AlignBP_2"))
                VectorPoints.Add(New ClsVectorPoint(FeatureCenter + (L / 2) * FeatureOrientVector, -Vector3, "AlignBP_3"))
                VectorPoints.Add(New ClsVectorPoint(FeatureCenter - (L / 2) * FeatureOrientVector, -Vector4, "AlignBP_4"))
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' Rebuilds VWLochmessung.SurfHits from the surface boundary points. For each point, a line
        ''' along the feature normal that starts MeasureSpacer along the point's vector is
        ''' intersected with SurfPlane and SurfPlaneFlipped, which gives a hit and its flipped twin.
        ''' Each boundary point is also moved onto SurfPlane and gets a new vector, so SurfHitsBP is
        ''' changed by this call. IstEbene1Hits and IstEbene1HitsFlipped are appended to without
        ''' being cleared, so repeated calls keep adding to them.
        ''' </summary>
        Public Function GetSurfaceHits() As ClsVWSurfaceHits

            ' VWHits is the SurfHits collection itself, so Clear empties VWLochmessung.SurfHits
            ' before it is refilled; the Clear runs outside the Try, so a missing SurfHits throws
            ' to the caller.
            Dim VWHits As ClsVWSurfaceHits = VWLochmessung.SurfHits
            VWHits.Clear()
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "GetSurfaceHits")
            Try
                For Each VWHit As Math.SOLLETIX.VectorPoint In VWLochmessung.SurfHitsBP
                    Dim Index As Integer = VWLochmessung.SurfHitsBP.IndexOf(VWHit) + 1
                    ' curLine is built from the original boundary point, before that point is
                    ' moved two lines below; reordering these lines would shift every hit.
                    Dim curLine As New Math.SOLLETIX.Line(VWHit.Point + CSVFeature.MeasureSpacer * VWHit.Vector, FeatureNormalVector)
                    Dim PierceLine As New Math.SOLLETIX.Line(VWHit.Point, FeatureNormalVector)
                    ' The boundary point is replaced by its projection along the feature normal
                    ' onto SurfPlane.
                    VWHit.Point = PierceLine.Intersect(VWLochmessung.SurfPlane)

                    Dim NewVWHit As New ClsVWHit()
                    ' The surface hit carries SurfPlane's normal as its vector, not the boundary
                    ' point's vector.
                    NewVWHit.VP.Point = curLine.Intersect(VWLochmessung.SurfPlane)
                    NewVWHit.VP.Vector = VWLochmessung.SurfPlane.Vector
                    NewVWHit.ID = "Surf_" & Index
                    VWHits.Add(NewVWHit)
                    VWLochmessung.IstEbene1Hits.Add(NewVWHit)
                    ' The new unit vector runs from the surface hit to the moved boundary point,
                    ' so after this call each surface boundary point's vector points from its hit
                    ' toward itself.
                    VWHit.Vector = (VWHit.Point - NewVWHit.VP.Point).ToVector.Normalize

                    ' The flipped hit uses the same line on SurfPlaneFlipped and goes only into
                    ' IstEbene1HitsFlipped; SurfHitsFlipped is not touched here.
                    Dim NewVWHitFlipped As New ClsVWHit()
                    NewVWHitFlipped.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneFlipped)
                    NewVWHitFlipped.VP.Vector = VWLochmessung.SurfPlaneFlipped.Vector
                    NewVWHitFlipped.ID = "SurfFlipped_" & Index
                    VWLochmessung.IstEbene1HitsFlipped.Add(NewVWHitFlipped)
                Next
                Return VWHits
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VWHits
        End Function

        ''' <summary>
        ''' Nothing means the direction is not known yet. In the If tests below, Not Nothing is also
        ''' Nothing and counts as false, so the unknown case behaves like True and no swap happens.
        ''' </summary>
        Public ReadOnly Property IsDefiniertInDurchzugsrichtung As Boolean?
            Get
                Return CSVFeature.MathAttibutesMTA.IsDefiniertInDurchzugsrichtung
            End Get
        End Property

        ''' <summary>
        ''' Fills the CAD hits for a plunged hole in the fixed order VAP, surface, feature, align,
        ''' Lagebest. A stage runs only when its boundary point list on VWLochmessung is non-empty.
        ''' The method returns False at the first stage that fails or leaves its hit list empty, and
        ''' later stages then keep their previous contents. After all stages it creates the normal
        ''' and flipped measurement objects. Exceptions are traced, set HasErrorsDuringAccessCAD and
        ''' return False, without a warning box.
        ''' </summary>
        Public Function GetHitsFromCADForPlungedHoles() As Boolean

            Dim IsDone As Boolean = False

            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "GetHitsFromCADForPlungedHoles")
            Try


                ' The distances differ by stage: 5 for VAP, 2 for surface and 0.5 for feature,
                ' align and Lagebest hits. Each distance is the offset along the edge vector
                ' applied to the points found in the section.
                If VWLochmessung.VapBP.Count > 0 Then
                    If Not GetSurfaceHitsForPlungedHoles(VWLochmessung.VapBP, 5, ENUM_HIT_TYP.VAP) Then
                        Return False
                    End If

                    PumpUI()
                    ' Count is read after GetSurfaceHitsForPlungedHoles has replaced VapHits, so
                    ' it checks the new list.
                    If VWLochmessung.VapHits.Count = 0 Then Return False
                End If

                If VWLochmessung.SurfHitsBP.Count > 0 Then
                    If Not GetSurfaceHitsForPlungedHoles(VWLochmessung.SurfHitsBP, 2, ENUM_HIT_TYP.SURF) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.SurfHits.Count = 0 Then Return False
                End If

                If VWLochmessung.FeatHitsBP.Count > 0 Then
                    If Not GetFeatureHitsForPlungedHoles(VWLochmessung.FeatHitsBP, 0.5, ENUM_HIT_TYP.FEAT) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.FeatHits.Count = 0 Then Return False
                End If

                If VWLochmessung.AlignHitsBP.Count > 0 Then
                    If Not GetFeatureHitsForPlungedHoles(VWLochmessung.AlignHitsBP, 0.5, ENUM_HIT_TYP.ALGN) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.AlignHits.Count = 0 Then Return False
                End If

                If VWLochmessung.LagebestHitsBP.Count > 0 Then
                    If Not GetFeatureHitsForPlungedHoles(VWLochmessung.LagebestHitsBP, 0.5, ENUM_HIT_TYP.LAGEBEST) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.LagebestHits.Count = 0 Then Return False
                End If


                ' The measurement objects receive Me after all hit lists exist, one for the normal
                ' and one for the flipped direction of each kind.
                VWLochmessung.MessungFeature = New ClsMessungHoleTELRILIN(Me, False)
                VWLochmessung.MessungFeatureFlipped = New ClsMessungHoleTELRILIN(Me, True)

                VWLochmessung.MessungEdgePoints = New ClsMessungPlungedHoleWithEdgePoints(Me, False)
                VWLochmessung.MessungEdgePointsFlipped = New ClsMessungPlungedHoleWithEdgePoints(Me, True)

                IsDone = True

            Catch ex As Exception
                HasErrorsDuringAccessCAD = True
                Trace.WriteLine(String.Format("{0} - Fehler: {1}", ClassName, ex.Message))
            End Try

            Return IsDone

        End Function

        ''' <summary>
        ''' Same stages, distances, order, early returns and measurement objects as
        ''' GetHitsFromCADForPlungedHoles; the two bodies are identical, so a change to one has to
        ''' be copied to the other to keep them in step.
        ''' </summary>
        Public Function GetHitsFromCADForHoles() As Boolean

            Dim IsDone As Boolean = False

            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "GetHitsFromCADForHoles")
            Try


                If VWLochmessung.VapBP.Count > 0 Then
                    If Not GetSurfaceHitsForPlungedHoles(VWLochmessung.VapBP, 5, ENUM_HIT_TYP.VAP) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.VapHits.Count = 0 Then Return False
                End If

                If VWLochmessung.SurfHitsBP.Count > 0 Then
                    If Not GetSurfaceHitsForPlungedHoles(VWLochmessung.SurfHitsBP, 2, ENUM_HIT_TYP.SURF) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.SurfHits.Count = 0 Then Return False
                End If

                If VWLochmessung.FeatHitsBP.Count > 0 Then
                    If Not GetFeatureHitsForPlungedHoles(VWLochmessung.FeatHitsBP, 0.5, ENUM_HIT_TYP.FEAT) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.FeatHits.Count = 0 Then Return False
                End If

                If VWLochmessung.AlignHitsBP.Count > 0 Then
                    If Not GetFeatureHitsForPlungedHoles(VWLochmessung.AlignHitsBP, 0.5, ENUM_HIT_TYP.ALGN) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.AlignHits.Count = 0 Then Return False
                End If

                If VWLochmessung.LagebestHitsBP.Count > 0 Then
                    If Not GetFeatureHitsForPlungedHoles(VWLochmessung.LagebestHitsBP, 0.5, ENUM_HIT_TYP.LAGEBEST) Then
                        Return False
                    End If

                    PumpUI()
                    If VWLochmessung.LagebestHits.Count = 0 Then Return False
                End If


                VWLochmessung.MessungFeature = New ClsMessungHoleTELRILIN(Me, False)
                VWLochmessung.MessungFeatureFlipped = New ClsMessungHoleTELRILIN(Me, True)

                VWLochmessung.MessungEdgePoints = New ClsMessungPlungedHoleWithEdgePoints(Me, False)
                VWLochmessung.MessungEdgePointsFlipped = New ClsMessungPlungedHoleWithEdgePoints(Me, True)

                IsDone = True

            Catch ex As Exception
                HasErrorsDuringAccessCAD = True
                Trace.WriteLine(String.Format("{0} - Fehler: {1}", ClassName, ex.Message))
            End Try

            Return IsDone

        End Function


        ''' <summary>
        ''' For each boundary point, its Schnittebene is sliced on the CAD, and the first and last
        ''' circles found serve as the smaller and the larger circle. Their outer bound points,
        ''' moved _Distance along their edge vectors, become the hit and the flipped hit, and the
        ''' two are swapped when the feature is not defined in the plunge direction. After the loop
        ''' both lists are pierced on the CAD and stored on VWLochmessung as VapHits or SurfHits
        ''' together with their flipped lists.
        ''' </summary>
        Public Function GetSurfaceHitsForPlungedHoles(_BoundaryPoints As ClsVectorPoints, _Distance As Double, _enumHitTyp As ENUM_HIT_TYP) As Boolean

            Dim IsDone As Boolean = False

            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetSurfaceHits")
            Try
                Dim IDAddition As String = "Surf"
                ' Only VAP changes the naming; every other type, SURF included, keeps the Surf
                ' prefix and the SurfHits IDs.
                Select Case _enumHitTyp
                    Case ENUM_HIT_TYP.VAP
                        IDAddition = "Vap"
                End Select

                Dim VWHits As New ClsVWHits
                Dim VWHitsFlipped As New ClsVWHits

                Dim SHitsId As String = "SurfHits"
                Dim SHitsIdFlipped As String = "SurfHitsFlipped"
                If _enumHitTyp = ENUM_HIT_TYP.VAP Then
                    SHitsId = "VapHits"
                    SHitsIdFlipped = "VapHitsFlipped"
                End If

                VWHits.CSVFeature = VWLochmessung.CSVFeature : VWHits.SHitsId = SHitsId
                VWHitsFlipped.CSVFeature = VWLochmessung.CSVFeature : VWHitsFlipped.SHitsId = SHitsIdFlipped

                ' Boundary points are handled in collection order, so the hit lists keep the order
                ' of _BoundaryPoints, with one-based indices from IndexOf in their IDs.
                For Each _BPunkt As ClsVectorPoint In _BoundaryPoints

                    Dim Index As Integer = _BoundaryPoints.IndexOf(_BPunkt) + 1
                    Dim curSectionCutPlane As ClsSchnittebene = _BPunkt.Schnittebene
                    Dim curVWHit As New ClsVWHit(_BPunkt.Point, curSectionCutPlane.SectionCutVector, "SCHNITTEBENE_" & _ID & "_" & Index) With {.Schnittebene = curSectionCutPlane}
                    Dim smallOuterCircle As ClsCADCircle = Nothing, largeOuterCircle As ClsCADCircle = Nothing
                    If False Then curSectionCutPlane.WriteToPCDAsAutoLineFeature(VWLochmessung.CSVFeature.Cmds.CurrentCommand, curVWHit.ID)

                    ' Jetzt muss getestet werden, ob an der Schnittebene ohne weiteres Fahren in Vektorrichtung erstmal ein Loch mit größerem Radius gemessen wird
                    ' Als nächstes kann dann versucht warden, unabhängig von der Vekorrichtung der Messung ein Loch gemessen werden und die Punkte werden so ausgewählt,
                    ' dass sie im fertigen Teil liegen. Der DurchzugsVektor spiegelt dann nur noch die beiden Kreise.
                    ProcessSectionCutPlane(curVWHit, smallOuterCircle, largeOuterCircle)

                    ' The circles stay Nothing when ProcessSectionCutPlane fails, so one unusable
                    ' section ends the whole call with False, and nothing is stored on
                    ' VWLochmessung.
                    If smallOuterCircle Is Nothing OrElse largeOuterCircle Is Nothing Then Return False

                    Dim BPSmallerCirclePoint As ClsEdgePoint = smallOuterCircle.OuterBoundPoint
                    Dim BPLargerCirclePoint As ClsEdgePoint = largeOuterCircle.OuterBoundPoint
                    Dim BPLargerCircleInnerPoint As ClsEdgePoint = largeOuterCircle.InnerBoundPoint

                    Dim BPSmallerCircle As New ClsVWHit(CType(BPSmallerCirclePoint, Math.SOLLETIX.VectorPoint), "OuterBP_SmallerCircle" & "_" & Index)
                    Dim BPLargerCircle As New ClsVWHit(CType(BPLargerCirclePoint, Math.SOLLETIX.VectorPoint), "OuterBP_BiggerCircle" & "_" & Index)

                    'Die ausgelagerten Klassen müssen normal gesteuert werden: die schauen ohne Vektor!
                    'Die Vektorfestlegung erfolgt nur hier in Abhängigkeit von der Richtung des Steuerungsvektors.

                    BPSmallerCircle.Point += _Distance * BPSmallerCirclePoint.EdgeVektor
                    ' Each point moves along its own edge vector; with _Distance 2, a point moves
                    ' 2 along that vector.
                    BPLargerCircle.Point += _Distance * BPLargerCirclePoint.EdgeVektor

                    Dim p1 As Math.SOLLETIX.VectorPoint = BPSmallerCircle.VP
                    Dim p2 As Math.SOLLETIX.VectorPoint = BPLargerCircle.VP

                    ' With a False flag, the larger circle's point becomes the normal hit and the
                    ' smaller one the flipped hit; with True or an unknown flag, the smaller
                    ' circle's point is the normal hit.
                    If Not IsDefiniertInDurchzugsrichtung Then
                        ' Dieser Testt hat das VorzeichenEndergebnis, deshalb wird er mit Not abgefragt
                        p1 = BPLargerCircle.VP
                        p2 = BPSmallerCircle.VP
                    End If
                    Dim NewHitVWHit As New ClsVWHit(p1, IDAddition & "_" & Index)
                    Dim NewHitVWHitFlipped As New ClsVWHit(p2, IDAddition & "Flipped_" & Index)

                    VWHits.Add(NewHitVWHit)
                    VWHitsFlipped.Add(NewHitVWHitFlipped)
                    PumpUI()

                Next

                ' PierceHitsOnCAD replaces both local lists with pierced lists named by their
                ' SHitsId, and only these pierced lists are stored.
                VWHits = VWHits.PierceHitsOnCAD(VWHits.SHitsId)
                VWHitsFlipped = VWHitsFlipped.PierceHitsOnCAD(VWHitsFlipped.SHitsId)

                If False Then
                    VWHits.Command_WriteVectorPointsToPCD.Execute(CSVFeature)
                    VWHitsFlipped.Command_WriteVectorPointsToPCD.Execute(CSVFeature)
                End If
                ' FEAT, ALGN or LAGEBEST passed here still compute and pierce hits but store them
                ' nowhere.
                Select Case _enumHitTyp

                    Case ENUM_HIT_TYP.VAP
                        VWLochmessung.VapHits = VWHits
                        VWLochmessung.VapHitsFlipped = VWHitsFlipped

                    Case ENUM_HIT_TYP.SURF
                        VWLochmessung.SurfHits = VWHits
                        VWLochmessung.SurfHitsFlipped = VWHitsFlipped
                End Select

                IsDone = True

            Catch ex As Exception
                HasErrorsDuringAccessCAD = True
                Trace.WriteLine(String.Format("{0} - Fehler: {1}", ClassName, ex.Message))
            End Try

            Return IsDone

        End Function


        ''' <summary>
        ''' Diese Funktion ermittelt für das Hole das Innere und das Äußere
        ''' Position der Echt-Feature Pattern-Kreise mit einem VWHit eine Lochmessung
        ''' </summary>
        ''' <param name="_BoundaryPoints">
        ''' Das können sein: 
        ''' 1. VW.Guide.AlignpointPatterns
        ''' 2. Layout.SchnittebenenPattern
        ''' 3. RRFeature.MP...
        ''' </param>
        ''' <param name="_Distance"></param>
        ''' <param name="_enumHitTyp"></param>
        ''' <returns></returns>
        Public Function GetFeatureHitsForPlungedHoles(_BoundaryPoints As ClsVectorPoints, _Distance As Double, _enumHitTyp As ENUM_HIT_TYP) As Boolean

            ' For each boundary point the section cut is sliced, and the inner bound point of the
            ' larger circle becomes both the hit and the flipped hit, after it is moved _Distance
            ' along its edge vector and given the boundary point's vector. For FEAT and ALGN the
            ' method also builds edge points that pair that hit with an outer surface point 2
            ' outside the smaller or the larger circle, chosen by the direction flag. After the
            ' loop both hit lists are pierced on the CAD and stored by type, and FEAT and ALGN
            ' also store their edge points in VWLochmessung.TELRILINEdgePoints.
            Dim IsDone As Boolean = False

            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetFeatureHitsForPlungedHoles")
            Try

                ' Für die Auswertung der Features ist der Flip der Surface unerheblich.
                ' Deshalb wird immer die PierceFeature in Bezug auf die Surface in der Ebene angenommen, nicht in Bezug auf die Durchdringung des Loches
                Dim VWHits = New ClsVWHits(CSVFeature, VWLochmessung.SurfPlaneAtMeasureDepth, "")
                ' Both lists are tied to the measure-depth planes, the flipped one to the flipped
                ' plane, whatever direction the hole is plunged in.
                Dim VWHitsFlipped = New ClsVWHits(CSVFeature, VWLochmessung.SurfPlaneAtMeasureDepthFlipped, "")
                Dim IDAddition As String = String.Empty
                Dim HitsId As String = String.Empty
                Dim HitsIdFlipped As String = String.Empty


                Dim SHitsId As String = String.Empty
                Dim SHitsIdFlipped As String = String.Empty
                ' Für die Schreibung in PCD
                Select Case _enumHitTyp
                    ' LAGEBEST leaves SHitsId empty because its edge-point branch never runs; a
                    ' type outside FEAT, ALGN and LAGEBEST leaves every ID empty, and the final
                    ' Select then stores nothing.
                    Case ENUM_HIT_TYP.FEAT
                        IDAddition = "Feat"
                        HitsId = "FeatHits"
                        HitsIdFlipped = "FeatHitsFlipped"
                        SHitsId = "SurfHits"
                        SHitsIdFlipped = "SurfHitsFlipped"

                    Case ENUM_HIT_TYP.ALGN
                        IDAddition = "AlgnHit"
                        HitsId = "AlignHits"
                        HitsIdFlipped = "AlignHitsFlipped"
                        SHitsId = "AlignSurfHits"
                        SHitsIdFlipped = "AlignSurfHitsFlipped"

                    Case ENUM_HIT_TYP.LAGEBEST
                        IDAddition = "LagebestHit"
                        HitsId = "LagebestHits"
                        HitsIdFlipped = "LagebestHitsFlipped"

                End Select


                ' The lists keep the planes they were built with but take their names from HitsId,
                ' which PierceHitsOnCAD uses below.
                VWHits.CSVFeature = VWLochmessung.CSVFeature : VWHits.SHitsId = HitsId
                VWHitsFlipped.CSVFeature = VWLochmessung.CSVFeature : VWHitsFlipped.SHitsId = HitsIdFlipped

                ' This local has the same name as the VWEdgePoints property. The collected edge
                ' points go to VWLochmessung.TELRILINEdgePoints, and the property of this object is
                ' left untouched.
                Dim VWEdgePoints As New ClsVWEdgePoints
                Dim VWEdgePointsFlipped As New ClsVWEdgePoints

                Dim VWSurfaceHits As New ClsVWHits
                Dim VWSurfaceHitsFlipped As New ClsVWHits


                ' A failed section for any boundary point returns False at once, and the hits
                ' collected so far in the local lists are dropped.
                For Each _BPunkt As ClsVectorPoint In _BoundaryPoints

                    Dim Index As Integer = _BoundaryPoints.IndexOf(_BPunkt) + 1

                    ' Daraus wird die VWLochMessung erzeigt
                    ' Die Bestimmung der Durchzugrichtung obliegt der Meßroutine, die bestimmt, in Abhängigkeit von Messtertzug in zu Mastervektor
                    ' Dieser Durchzugsrichtung, von dieser Oberfläche aus, wird die Lochmessung durchgeführt
                    ' Später wird diese Messung noch einmal unter flip=1 durchgeführt

                    Dim curSectionCutPlane As ClsSchnittebene = _BPunkt.Schnittebene
                    Dim curVWHit As New ClsVWHit(_BPunkt.Point, curSectionCutPlane.SectionCutVector, IsDone & "_SCHNITTEBENE_" & _ID & "_" & Index) With {.Schnittebene = curSectionCutPlane}
                    Dim smallInnerCircle As ClsCADCircle = Nothing, largeInnerCircle As ClsCADCircle = Nothing
                    If False Then curSectionCutPlane.WriteToPCDAsAutoLineFeature(VWLochmessung.CSVFeature.Cmds.CurrentCommand, curVWHit.ID)

                    ' Jetzt muss getestet werden, ob an der Schnittebene ohne weiteres Fahren in Vektorrichtung erstmal ein Loch mit größerem Radius gemessen wird
                    ' Als nächstes kann dann versucht warden, unabhängig von der Vekorrichtung der Messung ein Loch gemessen werden und die Punkte werden so ausgewählt,
                    ' dass sie im fertigen Teil liegen. Der DurchzugsVektor spiegelt dann nur noch die beiden Kreise.
                    ProcessSectionCutPlane(curVWHit, smallInnerCircle, largeInnerCircle)

                    ' As in the surface method, a failed section ends the call with False before
                    ' anything is stored.
                    If smallInnerCircle Is Nothing OrElse largeInnerCircle Is Nothing Then Return False

                    Dim BPLargerCircleInnerPoint As ClsEdgePoint = largeInnerCircle.InnerBoundPoint
                    Dim BPLargerCircleInner As New ClsVWHit(CType(BPLargerCircleInnerPoint, Math.SOLLETIX.VectorPoint), "InnerBP_BiggerCircle" & "_" & Index)
                    ' The point moves by _Distance along the inner point's edge vector, which is
                    ' 0.5 when called from the GetHitsFromCAD methods; the vector is then replaced
                    ' by the boundary point's own vector, so the hit carries the layout direction
                    ' instead of the CAD edge direction.
                    BPLargerCircleInner.Point += _Distance * BPLargerCircleInnerPoint.EdgeVektor
                    BPLargerCircleInner.Vector = _BPunkt.Vector

                    ' Das Inner BP des größeren Kreises wird erstmal knallhart definiert. Dieses ist von Bedeutung bei Bahnsteuerung
                    Dim NewHit As New ClsVWHit(BPLargerCircleInner.VP, IDAddition & "_" & Index)

                    VWHits.Add(NewHit)

                    ' Before piercing, the normal and the flipped hit have the same point and
                    ' vector and differ only in ID.
                    Dim NewHitFlipped As New ClsVWHit(BPLargerCircleInner.VP, IDAddition & "Flipped" & "_" & Index)

                    VWHitsFlipped.Add(NewHitFlipped)

                    PumpUI()
                    ' Erst auswerten, wenn Verarbeitung fertig ist
                    Select Case _enumHitTyp
                        ' The edge-point pairing runs for every boundary point, but only for FEAT
                        ' and ALGN; LAGEBEST produces hits only.
                        Case ENUM_HIT_TYP.FEAT, ENUM_HIT_TYP.ALGN

                            ' Die BP des größeren Kreises müssen ggf. von außen angesteuert werden

                            Dim BPLargerCirclePoint As ClsEdgePoint = largeInnerCircle.OuterBoundPoint
                            Dim BPSmallerCirclePoint As ClsEdgePoint = smallInnerCircle.OuterBoundPoint

                            Dim BPSmallerCircleOuter As New ClsVWHit(BPSmallerCirclePoint.VP, "OuterBP_SmallerCircle" & "_" & Index)
                            Dim BPLargerCircleOuter As New ClsVWHit(BPLargerCirclePoint.VP, "OuterBP_BiggerCircle" & "_" & Index)
                            ' Die Bp von außen je nach Fertigungsart anfahren - Prehit
                            BPSmallerCircleOuter.Point += 2 * BPSmallerCirclePoint.EdgeVektor ' 2 PCD
                            ' Both outer points move 2 along their edge vectors whatever _Distance
                            ' is.
                            BPLargerCircleOuter.Point += 2 * BPLargerCirclePoint.EdgeVektor ' 2 PCD

                            Dim VectorEdgePoints As New ClsVectorPoint(BPSmallerCircleOuter.VP, SHitsId & "_" & Index)
                            Dim VectorEdgePointsFlipped As New ClsVectorPoint(BPLargerCircleOuter.VP, SHitsIdFlipped & "_" & Index)

                            Dim VWHitsVectorEdgePoints = New ClsVWHit(BPSmallerCircleOuter.VP, VectorEdgePoints.ID)
                            Dim VWHitsVectorEdgePointsFlipped = New ClsVWHit(BPLargerCircleOuter.VP, VectorEdgePointsFlipped.ID)

                            ' Same swap rule as for the surface hits: only a False flag puts the
                            ' larger circle's outer point into the normal edge point and the
                            ' smaller one into the flipped edge point.
                            If Not IsDefiniertInDurchzugsrichtung Then
                                ' Dieser Testt hat das VorzeichenEndergebnis, deshalb wird er mit Not abgefragt
                                VectorEdgePoints = New ClsVectorPoint(BPLargerCircleOuter.VP, SHitsId & "_" & Index)
                                VectorEdgePointsFlipped = New ClsVectorPoint(BPSmallerCircleOuter.VP, SHitsIdFlipped & "_" & Index)

                                VWHitsVectorEdgePoints = New ClsVWHit(BPLargerCircleOuter.VP, VectorEdgePoints.ID)
                                VWHitsVectorEdgePointsFlipped = New ClsVWHit(BPSmallerCircleOuter.VP, VectorEdgePointsFlipped.ID)
                            End If

                            ' Die Vektorpunkte der Surface liegen nicht nur nicht auf der Achse des Features (kleinere Schnittkreise),
                            ' die Vektorpunkte liegen auch nicht auf der S-Ebene der Surface. Sie ruhen also im Moment in der Mess-AchsEbene.
                            Dim NewVWEdgePoint As New ClsVWEdgePoint() With {.HitOnSurface = VectorEdgePoints}
                            ' The feature side of each edge point is built from NewHit.VP inside
                            ' the loop, before the hit lists are pierced after the loop.
                            NewVWEdgePoint.HitOnFeature = New ClsVectorPoint(NewHit.VP, HitsId & "_" & Index)

                            Dim NewVWEdgePointFlipped As New ClsVWEdgePoint() With {.HitOnSurface = VectorEdgePointsFlipped}
                            NewVWEdgePointFlipped.HitOnFeature = New ClsVectorPoint(NewHitFlipped.VP, HitsIdFlipped & "_" & Index)

                            VWEdgePoints.Add(NewVWEdgePoint)
                            VWEdgePointsFlipped.Add(NewVWEdgePointFlipped)


                            VWSurfaceHits.Add(VWHitsVectorEdgePoints)
                            VWSurfaceHitsFlipped.Add(VWHitsVectorEdgePointsFlipped)

                    End Select

                Next

                ' Nach der Projektion befinden sich alle Punkte auf der Surface
                ' Und liegen alle am Mantel
                VWHits = VWHits.PierceHitsOnCAD(VWHits.SHitsId)
                VWHitsFlipped = VWHitsFlipped.PierceHitsOnCAD(VWHitsFlipped.SHitsId)
                ' TELRILINEdgePoints is created only when missing, so an existing object keeps the
                ' parts that other hit types set earlier.
                If VWLochmessung.TELRILINEdgePoints Is Nothing Then VWLochmessung.TELRILINEdgePoints = New ClsVWEdgePoints

                ' Only FEAT also sets FeatureHitsAtMeasureDepth, and it uses the same list objects
                ' as FeatHits, so a change through one name is seen through the other.
                Select Case _enumHitTyp

                    Case ENUM_HIT_TYP.FEAT
                        VWLochmessung.FeatureHitsAtMeasureDepth = VWHits
                        VWLochmessung.FeatureHitsAtMeasureDepthFlipped = VWHitsFlipped

                        VWLochmessung.FeatHits = VWHits
                        VWLochmessung.FeatHitsFlipped = VWHitsFlipped

                        VWLochmessung.TELRILINEdgePoints.TELRILINEdgePoints = VWEdgePoints
                        VWLochmessung.TELRILINEdgePoints.TELRILINEdgePointsFlipped = VWEdgePointsFlipped

                    Case ENUM_HIT_TYP.ALGN
                        VWLochmessung.AlignHits = VWHits
                        VWLochmessung.AlignHitsFlipped = VWHitsFlipped

                        VWLochmessung.AlignSurfHits = VWSurfaceHits
                        VWLochmessung.AlignSurfHitsFlipped = VWSurfaceHitsFlipped

                        VWLochmessung.TELRILINEdgePoints.TELRILINEdgePointsAlign = VWEdgePoints
                        VWLochmessung.TELRILINEdgePoints.TELRILINEdgePointsAlignFlipped = VWEdgePointsFlipped

                    Case ENUM_HIT_TYP.LAGEBEST
                        VWLochmessung.LagebestHits = VWHits
                        VWLochmessung.LagebestHitsFlipped = VWHitsFlipped

                End Select

                IsDone = True

            Catch ex As Exception
                HasErrorsDuringAccessCAD = True
                Trace.WriteLine(String.Format("{0} - Fehler: {1}", ClassName, ex.Message))
            End Try

            Return IsDone

        End Function

        ''' <summary>
        ''' Creates one section-cut hit per vector point, carrying its Schnittebene, and runs
        ''' ProcessSectionCutPlane on each so that the hit gets its CAD polylines. The circles found
        ''' are discarded, and a failed section does not stop the loop, so the returned list holds
        ''' every hit, sliced or not. IDs are SCHNITTEBENE_ plus _ID plus a one-based index.
        ''' </summary>
        Public Function GetSectionCutPlanes(_VPs As ClsVectorPoints, _ID As String) As ClsVWHits

            ' Diese Funktion ermittelt für das Hole das Innere und das Äußere
            Dim VWHits = New ClsVWHits
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "GetSurfaceHits")
            Try

                For Each IP As ClsVectorPoint In _VPs

                    Dim Index As Integer = _VPs.IndexOf(IP) + 1
                    Dim curSchnittebene = IP.Schnittebene

                    Dim curVWHit As New ClsVWHit(IP.Point, curSchnittebene.SectionCutVector, "SCHNITTEBENE_" & _ID & "_" & Index) With {.Schnittebene = curSchnittebene}
                    VWHits.Add(curVWHit)

                    Dim largeOuterCircle As ClsCADCircle = Nothing, smallOuterCircle As ClsCADCircle = Nothing
                    ProcessSectionCutPlane(curVWHit, largeOuterCircle, smallOuterCircle)

                Next

                Return VWHits
            Catch ex As Exception
                HasErrorsDuringAccessCAD = True
                Trace.WriteLine(String.Format("{0} - Fehler: {1}", ClassName, ex.Message))
            End Try
            Return VWHits
        End Function

        Public Function GetSurfaceBoundaryPointsFromFeatureBoundaryPoints() As ClsVectorPoints


            '  Diese Punkte haben ihre EdgeVektoren nach Innen. Sie werden in der Bohrung bestimmt. Das sind die BP für die ProbeRadiusKorrektur der Oberfläche
            Dim VectorPoints As New ClsVectorPoints
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetSurfaceBoundaryPointsFromFeatureBoundaryPoints")
            Try

                ' Each feature boundary point is cloned and the clone's vector is negated, which
                ' gives points at the same positions facing the opposite way; the result is
                ' returned, not stored on VWLochmessung.
                For Each VectorPoint As Math.SOLLETIX.VectorPoint In VWLochmessung.FeatHitsBP

                    Dim NewItem As Math.SOLLETIX.VectorPoint = CType(VectorPoint.Clone(), Math.SOLLETIX.VectorPoint)
                    NewItem.Vector *= -1.0
                    VectorPoints.Add(NewItem)

                Next

                Return VectorPoints
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VectorPoints
        End Function

        ''' <summary>
        ''' For each align boundary point, a line along the feature normal that starts 2 back from
        ''' the point, against its vector, is intersected with SurfPlane and SurfPlaneFlipped, which
        ''' gives the align surface hit and its flipped twin. As in GetSurfaceHits, each boundary
        ''' point moves onto SurfPlane and its vector is reset to point from its surface hit toward
        ''' it, so AlignHitsBP changes. AlignSurfHits and AlignSurfHitsFlipped are appended to, not
        ''' cleared.
        ''' </summary>
        Public Function GetAlignmentSurfaceHits() As Boolean
            Dim IsDone As Boolean = False

            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetAlignmentSurfaceHits")
            Try

                For Each VWHit As Math.SOLLETIX.VectorPoint In VWLochmessung.AlignHitsBP
                    Dim Index As Integer = VWLochmessung.AlignHitsBP.IndexOf(VWHit) + 1

                    ' Es wird die Surface hinter der Feature-Pattern-Hitserstellt
                    Dim curLine As New Math.SOLLETIX.Line(VWHit.Point - (2 * VWHit.Vector), FeatureNormalVector)
                    ' curLine above still uses the original point, so it has to be built before
                    ' the point is replaced on the next line.
                    Dim PierceLine As New Math.SOLLETIX.Line(VWHit.Point, FeatureNormalVector)
                    VWHit.Point = PierceLine.Intersect(VWLochmessung.SurfPlane)
                    ' Tatsächlich steht der anguckende Aligning-Realsensor nicht auf der UK der Tasche, sondern prallt vorher an die Schnittkante mit dem Quader.
                    ' Diese Lage ist ein wenig kniffelig zu begreifen, deshalb hier der Text:
                    ' Der Zu wird auf den theoretischen Probe-Radius bezogen. Dieser ist deshalb bei einer 3 mm-Fräse auch immer 3 mm! Verändert wird der Abstand Czu über den PreHit.
                    ' Beim Messen muss der Probe-Radius aber im Trav berücksichtigt werden. Der reale Probe-Radius wird später etwas kleiner sein und muss im Trav also berücksichtigt werden.
                    ' Vom theoretischen Zu wird also im Folgenden erst einmal der theoretische Probe-Radius abgezogen. 
                    ' Später wird die Prehit etwas zu dem theoretischen Zu addiert, der nun größer als der theoretische Probe-Radius ist. 

                    Dim NewVWHit As New ClsVWHit()
                    NewVWHit.VP.Point = curLine.Intersect(VWLochmessung.SurfPlane)
                    NewVWHit.VP.Vector = VWLochmessung.SurfPlane.Vector
                    NewVWHit.ID = "AlignSurfHits_" & Index
                    VWLochmessung.AlignSurfHits.Add(NewVWHit)

                    ' Reset only after the surface hit exists, because the new vector runs from
                    ' that hit to the moved boundary point.
                    VWHit.Vector = (VWHit.Point - NewVWHit.VP.Point).ToVector.Normalize


                    Dim NewVWHitFlipped As New ClsVWHit()
                    NewVWHitFlipped.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneFlipped)
                    NewVWHitFlipped.VP.Vector = VWLochmessung.SurfPlaneFlipped.Vector
                    NewVWHitFlipped.ID = "AlignSurfHitsFlipped_" & Index
                    VWLochmessung.AlignSurfHitsFlipped.Add(NewVWHitFlipped)

                Next

                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return IsDone

        End Function

        ''' <summary>
        ''' Adds to the existing SurfHitsNullEins lists, for each surface boundary point, a hit 0.1
        ''' behind it on SurfPlane and one on SurfPlaneFlipped. It returns True even when one of the
        ''' two calls fails, because GetHitsNullEinsBehindBoundary catches its own errors.
        ''' </summary>
        Public Function GetSurfaceHitsNullEinsToPierceFeatureBoundaryHits() As Boolean

            ' Die besten Positionen für diese Messung sind Hits-Pattern   
            ' Diese müssen nun berechnet werden
            ' Es werden also die Punkte hinter den HitsBPunkten ermittelt
            ' Sind diese tatsächlich genau auf dieser, dann sind sie in dem nullten Momentanmessdurchgang auch identisch

            Dim IsDone As Boolean = False

            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetSurfaceHitsNullEinsToPierceFeatureBoundaryHits")
            Try

                GetHitsNullEinsBehindBoundary(VWLochmessung.SurfHitsBP, VWLochmessung.SurfHitsNullEins, VWLochmessung.SurfPlane, "SurfHitsNullEins")
                GetHitsNullEinsBehindBoundary(VWLochmessung.SurfHitsBP, VWLochmessung.SurfHitsNullEinsFlipped, VWLochmessung.SurfPlaneFlipped, "SurfHitsNullEinsFlipped")

                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return IsDone

        End Function

        ''' <summary>
        ''' Projects every hit onto the given plane and keeps its vector; the new IDs are sHitID
        ''' plus the zero-based position of the hit in the input list.
        ''' </summary>
        Public Function GetHitsInPlane(SurfaceHitsInDistancePlane As Math.SOLLETIX.Plane, VWHits As ClsVWHits, sHitID As String) As ClsVWHits

            Dim NewVWHits As New ClsVWHits(CSVFeature, SurfaceHitsInDistancePlane, "SurfaceHitsInDistancePlane")
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "GetHitsInPlane")
            Try

                Dim VP1 As New Math.SOLLETIX.Point
                Dim VP2 As New Math.SOLLETIX.Point

                NewVWHits.Plane = SurfaceHitsInDistancePlane

                For Each SurfaceHit As ClsVWHit In VWHits
                    VP1 = SurfaceHit.Point.ProjectToPlane(SurfaceHitsInDistancePlane)


                    NewVWHits.Add(New ClsVWHit(VP1, SurfaceHit.Vector, sHitID & "_" & VWHits.IndexOf(SurfaceHit)))
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return NewVWHits
        End Function

        ''' <summary>
        ''' Same placement as the surface version, but for AlignHitsBP into AlignHitsNullEins and
        ''' its flipped list, and it also returns True when the helper fails internally.
        ''' </summary>
        Public Function GetAlignHitsNullEinsToPierceFeatureBoundaryHits() As Boolean

            ' Hier wird kein Zu abgezogen
            ' Im Trav wird NICHT zu = theoProbeRad addiert
            ' Es kann teoriFehlerZu = 0 angenommen werden
            ' Als Folge dürfen die Punkte keine Prehit und / oder ProbeRadiusKorrektur erfahren

            Dim IsDone As Boolean = False

            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetAlignHitsNullEinsToPierceFeatureBoundaryHits")
            Try

                GetHitsNullEinsBehindBoundary(VWLochmessung.AlignHitsBP, VWLochmessung.AlignHitsNullEins, VWLochmessung.SurfPlane, "AlignHitsNullEins")
                GetHitsNullEinsBehindBoundary(VWLochmessung.AlignHitsBP, VWLochmessung.AlignHitsNullEinsFlipped, VWLochmessung.SurfPlaneFlipped, "AlignHitsNullEinsFlipped")


                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return IsDone

        End Function

        ''' <summary>
        ''' Same placement for LagebestHitsBP into LagebestHitsNullEins and its flipped list; errors
        ''' are handled inside the helper and this method still returns True.
        ''' </summary>
        Public Function GetLagebestHitsNullEinsToPierceFeatureBoundaryHits() As Boolean

            ' Die besten Positionen für diese Messung sind Hits-Pattern   
            ' Diese müssen nun berechnet werden
            ' Es werden also die Punkte hinter den HitsBPunkten ermittelt
            ' Sind diese tatsächlich genau auf dieser, dann sind sie in dem nullten Momentanmessdurchgang auch identisch

            Dim IsDone As Boolean = False

            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetLagebestHitsNullEinsToPierceFeatureBoundaryHits")
            Try

                GetHitsNullEinsBehindBoundary(VWLochmessung.LagebestHitsBP, VWLochmessung.LagebestHitsNullEins, VWLochmessung.SurfPlane, "LagebestHitsNullEins")
                GetHitsNullEinsBehindBoundary(VWLochmessung.LagebestHitsBP, VWLochmessung.LagebestHitsNullEinsFlipped, VWLochmessung.SurfPlaneFlipped, "LagebestHitsNullEinsFlipped")


                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return IsDone

        End Function

        ' Für alle Hitsnullpunkte müssen unter Berücksichtigung ihrer VAPs die Schritte gefahren werden.
        Public Function GetVAPHits(Dist As Double) As ClsVWHits
            ' Rebuilds VapHits from VapBP: each VAP hit lies where a line along the feature
            ' normal, started Dist along the boundary point's vector, meets SurfPlane, and
            ' IntersectAsVectorPoint supplies its vector. As in GetSurfaceHits, the boundary point
            ' moves onto SurfPlane and its vector is reset toward it, so VapBP changes. VapHits is
            ' cleared outside the Try, while VapHitsFlipped is appended to without being cleared.
            Dim VWHits As ClsVWHits = VWLochmessung.VapHits
            VWHits.Clear()
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "GetVAPHits")
            Try
                For Each VWHit As Math.SOLLETIX.VectorPoint In VWLochmessung.VapBP
                    Dim Index As Integer = VWLochmessung.VapBP.IndexOf(VWHit) + 1
                    Dim curLine As New Math.SOLLETIX.Line(VWHit.Point + Dist * VWHit.Vector, FeatureNormalVector)
                    Dim PierceLine As New Math.SOLLETIX.Line(VWHit.Point, FeatureNormalVector)
                    ' The boundary point is moved only after curLine has taken the original
                    ' position.
                    VWHit.Point = PierceLine.Intersect(VWLochmessung.SurfPlane)
                    Dim PointLine As New Line(VWHit.Point, FeatureNormalVector)


                    Dim NewVWHit As New ClsVWHit()
                    NewVWHit.VP = curLine.IntersectAsVectorPoint(VWLochmessung.SurfPlane)
                    NewVWHit.ID = "Vap_" & Index
                    VWHits.Add(NewVWHit)

                    ' Reset after the VAP hit exists, so the vector points from that hit to the
                    ' moved boundary point.
                    VWHit.Vector = (VWHit.Point - NewVWHit.VP.Point).ToVector.Normalize

                    Dim NewVWHitFlipped As New ClsVWHit()
                    NewVWHitFlipped.VP = curLine.IntersectAsVectorPoint(VWLochmessung.SurfPlaneFlipped)
                    NewVWHitFlipped.ID = "VapFlipped_" & Index
                    VWLochmessung.VapHitsFlipped.Add(NewVWHitFlipped)


                Next

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VWHits
        End Function

        ''' <summary>
        ''' Rebuilds FeatHits from FeatHitsBP. A line along the feature normal through each boundary
        ''' point is intersected with the measure-depth plane and with its flipped twin, and each
        ''' hit keeps the boundary point's vector. FeatHits and FeatureHitsAtMeasureDepth receive
        ''' the same hit objects.
        ''' </summary>
        Public Function GetFeatHits() As ClsVWHits

            Dim VWHits As ClsVWHits = VWLochmessung.FeatHits
            VWHits.Clear()
            ' The null-conditional Clear tolerates missing lists, but the Add calls in the loop do
            ' not, so both FeatureHitsAtMeasureDepth lists must exist before this call, or the
            ' loop ends in the warning.
            VWLochmessung.FeatureHitsAtMeasureDepth?.Clear()
            VWLochmessung.FeatureHitsAtMeasureDepthFlipped?.Clear()
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "GetFeatHits")
            Try
                Dim Ref As New Math.SOLLETIX.Line(FeatureCenter, FeatureNormalVector)
                For Each VWHit As Math.SOLLETIX.VectorPoint In VWLochmessung.FeatHitsBP
                    Dim Index As Integer = VWLochmessung.FeatHitsBP.IndexOf(VWHit) + 1
                    Dim curLine As New Math.SOLLETIX.Line(VWHit.Point, FeatureNormalVector)
                    Dim NewVWHit As New ClsVWHit() With {.ID = "Feat_" & Index}
                    ' Unlike GetSurfaceHits, the boundary point is not moved and the line starts
                    ' at the point itself, with no spacer.
                    NewVWHit.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneAtMeasureDepth)
                    NewVWHit.VP.Vector = VWHit.Vector
                    VWLochmessung.FeatureHitsAtMeasureDepth.Add(NewVWHit)
                    VWHits.Add(NewVWHit)

                    Dim NewVWHitFlipped As New ClsVWHit() With {.ID = "FeatFlipped_" & Index}
                    NewVWHitFlipped.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneAtMeasureDepthFlipped)
                    NewVWHitFlipped.VP.Vector = VWHit.Vector
                    VWLochmessung.FeatureHitsAtMeasureDepthFlipped.Add(NewVWHitFlipped)

                Next
                Return VWHits
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VWHits
        End Function

        ''' <summary>
        ''' Align version of GetFeatHits: hits on the measure-depth planes through each align
        ''' boundary point along the feature normal, keeping the point's vector, with IDs AlgnHit_
        ''' and AlgnHitFlipped_ and one-based indices. AlignHitsFlipped must exist, because only its
        ''' Clear is null-conditional.
        ''' </summary>
        Public Function GetAlignHits() As ClsVWHits

            Dim VWHits As ClsVWHits = VWLochmessung.AlignHits
            VWHits.Clear()
            VWLochmessung.AlignHitsFlipped?.Clear()
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetAlignHits")
            Try
                Dim Ref As New Math.SOLLETIX.Line(FeatureCenter, FeatureNormalVector)
                For Each VWHit As Math.SOLLETIX.VectorPoint In VWLochmessung.AlignHitsBP
                    Dim Index As Integer = VWLochmessung.AlignHitsBP.IndexOf(VWHit) + 1
                    Dim curLine As New Math.SOLLETIX.Line(VWHit.Point, FeatureNormalVector)
                    Dim NewVWHit As New ClsVWHit() With {.ID = "AlgnHit_" & Index} ' Ursprünglich "Align_"
                    NewVWHit.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneAtMeasureDepth)
                    NewVWHit.VP.Vector = VWHit.Vector
                    VWLochmessung.AlignHits.Add(NewVWHit)

                    Dim NewVWHitFlipped As New ClsVWHit() With {.ID = "AlgnHitFlipped_" & Index}
                    NewVWHitFlipped.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneAtMeasureDepthFlipped)
                    NewVWHitFlipped.VP.Vector = VWHit.Vector
                    VWLochmessung.AlignHitsFlipped.Add(NewVWHitFlipped)

                Next
                Return VWHits
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return VWHits
        End Function

        ''' <summary>
        ''' Builds the Lagebest hits on the position-detection plane and on its flipped twin. Each
        ''' boundary point is first cloned into LagebestHitsCALC. A line along the feature normal
        ''' through the point is then intersected with the plane, and the point's vector is
        ''' projected into a plane through the hit. LagebestHits, LagebestHitsFlipped and
        ''' LagebestHitsCALC are appended to, not cleared.
        ''' </summary>
        Public Function GetLageBestHits() As Boolean
            Dim IsDone As Boolean = False
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetLageBestHits")
            Try
                Dim PlaneCopy As Math.SOLLETIX.Plane = Nothing

                For Each VWHit As Math.SOLLETIX.VectorPoint In VWLochmessung.LagebestHitsBP

                    ' The clone added to LagebestHitsCALC keeps the boundary point as it was; the
                    ' loop itself does not change the original point.
                    Dim Index As Integer = VWLochmessung.LagebestHitsBP.IndexOf(VWHit) + 1

                    ' Es wird die Surface hinter der Feature-Pattern-Hitserstellt
                    VWLochmessung.LagebestHitsCALC.Add(CType(VWHit.Clone(), Math.SOLLETIX.VectorPoint))

                    ' Das Messfeature wird an der MFerenzebene abgefragt.
                    Dim curLine As New Math.SOLLETIX.Line(VWHit.Point, FeatureNormalVector)

                    Dim NewVWHit As New ClsVWHit() With {.ID = "LagebestHits_" & Index}
                    NewVWHit.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung)


                    ' Die Flags bestimmen später den Anflug von oben, unten, links und rechts
                    ' So ist die Messung darauf schon vorbereitet
                    ' Und die IstFlags werden nur in Abhängigkeit von der Prüfung durchgedreht
                    PlaneCopy = New Math.SOLLETIX.Plane(NewVWHit.VP.Point, VWLochmessung.SurfPlaneAtMeasureDepthLageErkennung.Vector, "")
                    NewVWHit.VP.Vector = VWHit.Vector.ProjectIntoPlane(PlaneCopy)
                    VWLochmessung.LagebestHits.Add(NewVWHit)

                    Dim NewVWHitFlipped As New ClsVWHit() With {.ID = "LagebestHitsFlipped_" & Index}
                    NewVWHitFlipped.VP.Point = curLine.Intersect(VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped)
                    PlaneCopy = New Math.SOLLETIX.Plane(NewVWHit.VP.Point, VWLochmessung.SurfPlaneAtMeasureDepthLageErkennungFlipped.Vector, "")
                    NewVWHitFlipped.VP.Vector = VWHit.Vector.ProjectIntoPlane(PlaneCopy)
                    VWLochmessung.LagebestHitsFlipped.Add(NewVWHitFlipped)

                Next
                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return IsDone
        End Function

        ''' <summary>
        ''' Two marker commands are inserted behind the command ID_SK, the first named
        ''' SchreibeFeatureMessungFlipDependent_ plus the feature ID. The sequence is written from
        ''' behind the begin marker: central move, VAP point, Lagebest points, a move, Istebene 1
        ''' points, a move, feature points at measure depth, and a final move. Prehit and retract
        ''' are raised to their maximum around the Lagebest and feature points and restored
        ''' afterwards. The command found again by the end marker's UID is returned, or Nothing
        ''' after a warning when Cmds or the _SK command is missing.
        ''' </summary>
        Public Function SchreibeFeatureMessungFlipDependent() As PCDLRN.Command
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "SchreibeFeatureMessungFlipDependent")
            Dim _newcmd As PCDLRN.Command = Nothing
            Dim ret As PCDLRN.Command
            Try
                If CSVFeature.Cmds Is Nothing Then
                    Throw New Exception("CSVFeature.Cmds Is Nothing")
                End If
                With CSVFeature.Cmds

                    ret = .CurrentCommand
                    Dim UIDAfterInsertionPoint As New ClsUID(ret)
                    .InsertionPointAfter(ret)

                    Dim UIDBegin As New ClsUID
                    Dim UIDEnde As New ClsUID
                    ' The _SK command of this feature is the anchor for insertion; without it the
                    ' method throws into its own warning before anything is written.
                    Dim SKCommand = .Item(CSVFeature.ID & "_SK")
                    If SKCommand Is Nothing Then
                        Throw New Exception(CSVFeature.ID & "_SK not found")
                    End If
                    SKCommand.Prev()
                    .InsertionPointAfter(SKCommand)

                    Dim BeginCommand = .Add(CType(752, OBTYPE), True)

                    ' Begin and end markers are kept as ClsUID, so they can be found again by UID
                    ' after other commands have been inserted around them.
                    UIDBegin = New ClsUID(BeginCommand)

                    Dim EndeCommand = .Add(CType(753, OBTYPE), True)
                    UIDEnde = New ClsUID(EndeCommand)
                    BeginCommand.ID = "SchreibeFeatureMessungFlipDependent_" & CSVFeature.ID

                    ' Beginn des Anbewegungszyklus 
                    ret = UIDBegin.FindCommandAndPositionCursorBehindIt

                    ' Moves must already be set before this call; the same central move is written
                    ' before and after each group of points.
                    Moves.GetCentralMoveToApproachFeatureFlipDependent.WriteMoveCommand(ret)

                    ' Anfahren VAP in der aktuellen Lochrichtung

                    Dim curVwVapFeedback As ClsVWHit = VWLochmessung.GetVAPFlipDependent
                    ' When no VAP exists for the current flip, no point is written, but the
                    ' following move still is.
                    curVwVapFeedback?.SchreibeVectorpunkt(ret)
                    Moves.GetCentralMoveToApproachFeatureFlipDependent.WriteMoveCommand(ret)

                    ' Anfahren LagebestPunkte in Ebene des Messfeatures
                    CSVFeature.Schreibe.PrehitRetract.ResetPrehitAndRetractToMaxValues(ret)
                    ' ResetPrehitAndRetractToMaxValues and SetPrehitAndRetractToPreviousValues
                    ' come in pairs around the Lagebest group and the feature group; a group moved
                    ' between such a pair gets the maximum values too.
                    Dim curVwHits As ClsVWHits = VWLochmessung.GetLageBestHitsFlipDependent

                    For Each hit As ClsVWHit In curVwHits
                        hit.SchreibeVectorpunkt(ret)
                    Next

                    ' Anfahren Istebene 1
                    CSVFeature.Schreibe.PrehitRetract.SetPrehitAndRetractToPreviousValues(ret)

                    Moves.GetCentralMoveToApproachFeatureFlipDependent.WriteMoveCommand(ret)

                    Dim curIstEbene1Hits As ClsVWHits = VWLochmessung.GetIstebene1HitsFlipDependent()
                    For Each IstEbene1Hit As ClsVWHit In curIstEbene1Hits
                        IstEbene1Hit.SchreibeVectorpunkt(ret)
                    Next

                    Moves.GetCentralMoveToApproachFeatureFlipDependent.WriteMoveCommand(ret)

                    ' Anfahren Messpunkte
                    CSVFeature.Schreibe.PrehitRetract.ResetPrehitAndRetractToMaxValues(ret)
                    Dim FeatureHitsAtMeasureDepth = VWLochmessung.GetFeatureHitsAtMeasureDepthFlipDependent
                    For Each FeatureHit As ClsVWHit In FeatureHitsAtMeasureDepth
                        FeatureHit.SchreibeVectorpunkt(ret)
                    Next
                    CSVFeature.Schreibe.PrehitRetract.SetPrehitAndRetractToPreviousValues(ret)
                    Moves.GetCentralMoveToApproachFeatureFlipDependent.WriteMoveCommand(ret)

                    ret = UIDBegin.FindCommandAndPositionCursorBehindIt
                    ret.SetToggleString(1, CType(136, ENUM_FIELD_TYPES), 0)

                    ret = UIDEnde.FindCommandAndPositionCursorBehindIt

                    _newcmd = ret

                End With
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return _newcmd
        End Function
        ''' <summary>
        ''' Pierces each hit along its reversed vector and collects the results in a list tied to
        ''' Plane, with IDs of sPlaneID plus the zero-based position. On the first miss,
        ''' CADIntersectLine has already shown its warning and this overload returns Nothing, which
        ''' discards the hits found so far.
        ''' </summary>
        Public Function PierceHitsByLine(Plane As Math.SOLLETIX.Plane, VWHits As ClsVWHits, sPlaneID As String) As ClsVWHits
            Dim NewVwHits As New ClsVWHits(CSVFeature, Plane, "PierceHitsByLine")
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "PierceHitsByLine")
            Try
                For Each VWHit As ClsVWHit In VWHits
                    Dim Index As Integer = VWHits.IndexOf(VWHit)
                    Dim NewVWHit As New ClsVWHit
                    NewVWHit = CADIntersectLine(VWHit, True, CType(1, PCDLRN.ENUM_CAD_VECTOR_OPTION), CType(0, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION), Nothing)
                    If NewVWHit Is Nothing Then
                        Return Nothing
                    End If
                    NewVWHit.ID = sPlaneID & "_" & Index

                    NewVwHits.Add(NewVWHit)
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return NewVwHits
        End Function

        ''' <summary>
        ''' Pierce without a plane; a miss is not checked here, so the Nothing result makes the ID
        ''' assignment throw, the warning appears, and the hits found before the miss are returned.
        ''' </summary>
        Public Function PierceHitsByLine(VWHits As ClsVWHits, sHitsID As String) As ClsVWHits
            Dim NewVwHitsSameCADHandle As New ClsVWHits With {.CSVFeature = CSVFeature, .SHitsId = sHitsID}
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "PierceHitsByLine")
            Try
                For Each VWHit As ClsVWHit In VWHits
                    Dim Index As Integer = VWHits.IndexOf(VWHit)
                    Dim NewVWHit As New ClsVWHit
                    NewVWHit = CADIntersectLine(VWHit, True, CType(1, PCDLRN.ENUM_CAD_VECTOR_OPTION), CType(0, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION), Nothing)
                    NewVWHit.ID = sHitsID & "_" & Index
                    NewVwHitsSameCADHandle.Add(NewVWHit)
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return NewVwHitsSameCADHandle
        End Function


        ''' <summary>
        ''' Same as the plane overload of PierceHitsByLine except that the surface boundary option
        ''' is 2 instead of 0; IDs and the Nothing result on a miss behave the same way.
        ''' </summary>
        Public Function PierceBoundaryPointsByLine(Plane As Math.SOLLETIX.Plane, VWHits As ClsVWHits, sPlaneID As String) As ClsVWHits
            Dim NewVwHits As New ClsVWHits(CSVFeature, Plane, "PierceBoundaryPointsByLine")
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "PierceBoundaryPointsByLine")
            Try
                For Each VWHit As ClsVWHit In VWHits
                    Dim Index As Integer = VWHits.IndexOf(VWHit)
                    Dim NewVWHit As New ClsVWHit
                    NewVWHit = CADIntersectLine(VWHit, True, CType(1, PCDLRN.ENUM_CAD_VECTOR_OPTION), CType(2, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION), Nothing)
                    If NewVWHit Is Nothing Then
                        Return Nothing
                    End If
                    NewVWHit.ID = sPlaneID & "_" & Index

                    NewVwHits.Add(NewVWHit)
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return NewVwHits
        End Function

        ''' <summary>
        ''' No-plane variant with boundary option 2; as in PierceHitsByLine, a miss ends the loop in
        ''' the warning and returns the hits gathered so far.
        ''' </summary>
        Public Function PierceBoundaryPointsByLine(VWHits As ClsVWHits, sHitsID As String) As ClsVWHits
            Dim NewVwHits As New ClsVWHits With {.CSVFeature = CSVFeature, .SHitsId = sHitsID}
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "PierceBoundaryPointsByLine")
            Try
                For Each VWHit As ClsVWHit In VWHits
                    Dim Index As Integer = VWHits.IndexOf(VWHit)
                    Dim NewVWHit As New ClsVWHit
                    NewVWHit = CADIntersectLine(VWHit, True, CType(1, PCDLRN.ENUM_CAD_VECTOR_OPTION), CType(2, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION), Nothing)
                    NewVWHit.ID = sHitsID & "_" & Index
                    NewVwHits.Add(NewVWHit)
                Next
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return NewVwHits
        End Function

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="VWHitItem"></param>
        ''' <param name="_vectorOption">
        ''' SetCad darf nicht aufgerufen werden, denn der CADVector wird über den letzten Punkt hinaus verlängert.
        ''' Er soll aber genauso lang wie angegeben bleiben 
        ''' </param>
        ''' <param name="_surfaceBoundaryOption"></param>
        ''' <returns></returns>
        Public Function CADIntersectLine(VWHitItem As ClsVWHit, IsThrowExceptionOnCADHitMissed As Boolean, _vectorOption As PCDLRN.ENUM_CAD_VECTOR_OPTION,
                                         _surfaceBoundaryOption As PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION, Optional _HitID As String = Nothing) As ClsVWHit
            ' Casts one line through the CAD model and returns the hit as a new ClsVWHit with the
            ' CAD handle attached. The line starts at the hit's point, runs along the reverse of
            ' its vector, and uses the version-dependent geometry filter and a slice-all
            ' intersection. A primary result is kept as found, a secondary result is dropped when
            ' X, Y or Z is exactly 0, and any other result counts as a miss. With
            ' IsThrowExceptionOnCADHitMissed set, a miss shows the coordinates in a warning, sets
            ' HasErrorsDuringAccessCAD and returns Nothing; without it, Nothing is returned
            ' silently.
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "CADIntersectLine")
            Dim PP As New ClsVWHit
            Try
                If CSVFeature.Cmds Is Nothing Then
                    Throw New Exception("CSVFeature.Cmds")
                End If
                Dim PC As PCDLRN.PartProgram = CSVFeature.Cmds.Parent
                ' PC.Parent.Parent is used as the PC-DMIS application, and only its version is
                ' read, in GetCADGeometryFilter.
                Dim PCD As PCDLRN.Application = PC.Parent.Parent
                Dim CM As PCDLRN.CadModel = PC.CadModel
                Dim CADHandle As PCDLRN.CadHandle = CM.GetEmptyCadHandle
                Dim ret As PCDLRN.ENUM_CAD_RESULT
                Dim FilterFlag As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS = Me.GetCADGeometryFilter(PCD, CType(4, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS))
                Dim FC As Math.SOLLETIX.Point = VWHitItem.Point
                Dim FV As Math.SOLLETIX.Vektor3 = VWHitItem.Vector
                ' Without _HitID the miss message shows an empty ID, and the hit keeps the ID a
                ' new ClsVWHit starts with.
                Dim _HitItemID As String = If(_HitID, String.Empty)

                ' So wird nicht der Mantel als solcher durchdrungen. Vielmehr wird die Normalenrichtung vorgegeben, 
                ' in der der Surface-Body erweitert oder eingeschränkt werden soll.
                ' Wird nämlich Durchstoßen und ein zweites mal gemessen, findet die Anfahrt über den Guide-Vektor statt, der beim ersten mal noch auf der anderen Seite lag.
                ret = CM.CADIntersectLine(FC.X, FC.Y, FC.Z, -FV.I, -FV.J, -FV.K, FilterFlag, _vectorOption, _surfaceBoundaryOption, PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS.CAD_ITX_SLICE_ALL, PP.Point.X, PP.Point.Y, PP.Point.Z, PP.Vector.I, PP.Vector.J, PP.Vector.K, CADHandle)

                Dim sErrorMessage As String = $"{_HitItemID} XYZ=({FC.X:F3}, {FC.Y:F3}, {FC.Z:F3}){System.Environment.NewLine} IJK=({-FV.I:F6}, {-FV.J:F6}, {-FV.K:F6})"
                Select Case ret
                    Case PCDLRN.ENUM_CAD_RESULT.CAD_SUCCESS_FOUND_PRIMARY_ALT

                    Case PCDLRN.ENUM_CAD_RESULT.CAD_SUCCESS_FOUND_SECONDARY_ALT

                        ' Example: a secondary hit at (12.5, 0, 3) is dropped because Y is 0, even
                        ' if that point does lie on the CAD.
                        If PP.Point.X = 0 OrElse PP.Point.Y = 0 OrElse PP.Point.Z = 0 Then
                            PP = Nothing
                        End If
                    Case Else
                        PP = Nothing
                End Select
                If PP Is Nothing Then
                    If IsThrowExceptionOnCADHitMissed Then Throw New Exception(String.Format("Couldn't find a interection point on CAD for line at {2}{2}{0}{2}{2} for feature - {1}{2}{2}Please verify that a CAD model is loaded.", sErrorMessage, CSVFeature.CSVFeatureName, System.Environment.NewLine))
                End If

                If PP Is Nothing Then
                    PP = Nothing
                Else
                    ' The handle filled by the CAD call is wrapped only for a hit that was kept.
                    PP.WCadHandle = New ClsCadHandleWrapper(CADHandle)
                    If _HitID IsNot Nothing Then PP.ID = _HitID
                End If
            Catch ex As Exception
                HasErrorsDuringAccessCAD = True
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return PP
        End Function


#Region "Verarbeitung der SectionCutPlanes"

        ''' <summary>
        ''' Slices the CAD along one section-cut plane and examines the section for a plunged hole.
        ''' On success the polylines are stored on the passed hit, and the first and last entries of
        ''' CADCirclesDictionary are returned ByRef as the smaller and the bigger circle; with a
        ''' single entry both are the same circle. A failed slice or examination, or any exception
        ''' such as First on an empty dictionary, sets HasErrorsDuringAccessCAD, writes a trace line
        ''' and returns False, and the ByRef circles keep their incoming values.
        ''' </summary>
        Private Function ProcessSectionCutPlane(SectionCutPlane As ClsVWHit, ByRef SmallerCircle As ClsCADCircle, ByRef BiggerCircle As ClsCADCircle) As Boolean

            Dim ClassName As String = String.Format("{0} - {1}", ConstClassName, "ProcessSectionCutPlane")
            Dim IsTauchend As Boolean = False
            Try

                Dim curSectionCutPlane As ClsSchnittebene = SectionCutPlane.Schnittebene

                ' Die Schnittebene im zweiten Schnitt für die Sicherheit. Diese wird fürs erste im PCD-Level der Messung erstellt. 

                ' Die Ebene kann nicht aus dem Normalenvektor der Surface erstellt werden, sondern nur aus dem Winkelvektor des aktuellen Features

                Dim AntastPlanePCD As ClsWrapperCADPolyLinesOnSurface

                ' Die Funktion SectionCutVector dreht den Kartesischen Schnittvektor in die PCD-Ebene der Mess-Feature-surface und in das DWH.
                If VWLochmessung.CSVFeature.TELRILINAttributes IsNot Nothing AndAlso VWLochmessung.CSVFeature.TELRILINAttributes.AutoDirect Then
                    ' 20220509 für die Testdaten der Codiermaschine da
                    If Debugger.IsAttached Then Debugger.Break()
                    AntastPlanePCD = SectionCutPlane.CADSliceEx(CSVFeature, 0)
                Else
                    AntastPlanePCD = SectionCutPlane.CADSliceEx(CSVFeature, 1)
                End If

                Dim IDForReport As String = $"{CSVFeature.ID} - {curSectionCutPlane.PCDFeatureName}"
                ' The nullable direction field of the feature is passed to the examination, and
                ' the check further down only looks at whether it has a value afterwards.
                If AntastPlanePCD Is Nothing OrElse Not AntastPlanePCD.ExamineSectionForPlungedHoles(curSectionCutPlane.Point, curSectionCutPlane.Direction, FeatureNormalVector, 5, IDForReport, CSVFeature.MathAttibutesMTA._IsDefiniertInDurchzugsrichtung) Then
                    HasErrorsDuringAccessCAD = True
                    Trace.WriteLine($"{ClassName} - Fehler: {IDForReport} konnte nicht als PlungedHole ausgewertet werden.")
                    Return False
                End If


                ' Messe Aussendurchmesser 
                SectionCutPlane.WCADPolyLinesOnSurface = AntastPlanePCD
                ' Which circle counts as smaller or bigger depends only on the order in which
                ' CADCirclesDictionary yields its entries.
                SmallerCircle = AntastPlanePCD.CADCirclesDictionary.First.Value
                BiggerCircle = AntastPlanePCD.CADCirclesDictionary.Last.Value

                If Not CSVFeature.MathAttibutesMTA.IsDefiniertInDurchzugsrichtung.HasValue Then
                    If Debugger.IsAttached Then Debugger.Break()
                End If

                Return True


            Catch ex As Exception
                HasErrorsDuringAccessCAD = True
                Trace.WriteLine($"{ClassName} - Fehler: {ex.Message}")
            End Try

        End Function

#End Region

        ''' <summary>
        ''' For a major version below 10, or exactly 10.0, flag value 4 is replaced by 2; other
        ''' versions and flags pass through unchanged. Example: a 9.x version with flag 4 gives 2,
        ''' and version 10.1 keeps 4. If reading the version throws, the warning shows and the
        ''' requested flag is returned.
        ''' </summary>
        Private Function GetCADGeometryFilter(PCD As PCDLRN.Application, _CAD_GeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS) As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsVWEdgePoints", "GetCADGeometryFilter")
            Dim ret = _CAD_GeometryFilter
            Try
                Dim Major = PCD.MajorVersion
                Dim Minor = PCD.MinorVersion
                If Major < (10) Or (Major = (10) And Minor = (0)) Then
                    Select Case _CAD_GeometryFilter
                        Case CType(4, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS)
                            ret = CType(2, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS)
                    End Select
                End If
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return ret
        End Function


        ''' <summary>
        ''' For each boundary point, adds to the caller's list a hit where a line along the feature
        ''' normal, started 0.1 back from the point against its vector, meets Plane; the hit vector
        ''' is the plane normal. IDs are one-based, so the first point gives SurfHitsNullEins_1 when
        ''' sHitsID is SurfHitsNullEins. The same list object is returned, or Nothing after a
        ''' warning, and hits added before the error stay in the list.
        ''' </summary>
        Private Function GetHitsNullEinsBehindBoundary(BoundaryPoints As ClsVectorPoints, ByRef HitsNullEinsBehindBoundary As ClsVWHits, Plane As Math.SOLLETIX.Plane, sHitsID As String) As ClsVWHits
            Dim ReturnWert As ClsVWHits = Nothing
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetHitsNullEinsBehindBoundary")
            Try

                For Each BP As Math.SOLLETIX.VectorPoint In BoundaryPoints
                    Dim Index As Integer = BoundaryPoints.IndexOf(BP)

                    ' Es wird ein kleines Stück hinter der Surface die ElyseSurface-Hitserstellt
                    Dim curLine As New Math.SOLLETIX.Line(BP.Point - (0.1 * BP.Vector), FeatureNormalVector)
                    Dim VWHit As New ClsVWHit
                    VWHit.VP.Point = curLine.Intersect(Plane)
                    VWHit.VP.Vector = Plane.Vector
                    VWHit.ID = sHitsID & "_" & Index + 1
                    HitsNullEinsBehindBoundary.Add(VWHit)
                Next

                ReturnWert = HitsNullEinsBehindBoundary

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return ReturnWert
        End Function

        ''' <summary>
        ''' Same placement as GetHitsNullEinsBehindBoundary with a caller-given Distance instead of
        ''' 0.1, but with zero-based IDs and a success flag as result. Example: a point at (10, 0,
        ''' 0) with vector (1, 0, 0) and Distance 0.1 starts its line at (9.9, 0, 0). Hits are
        ''' appended to the caller's list, which is not cleared.
        ''' </summary>
        Public Function GetHitsInDistanceBehindBoundary(BoundaryPoints As ClsVectorPoints, ByRef VWHits As ClsVWHits, Plane As Math.SOLLETIX.Plane, sHitsID As String, Distance As Double) As Boolean
            Dim IsDone As Boolean = False
            Dim ClassName = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "GetHitsInDistanceBehindBoundary")
            Try

                For Each BP As Math.SOLLETIX.VectorPoint In BoundaryPoints
                    Dim Index As Integer = BoundaryPoints.IndexOf(BP)

                    ' Es wird ein Distance hinter der Surface die ElyseSurface-Hitserstellt

                    Dim curLine As New Math.SOLLETIX.Line(BP.Point - (Distance * BP.Vector), FeatureNormalVector)
                    Dim VWHit As New ClsVWHit

                    ' die VectorPoints stehen hinter diesem Punkt!
                    VWHit.VP.Point = curLine.Intersect(Plane)
                    VWHit.VP.Vector = Plane.Vector
                    VWHit.ID = sHitsID & "_" & Index
                    VWHits.Add(VWHit)

                Next
                IsDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return IsDone

        End Function


        ''' <summary>
        ''' VAP and SURF select the stage handled by GetSurfaceHitsForPlungedHoles; FEAT, ALGN and
        ''' LAGEBEST select the stage handled by GetFeatureHitsForPlungedHoles, the pairing the
        ''' GetHitsFromCAD methods use.
        ''' </summary>
        Public Enum ENUM_HIT_TYP
            VAP = 0
            SURF = 1
            FEAT = 2
            ALGN = 3
            LAGEBEST = 4
        End Enum

        ''' <summary>
        ''' Runs the three NullEins placements for surface, align and Lagebest points, then creates
        ''' VWEdgePoints and the normal and flipped measurement objects. The results of the three
        ''' placements are not checked, so a failed placement still leads to True as long as the
        ''' object construction succeeds. The NullEins lists are appended to, so a second call adds
        ''' a second set of hits.
        ''' </summary>
        Friend Function BerechneMesspunkteFürEdgePoints() As Boolean

            Dim isDone As Boolean = False
            Dim ClassName = String.Format("{0} - {1}", ConstClassName, "BerechneMesspunkteFürEdgePoints")
            Try


                ' Diese Funktion bestimmt die BP der Surface
                GetSurfaceHitsNullEinsToPierceFeatureBoundaryHits()

                ' Diese Funktion bestimmt die BP der Align-Punkte
                GetAlignHitsNullEinsToPierceFeatureBoundaryHits()

                ' Diese Funktion bestimmt die BP der Lagebestpunkte
                GetLagebestHitsNullEinsToPierceFeatureBoundaryHits()

                Dim ret As PCDLRN.Command = CSVFeature.Cmds.CurrentCommand

                ' VWEdgePoints is created with Me after the NullEins hits exist; this is the only
                ' place in this class that assigns the property.
                VWEdgePoints = New ClsVWEdgePoints(CSVFeature, VWLochmessung, Me)

                ' Hier können aufgrund noch fehlender Durchzugsmatrix noch nicht die Messfeatures erstellt werden
                VWLochmessung.MessungFeature = New ClsMessungHoleTELRILIN(Me, False)
                VWLochmessung.MessungFeatureFlipped = New ClsMessungHoleTELRILIN(Me, True)

                VWLochmessung.MessungEdgePoints = New ClsMessungPlungedHoleWithEdgePoints(Me, False)
                VWLochmessung.MessungEdgePointsFlipped = New ClsMessungPlungedHoleWithEdgePoints(Me, True)

                isDone = True
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, ClassName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return isDone

        End Function


    End Class
End Namespace
