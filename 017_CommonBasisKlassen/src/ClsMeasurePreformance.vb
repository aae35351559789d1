Namespace MeasurePreformance

    ''' <summary>
    ''' Sums the time spent per named step of an operation, when enabled.
    ''' </summary>
    Public Class ClsMeasurePreformance
        Public Property IsEnabled As Boolean
        ''' <summary>Milliseconds per step name.</summary>
        Public ReadOnly Property Timings As New Dictionary(Of String, Long)

        Public Sub AddTiming(StepName As String, ElapsedMilliseconds As Long)
            If Not IsEnabled Then Return
            Dim Sum As Long = 0
            Timings.TryGetValue(StepName, Sum)
            Timings(StepName) = Sum + ElapsedMilliseconds
        End Sub
    End Class

End Namespace
