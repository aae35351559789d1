Imports System.ComponentModel.DataAnnotations
Imports System.IO
Imports Common.PCDConnect
Imports Common.PCDConnect.ViewModel
Imports Common.Presentation.ViewModel

Public Class Part015Tests

    Private Class ValidatedModel
        Inherits ValidatableViewModelBase

        Private _Name As String
        <Required(ErrorMessage:="Name required")>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                SetProperty(_Name, value)
            End Set
        End Property

        Private _FileName As String
        Public Property FileName As String
            Get
                Return _FileName
            End Get
            Set(value As String)
                SetFilenameProperty(_FileName, value)
            End Set
        End Property
    End Class

    <Fact>
    Public Sub PropertyErrorsFollowTheAnnotationsAndFilenamesMustExist()
        Dim m As New ValidatedModel
        m.Name = ""
        Assert.True(m.HasErrors)
        Assert.Equal({"Name required"}, m.GetErrors(NameOf(ValidatedModel.Name)).Cast(Of String)())
        m.Name = "x"
        Assert.False(m.HasErrors)
        Assert.Null(m.GetErrors(NameOf(ValidatedModel.Name)))

        m.FileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".txt")
        Assert.Equal({"File does not exist"}, m.GetErrors(NameOf(ValidatedModel.FileName)).Cast(Of String)())
        Dim existing = Path.GetTempFileName()
        Try
            m.FileName = existing
            Assert.False(m.HasErrors)
        Finally
            File.Delete(existing)
        End Try
        ' A cleared file name is checked against the annotations only.
        m.FileName = Nothing
        Assert.False(m.HasErrors)
    End Sub

    <Fact>
    Public Sub ConnectTakesOverTheActiveRoutineAndLedsGoOff()
        Dim vm As New ViewModel_PCDConnect
        Dim pcd = PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing, vm, "")
        Assert.NotNull(pcd)
        Assert.Equal(STATUS.SOFTWARE_KEY_NOT_VALID, PCDConnect.CONNECT_STATUS)
        Assert.Equal(ENUM_LED.GREEN, vm.LED_PCD)
        Assert.Equal(ENUM_LED.RED, vm.LED_PP)
        Assert.Null(vm.PP)

        vm.PCD = pcd
        Dim pp = pcd.PartPrograms.Add("C:\Routines\Part.prg", PCDLRN.UNITTYPE.MM, "", "")
        Assert.Same(pcd, PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing, vm, ""))
        Assert.Same(pp, vm.PP)
        Assert.Equal(ENUM_LED.GREEN, vm.LED_PP)

        PCDConnect.TurnLedsOff(Nothing, Nothing, vm, "")
        Assert.Equal(ENUM_LED.OFF, vm.LED_PCD)
        Assert.Equal(ENUM_LED.OFF, vm.LED_PP)
    End Sub

    <Fact>
    Public Sub FirstConnectShowsPCDmisLaterOnesReportItsStateAndTheHeaderReadKeepsItVisible()
        Dim vm As New ViewModel_PCDConnect
        ' The wrapper that the timer runs: it keeps the returned instance in vm.PCD.
        vm.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing)
        Assert.NotNull(vm.PCD)
        ' The licence check stays in force: the key is never valid.
        Assert.Equal(STATUS.SOFTWARE_KEY_NOT_VALID, PCDConnect.CONNECT_STATUS)
        ' A new PC-DMIS application starts hidden; the first connection shows it.
        Assert.True(vm.PCD.Visible)
        Assert.True(vm.IsPCDVisible)
        Assert.False(vm.IsFirstPCDConnectAfterStart)

        ' Hidden from outside: the next connection reports it hidden and leaves it hidden.
        Dim pcd = vm.PCD
        pcd.Visible = False
        vm.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing)
        Assert.Same(pcd, vm.PCD)
        Assert.False(vm.IsPCDVisible)
        Assert.False(pcd.Visible)

        ' Shown from outside: reported visible again.
        pcd.Visible = True
        vm.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(Nothing, Nothing)
        Assert.True(vm.IsPCDVisible)

        ' What MainViewModel.ReadHeaderFromMeasurementRoutine does: read the flag, hide PC-DMIS
        ' while reading, write the flag back in its Finally.
        Dim bPCDVisibilityState As Boolean = vm.IsPCDVisible
        If bPCDVisibilityState Then vm.PCD.Visible = False
        vm.IsPCDVisible = bPCDVisibilityState
        Assert.True(pcd.Visible)
        Assert.True(vm.IsPCDVisible)
    End Sub

End Class
