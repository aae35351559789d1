' Turns a tolerance item into an axis letter, nominal and output flag per company, computes
' TELRILIN cut and edge points from a sibling TELRILIN_FORM_PT1 feature in the same OPR, and
' mirrors or flips this feature's vectors. Mirroring writes into a counterpart found by this
' feature's ID in a supplied list: its name, input line and Orient are rewritten, its Y and
' J-family values are set to the negated values of this feature, and then the mirror methods of
' its TG, TXT and MST members are called. FlipVector and ResetToUnflippedVector rebuild I, J, K
' and the numbered sets from the *Unflipped strings, so a change to those strings takes effect at
' the next flip or reset. The IsMarkedForFlipVector flag they set changes the result of
' Compute_EdgePointForBK_TARG, so that result depends on which of the two ran last. Failures are
' reported by message box and turned into False or Nothing rather than thrown.
Imports System.ComponentModel
Imports System.Text.Json.Serialization
Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.Math
Imports Common.ProcessINSFile.Const_ProcessINSFile
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.SerializableCommentClasses

Namespace ProcessINSFile
Partial Public Class ClsCSVFeature : Implements ICloneable
    Implements INotifyPropertyChanged
    Implements ICSVFeature

#Region "E-Rule - TOL ..."
    ''' <summary>
    ''' Maps the item's Type code to an axis letter, the allowed axis letters, a nominal and one of
    ''' five ERule output flags, with branches per CSVSettings.Firma; for LANROMEX it then links the
    ''' item to the K-field and level entries at position IndexAxis. Unsupported combinations only
    ''' raise a warning box, so the function still returns True for them; only an exception gives
    ''' False.
    ''' </summary>
    Private Function ProcessTOLItem(ByRef Item As CSV_TOL, ByVal AxisType As String, IndexAxis As Integer) As Boolean
        Dim ProcName As String = String.Format("{0} - {1}", ConstClassName, NameOf(ProcessTOLItem))
        Dim bRet As Boolean = False

        Try
            ' Type codes 10, 11 and 12 each bind the item to one fixed axis and copy this
            ' feature's X, Y or Z string as the nominal; e.g. Type "11" gives axis Y, nominal =
            ' Me.Y and output flag 2.
            Select Case Item.Type
                Case "10"
                    OutputFlags.Is_TolItem_1_ERuleDimension = Item.OutputFlag

                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.LANROMEX
                            ' For LANROMEX the output flag is forced on, whatever the CSV flag says.
                            OutputFlags.Is_TolItem_1_ERuleDimension = True
                    End Select

                    Item.PossibleAxisLetters = New String() {"X"}
                    Item.AxisLetter = "X"
                    Item.Nominal = X

                Case "11"
                    OutputFlags.Is_TolItem_2_ERuleDimension = Item.OutputFlag

                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.LANROMEX
                            OutputFlags.Is_TolItem_2_ERuleDimension = True
                    End Select

                    Item.PossibleAxisLetters = New String() {"Y"}
                    Item.AxisLetter = "Y"
                    Item.Nominal = Y

                Case "12"
                    OutputFlags.Is_TolItem_3_ERuleDimension = Item.OutputFlag
                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.LANROMEX
                            OutputFlags.Is_TolItem_3_ERuleDimension = True
                    End Select

                    Item.PossibleAxisLetters = New String() {"Z"}
                    Item.AxisLetter = "Z"
                    Item.Nominal = Z

                ' Types 2, 3 and 4 share output flag 4; for any company other than the six listed
                ' in the two branches below, the item is left unchanged and no warning is shown.
                Case "2", "3", "4"
                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.LANROMEX, ENUM_COMPANIES.CHN_Allgemein

                            ' CHN_Allgemein is forced on here as well, whatever Item.OutputFlag
                            ' says.
                            OutputFlags.Is_TolItem_4_ERuleDimension = True

                            ' D is the default and the inner switch only overrides it, so a
                            ' feature type that only gets a warning keeps axis D and the nominal
                            ' the item came in with.
                            Item.AxisLetter = "D"
                            Item.PossibleAxisLetters = New String() {"D", "RT", "W", "3D"}
                            Select Case Item.Type

                                Case "2"
                                    Select Case CSVFeatureType
                                        Case "BPT"
                                            Item.AxisLetter = "RT"
                                        Case Else
                                            MessageBox.Show("Not yet supported CSVFeatureType for LANROMEX :" & CSVFeatureType & vbCrLf & vbCrLf & CSVFeatureName, "ClsCSVFeature - ProcessTOLItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                    End Select
                                Case "3"
                                    Item.AxisLetter = "RT"
                                    Item.Nominal = "0"

                                Case "4"

                                    Select Case CSVFeatureType
                                        Case "CIR"
                                            Item.AxisLetter = "D"
                                        ' SLT and DIST-C keep the default axis D without a
                                        ' warning.
                                        Case "SLT", "DIST-C"

                                        Case Else
                                            MessageBox.Show("Not yet supported CSVFeatureType for LANROMEX :" & CSVFeatureType & vbCrLf & vbCrLf & CSVFeatureName, "ClsCSVFeature - ProcessTOLItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                    End Select

                                Case Else
                                    MessageBox.Show("Not yet supported Item.Type for LANROMEX :" & Item.Type & vbCrLf & vbCrLf & CSVFeatureName, "ClsCSVFeature - ProcessTOLItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Select


                        Case ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.SEAT, ENUM_COMPANIES.CUPRA

                            ' For TELRILIN, SEAT and CUPRA the CSV output flag is used as given, unlike
                            ' LANROMEX.
                            OutputFlags.Is_TolItem_4_ERuleDimension = Item.OutputFlag

                            ' This list adds PT to the LANROMEX one, and no default axis is set
                            ' first; each of the three types assigns its own axis.
                            Item.PossibleAxisLetters = New String() {"D", "RT", "3D", "W", "PT"}

                            Select Case Item.Type
                                Case "2"
                                    Item.AxisLetter = "RT"
                                    Item.Nominal = "0"

                                Case "3"
                                    Item.AxisLetter = "PT"
                                    Item.Nominal = "0"

                                Case "4"
                                    ' For Type 4 the axis follows the MP value: the listed codes
                                    ' give D, VA gives 3D, VB gives L, and any other value, an
                                    ' empty one included, gives W.
                                    Select Case MP
                                        Case "CA", "CB", "CD", "GA", "GB", "GD", "HA", "HB", "HD", "LA", "LB", "LC"
                                            Item.AxisLetter = "D"
                                        Case "VA"
                                            Item.AxisLetter = "3D"
                                        Case "VB"
                                            Item.AxisLetter = "L"
                                        Case Else
                                            Item.AxisLetter = "W"
                                    End Select

                                Case Else
                                    MessageBox.Show("Not yet supported Item.Type for TELRILIN :" & Item.Type & vbCrLf & vbCrLf & CSVFeatureName, "ClsCSVFeature - ProcessTOLItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Select

                    End Select


                ' Type 13 gets axis L and output flag 5 from the CSV flag before the company
                ' switch; the TELRILIN, SEAT and CUPRA branch assigns the same values again, so it
                ' changes nothing for them.
                Case "13"

                    OutputFlags.Is_TolItem_5_ERuleDimension = Item.OutputFlag

                    Item.AxisLetter = "L"
                    Item.PossibleAxisLetters = New String() {"L"}

                    ' For LANROMEX the axis is still set to "L" before the warning, so the item stays
                    ' usable.
                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.LANROMEX
                            MessageBox.Show("Not yet supported Item.Type for LANROMEX :" & Item.Type & vbCrLf & vbCrLf & CSVFeatureName, "ClsCSVFeature - ProcessTOLItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Case ENUM_COMPANIES.TELRILIN, ENUM_COMPANIES.SEAT, ENUM_COMPANIES.CUPRA
                            OutputFlags.Is_TolItem_5_ERuleDimension = Item.OutputFlag

                            Item.PossibleAxisLetters = New String() {"L"}

                            Item.AxisLetter = "L"
                    End Select

                ' Type 1 is handled only for CHN_Allgemein, with axis RT, nominal 0 and flag 4;
                ' for every other company the item stays untouched and no warning is shown.
                Case "1"
                    Select Case CSVSettings.Firma
                        Case ENUM_COMPANIES.CHN_Allgemein
                            OutputFlags.Is_TolItem_4_ERuleDimension = Item.OutputFlag
                            Item.PossibleAxisLetters = New String() {"RT"}
                            Item.AxisLetter = "RT"
                            Item.Nominal = "0"
                    End Select

                ' Any other Type code only warns; the Lanromex link below still runs and the
                ' function still returns True.
                Case Else
                    MessageBox.Show("InitializeERuleDimensions: Not yet supported - " & Item.Type & vbCrLf & vbCrLf & CSVFeatureName, ConstClassName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Select

            'Falls es sich um K-Felder einer Lanromex-Kamerabuchse (rolle ZZ ist nicht beschrieben) handelt, hier Verbindung zur Feature-identifizierung herstellen:
            Select Case CSVSettings.Firma
                Case ENUM_COMPANIES.LANROMEX
                    If Me.LanromexIDAttributes IsNot Nothing Then
                        ' IndexAxis is matched by position to the Lanromex K-field and level lists. An
                        ' index beyond either list leaves that link unset and raises no error.
                        ' This runs after the type switch, so unsupported types are linked too.
                        If LanromexIDAttributes.KFieldsPerFeature.Count > IndexAxis Then
                            ' The link is two-way: the item points to its K-field entry and that
                            ' entry's Tol points back to the item, so processing another item for
                            ' the same index replaces the back-reference.
                            Dim currentKFields As ClsKFieldsPerAxis = LanromexIDAttributes.KFieldsPerFeature.Item(IndexAxis)
                            Item.LanromexKFields = currentKFields
                            currentKFields.Tol = Item
                        End If

                        If LanromexIDAttributes.AxisLevelAttributesPerFeature IsNot Nothing Then
                            If LanromexIDAttributes.AxisLevelAttributesPerFeature.Length > IndexAxis Then
                                Item.LanromexLevelAttribute = LanromexIDAttributes.AxisLevelAttributesPerFeature(IndexAxis)
                            End If
                        End If

                    End If
            End Select

            bRet = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, ProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRet
    End Function


#End Region

#Region "Methods"
    ''' <summary>
    ''' Shifts the passed X, Y, Z in place along the I, J, K of OPR.CSVFeature by this feature's
    ''' Thick minus twice the TELRILIN_OFFSET_PROBING_PT parameter from that feature's MST;
    ''' IsAddieren chooses adding or subtracting. Example: Thick "2", offset 0.5 and I, J, K of 0,
    ''' 0, 1 give a factor of 2 - 0.5 - 0.5 = 1, so Z 10 becomes 11 when adding and 9 when
    ''' subtracting.
    ''' </summary>
    Public Function Compute_TARGForTELRILIN_CUT_PT(ByRef X As Double, ByRef Y As Double, ByRef Z As Double, IsAddieren As Boolean) As Boolean
        Dim bRet As Boolean = False

        Try
            Dim currentRole As String = Me.RoleName

            Dim OffsetOfTELRILIN_CUT_PT As Double = CDbl(OPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_OFFSET_PROBING_PT"))
            Dim ThickForCUT_PT As Double = CDbl(Me.Thick)

            ' All three shifts use the same factor, so a non-unit vector moves the point by the
            ' factor times its length.
            Dim IAddieren As Double = CDbl(OPR.CSVFeature.I) * (-(OffsetOfTELRILIN_CUT_PT) + ThickForCUT_PT - (OffsetOfTELRILIN_CUT_PT))
            Dim JAddieren As Double = CDbl(OPR.CSVFeature.J) * (-(OffsetOfTELRILIN_CUT_PT) + ThickForCUT_PT - (OffsetOfTELRILIN_CUT_PT))
            Dim KAddieren As Double = CDbl(OPR.CSVFeature.K) * (-(OffsetOfTELRILIN_CUT_PT) + ThickForCUT_PT - (OffsetOfTELRILIN_CUT_PT))

            ' The values are changed only after every conversion above succeeded; a failing
            ' conversion shows the box, leaves X, Y, Z as passed and returns False.
            If IsAddieren Then

                X += IAddieren
                Y += JAddieren
                Z += KAddieren

            Else

                X -= IAddieren
                Y -= JAddieren
                Z -= KAddieren

            End If


            bRet = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeature - Compute_TARGForTELRILIN_CUT_PT()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Projects this feature's X, Y, Z strings onto the plane through the TELRILIN_FORM_PT1 feature
    ''' of the same OPR and returns the projected point; unlike Compute_EdgePointForBK_TARG it
    ''' applies no thickness or flip offset. Any string that CDbl cannot convert ends in the message
    ''' box and a Nothing result.
    ''' </summary>
    Public Function Compute_EdgePointForBK_THEO() As Math.SOLLETIX.Point

        Dim ptCalculated As Math.SOLLETIX.Point = Nothing
        Try
            Dim currentRole As String = Me.RoleName
            'TELRILIN_CTR_PT TELRILIN_GEO_PT  von der Fläche aufsetzen Tiefe gegeben

            'Falls das X, Y, Z als Projektion auf die Oberfläche (TELRILIN_FORM_PT1 mit aufgesetzten I, J, K ermittelt werden soll:'

            Dim CurrentCSVFeature_TELRILIN_CUT_PT = OPR.FindCSVFeature_ByRoleName("TELRILIN_CUT_PT")
            Dim CSVFeature_TELRILIN_FORM_PT1 = OPR.FindCSVFeature_ByRoleName("TELRILIN_FORM_PT1")
            ' Without a TELRILIN_FORM_PT1 in the same OPR there is no plane, and the caller gets
            ' Nothing.
            If CSVFeature_TELRILIN_FORM_PT1 Is Nothing Then
                Return Nothing
            End If

            Dim VectorOfBEF_flipped As Math.SOLLETIX.Vektor3
            Dim PointOnFormLine As Math.SOLLETIX.Point
            Dim PointUsedInPlaneDefinition As Math.SOLLETIX.Point
            Dim PlaneForProjection As Math.SOLLETIX.Plane

            Select Case Me.RoleName
                Case "TELRILIN_CUT_PT"
                    'BK_THEO = Angabe konstruiertes Kanten X, Y, Z im Plan bezogen auf Fläche, Doppelhub, hier kein Stanzgrat vorhanden!!

            End Select

            'Repräsentiert Messpunkt auf der Formlinie mit offsetvector
            PointOnFormLine = New Math.SOLLETIX.Point(CDbl(CSVFeature_TELRILIN_FORM_PT1.X), CDbl(CSVFeature_TELRILIN_FORM_PT1.Y), CDbl(CSVFeature_TELRILIN_FORM_PT1.Z))
            VectorOfBEF_flipped = New Math.SOLLETIX.Vektor3(CDbl(CSVFeature_TELRILIN_FORM_PT1.I), CDbl(CSVFeature_TELRILIN_FORM_PT1.J), CDbl(CSVFeature_TELRILIN_FORM_PT1.K))

            PointUsedInPlaneDefinition = New Math.SOLLETIX.Point(CDbl(Me.X), CDbl(Me.Y), CDbl(Me.Z))

            ' The plane passes through the TELRILIN_FORM_PT1 position and uses its I, J, K as the
            ' normal. This feature's own X, Y, Z are the point that is projected onto it.
            PlaneForProjection = New Math.SOLLETIX.Plane(PointOnFormLine, VectorOfBEF_flipped, "")

            ptCalculated = Common.Math.SOLLETIX.Structures.Point3.ProjectPointToPlane(PointUsedInPlaneDefinition, PlaneForProjection)

            Return ptCalculated

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeature - Compute_EdgePointForBK_THEO()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ptCalculated
    End Function

    ''' <summary>
    ''' Projects this feature's FeatureData.XYZ onto the plane through the TELRILIN_FORM_PT1
    ''' position, with that feature's FeatureData.IJK as vector, and for a flipped feature also
    ''' moves it by the thickness. It returns Nothing when the form point is missing or Thick is
    ''' empty.
    ''' </summary>
    Public Function Compute_EdgePointForBK_TARG() As Math.SOLLETIX.Point

        Dim ptCalculated As Math.SOLLETIX.Point = Nothing
        Try
            Dim currentRole As String = Me.RoleName

            'Falls das X, Y, Z als Kante TARG  (TARG=FORM+I,J,K*Thick) ermittelt werden soll')
            Dim CSVFeature_TELRILIN_FORM_PT1 = OPR.FindCSVFeature_ByRoleName("TELRILIN_FORM_PT1")
            If CSVFeature_TELRILIN_FORM_PT1 Is Nothing Then
                Return Nothing
            End If

            Dim PointOnFormLine As Math.SOLLETIX.Point
            Dim PointUsedInPlaneDefinition As Math.SOLLETIX.Point
            Dim PlaneForProjection As Math.SOLLETIX.Plane

            ' Checked before any geometry, so an empty Thick returns Nothing for unflipped
            ' features too; the offset below reads FeatureData.Thick, not this string.
            If String.IsNullOrEmpty(Me.Thick) Then
                Return Nothing
            End If

            'Betrachte die Formlinie gehört zur Fläche (Ebene langgezogen oder im Raum, es zählt die Formline und die Tiefe (BEF)
            PointOnFormLine = New Math.SOLLETIX.Point(CDbl(CSVFeature_TELRILIN_FORM_PT1.X), CDbl(CSVFeature_TELRILIN_FORM_PT1.Y), CDbl(CSVFeature_TELRILIN_FORM_PT1.Z))

            'Gemessen = Projektion auf Fläche, gerade Ebene
            PointUsedInPlaneDefinition = Me.FeatureData.XYZ

            ' The plane uses the FeatureData values of the form point here, while its position
            ' above comes from its X, Y, Z strings.
            PlaneForProjection = New Math.SOLLETIX.Plane(PointOnFormLine, CSVFeature_TELRILIN_FORM_PT1.FeatureData.IJK, "")

            Dim ptProjected As Math.SOLLETIX.Point = Common.Math.SOLLETIX.Structures.Point3.ProjectPointToPlane(PointUsedInPlaneDefinition, PlaneForProjection)
            If IsMarkedForFlipVector Then
                ' A flipped feature moves the projected edge point back against the TELRILIN_FORM_PT1
                ' vector by the sheet thickness. For example, with a vector of (0, 0, 1) and Thick
                ' 1.5, the point at Z 10 ends at Z 8.5. IsMarkedForFlipVector is only set by
                ' FlipVector and cleared by ResetToUnflippedVector, so the result depends on which
                ' of them ran last.
                ptProjected = ptProjected - CSVFeature_TELRILIN_FORM_PT1.FeatureData.IJK * Me.FeatureData.Thick
            End If

            ptCalculated = ptProjected

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeature - Compute_EdgePointForBK_TARG()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ptCalculated
    End Function

    ''' <summary>
    ''' The copy is built by the ClsCSVFeature(Me) constructor, which decides what is copied; on an
    ''' exception the box is shown and Nothing is returned, so callers casting the result must allow
    ''' for Nothing.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Try
            Dim temp As New ClsCSVFeature(Me)

            Clone = temp

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeature - Clone()", MessageBoxButton.OK, MessageBoxImage.Warning)
            Clone = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pairs the X, Y, Z strings with the unflipped I, J, K, so the result is the same whether or
    ''' not FlipVector has run; a conversion error gives Nothing after the warning.
    ''' </summary>
    Public Function ToSOLLETIXVectorPoint() As Math.SOLLETIX.VectorPoint

        Dim NewVectorPoint As Math.SOLLETIX.VectorPoint = Nothing
        Try

            Dim NewPoint As New Math.SOLLETIX.Point(CDbl(Me.X), CDbl(Me.Y), CDbl(Me.Z))
            Dim NewVector As New Math.SOLLETIX.Vektor3(CDbl(Me.IUnflipped), CDbl(Me.JUnflipped), CDbl(Me.KUnflipped))
            NewVectorPoint = New Math.SOLLETIX.VectorPoint(NewPoint, NewVector)


        Catch ex As Exception

            MessageBox.Show(ex.Message, "ClsCSVFeature - ToSOLLETIXVectorPoint", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return NewVectorPoint
    End Function

    ''' <summary>
    ''' Looks up the entry in MirroredCSVFeaturesList that has this feature's own name and writes
    ''' the mirrored data into that entry, not into Me; Y and the J-family values are read from Me
    ''' and negated. Returns Nothing when no entry matches, otherwise the found entry, also after an
    ''' exception, in which case it may be only partly changed and is not marked as mirrored.
    ''' </summary>
    Public Function Mirror(MirroredCSVFeaturesList As List(Of ClsCSVFeature), Optional ByRef OPRToMirror As CSV_OPR = Nothing) As ClsCSVFeature

        Dim MirroredCsvFeature As ClsCSVFeature = Nothing
        Try

            VerifyIf.IsZZ(CSVFeatureName)

            MirroredCsvFeature = ClsCSVFeature.FindByID(CSVFeatureName, MirroredCSVFeaturesList)

            If MirroredCsvFeature Is Nothing Then
                Return Nothing
            End If

            'Damit der nicht zweimal auf einen Punkt spigeln kann, zB Lanromex drei mal use Datum2_Scan1_C2L.CSV
            If MirroredCsvFeature.IsMirroredAlready = True Then
                Return MirroredCsvFeature
            End If

            ' Example: ALL_L_RQW becomes ARL_L_RQW; a name with neither R nor L at index 1 or 10
            ' comes back unchanged and is handled below.
            Dim FeatureIDPlusMSuffix As String = ClsCSVFeature.Get_MirroredFeatureID(CSVFeatureName)

            'Die ID und die Fläche D.h.  II_VAR_C ist gleich MM_VAR_C
            If String.Equals(FeatureIDPlusMSuffix, CSVFeatureName) Then
                FeatureIDPlusMSuffix = CSVFeatureName & "_M"
            End If

            MirroredCsvFeature.CSVFeatureName = FeatureIDPlusMSuffix
            MirroredCsvFeature.CSVInputLine = "MIRRORED: " & CSV_TXT.Mirror_InputLine(MirroredCsvFeature.CSVInputLine)
            'Risiko bei MirroredCsvFeature.Y = 0 , da (-0 ) dotnet als -0 ausgibt!

            If RegexPattern.IsIDMatchingPattern(MirroredCsvFeature.Orient, RegexPattern.PatternVW_RefPlane) Then
                MirroredCsvFeature.Orient = Get_MirroredFeatureID(MirroredCsvFeature.Orient)
            End If

            ' Y is written with three decimals and each J value with seven, so a Me.Y of 12.3456
            ' becomes -12.346 on the mirrored feature; an empty source value leaves the target
            ' value as it is.
            If Not String.IsNullOrEmpty(Me.Y) Then
                Dim dToMirror As Double = ClsCSVFeatures.ToDouble(Me.Y)
                Dim dRet As Double = -dToMirror
                MirroredCsvFeature.Y = dRet.ToString("F3")
            End If

            If Not String.IsNullOrEmpty(Me.J) Then
                Dim dToMirror As Double = ClsCSVFeatures.ToDouble(Me.J)
                Dim dRet As Double = -dToMirror
                MirroredCsvFeature.J = dRet.ToString("F7")
            End If

            If Not String.IsNullOrEmpty(Me.JUnflipped) Then
                Dim dToMirror As Double = ClsCSVFeatures.ToDouble(Me.JUnflipped)
                Dim dRet As Double = -dToMirror
                MirroredCsvFeature.JUnflipped = dRet.ToString("F7")
                ' Keeps the UnflippedSurfaceVector object in step with the JUnflipped string; only
                ' its J component is touched, since only J changes sign.
                MirroredCsvFeature.UnflippedSurfaceVector.J = CDbl(MirroredCsvFeature.JUnflipped)
            End If

            If Not String.IsNullOrEmpty(Me.J1) Then
                Dim dToMirror As Double = ClsCSVFeatures.ToDouble(Me.J1)
                Dim dRet As Double = -dToMirror
                MirroredCsvFeature.J1 = dRet.ToString("F7")
            End If

            If Not String.IsNullOrEmpty(Me.J1Unflipped) Then
                Dim dToMirrorJ1Unflipped As Double = ClsCSVFeatures.ToDouble(Me.J1Unflipped)
                Dim dRetJ1Unflipped As Double = -dToMirrorJ1Unflipped
                MirroredCsvFeature.J1Unflipped = dRetJ1Unflipped.ToString("F7")
            End If

            If Not String.IsNullOrEmpty(Me.J2) Then
                Dim dToMirror As Double = ClsCSVFeatures.ToDouble(Me.J2)
                Dim dRet As Double = -dToMirror
                MirroredCsvFeature.J2 = dRet.ToString("F7")
            End If

            If Not String.IsNullOrEmpty(Me.J2Unflipped) Then
                Dim dToMirrorJ2Unflipped As Double = ClsCSVFeatures.ToDouble(Me.J2Unflipped)
                Dim dRetJ2Unflipped As Double = -dToMirrorJ2Unflipped
                MirroredCsvFeature.J2Unflipped = dRetJ2Unflipped.ToString("F7")
            End If

            ' TG carries its own IsMirroredAlready flag, so a TG reached through several features
            ' is mirrored once.
            If MirroredCsvFeature.TG IsNot Nothing Then
                If MirroredCsvFeature.TG.IsMirroredAlready = False Then
                    Dim bMirrored As Boolean = MirroredCsvFeature.TG.Mirror()
                End If

            End If

            If MirroredCsvFeature.TXT IsNot Nothing Then
                MirroredCsvFeature.TXT.Mirror_Comments()
            End If

            ' MST is optional; when present it receives the mirrored feature and its new name, so
            ' the rename above must come before this call.
            MirroredCsvFeature.MST?.Mirror(MirroredCsvFeature, MirroredCsvFeature.CSVFeatureName)

            ' Set only after every step succeeded, so an exception leaves the flag False and the
            ' guard above does not block a later call.
            MirroredCsvFeature.IsMirroredAlready = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeature - Mirror() " & CSVFeatureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return MirroredCsvFeature
    End Function

    ''' <summary>
    ''' Negates Y and the J-family strings of this feature in place, with the same three and seven
    ''' decimal formatting as Mirror, but leaves the name, input line, Orient and linked members
    ''' alone. It has no IsMirroredAlready check, so two calls restore the original signs: Y 12.5
    ''' becomes -12.500, then 12.500.
    ''' </summary>
    Public Function MirrorFeatureProperties() As Boolean
        Dim bRet As Boolean = False

        Try
            If Not String.IsNullOrEmpty(Me.Y) Then
                Dim dToMirror As Double = Me.Y
                Dim dRet As Double = -dToMirror
                Y = dRet.ToString("F3")
            End If
            If Not String.IsNullOrEmpty(Me.J) Then
                Dim dToMirror As Double = Me.J
                Dim dRet As Double = -dToMirror
                J = dRet.ToString("F7")
            End If
            If Not String.IsNullOrEmpty(Me.JUnflipped) Then
                Dim dToMirror As Double = Me.JUnflipped
                Dim dRet As Double = -dToMirror
                JUnflipped = dRet.ToString("F7")
                ' Keeps UnflippedSurfaceVector.J in step with the string, as Mirror does.
                UnflippedSurfaceVector.J = CDbl(JUnflipped)
            End If
            If Not String.IsNullOrEmpty(Me.J1) Then
                Dim dToMirror As Double = Me.J1
                Dim dRet As Double = -dToMirror
                J1 = dRet.ToString("F7")
            End If

            If Not String.IsNullOrEmpty(Me.J1Unflipped) Then
                Dim dToMirror As Double = Me.J1Unflipped
                Dim dRet As Double = -dToMirror
                J1Unflipped = dRet.ToString("F7")
            End If

            If Not String.IsNullOrEmpty(Me.J2) Then
                Dim dToMirror As Double = Me.J2
                Dim dRet As Double = -dToMirror
                J2 = dRet.ToString("F7")
            End If
            If Not String.IsNullOrEmpty(Me.J2Unflipped) Then
                Dim dToMirror As Double = Me.J2Unflipped
                Dim dRet As Double = -dToMirror
                J2Unflipped = dRet.ToString("F7")
            End If


            bRet = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsCSVFeature - MirrorFeatureProperties() " & CSVFeatureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Swaps R and L at character index 1 and, for names longer than ten characters, at index 10;
    ''' every other character is kept, so applying the function twice gives back the original. Null
    ''' or empty input returns an empty string.
    ''' </summary>
    Public Shared Function Get_MirroredFeatureID(ByVal sOriginalFeatureID As String) As String
        Dim sRet As String = String.Empty

        Try
            If String.IsNullOrEmpty(sOriginalFeatureID) Then
                Return sRet
            End If

            Dim cTemp = sOriginalFeatureID.ToCharArray()

            'Bsp.: AROB_CAM_R -> AROB_CAM-L -> ALL_L_RQW

            ' ALL -> ARL
            ' ALL_L_RQW -> ARL_R_RQW

            'Bei SingleMirroring: Achse vertauschen:
            If cTemp.Length > 1 Then
                Select Case cTemp(1)
                    Case "R"c
                        cTemp(1) = "L"c
                    Case "L"c
                        cTemp(1) = "R"c
                End Select
            End If

            'Bei DoubleMirroring Winkel beide Achsen tauschen: VE oder NACH
            If cTemp.Length > 10 Then
                Select Case cTemp(10)
                    Case "R"c '> Bsp. HSL**_CAM_C1R
                        cTemp(10) = "L"c
                    Case "L"c
                        cTemp(10) = "R"c
                End Select
            End If

            sRet = Convert.ToString(New String(cTemp))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_MirroredFeatureID - " & sOriginalFeatureID, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return sRet
    End Function

    ''' <summary>
    ''' Rebuilds I, J, K and both numbered sets from their *Unflipped strings through
    ''' Get_FlippedIJKComponent, so repeated calls give the same result instead of toggling back.
    ''' The roles TELRILIN_CUT_PT and TELRILIN_PRE_PROBING_CUT_PT return True untouched, and their
    ''' IsFlipped and IsMarkedForFlipVector keep whatever values they had.
    ''' </summary>
    Public Function FlipVector() As Boolean
        Dim bRet As Boolean = False

        Try
            If String.Equals(Me.RoleName, "TELRILIN_CUT_PT") OrElse
                String.Equals(Me.RoleName, "TELRILIN_PRE_PROBING_CUT_PT") Then
                Return True
            End If


            Me.I = Get_FlippedIJKComponent(Me.IUnflipped)

            Me.J = Get_FlippedIJKComponent(Me.JUnflipped)

            Me.K = Get_FlippedIJKComponent(Me.KUnflipped)

            Me.I1 = Get_FlippedIJKComponent(Me.I1Unflipped)

            Me.J1 = Get_FlippedIJKComponent(Me.J1Unflipped)

            Me.K1 = Get_FlippedIJKComponent(Me.K1Unflipped)

            'CSV hat nur Feautures mit bis zu zwei Kamerabuchsen

            Me.I2 = Get_FlippedIJKComponent(Me.I2Unflipped)

            Me.J2 = Get_FlippedIJKComponent(Me.J2Unflipped)

            Me.K2 = Get_FlippedIJKComponent(Me.K2Unflipped)

            ' Both flags are set only after all nine components were written; an exception part
            ' way leaves some components flipped and the flags unchanged.
            Me.IsFlipped = True
            IsMarkedForFlipVector = True

            bRet = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "FlipVector", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Copies the *Unflipped strings back into I, J, K and both numbered sets and clears both
    ''' flags; unlike FlipVector it has no role exception, so the TELRILIN cut roles are reset too.
    ''' </summary>
    Public Function ResetToUnflippedVector() As Boolean
        Dim bRet As Boolean = False

        Try
            Me.I = Me.IUnflipped
            Me.J = Me.JUnflipped
            Me.K = Me.KUnflipped

            Me.I1 = Me.I1Unflipped
            Me.J1 = Me.J1Unflipped
            Me.K1 = Me.K1Unflipped

            Me.I2 = Me.I2Unflipped
            Me.J2 = Me.J2Unflipped
            Me.K2 = Me.K2Unflipped

            Me.IsFlipped = False
            IsMarkedForFlipVector = False

            bRet = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ResetToUnflippedVector", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRet
    End Function


#End Region

End Class
End Namespace
