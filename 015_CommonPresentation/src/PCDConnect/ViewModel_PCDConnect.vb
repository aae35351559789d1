Imports System.Windows.Threading
Imports Common.Presentation.ViewModel

Namespace Global.Common.PCDConnect.ViewModel

    Public Enum ENUM_LED
        OFF
        GREEN
        RED
    End Enum

    ''' <summary>
    ''' State of the connection to PC-DMIS and its active measurement routine, shown by two LEDs
    ''' with their tooltips. Two timers keep it current.
    ''' </summary>
    Public Class ViewModel_PCDConnect
        Inherits ViewModelBaseCommon

        Private _PCD As PCDLRN.Application
        Public Property PCD As PCDLRN.Application
            Get
                Return _PCD
            End Get
            Set(value As PCDLRN.Application)
                SetProperty(_PCD, value)
            End Set
        End Property

        Private _PP As PCDLRN.PartProgram
        ''' <summary>The active measurement routine; Nothing when none is open.</summary>
        Public Property PP As PCDLRN.PartProgram
            Get
                Return _PP
            End Get
            Set(value As PCDLRN.PartProgram)
                SetProperty(_PP, value)
            End Set
        End Property

        Private _LED_PCD As ENUM_LED = ENUM_LED.OFF
        Public Property LED_PCD As ENUM_LED
            Get
                Return _LED_PCD
            End Get
            Set(value As ENUM_LED)
                SetProperty(_LED_PCD, value)
            End Set
        End Property

        Private _LED_PP As ENUM_LED = ENUM_LED.OFF
        Public Property LED_PP As ENUM_LED
            Get
                Return _LED_PP
            End Get
            Set(value As ENUM_LED)
                SetProperty(_LED_PP, value)
            End Set
        End Property

        Private _TooltipPCDConnect As String
        Public Property TooltipPCDConnect As String
            Get
                Return _TooltipPCDConnect
            End Get
            Set(value As String)
                SetProperty(_TooltipPCDConnect, value)
            End Set
        End Property

        Private _TooltipPPConnect As String
        Public Property TooltipPPConnect As String
            Get
                Return _TooltipPPConnect
            End Get
            Set(value As String)
                SetProperty(_TooltipPPConnect, value)
            End Set
        End Property

        Private _IsPCDAccessible As Boolean
        Public Property IsPCDAccessible As Boolean
            Get
                Return _IsPCDAccessible
            End Get
            Set(value As Boolean)
                SetProperty(_IsPCDAccessible, value)
            End Set
        End Property

        Private _IsPCDVisible As Boolean
        ''' <summary>
        ''' Shows or hides the PC-DMIS window. Every connection sets it from PCD.Visible (the first
        ''' one after start shows PC-DMIS first), so reading it and writing it back keeps the state.
        ''' </summary>
        Public Property IsPCDVisible As Boolean
            Get
                Return _IsPCDVisible
            End Get
            Set(value As Boolean)
                If PCD IsNot Nothing Then PCD.Visible = value
                SetProperty(_IsPCDVisible, value)
            End Set
        End Property

        ''' <summary>
        ''' True until the first connection, which shows PC-DMIS (PCDConnect). The export clears it
        ''' before it hides PC-DMIS.
        ''' </summary>
        Public Property IsFirstPCDConnectAfterStart As Boolean = True
        Public Property IsPCDConnectFromSwitch As Boolean
        Public Property IsUpdateTooltipFromInside As Boolean = True

        Public Property DispatcherTimer_PCD As DispatcherTimer
        Public Property DispatcherTimer_PP As DispatcherTimer

        ''' <summary>
        ''' Connects to PC-DMIS, if not connected yet, and updates LEDs, tooltips and routine.
        ''' </summary>
        Public Sub Get_PCDMISInstanceIfPossibleAndMangeAllErrors(sender As Object, e As EventArgs)
            PCD = Global.Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(sender, e, Me, NameOf(ViewModel_PCDConnect))
        End Sub

        Private Sub Update_PP(sender As Object, e As EventArgs)
            If PCD IsNot Nothing Then Global.Common.PCDConnect.PCDConnect.OpenActivePartProgram(PCD, Me)
        End Sub

        ''' <summary>
        ''' Checks the connection on every tick of the given interval.
        ''' </summary>
        Public Sub Start_DispatcherTimer_PCD(Interval As TimeSpan)
            DispatcherTimer_PCD = New DispatcherTimer With {.Interval = Interval}
            AddHandler DispatcherTimer_PCD.Tick, AddressOf Get_PCDMISInstanceIfPossibleAndMangeAllErrors
            DispatcherTimer_PCD.Start()
        End Sub

        ''' <summary>
        ''' Follows the active measurement routine on every tick of the given interval.
        ''' </summary>
        Public Sub Start_DispatcherTimer_PP(Interval As TimeSpan)
            DispatcherTimer_PP = New DispatcherTimer With {.Interval = Interval}
            AddHandler DispatcherTimer_PP.Tick, AddressOf Update_PP
            DispatcherTimer_PP.Start()
        End Sub

    End Class

End Namespace
