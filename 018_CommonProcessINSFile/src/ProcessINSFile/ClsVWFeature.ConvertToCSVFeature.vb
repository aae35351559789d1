' Builds a CSV feature from a VW feature and returns it. It copies the feature's theoretical
' point, its vectors, its text items and its X/Y/Z tolerances into fixed-width strings. It then
' adds a diameter, point or slot tolerance, chosen by the strategy name derived from MP or ID.
' Measurement parameters come from whichever VW_CA, VW_CB, VW_DG, VW_GA or ClsVWStandardPart the
' Parent argument turns out to be. The conversion writes the chosen reference ID back into RMeas
' and caches the result in CSVFeature. ConvertCSVToVWContourPoint fills the theoretical and actual
' points and the texts from plain strings.
Imports Common.Math.MathFunctions
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports Common.SerializableCommentClasses
Imports System.Windows

Namespace ProcessINSFile
    Partial Public Class ClsVWFeature
        Inherits ClsVWFeatureBase
        Implements IVWFeature

        ''' <summary>
        ''' Returns the new ClsCSVFeature and also stores it in CSVFeature. Any exception is shown
        ''' in a message box with the feature ID, and the method then returns Nothing while leaving
        ''' CSVFeature unchanged.
        ''' </summary>
        Public Function Convert_ToCSVFeature(ByVal Parent As Object, Optional ByRef _PlaneCnt As Integer = -1) As ClsCSVFeature
            Dim _cLr As ClsCSVFeature = Nothing

            Try
                ' Each call creates its own TG, MST and TXT objects, so the tolerance items,
                ' parameter pairs and text items added below belong only to this result.
                Dim _CSV_Elem As New ClsCSVFeature With {.TG = New CSV_TG, .MST = New oCSV_MST, .TXT = New CSV_TXT, .CSVSettings = CSVSettings}
                Dim _Firma As String = CSVSettings.Firma

                ' TryCast yields Nothing when Parent is not of that type; each of these variables
                ' is tested later to decide which measurement parameters are added.
                Dim _VW_CA As VW_CA = TryCast(Parent, VW_CA)
                Dim _VW_CB As VW_CB = TryCast(Parent, VW_CB)
                Dim _VW_DG As VW_DG = TryCast(Parent, VW_DG)
                Dim _VW_GA As VW_GA = TryCast(Parent, VW_GA)
                Dim _VWStandardPart As ClsVWStandardPart = TryCast(Parent, ClsVWStandardPart)

                ' MP takes characters 3 and 4 of the feature's MP, so "VWLE" gives "LE" and the
                ' strategy name becomes "TELRILIN_LE". An MP shorter than four characters throws and
                ' ends in the catch.
                If String.IsNullOrEmpty(_CSV_Elem.MP) AndAlso Me.MP IsNot Nothing Then
                    _CSV_Elem.MP = Me.MP.Substring(2, 2)
                End If

                ' The strategy name uses the two MP characters when present. Otherwise it uses
                ' characters 13 and 14 of ID, so an ID whose 13th and 14th characters are "LE"
                ' gives "TELRILIN_LE". With neither, the name stays empty, and a Nothing ID throws
                ' here into the catch.
                Dim _PCDStrategieName As String = String.Empty
                If _CSV_Elem.MP IsNot Nothing Then
                    _PCDStrategieName = "TELRILIN_" & _CSV_Elem.MP
                ElseIf ID.Length >= 14 Then
                    _PCDStrategieName = "TELRILIN_" & ID.Substring(12, 2)
                End If

                With _CSV_Elem
                    .CSVFeatureName = ID
                    .ParentCSV_SET.ID = SetID
                    .MST.StrategyName = _PCDStrategieName
                    .Layer = Layer

                    ' Symmetrical is an object, so the cast runs only when a value is present.
                    If Not Symmetrical Is Nothing Then
                        .IsSymmetrical = CType(Symmetrical, Boolean)
                    Else
                        _CSV_Elem.Layer = "32"
                    End If

                    ' Each text is added unless it is exactly "0"; an empty string or Nothing does
                    ' not equal "0" and is added as well.
                    If Not String.Equals(T1, "0") Then
                        .TXT.Items.Add(T1)
                    End If

                    If Not String.Equals(T2, "0") Then
                        .TXT.Items.Add(T2)
                    End If

                    If Not String.Equals(T3, "0") Then
                        .TXT.Items.Add(T3)
                    End If

                    ' Coordinates are right-aligned in 10 characters with three decimals, so 12.5
                    ' becomes "    12.500". Vectors use seven decimals, and the decimal separator
                    ' follows the current culture.
                    .X = String.Format("{0,10:0.000}", THEO.X)
                    .Y = String.Format("{0,10:0.000}", THEO.Y)
                    .Z = String.Format("{0,10:0.000}", THEO.Z)
                    .I = String.Format("{0,10:0.0000000}", THEO.I)
                    .J = String.Format("{0,10:0.0000000}", THEO.J)
                    .K = String.Format("{0,10:0.0000000}", THEO.K)

                    ' The second vector depends on the hole row read from MP: first-row holes
                    ' reuse the theoretical vector, second- and third-row holes take PlaneVector,
                    ' and any other MP leaves I2/J2/K2 unset.
                    If VerifyIf.IsVWHoleOnFirstRow(Me.MP) Then
                        .I2 = .I
                        .J2 = .J
                        .K2 = .K
                    ElseIf VerifyIf.IsVWHoleOnSecondRow(Me.MP) OrElse VerifyIf.IsVWHoleOnThirdRow(Me.MP) Then
                        .I2 = String.Format("{0,10:0.0000000}", PlaneVector.I)
                        .J2 = String.Format("{0,10:0.0000000}", PlaneVector.J)
                        .K2 = String.Format("{0,10:0.0000000}", PlaneVector.K)
                    End If

                    ' Only slots and polygons carry a first vector, taken from SlotVectorTheo.
                    If VerifyIf.IsVWSlot(Me.MP) OrElse VerifyIf.IsVWPolygon(Me.MP) Then
                        .I1 = String.Format("{0,10:0.0000000}", SlotVectorTheo.I)
                        .J1 = String.Format("{0,10:0.0000000}", SlotVectorTheo.J)
                        .K1 = String.Format("{0,10:0.0000000}", SlotVectorTheo.K)
                    End If

                    ' The X, Y and Z tolerances are always added first as types 10, 11 and 12, so
                    ' they are items 1 to 3. A tolerance of 0.5 is written as " 0.500" in six
                    ' characters, and OutputFlag "1" marks the axes that are dimensions.
                    Dim _T1 As New CSV_TOL With {.Type = "10", .Upper = String.Format("{0,6:0.000}", DimAxis_X.UpTol), .Lower = String.Format("{0,6:0.000}", DimAxis_X.LoTol)}
                    If IsDimensionX Then
                        _T1.OutputFlag = "1"
                    End If
                    .TG.TolItems.Add(_T1)

                    Dim _T2 As New CSV_TOL With {.Type = "11", .Upper = String.Format("{0,6:0.000}", DimAxis_Y.UpTol), .Lower = String.Format("{0,6:0.000}", DimAxis_Y.LoTol)}
                    If IsDimensionY Then
                        _T2.OutputFlag = "1"
                    End If
                    .TG.TolItems.Add(_T2)

                    Dim _T3 As New CSV_TOL With {.Type = "12", .Upper = String.Format("{0,6:0.000}", DimAxis_Z.UpTol), .Lower = String.Format("{0,6:0.000}", DimAxis_Z.LoTol)}
                    If IsDimensionZ Then
                        _T3.OutputFlag = "1"
                    End If
                    .TG.TolItems.Add(_T3)

                    ' Only the first matching branch runs, and it adds item 4: type 4 from D for
                    ' holes, polygons and VA, or type 2 from RT for points, contour points and
                    ' standard parts. A name matching none of the checks adds no fourth item.
                    If VerifyIf.IsVWHole(_PCDStrategieName) OrElse VerifyIf.IsVWPolygon(_PCDStrategieName) OrElse VerifyIf.IsVA(_PCDStrategieName) Then
                        Dim _T4 As New CSV_TOL With {.Type = "4", .Upper = String.Format("{0,6:0.000}", DimAxis_D.UpTol), .Lower = String.Format("{0,6:0.000}", DimAxis_D.LoTol)}
                        If IsDimensionD Then
                            _T4.OutputFlag = "1"
                        End If
                        .TG.TolItems.Add(_T4)
                    ElseIf VerifyIf.IsVWPoint(_PCDStrategieName) OrElse VerifyIf.IsVWContourPoint(_PCDStrategieName) OrElse VerifyIf.IsVWStandardpart(_PCDStrategieName) Then
                        Dim _T5 As New CSV_TOL With {.Type = "2", .Upper = String.Format("{0,6:0.000}", DimAxis_RT.UpTol), .Lower = String.Format("{0,6:0.000}", DimAxis_RT.LoTol)}
                        If IsDimensionRT Then
                            _T5.OutputFlag = "1"
                        End If
                        .TG.TolItems.Add(_T5)
                    ElseIf VerifyIf.IsVWSlot(_PCDStrategieName) Then
                        Dim _T6 As New CSV_TOL With {.Type = "4", .Upper = String.Format("{0,6:0.000}", DimAxis_D.UpTol), .Lower = String.Format("{0,6:0.000}", DimAxis_D.LoTol)}
                        If IsDimensionD Then
                            _T6.OutputFlag = "1"
                        End If
                        .TG.TolItems.Add(_T6)

                        Dim _T7 As New CSV_TOL With {.Type = "13", .Upper = String.Format("{0,6:0.000}", DimAxis_L.UpTol), .Lower = String.Format("{0,6:0.000}", DimAxis_L.LoTol)}
                        If IsDimensionL Then
                            _T7.OutputFlag = "1"
                        End If
                        .TG.TolItems.Add(_T7)
                    End If

                    ' Thickness uses a five-character width, so 1.2 becomes "1.200".
                    .Thick = String.Format("{0,5:0.000}", ActlThickness)

                    ' These flags are numbered by position in TolItems, matching the order in
                    ' which the items were added above.
                    If IsDimensionX Then
                        .OutputFlags.Is_TolItem_1_ERuleDimension = True
                    End If

                    If IsDimensionY Then
                        .OutputFlags.Is_TolItem_2_ERuleDimension = True
                    End If

                    If IsDimensionZ Then
                        .OutputFlags.Is_TolItem_3_ERuleDimension = True
                    End If

                    If IsDimensionRT Then
                        .OutputFlags.Is_TolItem_4_ERuleDimension = True
                    End If

                    ' D and RT both set flag 4, because the branch above adds at most one of them
                    ' as item 4.
                    If IsDimensionD Then
                        .OutputFlags.Is_TolItem_4_ERuleDimension = True
                    End If

                    If IsDimensionL Then
                        .OutputFlags.Is_TolItem_5_ERuleDimension = True
                    End If

                    ' Runs only after every OutputFlags value has been set.
                    _CSV_Elem.InitializeERuleDimensions()

                    ' Picks the reference ID to export and writes it into this feature's RMeas, so
                    ' the change outlives the call. Types other than single or multi keep their
                    ' previous IDExport.
                    If RMeas.Type = oRMEAS.RMEAS_TYPE.RMEAS_SINGLE Then
                        RMeas.IDExport = RMeas.ID
                    ElseIf RMeas.Type = oRMEAS.RMEAS_TYPE.RMEAS_MULTI Then
                        If Not String.IsNullOrEmpty(RMeas.IDX) Then
                            RMeas.IDExport = RMeas.IDX
                        End If
                        If Not String.IsNullOrEmpty(RMeas.IDY) Then
                            RMeas.IDExport = RMeas.IDY
                        End If
                        If Not String.IsNullOrEmpty(RMeas.IDZ) Then
                            RMeas.IDExport = RMeas.IDZ
                        End If
                    End If

                    ' Every Parent type adds the probing offset and plane distance from its own
                    ' values, and adds a standard-part ID only when ArtifactID is not empty.
                    If _VW_CA IsNot Nothing Then

                        .CSVFeatureName = ID
                        .Var1 = String.Format("{0,0:0.000}", _VW_CA.TheoDiameter)
                        .PCDFeatureBitmapSourceUri = Common.Resources.GlobalImageSourceUriClass.auto_circle_feature

                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_OFFSET_PROBING_PT", String.Format("{0,6:0.000}", _VW_CA.ShortDepth)))
                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PLANE_PT", String.Format("{0,6:0.000}", _VW_CA.ShortSpacer)))

                        ' A diameter parameter is added only for VW_CA features whose MP is
                        ' "VWLE".
                        Select Case _VW_CA.Feature.MP
                            Case "VWLE"
                                _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_DIAMETER", String.Format("{0,6:0.000}", _VW_CA.TheoDiameter)))
                        End Select

                        If Not String.IsNullOrEmpty(_VW_CA.ArtifactID) Then
                            _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", _VW_CA.ArtifactID))
                        End If

                    End If

                    If _VW_CB IsNot Nothing Then

                        .CSVFeatureName = ID
                        .Var1 = String.Format("{0,0:0.000}", _VW_CB.TheoDiameter)
                        .PCDFeatureBitmapSourceUri = Common.Resources.GlobalImageSourceUriClass.auto_circle_feature

                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_OFFSET_PROBING_PT", String.Format("{0,6:0.000}", _VW_CB.ShortDepth)))
                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PLANE_PT", String.Format("{0,6:0.000}", _VW_CB.ShortSpacer)))

                        If Not String.IsNullOrEmpty(_VW_CB.ArtifactID) Then
                            _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", _VW_CB.ArtifactID))
                        End If

                    End If

                    If _VW_DG IsNot Nothing Then

                        .CSVFeatureName = ID
                        .Var1 = String.Format("{0,0:0.000}", _VW_DG.TheoWidth)
                        .Var2 = String.Format("{0,0:0.000}", _VW_DG.TheoLength)
                        ' A zero distance from the corner leaves Rad unset.
                        If _VW_DG.DistanceFromCorner <> 0 Then
                            .Rad = String.Format("{0,0:0.000}", _VW_DG.DistanceFromCorner)
                        End If
                        .PCDFeatureBitmapSourceUri = Common.Resources.GlobalImageSourceUriClass.auto_roundslot_feature

                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_OFFSET_PROBING_PT", String.Format("{0,6:0.000}", _VW_DG.ShortDepth)))
                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PLANE_PT", String.Format("{0,6:0.000}", _VW_DG.ShortSpacer)))

                        If Not String.IsNullOrEmpty(_VW_DG.ArtifactID) Then
                            _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", _VW_DG.ArtifactID))
                        End If

                    End If

                    ' CSVFeatureName is not set again here; it keeps the ID assigned at the start
                    ' of the With block.
                    If _VW_GA IsNot Nothing Then

                        .Var1 = String.Format("{0,0:0.000}", _VW_GA.TheoDiameter)
                        .Var2 = String.Format("{0,0:0.000}", _VW_GA.TheoOuterDiameter)
                        .PCDFeatureBitmapSourceUri = Common.Resources.GlobalImageSourceUriClass.auto_polygon_feature

                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_OFFSET_PROBING_PT", String.Format("{0,6:0.000}", _VW_GA.ShortDepth)))
                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PLANE_PT", String.Format("{0,6:0.000}", _VW_GA.ShortSpacer)))

                        If Not String.IsNullOrEmpty(_VW_GA.ArtifactID) Then
                            _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", _VW_GA.ArtifactID))
                        End If

                    End If

                    If _VWStandardPart IsNot Nothing Then

                        ' For standard parts only "VWLE" adds a probing offset; "VWLD" and every
                        ' other MP skip it. The plane distance, taken from BasePlaneSpacer, and
                        ' the diameter are always added.
                        Select Case _VWStandardPart.Feature.MP
                            Case "VWLD"
                            Case "VWLE"
                                _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_OFFSET_PROBING_PT", String.Format("{0,6:0.000}", _VWStandardPart.ShortDepth)))
                        End Select

                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_DIST_PLANE_PT", String.Format("{0,6:0.000}", _VWStandardPart.BasePlaneSpacer)))
                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_DIAMETER", String.Format("{0,6:0.000}", _VWStandardPart.ArtifactTheoDiameter)))

                        If Not String.IsNullOrEmpty(_VWStandardPart.ArtifactID) Then
                            _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", _VWStandardPart.ArtifactID))
                        End If

                    End If

                    ' A bracketed ID keeps only its inner text: "REF[P12]" splits into "REF",
                    ' "P12" and "", which is three parts, so it becomes "P12". IDs with no
                    ' brackets or several pairs are kept whole.
                    If Not String.IsNullOrEmpty(RMeas.IDExport) Then

                        Dim _arrBr() As Char = {"["c, "]"c}
                        Dim _Info() As String = RMeas.IDExport.Split(_arrBr)
                        If _Info.Length = 3 Then
                            RMeas.IDExport = _Info(1)
                        End If

                        ' IDExport is a string, so the numeric format part has no effect and only
                        ' the six-character right alignment applies, making "P12" into "   P12".
                        _CSV_Elem.MST.ParamPairs.Add(New oParamPair("TELRILIN_MEASURE_REF", String.Format("{0,6:0.000}", RMeas.IDExport)))
                    End If
                End With

                ' Symmetrical and Layer are applied again after the With block; this Layer
                ' assignment is the value the returned feature carries.
                If Not Symmetrical Is Nothing Then
                    _CSV_Elem.IsSymmetrical = CType(Symmetrical, Boolean)
                End If
                _CSV_Elem.Layer = Layer

                ' The wrapped command is only copied when one exists, so a Nothing WPCDCmd leaves
                ' WrappedCmd as created.
                If WPCDCmd IsNot Nothing Then
                    _CSV_Elem.WrappedCmd = WPCDCmd
                End If

                ' The cache is written only on success, just before the result is handed back.
                CSVFeature = _CSV_Elem
                _cLr = _CSV_Elem
            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & Me.ID, "VWFeature - ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return _cLr
        End Function

        ''' <summary>
        ''' Sets the theoretical and actual points from string coordinates and vector components,
        ''' then replaces all three texts. The texts default to empty when omitted. Returns True on
        ''' success and False when any step throws, with the exception swallowed.
        ''' </summary>
        Public Function ConvertCSVToVWContourPoint(
                                       ByVal X As String,
                                       ByVal Y As String,
                                       ByVal Z As String,
                                       ByVal I As String,
                                       ByVal J As String,
                                       ByVal K As String,
                                       Optional T1 As String = "",
                                       Optional T2 As String = "",
                                       Optional T3 As String = ""
                                       ) As Boolean

            Dim _Erg As Boolean = False

            Try

                ' THEO and ACTL are built as two separate points from the same strings. If
                ' building ACTL throws, THEO has already been replaced and the method returns
                ' False.
                THEO = New oPoint(X, Y, Z, I, J, K)
                ACTL = New oPoint(X, Y, Z, I, J, K)
                Me.T1 = T1
                Me.T2 = T2
                Me.T3 = T3
                _Erg = True

            Catch ex As Exception
            End Try

            Return _Erg
        End Function

    End Class
End Namespace
