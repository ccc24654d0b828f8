Imports System.IO

Public Class StartupArgsTests

    <Fact>
    Public Sub LabGuidOpensThatLab()
        Dim lab As Guid = Guid.NewGuid()
        Dim args As New NetSim.NetSimStartupArgs({lab.ToString()})
        Assert.Equal(NetSim.NetSimStartupArgs.StartupModeEnum.SingleUser, args.StartupMode)
        Assert.True(args.IsLabToLoad)
        Assert.Equal(lab, args.LabToLoadID)
        Assert.False(args.IsFileToLoad)
    End Sub

    <Fact>
    Public Sub NetsimLinkOpensItsLab()
        Dim lab As Guid = Guid.NewGuid()
        Dim args As New NetSim.NetSimStartupArgs({"netsim:\\" & lab.ToString()})
        Assert.True(args.IsLabToLoad)
        Assert.Equal(lab, args.LabToLoadID)
    End Sub

    <Fact>
    Public Sub ExistingFileIsOpened()
        Dim file As String = Path.GetTempFileName()
        Try
            Dim args As New NetSim.NetSimStartupArgs({file})
            Assert.True(args.IsFileToLoad)
            Assert.Equal(file, args.FileToLoad)
            Assert.False(args.IsLabToLoad)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub LicSwitchStartsLicenceServerMode()
        Assert.Equal(NetSim.NetSimStartupArgs.StartupModeEnum.LicenseServer, New NetSim.NetSimStartupArgs({" /LIC "}).StartupMode)
    End Sub

    <Fact>
    Public Sub NoArgumentStartsSingleUserWithNothingToLoad()
        Dim args As New NetSim.NetSimStartupArgs(New String() {})
        Assert.Equal(NetSim.NetSimStartupArgs.StartupModeEnum.SingleUser, args.StartupMode)
        Assert.False(args.IsLabToLoad)
        Assert.False(args.IsFileToLoad)
    End Sub

    <Fact>
    Public Sub UnknownArgumentOrMissingFileLoadsNothing()
        Dim args As New NetSim.NetSimStartupArgs({Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".lab")})
        Assert.False(args.IsLabToLoad)
        Assert.False(args.IsFileToLoad)
    End Sub

    ''' <summary>
    ''' A running copy keeps the mode it was started in: a later launch of the other mode is
    ''' ignored, lab included; a later lab of the same mode is taken.
    ''' </summary>
    <Fact>
    Public Sub LaterLaunchCannotSwitchTheMode()
        Dim singleUser As New NetSim.NetSimStartupArgs(New String() {})
        singleUser.EvaluateStartupArguments({"/lic"})
        Assert.Equal(NetSim.NetSimStartupArgs.StartupModeEnum.SingleUser, singleUser.StartupMode)

        Dim licenceServer As New NetSim.NetSimStartupArgs({"/lic"})
        Dim lab As Guid = Guid.NewGuid()
        licenceServer.EvaluateStartupArguments({lab.ToString()})
        Assert.Equal(NetSim.NetSimStartupArgs.StartupModeEnum.LicenseServer, licenceServer.StartupMode)
        Assert.False(licenceServer.IsLabToLoad)

        singleUser.EvaluateStartupArguments({lab.ToString()})
        Assert.Equal(lab, singleUser.LabToLoadID)
    End Sub

    <Fact>
    Public Sub LaterLaunchWithoutArgumentLoadsNothingAgain()
        Dim file As String = Path.GetTempFileName()
        Try
            Dim args As New NetSim.NetSimStartupArgs({Guid.NewGuid().ToString()})
            args.EvaluateStartupArguments(New String() {})
            Assert.False(args.IsLabToLoad)
            args.EvaluateStartupArguments({file})
            args.EvaluateStartupArguments(New String() {})
            Assert.False(args.IsFileToLoad)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
