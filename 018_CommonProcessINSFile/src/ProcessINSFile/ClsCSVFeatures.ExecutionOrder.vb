' Builds the execution-ordered feature lists for the parsed CSV operations (OPRs) and their
' measurement features. Create_TheExecutionOrderedLists runs a fixed chain of steps: sort the
' features inside each OPR, assign features to OPRs, build the order list, mirror, re-resolve
' DIST/SYM references, assign sets and section-cut planes, collect unsupported elements, then
' apply the final order. A step that returns True (for example, on cancellation) ends the chain,
' and no later step runs. The steps share the collection's lists, such as
' AllCSVFeaturesAndOperations and AllCSVFeaturesAndOperationsInExecutionOrder. Later steps read
' what earlier ones wrote, so their order matters.
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeatures
        Inherits ObjectModel.ObservableCollection(Of ClsCSVFeature)

#Region "Fields"

#End Region

#Region "Methods"

#Region "public Sub Create_TheExecutionOrderedLists(token As System.Threading.CancellationToken, progress As IProgress(Of ClsStatusBarInfo))"

        ''' <summary>
        ''' Goes through every OPR once and fills its per-type feature order: hole and edge OPRs get
        ''' a role-based point order, and DIST-like OPRs get links to the features they name. SYM
        ''' OPRs are also bound to the symmetry-point feature that shares their name. Returns True
        ''' only when cancellation is seen, which makes the caller stop the whole build. Otherwise
        ''' it returns False after the loop. An unknown operation type does not stop the loop: the
        ''' OPR is marked unsupported and a warning box is shown.
        ''' </summary>
        Private Function SortFeaturesInsideOPRCommands(progress As IProgress(Of ClsStatusBarInfo),
                                                       statusBarInfo As ClsStatusBarInfo,
                                                       token As System.Threading.CancellationToken) As Boolean

            ' Used only for the timing trace at the end.
            Dim sw = Stopwatch.StartNew

            ' The progress maximum is the OPR count, so one progress step fits one loop pass.
            statusBarInfo.PGBMaximum = allOPRCommands.Count

            statusBarInfo.Message = "Sorting features in OPR statements"

            For Each curOPR As CSV_OPR In allOPRCommands

                ' The same statusBarInfo instance is reported on every pass. The progress argument
                ' may be Nothing, and then reporting is skipped.
                If progress IsNot Nothing Then
                    progress.Report(statusBarInfo)
                End If

                ' Properly handle progress indicators and user cancel
                If token.IsCancellationRequested Then
                    ' OPRs already handled keep their changes. Those after this one are left
                    ' untouched.
                    Trace.WriteLine("ClsCSVFeatures - SortFeaturesInsideOPRCommands() - Cancellation requested")
                    Return True
                End If

                ' Associate the appropriate image, based on the OPR type.
                curOPR.AssociateImageFromOPRType()

                ' The dispatch compares raw strings and is case-sensitive. A type missing from
                ' every Case reaches Case Else.
                Dim oprType As String = curOPR.OperationType

                Select Case oprType

                    ' The hole points are ordered by the number of pairs the OPR has.
                    Case "TELRILIN_HOLE"
                        SortTelrilinHoleOPR(curOPR)
                    ' The edge strategy is taken from the feature behind the OPR's first form
                    ' point.
                    Case "TELRILIN_EDGE"
                        SortTelrilinEdgeOPR(curOPR)
                    ' This list of types must stay the same as the one in
                    ' ResolveOPRFeatureReferences. Otherwise, a type added here only would hit
                    ' that method's unsupported warning.
                    Case "DIST", "DIST-C", "SYM", "PLN", "PITCH3", "PITCH4",
                         "TELRILIN_DIST_PT_PLN", "ABS", "TELRILIN_REF", "TELRILIN_PROFILE", "TELRILIN_DIST_PT_2PT",
                         "TELRILIN_DIST_PT_3PT", "TELRILIN_POS_SQUARE", "SPT", "FRM", "CUT", "PROJ"
                        ' Link with all original references
                        LinkDistOPRFeatures(curOPR)

                    ' ZZ OPRs need no sorting at this stage. The comments in
                    ' Create_TheExecutionOrderedLists put their special handling in the final
                    ' ordering step.
                    Case "TELRILIN_ZZ"
                        ' Nothing to do

                    Case Else
                        ' The flag is set before the message box. The box is modal, so the loop
                        ' pauses until the user closes it.
                        curOPR.IsUnsupported = True
                        Dim message As String = $"Not yet supported Operation Type: {curOPR.OperationType}"
                        Trace.WriteLine(message)
                        MessageBox.Show(message, "ClsCSVFeatures - SortFeaturesInsideOPRCommands", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Select

                ' For the mirror process the symmetry point features have to be defined.
                If String.Equals(curOPR.OperationType, "SYM", StringComparison.Ordinal) Then
                    ' SYM OPRs have already been linked to their references in the Case above.
                    ' Here, the feature with the OPR's own name is searched in the combined
                    ' feature-and-operation list and then bound both ways. If no such feature
                    ' exists, the OPR keeps only its references.
                    Dim csvFeatureSymmetryPoint As ClsCSVFeature = FindCSVFeatureByName(curOPR.Name, AllCSVFeaturesAndOperations)
                    If csvFeatureSymmetryPoint IsNot Nothing Then
                        csvFeatureSymmetryPoint.IsSymmetriepunktFeature = True
                        curOPR.CSVFeature = csvFeatureSymmetryPoint
                        csvFeatureSymmetryPoint.ParentDistOrSymOPR = curOPR
                        csvFeatureSymmetryPoint.OPR = curOPR
                    End If
                End If
            Next

            ' The format prints minutes, seconds and milliseconds: 2.345 seconds traces as
            ' 00:02.345.
            Trace.WriteLine($"Time for Sorting the feature inside the OPR commands: {sw.Elapsed:mm\:ss\.fff}")

            Return False

        End Function

        ''' <summary>
        ''' Orders the points of a hole OPR by fixed role names and checks that they are present.
        ''' The lookup uses the feature named like the OPR, and that feature must carry an MST, or
        ''' the OPR is left unsorted. Every listed point is also mandatory, so the same array goes
        ''' to the sort and to the check.
        ''' </summary>
        Private Sub SortTelrilinHoleOPR(curOPR As CSV_OPR)

            Dim locFeature As ClsCSVFeature = FindCSVFeatureByName(curOPR.Name)

            If locFeature Is Nothing Then
                Exit Sub
            End If

            If locFeature.MST Is Nothing Then
                Exit Sub
            End If

            ' The link is set before the pair count is checked, so even an OPR with an unexpected
            ' count keeps its feature.
            curOPR.CSVFeature = locFeature

            ' All hole features either have 12 or 16 points.
            Dim strategyName As String = locFeature.MST.StrategyName

            ' The pair count picks the variant: 12 pairs give six surface/hole point pairs, and 8
            ' pairs give four. Any other count is only traced. Both arrays then stay empty, and
            ' nothing is sorted or checked.
            Dim strategy012 As Boolean = False
            Dim strategy016 As Boolean = False

            Select Case curOPR.NumberOfPairs
                Case 12
                    strategy012 = True
                Case 8
                    strategy016 = True
                Case Else
                    Trace.WriteLine($"Unexpected number of pairs in TELRILIN_HOLE: {curOPR.NumberOfPairs}, OPR: {curOPR.Name}")
            End Select

            ' Starts as an empty array rather than Nothing, so the calls below always get a usable
            ' array.
            Dim executionPoints As String() = Array.Empty(Of String)()

            If strategy012 Then
                executionPoints = {"TELRILIN_SUR_PT_01",
                                   "TELRILIN_HOLE_PT_01",
                                   "TELRILIN_SUR_PT_02",
                                   "TELRILIN_HOLE_PT_02",
                                   "TELRILIN_SUR_PT_03",
                                   "TELRILIN_HOLE_PT_03",
                                   "TELRILIN_SUR_PT_04",
                                   "TELRILIN_HOLE_PT_04",
                                   "TELRILIN_SUR_PT_05",
                                   "TELRILIN_HOLE_PT_05",
                                   "TELRILIN_SUR_PT_06",
                                   "TELRILIN_HOLE_PT_06"}

            ElseIf strategy016 Then
                executionPoints = {"TELRILIN_SUR_PT_01",
                                   "TELRILIN_HOLE_PT_01",
                                   "TELRILIN_SUR_PT_02",
                                   "TELRILIN_HOLE_PT_02",
                                   "TELRILIN_SUR_PT_03",
                                   "TELRILIN_HOLE_PT_03",
                                   "TELRILIN_SUR_PT_04",
                                   "TELRILIN_HOLE_PT_04"}
            End If

            ' Sorting happens before the check, and both get the same role list.
            SortOPRFeaturesInExecutionOrder(curOPR, executionPoints)

            Verify_IfOPRForMissingMandatoryFeatures(curOPR, executionPoints)

        End Sub

        ''' <summary>
        ''' Orders the points of a TELRILIN_EDGE OPR according to the MST strategy of its first form
        ''' point feature. Each strategy defines an execution order and, separately, the roles that
        ''' must be present, which may be a subset of that order. Some strategies also mark points
        ''' as clones. The OPR is left unsorted when the form pair, its feature or that feature's
        ''' MST is missing, and also when the strategy is unknown.
        ''' </summary>
        Private Sub SortTelrilinEdgeOPR(curOPR As CSV_OPR)

            ' The strategy comes from the feature behind the TELRILIN_FORM_PT1 role, not from a feature
            ' named like the OPR as for holes.
            Dim formPair = curOPR.Pairs.FindPairByRoleName("TELRILIN_FORM_PT1")

            If formPair Is Nothing Then
                Exit Sub
            End If

            Dim locFeature As ClsCSVFeature = FindCSVFeatureByName(formPair.FeatureName)

            If locFeature Is Nothing Then
                Exit Sub
            End If

            If locFeature.MST Is Nothing Then
                Exit Sub
            End If

            Dim executionPoints As String() = Array.Empty(Of String)()
            Dim mandatoryPoints As String() = Array.Empty(Of String)()

            ' The strategy name is matched exactly, including case.
            Select Case locFeature.MST.StrategyName

                Case "TELRILIN_BA"
                    ' BA is the only strategy whose lists come from shared definitions in
                    ' ClsContourpointsDefinition rather than inline arrays.
                    executionPoints = ClsContourpointsDefinition.BA_ExecutionOrder
                    mandatoryPoints = ClsContourpointsDefinition.BA_MandatoryPoints

                Case "TELRILIN_BD"
                    executionPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_PRE_PROBING_PT2",
                                       "TELRILIN_FORM_PT1",
                                       "TELRILIN_FORM_PT2",
                                       "TELRILIN_CORNER_PT",
                                       "TELRILIN_CORNER_PLN"}
                    ' For BD every executed point is mandatory, so both variables refer to the
                    ' same array.
                    mandatoryPoints = executionPoints

                Case "TELRILIN_BF"
                    executionPoints = {"TELRILIN_PRE_PROBING_TNG_PT",
                                       "TELRILIN_PRE_PROBING_FORM_PT1",
                                       "TELRILIN_TNG_PT",
                                       "TELRILIN_FORM_PT1"}

                    ' For BF the pre-probing points may be absent, and only the tangent point and
                    ' the first form point are checked.
                    mandatoryPoints = {"TELRILIN_TNG_PT",
                                       "TELRILIN_FORM_PT1"}

                    ' Indicate specific points to be a clone. A clone each time has its own name, defined by the original point.
                    curOPR.CreateClone_ByRoleName("TELRILIN_TNG_PT", Me)
                    ' The clone calls run before the sort and check below and receive this
                    ' collection. Each marked role gets its own clone, named after its original
                    ' point.
                    curOPR.CreateClone_ByRoleName("TELRILIN_FORM_PT1", Me)

                Case "TELRILIN_BK"
                    executionPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_PRE_PROBING_CUT_PT",
                                       "TELRILIN_FORM_PT1",
                                       "TELRILIN_CUT_PT"}

                    mandatoryPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_CUT_PT",
                                       "TELRILIN_FORM_PT1"}

                    ' For BK only the cut point is cloned.
                    curOPR.CreateClone_ByRoleName("TELRILIN_CUT_PT", Me)

                Case "TELRILIN_BH"
                    executionPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_PRE_PROBING_MID_PT",
                                       "TELRILIN_FORM_PT1",
                                       "TELRILIN_MID_PT",
                                       "TELRILIN_TNG_PT",
                                       "TELRILIN_MID_TNG_PT"}

                    ' For BH, the pre-probing mid point and both tangent roles are ordered but not
                    ' required.
                    mandatoryPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_MID_PT",
                                       "TELRILIN_FORM_PT1"}

                    ' For BH only the mid point is cloned.
                    curOPR.CreateClone_ByRoleName("TELRILIN_MID_PT", Me)

                Case "TELRILIN_BN"
                    executionPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_PRE_PROBING_PT2",
                                       "TELRILIN_FORM_PT1",
                                       "TELRILIN_TNG_PT",
                                       "TELRILIN_FORM_PT2",
                                       "TELRILIN_CORNER_TNG_PT",
                                       "TELRILIN_CORNER_PLN"}

                    ' For BN, TELRILIN_CORNER_TNG_PT is the only ordered role that is not
                    ' mandatory.
                    mandatoryPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_PRE_PROBING_PT2",
                                       "TELRILIN_FORM_PT1",
                                       "TELRILIN_TNG_PT",
                                       "TELRILIN_FORM_PT2",
                                       "TELRILIN_CORNER_PLN"}

                Case "TELRILIN_BM"
                    executionPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_PRE_PROBING_PT2",
                                       "TELRILIN_FORM_PT1",
                                       "TELRILIN_TNG_PT",
                                       "TELRILIN_FORM_PT2"}

                    ' For BM the mandatory list names the same five roles as the order list, in a
                    ' different sequence.
                    mandatoryPoints = {"TELRILIN_PRE_PROBING_PT1",
                                       "TELRILIN_PRE_PROBING_PT2",
                                       "TELRILIN_FORM_PT1",
                                       "TELRILIN_FORM_PT2",
                                       "TELRILIN_TNG_PT"}

                Case "TELRILIN_BP"
                    ' The variant is chosen by which role the OPR contains. TELRILIN_MID_PT wins when
                    ' both are present. With neither present, both arrays stay empty, so nothing
                    ' is sorted or checked.
                    If curOPR.Pairs.FindPairByRoleName("TELRILIN_MID_PT") IsNot Nothing Then
                        ' This mid-point variant has seven ordered roles, four of them mandatory.
                        ' It also clones the mid point, as BH does.
                        executionPoints = {"TELRILIN_PRE_PROBING_PT1",
                                           "TELRILIN_PRE_PROBING_MID_PT",
                                           "TELRILIN_FORM_PT1",
                                           "TELRILIN_MID_PT",
                                           "TELRILIN_TNG_PT",
                                           "TELRILIN_MID_TNG_PT",
                                           "TELRILIN_EDGE_MID_PT"}

                        mandatoryPoints = {"TELRILIN_PRE_PROBING_PT1",
                                           "TELRILIN_MID_PT",
                                           "TELRILIN_FORM_PT1",
                                           "TELRILIN_EDGE_MID_PT"}
                        curOPR.CreateClone_ByRoleName("TELRILIN_MID_PT", Me)
                    ElseIf curOPR.Pairs.FindPairByRoleName("TELRILIN_FORM_PT2") IsNot Nothing Then
                        executionPoints = {"TELRILIN_PRE_PROBING_PT1",
                                           "TELRILIN_PRE_PROBING_PT2",
                                           "TELRILIN_FORM_PT1",
                                           "TELRILIN_FORM_PT2",
                                           "TELRILIN_CORNER_PT",
                                           "TELRILIN_CORNER_PLN"}

                        ' The form-point variant orders the same six roles as BD, and every one of
                        ' them is mandatory.
                        mandatoryPoints = executionPoints
                    End If

                Case Else
                    Dim message As String = $"Not yet supported TELRILIN_EDGE: {locFeature.MST.StrategyName}"
                    Trace.WriteLine(message)
                    MessageBox.Show(message, "ClsCSVFeatures - SortTelrilinEdgeOPR", MessageBoxButton.OK, MessageBoxImage.Warning)
                    ' Leaving here skips the sort and the check, so the OPR keeps the order its
                    ' pairs already had.
                    Exit Sub
            End Select

            ' Any clones created in the Case above already exist when this sort runs.
            SortOPRFeaturesInExecutionOrder(curOPR, executionPoints)

            Verify_IfOPRForMissingMandatoryFeatures(curOPR, mandatoryPoints)

        End Sub

        ''' <summary>
        ''' Fills the OPR's FeatureInExecutionOrder in the order of its Features names. A name that
        ''' resolves to another OPR contributes that OPR's own feature, if it has one. A name that
        ''' resolves to a plain feature is added directly, and that feature also gets this OPR as
        ''' its parent DIST/SYM OPR. Names that resolve to nothing are skipped, and the OPR is
        ''' recorded as incomplete.
        ''' </summary>
        Private Sub LinkDistOPRFeatures(curOPR As CSV_OPR)

            For Each featureName As String In curOPR.Features

                Dim foundFeature As ICSVFeature = FindCSVFeatureOrOPRByName(featureName, AllCSVFeaturesAndOperations)
                If foundFeature IsNot Nothing Then
                    If TypeOf foundFeature Is CSV_OPR Then
                        ' Only plain features that are found directly get this OPR as their
                        ' parent. Features reached through another OPR keep their current parent.
                        Dim foundCSVFeature As ClsCSVFeature = CType(foundFeature, CSV_OPR).GetCSVFeature
                        If foundCSVFeature IsNot Nothing Then
                            curOPR.FeatureInExecutionOrder.Add(foundCSVFeature)
                        End If
                    ElseIf TypeOf foundFeature Is ClsCSVFeature Then
                        curOPR.FeatureInExecutionOrder.Add(CType(foundFeature, ClsCSVFeature))
                        CType(foundFeature, ClsCSVFeature).ParentDistOrSymOPR = curOPR
                    End If
                Else
                    ' This runs once per unresolved name, so an OPR with two missing names is
                    ' added twice.
                    IncompleteOPRCommands.Add(curOPR)
                End If

            Next

        End Sub

        ''' <summary>
        ''' Runs the whole build of the execution-ordered lists. The result list is cleared first,
        ''' so repeated calls rebuild it rather than add to it. A step that returns True ends the
        ''' build at once, and everything filled so far is kept. Cancellation raised as an exception
        ''' in the final step is only traced. Any other exception is shown to the user in a warning
        ''' box and goes no further.
        ''' </summary>
        Public Sub Create_TheExecutionOrderedLists(token As System.Threading.CancellationToken, progress As IProgress(Of ClsStatusBarInfo))

            Dim sw = Stopwatch.StartNew

            ' Used as the caption and trace prefix in the error handlers below.
            Dim curMethod As String = $"{ConstClassName} - {NameOf(Create_TheExecutionOrderedLists)}"

            Try
                ' Without this clear, a second run would append to the list from the previous run.
                AllCSVFeaturesAndOperationsInExecutionOrder.Clear()

                ' Difficult to explain why this is first function call.
                ' The consecutive numbering will then start at 1
                FilterByCompany()

                ' Define local variables for the enhanced Statusbar informations
                ' Define the initial ClsStatusBarInfo directly, for properties HasAllDefined and IsIndeterminate the same settings
                Dim statusBarInfo As New ClsStatusBarInfo With {.HasAllDefined = True,
                                                            .IsIndeterminate = False}

                ' Zuerst Features im OPR sortieren
                If SortFeaturesInsideOPRCommands(progress, statusBarInfo, token) Then
                    ' Cancelled while sorting inside the OPRs, so no features are assigned and no
                    ' lists are built.
                    Return
                End If

                ' Dann Features den OPR-Anweisungen zuordnen.
                ' Anschließend die Ausführungsreihenfolge herstellen und Mirror-Prozesse steuern.
                If AssignFeaturesToOPRStatements(progress, statusBarInfo, token) Then
                    Return
                End If

                ' BuildExecutionOrderList takes its arguments in a different order than its
                ' neighbours: the token comes first.
                If BuildExecutionOrderList(token, progress, statusBarInfo) Then
                    Return
                End If

                ' Mirroring runs after the order list is built. VerifyDistAndSymReferences below
                ' then resolves references against the mirrored list.
                If MirrorAllCSVFeatures(progress, statusBarInfo, token) Then
                    Return
                End If

                ' Ensure here the correct DIST reference is set, first run all feature with possible DMS referene
                VerifyDistAndSymReferences(statusBarInfo, progress)

                ' Feature Sets anhand ... zuordnen und Eigenschaften festlegen.
                If AssignFeaturesToSets(progress, statusBarInfo, token) Then
                    Return
                End If

                ' Sectioncut planes have to be assigned after the sections where the set in.
                AssignSectionCutPlanes()

                ' Verarbeitung der nicht unterstützten Sections:
                ' Sammelt Features einer Copy-Section zu einem übergelagerten Feature‐Set und
                ' übernimmt Form‐ und Surface‐Points aus ihnen, um diese Elemente später einer
                ' nicht unterstützten Section zuzuordnen und nachbehandeln zu können.
                If CollectUnsupportedElements(token, progress, statusBarInfo) Then
                    Return
                End If

                ' Funktion zeichnet Features rekursiv in die globale Ausführungsreihenfolge ein,
                ' überträgt relevante OPR‑Informationen, führt spezielle Vorverarbeitung bei ZZ aus,
                ' stoppt strikt bei CUT und prüft/fügt ggf. fehlende allgemeine Referenzpunkte ein.
                ApplyFinalExecutionOrder(token, progress, statusBarInfo)

                ' Reached only when every step has run without returning early. Cancelled runs
                ' return before this line and leave no timing trace.
                Trace.WriteLine($"Time for Function {NameOf(Create_TheExecutionOrderedLists)}: {sw.Elapsed:mm\:ss\.fff}")

            Catch ex As OperationCanceledException
                ' A cancel in the final ordering ends the build like a cancelled step, without a warning.
                Trace.WriteLine($"{curMethod} - Cancellation requested")
            Catch ex As Exception
                ' The exception is not rethrown. Whatever lists were built up to the failing step
                ' stay as they are.
                MessageBox.Show(ex.Message, curMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub
#End Region

        ''' <summary>
        ''' Checks whether reference strings (in OPR ChangeKey_DistSymSyncDatMst) should be replaced
        ''' Updates the references with new changes. So the reference CircleName to CircleNameScale.
        ''' If the codename in the CSV is wrong, update it with the correct sub code.
        ''' After correction, validate the correction, in order to get correct execution order for instance in mirror process.
        ''' </summary>
        Private Sub VerifyDistAndSymReferences(statusBarInfo As ClsStatusBarInfo,
                                               progress As IProgress(Of ClsStatusBarInfo))

            ' Walks the final ordered list, so only OPRs already placed in execution order are
            ' re-resolved.
            For Each csvCommand As ICSVFeature In AllCSVFeaturesAndOperationsInExecutionOrder
                ' ClsCSVFeature
                If TypeOf csvCommand Is ClsCSVFeature Then
                    Dim curCSVFeature As ClsCSVFeature = CType(csvCommand, ClsCSVFeature)
                    If curCSVFeature.IppDmsFeature?.IPESingle IsNot Nothing Then
                        ' The calculated element is read only when the feature has an IppDms
                        ' feature with an IPESingle. Without one, the feature is passed over.
                        Dim locCalcEl As IppDMSServiceLibraryNS.IppDmsNS.ClsCalculationElement = curCSVFeature.IppDmsFeature.IPESingle.CalculatedElement
                    End If
                End If

                Dim locOPR As CSV_OPR = TryCast(csvCommand, CSV_OPR)
                If locOPR IsNot Nothing Then
                    Try
                        ' Any exception from one OPR is shown to the user, and the loop moves on
                        ' to the next OPR. A single bad reference therefore does not stop the
                        ' check.
                        ResolveOPRFeatureReferences(locOPR)
                    Catch ex As Exception
                        Trace.WriteLine($"Error processing OPR {locOPR.Name}: {ex.Message}")
                        MessageBox.Show(ex.Message, locOPR.Name, MessageBoxButton.OK, MessageBoxImage.Warning)
                        Continue For
                    End Try
                End If

            Next

            ' Progress is reported once, after every OPR has been processed, not per item.
            statusBarInfo.Message = "Mirror all CSV Features - Verify OPR"
            If progress IsNot Nothing Then
                progress.Report(statusBarInfo)
            End If

        End Sub

        ''' <summary>
        ''' Rebinds a DIST-like OPR's feature links to the objects in the final execution-ordered
        ''' list, which after mirroring can differ from the ones linked earlier. Example: with
        ''' Features {"A","B"}, where only A is in the ordered list, FeatureInExecutionOrder ends up
        ''' holding just A. It then drops linked features whose names appear neither in the ordered
        ''' list nor among the plain CSV feature commands. Hole, edge and ZZ OPRs keep the lists set
        ''' up while sorting.
        ''' </summary>
        Private Sub ResolveOPRFeatureReferences(locOPR As CSV_OPR)

            Select Case locOPR.OperationType
                Case "DIST", "DIST-C", "SYM", "PLN", "PITCH3", "PITCH4",
                     "TELRILIN_DIST_PT_PLN", "ABS", "TELRILIN_REF", "TELRILIN_PROFILE", "TELRILIN_DIST_PT_2PT",
                     "TELRILIN_DIST_PT_3PT", "TELRILIN_POS_SQUARE", "SPT", "FRM", "CUT", "PROJ"

                    ' The old links are cleared first, so every link from the sorting stage is
                    ' replaced by a fresh lookup by name.
                    locOPR.FeatureInExecutionOrder.Clear()
                    For Each featureName As String In locOPR.Features
                        Dim foundFeature As ICSVFeature = Find_CSVFeatureByName(featureName, AllCSVFeaturesAndOperationsInExecutionOrder)
                        If foundFeature IsNot Nothing Then
                            ' The cast expects a plain feature. A thrown error is caught by the
                            ' caller, which reports it for this OPR.
                            locOPR.FeatureInExecutionOrder.Add(CType(foundFeature, ClsCSVFeature))
                        Else
                            'Not yet resolved. Calculated dimension can follow in the commands
                            If VerifyIf.IsVC(featureName) Then
                                ' A missing name is never added. Only names that VerifyIf.IsVC
                                ' accepts leave a trace.
                                Trace.WriteLine($"VC feature not found after mirror: {featureName}, OPR: {locOPR.Name}")
                            End If
                        End If
                    Next

                    ' If mirror process ViaGeo is  used, then odd parts of features are incorrectly added
                    Dim incorrectOPRFeatures As New List(Of ClsCSVFeature)
                    ' Entries that are Nothing are recorded by position and not by value, because
                    ' removing Nothing by value could not tell them apart.
                    Dim incorrectOPRFeatureIndices As New List(Of Integer)
                    Dim idx As Integer = -1
                    For Each curOPRFeature As ClsCSVFeature In locOPR.FeatureInExecutionOrder
                        idx += 1
                        If curOPRFeature IsNot Nothing Then
                            ' A feature counts as stray only when its name is missing from both
                            ' the ordered list and allCSVFeatureCommands.
                            If FindCSVFeatureOrOPRByName(curOPRFeature.CSVFeatureName, AllCSVFeaturesAndOperationsInExecutionOrder) Is Nothing Then
                                If FindCSVFeatureOrOPRByName(curOPRFeature.CSVFeatureName, allCSVFeatureCommands) Is Nothing Then
                                    incorrectOPRFeatures.Add(curOPRFeature)
                                End If
                            End If
                        Else
                            incorrectOPRFeatureIndices.Add(idx)
                        End If
                    Next
                    For Each incorrectOPRFeature As ClsCSVFeature In incorrectOPRFeatures
                        locOPR.FeatureInExecutionOrder.Remove(incorrectOPRFeature)
                        ' The name is also dropped from Features, so a later re-resolve will not
                        ' pick it up again.
                        locOPR.Features.Remove(incorrectOPRFeature.CSVFeatureName)
                    Next
                    For Each indexToRemove As Integer In incorrectOPRFeatureIndices
                        locOPR.FeatureInExecutionOrder.RemoveAt(indexToRemove)
                    Next

                ' These types got their order and mandatory check in
                ' SortFeaturesInsideOPRCommands, so there is nothing to rebind.
                Case "TELRILIN_HOLE", "TELRILIN_EDGE", "TELRILIN_ZZ"
                    ' Nothing to do

                Case Else
                    ' The warning includes the OPR name after blank lines, so the user can tell
                    ' which OPR has the unsupported type.
                    Dim message As String = $"Not yet supported Operation Type: {locOPR.OperationType}{vbCrLf}{vbCrLf}{locOPR.Name}"
                    Trace.WriteLine(message)
                    MessageBox.Show(message, "ClsCSVFeatures - ResolveOPRFeatureReferences", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Select

        End Sub

#End Region

    End Class

End Namespace
