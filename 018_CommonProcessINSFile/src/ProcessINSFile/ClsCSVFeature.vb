Imports System.Collections.ObjectModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.Math.MathConversion
Imports Common.Math.SOLLETIX
Imports System.Drawing
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.SerializableCommentClasses
Imports IppDMSServiceLibraryNS
Imports PCDLRN
Imports System.Runtime.CompilerServices
Imports Common.Localization.Resources.Translations
Imports Common.ProcessIPDFile


Namespace ProcessINSFile

    <Serializable>
    Partial Public Class ClsCSVFeature
        Implements ICloneable
        Implements INotifyPropertyChanged
        Implements ICSVFeature

        Private selectedValue As Object
        ''' <summary>
        ''' These command fields carry no NonSerialized attribute. Field-based serialization
        ''' includes them, so their type has to be serializable as well.
        ''' </summary>
        Private _Command_WriteVectorPointsToPCD As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_RemoveVectorPointsFromPCD As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_ExecuteRelayCommand As Common.BasisKlassen.RelayCommand.RelayCommand

        ''' <summary>
        ''' Shared, so one value serves every instance of the class at once. A search that sets it
        ''' has to finish before another search sets it, or both will read the later value.
        ''' </summary>
        <NonSerialized>
        Private Shared i_IDToFind As String

        Public Event EventTrackIsAlreadyPresent As ICSVFeature.EventTrackIsAlreadyPresentEventHandler Implements ICSVFeature.EventTrackIsAlreadyPresent

        ''' <summary>
        ''' Fixed text that is not derived from the type. Renaming the class does not update it.
        ''' </summary>
        Private Const ConstClassName As String = "ClsCSVFeature"
        ''' <summary>
        ''' Fields marked NonSerialized are skipped when the instance is serialized. On a
        ''' deserialized copy they come back as Nothing, zero or False until they are assigned
        ''' again. The same holds for every NonSerialized member below.
        ''' </summary>
        <NonSerialized> Protected _Schreibe As ClsSchreibeNachPCD

        ''' <summary>
        ''' Hidden from debugger variable windows. Inspect the value through WrappedPOPunkt, which
        ''' returns this same field.
        ''' </summary>
        <NonSerialized> <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _WrappedPOPunkt As ClsCommandWrapper

        ''' <summary>
        ''' Wrapped POPunkt-Klasse
        ''' </summary>
        Public Property WrappedPOPunkt As ClsCommandWrapper
            Get
                Return _WrappedPOPunkt
            End Get
            Set(value As ClsCommandWrapper)
                _WrappedPOPunkt = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the debugger in the same way. WrappedCmd returns this same field.
        ''' </summary>
        <NonSerialized> <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _WrappedCmd As ClsCommandWrapper

        ''' <summary>
        ''' Wrapped CMD-Klasse
        ''' </summary>
        Public Property WrappedCmd As ClsCommandWrapper
            Get
                Return _WrappedCmd
            End Get
            Set(value As ClsCommandWrapper)
                _WrappedCmd = value
            End Set
        End Property

        <NonSerialized> Private _Hitpattern As ClsHitPattern

        Protected Property AvailableESFOptical As AvailableESF
#Region "Bitmask Dictionaries for CSV & IPD Import to PCD"

        <NonSerialized> <Browsable(False)> Protected _CSVSettings As oCSVSettings
        Protected Property ParentDistOrSymOPR As CSV_OPR
        ''' <summary>
        ''' This points at another feature of the same class. Serializing this instance carries that
        ''' feature along with it.
        ''' </summary>
        Protected Property SectionCutPlane As ClsCSVFeature
        ''' <summary>
        ''' Controls the swapping between ReplaceByFeature and Customer Defined Postprocessor Commands
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property IsInReplaceByFeatureMode As Boolean
        Protected Property WinkelToRotateToForStandardParts As Double
        Protected Property ParentCSV_SET As CSV_SET
#End Region

#Region "String Properties"
        Protected Property CSVInputLine As String 'Rohdaten direkt nach dem einlesen
        Protected Property CSVInputLines As List(Of String)
        Protected Property CSVFileName As String
        Protected Property PartProgramList As List(Of String)

#End Region

        Protected Property CSVFullFileName As String

        ''' <summary>
        ''' These integer positions start at 0 until they are assigned. Since 0 is also a valid
        ''' position, it cannot on its own show that the feature was never located in the file.
        ''' </summary>
        Protected Property LineNumberInCSVFile As Integer
        Protected Property IndexInCSVFile As Integer
        Protected Property NewCSVFeatureName As String

        Protected Property MST As oCSV_MST
        Protected Property TXT As CSV_TXT
        Protected Property TG As CSV_TG
        Protected Property OutputFlags As TG_OutputFlags
        Protected Property TOL As CSV_TOL
        Protected Property OPR As CSV_OPR
        Protected Property MP As String
        Protected Property IsSetMember As Boolean
        Protected Property IsKonturPunkt As Boolean
        Protected Property IsLangesLangloch As Boolean
        Protected Property IsLangesRechteckloch As Boolean
        Protected Property IsDurchmesserGGZehn As Boolean
        Protected Property IsMarkedForMirror As Boolean

        <Browsable(False)>
        Protected Property IsIXVIVANMeasuredFeature As Boolean
        Protected Property IsUpdateInCADCoordinates As Boolean

        'Property Normteil can be changed in regard of surface inspection
        Protected Property Normteil As Normteil
        Protected Property ReasonWhyTheCSVFeatureDidntImport As String

        Protected Property RowIndexInGrid As Integer
        Protected Property TELRILIN_ZZ As TELRILIN_ZZ
        Protected Property MissingReferenceFeatures As MissingReferenceFeatures

        Protected Property XMLPostfix As String
        <NonSerialized>
        Private _FeatureLabel As ClsFeatureLabel

        Protected _PCDFeatureType As OBTYPE

        Protected Property CSVFeatureName As String
        Protected Property CSVFeatureType As String
        Protected Property FeatureData As MathData


        Private i_ActArm As Integer

        <NonSerialized> Private _Command_CreateHitPattern As nRelayCommand.RelayCommand
        <NonSerialized> Private _Command_ExamineIG As nRelayCommand.RelayCommand


        ''' <summary>
        ''' New postprocessor X coordinate from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property X As String

        ''' <summary>
        ''' New postprocessor Y coordinate from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Y As String

        ''' <summary>
        ''' New postprocessor Z coordinate from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Z As String

        ''' <summary>
        ''' New postprocessor I vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property I As String

        ''' <summary>
        ''' New postprocessor J vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property J As String

        ''' <summary>
        ''' New postprocessor K vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property K As String

        ''' <summary>
        ''' New postprocessor variable FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Attr1 As String

        ''' <summary>
        ''' New postprocessor variable FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Var1 As String

        ''' <summary>
        ''' Var2 is text like Var1. Every coordinate, vector component and variable in this group is
        ''' stored as the text read from the list. Each value has to be parsed before any
        ''' arithmetic.
        ''' </summary>
        Protected Property Var2 As String

        ''' <summary>
        ''' New postprocessor I1 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property I1 As String

        ''' <summary>
        ''' New postprocessor J1 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property J1 As String

        ''' <summary>
        ''' New postprocessor K1 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property K1 As String

        ''' <summary>
        ''' New postprocessor Orient vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Orient As String

        Protected Property TOLName As String

        Protected Property Layer As String

        ''' <summary>
        ''' New postprocessor Thick vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Thick As String

        ''' <summary>
        ''' New postprocessor ZGS vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property ZGS As String

        ''' <summary>
        ''' New postprocessor Rad FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Rad As String

        Protected Property TXTName As String

        ''' <summary>
        ''' New postprocessor MST FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property MSTName As String

        ''' <summary>
        ''' New postprocessor MST FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property FlangeRadius As String

        ''' <summary>
        ''' New postprocessor MST FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property FlangeHeight As String


        ''' <summary>
        ''' Lanromex ID
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlIgnore>
        Protected Property LanromexIDAttributes As ClsLanromexIDAttributes
        ''' <summary>
        ''' XmlIgnore affects only XmlSerializer. Under the Serializable attribute, these members
        ''' are still written with the instance, because field-based serialization does not look at
        ''' XmlIgnore.
        ''' </summary>
        <XmlIgnore>
        Protected Property TorlaRiaIDAttributes As oTorlaRiaIDAttributes
        <XmlIgnore>
        Protected Property IXVIVANAttributes As ClsIXVIVANAttributes
        <XmlIgnore>
        Protected _TELRILINAttributes As ClsTELRILINAttributes
        <XmlIgnore>
        Protected _NorralorAttributes As oNORRALORAttributes


        ''' <summary>
        ''' New postprocessor I2 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property I2 As String

        ''' <summary>
        ''' New postprocessor J2 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property J2 As String

        ''' <summary>
        ''' New postprocessor K2 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property K2 As String

        ''' <summary>
        ''' New postprocessor I vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property IUnflipped As String

        ''' <summary>
        ''' New postprocessor J vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property JUnflipped As String

        ''' <summary>
        ''' New postprocessor K vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property KUnflipped As String

        ''' <summary>
        ''' New postprocessor I1 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property I1Unflipped As String

        ''' <summary>
        ''' New postprocessor J1 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property J1Unflipped As String

        ''' <summary>
        ''' New postprocessor K1 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property K1Unflipped As String

        ''' <summary>
        ''' New postprocessor I2 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property I2Unflipped As String

        ''' <summary>
        ''' New postprocessor J2 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property J2Unflipped As String

        ''' <summary>
        ''' New postprocessor K2 vector from FidesListe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property K2Unflipped As String

        ''' <summary>
        ''' This numeric vector sits beside the text components IUnflipped, JUnflipped and
        ''' KUnflipped. These declarations do not link them, so changing one does not change the
        ''' other.
        ''' </summary>
        Protected _VectorUnflipped As Vektor3

        Protected Property MeasuringTask As String
        Protected Property DirectionOfCheck As String


        ''' <summary>
        ''' Property set during set the extension strategy, when 2 features will be joined together, to allow creation of a symmetrical feature
        ''' later
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Property IsSymmetriepunktFeature As Boolean

        <Browsable(False)>
        Public Property SymmetriepunktIndex As Integer


        ''' <summary>
        ''' True, if the feature was already written to the pcd.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Property IsWrittenAlready As Boolean

        Private _IsFeatureWrittenAsPCDAutoFeature As Boolean

        Public Property IsSymmetrical As Boolean

        <Browsable(False)>
        Public Property IsReferencedByZZ As Boolean

        ''' <summary>
        ''' Nothing until assigned, even while IsReferencedByZZ is True. The flag and the list are
        ''' separate members and are not kept in step by these declarations.
        ''' </summary>
        Public Property ReferencedZZCSVFeatures As List(Of ICSVFeature)

        ''' <summary>
        '''  True if the segment vector was flipped else false. This is necessary to get the correct distance between the parallel lines in the circle segment
        '''  measuring tasks
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsFlipped As Boolean

        ''' <summary>
        ''' Gets or Sets MeasureDepth. Used to enter the value into TOL-MS string.
        ''' </summary>
        ''' <value>TOL-MS-ZMESS values</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Property MeasureDepth As Double

        Public Property MeasureDepth_LageErkennung As Double

        ''' <summary>
        ''' Gets or Sets Spacer. Used to enter the value into TOL-MS string.
        ''' </summary>
        ''' <value>TOL-MS-Spacer values</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Property MeasureSpacer As Double

        Private _IsPresentButNotInActivePP As Boolean
        Private _IsAlreadyPresentInPP As Boolean

        Public Property IsAlreadyPresentPartially As Boolean

        Public Property IsIncompletelyDefined As Boolean

        Public Property IsNormteilMissing As Boolean

        ''' <summary>
        ''' Es wird geprüft, ob und welche Features zum Löschen markiert werden.
        ''' Diese Markierung wird im Property IsDeletionCandidate der NameOfFeature-Features gespeichert.
        ''' </summary>
        ''' <value>Boolean</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property IsDeletionCandidate As Boolean


        Public Property IsVectorPointAlreadyPresentInPP As Boolean

        Public Property IsPOVectorPointInsideAlignmentLoop As Boolean

        Public Property IsNebenRPS As Boolean

        Public Property IsRPS As Boolean


        Public Property IsMarkedForMirrorButExistsAlreadyInCSVList As Boolean


        Protected Property IsMarkedToReplaceWithATKFeature As Boolean

        Protected Property IsMeasuredAsLaserFeature As Boolean


        Protected Property IsFoundInPPButNotPresentInCSVList As Boolean

        Public Property IsPresentInCSVMoreThanOnce As Boolean

        Public Property IsHole As Boolean

        Public Property AlnAxis As MELBERENAlnAxis

        Public Property IsMirroredAlready As Boolean


        ''' <summary>
        ''' The arm that measures the feature.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ArmAssignment As ENUM_ARMASSIGNMENT

        ''' <summary>
        ''' Starts at 0 until assigned. A 0 here does not by itself show that the feature was found
        ''' in the part program.
        ''' </summary>
        Public Property LineNumberInPP As Integer

        Public Property IsMeasuredAsFeatureInsideAContourPoint As Boolean


        Protected Property IsMarkedForWriteIt As Boolean

        Protected Property IsMarkedForFlipVector As Boolean

        ''' <summary>
        ''' The type of move that will be undertaken
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property AutoMoveType As ENUM_AUTOMOVE

        Public Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean

        ''' <summary>
        ''' True, wenn das Element geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeFeature As Boolean


        ''' <summary>
        ''' True, wenn die ID geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_ID As Boolean


        ''' <summary>
        ''' True, wenn die referenzierte Ebene und/oder die Referenzierte Dimension sichbar geändert wurden.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_ReferencedPlane As Boolean

        ''' <summary>
        ''' True, wenn die Dimensions-ID geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_DimensionID As Boolean


        ''' <summary>
        ''' Reason why the ID Changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_ID_Reason As List(Of String)

        ''' <summary>
        ''' True, wenn das Normteil (des Features) geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_Normteil As Boolean


        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_X_Reason As List(Of String)

        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_Y_Reason As List(Of String)

        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_Z_Reason As List(Of String)

        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_I_Reason As List(Of String)

        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_J_Reason As List(Of String)

        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_K_Reason As List(Of String)

        ''' <summary>
        ''' This auto-property starts as Nothing, like every reason list in this class. Code that
        ''' records a reason has to create the list before calling Add. Readers have to allow for
        ''' Nothing as well as for an empty list.
        ''' </summary>
        Public Property IsChangeOn_I1_Reason As List(Of String)

        Public Property IsChangeOn_J1_Reason As List(Of String)

        Public Property IsChangeOn_K1_Reason As List(Of String)


        Public Property IsChangeOn_I2_Reason As List(Of String)

        Public Property IsChangeOn_J2_Reason As List(Of String)

        Public Property IsChangeOn_K2_Reason As List(Of String)

        ''' <summary>
        ''' True, wenn die X Koordinate geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_X As Boolean


        ''' <summary>
        ''' True, wenn die Y Koordinate geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_Y As Boolean


        ''' <summary>
        ''' True, wenn die Z Koordinate geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_Z As Boolean


        ''' <summary>
        ''' True, wenn die I Komponente des 3-Tuples geändert wurde.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_I As Boolean

        ''' <summary>
        ''' Works like IsChangeOn_I: it is True once the component has changed. The matching reason
        ''' list is declared above.
        ''' </summary>
        Public Property IsChangeOn_J As Boolean


        Public Property IsChangeOn_K As Boolean


        ''' <summary>
        ''' The second and third vectors (I1/J1/K1 and I2/J2/K2) are tracked per component in the
        ''' same way, each with its own reason list.
        ''' </summary>
        Public Property IsChangeOn_I1 As Boolean


        Public Property IsChangeOn_J1 As Boolean


        Public Property IsChangeOn_K1 As Boolean


        Public Property IsChangeOn_I2 As Boolean


        Public Property IsChangeOn_J2 As Boolean


        Public Property IsChangeOn_K2 As Boolean


        ''' <summary>
        ''' There are five upper tolerance items, numbered from 1. Each flag is set independently of
        ''' the others. Each pairs with the IsChangeOn_UpTolItem_n_Reason list of the same number
        ''' below.
        ''' </summary>
        Public Property IsChangeOn_UpTolItem_1 As Boolean


        Public Property IsChangeOn_UpTolItem_2 As Boolean


        Public Property IsChangeOn_UpTolItem_3 As Boolean


        Public Property IsChangeOn_UpTolItem_4 As Boolean


        Public Property IsChangeOn_UpTolItem_5 As Boolean


        Public Property IsChangeOn_UpTolItem_1_Reason As List(Of String)

        Public Property IsChangeOn_UpTolItem_2_Reason As List(Of String)

        Public Property IsChangeOn_UpTolItem_3_Reason As List(Of String)

        Public Property IsChangeOn_UpTolItem_4_Reason As List(Of String)

        Public Property IsChangeOn_UpTolItem_5_Reason As List(Of String)


        ''' <summary>
        ''' The five lower tolerance items follow the same layout. Each flag pairs with the
        ''' IsChangeOn_LoTolItem_n_Reason list of the same number.
        ''' </summary>
        Public Property IsChangeOn_LoTolItem_1 As Boolean


        Public Property IsChangeOn_LoTolItem_2 As Boolean


        Public Property IsChangeOn_LoTolItem_3 As Boolean


        Public Property IsChangeOn_LoTolItem_4 As Boolean


        Public Property IsChangeOn_LoTolItem_5 As Boolean


        Public Property IsChangeOn_LoTolItem_1_Reason As List(Of String)

        Public Property IsChangeOn_LoTolItem_2_Reason As List(Of String)

        Public Property IsChangeOn_LoTolItem_3_Reason As List(Of String)

        Public Property IsChangeOn_LoTolItem_4_Reason As List(Of String)

        Public Property IsChangeOn_LoTolItem_5_Reason As List(Of String)

        ''' <summary>
        ''' Reason why T1 was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_T1_Reason As List(Of String)

        ''' <summary>
        ''' Reason why T2 was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_T2_Reason As List(Of String)

        ''' <summary>
        ''' Reason why T3 was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_T3_Reason As List(Of String)


        ''' <summary>
        ''' T1 to T3 each pair with the reason list of the same name declared above. The flag and
        ''' the list are set separately.
        ''' </summary>
        Public Property IsChangeOn_T1 As Boolean


        Public Property IsChangeOn_T2 As Boolean


        Public Property IsChangeOn_T3 As Boolean


        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_Thick_Reason As List(Of String)

        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_VAR1_Reason As List(Of String)


        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_VAR2_Reason As List(Of String)

        ''' <summary>
        ''' Reason why the Feature was changed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangeOn_Rad_Reason As List(Of String)


        Public Property IsChangeOn_VAR1 As Boolean


        Public Property IsChangeOn_VAR2 As Boolean


        Public Property IsChangeOn_Thick As Boolean


        Public Property IsChangeOn_Rad As Boolean


        ''' <summary>
        ''' RMEAS and Skip have no reason list of their own. Only the flag records the change.
        ''' </summary>
        Public Property IsChangeOn_RMEAS As Boolean


        Public Property IsChangeOn_Skip As Boolean


        Public Property IsChangeOn_InternalRMEASFeatureID As Boolean


        ''' <summary>
        ''' Unlike the other reasons, this is a single String. Assigning a new reason replaces the
        ''' previous one instead of appending to it.
        ''' </summary>
        Public Property IsChangeOn_InternalRMEASFeatureID_Reason As String


        Public Property IsChangeOn_FidesLines As Boolean


        Public Property IsChangeOn_FidesLines_Reason As List(Of String)

        ''' <summary>
        ''' Soll-Vector eines Features, so wie sie später in das PP geschrieben werden
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property ReportVectorSoll As Vektor3

        ''' <summary>
        ''' The vector not in the CAD coordinates (if flipped, else it is the same) which are needed to
        ''' configure in the pcd, a line feature for example.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property UnflippedSurfaceVector As Vektor3

        ''' <summary>
        ''' Nothing until assigned. Each entry is a part-program Command object.
        ''' </summary>
        Protected Property TransOffset_List As List(Of Command)

        ''' <summary>
        '''The last thickness offset written to the pcd feature
        ''' needed, since the thickness has to be set and unset
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property ThicknessOffsetWritten As Double


        Protected Property PCDDimensionID As String
        ''' <summary>
        ''' The recall command and its ID are separate members. Setting one does not set the other.
        ''' </summary>
        Protected Property RecallAlignmentCommand As Command
        Protected Property RecallAlignmentID As String
        Protected Property RRSAlignmentFeature As o321AlignmentFeature


        ''' <summary>
        ''' Vorgabe als wie das Feature geschrieben werden soll.
        ''' Siehe Enum ENUM_WrtieMode
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property WritePOPointCase As ENUM_WRITEPOPOINTCASE

        ''' <summary>
        ''' Wird zur Bestimmung der ID des zugehörigen Punktes innerhalb eines OPR Befehls benötigt.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property IDOfOPRForPOPunktInAlignment As String

        ''' <summary>
        ''' No auto-property in this class can raise this event, since an auto-property has no
        ''' setter body. The two wrapper properties assign their field without raising it either. A
        ''' binding to any of them only sees a new value when the view reads the property again.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    End Class

End Namespace
