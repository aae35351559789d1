' Links parsed OPR operations to the CSV features they measure, builds the execution-order list,
' groups that list into CSV_SET blocks and attaches section-cut reference planes.
' AssignFeaturesToOPRStatements sends each OPR, by OperationType, to one of three linkers, which
' set CSVFeature, CONSTorDISTFeature, IsSetMember and the IsMeasuredAsFeatureInsideAContourPoint
' flag. BuildExecutionOrderList reads that flag to leave out features already covered by an OPR,
' so it depends on the linking pass having run first. AssignFeaturesToSets and
' AssignSectionCutPlanes both walk the list it fills. The passes that take a progress reporter
' re-report the shared ClsStatusBarInfo, return True when cancelled and return False when done.
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Math
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ProcessINSFile

    Partial Public Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        ''' <summary>
        ''' Returns True only when cancellation was seen and False after every OPR has been handled;
        ''' a cancel midway leaves the OPRs handled so far linked and the rest untouched.
        ''' </summary>
        Private Function AssignFeaturesToOPRStatements(progress As IProgress(Of ClsStatusBarInfo), statusBarInfo As ClsStatusBarInfo, token As CancellationToken) As Boolean
            Dim stopWatch As Stopwatch = Stopwatch.StartNew()

            ' The bar maximum is the OPR count, and the same statusBarInfo object is reported
            ' again on each iteration without being changed here.
            statusBarInfo.PGBMaximum = allOPRCommands.Count
            statusBarInfo.Message = "Assigning features to OPR statements"
            For Each curOPR In allOPRCommands
                If progress IsNot Nothing Then
                    progress.Report(statusBarInfo)
                End If
                If token.IsCancellationRequested Then
                    Trace.WriteLine($"ClsCSVFeatures - AssignFeaturesToOPRStatements() - Cancellation requested")
                    Return True
                End If
                Select Case curOPR.OperationType
                    Case "TELRILIN_EDGE", "TELRILIN_HOLE"
                        AssignTelrilinContourOPR(curOPR)
                    ' Plain geometry and construction OPRs take the place of the feature of the
                    ' same name.
                    Case "PT", "BPT", "LN", "CIR", "SLT", "HEX", "ELL", "UDF", "CYL", "SPH", "CON", "ANG", "MOVE", "CORN", "SWP", "ADIS-C"
                        AssignGeometryOPR(curOPR)
                    ' Distance, symmetry and other derived OPRs keep their feature in the
                    ' execution order and take over its input lines.
                    Case "DIST", "DIST-C", "SYM", "PLN", "PITCH3", "PITCH4",
                         "TELRILIN_DIST-PT-PLN", "TELRILIN_DIST_PT_PLN", "ABS", "TELRILIN_REF",
                         "TELRILIN_PROFILE", "TELRILIN_DIST_PT_2PT", "TELRILIN_DIST_PT_3PT", "TELRILIN_POS_SQUARE",
                         "CUT", "PROJ", "SPT", "FRM"
                        AssignDistOrSymOPR(curOPR)
                    ' TELRILIN_ZZ needs no link and is listed only so that it does not reach the
                    ' warning below.
                    Case "TELRILIN_ZZ"
                        ' Nothing to do
                    Case Else
                        Dim msg As String = $"Not yet supported Operation Type: {curOPR.OperationType}{vbNewLine}{vbNewLine}{curOPR.Name}"

                        Trace.WriteLine(msg)
                        ' The warning box blocks this pass once for each OPR of an unlisted type,
                        ' and processing then continues with the next OPR.
                        MessageBox.Show(msg, "ClsCSVFeatures - AssignFeaturesToOPRStatements", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Select
            Next

            Trace.WriteLine($"Time for Assigning features to OPR statements: {stopWatch.Elapsed:mm\:ss\.fff}")
            Return False
        End Function

        ''' <summary>
        ''' Links a TELRILIN contour OPR to its owning feature and to every contour point listed in its
        ''' Pairs.
        ''' </summary>
        Private Sub AssignTelrilinContourOPR(curOPR As CSV_OPR)
            ' This lookup uses the default collection of FindCSVFeatureByName, while the contour
            ' points below are searched in AllCSVFeaturesAndOperations.
            Dim curCsvFeature As ClsCSVFeature = FindCSVFeatureByName(curOPR.Name)

            ' Falls back to the feature holding the TELRILIN_FORM_PT1 role when no feature carries the
            ' OPR's own name.
            If curCsvFeature Is Nothing Then curCsvFeature = curOPR.FindCSVFeature_ByRoleName("TELRILIN_FORM_PT1")
            If curCsvFeature IsNot Nothing Then curOPR.CSVFeature = curCsvFeature

            ' Becomes True as soon as one found contour point is not a set member.
            Dim isSetMemberCSVOperation As Boolean = False

            For i = 0 To curOPR.Pairs.Count - 1
                Dim contourPoint As ClsCSVFeature = FindCSVFeatureByName(curOPR.Pairs(i).FeatureName, AllCSVFeaturesAndOperations)
                If contourPoint IsNot Nothing Then
                    ' Flagged points are later left out of the execution-order list, because the
                    ' OPR measures them.
                    contourPoint.IsMeasuredAsFeatureInsideAContourPoint = True
                    contourPoint.OPR = curOPR
                    curOPR.Pairs(i).CSVFeature = contourPoint
                    If contourPoint.IsSetMember = False Then isSetMemberCSVOperation = True
                End If
            Next

            ' The OPR becomes a set member only when every found contour point is one; with no
            ' Pairs or no matches it becomes one as well. For example, if P1 is a member and P2 is
            ' not, the flag is True and IsSetMember is left as it was, since this line never sets
            ' it to False.
            If isSetMemberCSVOperation = False Then curOPR.IsSetMember = True
        End Sub

        Private Sub AssignGeometryOPR(curOPR As CSV_OPR)
            Dim curCsvFeature As ClsCSVFeature = FindCSVFeatureByName(curOPR.Name)
            ' Without a feature of the same name the OPR stays unlinked and its referenced
            ' features are not marked.
            If curCsvFeature Is Nothing Then Exit Sub

            ' The named feature is hidden from the execution order, and the OPR takes its place
            ' there.
            curCsvFeature.IsMeasuredAsFeatureInsideAContourPoint = True
            curOPR.CONSTorDISTFeature = curCsvFeature
            curOPR.CSVFeature = curCsvFeature
            ' Starts from the named feature's membership and is only raised to True below, never
            ' lowered, so one referenced set member is enough.
            curOPR.IsSetMember = curCsvFeature.IsSetMember
            For Each curFeature In curOPR.Features
                Dim curContourFeature As ClsCSVFeature = FindCSVFeatureByName(curFeature)

                If curContourFeature IsNot Nothing Then
                    ' Unsupported OPRs still pass on set membership but do not hide the features
                    ' they reference.
                    If curOPR.IsUnsupported = False Then
                        curContourFeature.IsMeasuredAsFeatureInsideAContourPoint = True
                    End If
                    If curContourFeature.IsSetMember Then
                        curOPR.IsSetMember = True
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Unlike AssignGeometryOPR, the named feature is not flagged here, so both it and the OPR
        ''' remain in the execution order.
        ''' </summary>
        Private Sub AssignDistOrSymOPR(curOPR As CSV_OPR)
            Dim curCsvFeature As ClsCSVFeature = FindCSVFeatureByName(curOPR.Name)
            If curCsvFeature IsNot Nothing Then
                curOPR.CONSTorDISTFeature = curCsvFeature
                curOPR.CSVFeature = curCsvFeature
                ' Afterwards the feature holds exactly two input lines, the OPR's first and its
                ' own second; any earlier lines are discarded.
                curCsvFeature.CSVInputLines.Clear()
                curCsvFeature.CSVInputLines.Add(curOPR.CSVInputLine)
                curCsvFeature.CSVInputLines.Add(curCsvFeature.CSVInputLine)
                ' Any OPR of these types with a matching feature counts as a set member, whatever
                ' the feature's own flag says.
                curOPR.IsSetMember = True
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets. Consecutive set
        ''' members that share a set ID are collected in curSet, while each non-member closes the
        ''' open set and is added on its own; id holds the ID of the set being filled. Example: for
        ''' A(S1), B(S1), C(no set), curSet collects A and B, then on C the set is added followed by
        ''' C, and a fresh empty CSV_SET is started. Returns True on cancellation and leaves the
        ''' property unchanged.
        ''' </summary>
        Private Function AssignFeaturesToSets(progress As IProgress(Of ClsStatusBarInfo), statusBarInfo As ClsStatusBarInfo, token As CancellationToken) As Boolean
            Dim stopWatch As Stopwatch = Stopwatch.StartNew()
            Dim newListOfCsvFeatures As New ICSVFeatures
            Dim id As String = String.Empty
            Dim curSet As CSV_SET = Nothing
            Dim curCsvFeature As ClsCSVFeature

            statusBarInfo.PGBMaximum = AllCSVFeaturesAndOperationsInExecutionOrder.Count
            statusBarInfo.Message = "Assigning the features and operations to sets"
            If progress IsNot Nothing Then progress.Report(statusBarInfo)
            For Each curListObjectAndOperation In AllCSVFeaturesAndOperationsInExecutionOrder
                If progress IsNot Nothing Then
                    progress.Report(statusBarInfo)
                End If
                If token.IsCancellationRequested Then
                    Trace.WriteLine($"ClsCSVFeatures - AssignFeaturesToSets() - Cancellation requested")
                    Return True
                End If
                Dim curCsvOPR As CSV_OPR = TryCast(curListObjectAndOperation, CSV_OPR)
                If curCsvOPR IsNot Nothing Then
                    ' Contour point names are appended to Features so that the membership scan
                    ' below can find them.
                    If curCsvOPR.OperationType = "TELRILIN_EDGE" OrElse curCsvOPR.OperationType = "TELRILIN_HOLE" Then
                        For Each telrilinContourPoint In curCsvOPR.FeatureInExecutionOrder
                            curCsvOPR.Features.Add(telrilinContourPoint.CSVFeatureName)
                        Next
                    End If
                    Select Case curCsvOPR.OperationType
                        Case "TELRILIN_EDGE", "DIST", "SYM", "PLN", "PITCH3", "PITCH4",
                             "TELRILIN_DIST_PT_PLN", "ABS", "TELRILIN_REF", "TELRILIN_HOLE", "TELRILIN_PROFILE", "TELRILIN_DIST_PT_2PT", "TELRILIN_DIST_PT_3PT", "TELRILIN_POS_SQUARE",
                             "CUT", "PROJ", "SPT", "FRM", "TELRILIN_ZZ", "DIST-C", "TELRILIN_DIST-PT-PLN",
                             "PT", "BPT", "LN", "CIR", "SLT", "HEX", "ELL", "UDF", "CYL", "SPH", "CON", "ANG", "MOVE", "CORN", "SWP", "ADIS-C"
                            ' Only the first referenced feature that is found decides where the
                            ' OPR goes; alreadyAdded stops the scan after it.
                            Dim alreadyAdded As Boolean = False

                            'The first Feature is the connection point to the OPR
                            For Each feature In curCsvOPR.Features
                                If alreadyAdded Then Exit For
                                Dim curCsvOPROrFeature As ClsCSVFeature = FindCSVFeatureByName(feature, AllCSVFeaturesAndOperationsInExecutionOrder)
                                If curCsvOPROrFeature IsNot Nothing Then
                                    If curCsvOPROrFeature.IsSetMember Then
                                        curCsvOPR.IsSetMember = True
                                        ' Only the very first entry of the list opens the first
                                        ' set directly from its own parent set.
                                        If AllCSVFeaturesAndOperationsInExecutionOrder.IndexOf(curListObjectAndOperation) = 0 Then
                                            curSet = curCsvOPROrFeature.ParentCSV_SET
                                            curSet.OperationsOrFeatures.Add(curCsvOPR)
                                            curCsvOPR.ParentCSV_SET = curSet
                                            id = curCsvOPROrFeature.ParentCSV_SET.ID
                                            alreadyAdded = True
                                        Else
                                            ' The ID comparison is ordinal. The OPR joins the open
                                            ' set only when its referenced feature belongs to the
                                            ' same set as the previous member.
                                            If String.Equals(curCsvOPROrFeature.ParentCSV_SET.ID, id, StringComparison.Ordinal) Then
                                                curSet.OperationsOrFeatures.Add(curCsvOPR)
                                                curCsvOPR.ParentCSV_SET = curSet
                                                alreadyAdded = True
                                            Else
                                                ' The OPR carries the new parent set into
                                                ' Sub_SaveSetAndCreateNewSetIfNotYetPresent, and
                                                ' afterwards it is pointed at whatever curSet then
                                                ' refers to.
                                                curCsvOPR.ParentCSV_SET = curCsvOPROrFeature.ParentCSV_SET
                                                Sub_SaveSetAndCreateNewSetIfNotYetPresent(curCsvOPR, id, curSet, newListOfCsvFeatures)
                                                curCsvOPR.ParentCSV_SET = curSet
                                                alreadyAdded = True
                                            End If
                                        End If
                                    Else
                                        ' A referenced feature outside any set closes the open
                                        ' set, if that set has content, and the OPR is then added
                                        ' on its own.
                                        If curSet IsNot Nothing AndAlso curSet.OperationsOrFeatures.Count > 0 Then
                                            newListOfCsvFeatures.Add(curSet)
                                            curSet = New CSV_SET
                                        End If
                                        newListOfCsvFeatures.Add(curCsvOPR)
                                        alreadyAdded = True
                                    End If
                                Else
                                    ' When a referenced name is not found, these types may still
                                    ' take the set of their own linked feature; the OPR is not
                                    ' placed yet, and the scan moves on to the next name.
                                    Select Case curCsvOPR.OperationType
                                        Case "DIST", "SYM", "PLN", "PITCH3", "PITCH4",
                                             "TELRILIN_DIST_PT_PLN", "ABS", "TELRILIN_REF", "TELRILIN_PROFILE", "TELRILIN_DIST_PT_2PT", "TELRILIN_DIST_PT_3PT",
                                             "SPT", "FRM"
                                            If curCsvOPR.IsSetMember Then
                                                If curCsvOPR.CSVFeature?.ParentCSV_SET IsNot Nothing Then
                                                    curCsvOPR.ParentCSV_SET = curCsvOPR.CSVFeature.ParentCSV_SET
                                                End If
                                            End If
                                    End Select
                                End If
                            Next
                            ' If no referenced name led to a placement, the OPR is added as a
                            ' standalone entry, even when it received a ParentCSV_SET above.
                            If Not alreadyAdded Then
                                If curSet IsNot Nothing AndAlso curSet.OperationsOrFeatures.Count > 0 Then
                                    newListOfCsvFeatures.Add(curSet)
                                    curSet = New CSV_SET
                                End If
                                newListOfCsvFeatures.Add(curCsvOPR)
                            End If
                        ' Types missing here show the warning for every OPR of that type.
                        Case Else
                            Dim msg As String = $"Not yet supported Operation Type: {curCsvOPR.OperationType}{vbNewLine}{vbNewLine}{curCsvOPR.Name}"
                            Trace.WriteLine(msg)
                            MessageBox.Show(msg, "ClsCSVFeatures - AssignFeaturesToSets", MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Select
                End If

                ' Entries that are not a ClsCSVFeature end their iteration here; features follow
                ' the same open, continue and close rules as the OPRs above.
                curCsvFeature = TryCast(curListObjectAndOperation, ClsCSVFeature)
                If curCsvFeature Is Nothing Then Continue For
                If curCsvFeature.IsSetMember Then
                    If AllCSVFeaturesAndOperationsInExecutionOrder.IndexOf(curListObjectAndOperation) = 0 Then
                        curSet = curCsvFeature.ParentCSV_SET
                        curSet.OperationsOrFeatures.Add(curCsvFeature)
                        id = curCsvFeature.ParentCSV_SET.ID
                    Else
                        If String.Equals(curCsvFeature.ParentCSV_SET.ID, id, StringComparison.Ordinal) Then
                            curSet.OperationsOrFeatures.Add(curCsvFeature)
                        Else
                            Sub_SaveSetAndCreateNewSetIfNotYetPresent(curCsvFeature, id, curSet, newListOfCsvFeatures)
                        End If
                    End If
                Else
                    If curSet IsNot Nothing AndAlso curSet.OperationsOrFeatures.Count > 0 Then
                        newListOfCsvFeatures.Add(curSet)
                        curSet = New CSV_SET
                    End If
                    newListOfCsvFeatures.Add(curCsvFeature)
                End If
            Next

            ' The last open set is added only if no set with the same ID is already in the new
            ' list; sets closed inside the loop are added without this check.
            If curSet IsNot Nothing AndAlso curSet.OperationsOrFeatures.Count > 0 Then
                If FindSetByID(curSet.ID, newListOfCsvFeatures) Is Nothing Then newListOfCsvFeatures.Add(curSet)
            End If

            ' Replaces the previous grouped list as a whole.
            Me.AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets = newListOfCsvFeatures
            Trace.WriteLine($"Time for Assigning the features and operations to sets: {stopWatch.Elapsed:mm\:ss\.fff}")
            Return False
        End Function

        ''' <summary>
        ''' For each entry with an Orient text, a single match of PatternVW_RefPlane names the
        ''' reference plane, which is looked up among AllPlaneFeatures and stored as
        ''' SectionCutPlane. An OPR contributes through its linked CSVFeature, so this depends on
        ''' the OPR linking pass.
        ''' </summary>
        Private Sub AssignSectionCutPlanes()
            For Each curObjOrFeature As ICSVFeature In AllCSVFeaturesAndOperationsInExecutionOrder
                Dim curCsvFeature As ClsCSVFeature
                If TypeOf curObjOrFeature Is ClsCSVFeature Then
                    curCsvFeature = CType(curObjOrFeature, ClsCSVFeature)
                ElseIf TypeOf curObjOrFeature Is CSV_OPR Then
                    curCsvFeature = CType(curObjOrFeature, CSV_OPR).CSVFeature
                Else
                    Continue For
                End If

                If curCsvFeature IsNot Nothing Then
                    If String.IsNullOrWhiteSpace(curCsvFeature.Orient) = False Then
                        Dim re As New Regex(RegexPattern.PatternVW_RefPlane)
                        Dim matches As MatchCollection = re.Matches(curCsvFeature.Orient)
                        ' No match, several matches, or a name not found among the planes all
                        ' leave SectionCutPlane as it was.
                        If matches.Count = 1 Then
                            Dim refPlane As ClsCSVFeature = FindCSVFeatureByName(matches(0).Value, AllPlaneFeatures)
                            If refPlane IsNot Nothing Then
                                curCsvFeature.SectionCutPlane = refPlane
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Appends to AllCSVFeaturesAndOperationsInExecutionOrder in the order of
        ''' AllCSVFeaturesAndOperations without clearing it first, so any entries already there stay
        ''' ahead of the new ones. Returns True on cancellation.
        ''' </summary>
        Private Function BuildExecutionOrderList(token As CancellationToken, progress As IProgress(Of ClsStatusBarInfo), statusBarInfo As ClsStatusBarInfo) As Boolean
            Dim stopWatch As Stopwatch = Stopwatch.StartNew()

            statusBarInfo.PGBMaximum = AllCSVFeaturesAndOperations.Count
            statusBarInfo.Message = "Sorting the features and operations in execution order"
            For Each curObj As ICSVFeature In AllCSVFeaturesAndOperations
                ' The message set above is replaced by each item's ID, so the status shows the
                ' current ID rather than the pass name.
                statusBarInfo.Message = curObj.ID
                If progress IsNot Nothing Then
                    progress.Report(statusBarInfo)
                End If
                If token.IsCancellationRequested Then
                    Trace.WriteLine($"ClsCSVFeatures - BuildExecutionOrderList() - Cancellation requested")
                    Return True
                End If
                If TypeOf curObj Is CSV_OPR Then
                    Dim curOpr As CSV_OPR = CType(curObj, CSV_OPR)

                    ' OPRs are always added; only their linked feature, when present, gets its
                    ' Parent set.
                    If curOpr.CSVFeature IsNot Nothing Then
                        curOpr.CSVFeature.Parent = Me
                    End If
                    Me.AllCSVFeaturesAndOperationsInExecutionOrder.Add(curOpr)
                ElseIf TypeOf curObj Is ClsCSVFeature Then
                    Dim curCsvFeature As ClsCSVFeature = CType(curObj, ClsCSVFeature)
                    curCsvFeature.Parent = Me
                    ' Features that an OPR measures or stands in for were flagged by the linking
                    ' pass and are represented by that OPR instead.
                    If curCsvFeature.IsMeasuredAsFeatureInsideAContourPoint = False Then
                        Me.AllCSVFeaturesAndOperationsInExecutionOrder.Add(curCsvFeature)
                    End If
                End If
            Next

            Trace.WriteLine($"Time for Sorting the features and operations in execution order: {stopWatch.Elapsed:mm\:ss\.fff}")
            Return False
        End Function

    End Class

End Namespace
