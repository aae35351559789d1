''' <summary>Which side of the reference a distance filter keeps.</summary>
Public Enum ENUM_DISTANCE_FILTER
    OFF
    POS
    NEG
    BOTH
    by_range
End Enum

''' <summary>How the last reading of a routine's commands ended.</summary>
Public Enum ENUM_MESSPROGRAMME_EINLESEN
    UNBEKANNT
    ERFOLGREICH
    ABGEBROCHEN
End Enum
