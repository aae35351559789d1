''' <summary>
''' Enumerations shared by the import code. ENUM_TYPE relies on implicit numbering from 0, as its
''' trailing comments show (CIRCLE 4 through DIMENSION_ANGLE 22). VW_CONTOURPOINT therefore has the
''' value 23, VW_DH 24, VW_CA 25, VW_GA 26 and COMMENT 27, and inserting or reordering members
''' shifts every later value. IPlanCommand exposes an ENUM_TYPE value as IType. The enums in the
''' ProcessINSFile namespace cover alignment kinds, import sources, import results, arm assignment
''' and classification codes.
''' </summary>
Public Enum ENUM_MERKMALTYP
    POSITION
    DISTANZ
    SYMMETRIE
    UNBEKANNT
End Enum
Public Enum ENUM_TYPE
    POINT
    EDGEPOINT
    LINE
    PLANE
    CIRCLE      '4
    CYLINDER    '5
    SPHERE      '6
    SQSLOT      '7
    RDSLOT      '8
    CONE        '9
    ELLIPSE     '10
    CORNERPOINT '11
    ANGLEPOINT  '12
    NTSLOT      '13
    POLYGON     '14
    FLUSHGAP    '15
    GENERIC_FEATURE '16
    CFEAT           '17
    CFEAT_MID       '18
    CFEAT_PROJ      '19
    DIMENSION_LOCATION '20
    DIMENSION_DISTANCE '21
    DIMENSION_ANGLE '22

    VW_CONTOURPOINT

    VW_DH
    VW_CA
    VW_GA
    COMMENT
End Enum
Public Interface IPlanCommand
    ReadOnly Property IType As ENUM_TYPE

End Interface
Namespace ProcessINSFile
    Public Enum ENUM_ALGN_TYPE
        IS_ONE_ROTOFFSET
        IS_ONE_TRANS
        IS_NOMINAL_SHIFT
        IS_ONE_TRANSOFFSET
        HAS_TRANS_ALIGNMENT
        HAS_ROTATE_ALIGNMENT
        IS_LEVEL_FEATURE_AND_ONE_ORIGIN
        IS_SLOT_ALIGNMENT
        IS_ONE_LEVEL_FEATURE
        NONE
    End Enum

    Public Enum ENUM_IMPORT_FROM
        UNDEFINED
        BMWIPP
        IPPDMS
        EWIKON_CSV

    End Enum

    Public Enum ENUM_IMPORT_ERRORS
        LEFT_FEATURES_FOUND
        NO_ERRORS_FOUND
    End Enum
    Public Enum ENUM_ARMASSIGNMENT
        ARM1
        ARM2
        BOTHARMS
        NOTDEFINED
    End Enum
    Public Enum ENUM_K2005
        NONE
        NOTUSED_1
        IC
        SC
        CC
    End Enum
    Public Enum ENUM_K2006
        NONE
        CTQ
    End Enum
    Public Enum ENUM_K2434
        NONE
        BC
    End Enum

End Namespace
