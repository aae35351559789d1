' Holds a PCD PointData as a direction and reads it only in ToString, which prints I, J and K with
' seven decimals.
Namespace Ppmodel
Public Class Vector

    Private IJK As PCDLRN.PointData

    Public Sub New(_IJK As PCDLRN.PointData)
        IJK = _IJK
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("IJK ({0,10:0.0000000},{1,10:0.0000000},{2,10:0.0000000}))", IJK.I, IJK.J, IJK.K)
    End Function
End Class
End Namespace
