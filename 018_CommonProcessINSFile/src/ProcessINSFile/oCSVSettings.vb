' Holds user-adjustable settings (flags, thresholds, file names, counters and enum choices) and
' keeps them between sessions as an XML file. Field initializers supply the defaults, so a new
' instance, and any setting missing from a saved file, carries them. GetFilename resolves the
' settings path under the roaming application data folder and creates the folder if needed.
' XmlDeserialize reads that file into a new instance, or returns defaults when the name is empty,
' the file is absent or reading fails; XMLSerialize writes the public read/write properties back
' out. A few getters derive or override stored values, and two setters also push their value into
' the running WPF application's resources.
Option Explicit On
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.IO.File
Imports Common.CommonEnumerations
Imports Common.Math

Namespace ProcessINSFile

	''' <summary>
	''' XmlSerializer needs a public parameterless constructor, and this class gets one only
	''' implicitly, so adding a constructor with parameters means also adding an explicit
	''' parameterless one. The XML element for each setting is named after its property, so renaming
	''' a property makes an existing file's value for it be ignored on load, and the default below
	''' is used instead.
	''' </summary>
	<Serializable()> Public Class oCSVSettings

#Region "member variables"
		' ComboBox
		Protected _SelectedCarside As Integer = 0
		''' <summary>
		''' Both selection indices default to 0 and are stored without a range check, so an index
		''' saved against a longer list can be out of range for a shorter one.
		''' </summary>
		Protected _SelectedGroupFilterExportESF As Integer = 0
		''' <summary>
		''' With no initializer this stays Nothing until set or loaded, and SelectedCulture then
		''' falls through to its en-US branch.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _SelectedLanguage As String
		Protected _SelectedProbeFile As String

		'TextBox
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _XMLPostFix As String = String.Empty
		''' <summary>
		''' These strings start as Nothing. XmlSerializer omits Nothing strings when writing, so
		''' after a save and reload they are still Nothing rather than empty.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _InsertAtLabel As String
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _DimensionsInsertAtLabel As String
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _SearchWithLike As String

		' Check Box
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsAskedForAutoFeatures As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsAskedForTKFeatures As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsXMLFileAskedFor As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsWriteGroups As Boolean
		''' <summary>
		''' A True default matters on load: when a saved file has no element for this property,
		''' deserialization leaves the constructed value in place, so the setting comes back True.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsWriteStructurLabels As Boolean = True
		Protected _IsWritePCDAutoFeatureIfSupported As Boolean = False
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsStandardpartFromToolkitFolder As Boolean

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsWriteLabels As Boolean = True
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsPCDVisible As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsWriteCSVGroup As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsWriteTip As Boolean

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsMirrorDuringImport As Boolean = True
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsAssignArmEnvironmentDuringImport As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsXYZOutputUnconditioned As Boolean

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsChangemanagerSupportEnabledFor_Comments As Boolean = True
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsChangemanagerSupportEnabledFor_Alignments As Boolean = True

		''' <summary>
		''' The thresholds are kept as text, so the serializer writes them exactly as stored and any
		''' conversion to a number is left to the code that reads them.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Threshold_XYZ As String = "0.001"
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Threshold_TOL As String = "0.001"
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Threshold_IJK As String = "0.00001"
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Threshold_VAR As String = "0.001"
		''' <summary>
		''' This threshold is a Double, unlike the four string thresholds above, so the serializer
		''' writes it as a number.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Threshold_Mappen As Double = 1.0

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsSchreibenFromEventSelected As Boolean

		''' <summary>
		''' Excluded twice: NonSerialized keeps it out of binary serialization and the property's
		''' XmlIgnore keeps it out of the XML file. A loaded instance therefore always starts with
		''' this built-in list, and runtime changes to it are lost between sessions.
		''' </summary>
		<NonSerialized()> <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _MirrorLayers() As String = New String() {"1", "17", "33", "37", "41", "289", "45", "293", "297", "301", _
		"49", "53", "57", "305", "61", "309", "313", "317", "65", "69", "73", "321", "77", "325", "329", "333"}

		''' <summary>
		''' Both intervals default to 3 and pass through the setters unchecked, so zero or negative
		''' values are stored and saved as given.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IntervalTimer_PCD As Integer = 3
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IntervalTimer_PP As Integer = 3

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _NumberOfHitsForUpdateFromCAD As Integer = 20

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _MaxSearchLength As Double = 5.0
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _MaxDistanceESFToCAD As Double = 0.1
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _OpenESFDialog As Boolean = True

		''' <summary>
		''' No initializer, so this holds the zero value of ENUM_COMPANIES until set.
		''' DimensionWriteAtMode and IsTELRILIN both branch on it.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Firma As ENUM_COMPANIES


		'	Import ESF CSV Files with or without dialog
		Protected _ShowIppFeatureMode As Integer = 0

#Region "Old Import and ESF"
		'4.1 VBG only
		Protected _OuputCase As oCSVSettings.ENUM_OUTPUT = Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_OUTPUT.BOTH
		''' <summary>
		''' Always read through the DimensionWriteAtMode property, whose getter can override it
		''' depending on Firma.
		''' </summary>
		Protected _DimensionWriteAtMode As oCSVSettings.ENUM_INSERTATMODE = Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE.CURSOR
		''' <summary>
		''' Exposed only through a read-only property, so the serializer neither writes nor reads it
		''' and it is 15.0 in every instance.
		''' </summary>
		Protected _CutoffDistanceForPlungedHoles As Double = 15.0
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Suchlauf1 As ENUM_SUCHLAUF
		Protected _PointType As ENUM_POINTTYP = oCSVSettings.ENUM_POINTTYP.SURFACE
		''' <summary>
		''' Explicitly LOCAL_PLANE; without the initializer the enum's first member, LOCAL_CAD,
		''' would be the default.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Koordinatensystem As ENUM_KOORDINATENSYSTEM = oCSVSettings.ENUM_KOORDINATENSYSTEM.LOCAL_PLANE
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IPDFileName As String

		''' <summary>
		''' ENUM_EINSZWEIDREI starts at 1, so an uninitialized field would hold 0, which is not a
		''' member; the initializer makes EINS the default.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _MultiplikantInkrementB As ENUM_EINSZWEIDREI = Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_EINSZWEIDREI.EINS
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _OffsetArmPoint_T1A0B0 As SOLLETIX.Point
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _OffsetArmPoint_T2A0B0 As SOLLETIX.Point
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _OffsetArmPoint_T3A0B0 As SOLLETIX.Point

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _OffsetTaster_T1A0B0 As SOLLETIX.Point
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _OffsetTaster_T2A0B0 As SOLLETIX.Point
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _OffsetTaster_T3A0B0 As SOLLETIX.Point

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _T2Vector As SOLLETIX.Vektor3

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Resolution_BAxis As Double
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _InkrementB As Double
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ProbeFileName As String
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _DefaultStandardPartFileName As String

		Protected _LastSelectedIXVIVANIppDMSExportFile As String

		''' <summary>
		''' Evaluated in every construction, including the one inside XmlDeserialize, so the user's
		''' documents folder is the value unless the loaded file supplies another.
		''' </summary>
		Protected _LastSelectedFileForExportToDCA3Plus As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

		''' <summary>
		''' Values 1 to 3 match the member names, so the member can be used directly as a count.
		''' </summary>
		Public Enum ENUM_EINSZWEIDREI
			EINS = 1
			ZWEI = 2
			DREI = 3
		End Enum

		''' <summary>
		''' Defaults to FEATURE_OFFSET; the user-defined depth below sits beside it with its own
		''' default of 3.5.
		''' </summary>
		Protected _LochSuchlauftiefeModus As ENUM_LOCHSUCHLAUFTIEFE = Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE.FEATURE_OFFSET
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _BenutzerDefinierteLochSuchlauftiefe As Double = 3.5

		''' <summary>
		''' JA is the zero value of ENUM_JANEIN, so this initializer only makes the default
		''' explicit.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _LangesLochAusrichten As ENUM_JANEIN = oCSVSettings.ENUM_JANEIN.JA

		Protected _InsertAtMode As oCSVSettings.ENUM_INSERTATMODE = Global.Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE.END_OF_PARTPROGRAM

#End Region

		''' <summary>
		''' No initializer, so this starts as PRESSWERK, the member with value 0.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Bereich As ENUM_BEREICH

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _AdjustFixturingCase As ENUM_FIXTURING_CASE = ENUM_FIXTURING_CASE.ALWAYS

		''' <summary>
		''' NEIN must be set explicitly because ENUM_JANEIN puts JA at 0, which an uninitialized
		''' field would otherwise get.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsFullScreenComment As ENUM_JANEIN = ENUM_JANEIN.NEIN

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsSearchOnCommentsEnabled As Boolean = False

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsBitOnLayerFilterEnabled As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsBitOnLayerFilterSelected As Boolean

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsAnimatedSwitchBitOnLayerFilterEnabled As Boolean

		''' <summary>
		''' NOTDEFINED is the last member (value 3), so without this initializer the default would
		''' be TXT.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ImportedFileFormat As ENUM_IMPORT_FILEFORMAT = ENUM_IMPORT_FILEFORMAT.NOTDEFINED


		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsAutoLoadCSV As Boolean
		''' <summary>
		''' Stored by the setter and serialized fields aside, the IsAutoLoadMR getter never reads
		''' this field.
		''' </summary>
		Protected _IsAutoLoadMR As Boolean


		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsShowMissingFeatures As Boolean = True
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsCenterlineVisible As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsAttachedPPVisible As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsZeigeRMEASDialog As Boolean = True
		Protected _IsShowXYZCoordColumn As Boolean = False
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsWriteRMEASReferences As Boolean = True


		''' <summary>
		''' JA is 0 and NEIN is 1. XmlSerializer writes enum members by name, so renaming a member
		''' here makes files saved with the old name fail to load, which sends XmlDeserialize into
		''' its reset path.
		''' </summary>
		Public Enum ENUM_JANEIN
			JA = 0
			NEIN = 1
		End Enum


		''' <summary>
		''' NOT_DEFINED is first and therefore the zero value, matching the initializer on
		''' _NebenPRSTyp.
		''' </summary>
		Public Enum SCHREIBE_NEBENRPS
			NOT_DEFINED
			ALS_EINSTELLPUNKT
			IN_AUSRICHTUNG
		End Enum

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _NebenPRSTyp As SCHREIBE_NEBENRPS = SCHREIBE_NEBENRPS.NOT_DEFINED
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsResetTheFeatureCounters As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsVWNormSchritteSchreiben As Boolean

		''' <summary>
		''' Initialized so a new instance never exposes a Nothing list; the property setters can
		''' still replace or clear the reference.
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ImportedCSVFileList As New List(Of String)
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _ImportedIppDMSFileList As New List(Of String)
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsLastImportIPPDms As Boolean
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _LetzteStatusCMDatei As String

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _IsRemoveMPCommentDuringCSVExport As Boolean

		''' <summary>
		''' These fields are Private while the others are Protected; the serializer only sees the
		''' public properties, so this difference does not affect what is saved.
		''' </summary>
		Private _DimensionTolerance As Double = 1.5
		Private _DimensionAxisForSurfaceVector As String = "T"
		Private _CreateDimensions As Boolean = True
		Private _CopID As String

		''' <summary>
		''' Last user selection
		''' </summary>
		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _LastUserSelectedStandardpartFile As String = String.Empty

		<DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _LastFileFormatForCoreViewExport As String = String.Empty

