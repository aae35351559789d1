''' <summary>
''' Holds a single angle value in a plain read/write property over a private field, with no
''' constructor, check, range or unit applied.
''' </summary>
Public Class ClsPointOnCircleAttributes

#Region "Const"

    Private Const ConstClassName As String = "ClsPointOnCircleAttributes"

#End Region

#Region "Constructors"

#End Region

#Region "Properties, Attributes"

    Private _AngleInSegment As Double

    Public Property AngleInSegment As Double
        Get
            Return _AngleInSegment
        End Get
        Set(value As Double)
            _AngleInSegment = value
        End Set
    End Property

#End Region

End Class
