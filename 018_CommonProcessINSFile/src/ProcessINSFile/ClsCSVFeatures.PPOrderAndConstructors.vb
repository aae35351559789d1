' Orders the features and operations of AllCSVFeaturesAndOperationsInExecutionOrder into the order
' in which they are written. Prerequisites come first: an operation's member features go ahead of
' the operation, and a ZZ feature's reference goes ahead of the ZZ feature. A second ordering
' builds its list from the IppDmsFeature attached to each item, using a recursive helper and a
' uuid lookup table. Both orderings read the same execution-order list, and the first one marks
' every placed item through IsWrittenAlready. Because flagged items are skipped for most
' operations, flags left from an earlier run make those items drop out of a later one. The three
' constructors reset all working collections to empty defaults and differ only in how settings and
' localization are supplied.
Option Explicit On
Option Infer Off
Imports System.Collections.ObjectModel
Imports System.Environment
Imports System.Globalization
Imports IDMNS.IDM
Imports CommonEnumerations
Imports System.Windows
Imports IO = System.IO

Imports Common.Localization.CSVKonverter.Resources
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.WpfCustomControlLib.ImportINSControl.ViewModel
Imports Common.WpfCustomControlLib
Imports Common.WpfCustomControlLib.IPPSelectorControl.ViewModel
Imports Common.SerializableCommentClasses
Imports System.Threading
Imports CommunityToolkit.Mvvm.Messaging

Namespace ProcessINSFile
Partial Public Class ClsCSVFeatures
	Inherits Collections.ObjectModel.ObservableCollection(Of ClsCSVFeature)


