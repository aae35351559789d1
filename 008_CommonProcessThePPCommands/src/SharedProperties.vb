''' <summary>
''' Shared numeric thresholds and composite format strings: coordinates print right-aligned in nine
''' columns with three decimals, vectors in ten with six, and FORMAT_1 left-aligns text in fifteen.
''' </summary>
Public Class SharedProperties

    Public Shared Property TRESH_NENNWERT_ABSTAND As Double = 0.02
    Public Shared Property TRESH_COORD As Double = 0.001
    Public Shared Property TRESH_VECTOR As Double = 0.00001
    Public Shared Property TRESH_TOLERANZEN As Double = 0.001
    Public Shared Property TRESH_OTHERS As Double = 0.001
    Public Shared Property FORMAT_COORD As String = "{0,9:0.000}"
    Public Shared Property FORMAT_VECTOR As String = "{0,10:0.000000}"
    Public Shared Property FORMAT_1 As String = "{0,-15}"

End Class
