Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Math.SOLLETIX
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Text.Json.Serialization
Imports System.Text.RegularExpressions
Imports Common.CommonEnumerations
Imports Common.ProcessThePPCommands
Imports Common.Resources
Imports Common.SerializableCommentClasses
Imports Common.SharedCommentClasses
Imports Common.SharedCommentClasses.BasisKlassen

Namespace ProcessINSFile

Partial Public Class ClsCSVFeature : Implements ICloneable
    Implements INotifyPropertyChanged
    Implements ICSVFeature

#Disable Warning BC42302

	Public Overridable Property IXVIVANAttributes As ClsIXVIVANAttributes Implements ICSVFeature.IXVIVANAttributes
		Get
			Return _IXVIVANAttributes
		End Get
		Set
			_IXVIVANAttributes = Value
		End Set
	End Property

	Public Overridable Property TELRILINAttributes As ClsTELRILINAttributes Implements ICSVFeature.TELRILINAttributes
		Get
			Return _TELRILINAttributes
		End Get
		Set
			_TELRILINAttributes = Value
		End Set
	End Property

	Public Overridable Property NorralorAttributes As oNORRALORAttributes Implements ICSVFeature.NorralorAttributes
		Get
			Return _NorralorAttributes
		End Get
		Set
			_NorralorAttributes = Value
		End Set
	End Property

	''' <summary>
	''' The Fffset value at MELLETOR for HK, EK and DK punches may be changed if the punches are saved with Symmetrie, thus mirrored into 0-180 range
	''' </summary>
	Public Property I2 As String Implements ICSVFeature.I2
		Get
			Return _I2
		End Get
		Set
			_I2 = Value
			' Keeps the second direction vector in FeatureData in step with the string. Whatever
			' ConvertToDouble returns for empty or unparsable text ends up in IJK_2.
			FeatureData.IJK_2.I = ConvertToDouble(Value)
		End Set
	End Property

	Public Property J2 As String Implements ICSVFeature.J2
		Get
			Return _J2
		End Get
		Set
			_J2 = Value
			FeatureData.IJK_2.J = ConvertToDouble(Value)
		End Set
	End Property

	Public Property K2 As String Implements ICSVFeature.K2
		Get
			Return _K2
		End Get
		Set
			_K2 = Value
			FeatureData.IJK_2.K = ConvertToDouble(Value)
		End Set
	End Property

	Public Property IUnflipped As String Implements ICSVFeature.IUnflipped
		Get
			If String.IsNullOrEmpty(_IUnflipped) Then
				_IUnflipped = I
			End If
			Return _IUnflipped
		End Get
		Set
			_IUnflipped = Value
			' Besides storing the string, the setter writes the parsed value into the primary
			' FeatureData vector, so assigning an unflipped value overwrites FeatureData.IJK.I.
			FeatureData.IJK.I = ConvertToDouble(Value)
			' The notification uses the name "DIUnflipped", not the property name, so bindings
			' must listen for that name.
			OnPropertyChanged("DIUnflipped")
		End Set
	End Property

	Public Property JUnflipped As String Implements ICSVFeature.JUnflipped
		Get
			If String.IsNullOrEmpty(_JUnflipped) Then
				_JUnflipped = J
			End If
			Return _JUnflipped
		End Get
		Set
			_JUnflipped = Value
			FeatureData.IJK.J = ConvertToDouble(Value)
			OnPropertyChanged("DJUnflipped")
		End Set
	End Property

	Public Property KUnflipped As String Implements ICSVFeature.KUnflipped
		Get
			If String.IsNullOrEmpty(_KUnflipped) Then
				_KUnflipped = K
			End If
			Return _KUnflipped
		End Get
		Set
			_KUnflipped = Value
			FeatureData.IJK.K = ConvertToDouble(Value)
			OnPropertyChanged("DKUnflipped")
		End Set
	End Property

	Public Property I1Unflipped As String Implements ICSVFeature.I1Unflipped
		Get
			' This is the same lazy capture as IUnflipped, taken from I1. Unlike IUnflipped, the
			' setter only stores the string and leaves FeatureData untouched.
			If String.IsNullOrEmpty(_I1Unflipped) Then
				_I1Unflipped = I1
			End If
			Return _I1Unflipped
		End Get
		Set
			_I1Unflipped = Value
		End Set
	End Property

	Public Property J1Unflipped As String Implements ICSVFeature.J1Unflipped
		Get
			If String.IsNullOrEmpty(_J1Unflipped) Then
				_J1Unflipped = J1
			End If
			Return _J1Unflipped
		End Get
		Set
			_J1Unflipped = Value
		End Set
	End Property

	Public Property K1Unflipped As String Implements ICSVFeature.K1Unflipped
		Get
			If String.IsNullOrEmpty(_K1Unflipped) Then
				_K1Unflipped = K1
			End If
			Return _K1Unflipped
		End Get
		Set
			_K1Unflipped = Value
		End Set
	End Property

	Public Property I2Unflipped As String Implements ICSVFeature.I2Unflipped
		Get
			If String.IsNullOrEmpty(_I2Unflipped) Then
				_I2Unflipped = I2
			End If
			Return _I2Unflipped
		End Get
		Set
			_I2Unflipped = Value
		End Set
	End Property

	Public Property J2Unflipped As String Implements ICSVFeature.J2Unflipped
		Get
			If String.IsNullOrEmpty(_J2Unflipped) Then
				_J2Unflipped = J2
			End If
			Return _J2Unflipped
		End Get
		Set
			_J2Unflipped = Value
		End Set
	End Property

	Public Property K2Unflipped As String Implements ICSVFeature.K2Unflipped
		Get
			If String.IsNullOrEmpty(_K2Unflipped) Then
				_K2Unflipped = K2
			End If
			Return _K2Unflipped
		End Get
		Set
			_K2Unflipped = Value
		End Set
	End Property

	Public ReadOnly Property VectorUnflipped As Vektor3 Implements ICSVFeature.VectorUnflipped
		Get
			' Reading this converts the unflipped strings with CDbl, which throws on empty or
			' non-numeric text. As a side effect it also fills any empty unflipped field from I, J
			' and K.
			_VectorUnflipped.IJK(CDbl(IUnflipped), CDbl(JUnflipped), CDbl(KUnflipped))
			Return _VectorUnflipped
		End Get
	End Property

	''' <summary>
	''' Messtask
	''' </summary>
	''' <returns></returns>
	Public Property MeasuringTask As String Implements ICSVFeature.MeasuringTask
		Get
			Return _MeasuringTask
		End Get
		Set
			_MeasuringTask = Value
		End Set
	End Property

	Public Property DirectionOfCheck As String Implements ICSVFeature.DirectionOfCheck
		Get
			Return _DirectionOfCheck
		End Get
		Set
			_DirectionOfCheck = Value
		End Set
	End Property

	''' <summary>
	''' Das Feature ist erzeugt worden bei Berechnung einer Position für einen "Symmetriepunkt" Lochkreis, bei der Berechnung von LLO/KLE- und WRD-Punkten.
	''' </summary>
	''' <remarks></remarks>
	Public Property IsSymmetriepunktFeature As Boolean Implements ICSVFeature.IsSymmetriepunktFeature
		Get
			Return _IsSymmetriepunktFeature
		End Get
		Set
			_IsSymmetriepunktFeature = Value
		End Set
	End Property

	Public Property SymmetriepunktIndex As Integer Implements ICSVFeature.SymmetriepunktIndex
		Get
			Return _SymmetriepunktIndex
		End Get
		Set
			_SymmetriepunktIndex = Value
		End Set
	End Property

	''' <summary>
	''' ist nur dazu verwendbar um zu markieren ob ein IXVIVAN Symmetriefeature kreiert wurde. Für ev. Überträge in Nachbarkopie Parts...?
	''' </summary>
	Public Property IsWrittenAlready As Boolean Implements ICSVFeature.IsWrittenAlready
		Get
			Return _IsWrittenAlready
		End Get
		Set
			_IsWrittenAlready = Value
		End Set
	End Property

	''' <summary>
	''' DY: Parameter wird benötigt um doppelte Programmierungen in zur Verfügung stehender PCD-Loch/System 5 Lochdateien zu vermeiden, hier hat das CSV files loch Vorrang
	''' </summary>
	Public Property IsFeatureWrittenAsPCDAutoFeature As Boolean Implements ICSVFeature.IsFeatureWrittenAsPCDAutoFeature
		Get
			Return _IsFeatureWrittenAsPCDAutoFeature
		End Get
		Set
			_IsFeatureWrittenAsPCDAutoFeature = Value
		End Set
	End Property

	''' <summary>
	''' wird für IXVIVAN gebraucht um ein Rotationsfeature zu identifizieren, bei welchem Punkte um 180Grad gespiegelt werden
	''' </summary>
	Public Property IsSymmetrical() As Boolean Implements ICSVFeature.IsSymmetrical
		Get
			' While Layer holds text, it alone decides the result: an odd layer number gives True
			' and an even one False, and the stored flag and setter have no effect. Layer must
			' parse with CDbl under the current culture or the getter throws. For example, "3"
			' gives True and "4" gives False, while "2.5" leaves a remainder of 0.5 and so also
			' gives True.
			If Not String.IsNullOrEmpty(Layer) Then
				If CDbl(Layer) Mod 2 = 0 Then
					Return False
				Else
					Return True
				End If
			Else
				Return _IsSymmetrical
			End If
		End Get
		Set
			' The stored value is only read back while Layer is empty.
			_IsSymmetrical = Value
		End Set
	End Property

	'Neu imKontext zu Vwpm
	Public Property IsReferencedByZZ As Boolean Implements ICSVFeature.IsReferencedByZZ
		Get
			Return _IsReferencedByZZ
		End Get
		Set
			_IsReferencedByZZ = Value
		End Set
	End Property

	''' <summary>
	''' ReferencedZZCSVFeature
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public Property ReferencedZZCSVFeatures As List(Of ICSVFeature) Implements ICSVFeature.ReferencedZZCSVFeatures

	Public Property IsFlipped As Boolean Implements ICSVFeature.IsFlipped
		Get
			Return _IsFlipped
		End Get
		Set
			_IsFlipped = Value
		End Set
	End Property

	Public Property MeasureDepth As Double Implements ICSVFeature.MeasureDepth
		Get
			Return _MeasureDepth
		End Get
		Set
			_MeasureDepth = Value
		End Set
	End Property

	''' <summary>
	''' die Suchtiefe attribut wird von ProcExecv auf 0.3 gesetzt und kommt in die PCD Strategie
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public ReadOnly Property LochSuchlauftiefe() As Double
		Get
			' The fallback of 0.3 applies when no settings exist or the mode is not one of the
			' three handled below.
			Dim result As Double = 0.3

			If (CSVSettings IsNot Nothing) Then
				Select Case CSVSettings.LochSuchlauftiefeModus
					Case oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE.FEATURE_OFFSET
						' Uses the feature's own MeasureDepth unchanged, so a zero depth here
						' yields a zero search depth.
						Return MeasureDepth
					Case oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE.USER_DEFINED
						Return CSVSettings.BenutzerDefinierteLochSuchlauftiefe
					Case oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE.DREI_FUENF
						Return 3.5
				End Select
			End If

			Return result
		End Get
	End Property

	''' <summary>
	''' Hier wird nun der Wert die Benutzereingabe in der UI bzw. im Featuroffset gemessen...
	''' </summary>
	''' <remarks>  
	''' ''' Test topic Standardzyklus Lochvermessung...
	''' '''  CSVSettings.MEASURINGTASKS_LOCHSUCHLAUFTIEFE = 3 als minimum...
	''' '''	Also ausgehend von DY in richtung NX: 
	''' '''		1. Hier habe ich immer nur zwischen 3, 3.5, 5, 5.5 oder Benutzerdefiniert unterschieden, das ist aber in den Standardzykli mehr eine Herangehensweise des Anwenders...
	''' '''		2. CSvSettings.MEASURINGTASKS_LOCHSUCHLAUFTIEFE ist dient für die Suche nach dem 2D Punkt während des 2D Loch/Zapfenvervaren,
	'''			der Punkt hat aber den Featureoffset + die Hälfte des spacers...
	''' '''		3. Zuweisung ist ähnlich, nur in Featureoffset + die Hälfte des Spacers...
	'''			Deswegen habe ich auch den Wert für die Zyklen bzw die D Länge so gesetzt wie er hier auch im Fall 1 rauskommt , also Spacer halbe + featureoffset
	''' '''		4. D Länge wird in der GPS bezüglich dieser Vefahreistiefe gesetzt, nicht bezüglich CSVSettings.MEASURINGTASKS_LOCHSUCHLAUFTIEFE!!
	''' </remarks>
	Public Property MeasureDepth_LageErkennung As Double Implements ICSVFeature.MeasureDepth_LageErkennung

	''' <summary>
	''' Breite der Mulde wird durch diesen Parameter definiert
	''' </summary>
	Public Property MeasureSpacer As Double Implements ICSVFeature.MeasureSpacer

	Public Property IsPresentButNotInActivePP As Boolean Implements ICSVFeature.IsPresentButNotInActivePP
		Get
			Return _IsPresentButNotInActivePP
		End Get
		Set
			_IsPresentButNotInActivePP = Value
		End Set
	End Property

	Public Property IsAlreadyPresentInPP As Boolean Implements ICSVFeature.IsAlreadyPresentInPP
		Get
			Return _IsAlreadyPresentInPP
		End Get
		Set
			_IsAlreadyPresentInPP = Value
		End Set
	End Property

	''' <summary>
	''' Excluded from XML serialization, so after deserialization this flag is False and must be set
	''' again.
	''' </summary>
	<Xml.Serialization.XmlIgnore()>
	Public Property IsAlreadyPresentPartially As Boolean Implements ICSVFeature.IsAlreadyPresentPartially
		Get
			Return _IsAlreadyPresentPartially
		End Get
		Set
			_IsAlreadyPresentPartially = Value
			OnPropertyChanged(NameOf(IsAlreadyPresentPartially))
		End Set
	End Property
	Public Property IsIncompletelyDefined As Boolean Implements ICSVFeature.IsIncompletelyDefined
		Get
			Return _IsIncompletelyDefined
		End Get
		Set
			_IsIncompletelyDefined = Value
		End Set
	End Property

	Public Property IsNormteilMissing As Boolean Implements ICSVFeature.IsNormteilMissing
		Get
			Return _IsNormteilMissing
		End Get
		Set
			_IsNormteilMissing = Value
		End Set
	End Property

	''' <summary>
	''' from MST Strategy Params, Parameters for Iws
	''' </summary>
	''' <returns></returns>
	Public ReadOnly Property IsMeasureableFromMSTParameters As Boolean Implements ICSVFeature.IsMeasureableFromMSTParameters
		Get
			' Only the TELRILIN_LE strategy is evaluated; every other strategy, or a missing MST,
			' returns False.
			If (MST IsNot Nothing) Then
				Select Case MST.StrategyName
					Case "TELRILIN_LE"
						' SingleOrDefault throws if a parameter name appears more than once in
						' ParamPairs; a missing name gives Nothing.
						Dim messOffsetParm As oParamPair = (From x In MST.ParamPairs Where x.ParamName = "TELRILIN_OFFSET_PROBING_PT" Select x).SingleOrDefault()
						Dim messOffsetPlaneParm As oParamPair = (From x In MST.ParamPairs Where x.ParamName = "TELRILIN_DIST_PLANE_PT" Select x).SingleOrDefault()
						Dim messDiaParm As oParamPair = (From x In MST.ParamPairs Where x.ParamName = "TELRILIN_DIAMETER" Select x).SingleOrDefault()
						Dim messGewPitchParm As oParamPair = (From x In MST.ParamPairs Where x.ParamName = "TELRILIN_THREAD_PITCH" Select x).SingleOrDefault()
						Dim messGewLengthParm As oParamPair = (From x In MST.ParamPairs Where x.ParamName = "TELRILIN_THREAD_LENGTH" Select x).SingleOrDefault()
						Dim messGewTypeParm As oParamPair = (From x In MST.ParamPairs Where x.ParamName = "TELRILIN_THREAD_TYPE" Select x).SingleOrDefault()
						If (messOffsetParm Is Nothing OrElse messOffsetPlaneParm Is Nothing OrElse messDiaParm Is Nothing) Then
							Return False
						End If
						' The offset may be zero, but the plane distance and the diameter must be
						' strictly positive.
						If (messOffsetParm.dParamValue >= 0 AndAlso
							messOffsetPlaneParm.dParamValue > 0 AndAlso
							messDiaParm.dParamValue > 0) Then
							' Reading this property replaces Normteil.Gewinde every time. DA is
							' the diameter widened by the plane distance on both sides, so D 6 and
							' plane distance 1.5 give DA 9.
							Normteil.Gewinde = New Gewinde() With {.D = messDiaParm.dParamValue, .DA = .D + (2 * messOffsetPlaneParm.dParamValue)}
							Return True
						End If
				End Select
			End If

			Return False
		End Get
	End Property

	Public Property IsDeletionCandidate As Boolean Implements ICSVFeature.IsDeletionCandidate
		Get
			Return _IsDeletionCandidate
		End Get
		Set
			_IsDeletionCandidate = Value
		End Set
	End Property

	Public Property IsVectorPointAlreadyPresentInPP As Boolean Implements ICSVFeature.IsVectorPointAlreadyPresentInPP
		Get
			Return _IsVectorPointAlreadyPresentInPP
		End Get
		Set
			_IsVectorPointAlreadyPresentInPP = Value
		End Set
	End Property

	''' <summary>
	''' ist initial False, wird von Ausrichtschleifen Klasse auf True gesetzt bei Punkten die sich in der Loop befinden
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public Property IsPOVectorPointInsideAlignmentLoop As Boolean Implements ICSVFeature.IsPOVectorPointInsideAlignmentLoop
		Get
			Return _IsPOVectorPointInsideAlignmentLoop
		End Get
		Set
			_IsPOVectorPointInsideAlignmentLoop = Value
		End Set
	End Property

	Public Property IsNebenRPS As Boolean Implements ICSVFeature.IsNebenRPS
		Get
			Return _IsNebenRPS
		End Get
		Set
			_IsNebenRPS = Value
		End Set
	End Property

	''' <summary>
	''' Anfang Januar hat MELLETOR ein geändertes Rule-Point Redefinitoin Konzept für Alignment Strategy (HK, IK, EK, GK)
	''' Möglichkeit den Regeln für die Redefinition Leidenschaftlich zu steuern.   
	''' eg:  Alignment 2D, HK und EK haben zB REDEF Regeln 40, 30, 10 und auch andere Pattern
	''' So wird das jetzt nicht mehr gehen, ich sehe dafür keine Lösungsmög, heisst, mann müsste mit initial -1 punktnamen MStrtegies programmieren
	''' da Punktanzahl REDEF Regeln auf diese Anzahl initial eingestellt ist....
	''' Weiters: alle Redefinitions Regeln wollen unter Anderem ein so genanntes Pattern...
	''' Hier kommt alles auf ein Setzen einer Labels unter bestimmten konditionen hinaus....
	'''	@CS-6525h00 26.8.24
	''' </summary>
	Public ReadOnly Property IsNewRTRuleForPointLabelActive As Boolean
		Get
			Dim isNewRuleActive As Boolean = False
			' Parent and its CSVFileHeader are dereferenced first, so both must be set. Only
			' LanromexIDAttributes may be missing.
			If (Not Parent.CSVFileHeader.LanromexIsOldAssembly AndAlso
				LanromexIDAttributes IsNot Nothing) Then

				Select Case (LanromexIDAttributes.MeasuringTask)
					' Only these task codes switch the new rule on, and only for files not flagged
					' as old assembly.
					Case "M", "F", "D", "G", "W", "T", "A"
						isNewRuleActive = True
				End Select
			End If

			Return isNewRuleActive
		End Get
	End Property

	''' <summary>
	''' Ist der Punkt als Loch/Zapfenpunkt vorhanden, wird für die Redefinition gebraucht um ein "Fitten" durchzuführen
	''' </summary>
	Public Property IsRPS() As Boolean Implements ICSVFeature.IsRPS
		Get
			Return _IsRPS
		End Get
		Set
			_IsRPS = Value
			Dim test As Boolean = IsMeasuredAsFeatureInsideAContourPoint
		End Set
	End Property

	''' <summary>
	''' Punkt vorhanden in der CSv Liste und wurde in PCD als Mirror markiert
	''' </summary>
	Public Property IsMarkedForMirrorButExistsAlreadyInCSVList() As Boolean Implements ICSVFeature.IsMarkedForMirrorButExistsAlreadyInCSVList
		Get
			Return _IsMarkedForMirrorButExistsAlreadyInCSVList
		End Get
		Set
			_IsMarkedForMirrorButExistsAlreadyInCSVList = Value
		End Set
	End Property

	''' <summary>
	''' Feature wird als Feld ATK INI tag" als Loch vermessen, kriegt System 15 und 1mm Spiel. weil der Angephefteten punkt in Paea nicht so genau ist.
	''' </summary>
	Public Property IsMarkedToReplaceWithATKFeature() As Boolean Implements ICSVFeature.IsMarkedToReplaceWithATKFeature
		Get
			Return _IsMarkedToReplaceWithATKFeature
		End Get
		Set
			_IsMarkedToReplaceWithATKFeature = Value
		End Set
	End Property

	Public Property IsMeasuredAsLaserFeature() As Boolean Implements ICSVFeature.IsMeasuredAsLaserFeature
		Get
			Return _IsMeasuredAsLaserFeature
		End Get
		Set
			_IsMeasuredAsLaserFeature = Value
		End Set
	End Property

	''' <summary>
	''' isOptional in PP wird gesetzt wenn Feature ein Optional messtask points ist, wird er auch dann in der dummyPP markiert
	''' indem falsch dem featur reingsetzt wird....
	''' Die eigentliche Anfrage:
	''' ---------------------------------------------------------------------------------------------------------------------------------------
	''' Wiederholung des Projekt Erfolges bei noch besser abgestimmten Messaufgaben und  Feldern
	''' ==> optional fakultative Achsrichtungen vs. Achsrichtungen auf die man getrost verzichten kann
	''' Ziel: Berechnung gefragter Projektionsflächen geben, aber keine unnötige Delta Featurechecks dazwischen zu schalten
	''' ---------------------------------------------------------------------------------------------------------------------------------------
	''' </summary>
	Public Property IsFoundInPPButNotPresentInCSVList() As Boolean Implements ICSVFeature.IsFoundInPPButNotPresentInCSVList
		Get
			Return _IsFoundInPPButNotPresentInCSVList
		End Get
		Set
			_IsFoundInPPButNotPresentInCSVList = Value
		End Set
	End Property

	''' <summary>
	''' Darauf basierend wird ein check  ausgeschaltet
	''' Die eigentliche Anfrage:
	''' ---------------------------------------------------------------------------------------------------------------------------------------
	''' Wiederholung des Projekt Erfolges bei noch besser abgestimmten Messaufgaben und  Feldern
	''' ==> optional fakultative Achsrichtungen vs. Achsrichtungen auf die man getrost verzichten kann
	''' Ziel: Berechnung gefragter Projektionsflächen geben, aber keine unnötige Delta Featurechecks dazwischen zu schalten
	''' ---------------------------------------------------------------------------------------------------------------------------------------
	''' </summary>
	Public Property IsPresentInCSVMoreThanOnce As Boolean Implements ICSVFeature.IsPresentInCSVMoreThanOnce
		Get
			Return _IsPresentInCSVMoreThanOnce
		End Get
		Set
			_IsPresentInCSVMoreThanOnce = Value
		End Set
	End Property

	''' <summary>
	''' sollte nicht mehr gebraucht werden, isHole returnt bereits TRUE für loch features.
	''' </summary>
	Public ReadOnly Property IsVWHoleAsMEASFeatureThatReferencesAPlane As Boolean Implements ICSVFeature.IsVWHoleAsMEASFeatureThatReferencesAPlane
		Get
			Select Case GetOriginalMessStrategyName()
				' Both codes are also reported by IsHole, and TELRILIN_HA by IsVWPlungedHole as well.
				Case "TELRILIN_CA", "TELRILIN_HA"
					Return True
				Case Else
					Return False
			End Select
		End Get
	End Property

	''' <summary>
	''' only round features or vorbohrungen are loch features and have to be measured from top..... 
	''' Not plungedHoles....
	''' </summary>
	Public ReadOnly Property IsHole() As Boolean Implements ICSVFeature.IsHole
		Get
			' Reset on every read so the cached field never keeps a result from an earlier
			' strategy name.
			_IsHole = False
			Select Case GetOriginalMessStrategyName()
				Case "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CC", "TELRILIN_CD", "TELRILIN_CK", "TELRILIN_CO"  ' W, DR, F, DS, M
					_IsHole = True
				' TELRILIN_HK is not in this list, so it is not a hole here. It still counts through
				' IsVWPlungedHole in HasMeasuredPlane.
				Case "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HC", "TELRILIN_HD"						' DC01_Lanromex_Loch_de_Ger__pa
					_IsHole = True
				Case "TELRILIN_DA", "TELRILIN_DB", "TELRILIN_DC", "TELRILIN_DD", "TELRILIN_DE", "TELRILIN_DF",
						"TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_DK"					 ' "DC03_VW_Kreis_Festausgleich_Ger"
					_IsHole = True
				Case "TELRILIN_IA", "TELRILIN_IB", "TELRILIN_IC", "TELRILIN_ID", "TELRILIN_IE", "TELRILIN_IF", "TELRILIN_IG",
						"TELRILIN_IH", "TELRILIN_II", "TELRILIN_IK"							 '"DC04_VW_Gerade_Festausgleich_Ger"
					_IsHole = True
				Case "TELRILIN_EA", "TELRILIN_EB", "TELRILIN_EC", "TELRILIN_ED", "TELRILIN_EE", "TELRILIN_EF",
						"TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI", "TELRILIN_EK"					 ' "DC05_VW_3D_Durchzug_Ger"
					_IsHole = True
				Case "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GC", "TELRILIN_GD", "TELRILIN_GK"			 '"DC06_VW_3D_Festausgleich_Ger"
					_IsHole = True
				Case "TELRILIN_LA", "TELRILIN_LF", "TELRILIN_LB", "TELRILIN_LG", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE"	'"DC10_VW_3D_Loch_allgemein_Ger"
					_IsHole = True
				' With an empty strategy name, CSVSettings must be set. Only for LANROMEX are the
				' feature types below taken as holes, and that early Return leaves _IsHole False.
				Case String.Empty
					Select Case CSVSettings.Firma
						Case ENUM_COMPANIES.LANROMEX		' loch csv file @ LANROMEX has no attributes and has to be identified by feature type
							Select Case CSVFeatureType
								Case "KRE", "LLO", "RLO"
									Return True
								Case Else
							End Select
					End Select
			End Select

			Return _IsHole
		End Get
	End Property

	Public ReadOnly Property IsHilfspunkt() As Boolean
		Get
			' IDs of 14 characters or fewer are never auxiliary points, and ID must not be
			' Nothing.
			If ID.Length > 14 Then
				Dim regExpr As Regex = New Regex(SharedPattern.RegexPattern.PatternVWMPHilfspunkt)	' ein Hilfspunkt wird "H" markiert
				' Exactly one match is required, so an ID that matches the pattern twice is not
				' treated as an auxiliary point.
				If ((regExpr.Matches(ID)).Count = 1) Then
					Return True
				End If
			End If

			Return False
		End Get
	End Property

	''' <summary>
	''' Wird für ebenen bzw 2D Messtask Generierung verwendet
	''' Es soll hier überprüft werden ob eine Gesamt 3D Loch oder Ebenenmessung oder ob es nur eine CSV Händische Messaufgabeliste ist
	''' Beim CSV Ebenen file wird nur die 2D Ebene oberhalb vermessen, beim CSV LOCH file bei einem Normteil immer eine 2-D Loch Punktmessung am Grund und eine 3D Messung oberhalb....
	''' Bei bestimmten Features gibts gar keine HK EK GK GK Gegenstücke EInt weil diese als Tiefpunkte gelten!
	''' Dh es kann immer nur oberflächen features an der Spitze geben...
	''' </summary>
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Public ReadOnly Property HasMeasuredPlane() As Boolean
		Get
			' Features that are neither holes nor plunged holes always report a measured plane.
			If (IsHole OrElse IsVWPlungedHole) Then
				Dim result As Boolean = True
				Select Case GetOriginalMessStrategyName()
					' These codes return False even though they passed the hole check above.
					Case "TELRILIN_CD", "TELRILIN_CK", "TELRILIN_DI", "TELRILIN_DK", "TELRILIN_EI", "TELRILIN_EK",
						"TELRILIN_GD", "TELRILIN_GK", "TELRILIN_HD", "TELRILIN_HK", "TELRILIN_II", "TELRILIN_IK"
						Return False
				End Select

				Return result
			End If

			Return True
		End Get
	End Property

	''' <summary>
	''' Das ank file hat hitids definiert, bei allen lochfeatures (DrillID) im Gegensatz zu den anderen lochtypen pk file hat es das nicht
	''' Anmerkung: nicht richtig es wird nur bei att5 und att6 gebraucht, in att4 wird der Kegelschnitt Code nur gebraucht. 
	''' </summary>
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Public ReadOnly Property HasHitIdDefinedInCSVFile As Boolean
		Get
			Select Case EnumVWMP
				' Only the K variants of the strategy families report hit IDs from the CSV file.
				Case ENUM_VWMP.CK, ENUM_VWMP.DK, ENUM_VWMP.EK, ENUM_VWMP.GK, ENUM_VWMP.HK, ENUM_VWMP.IK
					Return True
				Case Else
					Return False
			End Select
		End Get
	End Property

	''' <summary>
	''' sind sind SK geplungte Löcher, die bei MELLETOR ein Hochwinkel und Tiefwinkel Formfeature besitzen
	''' TELRILIN_HA, TELRILIN_HB, TELRILIN_HD, TELRILIN_HK, TELRILIN_IG, TELRILIN_IH, TELRILIN_II, TELRILIN_IK
	''' </summary>
	Public ReadOnly Property IsVWPlungedHole() As Boolean
		Get
			Select Case GetOriginalMessStrategyName()
				Case "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD", "TELRILIN_HK" ' DC01_Lanromex_Loch_de_Ger__pa
					Return True
				Case "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II", "TELRILIN_IK" '"DC04_VW_Gerade_Festausgleich_Ger"
					Return True
				Case Else
					Return False
			End Select
		End Get
	End Property

#Enable Warning BC42302
End Class

End Namespace