#Region "multi threading"
		Protected _IsMultiThreadingEnabled As Boolean
		''' <summary>
		''' Defaults to 32. The NumberOfThreads getter turns a stored 0 into 1.
		''' </summary>
		Protected _NumberOfThreads As Integer = 32
#End Region

		Protected _SelectedAnchorable As Integer = 0
		''' <summary>
		''' Defaults to -1, a value distinct from any zero-based position.
		''' </summary>
		Protected _ModuleReadOrder As Integer = -1

#End Region

#Region "properties"

#Region "Public Properties"

		Public Property SelectedCarside() As Integer
			Get
				Return _SelectedCarside
			End Get
			Set(ByVal value As Integer)
				_SelectedCarside = value
			End Set
		End Property

		Public Property SelectedGroupFilterExportESF() As Integer
			Get
				Return _SelectedGroupFilterExportESF
			End Get
			Set(ByVal value As Integer)
				_SelectedGroupFilterExportESF = value
			End Set
		End Property

		Public Property SelectedLanguage() As String
			Get
				Return _SelectedLanguage
			End Get
			Set(ByVal value As String)
				_SelectedLanguage = value
			End Set
		End Property

		Public Property SelectedProbeFile() As String
			Get
				Return _SelectedProbeFile
			End Get
			Set(ByVal value As String)
				_SelectedProbeFile = value
			End Set
		End Property

		''' <summary>
		''' Mapping from _SelectedLanguage
		''' </summary>
		''' <remarks>
		''' SelectedLanguage as String not as number -> "de-DE", "cs-CZ", "en-US"
		''' </remarks>
		Public ReadOnly Property SelectedCulture() As System.Globalization.CultureInfo
			Get
				' Maps the stored two-letter code to a full culture. For example, "cz" and "cs"
				' both give cs-CZ, "de" gives de-DE, and Nothing or any other code such as "fr"
				' gives en-US.
				Select Case SelectedLanguage
					Case "de"
						Return New System.Globalization.CultureInfo("de-DE")
					Case "cz", "cs"
						Return New System.Globalization.CultureInfo("cs-CZ")

					Case Else
						Return New System.Globalization.CultureInfo("en-US")
				End Select

			End Get

		End Property

		Public Property XMLPostFix() As String
			Get
				Return _XMLPostFix
			End Get
			Set(ByVal value As String)
				_XMLPostFix = value
			End Set
		End Property

		Public Property InsertAtLabel() As String
			Get
				Return _InsertAtLabel
			End Get
			Set(ByVal value As String)
				_InsertAtLabel = value
			End Set
		End Property

		Public Property DimensionsInsertAtLabel() As String
			Get
				Return _DimensionsInsertAtLabel
			End Get
			Set(ByVal value As String)
				_DimensionsInsertAtLabel = value
			End Set
		End Property

		Public Property SearchWithLike() As String
			Get
				Return _SearchWithLike
			End Get
			Set(ByVal value As String)
				_SearchWithLike = value
			End Set
		End Property


		Public Property IsAskedForAutoFeatures() As Boolean
			Get
				Return _IsAskedForAutoFeatures
			End Get
			Set(ByVal value As Boolean)
				_IsAskedForAutoFeatures = value
			End Set
		End Property

		Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop() As Boolean
			Get
				Return _IsAskedForFixtureAdjustmentDuringMainAlignmentLoop
			End Get
			Set(ByVal value As Boolean)
				_IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
			End Set
		End Property
		Public Property IsAskedForTKFeatures() As Boolean
			Get
				Return _IsAskedForTKFeatures
			End Get
			Set(ByVal value As Boolean)
				_IsAskedForTKFeatures = value
			End Set
		End Property

		Public Property IsXMLFileAskedFor() As Boolean
			Get
				Return _IsXMLFileAskedFor
			End Get
			Set(ByVal value As Boolean)
				_IsXMLFileAskedFor = value
			End Set
		End Property

		Public Property IsWriteGroups() As Boolean
			Get
				Return _IsWriteGroups
			End Get
			Set(ByVal value As Boolean)
				_IsWriteGroups = value
			End Set
		End Property

		Public Property IsWriteStructurLabels() As Boolean
			Get
				Return _IsWriteStructurLabels
			End Get
			Set(ByVal value As Boolean)
				_IsWriteStructurLabels = value
			End Set
		End Property

		Public Property IsWritePCDAutoFeatureIfSupported() As Boolean
			Get
				Return _IsWritePCDAutoFeatureIfSupported
			End Get
			Set(ByVal value As Boolean)
				_IsWritePCDAutoFeatureIfSupported = value
			End Set
		End Property

		Public Property IsStandardpartFromToolkitFolder() As Boolean
			Get
				Return _IsStandardpartFromToolkitFolder
			End Get
			Set(ByVal value As Boolean)
				_IsStandardpartFromToolkitFolder = value
			End Set
		End Property

		Public Property IsWriteLabels() As Boolean
			Get
				Return _IsWriteLabels
			End Get
			Set(ByVal value As Boolean)
				_IsWriteLabels = value
			End Set
		End Property

		Public Property IsPCDVisible() As Boolean
			Get
				Return _IsPCDVisible
			End Get
			Set(ByVal value As Boolean)
				_IsPCDVisible = value
			End Set
		End Property

		Public Property IsWriteCSVGroup() As Boolean
			Get
				Return _IsWriteCSVGroup
			End Get
			Set(ByVal value As Boolean)
				_IsWriteCSVGroup = value
			End Set
		End Property

		Public Property IsWriteTip() As Boolean
			Get
				Return _IsWriteTip
			End Get
			Set(ByVal value As Boolean)
				_IsWriteTip = value
			End Set
		End Property


		Public Property IsMirrorDuringImport() As Boolean
			Get
				Return _IsMirrorDuringImport
			End Get
			Set(ByVal value As Boolean)
				_IsMirrorDuringImport = value
			End Set
		End Property

		Public Property IsAssignArmEnvironmentDuringImport() As Boolean
			Get
				Return _IsAssignArmEnvironmentDuringImport
			End Get
			Set(ByVal value As Boolean)
				_IsAssignArmEnvironmentDuringImport = value
			End Set
		End Property

		Public Property IsXYZOutputUnconditioned() As Boolean
			Get
				Return _IsXYZOutputUnconditioned
			End Get
			Set(ByVal value As Boolean)
				_IsXYZOutputUnconditioned = value
			End Set
		End Property


		Public Property IsChangemanagerSupportEnabledFor_Comments() As Boolean
			Get
				Return _IsChangemanagerSupportEnabledFor_Comments
			End Get
			Set(ByVal value As Boolean)
				_IsChangemanagerSupportEnabledFor_Comments = value
			End Set
		End Property

		Public Property IsChangemanagerSupportEnabledFor_Alignments() As Boolean
			Get
				Return _IsChangemanagerSupportEnabledFor_Alignments
			End Get
			Set(ByVal value As Boolean)
				_IsChangemanagerSupportEnabledFor_Alignments = value
			End Set
		End Property

		' Point Feature Threshold Properties
		Public Property Threshold_XYZ() As String
			Get
				Return _Threshold_XYZ
			End Get
			Set(ByVal value As String)
				_Threshold_XYZ = value
			End Set
		End Property

		Public Property Threshold_TOL() As String
			Get
				Return _Threshold_TOL
			End Get
			Set(ByVal value As String)
				_Threshold_TOL = value
			End Set
		End Property

		Public Property Threshold_IJK() As String
			Get
				Return _Threshold_IJK
			End Get
			Set(ByVal value As String)
				_Threshold_IJK = value
			End Set
		End Property

		Public Property Threshold_VAR() As String
			Get
				Return _Threshold_VAR
			End Get
			Set(ByVal value As String)
				_Threshold_VAR = value
			End Set
		End Property

		Public Property Threshold_Mappen() As Double
			Get
				Return _Threshold_Mappen
			End Get
			Set(ByVal value As Double)
				_Threshold_Mappen = value
			End Set
		End Property

		Public Property IsSchreibenFromEventSelected() As Boolean
			Get
				Return _IsSchreibenFromEventSelected
			End Get
			Set(ByVal value As Boolean)
				_IsSchreibenFromEventSelected = value
			End Set
		End Property

		''' <summary>
		''' XmlIgnore keeps the list out of the file; together with the NonSerialized field it is
		''' never persisted.
		''' </summary>
		<XmlIgnore()> Public Property MirrorLayers() As String()
			Get
				Return _MirrorLayers
			End Get
			Set(ByVal value As String())
				_MirrorLayers = value
			End Set
		End Property


		Public Property IntervalTimer_PCD() As Integer
			Get
				Return _IntervalTimer_PCD
			End Get
			Set(ByVal value As Integer)
				_IntervalTimer_PCD = value
			End Set
		End Property

		Public Property IntervalTimer_PP() As Integer
			Get
				Return _IntervalTimer_PP
			End Get
			Set(ByVal value As Integer)
				_IntervalTimer_PP = value
			End Set
		End Property

		Public Property NumberOfHitsForUpdateFromCAD() As Integer
			Get
				Return _NumberOfHitsForUpdateFromCAD
			End Get
			Set(ByVal value As Integer)
				_NumberOfHitsForUpdateFromCAD = value
			End Set
		End Property

		Public Property MaxSearchLength() As Double
			Get
				Return _MaxSearchLength
			End Get
			Set(ByVal value As Double)
				_MaxSearchLength = value
			End Set
		End Property

		Public Property MaxDistanceESFToCAD() As Double
			Get
				Return _MaxDistanceESFToCAD
			End Get
			Set(ByVal value As Double)
				_MaxDistanceESFToCAD = value
			End Set
		End Property

		Public Property OpenESFDialog() As Boolean
			Get
				Return Me._OpenESFDialog
			End Get
			Set(ByVal value As Boolean)
				Me._OpenESFDialog = value
			End Set
		End Property

		Public Property Firma() As ENUM_COMPANIES
			Get
				Return _Firma
			End Get
			Set(ByVal Value As ENUM_COMPANIES)
				_Firma = Value
			End Set
		End Property

		Public Property ShowIppFeatureMode() As Integer
			Get
				Return Me._ShowIppFeatureMode
			End Get
			Set(ByVal value As Integer)
				Me._ShowIppFeatureMode = value
			End Set
		End Property

		Public Property OuputCase() As ENUM_OUTPUT
			Get
				Return _OuputCase
			End Get
			Set(ByVal Value As ENUM_OUTPUT)
				_OuputCase = Value
			End Set
		End Property


		Public Property DimensionWriteAtMode() As ENUM_INSERTATMODE
			Get
				' For these three companies the getter always returns CURSOR, whatever was stored.
				' The setter still stores the given value, but saving writes CURSOR. The same
				' three companies make IsTELRILIN true, so the two lists have to stay in step.
				Select Case Firma
					Case ENUM_COMPANIES.VWSachsen, ENUM_COMPANIES.VWBrasilien, ENUM_COMPANIES.VWSalzgitter
						Return ENUM_INSERTATMODE.CURSOR
					Case Else
						Return _DimensionWriteAtMode
				End Select
			End Get
			Set(ByVal Value As ENUM_INSERTATMODE)
				_DimensionWriteAtMode = Value
			End Set
		End Property

		''' <summary>
		''' Read-only with no setter, so callers always see the field's initial value of 15.0.
		''' </summary>
		Public ReadOnly Property CutoffDistanceForPlungedHoles() As Double
			Get
				Return _CutoffDistanceForPlungedHoles
			End Get
		End Property

#End Region

		Public Property Suchlauf1() As ENUM_SUCHLAUF
			Get
				Return _Suchlauf1
			End Get
			Set(ByVal value As ENUM_SUCHLAUF)
				_Suchlauf1 = value
			End Set
		End Property
		Public Property PointType() As ENUM_POINTTYP
			Get
				Return _PointType
			End Get
			Set(ByVal value As ENUM_POINTTYP)
				_PointType = value
			End Set
		End Property

		''' <summary>
		''' CSV,ESF, import, local, local plane, local plane oriented
		''' </summary>
		Public Property Koordinatensystem() As ENUM_KOORDINATENSYSTEM
			Get
				Return _Koordinatensystem
			End Get
			Set(ByVal value As ENUM_KOORDINATENSYSTEM)
				_Koordinatensystem = value
			End Set
		End Property
		Public Property IPDFileName() As String
			Get
				Return _IPDFileName
			End Get
			Set(ByVal value As String)
				_IPDFileName = value
			End Set
		End Property

		Public Property MultiplikantInkrementB() As ENUM_EINSZWEIDREI
			Get
				Return _MultiplikantInkrementB
			End Get
			Set(ByVal value As ENUM_EINSZWEIDREI)
				_MultiplikantInkrementB = value
			End Set
		End Property
		Public Property OffsetArmPoint_T1A0B0() As SOLLETIX.Point
			Get
				Return _OffsetArmPoint_T1A0B0
			End Get
			Set(ByVal value As SOLLETIX.Point)
				_OffsetArmPoint_T1A0B0 = value
			End Set
		End Property
		Public Property OffsetArmPoint_T2A0B0() As SOLLETIX.Point
			Get
				Return _OffsetArmPoint_T2A0B0
			End Get
			Set(ByVal value As SOLLETIX.Point)
				_OffsetArmPoint_T2A0B0 = value
			End Set
		End Property
		Public Property OffsetArmPoint_T3A0B0() As SOLLETIX.Point
			Get
				Return _OffsetArmPoint_T3A0B0
			End Get
			Set(ByVal value As SOLLETIX.Point)
				_OffsetArmPoint_T3A0B0 = value
			End Set
		End Property

		Public Property OffsetTaster_T1A0B0() As SOLLETIX.Point
			Get
				Return _OffsetTaster_T1A0B0
			End Get
			Set(ByVal value As SOLLETIX.Point)
				_OffsetTaster_T1A0B0 = value
			End Set
		End Property
		Public Property OffsetTaster_T2A0B0() As SOLLETIX.Point
			Get
				Return _OffsetTaster_T2A0B0
			End Get
			Set(ByVal value As SOLLETIX.Point)
				_OffsetTaster_T2A0B0 = value
			End Set
		End Property
		Public Property OffsetTaster_T3A0B0() As SOLLETIX.Point
			Get
				Return _OffsetTaster_T3A0B0
			End Get
			Set(ByVal value As SOLLETIX.Point)
				_OffsetTaster_T3A0B0 = value
			End Set
		End Property

		Public Property T2Vector() As SOLLETIX.Vektor3
			Get
				Return _T2Vector
			End Get
			Set(ByVal value As SOLLETIX.Vektor3)
				_T2Vector = value
			End Set
		End Property

		Public Property ResolutionBAxis() As Double
			Get
				Return _Resolution_BAxis
			End Get
			Set(ByVal value As Double)
				_Resolution_BAxis = value
			End Set
		End Property
		Public Property InkrementB() As Double
			Get
				Return _InkrementB
			End Get
			Set(ByVal value As Double)
				_InkrementB = value
			End Set
		End Property
		Public Property ProbeFileName() As String
			Get
				Return _ProbeFileName
			End Get
			Set(ByVal value As String)
				_ProbeFileName = value
			End Set
		End Property
		Public Property DefaultStandardPartFileName() As String
			Get
				Return _DefaultStandardPartFileName
			End Get
			Set(ByVal value As String)
				_DefaultStandardPartFileName = value
			End Set
		End Property

		Public Property LastSelectedIXVIVANIppDMSExportFile() As String
			Get
				Return Me._LastSelectedIXVIVANIppDMSExportFile
			End Get
			Set(ByVal value As String)
				Me._LastSelectedIXVIVANIppDMSExportFile = value
			End Set
		End Property

		Public Property LastSelectedFileForExportToDCA3Plus() As String
			Get
				Return Me._LastSelectedFileForExportToDCA3Plus
			End Get
			Set(ByVal value As String)
				Me._LastSelectedFileForExportToDCA3Plus = value
			End Set
		End Property

		Public Property LochSuchlauftiefeModus() As ENUM_LOCHSUCHLAUFTIEFE
			Get
				Return _LochSuchlauftiefeModus
			End Get
			Set(ByVal value As ENUM_LOCHSUCHLAUFTIEFE)
				_LochSuchlauftiefeModus = value
			End Set
		End Property
		Public Property BenutzerDefinierteLochSuchlauftiefe() As Double
			Get
				Return _BenutzerDefinierteLochSuchlauftiefe
			End Get
			Set(ByVal value As Double)
				_BenutzerDefinierteLochSuchlauftiefe = value
			End Set
		End Property
		Public Property LangesLochAusrichten() As ENUM_JANEIN
			Get
				Return _LangesLochAusrichten
			End Get
			Set(ByVal value As ENUM_JANEIN)
				_LangesLochAusrichten = value
			End Set
		End Property

		Public Property InsertAtMode() As ENUM_INSERTATMODE
			Get
				Return Me._InsertAtMode
			End Get
			Set(ByVal Value As ENUM_INSERTATMODE)
				Me._InsertAtMode = Value
			End Set
		End Property

		Public Property Bereich() As ENUM_BEREICH
			Get
				Return _Bereich
			End Get
			Set(ByVal value As ENUM_BEREICH)
				_Bereich = value
			End Set
		End Property

		Public Property AdjustFixturingCase() As ENUM_FIXTURING_CASE
			Get
				Return _AdjustFixturingCase
			End Get
			Set(ByVal value As ENUM_FIXTURING_CASE)
				_AdjustFixturingCase = value
			End Set
		End Property

		Public Property IsFullScreenComment() As ENUM_JANEIN
			Get
				Return _IsFullScreenComment
			End Get
			Set(ByVal value As ENUM_JANEIN)
				_IsFullScreenComment = value
			End Set
		End Property

		Public Property IsSearchOnCommentsEnabled() As Boolean
			Get
				Return _IsSearchOnCommentsEnabled
			End Get
			Set(ByVal value As Boolean)
				_IsSearchOnCommentsEnabled = value
			End Set
		End Property

		Public Property IsBitOnLayerFilterEnabled() As Boolean
			Get
				Return _IsBitOnLayerFilterEnabled
			End Get
			Set(ByVal value As Boolean)
				_IsBitOnLayerFilterEnabled = value
			End Set
		End Property
		Public Property IsBitOnLayerFilterSelected() As Boolean
			Get
				Return _IsBitOnLayerFilterSelected
			End Get
			Set(ByVal value As Boolean)
				_IsBitOnLayerFilterSelected = value
			End Set
		End Property

		Public Property IsAnimatedSwitchBitOnLayerFilterEnabled() As Boolean
			Get
				Return _IsAnimatedSwitchBitOnLayerFilterEnabled
			End Get
			Set(ByVal value As Boolean)
				_IsAnimatedSwitchBitOnLayerFilterEnabled = value
			End Set
		End Property

		Public Property ImportedFileFormat() As ENUM_IMPORT_FILEFORMAT
			Get
				Return _ImportedFileFormat
			End Get
			Set(ByVal value As ENUM_IMPORT_FILEFORMAT)
				_ImportedFileFormat = value
			End Set
		End Property

		Public Property IsAutoLoadCSV() As Boolean
			Get
				Return _IsAutoLoadCSV
			End Get
			Set(ByVal value As Boolean)
				_IsAutoLoadCSV = value
			End Set
		End Property
		''' <summary>
		''' The getter returns False in both debug and release builds whatever the setter stored, so
		''' saving always writes False and a loaded True never takes effect.
		''' </summary>
		Public Property IsAutoLoadMR() As Boolean
			Get
