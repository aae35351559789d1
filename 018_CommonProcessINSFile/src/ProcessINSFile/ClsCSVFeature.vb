' Holds the declared state of a serializable, cloneable feature class that raises property-change
' notifications and implements the ICSVFeature contract. The state is mostly string coordinate and
' direction components, many of them paired with Unflipped counterparts, plus a set of Boolean
' status flags, relay commands and wrapper references. Fields marked NonSerialized are skipped by
' binary serialization, and fields marked XmlIgnore are skipped by XML serialization, so after
' deserializing, those members come back as Nothing or their defaults.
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

        ''' <summary>
        ''' Typed as Object, so it accepts a value of any type, and it has no serialization
        ''' attribute.
        ''' </summary>
        Private selectedValue As Object
        ''' <summary>
        ''' These three commands have no NonSerialized marker, unlike the two nRelayCommand commands
        ''' declared further down.
        ''' </summary>
        Private _Command_WriteVectorPointsToPCD As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_RemoveVectorPointsFromPCD As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_ExecuteRelayCommand As Common.BasisKlassen.RelayCommand.RelayCommand

        ''' <summary>
        ''' Being Shared, this single value is held for all instances rather than per feature.
        ''' </summary>
        <NonSerialized>
        Private Shared i_IDToFind As String

        ''' <summary>
        ''' Implementing the interface's event here means handlers attached through ICSVFeature and
        ''' through this class share one invocation list.
        ''' </summary>
        Public Event EventTrackIsAlreadyPresent As ICSVFeature.EventTrackIsAlreadyPresentEventHandler Implements ICSVFeature.EventTrackIsAlreadyPresent

        Private Const ConstClassName As String = "ClsCSVFeature"
        ''' <summary>
        ''' Protected, so derived classes and other parts of this partial class can reach the
        ''' writer; it is Nothing after deserialization.
        ''' </summary>
        <NonSerialized> Protected _Schreibe As ClsSchreibeNachPCD

        <NonSerialized> <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _WrappedPOPunkt As ClsCommandWrapper

        ''' <summary>
        ''' Wrapped POPunkt-Klasse
        ''' </summary>
        Public Property WrappedPOPunkt As ClsCommandWrapper Implements ICSVFeature.WrappedPOPunkt
            Get
                Return _WrappedPOPunkt
            End Get
            Set(value As ClsCommandWrapper)
                ' Stores the reference as given and raises no PropertyChanged, so bindings are not
                ' told that the wrapper changed.
                _WrappedPOPunkt = value
            End Set
        End Property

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
                ' Like WrappedPOPunkt, this property only passes the field through and sends no
                ' change notification.
                _WrappedCmd = value
            End Set
        End Property

        <NonSerialized> Private _Hitpattern As ClsHitPattern

#Region "Bitmask Dictionaries for CSV & IPD Import to PCD"

        ''' <summary>
        ''' Browsable(False) keeps the settings out of property grids, and NonSerialized leaves them
        ''' empty after deserialization.
        ''' </summary>
        <NonSerialized> <Browsable(False)> Protected _CSVSettings As oCSVSettings
#End Region

