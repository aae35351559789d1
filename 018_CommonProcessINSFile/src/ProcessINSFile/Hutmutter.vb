' Holds dimension values for a Gewinde and for a Hutmutter as Double properties, plus one Boolean
' flag. Hutmutter starts out with fixed default dimensions and can be copied through ICloneable.
Imports System.Windows
Imports Common.ProcessThePPCommands


Namespace ProcessINSFile
<Serializable()> _
Public Class Gewinde
    Public Property T() As Double
    Public Property S() As Double
    Public Property DA() As Double
    Public Property D() As Double
    Public Property Pitch() As Double
    Protected _H As Double

    Public Property H() As Double
        Get
            Return _H
        End Get
        Set(ByVal Value As Double)
            _H = Value
        End Set
    End Property

End Class

<Serializable()> _
Public Class Hutmutter
    Implements ICloneable

    Public Property IsMeasureBasePlane() As Boolean
    Public Property D1() As Double
    Public Property D2() As Double
    Public Property H1() As Double
    Public Property H2() As Double
    Public Property H() As Double
    Public Property DA() As Double
    Public Property T() As Double

    Public Sub New()
        Try
            ' The defaults are written straight into the auto-property backing fields, for example
            ' DA 14.5 and H 23.
            _DA = 14.5
            _D1 = 12.5
            _D2 = 9.5
            _T = 6
            _H1 = 9
            _H2 = 18
            _H = 23
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Hutmutter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone yields an independent copy here because every member is a value type.
        Return MemberwiseClone()
    End Function

End Class
End Namespace