#If DEBUG Then

				Dim b As Boolean = False
				Return b
#Else

				Return False
#End If
			End Get
			Set(ByVal value As Boolean)
				_IsAutoLoadMR = value
			End Set
		End Property

#Region "TKSettings"


		Public Property IsShowMissingFeatures() As Boolean
			Get
				Return Me._IsShowMissingFeatures
			End Get
			Set(ByVal value As Boolean)
				Me._IsShowMissingFeatures = value
			End Set
		End Property

		Public Property IsCenterlineVisible() As Boolean
			Get
				Return _IsCenterlineVisible
			End Get
			Set(ByVal value As Boolean)
				_IsCenterlineVisible = value
			End Set
		End Property

		Public Property IsAttachedPPVisible() As Boolean
			Get
				Return _IsAttachedPPVisible
			End Get
			Set(ByVal value As Boolean)
				_IsAttachedPPVisible = value
			End Set
		End Property
		Public Property IsZeigeRMEASDialog() As Boolean
			Get
				Return _IsZeigeRMEASDialog
			End Get
			Set(ByVal value As Boolean)
				_IsZeigeRMEASDialog = value
			End Set
		End Property

		Public Property IsShowXYZCoordColumn() As Boolean
			Get
				Return _IsShowXYZCoordColumn
			End Get
			Set(ByVal Value As Boolean)
				Me._IsShowXYZCoordColumn = Value
			End Set
		End Property


		Public Property IsWriteRMEASReferences() As Boolean
			Get
				Return _IsWriteRMEASReferences
			End Get
			Set(ByVal value As Boolean)
				_IsWriteRMEASReferences = value
			End Set
		End Property
		Public Property NebenPRSTyp() As SCHREIBE_NEBENRPS
			Get
				Return _NebenPRSTyp
			End Get
			Set(ByVal value As SCHREIBE_NEBENRPS)
				_NebenPRSTyp = value
			End Set
		End Property

		Public Property IsResetTheFeatureCounters() As Boolean
			Get
				Return _IsResetTheFeatureCounters
			End Get
			Set(ByVal value As Boolean)
				_IsResetTheFeatureCounters = value
			End Set
		End Property
		Public Property IsVWNormSchritteSchreiben() As Boolean
			Get
				Return _IsVWNormSchritteSchreiben
			End Get
			Set(ByVal value As Boolean)
				_IsVWNormSchritteSchreiben = value
			End Set
		End Property

		''' <summary>
		''' Used as indication to update the CAD
		''' </summary>
		Public Property ImportedCSVFileList() As List(Of String)
			Get
				' Returns the live list, so callers that add or remove entries change the settings
				' object directly.
				Return Me._ImportedCSVFileList
			End Get
			Set(ByVal value As List(Of String))
				Me._ImportedCSVFileList = value
			End Set
		End Property

		Public Property ImportedIppDMSFileList() As List(Of String)
			Get
				Return Me._ImportedIppDMSFileList
			End Get
			Set(ByVal value As List(Of String))
				Me._ImportedIppDMSFileList = value
			End Set
		End Property

		Public Property IsLastImportIPPDms() As Boolean
			Get
				Return Me._IsLastImportIPPDms
			End Get
			Set(ByVal value As Boolean)
				Me._IsLastImportIPPDms = value
			End Set
		End Property

		Public Property LetzteStatusCMDatei() As String
			Get
				Return Me._LetzteStatusCMDatei
			End Get
			Set(ByVal value As String)
				Me._LetzteStatusCMDatei = value
			End Set
		End Property

		Public Property IsRemoveMPCommentDuringCSVExport() As Boolean
			Get
				Return Me._IsRemoveMPCommentDuringCSVExport
			End Get
			Set(ByVal value As Boolean)
				Me._IsRemoveMPCommentDuringCSVExport = value
			End Set
		End Property


		''' <summary>
		''' Dimension Help Measures tolerance
		''' </summary>
		Public Property DimensionTolerance() As Double
			Get
				' Rounds to three decimals on every read by formatting with "F3" and parsing back
				' with the same current culture. For example, a stored 1.23456 becomes "1.235" and
				' then 1.235. Saving writes this rounded value, so extra precision is lost after a
				' save and reload.
				Return CDbl(Me._DimensionTolerance.ToString("F3"))
			End Get
			Set(ByVal Value As Double)
				Me._DimensionTolerance = Value
			End Set
		End Property

		Public Property DimensionAxisForSurfaceVector() As String
			Get
				Return Me._DimensionAxisForSurfaceVector
			End Get
			Set(ByVal Value As String)
				Me._DimensionAxisForSurfaceVector = Value
			End Set
		End Property

		Public Property CreateDimensions() As Boolean
			Get
				Return Me._CreateDimensions
			End Get
			Set(ByVal Value As Boolean)
				Me._CreateDimensions = Value
			End Set
		End Property

		Public Property CopID() As String
			Get
				Return Me._CopID
			End Get
			Set(ByVal Value As String)
				Me._CopID = Value
			End Set
		End Property

		Public Property LastUserSelectedStandardpartFile() As String
			Get
				Return Me._LastUserSelectedStandardpartFile
			End Get
			Set(ByVal value As String)
				Me._LastUserSelectedStandardpartFile = value
			End Set
		End Property

		Public Property LastFileFormatForCoreViewExport() As String
			Get
				Return _LastFileFormatForCoreViewExport
			End Get
			Set(ByVal value As String)
				_LastFileFormatForCoreViewExport = value
			End Set
		End Property

		Public Property IsMultiThreadingEnabled() As Boolean
			Get
				Return _IsMultiThreadingEnabled
			End Get
			Set(ByVal value As Boolean)
				_IsMultiThreadingEnabled = value
				' The field changes first. The application resource is overwritten only when a
				' resource with this key can already be found, so the setter never adds a new key.
				' Because XmlDeserialize also goes through this setter, loading settings updates
				' the resource too.
				If (Not System.Windows.Application.Current.TryFindResource("IsMultiThreadingEnabled") Is Nothing) Then
					System.Windows.Application.Current.Resources("IsMultiThreadingEnabled") = value
				End If
			End Set
		End Property

		Public Property NumberOfThreads() As Integer
			Get
				' A stored 0 reads as 1, so callers never get zero threads. For example, setting 0
				' stores 0, but the getter returns 1, saving writes 1 and reloading stores 1.
				' Negative values are returned unchanged.
				If _NumberOfThreads = 0 Then Return 1
				' Das MUSS so sein!

				Return _NumberOfThreads
			End Get
			Set(ByVal value As Integer)
				_NumberOfThreads = value
				' Same pattern as IsMultiThreadingEnabled: the resource is updated only when the
				' key already resolves, so the raw value, including 0, is what the resource
				' receives.
				If (Not System.Windows.Application.Current.TryFindResource("NumberOfThreads") Is Nothing) Then
					System.Windows.Application.Current.Resources("NumberOfThreads") = value
				End If
			End Set
		End Property

		Public Property SelectedAnchorable() As Integer
			Get
				Return Me._SelectedAnchorable
			End Get
			Set(ByVal value As Integer)
				Me._SelectedAnchorable = value
			End Set
		End Property

		Public Property ModuleReadOrder() As Integer
			Get
				Return Me._ModuleReadOrder
			End Get
			Set(ByVal value As Integer)
				Me._ModuleReadOrder = value
			End Set
		End Property

		''' <summary>
		''' Read-only and recomputed from Firma on each call, so it is never saved and always
		''' follows the company currently set.
		''' </summary>
		Public ReadOnly Property IsTELRILIN() As Boolean
			Get
				Select Case Firma
					Case ENUM_COMPANIES.VWBrasilien, ENUM_COMPANIES.VWSachsen, ENUM_COMPANIES.VWSalzgitter
						Return True

					Case Else
						Return False
				End Select

			End Get

		End Property

