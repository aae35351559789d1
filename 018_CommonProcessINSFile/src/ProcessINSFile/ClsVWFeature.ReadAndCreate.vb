' Builds ClsVWFeature objects from two sources: toolkit data stored on a PCDLRN Command, and a
' parsed CSV feature. The command path reads each value under a key made of a point prefix, such
' as PPP1 or DP1, plus a field name. The second command reader wraps the first and adds
' relative-measure, parent and distance data. The CSV path copies nominal geometry, texts and
' tolerances, and reverses the nominal vector for flagged holes. CSV settings live in the shared
' i_CSVSettings, so the overload that takes settings must run before the one without them if those
' settings are to apply. On an exception the methods show a message box and return Nothing.
Imports System.Xml.Serialization
Imports System.Windows
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports PCDLRN
Imports System.Math

Namespace ProcessINSFile

    Partial Public Class ClsVWFeature
        Inherits ClsVWFeatureBase
        Implements IVWFeature

#Region "Methods"

#Region "Construction"

#Region "old (to remove)"

        ''' <summary>
        ''' Reads one feature from curCmd's toolkit data, each per-point key being sDP followed by a
        ''' field name, while MP, Set, ThicknessToggle and Symmetrical are read without the prefix.
        ''' When ExistingVWFeature is given, that object is filled in place and returned instead of
        ''' a new one. With forCompareOnly true, MP, SetID, ThicknessToggle, DimensionID, Distance,
        ''' the measured point, the axis and pin vectors, Symmetrical and Layer are not read, so a
        ''' reused object keeps its own values for them.
        ''' </summary>
        Public Shared Function Read_VWFeature(ByVal sDP As String, ByVal curCmd As Command, Optional ByVal ExistingVWFeature As ClsVWFeature = Nothing, Optional ByVal forCompareOnly As Boolean = False) As ClsVWFeature
            Read_VWFeature = Nothing

            Try

                Dim VWFeatureID As String
                Dim Skip As Boolean

                Dim curVWFeature As ClsVWFeature = Nothing

                VWFeatureID = curCmd.GetToolkitData(sDP & "FeatureID")

                ' A missing FeatureID means the command holds no feature for this point prefix,
                ' and the caller gets Nothing.
                If String.IsNullOrEmpty(VWFeatureID) Then
                    'SPC_Mode 
                    Return Nothing
                End If

                ' A FeatureID of "0" also yields Nothing, through the return value set at the top.
                If VWFeatureID = "0" Then Exit Function

                Skip = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "Skip"))

                ' Fields that are not read below keep whatever the reused object already held.
                If ExistingVWFeature Is Nothing Then
                    curVWFeature = New ClsVWFeature
                Else
                    curVWFeature = ExistingVWFeature
                End If

                curVWFeature.DesiredPoint = sDP

                ' IsVWMP is only ever set to True here, so a reused object that was already
                ' flagged stays flagged even if this command fails the check.
                If VerifyIf.IsESFeatureForVW(curCmd) Then
                    curVWFeature.IsVWMP = True
                End If

                curVWFeature.PCDCmd = curCmd
                If Not forCompareOnly Then curVWFeature.MP = curCmd.GetToolkitData("VWMP")

                If Not forCompareOnly Then curVWFeature.SetID = curCmd.GetToolkitData("Set")

                If Not forCompareOnly Then curVWFeature.ThicknessToggle = curCmd.GetToolkitData("ThicknessToggle")

                curVWFeature.ID = VWFeatureID
                curVWFeature.ERule = curCmd.GetToolkitData(sDP & "ERuleString")

                curVWFeature.Skip = Skip

                If Not forCompareOnly Then curVWFeature.DimensionID = curCmd.GetToolkitData(sDP & "DimensionID")

                If Not forCompareOnly Then curVWFeature.Distance = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "Distance"))

                curVWFeature.ActlThickness = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "ActlThickness"))

                ' The nominal direction is stored in I/J/K, although its toolkit keys are named
                ' X/Y/Z.
                curVWFeature.THEO.X = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoCenter.X"))
                curVWFeature.THEO.Y = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoCenter.Y"))
                curVWFeature.THEO.Z = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoCenter.Z"))

                curVWFeature.THEO.I = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoVector.X"))
                curVWFeature.THEO.J = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoVector.Y"))
                curVWFeature.THEO.K = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoVector.Z"))

                If Not forCompareOnly Then curVWFeature.ACTL.X = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "MeasCenter.X"))
                If Not forCompareOnly Then curVWFeature.ACTL.Y = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "MeasCenter.Y"))
                If Not forCompareOnly Then curVWFeature.ACTL.Z = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "MeasCenter.Z"))
                If Not forCompareOnly Then curVWFeature.ACTL.I = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "MeasVector.X"))
                If Not forCompareOnly Then curVWFeature.ACTL.J = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "MeasVector.Y"))
                If Not forCompareOnly Then curVWFeature.ACTL.K = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "MeasVector.Z"))

                curVWFeature.ReportVector.I = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoReportVector.X"))
                curVWFeature.ReportVector.J = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoReportVector.Y"))
                curVWFeature.ReportVector.K = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoReportVector.Z"))


                If Not forCompareOnly Then curVWFeature.SlotVectorTheo.I = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoAxisVector.X"))
                If Not forCompareOnly Then curVWFeature.SlotVectorTheo.J = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoAxisVector.Y"))
                If Not forCompareOnly Then curVWFeature.SlotVectorTheo.K = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoAxisVector.Z"))

                If Not forCompareOnly Then curVWFeature.PlaneVector.I = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoPinVector.X"))
                If Not forCompareOnly Then curVWFeature.PlaneVector.J = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoPinVector.Y"))
                If Not forCompareOnly Then curVWFeature.PlaneVector.K = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "TheoPinVector.Z"))

                curVWFeature.T1 = curCmd.GetToolkitData(sDP & "T1")
                curVWFeature.T2 = curCmd.GetToolkitData(sDP & "T2")
                curVWFeature.T3 = curCmd.GetToolkitData(sDP & "T3")

                curVWFeature.DimAxis_X.UpTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "plusTol_X"))
                curVWFeature.DimAxis_Y.UpTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "plusTol_Y"))
                curVWFeature.DimAxis_Z.UpTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "plusTol_Z"))
                curVWFeature.DimAxis_RT.UpTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "plusTol_RT"))
                curVWFeature.DimAxis_D.UpTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "plusTol_D"))

                ' For a slot, width is kept in the D axis: the _W keys overwrite the D tolerances
                ' read just above, and the slot length goes to the L axis. In compare-only mode MP
                ' is not read, so this check uses the MP already on the object.
                If VerifyIf.IsVWSlot(curVWFeature.MP) Then
                    curVWFeature.DimAxis_D.UpTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "plusTol_W"))
                    curVWFeature.DimAxis_L.UpTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "plusTol_L"))
                End If

                curVWFeature.DimAxis_X.LoTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "minusTol_X"))
                curVWFeature.DimAxis_Y.LoTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "minusTol_Y"))
                curVWFeature.DimAxis_Z.LoTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "minusTol_Z"))
                curVWFeature.DimAxis_RT.LoTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "minusTol_RT"))
                curVWFeature.DimAxis_D.LoTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "minusTol_D"))

                If VerifyIf.IsVWSlot(curVWFeature.MP) Then
                    curVWFeature.DimAxis_D.LoTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "minusTol_W"))
                    curVWFeature.DimAxis_L.LoTol = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData(sDP & "minusTol_L"))
                End If

                curVWFeature.IsDimensionX = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "IsDimensionX"))
                curVWFeature.IsDimensionY = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "IsDimensionY"))
                curVWFeature.IsDimensionZ = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "IsDimensionZ"))
                curVWFeature.IsDimensionRT = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "IsDimensionRT"))
                curVWFeature.IsDimensionD = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "IsDimensionD"))

                ' Same slot rule for the flags: IsDimensionW replaces the IsDimensionD value read
                ' above.
                If VerifyIf.IsVWSlot(curVWFeature.MP) Then
                    curVWFeature.IsDimensionD = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "IsDimensionW"))
                    curVWFeature.IsDimensionL = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "IsDimensionL"))
                End If

                If Not forCompareOnly Then curVWFeature.Symmetrical = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData("Symmetrical"))
                ' Layer depends on symmetry and on whether sDP is a pre-probing point. For
                ' example, Symmetrical with "DP1" gives "33", and non-symmetrical with "PPP2"
                ' gives "0".
                If Not forCompareOnly Then
                    If curVWFeature.Symmetrical Then
                        Select Case sDP
                            Case "PPP1", "PPP2"
                                curVWFeature.Layer = "1"
                            Case Else
                                curVWFeature.Layer = "33"
                        End Select
                    Else
                        Select Case sDP
                            Case "PPP1", "PPP2"
                                curVWFeature.Layer = "0"
                            Case Else
                                curVWFeature.Layer = "32"
                        End Select
                    End If
                End If
                Return curVWFeature

            Catch ex As Exception
                ' The message names the command ID and point prefix. The function then returns
                ' Nothing, although a reused ExistingVWFeature may already be partly overwritten.
                System.Windows.MessageBox.Show(ex.Message & vbNewLine & vbNewLine & " - " & curCmd.ID & " - " & sDP, "Read_VWFeature(1)", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

        End Function

        ''' <summary>
        ''' Extended reader that runs the first overload and then adds relative-measure references,
        ''' the parent link and, for parents whose MP starts with "VWB", distance values.
        ''' VWFeatureToCompare is passed on as the object to fill, so it is changed and returned
        ''' rather than copied. Parent is ByRef but is only read here.
        ''' </summary>
        Public Shared Function Read_VWFeature(ByVal sDP As String, ByVal curCmd As Command, ByRef Parent As IVWFeature, Optional ByVal VWFeatureToCompare As ClsVWFeature = Nothing, Optional ByVal forCompareOnly As Boolean = False) As ClsVWFeature
            Read_VWFeature = Nothing

            Try

                Dim VWFeatureID As String
                Dim Skip As Boolean

                Dim curVWFeature As ClsVWFeature

                VWFeatureID = curCmd.GetToolkitData(sDP & "FeatureID")

                ' The early exits are repeated here, so the RMeas and parent handling is never
                ' reached for an absent or "0" feature.
                If String.IsNullOrEmpty(VWFeatureID) Then
                    'SPC_Mode 
                    Return Nothing
                End If

                If VWFeatureID = "0" Then Exit Function

                Skip = Read_BooleanValueFromTKCommand(curCmd.GetToolkitData(sDP & "Skip"))

                curVWFeature = Read_VWFeature(sDP, curCmd, VWFeatureToCompare, forCompareOnly)

                ' An empty prefix marks the main feature, whose relative-measure IDs and type come
                ' from unprefixed keys. A "DP1" point takes the parent's RMeas instead, so Parent
                ' must be set for DP1. Other prefixes keep whatever RMeas the object already
                ' holds.
                If String.IsNullOrEmpty(sDP) Then
                    curVWFeature.RMeas.ID = curCmd.GetToolkitData("RELATIVEMEASUREFEATURE") 'New V13
                    curVWFeature.RMeas.IDX = curCmd.GetToolkitData("RELATIVEMEASUREFEATUREX") 'New V13
                    curVWFeature.RMeas.IDY = curCmd.GetToolkitData("RELATIVEMEASUREFEATUREY") 'New V13
                    curVWFeature.RMeas.IDZ = curCmd.GetToolkitData("RELATIVEMEASUREFEATUREZ") 'New V13

                    curVWFeature.RMeas.Type = curCmd.GetToolkitData("RMEASTYPE") 'New V13

                ElseIf String.Equals(sDP, "DP1") Then
                    curVWFeature.RMeas = Parent.RMeas
                End If

                ' Unlike IsVWMP in the first overload, this flag is overwritten on every read,
                ' with both True and False.
                curVWFeature.IsToolkitCommand = VerifyIf.IsESFeatureForVW(curCmd)

                ' Without a parent, ToolkitCommandParentFeatureID keeps its previous value.
                If Not Parent Is Nothing Then
                    curVWFeature.ToolkitCommandParentFeatureID = Parent.ID
                End If


                Dim PBMFeature As ClsVWFeatureBase = Nothing

                ' Curiously the Parent in case of Slot is the ClsVWFeature not ClsMPFeature
                If Parent IsNot Nothing Then
                    ' TryCast yields Nothing on a type mismatch. A parent that is not a
                    ' VWContourPoint clears ESFContourPoint, and a parent outside ClsVWFeatureBase
                    ' leaves PBMFeature Nothing, which skips the distance block below.
                    PBMFeature = TryCast(Parent, ClsVWFeatureBase)
                    curVWFeature.ESFContourPoint = TryCast(Parent, VWContourPoint)
                End If


                ' The distances use unprefixed keys, so every point read from one command gets the
                ' same values. "VWBK" fills the three BK fields; any other MP starting with "VWB"
                ' pairs PPP1/DP1 with the *1 fields and PPP2/DP2 with the *2 fields.
                If PBMFeature IsNot Nothing AndAlso PBMFeature.MP IsNot Nothing Then
                    If PBMFeature.MP.StartsWith("VWB") Then
                        Select Case PBMFeature.MP
                            Case "VWBK"
                                curVWFeature.TELRILIN_DIST_PRE_PROBING_PT_BK = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData("PPP1DISTANCE"))
                                curVWFeature.TELRILIN_DIST_FORM_PT_BK = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData("DP1DISTANCE"))
                                curVWFeature.TELRILIN_OFFSET_PROBING_PT = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData("DP2DISTANCE"))
                            Case Else
                                curVWFeature.TELRILIN_DIST_PRE_PROBING_PT1 = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData("PPP1DISTANCE"))
                                curVWFeature.TELRILIN_DIST_PRE_PROBING_PT2 = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData("PPP2DISTANCE"))
                                curVWFeature.TELRILIN_DIST_FORM_PT1 = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData("DP1DISTANCE"))
                                curVWFeature.TELRILIN_DIST_FORM_PT2 = Read_DoubleValueFromTKCommand(curCmd.GetToolkitData("DP2DISTANCE"))
                        End Select

                    End If
                End If


                ' Parent is linked only after every read has succeeded; an earlier exception
                ' returns Nothing and leaves Parent unset.
                curVWFeature.Parent = Parent
                Return curVWFeature

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message & vbNewLine & vbNewLine & " - " & curCmd.ID & " - " & sDP, "Read_VWFeature(2)", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

        End Function

        ''' <summary>
        ''' Interface entry that builds a new feature from CSVFeature, using the current shared
        ''' i_CSVSettings and no distance override. Me itself is not changed.
        ''' </summary>
        Public Function Create_FromCSVFeature(CSVFeature As ClsCSVFeature) As IVWFeature Implements IVWFeature.Create_FromCSVFeature
            Create_FromCSVFeature = Nothing
            Try
                Create_FromCSVFeature = CreateFromCSVFeature(CSVFeature)

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Create_FromCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Same conversion, after which the result is linked to Parent; Parent is typed Object, so
        ''' any owner can be attached.
        ''' </summary>
        Public Shared Function Create_FromCSVFeature(curCSV As ClsCSVFeature, Parent As Object) As ClsVWFeature
            Create_FromCSVFeature = Nothing
            Try
                Create_FromCSVFeature = CreateFromCSVFeature(curCSV)
                Create_FromCSVFeature.Parent = Parent
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Create_FromCSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Installs curSettings into the shared i_CSVSettings and then converts. The settings stay
        ''' in place for later calls to the overloads that take no settings. A Nothing curCSV
        ''' returns Nothing before the settings are replaced.
        ''' </summary>
        Public Shared Function CreateFromCSVFeature(ByVal curCSV As ClsCSVFeature,
                                                           ByVal curSettings As oCSVSettings,
                                                           Optional ByVal sDistance As String = "") As ClsVWFeature

            CreateFromCSVFeature = Nothing

            Try

                If curCSV Is Nothing Then
                    Return Nothing
                End If

                i_CSVSettings = curSettings

                CreateFromCSVFeature = CreateFromCSVFeature(curCSV, sDistance)


            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "CreateFromCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Maps one CSV feature onto a new ClsVWFeature built with the current i_CSVSettings. A
        ''' non-blank sDistance overrides Distance; a blank one leaves the value the constructor
        ''' set.
        ''' </summary>
        Public Shared Function CreateFromCSVFeature(ByVal curCSV As ClsCSVFeature,
                                                           Optional ByVal sDistance As String = "") As ClsVWFeature

            CreateFromCSVFeature = Nothing

            Try


                Dim newFeature As ClsVWFeature
                newFeature = New ClsVWFeature(i_CSVSettings)

                newFeature.CSVFeature = curCSV

                If Not String.IsNullOrWhiteSpace(sDistance) Then
                    newFeature.Distance = sDistance
                End If

                ' Thickness and toggle are applied only when ThicknessOffset is present, so a
                ' flip-marked feature without an offset gets no ThicknessToggle.
                If Not String.IsNullOrWhiteSpace(curCSV.ThicknessOffset) Then
                    newFeature.ActlThickness = curCSV.ThicknessOffset
                    If curCSV.IsMarkedForFlipVector Then
                        newFeature.ThicknessToggle = 1
                    End If
                End If


                newFeature.RMeas.ID = curCSV.GetTELRILIN_MEASURE_REF()

                With curCSV

                    newFeature.ID = .CSVFeatureName

                    ' ERule is the twelfth character of CSVFeatureName. A name of eleven
                    ' characters or fewer makes Substring throw, which ends in the warning box and
                    ' Nothing.
                    newFeature.ERule = .CSVFeatureName.Substring(11, 1)

                    ' THEO and ACTL are built as two separate points from the same nominal values,
                    ' so the measured point starts equal to the nominal.
                    newFeature.THEO = New oPoint(.X, .Y, .Z, .I, .J, .K)

                    newFeature.ACTL = New oPoint(.X, .Y, .Z, .I, .J, .K)

                    ' ReportVector takes the unflipped components, so it keeps the original
                    ' direction even when the nominal vector is reversed below.
                    newFeature.ReportVector.I = curCSV.IUnflipped
                    newFeature.ReportVector.J = curCSV.JUnflipped
                    newFeature.ReportVector.K = curCSV.KUnflipped

                    ' A secondary vector is copied only when all three of its components are
                    ' present; otherwise PlaneVector, and SlotVectorTheo in the next block, keep
                    ' their constructor values.
                    If Not (String.IsNullOrEmpty(.I2) OrElse String.IsNullOrEmpty(.J2) OrElse String.IsNullOrEmpty(.K2)) Then
                        newFeature.PlaneVector.I = curCSV.I2
                        newFeature.PlaneVector.J = curCSV.J2
                        newFeature.PlaneVector.K = curCSV.K2
                    End If

                    If Not (String.IsNullOrEmpty(.I1) OrElse String.IsNullOrEmpty(.J1) OrElse String.IsNullOrEmpty(.K1)) Then
                        newFeature.SlotVectorTheo.I = curCSV.I1
                        newFeature.SlotVectorTheo.J = curCSV.J1
                        newFeature.SlotVectorTheo.K = curCSV.K1
                    End If

                    ' Var values are normalized to three decimals in the current culture's format;
                    ' for example, a value of 2.5 is stored as 2.500.
                    If Not String.IsNullOrEmpty(.Var1) Then
                        newFeature.Var1 = CDbl(.Var1).ToString("F3")
                    End If

                    If Not String.IsNullOrEmpty(.Var2) Then
                        newFeature.Var2 = CDbl(.Var2).ToString("F3")
                    End If

                    ' Only features marked for flipping are changed. For a hole, or the TELRILIN_AA
                    ' strategy, the nominal vector is reversed, e.g. (0, 0, 1) becomes (0, 0, -1).
                    If curCSV.IsMarkedForFlipVector Then

                        Dim sMessStrategy = curCSV.GetMessStrategyName()

                        'CSV hole in TELRILIN_AA für Vektorumkehr
                        'TELRILIN_AA has Touchprobes in Size on both directions like a hole, so switch Vectors at hole on TELRILIN_AA, except I2,J2,K2 is with TouchProbe Vector and not SurfaceNormalVector
                        If (curCSV.IsHole = True Or String.Equals(sMessStrategy, "TELRILIN_AA")) Then

                            ' The negation starts from the unflipped components, so the result
                            ' does not depend on what THEO held before.
                            newFeature.THEO.I = (curCSV.IUnflipped * -1)
                            newFeature.THEO.J = (curCSV.JUnflipped * -1)
                            newFeature.THEO.K = (curCSV.KUnflipped * -1)

                            ' ACTL is replaced by the reversed THEO, so the measured vector
                            ' matches the nominal. This discards the separate ACTL point created
                            ' above.
                            newFeature.ACTL = newFeature.THEO

                        End If

                    End If

                    ' DimensionID repeats the CSV feature name that was already used for ID.
                    newFeature.DimensionID = .CSVFeatureName

                    newFeature.Layer = .Layer

                    If .TXT IsNot Nothing Then
                        ' Only the first three text items are used, matched by position to T1, T2
                        ' and T3. An empty item leaves its slot unset instead of moving later
                        ' items forward, and any further items are ignored.
                        For i As Integer = 0 To (.TXT.Items.Count - 1)
                            Dim val As String = .TXT.Items.Item(i)
                            If val IsNot "" Then
                                Select Case i
                                    Case 0
                                        newFeature.T1 = val
                                    Case 1
                                        newFeature.T2 = val
                                    Case 2
                                        newFeature.T3 = val
                                End Select
                            End If
                        Next
                    End If


                    If .TG IsNot Nothing Then

                        ' Each recognized tolerance type sets its flag and both limits. Unknown
                        ' types are ignored, and a repeated type overwrites the earlier limits.
                        ' Code "4" fills the D axis, which the command reader also uses for slot
                        ' width.
                        For Each csvTol As CSV_TOL In .TG.TolItems

                            Select Case csvTol.Type

                                Case "10" '-                CDATA<Tol.TP Comp="X">
                                    newFeature.IsDimensionX = True
                                    newFeature.DimAxis_X.UpTol = csvTol.Upper
                                    newFeature.DimAxis_X.LoTol = csvTol.Lower
                                Case "11" '-                CDATA<Tol.TP Comp="Y">
                                    newFeature.IsDimensionY = True
                                    newFeature.DimAxis_Y.UpTol = csvTol.Upper
                                    newFeature.DimAxis_Y.LoTol = csvTol.Lower
                                Case "12" '-                CDATA<Tol.TP Comp="Z">
                                    newFeature.IsDimensionZ = True
                                    newFeature.DimAxis_Z.UpTol = csvTol.Upper
                                    newFeature.DimAxis_Z.LoTol = csvTol.Lower
                                Case "13" '-                CDATA<Tol.TP Comp="L">  -> Length TP is intended for SLOT Length
                                    newFeature.IsDimensionL = True
                                    newFeature.DimAxis_L.UpTol = csvTol.Upper
                                    newFeature.DimAxis_L.LoTol = csvTol.Lower
                                Case "4" '-                CDATA<Tol.TP Comp="D">
                                    newFeature.IsDimensionD = True
                                    newFeature.DimAxis_D.UpTol = csvTol.Upper
                                    newFeature.DimAxis_D.LoTol = csvTol.Lower
                                Case "2" '-                CDATA< Tol.TP Comp="RT" >
                                    newFeature.IsDimensionRT = True
                                    newFeature.DimAxis_RT.UpTol = csvTol.Upper
                                    newFeature.DimAxis_RT.LoTol = csvTol.Lower
                            End Select

                        Next

                    End If

                End With


                ' The result is assigned only after all mapping has succeeded, so any exception
                ' above returns Nothing.
                CreateFromCSVFeature = newFeature

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "VWFeature - CreateFromCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

#End Region

#End Region

#End Region

    End Class

End Namespace