#Region " private : Get_TheSortedFeaturesInThePPOrderList within Collections.ObjectModel.ObservableCollection(Of ClsCSVFeature) "

	''' <summary>
	''' searches through all features that are defined in the feature list AllCSVFeaturesAndOperationsInExecutionOrder and puts them in the right orsder
	''' blocker code to avoid circular reference
	''' </summary>
	''' <returns></returns>
	''' <remarks>adapted to ObservableCollection 18.04.2023</remarks>
	Private Function Get_TheSortedFeaturesInThePPOrderList(token As CancellationToken, progress As IProgress(Of ClsStatusBarInfo)) As ICSVFeatures
		' rList is only assigned in the Finally block. After an error the caller gets the list as it
		' was before sorting, never Nothing and never a part of it.
		Dim rList As ICSVFeatures = Nothing
		' SortedList fills in write order. Membership is tested in two ways: by reference through
		' IndexOf and by name through FindCSVFeatureOrOPRByName. A different object with the same
		' name counts as present only in the name check.
		Dim SortedList As New ICSVFeatures
		' Used as the caption of the warning sent from the Catch.
		Dim strMethodeName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Get_TheSortedFeaturesInThePPOrderList")
		' Holds the ID of the item in progress so the warning can name the item that failed; it
		' stays empty if the error comes before the first item.
		Dim CurFeatureID As String = String.Empty
		Try
			' The counter is raised before each report, so 40 items report Value 1 through 40 and
			' end equal to PGBMaximum.
			Dim myCurrentFeatureIndex As Integer = 0
			' One ProgressInfo object is changed and reported again for every item, so a receiver
			' that keeps the reference sees the later values.
			Dim ProgressInfo As New ClsStatusBarInfo With {
				.PGBMaximum = AllCSVFeaturesAndOperationsInExecutionOrder.Count,
				.Message = "Sorting all features and operations in the execution order",
				.IsIndeterminate = False,
				.HasAllDefined = True}

			' Order rule kept here: an operation's member features go in before the operation
			' itself, and a TELRILIN_ZZ feature's reference point goes in before the ZZ feature.
			For Each oICSVFeature As ICSVFeature In AllCSVFeaturesAndOperationsInExecutionOrder

				' Checked before any flag of this item changes. The first Catch rethrows the
				' cancellation, so the caller gets the exception and no list; flags already set on
				' earlier items stay set.
				token.ThrowIfCancellationRequested()
				myCurrentFeatureIndex += 1
				ProgressInfo.Value = myCurrentFeatureIndex
				If progress IsNot Nothing Then progress.Report(ProgressInfo)

				CurFeatureID = oICSVFeature.ID

				' For the two IPP operations nothing is skipped here, so flagged or already placed
				' items are processed again. For every other operation, an item placed earlier,
				' for example as the member of an operation, is not handled a second time.
				Select Case Operation
					Case ENUM_OPERATION.IPPDMS_EXPORT, ENUM_OPERATION.PP_DMS_2_IPP_IMPORT
					Case Else
						If oICSVFeature.IsWrittenAlready = True OrElse SortedList.IndexOf(oICSVFeature) <> -1 Then Continue For
				End Select

				' Matches the exact runtime type name, so a subclass of CSV_OPR or ClsCSVFeature
				' matches neither case and is not placed by this loop.
				Select Case oICSVFeature.GetType.Name
					Case "CSV_OPR"
						Dim oCSV_OPR As CSV_OPR = TryCast(oICSVFeature, CSV_OPR)
						' TELRILIN_ operations skip the member-feature pass but are still appended by
						' the step after this block.
						If oCSV_OPR.OperationType.StartsWith("TELRILIN_") = False Then
							' PLN has no member pass. DIST, SYM, FRM and SPT place their members
							' first, and any other type throws.
							Select Case oCSV_OPR.OperationType
								Case "PLN"
								Case "DIST", "SYM", "FRM", "SPT"
									Dim oCSVFeature As ClsCSVFeature

									' Members are visited in the operation's own order, so they
									' land in SortedList in that order ahead of the operation.
									For Each oCSVFeature In oCSV_OPR.FeatureInExecutionOrder
										If oCSVFeature IsNot Nothing Then

											' A plain member is appended only if its name exists
											' in the full execution list and nothing of that name
											' is placed yet. A member whose name is missing from
											' the full list is never placed by this pass.
											If oCSVFeature.IsSymmetriepunktFeature = False AndAlso oCSVFeature.IsMeasuredAsFeatureInsideAContourPoint = False Then
												'Undefiniert SPF-TransRaum1(msp) SPF=Undefiniert
												Dim oTempOperation As ClsCSVFeature = CType(FindCSVFeatureOrOPRByName(oCSVFeature.CSVFeatureName, AllCSVFeaturesAndOperationsInExecutionOrder), ClsCSVFeature)
												If oTempOperation IsNot Nothing AndAlso CType(FindCSVFeatureOrOPRByName(oCSVFeature.CSVFeatureName, SortedList), ClsCSVFeature) Is Nothing Then
													SortedList.Add(oCSVFeature)
													oCSVFeature.IsWrittenAlready = True
												End If
											Else
												' Symmetry-point and contour members are resolved by
												' name in the full list, which can yield an
												' operation instead of the member itself; that found
												' item decides what gets placed.
												Dim oTempOperation As ICSVFeature = FindCSVFeatureOrOPRByName(oCSVFeature.CSVFeatureName, AllCSVFeaturesAndOperationsInExecutionOrder)
												If oTempOperation IsNot Nothing Then
													Dim oAlreadyExistingFeature As ICSVFeature = FindCSVFeatureOrOPRByName(oCSVFeature.CSVFeatureName, SortedList)

													If oAlreadyExistingFeature Is Nothing Then
														' This guard tests the found object by reference,
														' which goes with the name test above and the flag
														' test below.
														If SortedList.IndexOf(oTempOperation) = -1 Then
															If oTempOperation.IsWrittenAlready = False Then
																Select Case oTempOperation.GetType.Name
																	Case "ClsCSVFeature"
																		Dim oCSVFeatureDummy As ClsCSVFeature = CType(oTempOperation, ClsCSVFeature)

																		' For a feature measured inside a contour point, its
																		' owning operation is placed in its stead if the
																		' operation has a CSVFeature and no operation of
																		' that name is placed yet. Without a CSVFeature, the
																		' recursive helper places the feature itself.
																		If oCSVFeatureDummy.IsMeasuredAsFeatureInsideAContourPoint = True Then

																			'Versuch: es doch in der Reihenfolge dazuschreiben
																			If oCSVFeatureDummy.OPR.CSVFeature IsNot Nothing Then
																				'erst das SYM zu ende schreiben
																				Dim oTxtCommand As CSV_OPR = CType(FindCSVFeatureOrOPRByName(oCSVFeatureDummy.OPR.CSVFeature.CSVFeatureName, SortedList), CSV_OPR)

																				If oTxtCommand Is Nothing Then
																					'zur Liste hinzufügen
																					SortedList.Add(oCSVFeatureDummy.OPR)
																					'und abhaken
																					oCSVFeatureDummy.OPR.IsWrittenAlready = True
																				End If
																			Else
																				'ohne OPR das Feature in der Liste dazuschreiben
																				Add_SYMFeatureToSortedListRecursive(SortedList, AllCSVFeaturesAndOperationsInExecutionOrder, oCSVFeatureDummy)
																			End If

																		Else
																			'zur Liste hinzufügen
																			If CType(FindCSVFeatureOrOPRByName(oCSVFeatureDummy.CSVFeatureName, SortedList), ClsCSVFeature) Is Nothing Then
																				SortedList.Add(oCSVFeatureDummy)
																				'und abhaken
																				oCSVFeatureDummy.IsWrittenAlready = True
																			End If
																		End If

																	Case Else


																		' A found item that is not a plain feature is
																		' checked by ID, not by name. For one company
																		' setting, the recursive helper gets the member
																		' feature; otherwise the found item is appended
																		' directly. It is flagged in both cases, even if the
																		' helper placed nothing.
																		If CType(FindCSVFeatureOrOPRByName(oTempOperation.ID, SortedList), CSV_OPR) Is Nothing AndAlso oTempOperation.IsWrittenAlready = False Then
																			'hier evtl. Sonderfall ein Symmetriepunkt, der Temp-parent ist 
																			'SPF-IPPOP_SymPt0=SYM(ANZAHL_MESSPUNKTE/1,WIEDERANFAHREN)
																			'SPF-IPPOP_SymPt0=SYM(IPPOP_Line22,WIEDERANFAHREN)
																			If CSVSettings.Firma = ENUM_COMPANIES.DRAVANIX Then
																				Add_SYMFeatureToSortedListRecursive(SortedList, AllCSVFeaturesAndOperationsInExecutionOrder, oCSVFeature)
																			Else

																				'eine OPR
																				SortedList.Add(oTempOperation)

																			End If

																			'und abhaken
																			oTempOperation.IsWrittenAlready = True
																		End If

																End Select


															End If


														End If

													End If

												End If

											End If

										End If

									Next


								Case Else
									' The throw lands in the Catch below and ends the whole loop.
									' The list is then returned as it was before sorting.
									Throw New Exception("Not yet supported OPR type: " & oCSV_OPR.OperationType)
							End Select

						End If

						'PLN hinzufügen
						Dim iThis As Integer = SortedList.IndexOf(oCSV_OPR)
						' The operation follows its members unless an item with its Name is
						' already placed. This check uses Name, while the check for found items
						' above uses ID.
						Dim oAlreadyExistingOPR As CSV_OPR = CType(FindCSVFeatureOrOPRByName(oCSV_OPR.Name, SortedList), CSV_OPR)
						If oAlreadyExistingOPR Is Nothing Then
							SortedList.Add(oCSV_OPR)
							oCSV_OPR.IsWrittenAlready = True
						End If

					' Features reached directly from the execution list, not through an operation.
					Case "ClsCSVFeature"

						Dim oCSVFeature As ClsCSVFeature = TryCast(oICSVFeature, ClsCSVFeature)

						Dim oTempOperationFeature As ICSVFeature = Nothing
						' The name lookup is skipped for the two IPP operations, so
						' oTempOperationFeature stays Nothing and the feature is appended on every
						' visit.
						Select Case Operation
							Case ENUM_OPERATION.IPPDMS_EXPORT, ENUM_OPERATION.PP_DMS_2_IPP_IMPORT
							Case Else
								oTempOperationFeature = FindCSVFeatureOrOPRByName(oCSVFeature.CSVFeatureName, SortedList)
						End Select

						If oTempOperationFeature Is Nothing Then

							Select Case oCSVFeature.GetOriginalMessStrategyName

								' A TELRILIN_ZZ feature names its reference by the TELRILIN_MEASURE_REF
								' role. If that value is empty or matches nothing, the feature is
								' appended without a reference.
								Case "TELRILIN_ZZ"
									' The reference is looked up in the full list, not in
									' SortedList, so it can be found even if it comes later in
									' execution order.
									Dim uid As String = oCSVFeature.MST.FindParamValueByRolename("TELRILIN_MEASURE_REF")
									If String.IsNullOrEmpty(uid) = False Then
										Dim RefPoint As ICSVFeature = FindCSVFeatureOrOPRByName(uid, AllCSVFeaturesAndOperationsInExecutionOrder)
										If RefPoint Is Nothing = False Then

											' The reference learns about this ZZ feature even if
											' the reference was placed long before.
											RefPoint.IsReferencedByZZ = True
											RefPoint.ReferencedZZCSVFeatures.Add(oCSVFeature)

											' An unflagged reference is placed directly ahead of
											' the ZZ feature. A flagged one is not added again,
											' wherever it stands.
											If RefPoint.IsWrittenAlready = False Then
												SortedList.Add(RefPoint)
												RefPoint.IsWrittenAlready = True
											End If

											' If the name resolves to an operation, the member
											' whose name equals uid is marked too, so both the
											' operation and that member carry the link to this ZZ
											' feature.
											If TypeOf RefPoint Is CSV_OPR Then
												Dim oCSVOPR As CSV_OPR = CType(RefPoint, CSV_OPR)

												For Each oCSVFeat As ClsCSVFeature In oCSVOPR.FeatureInExecutionOrder
													If oCSVFeat IsNot Nothing AndAlso String.Equals(uid, oCSVFeat.CSVFeatureName) Then
														oCSVFeat.IsReferencedByZZ = True
														oCSVFeat.ReferencedZZCSVFeatures.Add(oCSVFeature)
													End If
												Next


											End If
										End If
									End If


								Case Else

							End Select
							' Appended after its reference, if that reference was placed above.
							SortedList.Add(oCSVFeature)
							oCSVFeature.IsWrittenAlready = True
						End If

						oICSVFeature.IsWrittenAlready = True

				End Select

			Next

		Catch ex As OperationCanceledException
			Throw
		Catch ex As Exception
			' Text is the exception message, a blank line, then the failing item's ID.
			Dim strMsg As String = $"{ex.Message}{NewLine}{NewLine}Feature ID = {CurFeatureID}"
			Dim oMessage As New SentMessagboxMessage With {
				.Message = strMsg,
				.Caption = strMethodeName,
				.MessageBoxButton = MessageBoxButton.OK,
				.MessageBoxImage = MessageBoxImage.Warning}
			' The warning goes to whatever recipient is registered for SentMessagboxMessage; no
			' dialog is opened from here. Flags set before the error stay set on the items.
			WeakReferenceMessenger.Default.Send(oMessage)
			' A part of the list would drop every item after the error, so the list before sorting
			' is kept.
			SortedList = AllCSVFeaturesAndOperationsInExecutionOrder

		Finally
			' Also runs on cancellation, but the rethrown exception means no value reaches the
			' caller then.
			rList = SortedList
		End Try

		Return rList

	End Function

