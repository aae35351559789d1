''' <summary>
''' Enumerations shared by the inspection-plan readers and writers of this library.
''' </summary>
Namespace Global.Common.CommonEnumerations
    ''' <summary>
    ''' The members are numbered from 0 in declaration order, so NONE is the value of an unset
    ''' field, and inserting a member before the end shifts the numbers of all later members.
    ''' </summary>
    Public Enum ENUM_COMPANIES
        NONE
        UNKOWN
        GENERIC
        IXVIVAN
        IXVIVAN_IPE
        IXVOVIO
        VW
        VW_Wolfsburg
        WOB
        VWSalzgitter
        VWSachsen
        VWBrasilien
        SEAT
        CUPRA
        VALVIVIA
        Valvivia_Ingolstadt
        telrilinValvivia
        TELRILIN
        TELRILIN555
        LANROMEX
        TORLARIA
        GM
        OPEL
        BUICK
        PSA
        Stellantis
        Chrysler
        DAIMLER
        Mercedes_Benz
        Jaguar_Land_Rover
        JLR
        VOLVO
        SAAB
        AIRBUS
        GALVATEC
        DRAVANIX
        Eltavel
        CHN_Allgemein
        SollaviaFromIND
        SiemensMEDC
        LorsavoHHS
        Selbetia
        Alvolor
        ''' <summary>
        ''' The member after this one reuses IXVIVAN's value instead of taking the next number, so a
        ''' value of either name compares equal to both, and ToString of that value may give either
        ''' name.
        ''' </summary>
        PrileNix
        ''' <summary>
        ''' The plant's plans are IXVIVAN plans: the reader started under this name reads their rows
        ''' as IXVIVAN's.
        ''' </summary>
        IXVIVAN_Regensburg = IXVIVAN
    End Enum
    ''' <summary>
    ''' [DEFAULT] is bracketed because Default is a Visual Basic keyword; it is value 0, the value
    ''' of an unset field.
    ''' </summary>
    Public Enum ENUM_OPERATION
        [DEFAULT]
        Read
        Import
        ImportFile
        ImportPP
        ApplicationImportFile
        IMPORTCSVFILES
        ONLY_CREATE_PP
        ONLY_CREATE_POINTLIST
        ONLY_OVERWRITE_MST
        ONLY_OVERWRITE_ROLENAMES
        PITCH
        EINSTELLPUNKT
        IPPDMS_IMPORT
        IPPDMS_REIMPORT
        IPPDMS_UPDATE
        IPPDMS_EXPORT
        PP_DMS_2_IPP_IMPORT
    End Enum
    ''' <summary>
    ''' Numbered 0 to 3 in this order, so STATUS_OK is the value of an unset status.
    ''' </summary>
    Public Enum ENUM_STATUS
        STATUS_OK
        STATUS_MESSAGE
        STATUS_WARNING
        STATUS_ERROR
    End Enum
    ''' <summary>
    ''' Each member names one finding that comes with an ENUM_STATUS level; the first member, value
    ''' 0, is the default.
    ''' </summary>
    Public Enum ENUM_STATUS_TYPE
        STATUS_FEATURE_EXISTS_MORE_THAN_ONCE
        STATUS_LEFTSIDECSVFEATURE_USEDINSIDE_RIGHTSIDEOPERATION
        STATUS_RIGHTSIDECSVFEATURE_USEDINSIDE_LEFTSIDEOPERATION
        STATUS_MANDATORYROLENANE_MISSING
        STATUS_MARKEDFORMIRROR_BUTISINCSVLISTALREADY
        STATUS_MST_MISSINGPARAMETER
        STATUS_REFERENCEFEATURE_MISSING
        STATUS_SELECTED_CSVFILE_DOESNOTMATCHSPECS
        STATUS_STANDARTPART_DEFINED_BY_MST_PARAMETER
        STATUS_STANDARTPART_MISSES_PARAMETER
        STATUS_STANDARTPART_MISSING
        STATUS_TYPENOTYETSUPPORTED
        STATUS_UNSUPPORTED_DIMENSIONAXIS
        STATUS_UNSUPPORTED_IPEFEATURETYPE
    End Enum
    ''' <summary>
    ''' IsNotSupported is value 0, so an unset update case counts as not supported.
    ''' </summary>
    Public Enum ENUM_UPDATE_CASE
        IsNotSupported
        CONVERT_TO_CSV
        IsAutoFeatureByUser
        IsLaserFeatureByUser
        IsCmdIsDCCFeature_CONTACT_VECTOR_POINT_FEATURE
        IsLC
        IsLDUndAlleAnderenStandardparts
    End Enum
    ''' <summary>
    ''' NONE (0) and [DEFAULT] (1) are different values, so an unset field is NONE, not DEFAULT.
    ''' </summary>
    Public Enum ENUM_AUTOMOVE
        NONE
        [DEFAULT]
        BEFORE
        AFTER
        BOTH
        INPUT_Z_PLUS
        INPUT_Z_MINUS
        SPECIAL
    End Enum
    ''' <summary>
    ''' An unset file type is nicht_bekannt (0), which is different from the two members for formats
    ''' that were seen but not recognized.
    ''' </summary>
    Public Enum ENUM_CSVFILE_TYPE
        nicht_bekannt
        unbekanntesFormat
        unbekanntes_CSVFormat_2007
        INSCSV
        FORDINSCSV
        INS_PLCS
        MAPLIST
        MTA
        MTU
        LANROMEX_MMT
        Lanromex_DCA3_Plus_V20
        Lanromex_DCA3_Plus_V20_All_Features
    End Enum
    ''' <summary>
    ''' UNKNOWN is value 0, so an unset ENUM_VWMP is UNKNOWN.
    ''' </summary>
    Public Enum ENUM_VWMP
        UNKNOWN
        CA
        CB
        CD
        CK
        DG
        DH
        DI
        DK
        EG
        EH
        EI
        EK
        GA
        GB
        GD
        GK
        HA
        HB
        HD
        HK
        HM
        IG
        IH
        II
        IK
        LA
        LB
        LC
        LD
        LE
        LF
        LG
    End Enum
    ''' <summary>
    ''' Has only the member NONE, so every ENUM_SCHRITT value in use is 0.
    ''' </summary>
    Public Enum ENUM_SCHRITT
        NONE
    End Enum
    ''' <summary>
    ''' UNBEKANNT (0) is the value of an unset standard-part type.
    ''' </summary>
    Public Enum NORMTEILTYP
        UNBEKANNT
        GEWINDE
        GEWINDESTIFT
        HUTMUTTER
        KEGEL
        KUGEL
        ZYLINDER
        TBOLT
        MST_PARAMETER
    End Enum
End Namespace

Namespace Global.Common.CommonEnumerations
    ''' <summary>
    ''' The language codes that the settings hold as SelectedLanguage.
    ''' </summary>
    Public Class ENUM_LANGUAGE
        ''' <summary>
        ''' Constants on a class instead of an Enum because the values are strings; a Const is
        ''' compiled into the code that uses it, so changing a value needs that code rebuilt.
        ''' </summary>
        Public Const LANG_DE As String = "de"
        Public Const LANG_EN As String = "en"
    End Class
End Namespace