#Region "String Properties"
        ''' <summary>
        ''' Despite the region name, the fields below also include Boolean, Integer and Double
        ''' values alongside the string ones.
        ''' </summary>
        Protected _CSVFeatureName As String
        Protected _DirectionOfCheck As String
        Protected _FlangeHeight As String
        Protected _FlangeRadius As String
        ''' <summary>
        ''' Direction components are kept as strings, and each has a matching Unflipped field that
        ''' can hold a second copy of the value.
        ''' </summary>
        Protected _I1 As String
        Protected _I1Unflipped As String
        Protected _I2 As String
        Protected _I2Unflipped As String
        Protected _IUnflipped As String
        Protected _IXVIVANAttributes As ClsIXVIVANAttributes
        Protected _IsAlreadyPresentPartially As Boolean
        Protected _IsDeletionCandidate As Boolean
        Protected _IsFlipped As Boolean
        Protected _IsFoundInPPButNotPresentInCSVList As Boolean
        Protected _IsHole As Boolean
        Protected _IsIncompletelyDefined As Boolean
        Protected _IsMarkedForMirrorButExistsAlreadyInCSVList As Boolean
        Protected _IsMarkedToReplaceWithATKFeature As Boolean
        Protected _IsMeasuredAsLaserFeature As Boolean
        Protected _IsNebenRPS As Boolean
        Protected _IsNormteilMissing As Boolean
        Protected _IsPOVectorPointInsideAlignmentLoop As Boolean
        Protected _IsPresentInCSVMoreThanOnce As Boolean
        Protected _IsRPS As Boolean
        Protected _IsReferencedByZZ As Boolean
        Protected _IsSymmetrical As Boolean
        Protected _IsSymmetriepunktFeature As Boolean
        Protected _IsVectorPointAlreadyPresentInPP As Boolean
        Protected _IsWrittenAlready As Boolean
        Protected _J1 As String
        Protected _J1Unflipped As String
        Protected _J2 As String
        Protected _J2Unflipped As String
        Protected _JUnflipped As String
        Protected _K1 As String
        Protected _K1Unflipped As String
        Protected _K2 As String
        Protected _K2Unflipped As String
        Protected _KUnflipped As String
        Protected _MP As String
        ''' <summary>
        ''' Unlike the coordinate fields, which are strings, the measure depth is stored as a
        ''' Double.
        ''' </summary>
        Protected _MeasureDepth As Double
        Protected _MeasuringTask As String
        Protected _Orient As String
        Protected _Rad As String
        Protected _SymmetriepunktIndex As Integer
        Protected _TOLName As String
        Protected _Thick As String
        Protected _Var1 As String
        Protected _Var2 As String
        Protected _X As String
        Protected _XMLPostfix As String
        Protected _Y As String
        Protected _Z As String
        Protected _ZGS As String

#End Region





        'Property Normteil can be changed in regard of surface inspection


        <NonSerialized>
        Private _FeatureLabel As ClsFeatureLabel

        ''' <summary>
        ''' Uses the OBTYPE enumeration from the imported PCDLRN library and, having no marker, is
        ''' included in serialization.
        ''' </summary>
        Protected _PCDFeatureType As OBTYPE



        ''' <summary>
        ''' An Integer, so it starts at 0 until it is assigned.
        ''' </summary>
        Private i_ActArm As Integer

        ''' <summary>
        ''' Unlike the three commands declared at the top, these two are excluded from binary
        ''' serialization.
        ''' </summary>
        <NonSerialized> Private _Command_CreateHitPattern As nRelayCommand.RelayCommand
        <NonSerialized> Private _Command_ExamineIG As nRelayCommand.RelayCommand

























        ''' <summary>
        ''' XmlIgnore only affects the XML serializer; without NonSerialized, binary serialization
        ''' still includes this field.
        ''' </summary>
        <XmlIgnore>
        Protected _TELRILINAttributes As ClsTELRILINAttributes
        <XmlIgnore>
        Protected _NorralorAttributes As oNORRALORAttributes














        ''' <summary>
        ''' Held as a Vektor3 object rather than as the separate string components used above.
        ''' </summary>
        Protected _VectorUnflipped As Vektor3







        Private _IsFeatureWrittenAsPCDAutoFeature As Boolean








        Private _IsPresentButNotInActivePP As Boolean
        Private _IsAlreadyPresentInPP As Boolean



















































































































































        ''' <summary>
        ''' Because this is an auto-property, its compiler-generated backing field is what gets
        ''' serialized.
        ''' </summary>
        Protected Property RRSAlignmentFeature As o321AlignmentFeature




        ''' <summary>
        ''' Declared to satisfy INotifyPropertyChanged; the two wrapper properties above do not
        ''' raise it.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    End Class

End Namespace
