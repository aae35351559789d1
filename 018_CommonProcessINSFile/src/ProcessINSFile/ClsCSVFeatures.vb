#Region "Option/Imports"
Option Explicit On
Option Strict On
Option Infer On

Imports Common.BasisKlassen.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Math.VectorMath
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessINSFile.ProcessINSFile.ExceptionClasses
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.SerializableCommentClasses.Nominal
Imports Common.SerializableCommentClasses.PCDMIS
Imports Common.WpfCustomControlLib.ClsWindowPositionAndSize
Imports IppDMSServiceLibraryNS
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
#End Region

Namespace ProcessINSFile

    ''' <summary>
    ''' [Serializable]
    ''' Container for features parsed from a CMM export file and
    ''' positional, reference-plane, ID and feature book-keeping used by the im- and export-modules
    ''' </summary>
    <Serializable()>
    Partial Public Class ClsCSVFeatures
        Inherits ObservableCollection(Of ClsCSVFeature)

        ''' <summary>
        ''' ReadOnly only fixes the reference after construction. The feature object it points to
        ''' can still be changed.
        ''' </summary>
        Private ReadOnly _AutoFeature As ClsCSVFeature
        ''' <summary>All Features from CSV-File which could not be imported</summary>
        Public allNONFeatures As ArrayList
        Private Const ConstClassName As String = "ClsCSVFeatures"

        ''' <summary>
        ''' These are plain public fields. Assigning a new list to one raises no PropertyChanged.
        ''' Only adding, removing or replacing items of this ObservableCollection itself raises
        ''' CollectionChanged for bindings.
        ''' </summary>
        Public allSymmetriePunkte As List(Of oCSVSymmetriePunkt)
        ''' <summary>
        ''' Liste mit allen nicht supporteten CMM Befehlen
        ''' </summary>
        Public MyNotSupportedCommands As List(Of oNotSupportedCommand)
        ''' <summary>
        ''' Eine Liste aller TG Kommandos
        ''' </summary>
        Public allTGCommands As List(Of CSV_TG)
        ''' <summary>
        ''' Eine Liste aller Notiz Kommandos
        ''' </summary>
        Public allTXTCommands As List(Of CSV_TXT)
        ''' <summary>
        ''' Eine Liste aller Toleranz Kommandos
        ''' </summary>
        Public allTOLCommands As List(Of CSV_TOL)
        ''' <summary>
        ''' Eine Liste aller MST Kommandos
        ''' </summary>
        Public allMSTCommands As List(Of oCSV_MST)
        ''' <summary>
        ''' Eine Liste aller RSY Kommandos
        ''' </summary>
        Public allRSYCommands As List(Of CSV_RSY)
        ''' <summary>
        ''' Eine Liste aller RFT Kommandos
        ''' </summary>
        Public allRFTCommands As List(Of CSV_RFT)
        ''' <summary>
        ''' Eine Liste aller RPT Kommandos
        ''' </summary>
        Public allRPTCommands As List(Of CSV_RPT)
        ''' <summary>
        ''' Eine Liste aller ALG Kommandos
        ''' </summary>
        Public allALGCommands As List(Of CSV_ALG)
        ''' <summary>
        ''' Eine Liste aller SET Kommandos
        ''' </summary>
        Public allSETCommands As List(Of CSV_SET)

        ''' <summary> Liste der MST bei denen noch nicht unterstütze Merkmale aufgetreten sind </summary>
        Public allNotYetSupportedMST As List(Of oCSV_MST)
        ''' <summary> Liste der ParameterName, ParameterValue Paare die Nicht unterstützten Merkmalen zugeordnet sind.</summary>
        Public allNotYetSupportedParamValue As List(Of oParamPair)
        Public IncompleteMSTCommands As List(Of oCSV_MST)

        ''' <summary>Eine Liste aller unterstützten Operationen die ein Verweismerkmal haben, welches nicht in der Featureliste vorhanden ist (kann aufritten, falls CSV Datei durchlauf unterbrch wurd, weil zu viele Maßtexte vorhanden waren)</summary>
        Public IncompleteOPRCommands As List(Of CSV_OPR)
        ''' <summary>Eine Liste der OPR Operationen bei denen mindestens ein Verweismerkmal nicht in der CSV Datei existiert</summary>
        Public MissingReferenceFeaturesInOPRCommands As List(Of CSV_OPR)
        ''' <summary>Liste der nicht in der CSVDatei vorhandenen verweismerkmale</summary>
        Public MissingReferenceFeatures As List(Of ClsCSVFeature)
        ''' <summary>Liste der FEAT und DIMA Kommandos die keinen Parameter x,y,z haben oder nur der Richung dx dy dz enthalten </summary>
        Public MissingParametersForStandartPart As List(Of ClsCSVFeature)

        ''' <summary>Eine Liste aller importierten Maßtexte, die bereits in der Meßplandatei vorhanden sind</summary>
        <NonSerialized>
        Public FeaturesThatExistsAlreadyInPP As CollectionOfCSVFeatureThatExistsAlreadyInPP
        ''' <summary>Eine Liste aller CSV Operationen OPR Maßtext die Erweiterte Regel 7 oder 8 haben</summary>
        Public DimensionCommandsWithUnsupportedERules As List(Of CSV_OPR)
        ''' <summary>Liste der PCDMIS (sub)Gruppen und NEST Kommandos, welche importiert wurden. Wird genutzt um in ApplyFeatureSetting die Kinder einzufügen</summary>
        Public XMLHealingList_Groups As List(Of PCDMISGroup)

        ''' <summary>
        ''' Liste der IDs von vorhanden Merkmalen im aktuellen PP
        ''' </summary>
        Public IDsOfCSVFeaturesInCurrentPP As List(Of String)

        Public allCSVFeaturesThatDidNotImport As List(Of ClsCSVFeature)
        ''' <summary>kann als Puffer verwendet werden</summary>
        Private i_IDToFind As String
        ''' <summary>
        ''' Der Auftraggeber, wird aus dem Kopf der CSV Datei ermittelt, der Name muß so wie in diesem String steht in der Erstellinformation vorhanden sein.
        ''' </summary>
        Public SelectedCompany As String
        Public IsUserAskingToAddTipCommands As Boolean
        Public i_BenoetigteNormteile As List(Of NormteilBenoetigt)
        Public BenoetigteNormteile As Normteile
        Public VorhandeneNormteile As Normteile
        Public ZugewieseneNormteile As Normteile

        Private ReadOnly bIPDFileWasReadAlready As Boolean


        ''' <summary>
        ''' Liste aller gespiegelten OPRs
        ''' </summary>
        Private ReadOnly i_ListOfMirroredOPRs As List(Of CSV_OPR)


        Public MissingFeaturesInCSVFilesList As List(Of String)

        Public DuplicateFeaturesInCSVFilesList As List(Of String)

        ''' <summary>
        ''' Dictionary keys are unique. Add with a key already present throws ArgumentException,
        ''' while the indexer silently overwrites the earlier entry.
        ''' </summary>
        Public DuplicateFeaturesDictionary As Dictionary(Of Integer, ICSVFeature)

        ''' <summary>
        ''' Feature IDs are compared case-sensitively with the default comparer, so IDs differing
        ''' only in case count as separate keys.
        ''' </summary>
        Public FeaturesDictionary As Dictionary(Of String, ICSVFeature)

        Public FordsOldAssemblyIDs As String()

        Public CSVFileType As ClsExamineInspectionFileFormat

        ''' <summary>
        ''' Skipped on serialization like the other NonSerialized fields, so it holds Nothing after
        ''' a round trip.
        ''' </summary>
        <NonSerialized>
        Public InspectionFiles As ClsInspectionFiles

        Private _EinlesenBMWCSV As ClsEinlesenBMWCSV

        ''' <summary>
        ''' Shared and compiled, so the pattern is built once per process and reused by every
        ''' instance. It is not anchored, so it matches a 14-character run anywhere in a longer
        ''' string. For example, "MLABC1234_LAVA" matches, and so does "xMLABC1234_LAVAx". No
        ''' IgnoreCase option is set, so lowercase letters never match, and the last two characters
        ''' must be exactly "VA".
        ''' </summary>
        Private Shared ReadOnly s_RegexPatternVW As New Regex("[MFQBE][LR][A-Z][A-Z][A-Z]\d\d\d\d[_ZAB][LRVHOU_][ABCDUVWEFGH][V][A]", RegexOptions.Compiled)

    End Class

End Namespace
