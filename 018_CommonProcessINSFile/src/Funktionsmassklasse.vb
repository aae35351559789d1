' Plain data holders. Funktionsmass gathers text fields, a bitmap, point names and tolerance
' entries for one dimension, and Toleranzausrichtung pairs an axis with an upper and lower
' tolerance. Both list properties start as empty lists rather than Nothing, so callers can add to
' them without creating them first.
Imports System.Drawing

Public Class Funktionsmass
    Public Property PosNr As String
    Public Property ID As String
    Public Property Benennung As String
    Public Property Bemerkung As String
    Public Property Cpk As String
    Public Property DimensionBitmap As Bitmap
    Public Property Messpunkte As List(Of String) = New List(Of String)
    Public Property ToleranzAusrichtung As List(Of Toleranzausrichtung) = New List(Of Toleranzausrichtung)
    Public Property Art As Integer = 0
End Class
<Serializable>
Public Class Toleranzausrichtung
    ''' <summary>
    ''' Without arguments the axis is NONE and both tolerances stay at 0.
    ''' </summary>
    Public Sub New()
        Ausrichtung = ENUM_MERKMALAXIS.NONE
    End Sub
    Public Sub New(Toleranzausrichtung As ENUM_MERKMALAXIS, ObereToleranz As Double, UntereToleranz As Double)
        Ausrichtung = ENUM_MERKMALAXIS.NONE
        Me.Ausrichtung = Toleranzausrichtung
        Me.OTol = ObereToleranz
        Me.UTol = UntereToleranz
    End Sub

    ''' <summary>
    ''' X, Y, Z and D take 0 to 3; NONE (4) marks that no axis was chosen and is what the
    ''' parameterless constructor sets.
    ''' </summary>
    Public Enum ENUM_MERKMALAXIS
        X = 0
        Y = 1
        Z = 2
        D = 3
        NONE = 4
    End Enum
    Public Property Ausrichtung As ENUM_MERKMALAXIS
    Public Property OTol As Double
    Public Property UTol As Double
End Class
