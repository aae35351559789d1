' Stand-in for PC-DMIS's automation interface (PCDLRN): the members that part 009 calls.

''' <summary>The application's event source that a client listens to (WithEvents).</summary>
Partial Public Class ApplicationObjectEvents
    Public Event OnOpenPartProgram(PartProg As PartProgram)
End Class

Partial Public Class Application

    Public ReadOnly Property ApplicationEvents As New ApplicationObjectEvents

End Class

Partial Public Class PartProgram

    ''' <summary>The routine's name, as Name.</summary>
    Public ReadOnly Property _Name As String
        Get
            Return Name
        End Get
    End Property

End Class