#End Region


#Region " private : Function CreateListOfIppDMSFeaturesInPPOrder(ByVal token As CancellationToken, ByVal progress As IProgress(Of ClsStatusBarInfo)) as ICSVFeatures "

	''' <summary>
	''' transfer Ippdms data to Assembly platform ready data that can be exported to PP DMS
	''' </summary>
	''' <returns></returns>
	''' <remarks>created 08.12.2022</remarks>
	Private Function CreateListOfIppDMSFeaturesInPPOrder(ByVal token As CancellationToken, ByVal progress As IProgress(Of ClsStatusBarInfo)) As ICSVFeatures
		' Unlike Get_TheSortedFeaturesInThePPOrderList, this returns Nothing after any error, not
		' the list before sorting.
		CreateListOfIppDMSFeaturesInPPOrder = Nothing

		Dim strMethodeName As String = String.Format("{0} - {1}", ConstClassName, "CreateListOfIppDMSFeaturesInPPOrder")
		Dim CurFeatureID As String = String.Empty
		Try

			' Returned only if both loops finish; every error path ends with the Nothing set
			' above.
			Dim rList As New ICSVFeatures

			Dim myCurrentFeatureIndex As Integer = 0
			Dim ProgressInfo As New ClsStatusBarInfo With {
				.PGBMaximum = AllCSVFeaturesAndOperationsInExecutionOrder.Count,
				.Message = "Sorting all features and operations in the execution order",
				.IsIndeterminate = False,
				.HasAllDefined = True}

			' The first pass maps every item's uuid to its item before ordering starts, so the
			' recursive helper can resolve any item, wherever it stands. An item that is not a
			' ClsCSVFeature, or that has no IppDmsFeature, raises a NullReferenceException; a
			' repeated uuid makes Dictionary.Add throw. Either case ends the method with Nothing.
			Dim ProcessedWithIdDictionary As New System.Collections.Generic.Dictionary(Of String, ClsCSVFeature)
			For Each oICSVFeature As ICSVFeature In AllCSVFeaturesAndOperationsInExecutionOrder
				Dim myIppDmsFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature = TryCast(oICSVFeature, ClsCSVFeature).IppDmsFeature
				ProcessedWithIdDictionary.Add(myIppDmsFeature.SystemID.uuid, TryCast(oICSVFeature, ClsCSVFeature))
			Next

			Dim dictMeas_ID2PCDMISDImension As New System.Collections.Generic.Dictionary(Of String, ClsCSVFeature)

			' In the second pass, this loop only starts each chain; the helper decides the actual
			' order in rList.
			For Each oICSVFeature As ICSVFeature In AllCSVFeaturesAndOperationsInExecutionOrder

				myCurrentFeatureIndex += 1

				CurFeatureID = oICSVFeature.ID

				ProgressInfo.Value = myCurrentFeatureIndex
				If progress IsNot Nothing Then progress.Report(ProgressInfo)


				' The double negative is true when the item is not yet in rList, tested by
				' reference.
				If Not rList.IndexOf(oICSVFeature) <> -1 Then


					Dim oCSVFeature As ClsCSVFeature = TryCast(oICSVFeature, ClsCSVFeature)

					' This throw and the one below land in the Catch, so one bad item makes the
					' whole method return Nothing.
					If oCSVFeature Is Nothing Then
						Throw New Exception("CSVFeature Is Nothing")
					Else
						Dim myIppDmsFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature = oCSVFeature.IppDmsFeature
						If myIppDmsFeature Is Nothing Then
							Throw New Exception("IppDmsFeature Is Nothing")
						Else

							Dim myVisID As String = myIppDmsFeature.IPE.SystemID.uuid

							' The helper gets the plan, the uuid table and rList itself. Anything
							' it puts into rList is skipped by the check above when the loop
							' reaches it.
							CreateFeatureListInExecutionOrderRecursive(oCSVFeature.IppDmsFeature, oCSVFeature, IppDmsPlan, ProcessedWithIdDictionary, rList)

						End If

					End If

				End If

			Next

			Return rList

		Catch ex As Exception
			' Shows a blocking dialog directly, unlike the messenger used by
			' Get_TheSortedFeaturesInThePPOrderList. The function then returns Nothing.
			MessageBox.Show($"{ex.Message}{NewLine}{NewLine}Feature ID = {CurFeatureID}", strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

	End Function

#End Region


	''' <summary>
	''' Created empty for each instance before the constructor body runs; none of the constructors
	''' here fill it.
	''' </summary>
	Public Property IPPDMSFeaturesDictionary As New System.Collections.Generic.Dictionary(Of String, String)


	''' <summary>
	''' Starts with every working collection empty and every state flag reset. CSVSettings is not
	''' assigned and _Localize is not created, so the caller must supply them before any code that
	''' needs them.
	''' </summary>
	Public Sub New()
		allNONFeatures = New ArrayList
		allSymmetriePunkte = New List(Of oCSVSymmetriePunkt)
		MyNotSupportedCommands = New List(Of oNotSupportedCommand)
		allTGCommands = New List(Of CSV_TG)
		allTXTCommands = New List(Of CSV_TXT)
		allTOLCommands = New List(Of CSV_TOL)
		allMSTCommands = New List(Of oCSV_MST)
		allRSYCommands = New List(Of CSV_RSY)
		allRFTCommands = New List(Of CSV_RFT)
		allRPTCommands = New List(Of CSV_RPT)
		allALGCommands = New List(Of CSV_ALG)
		allCSVFeatureCommands = New ICSVFeatures
		allOPRCommands = New List(Of CSV_OPR)
		allSETCommands = New List(Of CSV_SET)
		allNotYetSupportedFeaturesAndOperations = New List(Of ICSVFeature)
		allNotYetSupportedMST = New List(Of oCSV_MST)
		allNotYetSupportedParamValue = New List(Of oParamPair)
		IncompleteMSTCommands = New List(Of oCSV_MST)
		IncompleteOPRCommands = New List(Of CSV_OPR)
		MissingReferenceFeaturesInOPRCommands = New List(Of CSV_OPR)
		Me.MissingReferenceFeatures = New List(Of ClsCSVFeature)
		MissingParametersForStandartPart = New List(Of ClsCSVFeature)
		FeaturesThatExistsAlreadyInPP = New CollectionOfCSVFeatureThatExistsAlreadyInPP
		DimensionCommandsWithUnsupportedERules = New List(Of CSV_OPR)
		XMLHealingList_Groups = New List(Of PCDMIS.PCDMISGroup)
		IDsOfCSVFeaturesInCurrentPP = New List(Of String)
		allCSVFeaturesThatDidNotImport = New List(Of ClsCSVFeature)
		CSVFileHeader = New oCSVFileHeader
		i_BenoetigteNormteile = New List(Of NormteilBenoetigt)
		BenoetigteNormteile = New Normteile
		VorhandeneNormteile = New Normteile
		ZugewieseneNormteile = New Normteile
		' Cleared so that any IPD reading that checks this flag runs once more for the new
		' instance.
		bIPDFileWasReadAlready = False
		MissingFeaturesInCSVFilesList = New List(Of String)
		DuplicateFeaturesInCSVFilesList = New List(Of String)
		FordsOldAssemblyIDs = New String() {"H1BB", "J1BB", "L1BB", "JX7B", "JX61"}
		' Starts True, meaning no error has been recorded yet for reading.
		IsCSVEinlesenOhneFehler = True
		AllCSVFeaturesAndOperations = New ICSVFeatures
		AllMeasuredFeatures = New ICSVFeatures
		AllCSVFeaturesAndOperationsInExecutionOrder = New ICSVFeatures
		AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets = New ICSVFeatures
		ImportLinesFromCSVFileList = New List(Of String)
		AllPlaneFeatures = New List(Of ClsCSVFeature)
		PlaneFeatureDictionary = New Dictionary(Of String, ClsCSVFeature)
		_IppDmsPlan = Nothing
		_StreamWriter_DistancesToSectionCutPlanes = Nothing
		_CSVHeaderLinesList = New ArrayList
		_HasCSVSet = False
		_IsTxtFileImport = False
		_StatusFeatures = New StatusFeatures
		_StatusCSVImport = New StatusFeatures
		' A fresh default settings object; the other constructors then assign CSVSettings from
		' their argument.
		_Settings = New oCSVSettings
		_TypeOfCSVFile = Nothing
	End Sub


	''' <summary>
	''' Repeats the same reset as the parameterless constructor, outside the Try. A failure while
	''' applying settings therefore still leaves a constructed object with empty collections.
	''' </summary>
	Public Sub New(_curCSVSettings As oCSVSettings)
		allNONFeatures = New ArrayList
		allSymmetriePunkte = New List(Of oCSVSymmetriePunkt)
		MyNotSupportedCommands = New List(Of oNotSupportedCommand)
		allTGCommands = New List(Of CSV_TG)
		allTXTCommands = New List(Of CSV_TXT)
		allTOLCommands = New List(Of CSV_TOL)
		allMSTCommands = New List(Of oCSV_MST)
		allRSYCommands = New List(Of CSV_RSY)
		allRFTCommands = New List(Of CSV_RFT)
		allRPTCommands = New List(Of CSV_RPT)
		allALGCommands = New List(Of CSV_ALG)
		allCSVFeatureCommands = New ICSVFeatures
		allOPRCommands = New List(Of CSV_OPR)
		allSETCommands = New List(Of CSV_SET)
		allNotYetSupportedFeaturesAndOperations = New List(Of ICSVFeature)
		allNotYetSupportedMST = New List(Of oCSV_MST)
		allNotYetSupportedParamValue = New List(Of oParamPair)
		IncompleteMSTCommands = New List(Of oCSV_MST)
		IncompleteOPRCommands = New List(Of CSV_OPR)
		MissingReferenceFeaturesInOPRCommands = New List(Of CSV_OPR)
		Me.MissingReferenceFeatures = New List(Of ClsCSVFeature)
		MissingParametersForStandartPart = New List(Of ClsCSVFeature)
		FeaturesThatExistsAlreadyInPP = New CollectionOfCSVFeatureThatExistsAlreadyInPP
		DimensionCommandsWithUnsupportedERules = New List(Of CSV_OPR)
		XMLHealingList_Groups = New List(Of PCDMIS.PCDMISGroup)
		IDsOfCSVFeaturesInCurrentPP = New List(Of String)
		allCSVFeaturesThatDidNotImport = New List(Of ClsCSVFeature)
		CSVFileHeader = New oCSVFileHeader
		i_BenoetigteNormteile = New List(Of NormteilBenoetigt)
		BenoetigteNormteile = New Normteile
		VorhandeneNormteile = New Normteile
		ZugewieseneNormteile = New Normteile
		bIPDFileWasReadAlready = False
		MissingFeaturesInCSVFilesList = New List(Of String)
		DuplicateFeaturesInCSVFilesList = New List(Of String)
		FordsOldAssemblyIDs = New String() {"H1BB", "J1BB", "L1BB", "JX7B", "JX61"}
		IsCSVEinlesenOhneFehler = True
		AllCSVFeaturesAndOperations = New ICSVFeatures
		AllMeasuredFeatures = New ICSVFeatures
		AllCSVFeaturesAndOperationsInExecutionOrder = New ICSVFeatures
		AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets = New ICSVFeatures
		ImportLinesFromCSVFileList = New List(Of String)
		AllPlaneFeatures = New List(Of ClsCSVFeature)
		PlaneFeatureDictionary = New Dictionary(Of String, ClsCSVFeature)
		_IppDmsPlan = Nothing
		_StreamWriter_DistancesToSectionCutPlanes = Nothing
		_CSVHeaderLinesList = New ArrayList
		_HasCSVSet = False
		_IsTxtFileImport = False
		_StatusFeatures = New StatusFeatures
		_StatusCSVImport = New StatusFeatures
		_Settings = New oCSVSettings
		_TypeOfCSVFile = Nothing

		Dim strMethodeName As String = String.Format(CultureInfo.CurrentCulture, "{0} - Sub New(1)", ConstClassName)
		Try
			' The caller's settings are assigned after _Settings was set to a fresh default above.
			CSVSettings = _curCSVSettings
			' The culture is set through the resource class name rather than this instance, before
			' the LocalizeCSV object is created. Other code that reads those resources sees the
			' same culture.
			ResourceCSVConverter.Culture = CSVSettings.SelectedCulture
			_Localize = New LocalizeCSV
		Catch ex As Exception
			' The constructor ends normally after the dialog. The object exists with its defaults,
			' and _Localize may still be unset if the error came earlier.
			MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub


	''' <summary>
	''' Takes the localizer from the caller and leaves the resource culture as it was, unlike the
	''' constructor above.
	''' </summary>
	Public Sub New(_curCSVSettings As oCSVSettings, _curLocalize As LocalizeCSV)
		allNONFeatures = New ArrayList
		allSymmetriePunkte = New List(Of oCSVSymmetriePunkt)
		MyNotSupportedCommands = New List(Of oNotSupportedCommand)
		allTGCommands = New List(Of CSV_TG)
		allTXTCommands = New List(Of CSV_TXT)
		allTOLCommands = New List(Of CSV_TOL)
		allMSTCommands = New List(Of oCSV_MST)
		allRSYCommands = New List(Of CSV_RSY)
		allRFTCommands = New List(Of CSV_RFT)
		allRPTCommands = New List(Of CSV_RPT)
		allALGCommands = New List(Of CSV_ALG)
		allCSVFeatureCommands = New ICSVFeatures
		allOPRCommands = New List(Of CSV_OPR)
		allSETCommands = New List(Of CSV_SET)
		allNotYetSupportedFeaturesAndOperations = New List(Of ICSVFeature)
		allNotYetSupportedMST = New List(Of oCSV_MST)
		allNotYetSupportedParamValue = New List(Of oParamPair)
		IncompleteMSTCommands = New List(Of oCSV_MST)
		IncompleteOPRCommands = New List(Of CSV_OPR)
		MissingReferenceFeaturesInOPRCommands = New List(Of CSV_OPR)
		Me.MissingReferenceFeatures = New List(Of ClsCSVFeature)
		MissingParametersForStandartPart = New List(Of ClsCSVFeature)
		FeaturesThatExistsAlreadyInPP = New CollectionOfCSVFeatureThatExistsAlreadyInPP
		DimensionCommandsWithUnsupportedERules = New List(Of CSV_OPR)
		XMLHealingList_Groups = New List(Of PCDMIS.PCDMISGroup)
		IDsOfCSVFeaturesInCurrentPP = New List(Of String)
		allCSVFeaturesThatDidNotImport = New List(Of ClsCSVFeature)
		CSVFileHeader = New oCSVFileHeader
		i_BenoetigteNormteile = New List(Of NormteilBenoetigt)
		BenoetigteNormteile = New Normteile
		VorhandeneNormteile = New Normteile
		ZugewieseneNormteile = New Normteile
		bIPDFileWasReadAlready = False
		MissingFeaturesInCSVFilesList = New List(Of String)
		DuplicateFeaturesInCSVFilesList = New List(Of String)
		FordsOldAssemblyIDs = New String() {"H1BB", "J1BB", "L1BB", "JX7B", "JX61"}
		IsCSVEinlesenOhneFehler = True
		AllCSVFeaturesAndOperations = New ICSVFeatures
		AllMeasuredFeatures = New ICSVFeatures
		AllCSVFeaturesAndOperationsInExecutionOrder = New ICSVFeatures
		AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets = New ICSVFeatures
		ImportLinesFromCSVFileList = New List(Of String)
		AllPlaneFeatures = New List(Of ClsCSVFeature)
		PlaneFeatureDictionary = New Dictionary(Of String, ClsCSVFeature)
		_IppDmsPlan = Nothing
		_StreamWriter_DistancesToSectionCutPlanes = Nothing
		_CSVHeaderLinesList = New ArrayList
		_HasCSVSet = False
		_IsTxtFileImport = False
		_StatusFeatures = New StatusFeatures
		_StatusCSVImport = New StatusFeatures
		_Settings = New oCSVSettings
		_TypeOfCSVFile = Nothing

		Dim strMethodeName As String = String.Format(CultureInfo.CurrentCulture, "{0} - Sub New(2)", ConstClassName)
		Try
			CSVSettings = _curCSVSettings
			' Stores the caller's LocalizeCSV as given instead of creating a new one.
			_Localize = _curLocalize
		Catch ex As Exception
			' As in the other constructor, the dialog replaces the exception and the object keeps
			' its default collections.
			MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub


End Class
End Namespace
