' Reads the nominal, target and vector data of one measurement command from the PCDLRN object
' model into a ClsVWFeature and reports success as a Boolean. Toolkit commands are sent, by their
' strategy name, to per-type reader helpers, which may replace the caller's feature object. Other
' commands either take their values from their CSV record (Fides features) or pull ten data sets
' through WPCDFeatCmd.GetData in CAD or part coordinates, chosen by the update case or the
' alignment state. The four point wrappers passed ByRef are filled for the caller, while the eight
' locally created wrappers are released at the end of the main path. When the optional performance
' recorder is enabled, it receives one timing per step under labels built from the method name.
Option Explicit On
Option Infer Off

Imports System.Windows
Imports Common.Math
Imports Common.CommonEnumerations
Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ProcessINSFile.ClsExternalSuppliedPropertyWrapper
Imports Common.ProcessIPDFile
Imports Common.ProcessINSFile.ProcessINSFile.CSVClasses
Imports Common.ProcessThePPCommands

Namespace ProcessINSFile

    Partial Public Class ClsVWFeature
        Inherits ClsVWFeatureBase
        Implements IVWFeature

#Region "Read Feature data from PCD Commands "
        ''' <summary>
        ''' Returns True when the command was read or deliberately skipped, and False when Cmd is
        ''' Nothing or an exception was caught. VW_Feature is ByRef because several toolkit branches
        ''' hand back a new feature object from their reader helper, and the caller then holds that
        ''' object. The four ByRef point wrappers are filled by GetData on the non-toolkit paths and
        ''' are not released here, so they stay with the caller. UpdateCase decides which coordinate
        ''' system the GetData calls use.
        ''' </summary>
        Public Overloads Shared Function Read_VWFeatureFromIsFeatureCmd(ByVal CSVFeature As ClsCSVFeature,
                                                                        ByRef VW_Feature As ClsVWFeature,
                                                                        ByRef i_TargXYZ_ReadFormFeature As PCDWrapper.ClsPCDPointDataWrapper,
                                                                        ByRef i_TheoXYZ_ReadFormFeature As PCDWrapper.ClsPCDPointDataWrapper,
                                                                        ByRef i_TheoIJK_ReadFormFeature As PCDWrapper.ClsPCDPointDataWrapper,
                                                                        ByRef i_RprtIJK_ReadFormFeature As PCDWrapper.ClsPCDPointDataWrapper, ByVal Cmd As PCDLRN.Command,
                                                                        ByVal UpdateCase As ENUM_UPDATE_CASE,
                                                                        Optional ByRef MeasurePerfomance As MeasurePreformance.ClsMeasurePreformance = Nothing) As Boolean

            ' Starts at the Boolean default False; only the two explicit UpdateCase branches below
            ' set it, and a False value sends the reader into the fallback GetData block.
            Dim bDataRead As Boolean
            ' Stays False unless a path reaches one of the three assignments to True, so a null
            ' Cmd or any caught exception makes the method return False.
            Dim bOK As Boolean = False
            ' Serves as the prefix of every timing label and as the caption of the exception
            ' dialog.
            Dim strModulName As String = $"{ConstClassName} - {NameOf(Read_VWFeatureFromIsFeatureCmd)}()"

            Dim bPerformanceMeasureEnabled As Boolean
            Dim swTotal As Stopwatch
            Dim swStep As Stopwatch

            ' A null recorder makes the conditional access yield Nothing, which If() turns into
            ' False. Every later use of swStep and swTotal is guarded by this flag, so neither is
            ' touched while it is Nothing.
            bPerformanceMeasureEnabled = If(MeasurePerfomance?.IsEnabled, False)

            If bPerformanceMeasureEnabled Then
                ' The total timer starts before the Try block, so the GESAMT entry covers
                ' initialisation and every step that follows.
                swTotal = Stopwatch.StartNew
            Else
                swTotal = Nothing
            End If
            swStep = Nothing

            Try

                If bPerformanceMeasureEnabled Then
                    swStep = Stopwatch.StartNew
                End If

                ' Read once here; the toolkit handling below may replace it with the strategy name
                ' of the OPR record when it is Nothing.
                Dim strMessStrategyName As String = CSVFeature.GetMessStrategyName

                If Cmd IsNot Nothing Then
                    ' An incoming wrapper is reused as it is; a raw command is wrapped, so Parent,
                    ' Uid and the environment toggle are reached through one type.
                    Dim CmdWrapper As PCDWrapper.ClsCommandWrapper = If(TryCast(Cmd, PCDWrapper.ClsCommandWrapper), New PCDWrapper.ClsCommandWrapper(Cmd, Nothing))

                    If bPerformanceMeasureEnabled Then
                        swStep.Stop()
                        ' This entry is written only when Cmd is not Nothing; a null Cmd records
                        ' no timings at all and returns False.
                        MeasurePerfomance?.AddTiming($"{strModulName}.Initialisierung", swStep.ElapsedMilliseconds)
                    End If

                    Dim CmdParent As PCDLRN.Commands
                    Dim Prtdatei As PCDLRN.PartProgram

                    If VW_Feature.IsToolkitCommand Then
                        ' An empty or null strategy name of its own falls back to the one on the
                        ' OPR record's CSV feature; the null-conditional chain yields Nothing when
                        ' OPR or its feature is missing.
                        Dim strMSN As String = If(String.IsNullOrEmpty(strMessStrategyName), CSVFeature.OPR?.GetCSVFeature?.GetMessStrategyName, strMessStrategyName)

                        ' Toolkit commands with one of these eight strategies are accepted without
                        ' any data being read. The jump to Unlock_ARE comes before cursor
                        ' positioning and the environment toggle, returns True, and leaves the
                        ' total timing unrecorded.
                        Select Case strMSN
                            Case "TELRILIN_BA",
                                "TELRILIN_BD",
                                "TELRILIN_BF",
                                "TELRILIN_BH",
                                "TELRILIN_BK",
                                "TELRILIN_BM",
                                "TELRILIN_BN",
                                "TELRILIN_BP"

                                bOK = True
                                GoTo Unlock_ARE
                            Case Else

                        End Select
                    End If

                    If bPerformanceMeasureEnabled Then
                        swStep.Restart()
                    End If

                    ' The parent Commands collection is kept for the part-program lookup and for
                    ' the insertion-point move after the data has been assigned.
                    CmdParent = CmdWrapper.Parent

                    ' Places the program cursor behind the command before the environment is
                    ' unlocked and any data is read.
                    CmdWrapper.Uid.FindCommandAndPositionCursorBehindIt()

                    If bPerformanceMeasureEnabled Then
                        swStep.Stop()
                        MeasurePerfomance?.AddTiming($"{strModulName}.Cursor-Positionierung", swStep.ElapsedMilliseconds)
                    End If

                    ' These eight local wrappers receive the vector and diameter data. Unlike the
                    ' four ByRef wrappers, they are released at the end of the main path.
                    Dim Point_MasSlotVector As New PCDWrapper.ClsPCDPointDataWrapper
                    Dim Point_SollSlotVector As New PCDWrapper.ClsPCDPointDataWrapper
                    Dim Point_TargetVector As New PCDWrapper.ClsPCDPointDataWrapper
                    Dim Point_MasSurfaceVector As New PCDWrapper.ClsPCDPointDataWrapper
                    Dim Point_SollSurfaceVector As New PCDWrapper.ClsPCDPointDataWrapper
                    Dim Point_SurfaceReportVector As New PCDWrapper.ClsPCDPointDataWrapper

                    Dim iVar1Point As New PCDWrapper.ClsPCDPointDataWrapper
                    Dim iVar2Point As New PCDWrapper.ClsPCDPointDataWrapper

                    ' First unlock Command when its environment is locked.
                    If bPerformanceMeasureEnabled Then
                        swStep.Restart()
                    End If

                    ' The parent of the Commands collection is the part program, which is passed
                    ' to the environment toggle next.
                    Prtdatei = CmdParent.Parent

                    ' Runs before any toolkit or GetData read, so every read below sees the
                    ' command with read/write access granted.
                    CmdWrapper.ToggleArmEnvironmentToGrantReadWriteAccess(Prtdatei)

                    If bPerformanceMeasureEnabled Then
                        swStep.Stop()
                        MeasurePerfomance?.AddTiming($"{strModulName}.ArmEnvironment-Toggle", swStep.ElapsedMilliseconds)
                    End If

                    If bPerformanceMeasureEnabled Then
                        swStep.Restart()
                        swStep.Stop()
                        MeasurePerfomance?.AddTiming($"{strModulName}.CurrentAlignment-Abfrage", swStep.ElapsedMilliseconds)
                    End If

                    If VW_Feature.IsToolkitCommand Then
                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' Unlike the check at the early exit, only Nothing triggers the OPR
                        ' fallback here. An empty name stays empty and ends in the Case Else
                        ' warning below.
                        If strMessStrategyName Is Nothing Then
                            If CSVFeature.OPR IsNot Nothing AndAlso CSVFeature.OPR.GetCSVFeature IsNot Nothing Then
                                strMessStrategyName = CSVFeature.OPR.GetCSVFeature.GetMessStrategyName
                            End If
                        End If
                        ' get RMeasType, derived from related argument in Call TK macro function.
                        VW_Feature.RMeas.Type = CInt(DirectCast(Cmd, PCDLRN.ICommand).GetToolkitData("RMEASTYPE"))

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            MeasurePerfomance?.AddTiming($"{strModulName}.TK-Element-Vorbereitung", swStep.ElapsedMilliseconds)
                        End If

                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' Each branch builds a reader helper with the class's CSVSettings. The
                        ' hole, DG and standard-part readers return their own Feature, which
                        ' replaces VW_Feature, so the caller's reference points to that object
                        ' afterwards. The point reader fills VW_Feature in place.
                        Select Case strMessStrategyName
                            Case "TELRILIN_AA",
                                 "TELRILIN_AC"
                                With New VW_Point(CSVSettings)
                                    .Read_FromCommand_VWPointFeature(Cmd, VW_Feature)
                                End With
                                ' Flipping negates only the theoretical direction: THEO IJK (0, 0,
                                ' 1) becomes (0, 0, -1), while position and target stay untouched.
                                ' The same block follows every reading branch.
                                If CSVFeature.IsMarkedForFlipVector Then
                                    With VW_Feature
                                        .THEO.I *= -1
                                        .THEO.J *= -1
                                        .THEO.K *= -1
                                    End With
                                End If

                            Case "TELRILIN_CA", "TELRILIN_CD", "TELRILIN_HA", "TELRILIN_HD"
                                Dim oVW_CA As New VW_CA(CSVSettings)
                                oVW_CA.Read_FromCommand_VWHoleFeature(Cmd, oVW_CA, VW_Feature)
                                ' The helper's feature is assigned before the flip, so the
                                ' negation lands on the object the caller receives.
                                VW_Feature = oVW_CA.Feature
                                If CSVFeature.IsMarkedForFlipVector Then
                                    With VW_Feature
                                        .THEO.I *= -1
                                        .THEO.J *= -1
                                        .THEO.K *= -1
                                    End With
                                End If

                            ' Same pattern as the branch above, with the CB reader helper.
                            Case "TELRILIN_CB", "TELRILIN_HB"
                                Dim oVW_CB As New VW_CB(CSVSettings)
                                oVW_CB.Read_FromCommand_VWHoleFeature(Cmd, oVW_CB, VW_Feature)
                                VW_Feature = oVW_CB.Feature
                                If CSVFeature.IsMarkedForFlipVector Then
                                    With VW_Feature
                                        .THEO.I *= -1
                                        .THEO.J *= -1
                                        .THEO.K *= -1
                                    End With
                                End If

                            ' The DG helper serves all nine of these strategies; its Feature
                            ' replaces VW_Feature inside the With block, before the flip check.
                            Case "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                                With New VW_DG(CSVSettings)
                                    .Read_VWDGFeature(Cmd, VW_Feature)
                                    VW_Feature = .Feature
                                End With
                                If CSVFeature.IsMarkedForFlipVector Then
                                    With VW_Feature
                                        .THEO.I *= -1
                                        .THEO.J *= -1
                                        .THEO.K *= -1
                                    End With
                                End If

                            ' Same pattern as the CA branch, with the GA reader helper for three
                            ' strategies.
                            Case "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD"
                                Dim oVW_GA As New VW_GA(CSVSettings)
                                oVW_GA.Read_FromCommand_VWHoleFeature(Cmd, oVW_GA, VW_Feature)
                                VW_Feature = oVW_GA.Feature
                                If CSVFeature.IsMarkedForFlipVector Then
                                    With VW_Feature
                                        .THEO.I *= -1
                                        .THEO.J *= -1
                                        .THEO.K *= -1
                                    End With
                                End If

                            Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG"
                                With New ClsVWStandardPart(CSVSettings)
                                    .Read_VWStandardPartFeature(Cmd, VW_Feature)
                                    VW_Feature = .Feature
                                End With
                                If CSVFeature.IsMarkedForFlipVector Then
                                    With VW_Feature
                                        .THEO.I *= -1
                                        .THEO.J *= -1
                                        .THEO.K *= -1
                                    End With
                                End If

                                ' Only this reading branch writes a trace line after a successful
                                ' read.
                                Trace.WriteLine("Module_ReadFromFeature - Read_VWFeatureFromIsFeatureCmd() - " & strMessStrategyName)

                            ' The same eight strategies as the early exit above. Listing them here
                            ' keeps them out of the warning, and nothing is read for them.
                            Case "TELRILIN_BA",
                                "TELRILIN_BD",
                                "TELRILIN_BF",
                                "TELRILIN_BH",
                                "TELRILIN_BK",
                                "TELRILIN_BM",
                                "TELRILIN_BN",
                                "TELRILIN_BP"

                            Case Else
                                Trace.WriteLine("Module_ReadFromFeature - Read_VWFeatureFromIsFeatureCmd() - " & strMessStrategyName)
                                ' The warning is modal and processing continues afterwards, so an
                                ' unsupported strategy still returns True without any data read
                                ' from the command.
                                MessageBox.Show("Not yet supported: " & strMessStrategyName,
                                                "Module_ReadFromFeature - Read_VWFeatureFromIsFeatureCmd()",
                                                MessageBoxButton.OK,
                                                MessageBoxImage.Warning)
                        End Select

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            ' The label includes the strategy name, so each strategy collects its
                            ' own timing entry.
                            MeasurePerfomance?.AddTiming($"{strModulName}.TK-Element-Lesen ({strMessStrategyName})", swStep.ElapsedMilliseconds)
                        End If

                    Else
                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' Moves the insertion point behind the command before the Fides check and
                        ' the GetData calls.
                        Cmd.Parent.InsertionPointAfter(Cmd)

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            MeasurePerfomance?.AddTiming($"{strModulName}.InsertionPoint", swStep.ElapsedMilliseconds)
                        End If

                        ' Fides features take position, direction, slot vector and Var1/Var2 from
                        ' the strings of their CSV record instead of the command; only the report
                        ' and surface vectors come from the command.
                        If VW_Feature.IsFidesFeature Then
                            If bPerformanceMeasureEnabled Then
                                swStep.Restart()
                            End If

                            ' Var1 and Var2 come from the CSV strings here, so the DIA1/DIA2 reads
                            ' further down are not reached for Fides features.
                            VW_Feature.Var1 = GetDoubleFromString(VW_Feature.CSVFidesFeature.Var1)
                            VW_Feature.Var2 = GetDoubleFromString(VW_Feature.CSVFidesFeature.Var2)

                            VW_Feature.THEO.X = GetDoubleFromString(VW_Feature.CSVFidesFeature.X)
                            VW_Feature.THEO.Y = GetDoubleFromString(VW_Feature.CSVFidesFeature.Y)
                            VW_Feature.THEO.Z = GetDoubleFromString(VW_Feature.CSVFidesFeature.Z)
                            VW_Feature.THEO.I = GetDoubleFromString(VW_Feature.CSVFidesFeature.I)
                            VW_Feature.THEO.J = GetDoubleFromString(VW_Feature.CSVFidesFeature.J)
                            VW_Feature.THEO.K = GetDoubleFromString(VW_Feature.CSVFidesFeature.K)

                            ' Only the theoretical slot vector is set on this path; SlotVectorTarg
                            ' and the surface target vectors are not assigned by the Fides branch.
                            VW_Feature.SlotVectorTheo.I = GetDoubleFromString(VW_Feature.CSVFidesFeature.I1)
                            VW_Feature.SlotVectorTheo.J = GetDoubleFromString(VW_Feature.CSVFidesFeature.J1)
                            VW_Feature.SlotVectorTheo.K = GetDoubleFromString(VW_Feature.CSVFidesFeature.K1)

                            If CSVFeature.IsMarkedForFlipVector Then
                                ' With the flip mark set, the target is shifted from the nominal
                                ' point along the theoretical vector by the CSV thickness. For
                                ' example, THEO (100, 50, 20) with IJK (0, 0, 1) and Thick 2 gives
                                ' TARG (100, 50, 22). Unlike the toolkit branches, the vector
                                ' itself is not negated.
                                VW_Feature.TARG.X = VW_Feature.THEO.X + CDbl(CSVFeature.Thick) * VW_Feature.THEO.I
                                VW_Feature.TARG.Y = VW_Feature.THEO.Y + CDbl(CSVFeature.Thick) * VW_Feature.THEO.J
                                VW_Feature.TARG.Z = VW_Feature.THEO.Z + CDbl(CSVFeature.Thick) * VW_Feature.THEO.K
                            Else
                                ' Without the flip mark, the target position equals the nominal
                                ' point read from the CSV record.
                                VW_Feature.TARG.X = VW_Feature.THEO.X
                                VW_Feature.TARG.Y = VW_Feature.THEO.Y
                                VW_Feature.TARG.Z = VW_Feature.THEO.Z
                            End If

                            ' Both command reads use CAD coordinates whatever the UpdateCase is,
                            ' and they fill the caller's ByRef wrappers as well.
                            VW_Feature.WPCDFeatCmd.GetData(i_RprtIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_REPORT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                            VW_Feature.ReportVector.I = i_RprtIJK_ReadFormFeature.I
                            VW_Feature.ReportVector.J = i_RprtIJK_ReadFormFeature.J
                            VW_Feature.ReportVector.K = i_RprtIJK_ReadFormFeature.K

                            ' {PointName}.THEORETICAL.I, {PointName}.THEORETICAL.J, {PointName}.THEORETICAL.K - Table: SlotVector
                            VW_Feature.WPCDFeatCmd.GetData(i_TheoIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                            ' SurfaceVector takes the theoretical direction from the command, not
                            ' the I, J and K values of the CSV record that set THEO above.
                            VW_Feature.SurfaceVector.I = i_TheoIJK_ReadFormFeature.I
                            VW_Feature.SurfaceVector.J = i_TheoIJK_ReadFormFeature.J
                            VW_Feature.SurfaceVector.K = i_TheoIJK_ReadFormFeature.K

                            If bPerformanceMeasureEnabled Then
                                swStep.Stop()
                                MeasurePerfomance?.AddTiming($"{strModulName}.Fides-Feature-Lesen", swStep.ElapsedMilliseconds)
                            End If

                            bOK = True
                            ' This jump skips the COM cleanup, the GESAMT timing and the Lanromex
                            ' report-vector block. That block is therefore reached only for
                            ' toolkit commands.
                            GoTo Unlock_ARE
                        End If

                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' DIA1 and DIA2 are read into point wrappers, and each value is taken from
                        ' the wrapper's X component.
                        VW_Feature.WPCDFeatCmd.GetData(iVar1Point, PCDLRN.FDATA_TYPES.FDATA_DIA1, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                        VW_Feature.WPCDFeatCmd.GetData(iVar2Point, PCDLRN.FDATA_TYPES.FDATA_DIA2, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                        VW_Feature.Var1 = iVar1Point.X
                        VW_Feature.Var2 = iVar2Point.X

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            MeasurePerfomance?.AddTiming($"{strModulName}.Var1-Var2-Lesen", swStep.ElapsedMilliseconds)
                        End If

                        ' For this update case, an auto-feature command that is present overrides
                        ' Var1 with its theoretical diameter; Var2 keeps the DIA2 value.
                        If UpdateCase = ENUM_UPDATE_CASE.IsLDUndAlleAnderenStandardparts Then
                            If VW_Feature.PCDAutoFeatCmd IsNot Nothing Then
                                VW_Feature.Var1 = VW_Feature.PCDAutoFeatCmd.TheoDiam
                            End If
                        End If

                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' Currently selected Measurement Command's Alignment(e.g. {000}).
                        Cmd.Parent.InsertionPointAfter(Cmd)
                        ' The current alignment is read right after the insertion point is moved
                        ' behind Cmd again.
                        Dim CurrentAlignment As PCDLRN.Command = Cmd.Parent.CurrentAlignment
                        Dim currentAlignmentCmd As PCDLRN.AlignCmnd = CurrentAlignment.AlignmentCommand

                        ' Actual thickness is copied only for this command type; other types keep
                        ' whatever ActlThickness held before.
                        If VW_Feature.PCDCmd.Type = PCDLRN.OBTYPE.OB_DCCMEAGLOB_THICKNESS Then
                            VW_Feature.ActlThickness = VW_Feature.WPCDFeatCmd.Thickness
                        End If

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            MeasurePerfomance?.AddTiming($"{strModulName}.Alignment-Vorbereitung", swStep.ElapsedMilliseconds)
                        End If

                        Dim Point_Targ As New SOLLETIX.Point(i_TargXYZ_ReadFormFeature)

                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' The first group reads all ten data sets in CAD coordinates and marks the
                        ' CSV record accordingly; IsLC reads the same sets in part coordinates.
                        ' Any other update case leaves bDataRead False and falls through to the
                        ' fallback block.
                        Select Case UpdateCase
                            Case ENUM_UPDATE_CASE.IsAutoFeatureByUser,
                                 ENUM_UPDATE_CASE.IsCmdIsDCCFeature_CONTACT_VECTOR_POINT_FEATURE,
                                 ENUM_UPDATE_CASE.IsLaserFeatureByUser

                                '------------------------------------------------------------------------
                                '{PointName}.Target.X, {PointName}.Target.Y, {PointName}.Target.Z - Table: XYZ
                                '{PointName}.Theoretical.X, {PointName}.Theoretical.Y, {PointName}.Theoretical.Z - Table: XYZ
                                '{PointName}.THEORETICAL.I, {PointName}.THEORETICAL.J, {PointName}.THEORETICAL.K - Table: SlotVector
                                '------------------------------------------------------------------------
                                ' Pseudokommando "TK-element TOOLKIT" in Tabelle "XYZ" Koordinate ("X", "Y", "Z")  / Tabelle "SlotVector" Koordinate ("I", "J", "K")
                                ' {000}feat47.Real.x (Fall {000}feat47_RasterOriginal_101.mac")

                                ' {000}feat48.Toolkit.x(Fall {000}feat48_101_a.mac => Kreis auf dem Blech bei spitzem Winkel(70 Grad), das sich sehr weit vom defElement entfernt befindet.
                                '------------------------------------------------------------------------

                                ' {PointName}.TARGET.X, {PointName}.TARGET.Y, {PointName}.TARGET.Z - Table: XYZ
                                VW_Feature.WPCDFeatCmd.GetData(i_TargXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' {PointName}.THEORETICAL.X, {PointName}.THEORETICAL.Y, {PointName}.THEORETICAL.Z - Table: XYZ
                                VW_Feature.WPCDFeatCmd.GetData(i_TheoXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' {PointName}.THEORETICAL.I, {PointName}.THEORETICAL.J, {PointName}.THEORETICAL.K - Table: SlotVector
                                VW_Feature.WPCDFeatCmd.GetData(i_TheoIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' Da erstmal muss man die Kommando {PointName}.TARGET.I, {PointName}.TARGET.J / {PointName}.TARGET.K aufrufen.
                                VW_Feature.WPCDFeatCmd.GetData(Point_TargetVector, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                '{PointName}.MasSlotVector.Theoretical.X, {PointName}.MasSlotVector.Theoretical.X, {PointName}.MasSlotVector.Theoretical.X - Table: MasSlotVector
                                VW_Feature.WPCDFeatCmd.GetData(Point_MasSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' {PointName}.SollSlotVector.Theoretical.X, {PointName}.SollSlotVector.Theoretical.X, {PointName}.SollSlotVector.Theoretical.X - Table: SollSlotVector
                                VW_Feature.WPCDFeatCmd.GetData(Point_SollSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' {PointName}.Report.I, {PointName}.Report.J, {PointName}.Report.K - Table: ReportVector
                                VW_Feature.WPCDFeatCmd.GetData(i_RprtIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_REPORT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                '{PointName}.MasSurfaceVector.Theoretical.X, {PointName}.MasSurfaceVector.Theoretical.X, {PointName}.MasSurfaceVector.Theoretical.X - Table: MasSurfaceVector
                                VW_Feature.WPCDFeatCmd.GetData(Point_MasSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                '{PointName}.SollSurfaceVector.Theoretical.X, {PointName}.SollSurfaceVector.Theoretical.X, {PointName}.SollSurfaceVector.Theoretical.X - Table: SollSurfaceVector
                                VW_Feature.WPCDFeatCmd.GetData(Point_SollSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' FDATA_LIMIT_RPT from the target data set fills the surface
                                ' report vector.
                                VW_Feature.WPCDFeatCmd.GetData(Point_SurfaceReportVector, PCDLRN.FDATA_TYPES.FDATA_LIMIT_RPT, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                CSVFeature.IsUpdateInCADCoordinates = True

                                bDataRead = True

                            Case ENUM_UPDATE_CASE.IsLC
                                '{PointName}.TARGET.X, {PointName}.Target.Y, {PointName}.Target.Z - Table: XYZ_TP
                                VW_Feature.WPCDFeatCmd.GetData(i_TargXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' {PointName}.THEORETICAL.X, {PointName}.THEORETICAL.Y, {PointName}.THEORETICAL.Z - Table: XYZ_TP
                                VW_Feature.WPCDFeatCmd.GetData(i_TheoXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' {PointName}.THEORETICAL.I, {PointName}.THEORETICAL.J, {PointName}.THEORETICAL.K - Table: SlotVector_TP
                                VW_Feature.WPCDFeatCmd.GetData(i_TheoIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' Da erstmal muss man die Kommando {PointName}.TARGET.I, {PointName}.TARGET.J / {PointName}.TARGET.K aufrufen.
                                VW_Feature.WPCDFeatCmd.GetData(Point_TargetVector, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                '{PointName}.MasSlotVector.Theoretical.X, {PointName}.MasSlotVector.Theoretical.X, {PointName}.MasSlotVector.Theoretical.X - Table: MasSlotVector_TP
                                VW_Feature.WPCDFeatCmd.GetData(Point_MasSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                '{PointName}.SollSlotVector.Theoretical.X, {PointName}.SollSlotVector.Theoretical.X, {PointName}.SollSlotVector.Theoretical.X - Table: SollSlotVector_TP 
                                VW_Feature.WPCDFeatCmd.GetData(Point_SollSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' {PointName}.Report.I, {PointName}.Report.J, {PointName}.Report.K - Table: ReportVector
                                VW_Feature.WPCDFeatCmd.GetData(i_RprtIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_REPORT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                '{PointName}.MasSurfaceVector.Theoretical.X, {PointName}.MasSurfaceVector.Theoretical.X, {PointName}.MasSurfaceVector.Theoretical.X - Table: MasSurfaceVector_TP
                                VW_Feature.WPCDFeatCmd.GetData(Point_MasSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                '{PointName}.SollSurfaceVector.Theoretical.X, {PointName}.SollSurfaceVector.Theoretical.X, {PointName}.SollSurfaceVector.Theoretical.X - Table: SollSurfaceVector_TP
                                VW_Feature.WPCDFeatCmd.GetData(Point_SollSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                VW_Feature.WPCDFeatCmd.GetData(Point_SurfaceReportVector, PCDLRN.FDATA_TYPES.FDATA_LIMIT_RPT, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                ' IsLC values are in part coordinates, and the CSV flag records
                                ' this for the feature.
                                CSVFeature.IsUpdateInCADCoordinates = False

                                bDataRead = True

                        End Select

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            MeasurePerfomance?.AddTiming($"{strModulName}.GetData-Aufrufe (UpdateCase-{UpdateCase})", swStep.ElapsedMilliseconds)
                        End If

                        ' Fallback for update cases not handled above. When no change-manager
                        ' alignment command is set, the data is read in CAD coordinates; otherwise
                        ' it is read in part coordinates. The CSV flag is set to match either way.
                        If Not bDataRead Then
                            If bPerformanceMeasureEnabled Then
                                swStep.Restart()
                            End If

                            If VW_Feature.ChangeManagerAlignmentCommand Is Nothing Then
                                With VW_Feature.WPCDFeatCmd
                                    .GetData(i_TargXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(i_TheoXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                    .GetData(i_TheoIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_TargetVector, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                    .GetData(Point_MasSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_SollSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(i_RprtIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_REPORT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                    .GetData(Point_MasSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_SollSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_SurfaceReportVector, PCDLRN.FDATA_TYPES.FDATA_LIMIT_RPT, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_CAD, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                End With
                                CSVFeature.IsUpdateInCADCoordinates = True

                            Else
                                With VW_Feature.WPCDFeatCmd
                                    .GetData(i_TargXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(i_TheoXYZ_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_CENTROID, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                    .GetData(i_TheoIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_TargetVector, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                    .GetData(Point_MasSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_SollSlotVector, PCDLRN.FDATA_TYPES.FDATA_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(i_RprtIJK_ReadFormFeature, PCDLRN.FDATA_TYPES.FDATA_REPORT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)

                                    .GetData(Point_MasSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_SollSurfaceVector, PCDLRN.FDATA_TYPES.FDATA_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                    .GetData(Point_SurfaceReportVector, PCDLRN.FDATA_TYPES.FDATA_LIMIT_RPT, PCDLRN.FDATA_DATASET.FDATA_TARG, PCDLRN.FDATA_COORDSYS.FDATA_PART, "", PCDLRN.ENUM_PLANE_TYPE.XY)
                                End With
                                CSVFeature.IsUpdateInCADCoordinates = False
                            End If

                            If bPerformanceMeasureEnabled Then
                                swStep.Stop()
                                MeasurePerfomance?.AddTiming($"{strModulName}.GetData-Aufrufe (Standard)", swStep.ElapsedMilliseconds)
                            End If
                        End If

                        ' Built from the target wrapper only after one of the GetData blocks above
                        ' has filled it.
                        Dim Point_TargetXYZ As New SOLLETIX.Point(i_TargXYZ_ReadFormFeature)

                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' Anchor-line commands take their target position from the theoretical
                        ' point; every other command type uses the target centroid read above.
                        Select Case Cmd.Type
                            Case PCDLRN.OBTYPE.OB_DCCTANCHORLINE
                                VW_Feature.TARG.X = i_TheoXYZ_ReadFormFeature.X
                                VW_Feature.TARG.Y = i_TheoXYZ_ReadFormFeature.Y
                                VW_Feature.TARG.Z = i_TheoXYZ_ReadFormFeature.Z

                            Case Else
                                VW_Feature.TARG.X = i_TargXYZ_ReadFormFeature.X
                                VW_Feature.TARG.Y = i_TargXYZ_ReadFormFeature.Y
                                VW_Feature.TARG.Z = i_TargXYZ_ReadFormFeature.Z

                        End Select
                        VW_Feature.THEO.X = i_TheoXYZ_ReadFormFeature.X
                        VW_Feature.THEO.Y = i_TheoXYZ_ReadFormFeature.Y
                        VW_Feature.THEO.Z = i_TheoXYZ_ReadFormFeature.Z

                        ' No flip handling happens on this path; IsMarkedForFlipVector is applied
                        ' only in the toolkit and Fides paths.
                        VW_Feature.THEO.I = i_TheoIJK_ReadFormFeature.I
                        VW_Feature.THEO.J = i_TheoIJK_ReadFormFeature.J
                        VW_Feature.THEO.K = i_TheoIJK_ReadFormFeature.K

                        ' The target direction comes from the FDATA_VECTOR target read, which is
                        ' separate from the theoretical direction.
                        VW_Feature.TARG.I = Point_TargetVector.I
                        VW_Feature.TARG.J = Point_TargetVector.J
                        VW_Feature.TARG.K = Point_TargetVector.K

                        ' Moves the insertion point behind the feature's own command, which is not
                        ' necessarily the same object as Cmd.
                        CmdParent.InsertionPointAfter(VW_Feature.PCDCmd)
                        '
                        ' Read SlotVector
                        '
                        VW_Feature.SlotVectorTheo = New oIJK(Point_MasSlotVector)
                        VW_Feature.SlotVectorTarg = New oIJK(Point_SollSlotVector)
                        '
                        ' Read SurfaceVector
                        '
                        VW_Feature.SurfaceVectorTheo = New oIJK(Point_MasSurfaceVector)
                        VW_Feature.SurfaceVectorTarg = New oIJK(Point_SollSurfaceVector)
                        ' The surface report vector comes from the FDATA_LIMIT_RPT read, not from
                        ' the report-vector read used below.
                        VW_Feature.SurfaceReportVector = New oIJK(Point_SurfaceReportVector)

                        '
                        ' Read ReportVector
                        '
                        If Cmd.IsDCCFeature OrElse
                           VerifyIf.IsLaserFeature(Cmd) Then
                            ' DCC and laser features use the report vector read from the command;
                            ' other types report along the theoretical vector.
                            VW_Feature.ReportVector.I = i_RprtIJK_ReadFormFeature.I
                            VW_Feature.ReportVector.J = i_RprtIJK_ReadFormFeature.J
                            VW_Feature.ReportVector.K = i_RprtIJK_ReadFormFeature.K
                        Else
                            VW_Feature.ReportVector.I = i_TheoIJK_ReadFormFeature.I
                            VW_Feature.ReportVector.J = i_TheoIJK_ReadFormFeature.J
                            VW_Feature.ReportVector.K = i_TheoIJK_ReadFormFeature.K
                        End If

                        ' Each call reads one CAD field of the command, with 0, 1 and 2 as the
                        ' second argument.
                        VW_Feature.RMeas.IDX = DirectCast(Cmd, PCDLRN.ICommand).GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_CAD_PPX, 0)
                        VW_Feature.RMeas.IDY = DirectCast(Cmd, PCDLRN.ICommand).GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_CAD_PPY, 1)
                        VW_Feature.RMeas.IDZ = DirectCast(Cmd, PCDLRN.ICommand).GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_CAD_PPZ, 2)

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            MeasurePerfomance?.AddTiming($"{strModulName}.Daten-Zuweisung", swStep.ElapsedMilliseconds)
                        End If
                    End If

                    If VW_Feature.IsFidesFeature Then
                        If bPerformanceMeasureEnabled Then
                            swStep.Restart()
                        End If

                        ' Measuring tasks A and W take the Lanromex report vector from the
                        ' feature's command; every other task copies SurfaceVector, which this
                        ' method does not assign on the toolkit path.
                        Select Case CSVFeature.LanromexIDAttributes.MeasuringTask
                            Case "A", "W"
                                ' das Mittel in der Spitze der Normale
                                CSVFeature.ReportVectorSoll = CSVFeature.GetReportVectorFromCommandForLanromex(VW_Feature.PCDCmd)
                            Case Else
                                CSVFeature.ReportVectorSoll = VW_Feature.SurfaceVector
                        End Select

                        If bPerformanceMeasureEnabled Then
                            swStep.Stop()
                            MeasurePerfomance?.AddTiming($"{strModulName}.Lanromex-ReportVector", swStep.ElapsedMilliseconds)
                        End If
                    End If

                    If bPerformanceMeasureEnabled Then
                        swStep.Restart()
                    End If

                    ' Only the eight locally created wrappers are released; the ByRef wrappers
                    ' remain live for the caller. The early toolkit exit also skips this block.
                    Point_MasSlotVector.FinalReleasePointDataComObject()
                    Point_SollSlotVector.FinalReleasePointDataComObject()
                    Point_TargetVector.FinalReleasePointDataComObject()
                    Point_MasSurfaceVector.FinalReleasePointDataComObject()
                    Point_SollSurfaceVector.FinalReleasePointDataComObject()
                    Point_SurfaceReportVector.FinalReleasePointDataComObject()

                    iVar1Point.FinalReleasePointDataComObject()
                    iVar2Point.FinalReleasePointDataComObject()

                    If bPerformanceMeasureEnabled Then
                        swStep.Stop()
                        MeasurePerfomance?.AddTiming($"{strModulName}.COM-Cleanup", swStep.ElapsedMilliseconds)

                        ' swTotal is stopped only here, so GESAMT is recorded only for runs that
                        ' reach the end of the main path.
                        swTotal.Stop()
                        MeasurePerfomance?.AddTiming($"{strModulName}.GESAMT", swTotal.ElapsedMilliseconds)
                    End If

                    ' Reached by both the toolkit and the standard path, including a toolkit
                    ' strategy that only raised the warning.
                    bOK = True
                End If

            Catch ex As Exception
                ' Any exception, whether from a COM call, a conversion or a reader helper, is
                ' shown as a warning with the method label as caption. bOK stays False, because
                ' every assignment to True comes after the reads that could throw.
                MessageBox.Show(ex.Message, strModulName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

' Common exit for the early toolkit return and the Fides path; both set bOK to True before jumping
' here.
Unlock_ARE:

            Return bOK
        End Function
#End Region 'Read Feature data from PCD Commands 

    End Class

End Namespace