#End Region

#End Region

#Region "public methods"


		''' <summary>
		''' The default of _OuputCase is BOTH; like every enum here it is written to the file by
		''' member name.
		''' </summary>
		<Serializable()> Public Enum ENUM_OUTPUT
			NONE
			BOTH
			REPORT
			STATISTICS

		End Enum


		<Serializable()> Public Enum ENUM_DIMENSION_WRITE_AT
			FEATURE
			LABEL
			CURSOR
			ENDE

		End Enum

		Public Enum ENUM_SUCHLAUF
			OFF
			MANUAL
			SHANK


		End Enum


		Public Enum ENUM_SUCHLAUFKRITERIUM
			AUS
			ACHT
			ZEHN
			ZWOELF

		End Enum

		Public Enum ENUM_POINTTYP
			SURFACE
			VECTOR

		End Enum


		Public Enum ENUM_KOORDINATENSYSTEM
			LOCAL_CAD
			LOCAL_PLANE
			LOCAL_PLANE_AND_FEATURE

		End Enum

		Public Enum ENUM_LOCHSUCHLAUFTIEFE
			FEATURE_OFFSET
			USER_DEFINED
			DREI_FUENF
		End Enum

		Public Enum ENUM_FIXTURING_CASE
			ALWAYS
			YES_NO
		End Enum

		''' <summary>
		''' Used by two settings with different defaults: InsertAtMode starts at END_OF_PARTPROGRAM
		''' and DimensionWriteAtMode starts at CURSOR.
		''' </summary>
		Public Enum ENUM_INSERTATMODE
			CURSOR
			ID
			END_OF_PARTPROGRAM
		End Enum

		Public Enum ENUM_BEREICH
			PRESSWERK
			PRODUKTION
			FERTIGUNG
		End Enum

		''' <summary>
		''' Member order sets the numeric values (TXT is 0 and NOTDEFINED is 3), which is why
		''' _ImportedFileFormat needs its explicit initializer.
		''' </summary>
		Public Enum ENUM_IMPORT_FILEFORMAT
			TXT
			EMB
			CSV
			NOTDEFINED
		End Enum

