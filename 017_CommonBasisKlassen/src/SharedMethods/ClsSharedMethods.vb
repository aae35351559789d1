Option Strict On
Option Explicit On


Imports Microsoft.Win32

Namespace SharedMethods
Public Class ClsSharedMethods
    ''' <summary>
    ''' Returns the optimal thread count based on CPU cores and workload parameters.
    ''' This should be consistent across all threading decisions in the solution.
    ''' </summary>
    Public Shared Function GetOptimalThreadCount(commandsCount As Integer) As Integer
        ' With 8 cores, 500 commands give 4 threads, 5000 give 8 and 20000 give 16. With 48 cores
        ' the last case is capped at 64. Exactly 1000 takes the second branch, zero or negative
        ' counts take the first, and the result is at least 1.
        Dim processorCount As Integer = Environment.ProcessorCount

        ' This logic can be adjusted based on performance testing.
        ' More threads are beneficial for larger batch sizes if the system has multiple cores.
        ' For I/O-bound tasks, more threads can be used as they tend to wait on external resources.
        If commandsCount < 1000 Then
            ' For smaller workloads, up to 4 threads give a good balance between speed and overhead.
            Return Math.Min(4, processorCount)
        ElseIf commandsCount < 10000 Then
            ' For larger workloads, scale up to all cores, as long as I/O is manageable.
            Return processorCount
        Else
            ' For very large workloads, use up to twice the number of cores.
            Return Math.Min(processorCount * 2, 64) ' 64 is the upper limit.
        End If
    End Function

End Class
End Namespace
