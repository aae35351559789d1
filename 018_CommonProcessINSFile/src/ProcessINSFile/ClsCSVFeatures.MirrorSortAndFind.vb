' Mirrors measurement features and operations and puts features into execution order for this
' collection. It also provides lookup predicates and collects the standard parts that features
' require. Mirroring always works on clones: Mirror_CSVFeature negates the Y coordinate and the J
' vector components and renames the feature through Get_MirroredFeatureID. Mirror_OPR applies
' Mirror_CSVFeature to the operation's own feature, its pairs and its execution list, and the
' IsMirroredAlready flags keep an item from being negated twice. SortOPRFeaturesInExecutionOrder
' fills an operation's FeatureInExecutionOrder, and Add_SYMFeatureToSortedListRecursive walks
' those lists so that an operation's sub-features come before the operation. Errors are shown in a
' message box, and the method then returns whatever it had built up to that point.
Imports Common.ProcessINSFile.ProcessCSVDirectory
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Text.RegularExpressions
Imports Common.BasisKlassen
Imports Common.Helper
Imports System.Reflection
Imports Common.CommonEnumerations

Namespace ProcessINSFile
    Partial Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        ''' <summary>
        ''' Adds the named entry to the target list, first adding the sub-features of any operation
        ''' with that name. The sub-features therefore come before their operation. Entries already
        ''' in the target list are skipped by name, so calling this again for the same name adds
        ''' nothing.
        ''' </summary>
        Private Function Add_SYMFeatureToSortedListRecursive(ByRef locListOfFeaturesAndOPRinPPOrder As ICSVFeatures, ByRef locAllCSVFeaturesAndOperationsInExecutionOrder As ICSVFeatures, CSVFeat As ClsCSVFeature) As Boolean
            Dim bResult As Boolean = False
            Dim oFound As Object
            Dim oFeature As ICSVFeature
            Dim sTypeName As String
            Dim oOPR As CSV_OPR
            Try
                ' The first lookup in the full list only decides whether the name is an operation
                ' whose sub-features must be added first.
                oFound = FindCSVFeatureOrOPRByName(CSVFeat.CSVFeatureName, locAllCSVFeaturesAndOperationsInExecutionOrder)
                If oFound IsNot Nothing Then
                    sTypeName = oFound.GetType().Name
                    ' The check compares the short runtime type name, so only objects whose class
                    ' is exactly named CSV_OPR are expanded.
                    If sTypeName = "CSV_OPR" Then
                        oOPR = CType(oFound, CSV_OPR)
                        For Each subFeature As ClsCSVFeature In oOPR.FeatureInExecutionOrder
                            Add_SYMFeatureToSortedListRecursive(locListOfFeaturesAndOPRinPPOrder, locAllCSVFeaturesAndOperationsInExecutionOrder, subFeature)
                        Next
                    End If
                End If
                ' The second lookup is the duplicate guard: if the name is already in the target
                ' list, nothing more happens for it.
                oFeature = FindCSVFeatureOrOPRByName(CSVFeat.CSVFeatureName, locListOfFeaturesAndOPRinPPOrder)
                If oFeature Is Nothing Then
                    oFeature = FindCSVFeatureOrOPRByName(CSVFeat.CSVFeatureName, locAllCSVFeaturesAndOperationsInExecutionOrder)
                    If oFeature IsNot Nothing Then
                        Dim oCSVFeature As ClsCSVFeature = TryCast(oFeature, ClsCSVFeature)
                        locListOfFeaturesAndOPRinPPOrder.Add(oFeature)
                        ' The entry is added and flagged before the recursive call below, so the
                        ' repeated lookup by the same name finds it in the target list and stops
                        ' there.
                        oFeature.IsWrittenAlready = True
                        If oCSVFeature IsNot Nothing AndAlso oCSVFeature.IsSymmetriepunktFeature Then
                            Add_SYMFeatureToSortedListRecursive(locListOfFeaturesAndOPRinPPOrder, locAllCSVFeaturesAndOperationsInExecutionOrder, CType(oFeature, ClsCSVFeature))
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Add_SYMFeatureToSortedListRecursive", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            ' Callers get False on every path, including after an exception; the result is the
            ' change made to the target list.
            Return bResult
        End Function

        ''' <summary>
        ''' Returns a mirrored clone and never changes the input. A clone already flagged
        ''' IsMirroredAlready comes back unchanged. Only Y-side values are negated, which mirrors
        ''' across the plane Y = 0 and leaves X and Z untouched.
        ''' </summary>
        Private Function Mirror_CSVFeature(FeatureToMirror As ClsCSVFeature) As ClsCSVFeature
            Dim mirroredFeature As ClsCSVFeature = CType(FeatureToMirror.Clone(), ClsCSVFeature)
            Try
                ' The flag is copied from the source by Clone, so a feature that was mirrored once
                ' is not mirrored back when passed in again.
                If mirroredFeature.IsMirroredAlready Then
                    Return mirroredFeature
                End If
                ' The clone takes the mirrored name so that it can sit next to the original
                ' without clashing in lookups by name.
                mirroredFeature.CSVFeatureName = Get_MirroredFeatureID(FeatureToMirror.CSVFeatureName)
                If Not String.IsNullOrEmpty(FeatureToMirror.Y) Then
                    ' Values are read from the original and written to the clone. For example,
                    ' with a dot as decimal separator, a Y of "12.5" becomes -12.5 and is stored
                    ' as "-12.500".
                    Dim dY As Double = -CDbl(FeatureToMirror.Y)
                    mirroredFeature.Y = dY.ToString("F3")
                End If
                If Not String.IsNullOrEmpty(FeatureToMirror.J) Then
                    Dim dJ As Double = -CDbl(FeatureToMirror.J)
                    ' Direction components keep seven decimals, so a J of "0.7071068" becomes
                    ' "-0.7071068".
                    mirroredFeature.J = dJ.ToString("F7")
                End If
                If Not String.IsNullOrEmpty(FeatureToMirror.JUnflipped) Then
                    Dim dJUnflipped As Double = -CDbl(FeatureToMirror.JUnflipped)
                    mirroredFeature.JUnflipped = dJUnflipped.ToString("F7")
                    ' The vector is set from the string just written, so it holds the value
                    ' rounded to seven decimals rather than the exact negation.
                    mirroredFeature.UnflippedSurfaceVector.J = CDbl(mirroredFeature.JUnflipped)
                End If
                ' Empty or missing components are left as they are. A value that is not numeric
                ' makes CDbl throw, and the partly mirrored clone is returned without the flag.
                If Not String.IsNullOrEmpty(FeatureToMirror.J1) Then
                    Dim dJ1 As Double = -CDbl(FeatureToMirror.J1)
                    mirroredFeature.J1 = dJ1.ToString("F7")
                End If
                If Not String.IsNullOrEmpty(FeatureToMirror.J1Unflipped) Then
                    Dim dJ1Unflipped As Double = -CDbl(FeatureToMirror.J1Unflipped)
                    mirroredFeature.J1Unflipped = dJ1Unflipped.ToString("F7")
                End If
                If Not String.IsNullOrEmpty(FeatureToMirror.J2) Then
                    Dim dJ2 As Double = -CDbl(FeatureToMirror.J2)
                    mirroredFeature.J2 = dJ2.ToString("F7")
                End If
                If Not String.IsNullOrEmpty(FeatureToMirror.J2Unflipped) Then
                    Dim dJ2Unflipped As Double = -CDbl(FeatureToMirror.J2Unflipped)
                    mirroredFeature.J2Unflipped = dJ2Unflipped.ToString("F7")
                End If
                ' The flag is set only after every component has been handled, so a failed mirror
                ' can be attempted again.
                mirroredFeature.IsMirroredAlready = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Mirror_CSVFeature", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return mirroredFeature
        End Function

        ''' <summary>
        ''' Builds a mirrored copy of an operation from a clone. The copy gets a mirrored name, its
        ''' own feature, its measure reference, feature names, pairs and execution list are
        ''' mirrored, and each mirrored feature's OPR points back to the new copy rather than the
        ''' original.
        ''' </summary>
        Private Function Mirror_OPR(ByRef OPRToMirror As CSV_OPR) As CSV_OPR
            Dim mirroredOPR As New CSV_OPR()
            Dim lstMirroredFeatures As List(Of String)
            Dim sMeasureRef As String
            Dim oMeasureRefParam As oParamPair
            Dim sNewInputLine As String
            Dim sFeatureName As String
            Try
                ' If Clone throws, the caller receives the empty CSV_OPR created here.
                mirroredOPR = New CSV_OPR()
                mirroredOPR = CType(OPRToMirror.Clone(), CSV_OPR)
                mirroredOPR.Name = Get_MirroredFeatureID(OPRToMirror.Name)
                mirroredOPR.CSVFeature = Mirror_CSVFeature(OPRToMirror.CSVFeature)
                If mirroredOPR.CSVFeature.MST IsNot Nothing Then
                    ' The measure reference names another feature, so it must follow the mirrored
                    ' naming too. The MST flag stops a shared MST from being renamed twice.
                    sMeasureRef = mirroredOPR.CSVFeature.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")
                    If Not String.IsNullOrEmpty(sMeasureRef) AndAlso Not mirroredOPR.CSVFeature.MST.IsMirroredAlready Then
                        oMeasureRefParam = mirroredOPR.CSVFeature.MST.FindParamPairByRolename("TELRILIN_MEASURE_REF")
                        If oMeasureRefParam IsNot Nothing Then
                            oMeasureRefParam.ParamValue = Get_MirroredFeatureID(sMeasureRef)
                            ' Replace changes every occurrence of the old name in the input line,
                            ' including occurrences inside longer text that contain it.
                            sNewInputLine = mirroredOPR.CSVFeature.MST.CSVInputLine.Replace(sMeasureRef, oMeasureRefParam.ParamValue)
                            mirroredOPR.CSVFeature.MST.CSVInputLine = sNewInputLine
                            mirroredOPR.CSVFeature.MST.IsMirroredAlready = True
                        End If
                    End If
                End If
                ' The mirrored feature's back-link is pointed at the new operation, because the
                ' clone would otherwise still point at the source operation.
                mirroredOPR.CSVFeature.OPR = mirroredOPR
                lstMirroredFeatures = New List(Of String)()
                ' Assigning the loop variable only changes the local copy, which is why the
                ' mirrored names are collected in a new list and then swapped in.
                For Each sFeatureName In mirroredOPR.Features
                    sFeatureName = Get_MirroredFeatureID(sFeatureName)
                    lstMirroredFeatures.Add(sFeatureName)
                Next
                mirroredOPR.Features = lstMirroredFeatures
                For Each oPairItem As oPair In mirroredOPR.Pairs
                    ' The pair name is derived from the pair's feature name rather than from its
                    ' own FeatureName, so both end up matching the mirrored feature.
                    oPairItem.FeatureName = Get_MirroredFeatureID(oPairItem.CSVFeature.CSVFeatureName)
                    oPairItem.CSVFeature = Mirror_CSVFeature(oPairItem.CSVFeature)
                    oPairItem.CSVFeature.OPR = mirroredOPR
                Next
                ' An index loop is used because list elements are replaced while the loop runs,
                ' which a For Each over the same list would not allow.
                For i As Integer = 0 To mirroredOPR.FeatureInExecutionOrder.Count - 1
                    Dim curFeature As ClsCSVFeature = mirroredOPR.FeatureInExecutionOrder(i)
                    If Not curFeature.IsMirroredAlready Then
                        Dim newFeature As ClsCSVFeature = Mirror_CSVFeature(curFeature)
                        ' IndexOf finds the first equal element, which is position i unless the
                        ' same feature appears earlier in the list.
                        mirroredOPR.FeatureInExecutionOrder(mirroredOPR.FeatureInExecutionOrder.IndexOf(curFeature)) = newFeature
                        ' If the execution list contains the operation's own feature, the mirrored
                        ' copy becomes the operation's CSVFeature, so both refer to one object.
                        If newFeature.CSVFeatureName = mirroredOPR.Name Then
                            mirroredOPR.CSVFeature = newFeature
                            mirroredOPR.CSVFeature.OPR = mirroredOPR
                        End If
                        ' Without a CONST or DIST feature, the back-link of the operation's
                        ' feature is set again after each replacement.
                        If mirroredOPR.CONSTorDISTFeature Is Nothing Then
                            mirroredOPR.CSVFeature.OPR = mirroredOPR
                        End If
                    End If
                Next
            Catch ex As Exception
                ' The title includes the operation name so that the failing operation can be
                ' identified.
                MessageBox.Show(ex.Message, "Mirror_OPR : " & OPRToMirror.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return mirroredOPR
        End Function

        ''' <summary>
        ''' Appends features to FeatureInExecutionOrder in the order of sExecutionOrder, not in pair
        ''' order. For example, with order {"A","B"} and pairs B then A, the list becomes A, B. Only
        ''' the first pair with each role is used, and roles absent from the order are never added.
        ''' The list is not cleared first.
        ''' </summary>
        Private Sub SortOPRFeaturesInExecutionOrder(ByRef curOPR As CSV_OPR, sExecutionOrder As String())
            Try
                For Each sRoleName As String In sExecutionOrder
                    For Each oPairItem As oPair In curOPR.Pairs
                        If oPairItem.RoleName = sRoleName Then
                            Dim foundFeature As ClsCSVFeature = Nothing
                            ' Corner planes are looked up in AllPlaneFeatures first, and this
                            ' collection is used only if that lookup returns Nothing.
                            If sRoleName = "TELRILIN_CORNER_PLN" Then
                                foundFeature = If(FindCSVFeatureByName(oPairItem.FeatureName, AllPlaneFeatures), Me.FindCSVFeatureByName(oPairItem.FeatureName))
                            Else
                                foundFeature = Me.FindCSVFeatureByName(oPairItem.FeatureName)
                            End If
                            ' An unresolved feature only ends the search for this role, and
                            ' sorting continues with the next role name.
                            If foundFeature Is Nothing Then
                                Exit For
                            End If
                            ' Each resolved feature is linked both ways: the pair points to it,
                            ' and it points to this collection, its role and the operation.
                            foundFeature.Parent = Me
                            foundFeature.RoleName = oPairItem.RoleName
                            Select Case curOPR.OperationType
                                Case "TELRILIN_EDGE"
                                    ' For TELRILIN_EDGE operations every sorted feature is flagged.
                                    foundFeature.IsMeasuredAsFeatureInsideAContourPoint = True
                            End Select
                            oPairItem.CSVFeature = foundFeature
                            curOPR.FeatureInExecutionOrder.Add(foundFeature)
                            foundFeature.OPR = curOPR
                            Exit For
                        End If
                    Next
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, Assembly.GetEntryAssembly()?.GetName().Name & vbCrLf & vbCrLf & "SortOPRFeaturesInExecutionOrder", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Every mandatory role is recorded in Mandatory_TELRILIN_Rolenames, and each one without a
        ''' matching pair also goes into Missing_TELRILIN_Rolenames. Both lists are appended without
        ''' clearing, so repeated calls repeat entries.
        ''' </summary>
        Private Sub Verify_IfOPRForMissingMandatoryFeatures(ByRef curOPR As CSV_OPR, sMandatoryPoints As String())
            Dim bFound As Boolean
            Try
                For Each sRoleName As String In sMandatoryPoints
                    curOPR.Mandatory_TELRILIN_Rolenames.Add(sRoleName)
                    bFound = False
                    ' A role counts as present as soon as a pair has that name, whether or not the
                    ' pair's feature can be resolved.
                    For Each oPairItem As oPair In curOPR.Pairs
                        If oPairItem.RoleName = sRoleName Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If Not bFound Then
                        curOPR.Missing_TELRILIN_Rolenames.Add(sRoleName)
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, Assembly.GetEntryAssembly()?.GetName().Name & vbCrLf & vbCrLf & "Verify_IfOPRForMissingMandatoryFeatures", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' This and the following Find functions have the shape of a predicate for list searches.
        ''' Each compares one item with the instance field i_IDToFind, so that field must be set
        ''' before a search.
        ''' </summary>
        Private Function FindCSVByID(locCSV As ClsCSVFeature) As Boolean
            Dim bFound As Boolean
            If locCSV.CSVFeatureName = i_IDToFind Then
                bFound = True
            Else
                bFound = False
            End If
            Return bFound
        End Function

        Private Function FindCSVByRegex(locCSV As ClsCSVFeature) As Boolean
            ' The pattern is built from i_IDToFind on each call and is not anchored, so "P1" also
            ' matches "P10". A string that is not a valid pattern throws here.
            Dim oRegex As New Regex(i_IDToFind)
            Dim bFound As Boolean
            ' A feature without a name is tested as an empty string, so only patterns that can
            ' match empty text accept it.
            If oRegex.IsMatch(If(locCSV.CSVFeatureName, String.Empty)) Then
                bFound = True
            Else
                bFound = False
            End If
            Return bFound
        End Function

        ''' <summary>
        ''' Compares the MST name rather than the feature name.
        ''' </summary>
        Private Function FindMSTByID(locMST As oCSV_MST) As Boolean
            Dim bFound As Boolean
            If locMST.MSTName = i_IDToFind Then
                bFound = True
            Else
                bFound = False
            End If
            Return bFound
        End Function

        ''' <summary>
        ''' Compares the operation's Name property exactly, with case sensitivity.
        ''' </summary>
        Private Function FindOPRByID(locCSV As CSV_OPR) As Boolean
            Dim bFound As Boolean
            If locCSV.Name = i_IDToFind Then
                bFound = True
            Else
                bFound = False
            End If
            Return bFound
        End Function

        ''' <summary>
        ''' Appends with no duplicate check, so adding the same set twice lists it twice.
        ''' </summary>
        Private Sub Add_LastFeatureSetToAllNonFeatures(ByRef curSET As CSV_SET)
            Try
                allNONFeatures.Add(curSET)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Add_LastFeatureSetToAllNonFeatures", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Lists one entry per TELRILIN_STANDARDPART parameter on features marked for writing. A feature
        ''' with two such parameters yields two entries, and equal IDs across features are not
        ''' merged. The type test compares the runtime full name, so instances of types derived from
        ''' ClsCSVFeature are skipped.
        ''' </summary>
        Private Function Get_BenoetigteNormTeile() As List(Of NormteilBenoetigt)
            Dim lstNormteile As New List(Of NormteilBenoetigt)()
            Dim oEntry As Object
            Dim sTypeName As String
            Dim oCSVFeature As ClsCSVFeature
            Try
                For Each oEntry In AllCSVFeaturesAndOperationsInExecutionOrder
                    sTypeName = oEntry.GetType().FullName
                    If sTypeName = "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature" Then
                        oCSVFeature = CType(oEntry, ClsCSVFeature)
                        If oCSVFeature.IsMarkedForWriteIt AndAlso oCSVFeature.MST IsNot Nothing AndAlso oCSVFeature.MST.ParamPairs IsNot Nothing Then
                            For Each oParam As oParamPair In oCSVFeature.MST.ParamPairs
                                If oParam.ParamName = "TELRILIN_STANDARDPART" Then
                                    ' The parameter value is taken as the part ID without trimming
                                    ' or checking.
                                    Dim oBenoetigt As New NormteilBenoetigt() With {.FuerCSVFeature = oCSVFeature.CSVFeatureName, .ID = oParam.ParamValue}
                                    lstNormteile.Add(oBenoetigt)
                                End If
                            Next
                        End If
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_BenoetigteNormTeile", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return lstNormteile
        End Function

        ''' <summary>
        ''' Collects standard parts only for features that have no known Normteil yet, whether or
        ''' not they are marked for writing. As in Get_BenoetigteNormTeile, the exact full type name
        ''' must match, and each TELRILIN_STANDARDPART parameter produces its own entry.
        ''' </summary>
        Private Function Get_BenoetigteNormTeileNeu() As Normteile
            Dim oNormteile As New Normteile()
            Dim oEntry As Object
            Dim sTypeName As String
            Dim oCSVFeature As ClsCSVFeature
            Dim sMessStrategyName As String
            Try
                For Each oEntry In AllCSVFeaturesAndOperationsInExecutionOrder
                    sTypeName = oEntry.GetType().FullName
                    If sTypeName = "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature" Then
                        oCSVFeature = CType(oEntry, ClsCSVFeature)
                        ' OrElse keeps Typ from being read when Normteil is Nothing.
                        If oCSVFeature.Normteil Is Nothing OrElse oCSVFeature.Normteil.Typ = NORMTEILTYP.UNBEKANNT Then
                            sMessStrategyName = oCSVFeature.GetOriginalMessStrategyName()
                            If oCSVFeature.MST IsNot Nothing AndAlso oCSVFeature.MST.ParamPairs IsNot Nothing Then
                                For Each oParam As oParamPair In oCSVFeature.MST.ParamPairs
                                    If oParam.ParamName = "TELRILIN_STANDARDPART" Then
                                        Dim oNeuesNormteil As New Normteil() With {.FuerCSVFeature = oCSVFeature.CSVFeatureName, .ID = oParam.ParamValue}
                                        oNormteile.Add(oNeuesNormteil)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_BenoetigteNormTeileNeu", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return oNormteile
        End Function

        ''' <summary>
        ''' Applies the same exact name test as FindCSVByID.
        ''' </summary>
        Private Function FindID(locCSV As ClsCSVFeature) As Boolean
            Dim bFound As Boolean
            If locCSV.CSVFeatureName = i_IDToFind Then
                bFound = True
            Else
                bFound = False
            End If
            Return bFound
        End Function

    End Class

End Namespace
