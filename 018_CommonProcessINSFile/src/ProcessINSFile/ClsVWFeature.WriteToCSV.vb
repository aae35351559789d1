' Writes one measurement feature to an already open CSV stream as a block of lines: an optional
' OPR line, one feature line, an optional TXT header followed by three comment lines, an optional
' MST line, then a TG group line with its TOL lines, and finally a blank separator line. The
' feature line is assembled from placeholders that are filled in stages: the value fields, the
' normal-vector tail (plusMinus), the slot-vector block and the FLAT/ROUND marker are set first.
' Type and location are then chosen by the VerifyIf checks on MP or ID. The shared counter iTG
' names the TG, TXT and TOL entries and is advanced by reference, so consecutive calls number
' their groups in sequence.
Imports System.Text.RegularExpressions
Imports System.Windows

Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.BasisKlassen
Imports Common.Helper
Imports Common.CommonEnumerations
Imports Common.ProcessThePPCommands.SharedPattern

Namespace ProcessINSFile
    Partial Public Class ClsVWFeature
        Inherits ClsVWFeatureBase


        ''' <summary>
        ''' Returns True only when the whole block was written; any exception is shown in a message
        ''' box and gives False. Lines already written before the failure stay in the stream. iTG
        ''' must hold the number to use for this feature's TG/TXT/TOL names. sMSTLine and sOPR are
        ''' written verbatim when given.
        ''' </summary>
        Public Shared Function Write_ToCSVFile(ByRef SW As System.IO.StreamWriter, LocVWFeature As ClsVWFeature, LocTELRILIN_DefaultParams As oAllDefaults_TELRILIN, ByRef iTG As Integer, CSVSettings As oCSVSettings, Optional sMSTLine As String = Nothing, Optional sOPR As String = Nothing) As Boolean
            Dim bRet As Boolean = False
            Try


                ' Each placeholder keeps a fixed comma count so later columns stay aligned whether
                ' or not data is present: VectorVal always has four commas and FlatRoundVal always
                ' has two.
                Dim var1Val As String = String.Empty
                Dim var2Val As String = String.Empty
                Dim plusMinus As String = String.Empty
                Dim VectorVal As String = ",,,,"
                Dim FlatRoundVal As String = ",,"

                ' A zero value exports as an empty field rather than "0.000"; for example, Var1 =
                ' 2.5 gives "2.500".
                If LocVWFeature.Var1 = 0 Then
                    var1Val = String.Empty
                Else
                    var1Val = LocVWFeature.Var1.ToString("F3")
                End If

                If LocVWFeature.Var2 = 0 Then
                    var2Val = String.Empty
                Else
                    var2Val = LocVWFeature.Var2.ToString("F3")
                End If

                ' Standard parts and points get five empty trailing fields, the same comma count
                ' as the vector form built below.
                If VerifyIf.IsVWStandardpart(LocVWFeature.MP) OrElse VerifyIf.IsVWPoint(LocVWFeature.MP) Then
                    plusMinus = ",,,,,"
                End If

                ' A non-zero plane normal replaces the empty tail; for example, (0,0,1) gives
                ' ",,,0.0000000,0.0000000,1.0000000". Any single non-zero component is enough.
                If Not LocVWFeature.PlaneVector.I = 0 OrElse Not LocVWFeature.PlaneVector.J = 0 OrElse Not LocVWFeature.PlaneVector.K = 0 Then
                    Dim iVal As String = LocVWFeature.PlaneVector.I.ToString("F7")
                    Dim jVal As String = LocVWFeature.PlaneVector.J.ToString("F7")
                    Dim kVal As String = LocVWFeature.PlaneVector.K.ToString("F7")

                    plusMinus = ",,," & iVal & "," & jVal & "," & kVal

                End If


                ' Runs after the plane-vector step, so for these MP codes the THEO direction wins
                ' over any plane normal.
                Select Case LocVWFeature.MP
                    Case "VWCA", "VWCD", "VWHA", "VWHD", "VWDG", "VWDI", "VWEG", "VWEI", "VWGA", "VWGD", "VWIG", "VWII"
                        Dim iVal As String = LocVWFeature.THEO.I.ToString("F7")
                        Dim jVal As String = LocVWFeature.THEO.J.ToString("F7")
                        Dim kVal As String = LocVWFeature.THEO.K.ToString("F7")
                        plusMinus = ",,," & iVal & "," & jVal & "," & kVal
                    Case Else

                End Select

                'When the normal Information of the Feature is available only then export to CSV
                If Not LocVWFeature.SlotVectorTheo.I = 0 OrElse Not LocVWFeature.SlotVectorTheo.J = 0 OrElse Not LocVWFeature.SlotVectorTheo.K = 0 Then

                    Dim iVal As String = LocVWFeature.SlotVectorTheo.I.ToString("F7")
                    Dim jVal As String = LocVWFeature.SlotVectorTheo.J.ToString("F7")
                    Dim kVal As String = LocVWFeature.SlotVectorTheo.K.ToString("F7")

                    VectorVal = "," & iVal & "," & jVal & "," & kVal & ","
                    FlatRoundVal = ",FLAT,"
                End If

                Dim CIDMStrForTG As String = String.Empty
                Dim TGName As String = String.Empty
                Dim TXTName As String = String.Empty
                Dim WriteDimOnSW As Boolean = False
                Dim WriteTXTOnSW As Boolean = False
                ' A TG name is reserved only for features with at least one dimension flag. IDs
                ' containing _01, _02 or _03 anywhere are excluded. A TXT name is added only when
                ' one of T1–T3 holds text. With iTG = 3 the names become TG3 and TXT3.
                If LocVWFeature.IsDimensionX OrElse LocVWFeature.IsDimensionY OrElse LocVWFeature.IsDimensionZ OrElse
                     LocVWFeature.IsDimensionD OrElse LocVWFeature.IsDimensionL OrElse LocVWFeature.IsDimensionRT Then

                    If Not LocVWFeature.ID.Contains("_01") AndAlso Not LocVWFeature.ID.Contains("_02") AndAlso Not LocVWFeature.ID.Contains("_03") Then
                        WriteDimOnSW = True
                        TGName = "TG" & iTG

                        If Not String.IsNullOrEmpty(LocVWFeature.T1) OrElse
                            Not String.IsNullOrEmpty(LocVWFeature.T2) OrElse
                            Not String.IsNullOrEmpty(LocVWFeature.T3) Then
                            WriteTXTOnSW = True
                            TXTName = "TXT" & iTG
                        End If
                    End If
                End If

                ' Takes the second comma-separated field of the MST line. A line without a comma
                ' throws and ends in the exception path.
                If sMSTLine IsNot Nothing Then
                    CIDMStrForTG = sMSTLine.Split(",")(1)
                End If

                ' The OPR line is written before the feature line so that it precedes the feature
                ' in the file.
                If sOPR IsNot Nothing Then
                    SW.WriteLine(sOPR)
                End If


                ' Without MP, a code is built from characters 13–14 of ID. An ID shorter than 14
                ' characters throws.
                If LocVWFeature.MP Is Nothing Then
                    LocVWFeature.MP = "MELLETOR" & LocVWFeature.ID.Substring(12, 2)
                End If


                ' MP must have at least four characters here, otherwise the call fails through the
                ' exception path.
                Dim VWNumber As String = LocVWFeature.MP.Substring(2, 2)


                Dim FeatureTypeFromVW As String = "PT"
                Dim FeatureLocation As String = "INNER"

                ' The first matching check decides the type, so the order matters. Unmatched
                ' features stay PT with location INNER.
                If VerifyIf.IsVWHole(LocVWFeature.MP) OrElse String.Equals(LocVWFeature.MP, "VWLC") Then
                    FeatureTypeFromVW = "CIR"
                ElseIf VerifyIf.IsVWSlot(LocVWFeature.MP) Then
                    FeatureTypeFromVW = "SLT"
                ElseIf VerifyIf.IsVWContourPoint(LocVWFeature.MP) Then
                    FeatureLocation = LocVWFeature.SliceCADPlaneID
                    ' A contour point is exported as PT-C only when an OPR line accompanies it.
                    If Not String.IsNullOrEmpty(sOPR) Then
                        FeatureTypeFromVW = "PT-C"
                    End If
                ElseIf VerifyIf.IsVWStandardpart(LocVWFeature.MP) Then
                    ' Standard parts blank both value fields, which also blanks THEOPointVal below
                    ' because it is taken from var1Val.
                    FeatureLocation = ""
                    var1Val = ""
                    var2Val = ""
                ElseIf VerifyIf.IsVWPoint(LocVWFeature.MP) Then
                    FeatureLocation = ""
                    Select Case LocVWFeature.MP
                        Case "VWAC"
                            FeatureLocation = LocVWFeature.SliceCADPlaneID
                        Case Else
                    End Select
                ElseIf VerifyIf.IsVWPolygon(LocVWFeature.MP) Then
                    ' Resets the marker set by a slot vector, so polygons never carry FLAT.
                    FeatureTypeFromVW = "HEX"
                    FlatRoundVal = ",,"
                ElseIf VerifyIf.IsVC(LocVWFeature.ID) Then
                    FeatureTypeFromVW = "PT-C"
                    FeatureLocation = String.Empty
                ElseIf VerifyIf.IsVA(LocVWFeature.ID) Then
                    FeatureTypeFromVW = "DIST-C"
                    FeatureLocation = String.Empty
                End If

                ' Checked after the type chain, so a round slot's ROUND overrides a FLAT set
                ' earlier.
                If VerifyIf.IsVWRoundSlot(LocVWFeature.MP) Then
                    FlatRoundVal = ",ROUND,"
                End If
                Dim cornerDistance As String = String.Empty

                ' Only square slots get a corner distance. A non-empty value forces the extended
                ' line layout below.
                If VerifyIf.IsVWSquareSlot(LocVWFeature.MP) Then

                    cornerDistance = LocVWFeature.DistanceFromCorner.ToString("F3")

                End If


                Dim THEOPointVal As String
                Dim THEOI As String
                Dim THEOJ As String
                Dim THEOK As String
                ' VA features export their direction with three decimals and put the
                ' GetDistanceForVA result in the value field. All others use seven decimals and
                ' Var1.
                If VerifyIf.IsVA(LocVWFeature.ID) Then
                    THEOI = LocVWFeature.THEO.I.ToString("F3")
                    THEOJ = LocVWFeature.THEO.J.ToString("F3")
                    THEOK = LocVWFeature.THEO.K.ToString("F3")
                    THEOPointVal = GetDistanceForVA(LocVWFeature.THEO).ToString("F3")
                Else
                    THEOI = LocVWFeature.THEO.I.ToString("F7")
                    THEOJ = LocVWFeature.THEO.J.ToString("F7")
                    THEOK = LocVWFeature.THEO.K.ToString("F7")

                    THEOPointVal = var1Val
                End If


                ' Field order: type, ID, X, Y, Z, I, J, K, flat/round marker, value 1, value 2,
                ' slot vector, location, TG name, layer, thickness.
                Dim vwFeatureRightPartEx = FeatureTypeFromVW & "," & LocVWFeature.ID & "," & LocVWFeature.THEO.X.ToString("F3") & "," & LocVWFeature.THEO.Y.ToString("F3") & "," & LocVWFeature.THEO.Z.ToString("F3") & "," & THEOI & "," & THEOJ & "," & THEOK &
                                        FlatRoundVal &
                                        THEOPointVal & "," &
                                        var2Val &
                                        VectorVal & FeatureLocation & "," & TGName & "," &
                                        LocVWFeature.Layer & "," &
                                        LocVWFeature.ActlThickness.ToString("F3")

                Dim SWLine As String

                ' Plain features use the short form with four empty fields before the MST field
                ' and normal tail. Square slots and commented features instead append two empty
                ' fields, the corner distance and the TXT name.
                If String.IsNullOrEmpty(cornerDistance) AndAlso String.IsNullOrEmpty(TXTName) Then

                    SWLine = vwFeatureRightPartEx
                    If Not String.IsNullOrEmpty(CIDMStrForTG) Then
                        SWLine &= ",,,," & CIDMStrForTG & plusMinus
                    End If

                Else
                    SWLine = vwFeatureRightPartEx & ",," & cornerDistance & "," & TXTName
                    If Not String.IsNullOrEmpty(CIDMStrForTG) Then
                        SWLine &= "," & CIDMStrForTG & plusMinus
                    End If

                End If
                SW.WriteLine(SWLine)

                ' Flushes the feature line to the stream before the optional comment and tolerance
                ' lines follow.
                SW.Flush()
                'Now write TXT CSV if the Comment available in the PP

                Dim matchCollection As MatchCollection = Nothing
                ' Matches an "MP " prefix followed by the shared VW measuring-point pattern, used
                ' to strip that tag from comments.
                Dim regexMP = New Regex("MP " & RegexPattern.PatternVWMP)
                If WriteTXTOnSW Then
                    ' The header ends with the count 3, and exactly three lines always follow in
                    ' the order T3, T2, T1. Missing or suppressed comments become empty lines, so
                    ' the count stays correct.
                    Dim CSVTXTLine As String = "TXT," & TXTName & ",,,,,,,," & 3
                    SW.WriteLine(CSVTXTLine)

                    If Not String.IsNullOrEmpty(LocVWFeature.T3) Then
                        Dim strT3Comment As String = LocVWFeature.T3
                        matchCollection = regexMP.Matches(strT3Comment)
                        ' The tag is removed only when exactly one match exists and the setting
                        ' asks for it. With zero or several matches the comment is written
                        ' unchanged.
                        If matchCollection.Count = 1 AndAlso CSVSettings.IsRemoveMPCommentDuringCSVExport Then

                            Dim MatchString = matchCollection.Item(0).Value

                            strT3Comment = LocVWFeature.T3.Replace(MatchString, "").Trim()

                        End If
                        ' T3 output follows the same IsT1WrittenToTheCSVFile flag as T1, while T2
                        ' below is written regardless of that flag.
                        If LocTELRILIN_DefaultParams.IsT1WrittenToTheCSVFile Then
                            SW.WriteLine(strT3Comment)
                        Else
                            SW.WriteLine("")
                        End If

                    Else
                        SW.WriteLine("")
                    End If
                    If Not String.IsNullOrEmpty(LocVWFeature.T2) Then

                        Dim strT2Comment As String = LocVWFeature.T2
                        matchCollection = regexMP.Matches(strT2Comment)
                        If matchCollection.Count = 1 AndAlso CSVSettings.IsRemoveMPCommentDuringCSVExport Then

                            Dim MatchString = matchCollection.Item(0).Value

                            strT2Comment = LocVWFeature.T2.Replace(MatchString, "").Trim()

                        End If

                        SW.WriteLine(strT2Comment)
                    Else
                        SW.WriteLine("")
                    End If
                    If Not String.IsNullOrEmpty(LocVWFeature.T1) Then

                        Dim strT1Comment As String = LocVWFeature.T1
                        matchCollection = regexMP.Matches(strT1Comment)
                        If matchCollection.Count = 1 AndAlso CSVSettings.IsRemoveMPCommentDuringCSVExport Then

                            Dim MatchString = matchCollection.Item(0).Value

                            strT1Comment = LocVWFeature.T1.Replace(MatchString, "").Trim()

                        End If
                        If LocTELRILIN_DefaultParams.IsT1WrittenToTheCSVFile Then
                            SW.WriteLine(strT1Comment)
                        Else
                            SW.WriteLine("")
                        End If
                    Else
                        SW.WriteLine("")
                    End If
                End If
                ' The MST line is echoed after the feature and its comments, before the tolerance
                ' group.
                If sMSTLine IsNot Nothing Then
                    SW.WriteLine(sMSTLine)
                End If
                '' END FEATUREs
                '--------------Write TGs Here--------------------------------------
                Dim NumberOfTols As Integer = 0
                ' Skips the group when the last three ID characters contain "_0", for example
                ' "P1_05". "P1_12" proceeds. An ID shorter than three characters throws.
                If Not LocVWFeature.ID.Substring(LocVWFeature.ID.Length - 3, 3).Contains("_0") Then
                    '-------------------TOLs Start Here---------------------------------------
                    Dim TOLName As String = "TOL" & iTG
                    If LocVWFeature.IsDimensionX Then
                        NumberOfTols += 1
                    End If
                    If LocVWFeature.IsDimensionY Then
                        NumberOfTols += 1
                    End If
                    If LocVWFeature.IsDimensionZ Then
                        NumberOfTols += 1
                    End If
                    If LocVWFeature.IsDimensionD Then
                        NumberOfTols += 1
                    End If
                    If LocVWFeature.IsDimensionL Then
                        NumberOfTols += 1
                    End If
                    If LocVWFeature.IsDimensionRT Then
                        NumberOfTols += 1
                    End If

                    Dim TGLine As String = "TG," & TGName & "," & NumberOfTols

                    ' Five flag slots, one per tolerance item, default "0". They are set to 1
                    ' either by the CSVFeature rules derived from the ID or by the feature's own
                    ' dimension flags.
                    Dim OutFlagsForOutFileGeneration() As String = {"0", "0", "0", "0", "0"}

                    Dim CSVFeature = New ClsCSVFeature With {.CSVFeatureName = LocVWFeature.ID}

                    If CSVFeature.OutputFlags.Is_TolItem_1_ERuleDimension Then OutFlagsForOutFileGeneration(0) = "1"
                    If CSVFeature.OutputFlags.Is_TolItem_2_ERuleDimension Then OutFlagsForOutFileGeneration(1) = "1"
                    If CSVFeature.OutputFlags.Is_TolItem_3_ERuleDimension Then OutFlagsForOutFileGeneration(2) = "1"
                    If CSVFeature.OutputFlags.Is_TolItem_4_ERuleDimension Then OutFlagsForOutFileGeneration(3) = "1"
                    If CSVFeature.OutputFlags.Is_TolItem_5_ERuleDimension Then OutFlagsForOutFileGeneration(4) = "1"

                    If LocVWFeature.IsDimensionX Then OutFlagsForOutFileGeneration(0) = 1
                    If LocVWFeature.IsDimensionY Then OutFlagsForOutFileGeneration(1) = 1
                    If LocVWFeature.IsDimensionZ Then OutFlagsForOutFileGeneration(2) = 1
                    If LocVWFeature.IsDimensionD Then OutFlagsForOutFileGeneration(3) = 1
                    If LocVWFeature.IsDimensionL Then OutFlagsForOutFileGeneration(4) = 1
                    ' RT shares slot 3 with D, so either flag marks that slot.
                    If LocVWFeature.IsDimensionRT Then OutFlagsForOutFileGeneration(3) = 1


                    Dim LstTolSWLineStr As New List(Of String)
                    ' Each branch fixes the tolerance count to match the TOL lines added below:
                    ' slots get X, Y, Z, B, L (5); holes, polygons, points, standard parts and VA
                    ' features get X, Y, Z plus one (4).
                    If VerifyIf.IsVWSlot(LocVWFeature.MP) Then
                        TGLine = "TG," & TGName & ",5"
                    ElseIf VerifyIf.IsVWHole(LocVWFeature.MP) OrElse VerifyIf.IsVWPolygon(LocVWFeature.MP) Then
                        TGLine = "TG," & TGName & ",4"
                    ElseIf VerifyIf.IsVWPoint(LocVWFeature.MP) OrElse VerifyIf.IsVWContourPoint(LocVWFeature.MP) Then
                        TGLine = "TG," & TGName & ",4"

                    ElseIf VerifyIf.IsVWStandardpart(LocVWFeature.MP) Then
                        TGLine = "TG," & TGName & ",4"
                    ElseIf VerifyIf.IsVC(LocVWFeature.ID) Then
                        TGLine = "TG," & TGName & ",3"
                    ElseIf VerifyIf.IsVA(LocVWFeature.ID) Then
                        TGLine = "TG," & TGName & ",4"
                    End If


                    ' X, Y and Z tolerances are added for every feature type with the codes 10, 11
                    ' and 12. The trailing field is the matching output flag.
                    TGLine &= "," & TOLName & "_X"
                    LstTolSWLineStr.Add("TOL,TOL" & iTG & "_X,10," & LocVWFeature.DimAxis_X.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_X.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(0))
                    TGLine &= "," & TOLName & "_Y"
                    LstTolSWLineStr.Add("TOL,TOL" & iTG & "_Y,11," & LocVWFeature.DimAxis_Y.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_Y.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(1))
                    TGLine &= "," & TOLName & "_Z"
                    LstTolSWLineStr.Add("TOL,TOL" & iTG & "_Z,12," & LocVWFeature.DimAxis_Z.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_Z.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(2))
                    ' The extra tolerances use the same branch order as the count above. With iTG
                    ' = 3 a hole adds TOL3_B with code 4 from DimAxis_D.
                    If VerifyIf.IsVWSlot(LocVWFeature.MP) Then
                        TGLine &= "," & TOLName & "_B"
                        LstTolSWLineStr.Add("TOL,TOL" & iTG & "_B,4," & LocVWFeature.DimAxis_D.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_D.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(3))
                        TGLine &= "," & TOLName & "_L"
                        LstTolSWLineStr.Add("TOL,TOL" & iTG & "_L,13," & LocVWFeature.DimAxis_L.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_L.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(4))
                    ElseIf VerifyIf.IsVWHole(LocVWFeature.MP) OrElse VerifyIf.IsVWPolygon(LocVWFeature.MP) Then
                        TGLine &= "," & TOLName & "_B"
                        LstTolSWLineStr.Add("TOL,TOL" & iTG & "_B,4," & LocVWFeature.DimAxis_D.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_D.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(3))
                    ElseIf VerifyIf.IsVWPoint(LocVWFeature.MP) OrElse VerifyIf.IsVWContourPoint(LocVWFeature.MP) Then
                        TGLine &= "," & TOLName & "_P"
                        LstTolSWLineStr.Add("TOL,TOL" & iTG & "_P,2," & LocVWFeature.DimAxis_RT.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_RT.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(3))

                    ElseIf VerifyIf.IsVWStandardpart(LocVWFeature.MP) Then
                        TGLine &= "," & TOLName & "_P"
                        LstTolSWLineStr.Add("TOL,TOL" & iTG & "_P,2," & LocVWFeature.DimAxis_RT.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_RT.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(3))

                    ElseIf VerifyIf.IsVA(LocVWFeature.ID) Then
                        TGLine &= "," & TOLName & "_E"
                        LstTolSWLineStr.Add("TOL,TOL" & iTG & "_E,4," & LocVWFeature.DimAxis_D.LoTol.ToString("F3") & "," & LocVWFeature.DimAxis_D.UpTol.ToString("F3") & ",,," & OutFlagsForOutFileGeneration(3))
                    End If

                    ' The group is written only when a TG name was reserved, so unflagged features
                    ' and _01/_02/_03 IDs produce no TG or TOL lines.
                    If WriteDimOnSW Then
                        SW.WriteLine(TGLine)

                        For Each sLine As String In LstTolSWLineStr
                            SW?.WriteLine(sLine)
                        Next

                        ' WriteDimOnSW already implies a set dimension flag, so iTG advances once
                        ' per written group. After TG3, the next call uses TG4, TOL4 and TXT4.
                        If LocVWFeature.IsDimensionX OrElse LocVWFeature.IsDimensionY OrElse LocVWFeature.IsDimensionZ OrElse
                                    LocVWFeature.IsDimensionD OrElse LocVWFeature.IsDimensionL OrElse LocVWFeature.IsDimensionRT Then
                            iTG += 1
                        End If
                    End If
                End If

                ' A blank line separates this feature's block from the next one and is reached
                ' only when nothing threw.
                SW.WriteLine(String.Empty)
                bRet = True

            Catch ex As Exception
                ' Errors are reported to the user instead of being rethrown, so callers must check
                ' the returned flag.
                MessageBox.Show(ex.Message, "VWFeature - Write_ToCSVFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bRet
        End Function

    End Class

End Namespace
