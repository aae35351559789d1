''' <summary>
''' Three named choices with fixed values 0, 1 and 2, keeping stored numbers stable.
''' </summary>
Public Enum ENUM_EINSTELLPUNKTE_SCHREIBEN
    MIT_AUSRICHTUNG = 0
    OHNE_AUSRICHTUNG = 1
    MIT_ALGCOMMAND_AUSRICHTUNG = 2
End Enum
