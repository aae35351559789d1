Namespace SOLLETIX
    ''' <summary>
    ''' The distance from P1 to P2: straight (Direct), by axis (X, Y, Z), along the reference
    ''' direction V (dA) and across it (dB).
    ''' </summary>
    Public Class Distance

        Public Sub New(ByVal P1 As Point, ByVal P2 As Point, ByVal V As Vektor3)
            Dim d As Point = P2 - P1
            X = d.X
            Y = d.Y
            Z = d.Z
            Direct = d.Lenght
            dA = Vektor3.Dot(d.ToVector(), CType(V.Clone(), Vektor3).Normalize())
            dB = ComputeDb(P1, V, P2)
        End Sub

        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Property Direct As Double
        Public Property dA As Double
        Public Property dB As Double

        ''' <summary>Distance of P2 from the axis through P1 along V.</summary>
        Public Function ComputeDb(ByVal P1 As Point, ByVal V As Vektor3, ByVal P2 As Point) As Double
            Dim d As Vektor3 = (P2 - P1).ToVector()
            Dim n As Vektor3 = CType(V.Clone(), Vektor3).Normalize()
            Return (d - n * Vektor3.Dot(d, n)).Lenght
        End Function

        ''' <summary>
        ''' The signed part of P2 - P1 in the surface with normal N that runs across the
        ''' direction V, i.e. along N x V.
        ''' </summary>
        Public Function ComputeDb(ByVal P1 As Point, ByVal N As Vektor3, ByVal P2 As Point, ByVal V As Vektor3) As Double
            Dim across As Vektor3 = Vektor3.Cross(N, V).Normalize()
            Return Vektor3.Dot((P2 - P1).ToVector(), across)
        End Function

    End Class
End Namespace
