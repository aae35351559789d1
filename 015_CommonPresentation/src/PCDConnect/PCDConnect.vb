Imports Common.PCDConnect.ViewModel

Namespace Global.Common.PCDConnect

    Public Enum STATUS
        NOT_CONNECTED
        CONNECTED
        SOFTWARE_KEY_NOT_VALID
    End Enum

    ''' <summary>
    ''' Connection to PC-DMIS through its automation library. Errors are not thrown: they are
    ''' reported through the LEDs and tooltips of the given view model.
    ''' </summary>
    Public Class PCDConnect

        ''' <summary>
        ''' Result of the last connection attempt.
        ''' </summary>
        Public Shared Property CONNECT_STATUS As STATUS = STATUS.NOT_CONNECTED

        ''' <summary>
        ''' Returns the PC-DMIS instance the view model already holds, or connects to PC-DMIS, and
        ''' takes over its visibility (the first connection after start shows it) and its active
        ''' measurement routine. Returns Nothing when no connection is possible.
        ''' </summary>
        Public Shared Function Get_PCDMISInstanceIfPossibleAndMangeAllErrors(sender As Object, e As EventArgs, VM As ViewModel_PCDConnect, Caller As String) As PCDLRN.Application
            Dim PCD As PCDLRN.Application = Nothing
            Try
                If VM IsNot Nothing Then PCD = VM.PCD
                If PCD Is Nothing Then PCD = New PCDLRN.Application
                CONNECT_STATUS = If(IsSoftwareKeyValid(), STATUS.CONNECTED, STATUS.SOFTWARE_KEY_NOT_VALID)
                If VM IsNot Nothing Then
                    VM.IsPCDAccessible = True
                    VM.LED_PCD = ENUM_LED.GREEN
                    VM.TooltipPCDConnect = "PC-DMIS connected"
                    TakeOverVisibility(PCD, VM)
                    OpenActivePartProgram(PCD, VM)
                End If
            Catch ex As Exception
                Trace.WriteLine($"{Caller} Get_PCDMISInstanceIfPossibleAndMangeAllErrors: {ex.Message}")
                PCD = Nothing
                CONNECT_STATUS = STATUS.NOT_CONNECTED
                If VM IsNot Nothing Then
                    VM.IsPCDAccessible = False
                    VM.PP = Nothing
                    VM.LED_PCD = ENUM_LED.RED
                    VM.LED_PP = ENUM_LED.RED
                    VM.TooltipPCDConnect = $"PC-DMIS not connected: {ex.Message}"
                    VM.TooltipPPConnect = "No measurement routine"
                End If
            End Try
            Return PCD
        End Function

        ''' <summary>
        ''' The first connection after start shows PC-DMIS; every later one takes the flag from
        ''' PC-DMIS, so a window hidden or shown from outside (or by the export) is reported as it
        ''' is. PCD.Visible is written directly because on the first connection the view model
        ''' does not hold the instance yet.
        ''' </summary>
        Private Shared Sub TakeOverVisibility(PCD As PCDLRN.Application, VM As ViewModel_PCDConnect)
            If VM.IsFirstPCDConnectAfterStart Then
                PCD.Visible = True
                VM.IsFirstPCDConnectAfterStart = False
            End If
            VM.IsPCDVisible = PCD.Visible
        End Sub

        ''' <summary>
        ''' Takes the active measurement routine of PC-DMIS into the view model; with none open,
        ''' its LED turns red.
        ''' </summary>
        Public Shared Sub OpenActivePartProgram(PCD As PCDLRN.Application, VM As ViewModel_PCDConnect)
            VM.PP = PCD?.ActivePartProgram
            If VM.PP Is Nothing Then
                VM.LED_PP = ENUM_LED.RED
                VM.TooltipPPConnect = "No measurement routine is open"
            Else
                VM.LED_PP = ENUM_LED.GREEN
                VM.TooltipPPConnect = VM.PP.FullName
            End If
        End Sub

        ''' <summary>
        ''' The software key cannot be verified here (there is no key and no key service), so it
        ''' is never valid.
        ''' </summary>
        Private Shared Function IsSoftwareKeyValid() As Boolean
            Return False
        End Function

        Public Shared Sub TurnLedsOff(sender As Object, e As EventArgs, VM As ViewModel_PCDConnect, Caller As String)
            If VM Is Nothing Then Return
            VM.LED_PCD = ENUM_LED.OFF
            VM.LED_PP = ENUM_LED.OFF
        End Sub

    End Class

End Namespace
