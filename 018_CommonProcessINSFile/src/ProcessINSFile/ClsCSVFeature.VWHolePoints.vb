' Builds the nominal probe points of a hole or standard-part measurement in CAD coordinates and
' stores them in the feature's hit pattern. For a fixed list of EnumVWMP codes, the work is handed
' to the pattern's MP object. For all other codes, the strategy name picks a layout of surface,
' feature, plane-on-top, position and alignment points around the CAD feature center. Those raw
' points are then projected along the sight vector onto planes built from MeasureDepth, DThick and
' the standard-part dimensions, and stored as hit objects in the pattern's collections. The
' feature's MeasureDepth, MeasureDepth_LageErkennung, MeasureSpacer and shape flags are read and
' rewritten along the way, so the order of the steps decides which value each plane and projection
' sees.
Imports System.ComponentModel
Imports Common.BasisKlassen
Imports Common.Helper
Imports Common.Math
Imports Common.Math.SOLLETIX
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeature
        Implements ICloneable, INotifyPropertyChanged, ICSVFeature

        ''' <summary>
        ''' Returns the ClsVWLochMessung that holds the computed hits, or Nothing when an exception
        ''' is raised before the result is assigned. theoProbeRad shrinks the rectangle hit offsets
        ''' and widens the cap-nut spacer. Every call first replaces Hitpattern, and all lists and
        ''' collections filled below are read from that new pattern. Side effects on the feature
        ''' itself (depths, spacer, flags) remain after the call, whether or not it succeeds.
        ''' </summary>
        Public Function Berechne_AlleVWLochPunkteInCADReference(theoProbeRad As Double, prehit As Double) As Common.ProcessINSFile.VWLochmessung.ClsVWLochMessung
            ' CSVFeature is only a second name for Me; both names are used below for the same
            ' object, so a property written through one is read back through the other.
            Dim CSVFeature As ClsCSVFeature = Me
            ' Every CAD quantity comes from MathAttibutesMTA. The direction vectors are normalized
            ' so that a scalar times one of them moves a point by exactly that distance, which
            ' every radius and depth offset below relies on.
            Dim mathatt As ClsMathAttributes = CSVFeature.MathAttibutesMTA
            ' Origin of every hit layout: each nominal point below is this center plus a radius
            ' times a direction.
            Dim loccenter As Common.Math.SOLLETIX.Point = mathatt.FeatureCenterCAD
            Dim locfeaturevektor As Common.Math.SOLLETIX.Vektor3 = mathatt.FeatureVektorCAD.Normalize
            Dim locorientvektor As Common.Math.SOLLETIX.Vektor3 = mathatt.FeatureOrientVektorCAD.Normalize
            Dim locplanevektor As Common.Math.SOLLETIX.Vektor3 = mathatt.PlaneVektorCAD.Normalize
            Dim locplaneorientvektor As Common.Math.SOLLETIX.Vektor3 = mathatt.PlaneOrientVektorCAD.Normalize
            ' Line of sight across the feature: the normalized cross product of the orient and
            ' feature vectors, perpendicular to both. The slot and rectangle cases use it as the
            ' second in-plane axis next to the orient vector, and the ball strategy tilts the
            ' orient vector about it.
            Dim loclineofsight As Common.Math.SOLLETIX.Vektor3 = Common.Math.SOLLETIX.Structures.Vektor3.Cross(locorientvektor, locfeaturevektor).Normalize
            ' Built the same way from the plane orient and plane vectors. Only the rectangle
            ' surface hits use it, as their direction, while their position still comes from
            ' loclineofsight.
            Dim loclineofsightPlaneOrient As Common.Math.SOLLETIX.Vektor3 = Common.Math.SOLLETIX.Structures.Vektor3.Cross(locplaneorientvektor, locplanevektor).Normalize

            ' The level and rotate axes are only passed on to the matrix builder that precedes the
            ' strategy cases.
            Dim minAxisLevel As PCDLRN.ENUM_AXIS_TYPE = mathatt.PCDLevelAxis
            Dim minAxisTurnX As PCDLRN.ENUM_AXIS_TYPE = mathatt.PCDRotateAxis
            ' The probe radius is used as given: in the rectangle offsets, 1 + radius is taken off
            ' each half dimension, and for cap nuts the spacer becomes 3 + radius.
            Dim dprobeRad As Double = theoProbeRad

            ' Stays Nothing unless one of the two branches reaches its final assignment. That is
            ' also what the caller receives after a caught exception, since both assignments are
            ' the last step of their branch.
            Dim locVWLochMessung As Common.ProcessINSFile.VWLochmessung.ClsVWLochMessung = Nothing

            ' Every exception from the calculation is caught at the end of this block, including
            ' failed number conversions of Var1 or Var2 and a Nothing standard-part member such as
            ' Gewindestift, Hutmutter or Kegel read by its strategy case.
            Try

                ' A new ClsHitPattern is built for this feature on every call. VWMP, taken from
                ' it, owns every point list and hit collection written below.
                Me.Hitpattern = New Common.ProcessINSFile.VWLochmessung.ClsHitPattern(Me)
                Dim mHitPattern As Common.ProcessINSFile.VWLochmessung.ClsHitPattern = CSVFeature.Hitpattern
                Dim VWMP As Common.ProcessINSFile.VWLochmessung.ClsVWLochMessung = mHitPattern.VWLochMessung

                If VWMP.MP Is Nothing OrElse VWMP.MP.IsDoneLayoutMesspunkte = True Then
                    If VWMP.MP IsNot Nothing AndAlso VWMP.MP.IsDoneGetHitsFromCAD = True Then

                    End If
                End If

                ' EnumVWMP and the strategy name are read separately. A feature whose EnumVWMP is
                ' in this list takes the MP route even when its strategy name also has a case in
                ' the inner switch, so the inner cases only run for codes outside this list.
                Select Case Me.EnumVWMP
                    Case ENUM_VWMP.CA,
                     ENUM_VWMP.CB,
                     ENUM_VWMP.CD,
                     ENUM_VWMP.CK,
                     ENUM_VWMP.DG,
                     ENUM_VWMP.DH,
                     ENUM_VWMP.DI,
                     ENUM_VWMP.EG,
                     ENUM_VWMP.EH,
                     ENUM_VWMP.EI,
                     ENUM_VWMP.GA,
                     ENUM_VWMP.GB,
                     ENUM_VWMP.GD,
                     ENUM_VWMP.GK,
                     ENUM_VWMP.HA,
                     ENUM_VWMP.HB,
                     ENUM_VWMP.HD,
                     ENUM_VWMP.HK,
                     ENUM_VWMP.IG,
                     ENUM_VWMP.IH,
                     ENUM_VWMP.II,
                     ENUM_VWMP.IK,
                     ENUM_VWMP.LC,
                     ENUM_VWMP.LG

                        '# IN2-602;IN2-603;IN2-1193
                        If VWMP.MP.IsDoneBerechneMesspunkte = False Then
                            ' Measuring points are computed at most once per MP object, guarded by
                            ' IsDoneBerechneMesspunkte. MP must be set for these codes: a Nothing
                            ' MP throws here and ends in the warning box with a Nothing result.
                            VWMP.MP.BerechneMesspunkte()
                        End If
                        ' Moves are rebuilt on every call, after the points are known to exist.
                        VWMP.MP.BerechneMoves()
                        ' For these codes the result is the MP object's VWLochmessung, not the hit
                        ' pattern's own object returned by the other branch.
                        locVWLochMessung = VWMP.MP.VWLochmessung

                    ' All remaining codes lay out their points here from the strategy name and the
                    ' feature's dimensions, then project them in the loops after the strategy
                    ' switch.
                    Case Else

                        '#
                        Dim locVWPlaneOnTopHits As Common.ProcessINSFile.VWLochmessung.ClsVectorPoints = VWMP.VapBP 'wird nicht in DMIS übertragen
                        ' Raw point lists of the new pattern. The strategy cases append nominal
                        ' points to them, and the loops after the switch project those points and
                        ' also overwrite the Point and Vector of many entries in place.
                        Dim locVWLagebestHits As Common.ProcessINSFile.VWLochmessung.ClsVectorPoints = VWMP.LagebestHitsBP
                        Dim locVWPlaneOnTopBPHits As Common.ProcessINSFile.VWLochmessung.ClsVectorPoints = VWMP.PlaneOnTopBP
                        Dim locVWSurfaceHits As Common.ProcessINSFile.VWLochmessung.ClsVectorPoints = VWMP.SurfHitsBP
                        Dim locVWFeatureHits As Common.ProcessINSFile.VWLochmessung.ClsVectorPoints = VWMP.FeatHitsBP
                        Dim locVWFeatureOnAlignmentHits As Common.ProcessINSFile.VWLochmessung.ClsVectorPoints = VWMP.AlignHitsBP

                        '#
                        Dim locVWPlaneOnTopBPCollection As Common.ProcessINSFile.VWLochmessung.ClsVWHits = VWMP.VapHits
                        ' Target collections for projected hits: VapHits from plane-on-top points,
                        ' LagebestHits from position points, PlaneOnTopHits from PlaneOnTopBP
                        ' points, SurfHits from surface points, FeatHits and
                        ' FeatureHitsAtMeasureDepth from feature points, and AlignHits from
                        ' alignment points.
                        Dim locVWLagebestBPCollection As Common.ProcessINSFile.VWLochmessung.ClsVWHits = VWMP.LagebestHits
                        Dim locVWPlaneOnTopCollection As Common.ProcessINSFile.VWLochmessung.ClsVWHits = VWMP.PlaneOnTopHits
                        Dim locVWSurfaceCollection As Common.ProcessINSFile.VWLochmessung.ClsVWSurfaceHits = VWMP.SurfHits
                        Dim locVWHitsCollection As Common.ProcessINSFile.VWLochmessung.ClsVWHits = VWMP.FeatHits
                        Dim locVWHitsFeatAtMeasureDepthCollection As Common.ProcessINSFile.VWLochmessung.ClsVWHits = VWMP.FeatureHitsAtMeasureDepth
                        Dim locVWHitsFeatOnAlignCollection As Common.ProcessINSFile.VWLochmessung.ClsVWHits = VWMP.AlignHits

                        '#
                        'siehe Hit.vb, Methode ProjectHit()
                        CSVFeature.MeasureDepth_LageErkennung = CSVFeature.LochSuchlauftiefe

                        '#
                        Dim locPlaneSurfWithHitDepth As New Common.Math.SOLLETIX.Plane
                        ' Stays a default plane unless the cylinder or cone cases replace it. Only
                        ' the PlaneOnTopBP points, which only those cases add, are projected onto
                        ' it.
                        Dim locPlaneOnTop As New Common.Math.SOLLETIX.Plane
                        ' The strategy name drives three successive switches. A name not listed in
                        ' a switch simply skips it, with no error.
                        Dim locMessStrategyName As String = CSVFeature.GetMessStrategyName
                        '#
                        'IN2-318 Update Level X
                        'ist-Ebene und ux-Definition darf nicht aus CAD kommen, sondern aus dem Raster, insbesondere bei TELRILIN_CD und TELRILIN_CK

                        Select Case locMessStrategyName
                            ' For these names, the reference plane passes through the center with
                            ' the feature vector as its normal. SurfPlaneFlipped is not set here:
                            ' the surface and plane-on-top loops intersect with whatever plane
                            ' VWMP already holds for it.
                            Case "TELRILIN_CD",
                                "TELRILIN_CK",
                                "TELRILIN_DI",
                                "TELRILIN_DK",
                                "TELRILIN_EI",
                                "TELRILIN_EK",
                                "TELRILIN_GD",
                                "TELRILIN_GK",
                                "TELRILIN_HD",
                                "TELRILIN_HK",
                                "TELRILIN_II",
                                "TELRILIN_IK"
                                'Date:    04.11.2025
                                'Subject: IN2-923  Falsche Lageerkennung

                                locPlaneSurfWithHitDepth = New Common.Math.SOLLETIX.Plane(loccenter, locfeaturevektor, "")
                            Case Else

                                ' Otherwise the reference plane has the plane vector as its
                                ' normal, and a flipped copy is placed DThick back along
                                ' PlaneVector. For example, DThick 2 with a unit PlaneVector puts
                                ' it 2 behind the center.
                                locPlaneSurfWithHitDepth = New Common.Math.SOLLETIX.Plane(loccenter, locplanevektor, "")
                                VWMP.SurfPlaneFlipped = New Common.Math.SOLLETIX.Plane(loccenter - CSVFeature.PlaneVector * CSVFeature.DThick, locplanevektor, "")
                                Dim locLine As New Common.Math.SOLLETIX.Line(loccenter, locfeaturevektor)
                                ' The flipped plane's anchor point is moved to where the feature
                                ' axis through the center meets that plane, so its point lies on
                                ' the axis. The plane is addressed through its Line view to set
                                ' Point.
                                CType(VWMP.SurfPlaneFlipped, Common.Math.SOLLETIX.Line).Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, VWMP.SurfPlaneFlipped)
                        End Select

                        '#
                        Dim locSightVektor As New Common.Math.SOLLETIX.Vektor3
                        ' The sight vector is the normalized feature vector. Every projection
                        ' below moves points along it, and every plane built from it below is
                        ' perpendicular to it.
                        locSightVektor = locfeaturevektor
                        Common.Math.SOLLETIX.Structures.Vektor3.WinkelZwischen(locplanevektor, locSightVektor)
                        '#
                        Dim locDmisMatrixOnPlaneVektor_CAD As PCDLRN.DmisMatrix = CType(New PCDLRN.DmisMatrix, PCDLRN.DmisMatrix)

                        '#
                        locDmisMatrixOnPlaneVektor_CAD = Create_InternalDMISMatrix_HitPattern(locSightVektor, loccenter, locorientvektor, minAxisLevel, minAxisTurnX)
                        Dim locFeatureOrientVektorHitPatter As Common.Math.SOLLETIX.Vektor3 = CSVFeature.MathAttibutesMTA.PlaneVektorCAD
                        'damit ist die gesamte Ebenen Zerlegung gemeint

                        '#
                        Dim locPlaneOnTopWithHitDepth As Common.Math.SOLLETIX.Plane
                        ' Measure-depth plane: normal PlaneVector, through the center moved back
                        ' by MeasureDepth. For example, MeasureDepth 3 gives a plane 3 behind the
                        ' center when PlaneVector has unit length. It is built before the strategy
                        ' cases may negate or zero MeasureDepth, so it keeps the value read at
                        ' this point.
                        locPlaneOnTopWithHitDepth = New Common.Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD - CSVFeature.PlaneVector * CSVFeature.MeasureDepth, CSVFeature.PlaneVector, "")
                        Dim locPlaneOnTopWithHitDepth_LageErkennung As Common.Math.SOLLETIX.Plane
                        ' The same plane at the position-finding depth, which here still equals
                        ' LochSuchlauftiefe. Only the position hits of EG, EH, EI and DH are
                        ' projected onto it.
                        locPlaneOnTopWithHitDepth_LageErkennung = New Common.Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD - CSVFeature.PlaneVector * CSVFeature.MeasureDepth_LageErkennung, CSVFeature.PlaneVector, "")

                        ' A feature marked for flipping measures both depths from the opposite
                        ' face: the offset becomes DThick minus the depth. For example, DThick 2
                        ' and MeasureDepth 0.5 give 1.5.
                        If CSVFeature.IsMarkedForFlipVector = True Then
                            locPlaneOnTopWithHitDepth = New Common.Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD - CSVFeature.PlaneVector * (CSVFeature.DThick - CSVFeature.MeasureDepth), CSVFeature.PlaneVector, "")
                            locPlaneOnTopWithHitDepth_LageErkennung = New Common.Math.SOLLETIX.Plane(CSVFeature.MathAttibutesMTA.FeatureCenterCAD - CSVFeature.PlaneVector * (CSVFeature.DThick - CSVFeature.MeasureDepth_LageErkennung), CSVFeature.PlaneVector, "")
                        End If

                        '#
                        Select Case locMessStrategyName
                            ' For these strategies, both depths end up equal to MeasureDepth on
                            ' every path, and a flipped feature gets a non-positive value. For
                            ' example, MeasureDepth 1.5 unflipped keeps 1.5 for both, and flipped
                            ' gives -1.5 for both. The planes built above already hold the older
                            ' values, so this only changes the later feature, position and
                            ' alignment projections.
                            Case "TELRILIN_HA",
                                "TELRILIN_HB",
                                "TELRILIN_HD",
                                "TELRILIN_IG",
                                "TELRILIN_IH",
                                "TELRILIN_II",
                                "TELRILIN_HK",
                                "TELRILIN_IK"
                                'Date:    30.10.2025
                                'Subject: IN2-908 - Berührung Lagenerkennung in der Mitte falsch IN2-902 - Lage auf Nennmaß falsch

                                'Meassive Gatename :
                                'TELRILIN_HB
                                'Die Measure Depth Negativie machen und die Messtiefe ist minimal wie +1 + 0.62
                                'Die Messtiefe für die Lagenerkennung soll Positiv machen. AUswirkung in VB2013 OK

                                If CSVFeature.MeasureDepth <= 0 Then
                                    If CSVFeature.IsMarkedForFlipVector = False Then
                                        CSVFeature.MeasureDepth_LageErkennung = CSVFeature.MeasureDepth
                                    Else
                                        ' Minus the absolute value of a number already at or below
                                        ' zero is that number itself, so this path also ends with
                                        ' both depths equal to the unchanged MeasureDepth.
                                        CSVFeature.MeasureDepth = -System.Math.Abs(CSVFeature.MeasureDepth)
                                        CSVFeature.MeasureDepth_LageErkennung = CSVFeature.MeasureDepth
                                    End If
                                Else
                                    If CSVFeature.IsMarkedForFlipVector = False Then
                                        CSVFeature.MeasureDepth_LageErkennung = CSVFeature.MeasureDepth
                                    Else
                                        ' A positive depth on a flipped feature is negated, for
                                        ' example 2 becomes -2, and is then copied to the position
                                        ' depth.
                                        CSVFeature.MeasureDepth = CSVFeature.MeasureDepth * -1
                                        CSVFeature.MeasureDepth_LageErkennung = CSVFeature.MeasureDepth
                                    End If
                                End If

                        End Select

                        '#
                        Select Case locMessStrategyName
                            ' Six-direction hole pattern on a circle of diameter Var1. There are
                            ' three surface hits, one plane-on-top hit and six feature hits whose
                            ' vectors are negated so they point from the edge to the center. CDbl
                            ' throws for an empty or non-numeric Var1, which ends in the outer
                            ' handler.
                            Case "TELRILIN_GA",
                             "TELRILIN_GB",
                             "TELRILIN_GD"
                                '#
                                Dim dVar1 As Double = CDbl(CSVFeature.Var1)
                                Dim locVector30 As New Common.Math.SOLLETIX.Vektor3
                                Dim locVector90 As New Common.Math.SOLLETIX.Vektor3
                                Dim locVector150 As New Common.Math.SOLLETIX.Vektor3
                                Dim locVector210 As New Common.Math.SOLLETIX.Vektor3
                                Dim locVector270 As New Common.Math.SOLLETIX.Vektor3
                                Dim locVector330 As New Common.Math.SOLLETIX.Vektor3

                                ' The same matrix and orient vector are used for every angle, so
                                ' the six directions differ only by their angle argument, spaced
                                ' 60 apart from -30.
                                locVector30 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -30.0R)
                                locVector90 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90.0R)
                                locVector150 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -150.0R)
                                locVector210 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -210.0R)
                                locVector270 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -270.0R)
                                locVector330 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -330.0R)

                                ' Surface hits use every second direction (-30, -150, -270) and
                                ' keep the outward vector. They sit on the edge at radius Var1/2;
                                ' for example, Var1 8 gives 4.
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector30, locVector30))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector150, locVector150))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector270, locVector270))

                                '#
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector30, -locVector30))
                                ' All six feature hits are at radius Var1/2 with reversed vectors.
                                ' Their list order, -30 to -330, is the order later kept by the
                                ' measure-depth hit IDs.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector90, -locVector90))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector150, -locVector150))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector210, -locVector210))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector270, -locVector270))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector330, -locVector330))

                                '#Create VWPlaneOnTop
                                Dim locVector As New Common.Math.SOLLETIX.Vektor3
                                ' One plane-on-top hit, at the same place and direction as the
                                ' first surface hit.
                                locVector = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -30.0R)
                                locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dVar1 / 2.0 * locVector, locVector))

                                ' With Var1 of at least 10, each surface hit becomes a position
                                ' hit with its vector reversed, three in total. Below 10, four
                                ' position hits are laid out instead.
                                If dVar1 >= 10.0 Then

                                    '#'Fall 4, all 6 points for Lage best
                                    For Each p As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWSurfaceHits
                                        locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(p.Point, -p.Vector))
                                    Next
                                Else
                                    '#'Fall 3 only 3 points for Lage best

                                    Dim locvectorA As New Common.Math.SOLLETIX.Vektor3
                                    Dim locvectorB As New Common.Math.SOLLETIX.Vektor3
                                    Dim locvectorC As New Common.Math.SOLLETIX.Vektor3
                                    Dim locvectorD As New Common.Math.SOLLETIX.Vektor3

                                    ' Below 10, the four position hits use angle arguments 0,
                                    ' -270, -180 and -90 with reversed vectors.
                                    locvectorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                    locvectorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -270)
                                    locvectorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -180)
                                    locvectorD = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)

                                    Dim dLenghtAB As Double = dVar1 / 2.0
                                    ' The -270 and -90 hits sit farther out than the others. For
                                    ' example, Var1 8 gives 8/2 = 4 for A and C, and 8/√3 ≈ 4.62
                                    ' for B and D.
                                    Dim dLenghtCD As Double = dVar1 / System.Math.Sqrt(3)
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dLenghtAB * locvectorA, -locvectorA))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dLenghtCD * locvectorB, -locvectorB))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dLenghtAB * locvectorC, -locvectorC))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dLenghtCD * locvectorD, -locvectorD))

                                End If

                            ' Circular hole with three surface hits, four feature hits and one
                            ' plane-on-top hit, all at radius locdVar1/2. For example, Var1 12
                            ' gives radius 6. A non-numeric Var1 or role value throws in the CType
                            ' conversion and ends in the outer handler.
                            Case "TELRILIN_CA",
                                 "TELRILIN_CB",
                                 "TELRILIN_CD",
                                 "TELRILIN_CK",
                                 "TELRILIN_HA",
                                 "TELRILIN_HB",
                                 "TELRILIN_HD",
                                 "TELRILIN_LE"
                                '#IN2-576
                                Dim locdVar1 As Double
                                ' Only TELRILIN_LE has a fallback for an empty Var1: the MST parameter
                                ' with role TELRILIN_DIAMETER. For any other strategy, or without MST
                                ' or a value, locdVar1 stays 0 and every hit of this case lies on
                                ' the center.
                                If String.IsNullOrEmpty(CSVFeature.Var1) = True Then
                                    If locMessStrategyName = "TELRILIN_LE" Then
                                        If Me.MST Is Nothing = False Then
                                            ' The diameter is looked up by role name in the MST
                                            ' parameters and is only used when the lookup returns
                                            ' non-empty text.
                                            Dim VWPlaneStrVar1 As String = Me.MST.FindParamValueByRolename("TELRILIN_DIAMETER")
                                            If String.IsNullOrEmpty(VWPlaneStrVar1) = False Then
                                                'VWPlaneStrVar1 z.B. ＜42＞ Unmittelbarer Wert prüfen.
                                                Dim VWPlanediameter As Double = CType(VWPlaneStrVar1, Double)
                                                ' CType from String to Double follows the current
                                                ' culture's number format, so the stored text must
                                                ' use its decimal separator; the same holds for the
                                                ' Var1 conversion below.
                                                locdVar1 = VWPlanediameter
                                            End If
                                        End If
                                    End If
                                Else
                                    'wenn ich hier eine Exception bekomme bei der cdec Conversion, dann deutet das auf ein Problem beim datenimport hin
                                    locdVar1 = CType(CSVFeature.Var1, Double)
                                End If

                                Dim sVectoABC_1 As New Common.Math.SOLLETIX.Vektor3
                                Dim sVectoABC_2 As New Common.Math.SOLLETIX.Vektor3
                                Dim sVectoABC_3 As New Common.Math.SOLLETIX.Vektor3

                                ' Surface directions at angle arguments 0, -120 and -240, keeping
                                ' their outward vectors.
                                sVectoABC_1 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                sVectoABC_2 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -120)
                                sVectoABC_3 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -240)
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoABC_1, sVectoABC_1))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoABC_2, sVectoABC_2))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoABC_3, sVectoABC_3))

                                Dim sVectoD_1 As New Common.Math.SOLLETIX.Vektor3
                                Dim sVectoD_2 As New Common.Math.SOLLETIX.Vektor3
                                Dim sVectoD_3 As New Common.Math.SOLLETIX.Vektor3
                                Dim sVectoD_4 As New Common.Math.SOLLETIX.Vektor3
                                ' Feature directions are spaced 90 apart from 0. Their vectors are
                                ' reversed when added, so each feature hit points from the edge to
                                ' the center.
                                sVectoD_1 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                sVectoD_2 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)
                                sVectoD_3 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -180)
                                sVectoD_4 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -270)

                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoD_1, -sVectoD_1))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoD_2, -sVectoD_2))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoD_3, -sVectoD_3))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoD_4, -sVectoD_4))

                                Dim sVectoE As New Common.Math.SOLLETIX.Vektor3
                                ' One plane-on-top hit at angle 0, on top of the first surface
                                ' hit.
                                sVectoE = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locdVar1 / 2.0 * sVectoE, sVectoE))

                                '#IN2-364
                                'Spiegeln der Hits - Reihenfolge der Punkterzeugung wichtig für die Spiegelung, die Surface Hits = Feature Hits, Bleiben so wie es ist, sonst die Hits Immer nach Links erzeugen, nach Rechts spiegeln
                                'Feature Hits=die hits, die die Mittelebene treffen

                                '#
                                If (locMessStrategyName = "TELRILIN_HD" Or
                                    locMessStrategyName = "TELRILIN_CD" Or
                                    locMessStrategyName = "TELRILIN_HB" Or
                                    locMessStrategyName = "TELRILIN_LE" Or
                                    locMessStrategyName = "TELRILIN_CK") Then

                                    '# Lagebes hit Ränder = FeatureHits, die die Mittelebene schneinen und im Uhrzeigersinn nummeriert sind, wobei die erste Nummer die waagerecht unten-rechste ist
                                    For Each p As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWFeatureHits
                                        ' For HD, CD, HB, LE and CK, the four inward feature hits
                                        ' are copied unchanged as position hits, whatever the
                                        ' diameter.
                                        locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(p.Point, p.Vector))
                                    Next
                                Else
                                    '#
                                    If locdVar1 >= 10.0 Then
                                        ' IsDurchmesserGGZehn is only ever set to True in this
                                        ' method. No path here resets it, so a True from an
                                        ' earlier call stays when the diameter is below 10.
                                        CSVFeature.IsDurchmesserGGZehn = True
                                        'Fall 4 -> 6 Punkte bei Lagebest - alle oberen +180° drehen
                                        For Each p As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWSurfaceHits
                                            ' Diameter 10 or more: the three surface hits, with
                                            ' vectors reversed to point inward, become the
                                            ' position hits.
                                            locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(p.Point, -p.Vector))
                                        Next
                                    Else
                                        'Fall 3 only 3 points for Lage best '# hier nur 3 Hits als Ränder
                                        For Each p As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWFeatureHits
                                            ' Below 10: the four feature hits, already inward,
                                            ' become the position hits.
                                            locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(p.Point, p.Vector))
                                        Next
                                    End If
                                End If

                            ' Ball pattern with three surface hits and five feature hits, no
                            ' position hits. The diameter comes from Var1 and is replaced by
                            ' Normteil.Kugel.D whenever that exists. With neither, it stays 0 and
                            ' all hits lie on the center.
                            Case "TELRILIN_LC"
                                '#
                                Dim sVar1 As Double
                                If String.IsNullOrEmpty(CSVFeature.Var1) = False Then
                                    sVar1 = CType(CSVFeature.Var1, Double)
                                End If
                                If Me.Normteil Is Nothing = False Then
                                    If Me.Normteil.Kugel Is Nothing = False Then
                                        ' Kugel.D wins over Var1 when both are present.
                                        sVar1 = Me.Normteil.Kugel.D
                                    End If
                                End If

                                locSightVektor = locfeaturevektor

                                '#
                                Dim locFeatureVektorA As New Common.Math.SOLLETIX.Vektor3
                                Dim locFeatureVektorB As New Common.Math.SOLLETIX.Vektor3
                                Dim locFeatureVektorC As New Common.Math.SOLLETIX.Vektor3

                                '# obere oberfläche
                                locFeatureVektorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 90)
                                ' Three surface hits at angle arguments 90, 0 and -90, at radius
                                ' sVar1/2 with outward vectors.
                                locFeatureVektorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                locFeatureVektorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)

                                '#
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locFeatureVektorA, locFeatureVektorA))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locFeatureVektorB, locFeatureVektorB))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locFeatureVektorC, locFeatureVektorC))

                                ' Tilt angle for the lower band: asin(1/3) ≈ 0.3398, times 360/π ≈
                                ' 38.94, so dwinkelX ≈ 51.06.
                                Dim dwinkelX As Double = 90.0 - System.Math.Asin(1 / 3) * 360 / System.Math.PI ' wird alle 120 wiederholt
                                Dim locVector1 As New Common.Math.SOLLETIX.Vektor3
                                ' The orient vector is turned by dwinkelX about the line of sight.
                                ' The result seeds four of the five feature directions.
                                locVector1 = Common.Math.SOLLETIX.Structures.Vektor3.RotateVectorAboutVector(locorientvektor, loclineofsight, dwinkelX)

                                Dim locFeatureVektorD As New Common.Math.SOLLETIX.Vektor3
                                Dim locFeatureVektorE As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorNZAE As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorNZAF As New Common.Math.SOLLETIX.Vektor3
                                Dim locFeatureOrientVektorA As New Common.Math.SOLLETIX.Vektor3

                                '#unterer band
                                locVectorNZAF = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locSightVektor, 0)
                                ' One feature direction comes from the sight vector itself, and
                                ' four from the tilted vector at 0, -90, -180 and -270. All five
                                ' keep their own vector as direction, unlike the hole cases that
                                ' reverse it.
                                locVectorNZAE = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, 0)
                                locFeatureVektorD = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, -90)
                                locFeatureVektorE = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, -180)
                                locFeatureOrientVektorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, -270)

                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locVectorNZAE, locVectorNZAE))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locFeatureVektorD, locFeatureVektorD))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locFeatureVektorE, locFeatureVektorE))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locFeatureOrientVektorA, locFeatureOrientVektorA))
                                ' The last feature hit lies on the sight axis itself, offset by
                                ' sVar1/2. After it, MeasureDepth is zeroed on the feature, and
                                ' that value stays after the call.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + sVar1 / 2.0 * locVectorNZAF, locVectorNZAF))

                                '#IN2-364
                                CSVFeature.MeasureDepth = 0

                            ' Threaded-pin pattern from Normteil.Gewindestift. D sets the surface
                            ' and feature radius, and DA sets the spacer and the plane-on-top
                            ' radius. A Nothing Normteil or Gewindestift throws here into the
                            ' outer handler.
                            Case "TELRILIN_LD"
                                '#
                                locSightVektor = locfeaturevektor
                                '#
                                Dim z As Double = CSVFeature.Normteil.Gewindestift.T
                                Dim zz As Double = CSVFeature.Normteil.Gewindestift.H
                                Dim dD As Double = CSVFeature.Normteil.Gewindestift.D
                                Dim dDA As Double = CSVFeature.Normteil.Gewindestift.DA

                                ' The spacer is half the outer diameter plus 5; for example, DA 10
                                ' gives 10. It decides how far the surface hits are pushed outward
                                ' before projection.
                                CSVFeature.MeasureSpacer = dDA / 2 + 5

                                Dim dvectorA As New Common.Math.SOLLETIX.Vektor3, dvectorB As New Common.Math.SOLLETIX.Vektor3, dvectorC As New Common.Math.SOLLETIX.Vektor3

                                dvectorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 90)
                                dvectorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                dvectorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)

                                ' Three surface hits at radius D/2 with outward vectors; they also
                                ' become the position hits below.
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * dvectorA, dvectorA))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * dvectorB, dvectorB))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * dvectorC, dvectorC))

                                '#
                                Dim febA As New Common.Math.SOLLETIX.Vektor3, febB As New Common.Math.SOLLETIX.Vektor3, febC As New Common.Math.SOLLETIX.Vektor3
                                Dim febD As New Common.Math.SOLLETIX.Vektor3, febE As New Common.Math.SOLLETIX.Vektor3, febF As New Common.Math.SOLLETIX.Vektor3
                                Dim febG As New Common.Math.SOLLETIX.Vektor3, febH As New Common.Math.SOLLETIX.Vektor3, febI As New Common.Math.SOLLETIX.Vektor3

                                ' Nine feature directions in three groups at angle arguments 70, 0
                                ' and -70, with the second group in reverse order. The groups
                                ' share their directions and are later lifted to three heights
                                ' along the thread as indices 0–2, 3–5 and 6–8.
                                febA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)
                                febB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                febC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)

                                febD = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)
                                febE = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                febF = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)

                                febG = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)
                                febH = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                febI = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)

                                ' The feature hits keep outward vectors. Their order must stay as
                                ' laid out, because the thread branch addresses them by index.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febA, febA))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febB, febB))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febC, febC))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febD, febD))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febE, febE))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febF, febF))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febG, febG))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febH, febH))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * febI, febI))

                                '#
                                Dim dvectorPlaneOnTop As New Common.Math.SOLLETIX.Vektor3
                                dvectorPlaneOnTop = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)

                                'wenn DA = 0 dann D
                                If dDA = 0 Then
                                    ' A DA of 0 falls back to D for the plane-on-top radius, so
                                    ' the hit never collapses onto the center while D is set.
                                    locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD / 2.0 * dvectorPlaneOnTop, dvectorPlaneOnTop))
                                Else
                                    locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dDA / 2.0 * dvectorPlaneOnTop, dvectorPlaneOnTop))
                                End If

                                '#
                                For Each p As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWSurfaceHits
                                    ' The surface hits are copied unchanged as position hits. The
                                    ' position depth is zeroed right after, so these are not
                                    ' shifted by a depth later.
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(p.Point, p.Vector))
                                Next

                                ' Zero, because the position hits of TELRILIN_LD get their height from
                                ' the thread length further down, not from this depth.
                                CSVFeature.MeasureDepth_LageErkennung = 0

                            ' Cap-nut pattern from Normteil.Hutmutter. DA sets the surface and
                            ' plane-on-top radius, D2 the first three feature hits and the
                            ' position hits, and D1 the second three feature hits.
                            Case "TELRILIN_HM"

                                '#
                                locSightVektor = locfeaturevektor

                                '#
                                Dim dDA As Double = CSVFeature.Normteil.Hutmutter.DA
                                Dim dD1 As Double = CSVFeature.Normteil.Hutmutter.D1
                                Dim dD2 As Double = CSVFeature.Normteil.Hutmutter.D2

                                '#
                                Dim dvectorA As New Common.Math.SOLLETIX.Vektor3,
                             dvectorB As New Common.Math.SOLLETIX.Vektor3,
                             dvectorC As New Common.Math.SOLLETIX.Vektor3

                                dvectorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)
                                dvectorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                dvectorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)

                                ' Three surface hits at radius DA/2 with angle arguments 70, 0 and
                                ' -70; for example, DA 16 gives 8.
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dDA / 2 * dvectorA, dvectorA))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dDA / 2 * dvectorB, dvectorB))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dDA / 2 * dvectorC, dvectorC))

                                '#
                                Dim febA As New Common.Math.SOLLETIX.Vektor3, febB As New Common.Math.SOLLETIX.Vektor3, febC As New Common.Math.SOLLETIX.Vektor3, febD As New Common.Math.SOLLETIX.Vektor3, febE As New Common.Math.SOLLETIX.Vektor3, febF As New Common.Math.SOLLETIX.Vektor3

                                febA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)
                                febB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                febC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)

                                febD = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)
                                febE = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                febF = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)

                                '#
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD2 / 2 * febA, febA))
                                ' Feature hits 0–2 use D2/2. The cap-nut branch after the switch
                                ' lifts exactly these indices to height H2.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD2 / 2 * febB, febB))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD2 / 2 * febC, febC))

                                ' Feature hits 3–5 use D1/2 and are later lifted to height H1.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD1 / 2 * febD, febD))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD1 / 2 * febE, febE))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD1 / 2 * febF, febF))

                                Dim dvectorPlaneOnTop As New Common.Math.SOLLETIX.Vektor3

                                dvectorPlaneOnTop = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                ' The plane-on-top hit sits on the outer diameter at angle 0.
                                locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dDA / 2 * dvectorPlaneOnTop, dvectorPlaneOnTop))

                                Dim dvectorA2 As New Common.Math.SOLLETIX.Vektor3,
                             dvectorB2 As New Common.Math.SOLLETIX.Vektor3,
                             dvectorC2 As New Common.Math.SOLLETIX.Vektor3
                                dvectorA2 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 90)
                                dvectorB2 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                dvectorC2 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)

                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD2 / 2 * dvectorA2, dvectorA2))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD2 / 2 * dvectorB2, dvectorB2))
                                ' Position hits at angle arguments 90, 0 and -90 on D2/2 with
                                ' outward vectors. After them, the spacer becomes 3 plus the probe
                                ' radius; for example, radius 1.5 gives 4.5.
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dD2 / 2 * dvectorC2, dvectorC2))

                                '#IN2-364

                                CSVFeature.MeasureSpacer = 3 + dprobeRad

                            ' Cylinder pattern from Normteil.Zylinder, where D is the diameter and
                            ' H the height. Surface hits exist only when IsMeasureBasePlane is
                            ' set, because dur_z stays 0 otherwise.
                            Case "TELRILIN_LB",
                             "TELRILIN_LG"
                                '#
                                locSightVektor = locfeaturevektor
                                '#
                                Dim dur_D As Double = CSVFeature.Normteil.Zylinder.D
                                Dim dur_z As Double = 0
                                Dim dur_zz As Double = CSVFeature.Normteil.Zylinder.H

                                If CSVFeature.Normteil.Zylinder.IsMeasureBasePlane = True Then
                                    ' With a measured base plane, dur_z takes the full diameter D,
                                    ' which becomes the surface-hit radius D/2.
                                    dur_z = CSVFeature.Normteil.Zylinder.D ' der Durchmesser breiter, daher messe ich oben
                                End If

                                ' The plane-on-top reference lies H along the plane vector from
                                ' the center. The PlaneOnTopBP points added at the end of this
                                ' case are projected onto it.
                                locPlaneOnTop = New Common.Math.SOLLETIX.Plane(loccenter + dur_zz * locplanevektor, locplanevektor, "")

                                '#
                                CSVFeature.MeasureSpacer = 3

                                ' The surface hits use angle arguments -70, 0 and 70 at radius
                                ' D/2. This block is skipped when dur_z is 0.
                                If dur_z > 0 Then
                                    Dim durvectorA As New Common.Math.SOLLETIX.Vektor3,
                                 durvectorB As New Common.Math.SOLLETIX.Vektor3,
                                 durvectorC As New Common.Math.SOLLETIX.Vektor3

                                    durvectorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)
                                    durvectorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                    durvectorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)

                                    locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_z / 2.0 * durvectorA, durvectorA))
                                    locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_z / 2.0 * durvectorB, durvectorB))
                                    locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_z / 2.0 * durvectorC, durvectorC))

                                End If

                                Dim fea_feb_A As New Common.Math.SOLLETIX.Vektor3,
                             fea_feb_B As New Common.Math.SOLLETIX.Vektor3,
                             fea_feb_C As New Common.Math.SOLLETIX.Vektor3,
                             fea_feb_D As New Common.Math.SOLLETIX.Vektor3,
                             fea_feb_E As New Common.Math.SOLLETIX.Vektor3,
                             fea_feb_F As New Common.Math.SOLLETIX.Vektor3

                                fea_feb_A = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)
                                fea_feb_B = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                fea_feb_C = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)

                                fea_feb_D = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)
                                fea_feb_E = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                fea_feb_F = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)

                                ' All six feature hits are at radius D/2 with outward vectors.
                                ' Indices 0–2 and 3–5 are later lifted to H/3 and 2H/3.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * fea_feb_A, fea_feb_A))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * fea_feb_B, fea_feb_B))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * fea_feb_C, fea_feb_C))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * fea_feb_D, fea_feb_D))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * fea_feb_E, fea_feb_E))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * fea_feb_F, fea_feb_F))

                                'Var1 = DurchmesserPlane
                                '#
                                If locMessStrategyName = "TELRILIN_LB" Then

                                    Dim locVectorPlaneOnTop As New Common.Math.SOLLETIX.Vektor3

                                    ' Only LB gets a plane-on-top hit. Its radius dur_z/2 is 0
                                    ' when IsMeasureBasePlane is off, so it then sits on the
                                    ' center.
                                    locVectorPlaneOnTop = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                    locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_z / 2.0 * locVectorPlaneOnTop, locVectorPlaneOnTop))

                                End If

                                Dim lagebestVectorA As New Common.Math.SOLLETIX.Vektor3,
                             lagebestVectorB As New Common.Math.SOLLETIX.Vektor3,
                             lagebestVectorC As New Common.Math.SOLLETIX.Vektor3
                                lagebestVectorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)
                                lagebestVectorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                lagebestVectorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)

                                ' Three position hits at radius D/2 with outward vectors, at angle
                                ' arguments 70, 0 and -70.
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * lagebestVectorA, lagebestVectorA))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * lagebestVectorB, lagebestVectorB))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * lagebestVectorC, lagebestVectorC))

                                ' The position depth is zeroed after the depth-dependent planes
                                ' were already built, so it only removes the later shift of the
                                ' position hits.
                                CSVFeature.MeasureDepth_LageErkennung = 0

                                Dim locVectorFeatB_0_I As New Common.Math.SOLLETIX.Vektor3,
                             locVectorFeatB_120_II As New Common.Math.SOLLETIX.Vektor3,
                             locVectorFeatB_240_III As New Common.Math.SOLLETIX.Vektor3

                                locVectorFeatB_0_I = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 120)
                                locVectorFeatB_120_II = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                locVectorFeatB_240_III = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -120)

                                ' The radius is D/2 × 2/3 = D/3, inside the face; for example, D
                                ' 12 gives 4. These three points are projected onto the
                                ' plane-on-top reference H away from the center.
                                locVWPlaneOnTopBPHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * (2 / 3) * locVectorFeatB_0_I, locVectorFeatB_0_I))
                                locVWPlaneOnTopBPHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * (2 / 3) * locVectorFeatB_120_II, locVectorFeatB_120_II))
                                locVWPlaneOnTopBPHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + dur_D / 2.0 * (2 / 3) * locVectorFeatB_240_III, locVectorFeatB_240_III))

                            ' Cone pattern from Normteil.Kegel: D1 is the small diameter, D2 the
                            ' large one, DA gates the surface hits, and H is the height.
                            Case "TELRILIN_LA",
                             "TELRILIN_LF"
                                '#IN2-576 #

                                locSightVektor = locfeaturevektor
                                '#
                                Dim w As Double = CSVFeature.Normteil.Kegel.D1
                                Dim zb As Double = CSVFeature.Normteil.Kegel.D2
                                Dim z As Double = CSVFeature.Normteil.Kegel.DA
                                Dim dku As Double = CSVFeature.Normteil.Kegel.H
                                ' Half-angle of the cone in degrees from the radius change over
                                ' the height. For example, D1 10, D2 20 and H 40 give atan(5/40) ≈
                                ' 7.125°.
                                Dim CSVVWKegelWinkel As Double = System.Math.Atan(((zb / 2) - (w / 2)) / dku) * 180 / System.Math.PI
                                Dim locVector1 As New Common.Math.SOLLETIX.Vektor3
                                ' The orient vector is tilted by the cone angle about the line of
                                ' sight. Feature and position directions are built from the tilted
                                ' vector.
                                locVector1 = Common.Math.SOLLETIX.Structures.Vektor3.RotateVectorAboutVector(locorientvektor, loclineofsight, CSVVWKegelWinkel)

                                ' The two layout depths are 25/40 and 32.5/40 of H; for example, H
                                ' 40 gives 25 and 32.5. The cone branch after the switch lifts the
                                ' hits to the same fractions.
                                Dim dMesstiefe3u3 As Double = CSVFeature.Normteil.Kegel.H * 25 / 40
                                Dim dMesstiefe2u3 As Double = CSVFeature.Normteil.Kegel.H * 32.5 / 40
                                Dim l As Double
                                ' Cone diameter at the first depth. With the example above, 10 +
                                ' 2·(40−25)·sin 7.125° ≈ 10 + 30·0.124 ≈ 13.72.
                                l = w + 2 * (dku - dMesstiefe3u3) * System.Math.Sin(CSVVWKegelWinkel * System.Math.PI / 180)
                                Dim ll As Double
                                ' Cone diameter at the second depth: 10 + 2·7.5·0.124 ≈ 11.86 in
                                ' the same example.
                                ll = w + 2 * (dku - dMesstiefe2u3) * System.Math.Sin(CSVVWKegelWinkel * System.Math.PI / 180)

                                'IN2-576
                                locPlaneOnTop = New Common.Math.SOLLETIX.Plane(loccenter + dku * locplanevektor, locplanevektor, "")
                                ' The spacer is fixed at 3. The plane-on-top reference set just
                                ' before lies H along the plane vector.
                                CSVFeature.MeasureSpacer = 3

                                ' The surface hits are gated by DA being positive but placed at
                                ' radius D2/2, at angle arguments -70, 0 and 70.
                                If z > 0 Then
                                    Dim kegelvectorA0 As New Common.Math.SOLLETIX.Vektor3,
                                 kegelvectorB0 As New Common.Math.SOLLETIX.Vektor3,
                                 kegelvectorC0 As New Common.Math.SOLLETIX.Vektor3

                                    kegelvectorA0 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)
                                    kegelvectorB0 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                    kegelvectorC0 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)

                                    locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + zb / 2.0 * kegelvectorA0, kegelvectorA0))
                                    locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + zb / 2.0 * kegelvectorB0, kegelvectorB0))
                                    locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + zb / 2.0 * kegelvectorC0, kegelvectorC0))

                                End If

                                Dim kegelAllVectors0 As New Common.Math.SOLLETIX.Vektor3,
                             kegelAllVectors1 As New Common.Math.SOLLETIX.Vektor3,
                             kegelAllVectors2 As New Common.Math.SOLLETIX.Vektor3,
                             kegelAllVectors3 As New Common.Math.SOLLETIX.Vektor3,
                             kegelAllVectors4 As New Common.Math.SOLLETIX.Vektor3,
                             kegelAllVectors5 As New Common.Math.SOLLETIX.Vektor3

                                ' Three feature directions at 70, 0 and -70 are used with diameter
                                ' l, and three at -70, 0 and 70 with diameter ll. All keep their
                                ' outward vectors.
                                kegelAllVectors0 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, 70)
                                kegelAllVectors1 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, 0)
                                kegelAllVectors2 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, -70)

                                kegelAllVectors3 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, -70)
                                kegelAllVectors4 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, 0)
                                kegelAllVectors5 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, 70)

                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + l / 2.0 * kegelAllVectors0, kegelAllVectors0))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + l / 2.0 * kegelAllVectors1, kegelAllVectors1))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + l / 2.0 * kegelAllVectors2, kegelAllVectors2))

                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + ll / 2.0 * kegelAllVectors3, kegelAllVectors3))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + ll / 2.0 * kegelAllVectors4, kegelAllVectors4))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + ll / 2.0 * kegelAllVectors5, kegelAllVectors5))

                                'Var1 = DurchmesserPlane
                                'IN2-576
                                If locMessStrategyName = "TELRILIN_LA" Then

                                    Dim locVectorPlaneOnTop As New Common.Math.SOLLETIX.Vektor3

                                    locVectorPlaneOnTop = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                    ' Only LA gets a plane-on-top hit, at radius D2/2 and angle 0.
                                    locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + zb / 2 * locVectorPlaneOnTop, locVectorPlaneOnTop))
                                End If

                                Dim kegelAllVectors6 As New Common.Math.SOLLETIX.Vektor3,
                             kegelAllVectors7 As New Common.Math.SOLLETIX.Vektor3,
                             kegelAllVectors8 As New Common.Math.SOLLETIX.Vektor3

                                ' Position directions at 90, 0 and -90 from the tilted vector,
                                ' placed on diameter ll.
                                kegelAllVectors6 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, 90)
                                kegelAllVectors7 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, 0)
                                kegelAllVectors8 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locVector1, -90)

                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + ll / 2.0 * kegelAllVectors6, kegelAllVectors6))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + ll / 2.0 * kegelAllVectors7, kegelAllVectors7))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + ll / 2.0 * kegelAllVectors8, kegelAllVectors8))

                                '#IN2-364
                                CSVFeature.MeasureDepth_LageErkennung = 0

                                '#
                                Dim locVectorFeatB_0_I As New Common.Math.SOLLETIX.Vektor3,
                             locVectorFeatB_120_II As New Common.Math.SOLLETIX.Vektor3,
                             locVectorFeatB_240_III As New Common.Math.SOLLETIX.Vektor3

                                locVectorFeatB_0_I = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 120)
                                locVectorFeatB_120_II = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                locVectorFeatB_240_III = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -120)

                                ' PlaneOnTopBP points at D1/2 × 2/3 = D1/3; for example, D1 10
                                ' gives about 3.33.
                                locVWPlaneOnTopBPHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + w / 2.0 * (2 / 3) * locVectorFeatB_0_I, locVectorFeatB_0_I))
                                locVWPlaneOnTopBPHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + w / 2.0 * (2 / 3) * locVectorFeatB_120_II, locVectorFeatB_120_II))
                                locVWPlaneOnTopBPHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + w / 2.0 * (2 / 3) * locVectorFeatB_240_III, locVectorFeatB_240_III))

                            ' Slot pattern: Var1 is the width and Var2 the overall length. Both
                            ' are converted implicitly from the feature's text values, so empty or
                            ' non-numeric text throws into the outer handler.
                            Case "TELRILIN_DH",
                             "TELRILIN_DG",
                              "TELRILIN_DI",
                               "TELRILIN_IG",
                               "TELRILIN_IH",
                               "TELRILIN_II"

                                '#
                                Dim locVar1 As Double = CSVFeature.Var1
                                Dim locVar2 As Double = CSVFeature.Var2

                                Dim locVectorA As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorB As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorC As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorD As New Common.Math.SOLLETIX.Vektor3

                                locVectorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                locVectorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)
                                locVectorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -180)
                                locVectorD = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -270)

                                ' The end hits at 0 and -180 sit at Var2/2, and the side hits at
                                ' -90 and -270 at Var1/2. For example, 8 × 20 gives 10 at the ends
                                ' and 4 at the sides, all with outward vectors.
                                Dim locRectVWHitSurfaceD1_Outer As New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locVectorA, locVectorA)
                                Dim locRectVWHitSurfaceD1_Inner As New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * locVectorB, locVectorB)
                                Dim locRectVWHitSurfaceD2_Outer As New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locVectorC, locVectorC)
                                Dim locRectVWHitSurfaceD2_Inner As New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * locVectorD, locVectorD)

                                locVWSurfaceHits.Add(locRectVWHitSurfaceD1_Outer)
                                locVWSurfaceHits.Add(locRectVWHitSurfaceD1_Inner)
                                locVWSurfaceHits.Add(locRectVWHitSurfaceD2_Outer)
                                locVWSurfaceHits.Add(locRectVWHitSurfaceD2_Inner)

                                ' Distance from the center to each end-arc center. For example, 8
                                ' × 20 gives (20−8)/2 = 6.
                                Dim afterSpacerDist As Double = (locVar2 - locVar1) / 2
                                Dim locVectorG As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorH As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorI As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorJ As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorK As New Common.Math.SOLLETIX.Vektor3
                                Dim locVectorL As New Common.Math.SOLLETIX.Vektor3

                                locVectorG = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -70)
                                locVectorH = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)
                                locVectorI = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 70)
                                locVectorJ = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -250)
                                locVectorK = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -180)
                                locVectorL = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -110)

                                ' Three inward feature hits on the arc around the rear end center,
                                ' at angle arguments -250, -180 and -110 and radius Var1/2.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - afterSpacerDist * locorientvektor + locVar1 / 2.0 * locVectorJ, -locVectorJ))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - afterSpacerDist * locorientvektor + locVar1 / 2.0 * locVectorK, -locVectorK))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - afterSpacerDist * locorientvektor + locVar1 / 2.0 * locVectorL, -locVectorL))

                                ' Three inward feature hits on the arc around the front end
                                ' center, at -70, 0 and 70.
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + afterSpacerDist * locorientvektor + locVar1 / 2.0 * locVectorG, -locVectorG))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + afterSpacerDist * locorientvektor + locVar1 / 2.0 * locVectorH, -locVectorH))
                                locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + afterSpacerDist * locorientvektor + locVar1 / 2.0 * locVectorI, -locVectorI))

                                '#
                                Dim locRectVWLagebestD_Vector3 As New Common.Math.SOLLETIX.Vektor3
                                ' The plane-on-top hit is on a side at angle argument 90, radius
                                ' Var1/2.
                                locRectVWLagebestD_Vector3 = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 90)
                                Dim locLanglochDiff As Double

                                Select Case Me.EnumVWMP
                                    Case ENUM_VWMP.DH 'bei Vollmessung gibt es eine Fase, wir messen nahe dran bis 5 mm vor Toleranzgrenze auf dem Untergrund in der Tiefe
                                        locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * locRectVWLagebestD_Vector3, locRectVWLagebestD_Vector3))
                                    Case Else
                                        locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * locRectVWLagebestD_Vector3, locRectVWLagebestD_Vector3))
                                End Select

                                ' Position hits are the four surface hits with reversed vectors,
                                ' so they point inward.
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(locRectVWHitSurfaceD2_Inner.Point, -locRectVWHitSurfaceD2_Inner.Vector))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(locRectVWHitSurfaceD2_Outer.Point, -locRectVWHitSurfaceD2_Outer.Vector))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(locRectVWHitSurfaceD1_Inner.Point, -locRectVWHitSurfaceD1_Inner.Vector))
                                locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(locRectVWHitSurfaceD1_Outer.Point, -locRectVWHitSurfaceD1_Outer.Vector))

                                ' The long-slot flag is reset here for every slot, and is only set
                                ' again when one of the three rules below holds.
                                CSVFeature.IsLangesLangloch = False
                                locLanglochDiff = locVar2 - locVar1
                                ' A slot is long when the extra length exceeds the width, or
                                ' reaches 7 for widths under 10, or reaches 12 for widths of 10
                                ' and more. Examples: 8 × 20 gives 12 > 8, long; 10 × 18 gives 8,
                                ' short; 12 × 24 gives 12, not above 12 but 12 with width 10 or
                                ' more, long.
                                If locLanglochDiff > locVar1 Then
                                    CSVFeature.IsLangesLangloch = True
                                ElseIf locLanglochDiff >= 7.0 AndAlso locVar1 < 10.0 Then
                                    CSVFeature.IsLangesLangloch = True
                                ElseIf locLanglochDiff >= 12.0 AndAlso locVar1 >= 10.0 Then
                                    CSVFeature.IsLangesLangloch = True
                                End If

                                Dim locAlignOffset As Double
                                If CSVFeature.IsLangesLangloch Then
                                    ' Alignment offset is half the extra length minus 1; 8 × 20
                                    ' gives 5. Four alignment hits follow: two on one long side at
                                    ' ±5 along the orient vector, pointing against the line of
                                    ' sight, and the two outer end points reversed.
                                    locAlignOffset = (locVar2 - locVar1) / 2.0 - 1.0
                                    locVWFeatureOnAlignmentHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locAlignOffset * locorientvektor + locVar1 / 2.0 * loclineofsight, -loclineofsight))
                                    locVWFeatureOnAlignmentHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locAlignOffset * locorientvektor + locVar1 / 2.0 * loclineofsight, -loclineofsight))
                                    locVWFeatureOnAlignmentHits.Add(New Common.Math.SOLLETIX.VectorPoint(locRectVWHitSurfaceD2_Outer.Point, -locRectVWHitSurfaceD2_Outer.Vector))
                                    locVWFeatureOnAlignmentHits.Add(New Common.Math.SOLLETIX.VectorPoint(locRectVWHitSurfaceD1_Outer.Point, -locRectVWHitSurfaceD1_Outer.Vector))
                                End If

                            ' Rectangle pattern: Var1 is the width along the line of sight and
                            ' Var2 the length along the orient vector. CDbl throws for empty or
                            ' non-numeric text.
                            Case "TELRILIN_EG",
                             "TELRILIN_EH",
                             "TELRILIN_EI"

                                '#
                                Dim locVar1 As Double = CDbl(CSVFeature.Var1)
                                Dim locVar2 As Double = CDbl(CSVFeature.Var2)
                                Dim locRechteckDiff As Double = locVar2 - locVar1
                                CSVFeature.IsLangesRechteckloch = False
                                ' Long when the length exceeds the width by more than 7, strictly.
                                ' For example, 6 × 20 gives 14, long; 6 × 13 gives exactly 7,
                                ' short.
                                If locRechteckDiff > 7.0 Then
                                    CSVFeature.IsLangesRechteckloch = True
                                End If

                                ' Surface hits are placed on the four side midpoints with outward
                                ' directions. The two width-side hits take the plane-orient line
                                ' of sight as their vector.
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * loclineofsight, +loclineofsightPlaneOrient))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locVar2 / 2.0 * locorientvektor, -locorientvektor))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locVar1 / 2.0 * loclineofsight, -loclineofsightPlaneOrient))
                                locVWSurfaceHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locorientvektor, locorientvektor))

                                ' The inner offsets keep the probe 1 plus its radius away from
                                ' each corner. For example, 6 × 20 with radius 1 gives 1 across
                                ' and 8 along.
                                Dim locOffsetQuer As Double = locVar1 / 2.0 - 1.0 - dprobeRad
                                Dim locOffsetLaengs As Double = locVar2 / 2.0 - 1.0 - dprobeRad

                                If CSVFeature.IsLangesRechteckloch Then
                                    ' Ten inward feature hits for a long rectangle: two on each
                                    ' long side at ±the length offset, and three on each short end
                                    ' at 0 and ±the width offset.
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locOffsetLaengs * locorientvektor + locVar1 / 2.0 * loclineofsight, -loclineofsight))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locOffsetLaengs * locorientvektor + locVar1 / 2.0 * loclineofsight, -loclineofsight))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locVar2 / 2.0 * locorientvektor + locOffsetQuer * loclineofsight, locorientvektor))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locVar2 / 2.0 * locorientvektor, locorientvektor))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locVar2 / 2.0 * locorientvektor - locOffsetQuer * loclineofsight, locorientvektor))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locOffsetLaengs * locorientvektor - locVar1 / 2.0 * loclineofsight, +loclineofsight))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locOffsetLaengs * locorientvektor - locVar1 / 2.0 * loclineofsight, +loclineofsight))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locorientvektor - locOffsetQuer * loclineofsight, -locorientvektor))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locorientvektor, -locorientvektor))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locorientvektor + locOffsetQuer * loclineofsight, -locorientvektor))
                                Else
                                    ' Four inward feature hits for a short rectangle, one on each
                                    ' side midpoint.
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locorientvektor, -locorientvektor))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locVar2 / 2.0 * locorientvektor, +locorientvektor))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * loclineofsight, -loclineofsight))
                                    locVWFeatureHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - locVar1 / 2.0 * loclineofsight, loclineofsight))
                                End If

                                If CSVFeature.IsLangesRechteckloch Then
                                    Dim locVectorPlaneOnTop As New Common.Math.SOLLETIX.Vektor3
                                    locVectorPlaneOnTop = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 90)
                                    ' The plane-on-top hit is at angle argument 90, radius Var1/2,
                                    ' in both branches.
                                    locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * locVectorPlaneOnTop, locVectorPlaneOnTop))

                                    Dim locVectorA As New Common.Math.SOLLETIX.Vektor3
                                    Dim locVectorB As New Common.Math.SOLLETIX.Vektor3
                                    Dim locVectorC As New Common.Math.SOLLETIX.Vektor3
                                    Dim locVectorD As New Common.Math.SOLLETIX.Vektor3
                                    Dim locVectorE As New Common.Math.SOLLETIX.Vektor3
                                    Dim locVectorF As New Common.Math.SOLLETIX.Vektor3

                                    locVectorA = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)
                                    locVectorB = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -270)
                                    locVectorC = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -270)
                                    locVectorD = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -90)
                                    locVectorE = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, -180)
                                    locVectorF = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 0)

                                    ' Four position hits lie 2 forward or back along the orient
                                    ' vector on the two long sides at radius Var1/2, and two on
                                    ' the ends at Var2/2. Every vector is reversed to point
                                    ' inward.
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + 2.0 * locorientvektor + locVar1 / 2.0 * locVectorA, -locVectorA))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + 2.0 * locorientvektor + locVar1 / 2.0 * locVectorB, -locVectorB))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - 2.0 * locorientvektor + locVar1 / 2.0 * locVectorC, -locVectorC))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter - 2.0 * locorientvektor + locVar1 / 2.0 * locVectorD, -locVectorD))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locVectorE, -locVectorE))
                                    locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar2 / 2.0 * locVectorF, -locVectorF))
                                Else
                                    Dim locVectorPlaneOnTop As New Common.Math.SOLLETIX.Vektor3
                                    locVectorPlaneOnTop = Me.Get_RotatedVectorInCADRefernce(locDmisMatrixOnPlaneVektor_CAD, locorientvektor, 90)
                                    locVWPlaneOnTopHits.Add(New Common.Math.SOLLETIX.VectorPoint(loccenter + locVar1 / 2.0 * locVectorPlaneOnTop, locVectorPlaneOnTop))

                                    For Each p As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWSurfaceHits
                                        ' A short rectangle uses its four surface hits, reversed
                                        ' to point inward, as position hits.
                                        locVWLagebestHits.Add(New Common.Math.SOLLETIX.VectorPoint(p.Point, -p.Vector))
                                    Next
                                End If

                            ' An unlisted strategy name adds no points. The loops below then only
                            ' see what the new pattern's lists already hold.
                            Case Else

                        End Select

                        '#
                        For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWFeatureHits
                            ' Feature hits are cloned into FeatHitsCALC before the projection
                            ' steps overwrite them, so FeatHitsCALC keeps the nominal layout.
                            VWMP.FeatHitsCALC.Add(r.Clone())
                        Next

                        '#
                        For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWSurfaceHits
                            ' Two lines along the sight vector: one from the hit pushed out by
                            ' MeasureSpacer along its own vector, one from the hit itself. The
                            ' reference plane here is still the one chosen before the strategy
                            ' cases, since the standard-part branches replace it only afterwards.
                            Dim locLO_SurfaceVWHitAufSpacer As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point + CSVFeature.MeasureSpacer * r.Vector, locSightVektor)
                            Dim locLO_SurfaceVWHitAuf0mm As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)

                            '#Schnittpunkt
                            r.Point = locLO_SurfaceVWHitAuf0mm.Intersect(locPlaneSurfWithHitDepth)

                            ' The surface hit lies where the pushed-out line meets the reference
                            ' plane and takes the plane vector as its direction. For example, with
                            ' a spacer of 3 it lands 3 outside the nominal edge point.
                            Dim locVWHitOnSurface As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                            locVWHitOnSurface.VP.Point = locLO_SurfaceVWHitAufSpacer.Intersect(locPlaneSurfWithHitDepth)
                            locVWHitOnSurface.VP.Vector = locplanevektor
                            locVWSurfaceCollection.Add(locVWHitOnSurface)

                            ' The raw point's vector becomes the unit direction from the surface
                            ' hit back to the projected nominal point. With a positive spacer,
                            ' this reverses the in-plane part of the original vector.
                            r.Vector = (r.Point - locVWHitOnSurface.VP.Point).ToVector.Normalize()

                            Dim locVWHitOnSurfaceFlipped As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                            ' Flipped counterpart: the pushed-out line meets SurfPlaneFlipped, and
                            ' the direction is the reversed plane vector.
                            locVWHitOnSurfaceFlipped.VP.Point = locLO_SurfaceVWHitAufSpacer.Intersect(VWMP.SurfPlaneFlipped)
                            locVWHitOnSurfaceFlipped.VP.Vector = -locplanevektor
                            VWMP.IstEbene1HitsFlipped.Add(locVWHitOnSurfaceFlipped)
                        Next

                        If CSVFeature.HasMeasuredPlane Then
                            ' The plane-hit direction check only runs when the feature has a
                            ' measured plane.
                            locVWSurfaceCollection.VerifyPlaneHitsDirection()
                        End If

                        ' Only the cylinder and cone cases add PlaneOnTopBP points here. Each is
                        ' projected along the sight vector onto the plane-on-top reference and
                        ' takes the plane vector as its direction.
                        For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWPlaneOnTopBPHits

                            Dim locLO_PlaneOnTopVWHitAuf0mm As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)

                            Dim locPlaneOnTopVWHitAuf0mm_VWHit As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                            locPlaneOnTopVWHitAuf0mm_VWHit.VP.Point = locLO_PlaneOnTopVWHitAuf0mm.Intersect(locPlaneOnTop)
                            locPlaneOnTopVWHitAuf0mm_VWHit.VP.Vector = locplanevektor
                            locVWPlaneOnTopCollection.Add(locPlaneOnTopVWHitAuf0mm_VWHit)

                        Next

                        For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWPlaneOnTopHits
                            ' The offset is 5 for the standard parts TELRILIN_LB, TELRILIN_LA, TELRILIN_HM and
                            ' TELRILIN_LD. Otherwise it is MeasureSpacer + 2, so a spacer of 3 also
                            ' gives 5.
                            Dim roversize As Double = CSVFeature.MeasureSpacer
                            ' CK, CB and DH use 5 regardless of the spacer; this check uses
                            ' EnumVWMP, before the strategy name is looked at.
                            Select Case CSVFeature.EnumVWMP
                                Case ENUM_VWMP.CK,
                                 ENUM_VWMP.CB,
                                 ENUM_VWMP.DH
                                    roversize = 5
                                Case Else
                                    If locMessStrategyName = "TELRILIN_LB" OrElse
                                     locMessStrategyName = "TELRILIN_LA" OrElse
                                     locMessStrategyName = "TELRILIN_HM" OrElse
                                     locMessStrategyName = "TELRILIN_LD" Then
                                        roversize = 5
                                    Else
                                        ' Every other strategy adds 2 to its spacer; for example,
                                        ' a spacer of 4 gives 6.
                                        roversize = CSVFeature.MeasureSpacer + 2
                                    End If
                            End Select

                            ' As with the surface hits, one line starts at the hit pushed out by
                            ' the computed offset and one at the hit itself, both along the sight
                            ' vector.
                            Dim locLO_PlaneOnTopVWHitAuf5mm As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point + roversize * r.Vector, locSightVektor)
                            Dim locLO_PlaneOnTopVWHitAuf0mm As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)

                            '#Schnittpunkt
                            r.Point = locLO_PlaneOnTopVWHitAuf0mm.Intersect(locPlaneSurfWithHitDepth)
                            locLO_PlaneOnTopVWHitAuf0mm = New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)

                            '#
                            Dim locVWHitOnPlaneOnTopAuf0mm As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                            locVWHitOnPlaneOnTopAuf0mm.VP.Point = locLO_PlaneOnTopVWHitAuf5mm.Intersect(locPlaneSurfWithHitDepth)
                            locVWHitOnPlaneOnTopAuf0mm.VP.Vector = CSVFeature.PlaneVector
                            ' The hit takes PlaneVector, not the normalized plane vector, as its
                            ' direction. Afterwards the raw point's vector is replaced by the unit
                            ' direction from this hit back to the projected point.
                            locVWPlaneOnTopBPCollection.Add(locVWHitOnPlaneOnTopAuf0mm)

                            '#
                            r.Vector = (r.Point - locVWHitOnPlaneOnTopAuf0mm.VP.Point).ToVector.Normalize()

                            '#
                            Dim locLO_PlaneOnTopVWHitAuf0mmFlipped As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                            ' Flipped counterpart on SurfPlaneFlipped, with the reversed
                            ' PlaneVector.
                            locLO_PlaneOnTopVWHitAuf0mmFlipped.VP.Point = locLO_PlaneOnTopVWHitAuf5mm.Intersect(VWMP.SurfPlaneFlipped)
                            locLO_PlaneOnTopVWHitAuf0mmFlipped.VP.Vector = -CSVFeature.PlaneVector
                            VWMP.VapHitsFlipped.Add(locLO_PlaneOnTopVWHitAuf0mmFlipped)
                        Next

                        'here for mst parameter based normmass teil
                        Dim locPlaneNormteil As Common.Math.SOLLETIX.Plane = Nothing

                        ' How feature points become FeatHits depends on the standard part. No
                        ' part, GEWINDE or MST_PARAMETER use the generic depth projection.
                        ' Cylinder, threaded pin, cone and cap nut lift fixed index groups to part
                        ' heights. UNBEKANNT projects without measure-depth hits. Any part not
                        ' matched by these branches adds no feature hits.
                        If Me.Normteil Is Nothing OrElse
                     Me.Normteil.Typ = NORMTEILTYP.GEWINDE OrElse Me.Normteil.Typ = NORMTEILTYP.MST_PARAMETER Then
                            'CSV Messstrategie nicht generisch

                            If locMessStrategyName = "TELRILIN_LC" Then

                                ' For TELRILIN_LC the feature hits keep their position and direction
                                ' without projection.
                                For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWFeatureHits
                                    ' For TELRILIN_LC, each feature hit is taken over with its
                                    ' laid-out point and vector.
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    locVWHitLagebest.VP.Point = r.Point
                                    locVWHitLagebest.VP.Vector = r.Vector
                                    locVWHitsCollection.Add(locVWHitLagebest)
                                Next

                            Else
                                '#
                                For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWFeatureHits
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    locVWHitLagebest.VP.Point = r.Point
                                    ' The hit first takes the raw point and vector; its point is
                                    ' replaced two lines later.
                                    locVWHitLagebest.VP.Vector = r.Vector

                                    Dim locLO_LagebestVWHitAuf5mm As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)
                                    ' r itself is overwritten with its projection on the reference
                                    ' plane, so the list holds projected points after this loop.
                                    r.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLO_LagebestVWHitAuf5mm, locPlaneSurfWithHitDepth)
                                    ' The hit is moved by MeasureDepth back along the sight
                                    ' vector. For example, MeasureDepth 2 moves it 2 against the
                                    ' sight vector, and a negated depth of -1.5 from the flip
                                    ' handling moves it 1.5 along it.
                                    locVWHitLagebest.VP.Point = r.Point - CSVFeature.MeasureDepth * locSightVektor

                                    Dim locVWHitAtMeasureDepth As New Common.ProcessINSFile.VWLochmessung.ClsVWHit

                                    ' The ID carries the hit's index in the feature list; for
                                    ' example, the first hit gets VWHitAtMeasureDepth_0.
                                    locVWHitAtMeasureDepth.ID = "VWHitAtMeasureDepth_" & locVWFeatureHits.IndexOf(r)
                                    ' The measure-depth hit lies where the sight line meets the
                                    ' measure-depth plane. That plane was built before the
                                    ' strategy cases changed MeasureDepth.
                                    locVWHitAtMeasureDepth.VP.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLO_LagebestVWHitAuf5mm, locPlaneOnTopWithHitDepth)
                                    locVWHitAtMeasureDepth.VP.Vector = r.Vector
                                    locVWHitsFeatAtMeasureDepthCollection.Add(locVWHitAtMeasureDepth)

                                    locVWHitsCollection.Add(locVWHitLagebest)

                                Next
                                'wird in der DMIS übertragen
                                Dim locLineOnMeasureDepth As New Common.Math.SOLLETIX.Line(CSVFeature.Center, locSightVektor)
                                ' The collection center is the feature center projected along the
                                ' sight vector onto the same measure-depth plane.
                                locVWHitsFeatAtMeasureDepthCollection.Center = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLineOnMeasureDepth, locPlaneOnTopWithHitDepth)
                            End If

                        ElseIf CSVFeature.Normteil.Zylinder IsNot Nothing OrElse CSVFeature.Normteil.Gewindestift IsNot Nothing Then

                            If locMessStrategyName = "TELRILIN_LB" OrElse
                                   locMessStrategyName = "TELRILIN_LG" Then
                                '#
                                Dim z As Double = CSVFeature.Normteil.Zylinder.H * 1 / 3
                                ' Heights along the sight vector are one and two thirds of the
                                ' cylinder height; for example, H 30 gives 10 and 20.
                                Dim zz As Double = CSVFeature.Normteil.Zylinder.H * 2 / 3

                                locPlaneNormteil = New Common.Math.SOLLETIX.Plane(loccenter + z * locSightVektor, locSightVektor, "")

                                ' Indices 0 to 2 are lifted to the lower plane, so at least six
                                ' feature hits are expected; the cylinder case adds exactly six.
                                For indexI As Integer = 0 To 2
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                    locVWPointLagebest = locVWFeatureHits(indexI)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector
                                    Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                    locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneNormteil)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitsCollection.Add(locVWHitLagebest)
                                Next indexI

                                ' Indices 3 to 5 go to the upper plane, which afterwards becomes
                                ' the reference plane for the position and alignment hits. The
                                ' surface and plane-on-top hits were already projected onto the
                                ' earlier plane.
                                Dim locPlaneAtMeasureDepth As New Common.Math.SOLLETIX.Plane(loccenter + zz * locSightVektor, locSightVektor, "")
                                For indexII As Integer = 3 To 5
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                    locVWPointLagebest = locVWFeatureHits(indexII)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector
                                    Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                    locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneAtMeasureDepth)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitsCollection.Add(locVWHitLagebest)
                                Next indexII
                                '#
                                locPlaneSurfWithHitDepth = locPlaneAtMeasureDepth

                            ElseIf locMessStrategyName = "TELRILIN_LD" Then

                                'CSV Messstrategie nicht generisch
                                Dim z As Double = CSVFeature.Normteil.Gewindestift.T + 3
                                ' The first thread height is T + 3. The remaining way, H − 3,
                                ' decides how many pitches fit. For example, T 2, H 20 and pitch
                                ' 1.5 give z 5 and way 17; six pitches (9) fit, so zz is 9.5 and
                                ' zzz is 14.
                                Dim zz As Double = 0.0
                                Dim zzz As Double = 0.0
                                Dim weg As Double = CSVFeature.Normteil.Gewindestift.H - 3

                                If 6 * CSVFeature.Normteil.Gewindestift.Pitch <= weg Then
                                    zz = z + 3 * CSVFeature.Normteil.Gewindestift.Pitch
                                    zzz = z + 6 * CSVFeature.Normteil.Gewindestift.Pitch
                                ElseIf 4 * CSVFeature.Normteil.Gewindestift.Pitch <= weg Then
                                    ' If only four pitches fit, the groups are spaced two pitches
                                    ' apart; if only two fit, one pitch apart.
                                    zz = z + 2 * CSVFeature.Normteil.Gewindestift.Pitch
                                    zzz = z + 4 * CSVFeature.Normteil.Gewindestift.Pitch
                                ElseIf 2 * CSVFeature.Normteil.Gewindestift.Pitch <= weg Then
                                    zz = z + 1 * CSVFeature.Normteil.Gewindestift.Pitch
                                    zzz = z + 2 * CSVFeature.Normteil.Gewindestift.Pitch
                                Else
                                    ' When not even two pitches fit, zz is one below the end of
                                    ' the way and zzz stays 0, so the third group is not added.
                                    ' For example, T 2, H 5 and pitch 1.5 give way 2 and zz 6.
                                    zz = z + weg - 1 'ein Gang unter dem kopf
                                End If

                                '#
                                For indexI As Integer = 0 To 2
                                    ' The first-group plane at height z is rebuilt identically on
                                    ' each pass. After the branch, this plane becomes the
                                    ' reference plane.
                                    locPlaneNormteil = New Common.Math.SOLLETIX.Plane(loccenter + z * locSightVektor, locSightVektor, "")
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                    locVWPointLagebest = locVWFeatureHits(indexI)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector
                                    Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                    locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneNormteil)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point

                                    locVWHitsCollection.Add(locVWHitLagebest)

                                Next indexI
                                '#3...5
                                '#
                                For indexII As Integer = 3 To 5
                                    ' Indices 3 to 5 are lifted to height zz.
                                    Dim locPlaneAtMeasureDepth As New Common.Math.SOLLETIX.Plane(loccenter + zz * locSightVektor, locSightVektor, "")
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                    locVWPointLagebest = locVWFeatureHits(indexII)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector
                                    Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                    locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneAtMeasureDepth)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitsCollection.Add(locVWHitLagebest)
                                Next indexII

                                ' Second Segment (if applicable)
                                '#
                                If zzz <> 0.0 Then
                                    ' Indices 6 to 8 are only lifted when zzz was set. The
                                    ' threaded-pin case lays out exactly nine feature hits.
                                    ' Afterwards the reference plane is the first-group plane at
                                    ' z, which the position and alignment hits then use.
                                    For indexIII As Integer = 6 To 8
                                        Dim locPlaneAtMeasureDepth As New Common.Math.SOLLETIX.Plane(loccenter + zzz * locSightVektor, locSightVektor, "")
                                        Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                        Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                        locVWPointLagebest = locVWFeatureHits(indexIII)
                                        locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                        locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector
                                        Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                        locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneAtMeasureDepth)
                                        locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                        locVWHitsCollection.Add(locVWHitLagebest)
                                    Next
                                End If
                                'wird in der DMIS übertragen
                                locPlaneSurfWithHitDepth = locPlaneNormteil
                            End If

                        ElseIf CSVFeature.Normteil.Kegel IsNot Nothing Then

                            'CSV Messstrategie nicht generisch und
                            'LA,LF
                            If (locMessStrategyName = "TELRILIN_LA" OrElse
                                locMessStrategyName = "TELRILIN_LF") Then

                                ' The same fractions of H as the cone layout depths; for example,
                                ' H 40 gives 25 and 32.5.
                                Dim z As Double = CSVFeature.Normteil.Kegel.H * 25 / 40
                                Dim zz As Double = CSVFeature.Normteil.Kegel.H * 32.5 / 40

                                ' Indices 0 to 2 go to the plane at the first depth, which
                                ' afterwards also becomes the reference plane.
                                locPlaneNormteil = New Common.Math.SOLLETIX.Plane(loccenter + z * locSightVektor, locSightVektor, "")

                                '#Punkte 1, 2, 3 messen hier
                                For indexI As Integer = 0 To 2
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                    locVWPointLagebest = locVWFeatureHits(indexI)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector

                                    Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                    locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneNormteil)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitsCollection.Add(locVWHitLagebest)
                                Next indexI

                                '#Punkte 4, 5, 6 messen hier
                                Dim locPlaneAtMeasureDepth As New Common.Math.SOLLETIX.Plane(loccenter + zz * locSightVektor, locSightVektor, "")
                                ' Indices 3 to 5 go to the plane at the second depth.
                                For indexII As Integer = 3 To 5
                                    Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                    Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                    locVWPointLagebest = locVWFeatureHits(indexII)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector

                                    Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                    locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneAtMeasureDepth)
                                    locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                    locVWHitsCollection.Add(locVWHitLagebest)
                                Next indexII

                                '#
                                locPlaneSurfWithHitDepth = locPlaneNormteil
                            End If

                        ElseIf CSVFeature.Normteil.Kugel IsNot Nothing Then

                        ElseIf CSVFeature.Normteil.Hutmutter IsNot Nothing Then

                            '#
                            Dim z2 As Double = CSVFeature.Normteil.Hutmutter.H2
                            ' The strategy name is not checked: any part with a Hutmutter reaches
                            ' this branch and reads indices 0 to 5, so it expects at least six
                            ' feature hits. Indices 0–2 go to height H2 and 3–5 to H1, and the H2
                            ' plane becomes the reference plane.
                            Dim z1 As Double = CSVFeature.Normteil.Hutmutter.H1
                            locPlaneNormteil = New Common.Math.SOLLETIX.Plane(loccenter + z2 * locSightVektor, locSightVektor, "")

                            For indexI As Integer = 0 To 2
                                Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                locVWPointLagebest = locVWFeatureHits(indexI)
                                locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector
                                Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneNormteil)
                                locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                locVWHitsCollection.Add(locVWHitLagebest)
                            Next indexI

                            '#3...5
                            Dim locPlaneAtMeasureDepth As New Common.Math.SOLLETIX.Plane(loccenter + z1 * locSightVektor, locSightVektor, "")
                            For indexII As Integer = 3 To 5
                                Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                Dim locVWPointLagebest As New Common.Math.SOLLETIX.VectorPoint
                                locVWPointLagebest = locVWFeatureHits(indexII)
                                locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                locVWHitLagebest.VP.Vector = locVWPointLagebest.Vector
                                Dim locLine As New Common.Math.SOLLETIX.Line(locVWPointLagebest.Point, locSightVektor)
                                locVWPointLagebest.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLine, locPlaneAtMeasureDepth)
                                locVWHitLagebest.VP.Point = locVWPointLagebest.Point
                                locVWHitsCollection.Add(locVWHitLagebest)
                            Next indexII
                            'wird in der DMIS übertragen
                            locPlaneSurfWithHitDepth = locPlaneNormteil

                        ElseIf Me.Normteil.Typ = NORMTEILTYP.UNBEKANNT Then

                            ' Unknown part type: the same projection and depth shift as the
                            ' generic path, without the separate measure-depth hits or collection
                            ' center.
                            For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWFeatureHits

                                Dim locVWHitLagebest As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                                locVWHitLagebest.VP.Point = r.Point
                                locVWHitLagebest.VP.Vector = r.Vector

                                Dim locLO_LagebestVWHitAuf5mm As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)
                                r.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLO_LagebestVWHitAuf5mm, locPlaneSurfWithHitDepth)
                                locVWHitLagebest.VP.Point = r.Point - CSVFeature.MeasureDepth * locSightVektor
                                locVWHitsCollection.Add(locVWHitLagebest)

                            Next

                        End If

                        '#
                        Dim locMeasureDepth_LageErkennung As Double = CSVFeature.MeasureDepth_LageErkennung
                        ' Cap nuts take no position-depth shift, whatever value the feature holds.
                        If Me.Normteil Is Nothing = False Then
                            If Me.Normteil.Hutmutter IsNot Nothing Then
                                locMeasureDepth_LageErkennung = 0
                            End If
                        End If

                        '#
                        For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWLagebestHits
                            ' Position hits are cloned into LagebestHitsCALC before their points
                            ' are overwritten below.
                            VWMP.LagebestHitsCALC.Add(r.Clone())

                            '#
                            Dim locLageBestHit As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                            ' VP is set to r, and its point is then replaced by the projection
                            ' chosen below.
                            locLageBestHit.VP = r
                            Dim locLO_VWHitSurface As Common.Math.SOLLETIX.Line = New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)
                            Dim locTestPoint As New Common.Math.SOLLETIX.Point

                            Select Case CSVFeature.EnumVWMP
                                ' Slot and rectangle codes project onto the position-depth plane
                                ' built before the strategy cases, and receive no further depth
                                ' shift.
                                Case ENUM_VWMP.EG, ENUM_VWMP.EH, ENUM_VWMP.EI, ENUM_VWMP.DH

                                    locLageBestHit.VP.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLO_VWHitSurface, locPlaneOnTopWithHitDepth_LageErkennung)
                                    locVWLagebestBPCollection.Add(locLageBestHit)

                                    '#
                                    If locVWLagebestHits.IndexOf(r) = 0 Then
                                        ' Only the first position hit sets the collection center:
                                        ' the feature center projected onto the same plane.
                                        Dim locLineOnMeasureDepth As New Common.Math.SOLLETIX.Line(CSVFeature.Center, locSightVektor)
                                        locVWLagebestBPCollection.Center = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLineOnMeasureDepth, locPlaneOnTopWithHitDepth_LageErkennung)
                                    End If

                                Case Else
                                    If locMessStrategyName = "TELRILIN_LD" Then
                                        Dim locZ As Double = 0.0
                                        If Me.Normteil Is Nothing = False Then
                                            If Me.Normteil.Gewindestift Is Nothing = False Then
                                                ' Height halfway along the thread past T; for
                                                ' example, T 2 and H 20 give (20−2)/2 + 2 = 11.
                                                ' Without a Gewindestift it stays 0.
                                                locZ = ((Me.Normteil.Gewindestift.H - Me.Normteil.Gewindestift.T) / 2 + Me.Normteil.Gewindestift.T)
                                            End If
                                        End If
                                        ' Plane through the hit moved locZ along the reference
                                        ' plane's normal. When that normal is the sight vector, as
                                        ' after the threaded-pin branch, the test point is the hit
                                        ' moved locZ along the sight vector.
                                        Dim locPlaneOnMeasureDepthX As Common.Math.SOLLETIX.Plane = New Common.Math.SOLLETIX.Plane(r.Point + (locZ * CType(locPlaneSurfWithHitDepth, Common.Math.SOLLETIX.Line).Vector).ToPoint, CType(locPlaneSurfWithHitDepth, Common.Math.SOLLETIX.Line).Vector, "")
                                        locTestPoint = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLO_VWHitSurface, locPlaneOnMeasureDepthX)

                                    Else
                                        ' All other strategies project onto the current reference
                                        ' plane, which the standard-part branches may have
                                        ' replaced.
                                        locTestPoint = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLO_VWHitSurface, locPlaneSurfWithHitDepth)
                                    End If
                                    ' Moved by the position-finding depth against the sight
                                    ' vector. That depth is 0 for TELRILIN_LD, the cylinder and cone
                                    ' strategies, and cap nuts.
                                    locLageBestHit.VP.Point = locTestPoint - locMeasureDepth_LageErkennung * locSightVektor
                                    ' These hits are then shifted by the position depth read after
                                    ' the switch, not by the value the depth planes used.
                                    locVWLagebestBPCollection.Add(locLageBestHit)
                            End Select
                        Next

                        '#
                        For Each r As Common.ProcessINSFile.VWLochmessung.ClsVectorPoint In locVWFeatureOnAlignmentHits
                            ' Only long slots add alignment points. Each raw point is first
                            ' projected onto the current reference plane.
                            Dim locVWFOAHit As New Common.ProcessINSFile.VWLochmessung.ClsVWHit
                            locVWFOAHit.VP = r
                            Dim locLo_VWFOAHit As New Common.Math.SOLLETIX.Line(r.Point, locSightVektor)
                            r.Point = Common.Math.SOLLETIX.Structures.Point3.IntersectLinePlane(locLo_VWFOAHit, locPlaneSurfWithHitDepth)
                            ' The hit is then moved by MeasureDepth against the sight vector,
                            ' using the depth as left by the strategy cases.
                            locVWFOAHit.VP.Point = locVWFOAHit.VP.Point - CSVFeature.MeasureDepth * locSightVektor
                            locVWHitsFeatOnAlignCollection.Add(locVWFOAHit)
                        Next

                        ' The result is the hit pattern's VWLochMessung, which holds the
                        ' collections filled above.
                        locVWLochMessung = Me.Hitpattern.VWLochMessung

                End Select

            Catch ex As Exception
                ' A modal warning shows the exception message and blocks until dismissed. Points
                ' added before the failure stay in the pattern's collections, and the method
                ' returns Nothing.
                System.Windows.MessageBox.Show(ex.Message, "Berechne_AlleVWLochPunkteInCADReference", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

            ' Nothing after a caught exception; otherwise the object from the branch that ran.
            Return locVWLochMessung
        End Function

    End Class

End Namespace
