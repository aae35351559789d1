''' <summary>
''' The command types that the import of the plan comment checks: the IMPORT group and the
''' comment commands that follow it.
''' </summary>
Public Enum COMMANDTYPE
    GROUP = PCDLRN.OBTYPE.OB_GROUP
    COMMENT = PCDLRN.OBTYPE.COMMENT
End Enum