#Region "XML serialization"

		''' <summary>
		''' Returns the full path of the settings file whether or not the file exists yet, creating
		''' the containing folder on the way. On any exception it shows a warning and returns
		''' Nothing, which XmlDeserialize treats as "use defaults".
		''' </summary>
		Public Shared Function GetFilename() As String
			Dim r As String = Nothing
			Dim MethodName As String = String.Format("{0} - {1}", NameOf(oCSVSettings), NameOf(GetFilename))
			Try
				' The folder is built from the roaming ApplicationData folder plus two fixed
				' subfolder names, so each Windows user gets a separate settings file.
				Dim LocalApplicationDataDirectory = (System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Contoso Instruments", "CSV to PC-DMIS Converter"))

				System.Diagnostics.Trace.WriteLine(MethodName)

				Dim LocalApplicationDataDirectoryInfo As New DirectoryInfo(LocalApplicationDataDirectory)
				System.Diagnostics.Trace.WriteLine(String.Format("LocalApplicationDataDirectoryInfo - {0}, Exists = {1}", LocalApplicationDataDirectoryInfo.FullName, LocalApplicationDataDirectoryInfo.Exists))
				' Creating the folder here lets a later XMLSerialize to the returned path succeed
				' even on the first run.
				If Not LocalApplicationDataDirectoryInfo.Exists Then
					LocalApplicationDataDirectoryInfo.Create()
					System.Diagnostics.Trace.WriteLine(String.Format("LocalApplicationDataDirectoryInfo.Exists - {0}", LocalApplicationDataDirectoryInfo.Exists))
				End If
				Dim LocalApplicationDataDirectoryFilename = System.IO.Path.Combine(LocalApplicationDataDirectoryInfo.FullName, "DefaultCSVSettings.xml")
				Dim FISettingsFileInfo As New FileInfo(LocalApplicationDataDirectoryFilename)
				' Both branches yield the same absolute path; the existing-file branch just
				' returns early with its own trace line.
				If FISettingsFileInfo.Exists Then
					System.Diagnostics.Trace.WriteLine(String.Format("FISettings.FullName - {0}", FISettingsFileInfo.FullName))
					Return FISettingsFileInfo.FullName
				Else
					System.Diagnostics.Trace.WriteLine(String.Format("sCSVSettingsFilenane - {0}",
																												LocalApplicationDataDirectoryFilename))
					r = LocalApplicationDataDirectoryFilename
				End If

			Catch ex As Exception
				' The warning uses the method name as its caption. r is still Nothing at this
				' point, so the caller receives Nothing.
				System.Windows.MessageBox.Show(ex.Message, MethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
			End Try
			Return r
		End Function

#Region "ConfigFile by user changes in oCSVSettings"

		''' <summary>
		''' Creates or overwrites the file. Only public read/write properties are written, so the
		''' values saved are what the getters return. Read-only properties such as SelectedCulture,
		''' CutoffDistanceForPlungedHoles and IsTELRILIN are not saved, and neither is MirrorLayers,
		''' which is marked XmlIgnore.
		''' </summary>
		Public Sub XMLSerialize(ByVal Dateiname As String)
			' The serializer is built for the concrete type, so it writes every public read/write
			' property that is not marked XmlIgnore, with each element named after its property.
			Dim mySerializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(oCSVSettings))
			' StreamWriter creates the file or truncates an existing one. Exceptions, for example
			' from a missing folder, are not caught here and reach the caller, or the inner
			' handler in XmlDeserialize.
			Using myWriter As New StreamWriter(Dateiname)

				mySerializer.Serialize(myWriter, Me)
				myWriter.Flush()
				myWriter.Close()
			End Using

		End Sub

		''' <summary>
		''' Always returns an instance: the loaded settings, or a default-constructed one when the
		''' name is empty, the file does not exist or reading fails. When reading fails it also
		''' tries to replace the file with those defaults.
		''' </summary>
		Public Shared Function XmlDeserialize(ByVal Dateiname As String) As oCSVSettings
			Dim FIS As New oCSVSettings()
			Dim FI As FileInfo = Nothing
			Dim ConfigTyp As Type
			Dim mySerializer As System.Xml.Serialization.XmlSerializer = Nothing
			Dim myReader As StreamReader = Nothing
			Try
				' An empty or Nothing name, such as a Nothing result from GetFilename, returns the
				' defaults without touching the disk.
				If String.IsNullOrEmpty(Dateiname) Then
					Return FIS
				End If

				ConfigTyp = GetType(oCSVSettings)
				Dim s As String = ConfigTyp.FullName

				mySerializer = New System.Xml.Serialization.XmlSerializer(ConfigTyp)
				FI = New FileInfo(Dateiname)
				' When the file is missing nothing is written here, so the defaults reach disk
				' only once a caller saves them.
				If FI.Exists Then
					myReader = New StreamReader(Dateiname)
					' Malformed XML or an unrecognized enum name makes Deserialize throw, so
					' control moves to the handler before FIS is reassigned.
					FIS = TryCast(mySerializer.Deserialize(myReader), oCSVSettings)
				End If

			Catch ex As Exception
				' FIS still holds the default instance at this point. The unreadable file is
				' closed, deleted and rewritten with defaults, so the next load succeeds and the
				' caller receives those same defaults. Any failure during this recovery only shows
				' a warning.
				Try
					myReader.Close()
					FI.Delete()
					FIS.XMLSerialize(Dateiname)
				Catch ex2 As Exception
					System.Windows.MessageBox.Show(ex2.Message _
																				&  vbCrLf & vbCrLf _
																				& Dateiname, "oCSVSettings  - XmlDeserialize()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
				End Try

			Finally
				mySerializer = Nothing
				' The handler may already have closed the reader; closing it again has no further
				' effect.
				If myReader IsNot Nothing Then myReader.Close()
			End Try


			Return FIS

		End Function

#End Region

#End Region

#End Region
	End Class

End Namespace
