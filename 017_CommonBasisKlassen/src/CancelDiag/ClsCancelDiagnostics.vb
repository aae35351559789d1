Option Strict On
Option Explicit On
Namespace CancelDiag
''' <summary>
''' Ultraleichtes Diagnose-Tool für die Cancel-Verzögerung.
''' Schreibt in <b>alle</b> aktiven TraceListener (z. B. TextWriterTraceListener).
''' </summary>
Public Module ClsCancelDiagnostics
    ''' <summary>
    ''' Module-wide state, so only one diagnosis runs at a time for the whole process.
    ''' </summary>
    Private s_label As String
    Private ReadOnly s_sw As New Stopwatch()
    Private s_isActive As Integer = 0

    ''' <summary>Start der Diagnose. Schreibt einen “START”-Eintrag.</summary>
    Public Sub Start(Optional label As String = "Cancel")
        ' Label and stopwatch are set before the flag, so a Mark right after Start sees the new
        ' run. Calling Start while active restarts the timing.
        s_label = label
        s_sw.Restart()
        Threading.Interlocked.Exchange(s_isActive, 1)

        ' The START entry prints a literal 0, padded to the same 5 columns as later entries.
        Trace.WriteLine($"[CANCEL-DIAG] {0,5} ms  ▶ START ({label})")
    End Sub

    ''' <summary>Markiert einen Stage-Punkt mit Zeitstempel.</summary>
    Public Sub Mark(stage As String)
        If s_isActive = 0 Then Return
        Trace.WriteLine($"[CANCEL-DIAG] {s_sw.ElapsedMilliseconds,5} ms  · {stage}")
    End Sub

    ''' <summary>Beendet die Diagnose und schreibt den Abschlusseintrag.</summary>
    Public Sub [Stop](Optional stage As String = "DONE")
        ' Exchange lets only the first of several Stop calls write the closing entry.
        If Threading.Interlocked.Exchange(s_isActive, 0) = 0 Then Return
        s_sw.Stop()

        Trace.WriteLine($"[CANCEL-DIAG] {s_sw.ElapsedMilliseconds,5} ms  ◀ {stage} ({s_label})")
    End Sub
    ''' <summary>Aktuelle Laufzeit der Diagnose in Millisekunden.</summary>
    Public ReadOnly Property ElapsedMs As Long
        Get
            ' After Stop this keeps the final time until the next Start.
            Return s_sw.ElapsedMilliseconds
        End Get
    End Property

    ''' <summary>Indicates whether diagnostics is currently running.</summary>
    Public ReadOnly Property IsActive As Boolean
        Get
            Return s_isActive <> 0
        End Get
    End Property
End Module

End Namespace
