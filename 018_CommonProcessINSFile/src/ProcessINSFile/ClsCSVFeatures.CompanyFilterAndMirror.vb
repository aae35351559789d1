Option Explicit On
Option Strict On
Option Infer On
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDWrapper.Ppmodel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.Helper
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.WpfCustomControlLib
Imports IppDMSServiceLibrary.BerechneteWerteLibrary.ModellDaten

Namespace ProcessINSFile
    Partial Public Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        'All features from a CSV file in order as listed there
        Public allCSVFeatureCommands As ICSVFeatures

        'List with all OPR commands
        Public allOPRCommands As List(Of CSV_OPR)

        'List with all not supported commands
        <NonSerialized>
        Public allNotYetSupportedFeaturesAndOperations As List(Of ICSVFeature)

        Public CSVFileHeader As oCSVFileHeader

        ''' <summary>
        ''' Features selected for mirroring. After cloning it holds the copies that are mirrored
        ''' and added to this collection.
        ''' </summary>
        Private i_ListOfMirroredCSVFeatures As List(Of ClsCSVFeature)

        ''' <summary>
        ''' Clones of odd-layer reference planes that are mirrored into AllPlaneFeatures.
        ''' </summary>
        Private i_ListOfMirroredRefPlanes As List(Of ClsCSVFeature)



#Region "Beobachten auf Nicht unterstützten Elemente(Features, Operationen)"
        ''' <summary>
        ''' Sammelt alle nicht unterstützten Features und Operationen in allNotYetSupportedFeaturesAndOperations.
        ''' </summary>
        ''' <returns>True, wenn abgebrochen wurde.</returns>
        Private Function CollectUnsupportedElements(token As System.Threading.CancellationToken, progress As System.IProgress(Of ClsStatusBarInfo), ByVal statusBarInfo As ClsStatusBarInfo) As Boolean

            statusBarInfo.PGBMaximum = Me.AllCSVFeaturesAndOperationsInExecutionOrder.Count()
            statusBarInfo.Message = Me.Localize.Activity.Activity_UnterstützteElementeSuchen
            progress?.Report(statusBarInfo)

            For Each CSVFeature In Me.AllCSVFeaturesAndOperationsInExecutionOrder

                progress?.Report(statusBarInfo)

                ' On cancellation the list keeps the elements found so far and the caller gets
                ' True.
                If token.IsCancellationRequested Then
                    Trace.WriteLine("ClsCSVFeatures - CollectUnsupportedElements() - Cancellation requested")
                    Return True
                End If

                If TypeOf CSVFeature Is CSV_OPR Then
                    'HINWEIS: Hier werden auch alle nicht unterstützten Operationen gespeichert.
                    Dim tempCSVOpr = DirectCast(CSVFeature, CSV_OPR)

                    If Not tempCSVOpr.IsFeatureSupported Then
                        ' There is no duplicate check, so running the scan again on the same
                        ' list adds the same elements a second time.
                        Me.allNotYetSupportedFeaturesAndOperations.Add(tempCSVOpr)
                    End If

                ElseIf TypeOf CSVFeature Is ClsCSVFeature Then
                    Dim tempCSVFeature = DirectCast(CSVFeature, ClsCSVFeature)
                    ' Features without a parent are attached to this collection as a side
                    ' effect of the scan.
                    If tempCSVFeature.Parent Is Nothing Then tempCSVFeature.Parent = Me

                    If Not tempCSVFeature.IsFeatureSupported Then
                        Me.allNotYetSupportedFeaturesAndOperations.Add(tempCSVFeature)
                    End If

                End If
            Next

            Return False
        End Function
#End Region

#Region "Filter Features by Company"

        ''' <summary>
        ''' Only Lanromex and SollaviaFromIND change the list; every other company keeps it as
        ''' read.
        ''' </summary>
        Private Sub FilterByCompany()

            'Welche Firma:
            Select Case Me.CSVSettings.Firma
                Case ENUM_COMPANIES.Lanromex

                    ' Flush clones are built only for Lanromex files that are not marked as old
                    ' assembly.
                    If Not Me.CSVFileHeader.LanromexIsOldAssembly Then
                        ArrangeLanromexFlushAndMarginFeatures()
                    End If

                Case ENUM_COMPANIES.SollaviaFromIND

                    Me.AllCSVFeaturesAndOperations = FilterTheMeasuredFeatures(Me.AllCSVFeaturesAndOperations)

            End Select

        End Sub

        Private Sub ArrangeLanromexFlushAndMarginFeatures()
            Dim alphabetArray As String() = New String() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O",
                                                      "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}


            Dim CSVFeaturesAndOperationsWithMirrorRep As New ICSVFeatures

            For Each CSVFeature In Me.AllCSVFeaturesAndOperations

                Dim CSVMarginFeature As ClsCSVFeature = TryCast(CSVFeature, ClsCSVFeature)

                If CSVMarginFeature IsNot Nothing AndAlso
                   CSVMarginFeature.LanromexIDAttributes IsNot Nothing AndAlso
                   String.Equals(CSVMarginFeature.LanromexIDAttributes.MeasuringTask, "M", StringComparison.Ordinal) Then

                    Dim CSVFlushFeatureClone As ClsCSVFeature = TryBuildLanromexFlushFeatureClone(CSVMarginFeature, alphabetArray)
                    If CSVFlushFeatureClone IsNot Nothing Then
                        ' The clone is inserted directly before its margin feature. Every
                        ' item, margin feature included, is kept in the new list.
                        CSVFeaturesAndOperationsWithMirrorRep.Add(CSVFlushFeatureClone)
                    End If

                End If

                CSVFeaturesAndOperationsWithMirrorRep.Add(CSVFeature)

            Next

            ' The old list object is emptied before the property is pointed at the new one, so
            ' any other holder of the old list sees it empty.
            Me.AllCSVFeaturesAndOperations.Clear()
            Me.AllCSVFeaturesAndOperations = CSVFeaturesAndOperationsWithMirrorRep

        End Sub

        ''' <summary>
        ''' Builds a renamed clone of the flush feature that belongs to a margin feature and
        ''' cross-links the two through LANROMEX_RMEAS parameter pairs. Returns Nothing when the
        ''' name is too short, when the fifth character is neither an uppercase letter nor a
        ''' digit, or when no flush feature matches.
        ''' </summary>
        Private Function TryBuildLanromexFlushFeatureClone(CSVMarginFeature As ClsCSVFeature, alphabetArray As String()) As ClsCSVFeature

            Dim featureName As String = CSVMarginFeature.CSVFeatureName
            ' Twelve characters are needed because the XYZ code and number are read from
            ' positions 7 to 11.
            If featureName.Length < 12 Then Return Nothing

            Dim letterSequence As String = featureName.Substring(4, 1)
            ' The match is case-sensitive, so a lowercase letter counts as neither sequence
            ' type and the function returns Nothing.
            Dim isColumnSequence As Boolean = Regex.IsMatch(letterSequence, pattern:="[A-Z]")
            Dim isRowSequence As Boolean = Regex.IsMatch(letterSequence, pattern:="\d")

            Dim flushFeatureRegexPattern As String = featureName.Substring(0, 4)
            Dim flushFeatureRegexPatternWONewLetterSeq As String = flushFeatureRegexPattern
            Dim indexOfLetterSequence As Integer = -1

            If isColumnSequence Then
                For index As Integer = 0 To alphabetArray.Length - 1
                    If String.Equals(alphabetArray(index), letterSequence, StringComparison.Ordinal) Then
                        indexOfLetterSequence = index
                        Exit For
                    End If
                Next
            End If

            ' The flush feature sits one step back in the sequence, except at the start, where
            ' "A" maps to "B" and row 0 maps to row 1. Example: the margin name "P001C12X1234"
            ' gives the pattern "P001BF[XYZ]X1234", and with "7" in place of "C" it gives
            ' "P0016F[XYZ]X1234".
            If isColumnSequence Then

                If String.Equals(letterSequence, "A", StringComparison.Ordinal) Then
                    flushFeatureRegexPattern &= "BF"
                Else
                    If indexOfLetterSequence > 0 Then
                        flushFeatureRegexPattern &= alphabetArray(indexOfLetterSequence - 1) & "F"
                    End If
                End If

            ElseIf isRowSequence Then
                Dim row As Integer = 0
                If Integer.TryParse(letterSequence, row) Then
                    flushFeatureRegexPattern &= If(row = 0, "1F", $"{row - 1}F")
                Else
                    ' "\d" also matches non-ASCII Unicode digits, which Integer.TryParse
                    ' rejects; those fall back to row 1.
                    Trace.WriteLine($"Warning: Unable to parse letter sequence '{letterSequence}' for feature '{featureName}' - using default")
                    flushFeatureRegexPattern &= "1F"
                End If
            Else
                Return Nothing
            End If

            'Finally, Add in the XYZ code to the end
            Dim XYZCodingAndNumber As String = featureName.Substring(7, 5)
            flushFeatureRegexPattern &= $"[XYZ]{XYZCodingAndNumber}"
            ' This fallback pattern accepts any letter before "F". It is used only for column
            ' sequences, and then the match closest to the margin feature is taken.
            flushFeatureRegexPatternWONewLetterSeq &= $"[A-Z][F][XYZ]{XYZCodingAndNumber}"

            ' and search for the corresponding feature, set the MST for this feature and create the clone that will be returned. 
            Dim CSVFlushFeature As ClsCSVFeature = FindCSVFeatureByRegex(flushFeatureRegexPattern)

            If isColumnSequence AndAlso CSVFlushFeature Is Nothing Then
                CSVFlushFeature = FindClosestCSVFeatureByRegex(flushFeatureRegexPatternWONewLetterSeq, CSVMarginFeature)
            End If

            If CSVFlushFeature Is Nothing Then Return Nothing

            ' Both features need an MST before the LANROMEX_RMEAS pairs are added below.
            If CSVFlushFeature.MST Is Nothing Then CSVFlushFeature.MST = New oCSV_MST()
            If CSVMarginFeature.MST Is Nothing Then CSVMarginFeature.MST = New oCSV_MST()

            ' The clone is taken before the pair is added to the flush feature's MST. Its MST,
            ' TG and TOL are cleared afterwards, so the clone carries none of them.
            Dim CSVFlushFeatureClone As ClsCSVFeature = DirectCast(CSVFlushFeature.Clone(), ClsCSVFeature)
            CSVFlushFeatureClone.CSVFeatureName &= "_01"
            CSVFlushFeatureClone.LanromexIDAttributes = New ClsLanromexIDAttributes() With {.MeasuringTask = CSVFlushFeature.LanromexIDAttributes.MeasuringTask}

            ' The existing flush feature points to the margin feature, while the margin
            ' feature points to the "_01" clone and not to the original flush feature.
            CSVFlushFeature.MST.ParamPairs.Add(New oParamPair("LANROMEX_RMEAS", featureName))
            CSVMarginFeature.MST.ParamPairs.Add(New oParamPair("LANROMEX_RMEAS", CSVFlushFeatureClone.CSVFeatureName))

            CSVFlushFeatureClone.MST = Nothing
            CSVFlushFeatureClone.TG = Nothing
            CSVFlushFeatureClone.TOL = Nothing
            CSVFlushFeatureClone.OutputFlags = New TG_OutputFlags()
            CSVFlushFeatureClone.CSVInputLines.Add(CSVFlushFeatureClone.CSVInputLine)

            Return CSVFlushFeatureClone


        End Function
#End Region

#Region "Mirror all Features"

        ''' <summary>
        ''' Mirror all csv features filed with new ID
        ''' </summary>
        ''' <returns>True, if the operation was cancelled</returns>
        Private Function MirrorAllCSVFeatures(progress As IProgress(Of ClsStatusBarInfo), ByVal statusBarInfo As ClsStatusBarInfo, token As System.Threading.CancellationToken) As Boolean
            'ALL CSV COMMANDS AND FEATURES and OPERATION from Csv File to the client day to day construction - Original and Mirrored Features in ALL CSV Features
            Dim allMirroredAndOrigCSVFeat As New ICSVFeatures

            ' When mirroring on import is off, only the OPR transfer at the end runs.
            If Me.CSVSettings.IsMirrorDuringImport Then

                statusBarInfo.Message = Me.Localize.Activity.Activity_MirrorAllCSVFeatures
                statusBarInfo.IsIndeterminate = True
                statusBarInfo.HasAllDefined = True
                statusBarInfo.ProgressMessage = Me.Localize.Activity.Activity_MirrorAllCSVFeatures
                progress?.Report(statusBarInfo)

                'Clear all CSVFeature commands
                Me.allCSVFeatureCommands.Clear()

                Dim clonedCSVFeaturesAndOps As ICSVFeatures

                'read only swived features into csv feature list from CSV File
                For Each CSVFeature As ClsCSVFeature In Me
                    ' allCSVFeatureCommands is rebuilt from this collection, so it holds only
                    ' ClsCSVFeature entries in collection order. The mirrored features are
                    ' appended to it later.
                    Me.allCSVFeatureCommands.Add(CSVFeature)
                Next

                ' ----------------------------------------------------------------
                ' HERE PLANE FEATURES ARE BEEN MIRGORED 
                ' ----------------------------------------------------------------
                Me.i_ListOfMirroredRefPlanes = New List(Of ClsCSVFeature)()

                ' Planes are cloned before mirroring, so the original planes stay in
                ' AllPlaneFeatures unchanged and the mirrored ones are added next to them.
                For Each CSVPlaneFeature As ClsCSVFeature In Me.AllPlaneFeatures
                    ' Only Mirror Features that are in single layers (From ARC-Files); not an original bemaßungen
                    If CSVPlaneFeature.IsOddLayerDefined Then Me.i_ListOfMirroredRefPlanes.Add(DirectCast(CSVPlaneFeature.Clone(), ClsCSVFeature))
                Next

                Dim csvMirroredRefPlaneFeature As ClsCSVFeature

                For Each CSVPlaneFeature As ClsCSVFeature In Me.i_ListOfMirroredRefPlanes
                    csvMirroredRefPlaneFeature = CSVPlaneFeature.Mirror(Me.i_ListOfMirroredRefPlanes, Nothing)

                    ' A mirrored plane name that is already in the dictionary raises an
                    ' exception that this method does not catch. Planes mirrored earlier in
                    ' this loop stay added.
                    If Me.PlaneFeatureDictionary.ContainsKey(csvMirroredRefPlaneFeature.CSVFeatureName) Then
                        Throw New Exception("Item already present in Dictionary - " & csvMirroredRefPlaneFeature.CSVFeatureName)
                    Else
                        Me.AllPlaneFeatures.Add(csvMirroredRefPlaneFeature)
                        Me.PlaneFeatureDictionary.Add(csvMirroredRefPlaneFeature.CSVFeatureName, csvMirroredRefPlaneFeature)
                    End If
                Next
                ' ---------------------------------------------------------------- 

                ' Now search all csv features that must be mirrored and collect them in a spezial list (only for mirror)
                Me.i_ListOfMirroredCSVFeatures = New List(Of ClsCSVFeature)

                ' A feature inside a contour point is mirrored only if it has an OPR. The mark
                ' on the OPR's feature is checked before the feature's own mark, and such a
                ' feature without an OPR is never mirrored. All other features follow their
                ' own mark. Features without LayerValviviaExtensions are skipped.
                For Each CSVFeature As ClsCSVFeature In Me
                    If CSVFeature.LayerValviviaExtensions IsNot Nothing Then
                        If CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                            If CSVFeature.OPR IsNot Nothing Then
                                If CSVFeature.OPR.CSVFeature IsNot Nothing AndAlso CSVFeature.OPR.CSVFeature.LayerValviviaExtensions.IsMarkedToMirror Then
                                    Me.i_ListOfMirroredCSVFeatures.Add(CSVFeature)
                                    CSVFeature.IsMarkedForMirror = True
                                ElseIf CSVFeature.LayerValviviaExtensions.IsMarkedToMirror Then
                                    Me.i_ListOfMirroredCSVFeatures.Add(CSVFeature)
                                    CSVFeature.IsMarkedForMirror = True
                                End If
                            End If
                        Else
                            If CSVFeature.LayerValviviaExtensions.IsMarkedToMirror Then
                                Me.i_ListOfMirroredCSVFeatures.Add(CSVFeature)
                                CSVFeature.IsMarkedForMirror = True
                            End If
                        End If
                    End If
                Next

                ' only OPR with mirror mark -> for mirror 
                Dim listOfMirroredOPRGBM = New List(Of CSV_OPR)

                For Each CSVOpr In Me.allOPRCommands
                    If CSVOpr.Layer IsNot Nothing AndAlso CSVOpr.CSVFeature.LayerValviviaExtensions IsNot Nothing AndAlso CSVOpr.CSVFeature.LayerValviviaExtensions.IsMarkedToMirror Then
                        ' all opr having layer and feature with layer and having mirror mark
                        listOfMirroredOPRGBM.Add(CSVOpr)
                    End If
                Next

                statusBarInfo.Message = $"{Me.Localize.Activity.Activity_MirrorAllCSVFeatures} (1)"
                statusBarInfo.IsIndeterminate = False
                statusBarInfo.PGBMaximum = Me.AllCSVFeaturesAndOperationsInExecutionOrder.Count
                statusBarInfo.HasAllDefined = True
                progress?.Report(statusBarInfo)

                Trace.WriteLine("")
                Trace.WriteLine("-----------------------------------------------------------------")
                Trace.WriteLine(" MIRROR ")
                Trace.WriteLine("-----------------------------------------------------------------")
                Trace.WriteLine("")

                ' The snapshot is taken before any feature is mirrored. Tolerance and text
                ' mirroring and the combined list work on it, so the live execution-order
                ' entries are not changed by those steps.
                Dim stopwatch1 = Stopwatch.StartNew()
                ' Deep copies of two lists
                clonedCSVFeaturesAndOps = CType(ADObjectCloner.Clone(Me.AllCSVFeaturesAndOperationsInExecutionOrder),
                                                Global.Common.ProcessINSFile.ProcessINSFile.ICSVFeatures)
                ' Mirroring below works on these copies, so the features in this collection
                ' keep their own names and data.
                Me.i_ListOfMirroredCSVFeatures = CType(ADObjectCloner.Clone(Me.i_ListOfMirroredCSVFeatures),
                                                       List(Of ClsCSVFeature))

                ' deep copy of opr lists (only lists for mirror)
                listOfMirroredOPRGBM = CType(ADObjectCloner.Clone(listOfMirroredOPRGBM),
                                             List(Of CSV_OPR))

                statusBarInfo.Message = $"{Me.Localize.Activity.Activity_MirrorAllCSVFeatures} - {Me.Localize.Activity.Ready}"
                progress?.Report(statusBarInfo)

                For Each CSVFeature As ClsCSVFeature In Me.i_ListOfMirroredCSVFeatures
                    ' Mirror CSV feature
                    CSVFeature = CSVFeature.Mirror(Me.i_ListOfMirroredCSVFeatures, Nothing)
                    ' need to set the parent befor add to features in contourpoint will set the contour as seat
                    CSVFeature.Parent = Me
                    Me.Add(CSVFeature)

                    Me.allCSVFeatureCommands.Add(CSVFeature)
                Next


                ' Mirror List OPR and Set OPR / SETSOK
                Dim listWithMirroredOPRs = New List(Of CSV_OPR)

                For Each opr In listOfMirroredOPRGBM
                    listWithMirroredOPRs.Add(opr.Mirror(Me.i_ListOfMirroredCSVFeatures, Me.allOPRCommands, Me))
                Next

                listOfMirroredOPRGBM = listWithMirroredOPRs


                stopwatch1 = Stopwatch.StartNew()
                ' Mirror text and measure field
                MirrorTolerancesAndTextFields(clonedCSVFeaturesAndOps)

                ' On cancellation this returns before the execution-order list is replaced.
                ' The mirrored planes and features have already been added to this collection
                ' and to allCSVFeatureCommands by then.
                If BuildCombinedMirrorList(progress, statusBarInfo, clonedCSVFeaturesAndOps, allMirroredAndOrigCSVFeat, listOfMirroredOPRGBM, token) Then Return True

                'Set the list of both original and mirrored features as all CSV features
                Me.AllCSVFeaturesAndOperationsInExecutionOrder = allMirroredAndOrigCSVFeat
            End If

            ' transfer opr to setsok 
            For Each csvFeatureOrOPR In Me.AllCSVFeaturesAndOperationsInExecutionOrder

                Dim oprInstance = TryCast(csvFeatureOrOPR, CSV_OPR)

                If oprInstance Is Nothing OrElse oprInstance.IsBerechnungsElement Then Continue For

                For Each feature In oprInstance.FeatureInExecutionOrder
                    If feature.IsMeasuredAsFeatureInsideAContourPoint Then
                        feature.OPR = oprInstance
                    End If
                Next

            Next

            statusBarInfo.Message = "Mirror all CSV Features - Transfer OPR completed"
            progress?.Report(statusBarInfo)

            Return False

        End Function

        ''' <summary>
        ''' Works on the pre-mirror snapshot. Any exception ends the whole pass after a message
        ''' box and is not passed on, so items after the failing one stay unmirrored while the
        ''' import continues.
        ''' </summary>
        Private Sub MirrorTolerancesAndTextFields(mirrFeaturesAndOps As Object)
            Try
                For Each currCSVItem As ICSVFeature In DirectCast(mirrFeaturesAndOps, IEnumerable)
                    If TypeOf currCSVItem Is CSV_OPR Then
                        Dim currCSV_OPR As CSV_OPR = DirectCast(currCSVItem, CSV_OPR)
                        If currCSV_OPR.CONSTorDISTFeature IsNot Nothing Then MirrorFeatureTgAndTxt(currCSV_OPR.CONSTorDISTFeature)
                        If currCSV_OPR.CSVFeature IsNot Nothing Then MirrorFeatureTgAndTxt(currCSV_OPR.CSVFeature)

                        For Each currCSVFeature As ClsCSVFeature In currCSV_OPR.FeatureInExecutionOrder
                            If currCSVFeature Is Nothing Then Continue For
                            MirrorFeatureTgAndTxt(currCSVFeature)
                        Next
                    ElseIf TypeOf currCSVItem Is ClsCSVFeature Then
                        Dim currCSVFeature As ClsCSVFeature = DirectCast(currCSVItem, ClsCSVFeature)
                        MirrorFeatureTgAndTxt(currCSVFeature)
                        Dim mirroredFeatureName As String = Get_MirroredFeatureID(currCSVFeature.CSVFeatureName)
                        If currCSVFeature.MST IsNot Nothing Then currCSVFeature.MST.Mirror(currCSVFeature, mirroredFeatureName)
                        If Not String.IsNullOrWhiteSpace(currCSVFeature.Orient) AndAlso
                    New Regex(RegexPattern.PatternVW_RefPlane).Count(currCSVFeature.Orient) = 1 Then
                            currCSVFeature.Orient = Get_MirroredFeatureID(currCSVFeature.Orient)
                        End If
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Toleranz- und Textfelder umkehren", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub MirrorFeatureTgAndTxt(csvFeature As ClsCSVFeature)
            ' The same feature may be reached more than once through an OPR's
            ' CONSTorDISTFeature, CSVFeature and FeatureInExecutionOrder, so TG is mirrored
            ' only on the first visit.
            If csvFeature.TG IsNot Nothing AndAlso ' Mirror tg only once
                   Not csvFeature.TG.IsMirroredAlready Then csvFeature.TG.Mirror()
            Dim mirroredFeatureName As String = Get_MirroredFeatureID(csvFeature.CSVFeatureName)
            If csvFeature.TXT IsNot Nothing Then
                csvFeature.TXT.Mirror(csvFeature.CSVFeatureName, mirroredFeatureName)
            Else
                ' A feature without TXT gets one with a single "MP" line naming its mirrored
                ' ID.
                csvFeature.TXT = New CSV_TXT()
                csvFeature.TXT.Items.Add($"MP {mirroredFeatureName}")
            End If
        End Sub

        ' THIS FUNCTION BUILDS A LIST WITH THE ORIGINAL AND MIRRORED FEATURES AND OPR
        Private Function BuildCombinedMirrorList(progress As IProgress(Of ClsStatusBarInfo),
                                                 statusBarInfo As ClsStatusBarInfo,
                                                        mirrFeaturesAndOps As ICSVFeatures,
                                                        listWithMirrored As ICSVFeatures,
                                                        mirroredOPRs As List(Of CSV_OPR), token As System.Threading.CancellationToken) As Boolean

            Dim stopWatch = New Stopwatch
            stopWatch.Start()

            statusBarInfo.PGBMaximum = Me.AllCSVFeaturesAndOperationsInExecutionOrder.Count
            statusBarInfo.HasAllDefined = True
            statusBarInfo.Message = Me.Localize.Activity.Activity_CreateListWithMirroredFeatures
            statusBarInfo.IsIndeterminate = False
            progress?.Report(statusBarInfo)

            For counter = 0 To Me.AllCSVFeaturesAndOperationsInExecutionOrder.Count - 1

                Try
                    'Originale und Spigielgelte Elemente in Liste eintragen
                    listWithMirrored.Add(Me.AllCSVFeaturesAndOperationsInExecutionOrder(counter))

                    progress?.Report(statusBarInfo)

                    If token.IsCancellationRequested Then
                        Trace.WriteLine("ClsCSVFeatures - BuildCombinedMirrorList() - Cancellation requested")
                        Return True
                    End If

                    ' mirrFeaturesAndOps is the snapshot taken before mirroring, so its entry
                    ' at counter is the copy of the live entry at the same index. Appends made
                    ' further down only go past the end, so the earlier indices stay aligned.
                    If TypeOf mirrFeaturesAndOps(counter) Is CSV_OPR Then
                        Dim CSVOpr As CSV_OPR = TryCast(mirrFeaturesAndOps(counter), CSV_OPR)
                        ' Re-links the OPR's feature by name to the instance in this
                        ' collection, which by now also holds the mirrored features.
                        CSVOpr.CSVFeature = Me.FindCSVFeatureByName(CSVOpr.Name)

                        ' Linked Feature bereits richtig mit OPR verknüpft
                        ' Finde das jeweilige andere Feature welches vorher/nacher eingelesen wurde
                        If CSVOpr.FeatureInExecutionOrder.Count = 1 AndAlso
                                CSVOpr.Features.Count = 2 Then
                            ' Lookup order for the missing second feature: first the live
                            ' execution-order list, then the pre-mirror snapshot. As a last
                            ' resort the first linked feature is mirrored, and the result is
                            ' accepted only if its mirrored name equals the second linked
                            ' name.
                            Dim otherCSVFeatureOrOPR = FindCSVFeatureOrOPRByName(CSVOpr.Features(1), Me.AllCSVFeaturesAndOperationsInExecutionOrder) 'Schon gespiegelt, weil in Execution Order Liste
                            If otherCSVFeatureOrOPR Is Nothing Then
                                Dim otherCSVFeatureOrOPROriginal = FindCSVFeatureOrOPRByName(CSVOpr.Features(1), mirrFeaturesAndOps)
                                If otherCSVFeatureOrOPROriginal IsNot Nothing Then
                                    Dim otherOPRInstance As CSV_OPR = TryCast(otherCSVFeatureOrOPROriginal, CSV_OPR)
                                    If otherOPRInstance IsNot Nothing Then CSVOpr.FeatureInExecutionOrder.Add(otherOPRInstance.CSVFeature)

                                    Dim otherCSVFeatureInstance As ClsCSVFeature = TryCast(otherCSVFeatureOrOPROriginal, ClsCSVFeature)
                                    If otherCSVFeatureInstance IsNot Nothing Then CSVOpr.FeatureInExecutionOrder.Add(otherCSVFeatureInstance)

                                Else
                                    otherCSVFeatureOrOPROriginal = FindCSVFeatureOrOPRByName(CSVOpr.Features(0), Me.AllCSVFeaturesAndOperationsInExecutionOrder) 'Schon gespiegelt, weil in Execution Order Liste
                                    If otherCSVFeatureOrOPROriginal IsNot Nothing Then
                                        Dim otherOPRInstance As CSV_OPR = TryCast(otherCSVFeatureOrOPROriginal, CSV_OPR)
                                        If otherOPRInstance IsNot Nothing Then
                                            Dim mirroredOPR = Mirror_OPR(otherOPRInstance)
                                            If mirroredOPR.Name = CSVOpr.Features(1) Then
                                                CSVOpr.FeatureInExecutionOrder.Add(mirroredOPR.CSVFeature)
                                            End If
                                        End If

                                        Dim otherCSVFeatureInstance As ClsCSVFeature = TryCast(otherCSVFeatureOrOPROriginal, ClsCSVFeature)
                                        If otherCSVFeatureInstance IsNot Nothing Then
                                            Dim mirroredCSVFeature = Mirror_CSVFeature(otherCSVFeatureInstance)
                                            If mirroredCSVFeature.CSVFeatureName = CSVOpr.Features(1) Then
                                                CSVOpr.FeatureInExecutionOrder.Add(mirroredCSVFeature)
                                            End If
                                        End If

                                    End If
                                End If
                            Else
                                Dim otherOPRInstance As CSV_OPR = TryCast(otherCSVFeatureOrOPR, CSV_OPR)
                                If otherOPRInstance IsNot Nothing Then CSVOpr.FeatureInExecutionOrder.Add(otherOPRInstance.CSVFeature)

                                Dim otherCSVFeatureInstance As ClsCSVFeature = TryCast(otherCSVFeatureOrOPR, ClsCSVFeature)
                                If otherCSVFeatureInstance IsNot Nothing Then CSVOpr.FeatureInExecutionOrder.Add(otherCSVFeatureInstance)
                            End If

                            ' Replaces the original OPR added at the top of this iteration
                            ' with the re-linked snapshot copy. This happens whenever the OPR
                            ' lists two features but has only one in execution order, whether
                            ' or not the second one was found.
                            listWithMirrored(listWithMirrored.Count - 1) = CSVOpr
                        End If

                        'Fall: OPR ist nicht zu spiegeln, das FEATURE schon:
                        'Falls ein gleich benannter Feature existiert, soll das FEATURE gelöscht (MirroredMarker setzen) werden. 

                        Dim TempFeature = CSVOpr.CSVFeature
                        If TempFeature IsNot Nothing Then
                            If TempFeature.LayerValviviaExtensions IsNot Nothing Then
                                If TempFeature.LayerValviviaExtensions.IsMarkedToMirror Then
                                    Dim CSVOPR_MirroredId As CSV_OPR = CSV_OPR.FindByID(ClsCSVFeature.Get_MirroredFeatureID(CSVOpr.Name), mirroredOPRs)
                                    ' An OPR left out of the mirror list (no linked feature then) has no mirrored
                                    ' copy to add; its feature stands alone in the list and is mirrored in its turn.
                                    If CSVOPR_MirroredId Is Nothing Then Continue For

                                    'gibt es CSVFeature (Name OPR = Name Feature) 

                                    ' Fälle
                                    If Me.FindOPRFeatureByName(CSVOPR_MirroredId.Name) Is Nothing Then
                                        'a) es gibt keine OPR 
                                        'b) es gibt keine Werte 

                                        If CSVOpr.CONSTorDISTFeature IsNot Nothing Then
                                            'b)
                                            Dim CSVOPR_MirroredIdOrig = CSV_OPR.FindByID(ClsCSVFeature.Get_MirroredFeatureID(CSVOpr.Name), mirroredOPRs)
                                            listWithMirrored.Add(CSVOPR_MirroredIdOrig)
                                        Else
                                            'a)
                                            'Add as OPR, not as feature
                                            listWithMirrored.Add(CSVOPR_MirroredId)
                                        End If

                                    Else
                                        ' es gibt ein feature mit dem namen gleich OPR Feature - dann markiere das Originale OPR als Löschen.
                                        Dim CSVOPROriginal As CSV_OPR = TryCast(listWithMirrored(listWithMirrored.Count - 1), CSV_OPR)
                                        If CSVOPROriginal IsNot Nothing Then CSVOPROriginal.IsMarkedForMirrorButExistsAlreadyInCSVList = True

                                    End If


                                End If
                            End If
                        End If
                    Else
                        'Fall: OPR ist nicht zu spiegeln, das FEATURE ist zu spiegeln
                        'Falls ein gleich benannter Feature existiert, soll das FEATURE gelöscht (MirroredMarker setzen) werden. 
                        If TypeOf mirrFeaturesAndOps(counter) Is ClsCSVFeature Then
                            Dim CSVFeature As ClsCSVFeature = DirectCast(mirrFeaturesAndOps(counter), ClsCSVFeature)

                            If CSVFeature.LayerValviviaExtensions IsNot Nothing AndAlso
                                    CSVFeature.LayerValviviaExtensions.IsMarkedToMirror Then
                                'Existiert schon ein gleich benanntes gespiegeltes Feature?
                                Dim mirroredName = Get_MirroredFeatureID(CSVFeature.CSVFeatureName)
                                Dim mirrorCSVFeature As ClsCSVFeature = Me.FindCSVFeatureByName(mirroredName)
                                ' An existing mirrored feature, added to this collection
                                ' earlier in the mirror run, is reused. A new mirror is made
                                ' only when neither this collection nor the snapshot holds the
                                ' mirrored name. When only the snapshot holds it, nothing
                                ' extra is appended for this item.
                                If mirrorCSVFeature IsNot Nothing Then
                                    listWithMirrored.Add(mirrorCSVFeature)
                                Else
                                    mirrorCSVFeature = FindCSVFeatureByName(mirroredName, mirrFeaturesAndOps)
                                    If mirrorCSVFeature Is Nothing Then
                                        '-> Ja: Lösche das FEATURE, ansonsten soll es gespiegelt werden.                  
                                        mirrorCSVFeature = FindCSVFeatureByName(CSVFeature.CSVFeatureName, mirrFeaturesAndOps)
                                        Dim mirroredCSVFeature = Mirror_CSVFeature(mirrorCSVFeature)
                                        ' Appending to the snapshot lets a later item with the
                                        ' same mirrored name find it instead of mirroring
                                        ' again. It goes past the end, so index alignment with
                                        ' the live list is kept.
                                        mirrFeaturesAndOps.Add(mirroredCSVFeature)
                                        listWithMirrored.Add(mirroredCSVFeature)
                                    End If
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' An error affects only this item. The original appended at the top stays
                    ' in the list, a message box shows the text and the item ID, and the loop
                    ' moves on to the next index.
                    Dim errorMessage As String = String.Format("{0}{1}{2}{3}",
                                                                       ex.Message, vbCrLf, vbCrLf,
                                                                       Me.AllCSVFeaturesAndOperationsInExecutionOrder(counter).ID)
#If TRACE Then
                    Trace.WriteLine(String.Format("Error in BuildCombinedMirrorList: {0}", errorMessage))
#End If
                    MessageBox.Show(errorMessage, "BuildCombinedMirrorList()", MessageBoxButton.OK, MessageBoxImage.Warning)

                End Try

            Next

            ' Elapsed time is shown as minutes, seconds and milliseconds.
            Trace.WriteLine($"Time for Create New List with Original and Mirrored Features: {stopWatch.Elapsed:mm\:ss\.fff}")

            Return False
        End Function

#End Region
    End Class
End Namespace
