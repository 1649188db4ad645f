Imports PCDLRN
Imports Common.PCDConnect.ViewModel

''' <summary>Connecting to the (stand-in) host program and following its part programs.</summary>
Public Class PCDConnectTests

    <Fact>
    Public Sub Switch_ConnectsToTheHost_AndTheActiveProgramIsSeen()
        Dim seen As New List(Of Boolean)
        ' The handler is kept in a variable so the same delegate can be removed from the shared
        ' event in Finally; left attached, it would record events raised by other tests.
        Dim handler As ViewModel_PCDConnect.IsPPAccessibleEventEventHandler = Sub(b) seen.Add(b)
        AddHandler ViewModel_PCDConnect.IsPPAccessibleEvent, handler
        Try
            Dim vm As New ViewModel_PCDConnect(True, False)
            ' With False as the second argument nothing connects until the switch is set.
            Assert.Null(vm.PCD)
            vm.IsPCDConnectFromSwitch = True
            Assert.NotNull(vm.PCD)
            Assert.True(vm.IsFirstConnect)
            Assert.False(vm.IsPPAccessible)

            ' Adding a program in the host makes it the active one; the view model sees it and
            ' raises the event once with True.
            Dim pp = vm.PCD.PartPrograms.Add("C:\Programs\Door.PRG")
            Assert.Same(pp, vm.ActivePartProgramm)
            Assert.True(vm.IsPPAccessible)
            Assert.Equal({True}, seen.ToArray())
            Assert.Equal("C:\Programs\Door.PRG", vm.MessprogrammeView.Single().FullName)

            ' A command added in the host marks the program as changed.
            vm.MessprogrammeView(0).HasChange = False
            Common.PCDConnect.PCDConnect.IsChangeOnPPDetected = False
            pp.Commands.Add(OBTYPE.LABEL, True)
            Assert.True(vm.MessprogrammeView(0).HasChange)
            Assert.True(Common.PCDConnect.PCDConnect.IsChangeOnPPDetected)

            ' Switching off drops the host and the active program and raises the event with False.
            vm.IsPCDConnectFromSwitch = False
            Assert.Null(vm.PCD)
            Assert.Null(vm.ActivePartProgramm)
            Assert.Equal({True, False}, seen.ToArray())
        Finally
            RemoveHandler ViewModel_PCDConnect.IsPPAccessibleEvent, handler
        End Try
    End Sub

    ''' <summary>What the callers of IsPCDAccessible take it to mean (they read ActivePartProgramm.Commands next): a program is open.</summary>
    <Fact>
    Public Sub IsPCDAccessible_OnlyWithAnActivePartProgram()
        ' With True as the second argument the host is connected at construction, and PCD is used
        ' below without the switch.
        Dim vm As New ViewModel_PCDConnect(True, True)
        Assert.NotNull(vm.PartPrograms)
        ' The host and its program list exist, but with no program open the check is False.
        Assert.False(vm.IsPCDAccessible)
        vm.PCD.PartPrograms.Add("C:\Programs\Door.PRG")
        Assert.True(vm.IsPCDAccessible)
        Assert.NotNull(vm.ActivePartProgramm.Commands)
    End Sub

    <Fact>
    Public Sub WithoutHostAllowed_TheSwitchMakesNoConnection()
        Dim vm As New ViewModel_PCDConnect(False, True)
        vm.IsPCDConnectFromSwitch = True
        Assert.Null(vm.PCD)
        Assert.False(vm.IsPPAccessible)
    End Sub

    <Fact>
    Public Sub ProbeFileSelection_ReadsTheProbeDataOfTheConnectedHost()
        Dim vm As New ViewModel_PCDConnect(True, False)
        vm.IsPCDConnectFromSwitch = True
        ' The host's data folder: CommonApplicationData\company\product\major.minor.
        Dim vi = vm.PCDInfo.PcdFileVersionInfo
        Dim sDir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), vi.CompanyName, vi.ProductName, $"{vi.FileMajorPart}.{vi.FileMinorPart}")
        Dim sFile = IO.Path.Combine(sDir, "usrprobe.dat")
        IO.Directory.CreateDirectory(sDir)
        ' The unindented line becomes the key, and the indented line below it is stored trimmed
        ' under that key.
        IO.File.WriteAllLines(sFile, {"TESASTAR_M HEAD", "  OFFSET 0 0 -50"})
        Try
            ' As the probe file selection reads it: the host described without arguments.
            Dim probe As New Common.MeasuredFeatures.ViewModel.Calculation.clsProbeData(New Common.PCDInfo.ClsPCDInfo())
            Assert.Equal({"OFFSET 0 0 -50"}, probe.LinesPerItemDictionary("TESASTAR_M HEAD").ToArray())
        Finally
            ' Only the file is deleted; the created folder stays.
            IO.File.Delete(sFile)
        End Try
    End Sub

End Class
