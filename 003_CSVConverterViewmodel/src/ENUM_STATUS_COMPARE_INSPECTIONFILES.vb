''' <summary>
''' Lists outcomes of comparing inspection-file entries: unknown, missing from the other list, or
''' present with a difference.
''' </summary>
Public Enum ENUM_STATUS_COMPARE_INSPECTIONFILES
    IS_UNKNOWN
    IS_MISSING_IN_OTHER_LIST
    IS_PRESENT_BUT_DIFFERENCE_DETECTED
End Enum
