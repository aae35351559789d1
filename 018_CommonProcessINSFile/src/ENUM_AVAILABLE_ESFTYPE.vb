''' <summary>
''' Type of an AvailableESF entry; InitNew assigns every value except NONE.
''' </summary>
Public Enum ENUM_AVAILABLE_ESFTYPE
    NONE
    POINT
    CONTOURPOINT
    HOLE
    STANDARDPART
End Enum
