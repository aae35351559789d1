Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessIPDFile

Namespace ProcessINSFile
	<Serializable>
	Public Class ICSVFeatures
		Inherits ObjectModel.ObservableCollection(Of ICSVFeature)

		''' <summary>
		''' BackgroundWorker is not serializable, so it is kept out of the serialized collection.
		''' </summary>
		<NonSerialized>
		Protected _AsyncWorker As BackgroundWorker

		Public Sub New()
			MyBase.New
		End Sub

		Public Sub New(ByVal List As List(Of ICSVFeature))
			MyBase.New(List)
		End Sub

		''' <summary>
		''' The items are copied into the collection, so later changes to the passed list are not
		''' seen here.
		''' </summary>
		Public Sub New(ByVal List As List(Of ClsCSVFeature))
			MyBase.New(List)
		End Sub

		Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ICSVFeature)
			MyBase.InsertItem(index, item)
		End Sub

		Protected Overrides Sub RemoveItem(ByVal index As Integer)
			MyBase.RemoveItem(index)
		End Sub

		Public Property AsyncWorker As BackgroundWorker
			Get
				Return Me._AsyncWorker
			End Get
			Set(ByVal value As BackgroundWorker)
				Me._AsyncWorker = value
			End Set
		End Property
	End Class

	Public Class GiveMe
		Private Const ConstClassName As String = "GiveMe"

		''' <summary>
		''' Aktuelle MatchCollection aus  dir Commentarzeilen übermitteln
		''' </summary>
		''' <param name="CSVFeature"></param>
		''' <param name="curRegex"> regEx geparste Werte zu erhafen</param>
		''' <returns></returns>
		Public Shared Function MatchesFromCommentLines(ByVal CSVFeature As ClsCSVFeature, ByVal curRegex As Regex) As String
			Dim mth As String = $"{ConstClassName} - {NameOf(MatchesFromCommentLines)}"

			Dim strMatches As String = String.Empty

			Try
				' A feature without comment lines yields an empty string and no message.
				If CSVFeature.TXT Is Nothing Then
					Exit Try
				End If

				Dim curMatchCollection As MatchCollection
				Dim myList = New List(Of String)()

				' alle Comments durchsuchen
				For Each strComment In CSVFeature.TXT.Items
					' Suche aktuelle Expression in der aktuellen Comment-Zeile
					curMatchCollection = curRegex.Matches(strComment)
					For Each curMatch As Match In curMatchCollection
						myList.Add(curMatch.Value)
					Next

				Next

				Dim arrStr As String()
				arrStr = myList.ToArray
				' Matches from all lines are joined in order, for example "A1" and "B2" give "A1,
				' B2". No matches give an empty string.
				strMatches = String.Join(", ", arrStr)

			Catch ex As Exception
				MessageBox.Show(ex.Message, mth, MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
			Return strMatches
		End Function

		''' <summary>
		''' PP-Featurename aus Commentzeile 5, falls handhabbar
		''' </summary>
		''' <param name="csvFeature"></param>
		''' <param name="pcdCommands">PCDLRN-Min-Kmds, wenn es sich um ein Learnfile handelt</param>
		''' <returns></returns>
		Public Shared Function TheFeatureNameFromPartProgram(ByVal csvFeature As ClsCSVFeature, ByVal pcdCommands As PCDLRN.Commands) As String
			Dim mth As String = $"{ConstClassName} - {NameOf(TheFeatureNameFromPartProgram)}"

			Dim myResult As String = String.Empty

			Try
				If csvFeature.TXT Is Nothing Then
					Exit Try
				End If

				' The plain name is returned only if the part program has a command with that ID.
				If pcdCommands.Item(csvFeature.CSVFeatureName) IsNot Nothing Then myResult = csvFeature.CSVFeatureName

				If csvFeature.IsMeasuredAsFeatureInsideAContourPoint = True Then
					Dim csvopr As CSV_OPR = csvFeature.OPR
					Dim cmdOperation As PCDLRN.Command = pcdCommands.Item(csvopr.Name)
					If cmdOperation IsNot Nothing Then
						Dim wCmdOperation = New ClsCommandWrapper(cmdOperation)
						If wCmdOperation.IsESF Then
							' For a contour point measured inside an ESF operation, the result
							' takes the form "OP1.ITEM[F7]", which ESFInfo.New parses back into
							' its parts.
							myResult = csvopr.Name & ".ITEM[" & csvFeature.CSVFeatureName & "]"
							Return myResult
						End If
					End If
				End If

			Catch ex As Exception
				MessageBox.Show(ex.Message, mth, MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try

			Return myResult
		End Function

		Public Shared Function TheDefaultIDForAnObtype(ByVal _cmds As PCDLRN.Commands, ByVal _obtype As PCDLRN.OBTYPE) As String
			Dim mth As String = $"{ConstClassName} - {NameOf(TheFeatureNameFromPartProgram)}"

			Dim myResult As String = String.Empty

			Try
				' lege temporär ein Feature an, lies aus, und lösche wieder
				Dim newCmd As PCDLRN.Command = _cmds.Add(_obtype, True)
				Dim fname As String = newCmd.ID
				newCmd.Remove()

				' DefaultID ist der ID-Name ohne Digits
				Dim pattern As String = "\d"
				' All digits are removed, not only trailing ones: "PNT12" gives "PNT" and "A1B2"
				' gives "AB".
				myResult = Regex.Replace(fname, pattern, "")

			Catch ex As Exception
				MessageBox.Show(ex.Message, mth, MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try

			Return myResult
		End Function

		''' <summary>
		''' Sucht nach ICSVFeatures, die in der Liste ICSVFeatureList repräsentiert werden.<br/>
		''' Hierzu sollte der FeatureName aus 3 Buchstaben und 2 BIs als Minimum bestehen.<br/><br/>
		''' Als Operation werden die vorhergehenden 10 Features verstanden, für eine ENde-Operation<br/>
		''' die Features jeweils von BV bis BV_end.<br/>
		''' Nach Operationen di direkt aufeinander folgen wird NICHT gesucht.
		''' </summary>
		''' <param name="ICSVFeatureList">Liste über das Ergebnis soll ermittelt werden</param>
		''' <param name="WrappedCommands">Wrapped Kmds in der Feature reffer enthalten sind</param>
		''' <returns></returns>
		Public Shared Function OperationsFromDeletionCandidates(ByVal ICSVFeatureList As List(Of ICSVFeature), ByVal WrappedCommands As ClsCommandsWrapper) As List(Of ICSVFeature)

			Dim mth As String = $"{ConstClassName} - {NameOf(OperationsFromDeletionCandidates)}"
			Dim myResult As New List(Of ICSVFeature)
			Dim sFeatureID = String.Empty
			Try
				' ähnlich zur Routine in VWFeatures
				Dim itemsDone As New List(Of ICSVFeature)

				For Each itxm In ICSVFeatureList

					Dim coll As CollectionOfCSVFeature = Nothing
					Dim oper As CSV_OPR = Nothing

					Dim sFeature = itxm

					sFeatureID = sFeature.ID

					' Features already taken into an operation by the forward scan are skipped, so
					' they never start an operation of their own.
					If itemsDone.IndexOf(sFeature) = -1 Then
						' FeatureName from CSVLine des aktuellen Items

						If sFeature.ID.Length <> 14 Then
							' Only 14-character IDs are grouped; characters 12 and 13 hold the
							' point order that decides between the "B" and "K" branches below.
							Continue For
						End If

						' first get the Featurebezeichnung from the Pointindex
						Dim sPointOrder As String = sFeature.ID.Substring(12, 2)

						' is it a End-Operation??
						' then get all the Features containing that same PointName
						If sPointOrder.StartsWith("B") Then
							' CHeck if the feature farther back until previous defined operation is readable by PCD
							Dim DCFeatureCollection As List(Of ICSVFeature) = (From x In ICSVFeatureList Where x.ID.Length >= 14 AndAlso x.ID.Substring(12, 2) = sPointOrder).ToList
							' This position is within the list filtered to the same point order,
							' not within ICSVFeatureList; both scans walk the filtered list.
							Dim oFeaturePos As Integer = DCFeatureCollection.IndexOf(sFeature)

							Dim collecteBPs As New List(Of ICSVFeature)

							' The backward walk takes at most 10 predecessors and stops early at
							' the start of the filtered list.
							For i As Integer = 1 To 10
								Dim idxBP As Integer = oFeaturePos - i
								If idxBP = -1 Then
									Exit For
								End If
								Dim dfName As ICSVFeature = DCFeatureCollection(idxBP)

								If dfName Is Nothing Then
									Exit For
								End If

								Dim wdfFeature = New ClsCommandWrapper(WrappedCommands.Cmds.Item(dfName.ID))
								wdfFeature.WFeature.ReadRmeasFeature()
								' A predecessor whose RMEAS reference starts with "<" ends the
								' walk and is still included. After the walk, however it ends,
								' collecteBPs is reversed into forward order.
								If wdfFeature.WFeature.RMeasFeature IsNot Nothing AndAlso wdfFeature.WFeature.RMeasFeature.StartsWith("<") Then
									collecteBPs.Add(dfName)

									Exit For

								End If

								collecteBPs.Add(dfName)

							Next

							collecteBPs.Reverse()

							' now collecteBPs correspond to directly connected Features. B010 - B100. Create an Operation of Colletion
							coll = New CollectionOfCSVFeature(collecteBPs.ToArray)
							' If the feature already is an operation, it is reused as the result
							' and only its CSVFeature is appended. Otherwise a new CSV_OPR is
							' built further down.
							oper = TryCast(sFeature, CSV_OPR)
							If oper IsNot Nothing Then
								coll.Add(oper.CSVFeature)
							Else
								coll.Add(CType(sFeature, ClsCSVFeature))
							End If

							' Now check if  feature traversing downward is in the same sequence
							For i As Integer = 1 To 10
								Dim idxBP As Integer = oFeaturePos + i
								If idxBP > DCFeatureCollection.Count - 1 Then
									Exit For
								End If
								Dim dfName As ICSVFeature = DCFeatureCollection(idxBP)

								If dfName Is Nothing Then
									Exit For
								End If

								Dim wdfFeature = New ClsCommandWrapper(WrappedCommands.Cmds.Item(dfName.ID))
								wdfFeature.WFeature.ReadRmeasFeature()
								' The chain goes on only while each next feature's RMEAS reference
								' equals the ID of the last feature added. For example, F2
								' references F1 and F3 references F2.
								Dim lastCSVFeatureInCollection As ClsCSVFeature = coll.Last

								If String.Equals(wdfFeature.WFeature.RMeasFeature, lastCSVFeatureInCollection.ID) = False Then
									Exit For
								End If

								coll.Add(CType(dfName, ClsCSVFeature))

								' Chained successors are marked done so that the outer loop does
								' not turn them into a second operation.
								itemsDone.Add(dfName)

							Next

							If oper Is Nothing Then
								oper = New CSV_OPR(CType(sFeature, ClsCSVFeature), coll)
							End If

							myResult.Add(oper)

						ElseIf sPointOrder.EndsWith("K") Then
							' arbeiten mit VWFeatureCandidates
							Dim kCandidates As List(Of ICSVFeature) = (From x In ICSVFeatureList Where x.ID.Length >= 14 AndAlso x.ID.Substring(12, 2) = sPointOrder).ToList
							Dim oFeaturePos As Integer = kCandidates.IndexOf(sFeature)
							Dim collectedKs As New List(Of ICSVFeature)

							' The "K" case needs a feature whose ID is this ID plus "_01". A
							' duplicate "_01" ID makes SingleOrDefault throw, which ends the whole
							' search through the Catch below.
							Dim startDCPoint As ICSVFeature = (From x In kCandidates Where String.Equals(x.ID, (sFeature.ID & "_01"))).SingleOrDefault

							' kein Punkt, CONt-> ICSVFeature mit Index 01 suchen!!!
							If startDCPoint Is Nothing Then
								' Punkt als DeleteCandidate von PointOrder verstehen.
								' Wenn auch die nächste OP auch vom gleichen PointOrder ist, kann hier nichts gemacht werden
								Continue For
							End If

							' These indices are in the full list, so every feature between the
							' start point and the current one goes into the operation, whatever
							' its point order. If the start point comes after the current feature,
							' the operation is empty.
							Dim idxStartDCPoint As Integer = ICSVFeatureList.IndexOf(startDCPoint)
							Dim idxCurFeaturePos As Integer = ICSVFeatureList.IndexOf(sFeature)

							' jetzt eine Collection bauen, von idxStartDCPoint bis idxCurFeaturePos
							Dim effeefe As New CollectionOfCSVFeature
							For i As Integer = idxStartDCPoint To idxCurFeaturePos
								Dim efe As ICSVFeature = ICSVFeatureList(i)
								effeefe.Add(CType(efe, ClsCSVFeature))
							Next

							' Operation daraus machen
							oper = New CSV_OPR(CType(sFeature, ClsCSVFeature), effeefe)
							myResult.Add(oper)

						End If
					End If

				Next

			Catch ex As Exception

				' The ID names the item that stopped the search. Operations found before it are
				' still returned.
				MessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}Feature ID = {sFeatureID}", mth, MessageBoxButton.OK, MessageBoxImage.Warning)

			End Try
			Return myResult
		End Function

		''' <summary>
		''' Konvention: Hauptpicot 123_PO, Nebenpicot 123_PO_N
		''' </summary>
		''' <param name="Firma"></param>
		''' <param name="ID"></param>
		''' <param name="IsNebenRPS">Flag for a secondary PO feature, appends "_N"</param>
		''' <returns></returns>
		Public Shared Function PO_PointIDBasedOnCompanyName(ByVal Firma As ENUM_COMPANIES, ByVal ID As String, Optional ByVal IsNebenRPS As Boolean = False) As String

			Dim mth As String = $"{ConstClassName} - {NameOf(PO_PointIDBasedOnCompanyName)}"

			Dim strResult As String = String.Empty

			Try

				Select Case Firma

					Case ENUM_COMPANIES.VW, ENUM_COMPANIES.VALVIVIA, ENUM_COMPANIES.SEAT
						' Example: "123" gives "123_PO", or "123_PO_N" for a secondary point.
						strResult = $"{ID}_PO"

					Case ENUM_COMPANIES.OPEL, ENUM_COMPANIES.TORLARIA, ENUM_COMPANIES.BUICK
						' Example: "123" gives "_123", or "_123_N" for a secondary point.
						strResult = $"_{ID}"

					Case Else
						' For an unsupported company the result is String.Empty after the message,
						' and "_N" is not appended.
						Throw New Exception($"Not yet supported company: {Firma.ToString}")
				End Select

				If IsNebenRPS = True Then
					strResult &= "_N"
				End If

			Catch ex As Exception
				MessageBox.Show(ex.Message, $"{mth} : {Firma.ToString}", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try

			Return strResult
		End Function

		Public Class ESFInfo
			Private _PCDCmds As PCDLRN.Commands
			Public Property PCDCmds As PCDLRN.Commands
				Get
					Return Me._PCDCmds
				End Get
				Set(value As PCDLRN.Commands)
					Me._PCDCmds = value
				End Set
			End Property

			Protected _ESFIdInPP As String
			Public Property ESFIdInPP As String
				Get
					Return Me._ESFIdInPP
				End Get
				Set(ByVal value As String)
					Me._ESFIdInPP = value
				End Set
			End Property


			Public ReadOnly Property ESFCmdInPP As PCDLRN.Command
				Get
					If PCDCmds IsNot Nothing And Uid IsNot Nothing Then
						' The command is looked up by unique ID on every access.
						Return PCDCmds.FindByUniqueID(Uid.Hi, Uid.Lo)
					End If
					Return Nothing
				End Get
			End Property

			Protected _InternalFeatureID As String
			Public Property InternalFeatureID As String
				Get
					Return Me._InternalFeatureID
				End Get
				Set(ByVal value As String)
					Me._InternalFeatureID = value
				End Set
			End Property

			Public ReadOnly Property InternalFeatureSubStringInESD As String
				Get
					If VerifyIf.IsESFeatureForVW(ESFCmdInPP) = True Then
						' Only the slots DP1 to DP6 are checked. The slot whose FeatureID equals
						' InternalFeatureID is returned, and an empty string if there is none or
						' the command is not a VW ESF.
						Dim InternalSubCommands() As String = {"DP1", "DP2", "DP3", "DP4", "DP5", "DP6"}
						For Each sCmd As String In InternalSubCommands
							Dim sFID As String = CType(ESFCmdInPP.GetToolkitData(sCmd & "FeatureID"), String)
							If String.IsNullOrEmpty(sFID) = False AndAlso String.Equals(sFID, InternalFeatureID) = True Then
								Return sCmd
							End If
						Next
					End If
					Return String.Empty
				End Get
			End Property

			Protected _Uid As ClsUID
			Public Property Uid As ClsUID
				Get
					Return Me._Uid
				End Get
				Set(ByVal value As ClsUID)
					Me._Uid = value
				End Set
			End Property

			Protected _InternalFeatureData As ClsVWFeature
			Public ReadOnly Property InternalFeatureData As ClsVWFeature
				Get
					' The data is read once and cached. Later changes to InternalFeatureID or Uid
					' do not refresh it.
					If _InternalFeatureData Is Nothing Then
						_InternalFeatureData = ClsVWFeature.Read_VWFeature(Me.InternalFeatureSubStringInESD, Me.ESFCmdInPP, Nothing, False)
					End If
					Return _InternalFeatureData
				End Get
			End Property

			''' <summary>
			''' parse a data string of type "SchnittPoint01.ITEM[DiaA031r]" aus ESF learnfile
			''' </summary>
			''' <param name="sDotItemExpression">ESF-Featurename aus Learnfile</param>
			''' <param name="_cmds">PCD-Kommandos</param>
			Public Sub New(ByVal sDotItemExpression As String, ByVal _cmds As PCDLRN.Commands)
				Try
					PCDCmds = _cmds
					' "SchnittPoint01.ITEM[DiaA031r]" splits into "SchnittPoint01.ITEM",
					' "DiaA031r" and "", so the length is 3. Any other shape leaves all fields
					' Nothing.
					Dim sArr As String() = sDotItemExpression.Split(New Char() {"["c, "]"c})
					If sArr.Length = 3 Then
						_InternalFeatureID = sArr(1)
						_ESFIdInPP = sArr(0).Replace(".ITEM", "")
						Dim cmd As PCDLRN.Command = _cmds.Item(ESFIdInPP)
						' Uid stays Nothing when the ESF command is not found, and ESFCmdInPP then
						' returns Nothing.
						If cmd IsNot Nothing Then _Uid = New ClsUID(cmd, _cmds)
					End If

				Catch ex As Exception
					MessageBox.Show(ex.Message, "GiveMe - ESFInfo Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
				End Try
			End Sub

			Public Shared Function OuterESFFeatureName(ByVal sFeatureName As String) As String
				Dim sTemp As String = sFeatureName
				' The match ignores case: "Op1.item[X]" gives "Op1". A name without ".ITEM[" is
				' returned unchanged.
				Dim iDotItemIdx As Integer = sTemp.IndexOf(".ITEM[", StringComparison.OrdinalIgnoreCase)
				If iDotItemIdx >= 0 Then sTemp = sTemp.Substring(0, iDotItemIdx)
				Return sTemp
			End Function

		End Class
	End Class

	<Serializable>
	Public Class oTorlaRiaIDAttributes
		Implements ICloneable

		Private Const ConstClassName As String = "oTorlaRiaIDAttributes"

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>Create a New Object pertaining to a CSVFeature and initializing its celles values from CSVName string</summary>
		''' <param name="_locCSVFeature"></param>
		Public Sub New(ByVal _locCSVFeature As ClsCSVFeature)
			MyBase.New

			Dim xxMSGxx As String = $"{ConstClassName} - Sub New()"

			Try
				Me._CSVFeature = _locCSVFeature

				If Me.CSVFeature.CSVFeatureName.Length <> 7 AndAlso System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()

				' get LRC Depedency and Analyze C, L, R
				Me.FeatureLRCLetter = Me.CSVFeature.CSVFeatureName.Substring(5, 1)
				Select Case Me.FeatureLRCLetter
					Case "C"
						Me.FeatureStatus = ENUM_GM_FEATURESTATUS.COMON
					Case "L"
						Me.FeatureStatus = ENUM_GM_FEATURESTATUS.LEFT_ONLY
					Case "R"
						Me.FeatureStatus = ENUM_GM_FEATURESTATUS.RIGHT_ONLY
					Case Else
						' An unknown letter skips the steps below, so FeatureStatus stays UNKNOWN
						' and type and direction stay empty. The error is only shown, not passed
						' on.
						Throw New Exception("Unknow FeatureStatus: " & Me.FeatureLRCLetter)
				End Select

				Dim isCenterLine As Boolean = String.Equals(Me.FeatureLRCLetter, "C")

				' Get other data
				Me.DirectionOfCheck = Me.CSVFeature.CSVFeatureName.Substring(6, 1)
				Me.TypeOfCheck = Me.CSVFeature.CSVFeatureName.Substring(4, 1)

			Catch ex As Exception
				MessageBox.Show(ex.Message, xxMSGxx, MessageBoxButton.OK, MessageBoxImage.Information)
			End Try
		End Sub

		Public Enum ENUM_GM_FEATURESTATUS
			UNKNOWN = 0
			COMON = 1
			LEFT_ONLY = 2
			RIGHT_ONLY = 3
			MEASURED = 4
			NO_TEXT_FEATURE_STATUS = 5
		End Enum

		Protected _CSVFeature As ClsCSVFeature
		Public Property CSVFeature As ClsCSVFeature
			Get
				Return Me._CSVFeature
			End Get
			Set(ByVal value As ClsCSVFeature)
				Me._CSVFeature = value
			End Set
		End Property

		Protected _FeatureLRCLetter As String = String.Empty
		Public Property FeatureLRCLetter As String
			Get
				Return Me._FeatureLRCLetter
			End Get
			Set(ByVal value As String)
				Me._FeatureLRCLetter = value
			End Set
		End Property

		Protected _TypeOfCheck As String = String.Empty
		Public Property TypeOfCheck As String
			Get
				Return Me._TypeOfCheck
			End Get
			Set(ByVal value As String)
				Me._TypeOfCheck = value
			End Set
		End Property

		Protected _DirectionOfCheck As String = String.Empty
		Public Property DirectionOfCheck As String
			Get
				Return Me._DirectionOfCheck
			End Get
			Set(ByVal value As String)
				Me._DirectionOfCheck = value
			End Set
		End Property

		Protected _FeatureStatus As ENUM_GM_FEATURESTATUS = ENUM_GM_FEATURESTATUS.UNKNOWN
		Public Property FeatureStatus As ENUM_GM_FEATURESTATUS
			Get
				Return Me._FeatureStatus
			End Get
			Set(ByVal value As ENUM_GM_FEATURESTATUS)
				Me._FeatureStatus = value
			End Set
		End Property

		Public Function Clone() As Object Implements ICloneable.Clone
			Try
				' Do not clone m_CSVFeature
				Dim curClone As New oTorlaRiaIDAttributes With {
				.FeatureLRCLetter = Me.FeatureLRCLetter,
				.TypeOfCheck = Me.TypeOfCheck,
				.DirectionOfCheck = Me.DirectionOfCheck,
				.FeatureStatus = Me.FeatureStatus
			}

				Return curClone

			Catch ex As Exception
				MessageBox.Show(ex.Message, "ClsCSVFeature - Clone()", MessageBoxButton.OK, MessageBoxImage.Warning)
				Return Nothing
			End Try
		End Function

	End Class

	<Serializable>
	Public Class MathData
		Implements ICloneable
		Public Sub New()
			MyBase.New

			Try
				' The vectors are created here so that XYZ and the IJK properties are not Nothing
				' after construction.
				_XYZ = New SOLLETIX.Point
				_IJK = New SOLLETIX.Vektor3
				_IJK_1 = New SOLLETIX.Vektor3
				_IJK_2 = New SOLLETIX.Vektor3
			Catch ex As Exception
				MessageBox.Show(ex.Message, "Class MathData - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub

		Public Overridable Property XYZ As SOLLETIX.Point
		Public Overridable Property IJK As SOLLETIX.Vektor3
		Public Overridable Property IJK_1 As SOLLETIX.Vektor3
		Public Overridable Property IJK_2 As SOLLETIX.Vektor3

		Public Overridable Property Thick As Double

		Public Function Clone() As Object Implements ICloneable.Clone
			Return CType(MemberwiseClone(), MathData)
		End Function
	End Class
End Namespace
