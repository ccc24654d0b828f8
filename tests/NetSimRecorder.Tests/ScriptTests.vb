Imports System.IO
Imports NetSim.AutomatedRegressionTester
Imports NetSim.AutomatedRegressionTester.Data
Imports NetSim.Data

Public Class ScriptTests

    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub ScriptOfSeveralCommandTypesIsWrittenAndReadBackFromItsLabFolder()
        Dim root = NewFolder()
        Directory.CreateDirectory(Path.Combine(root, "lab1"))
        Dim script As New TestScript With {.ID = Guid.NewGuid(), .ProductID = "CCNA"}
        script.Tests.Add(New PingCommand(1, "10.0.0.2") With {.ExpectedResult = PingCommand.PingResultType.Failure, .PingRetries = 1})
        script.Tests.Add(New ShowCommand(2, "ip route", New List(Of MatchPair) From {New MatchPair("connected"), New MatchPair("Null0", True)}))
        script.Tests.Add(New TracertCommand(3, "10.0.1.1", New List(Of String) From {"10.0.0.1", "10.0.1.1"}))
        script.Tests.Add(New PauseCommand(1, "5"))
        script.Tests.Add(New SimpleCommand(1, "enable"))
        script.Tests.Add(New InstantDebugCommand With {.DeviceID = 2, .Text = "debug ip ospf", .SecondsToConverge = 3})
        Assert.True(New SimpleSerializer(Of TestScript)().WriteFile(Path.Combine(root, "lab1", "test.artf"), script))
        Dim mappings As New List(Of LabMapping) From {New LabMapping With {.ID = script.ID, .Path = "lab1"}}
        Assert.True(New SimpleSerializer(Of List(Of LabMapping))().WriteFile(Path.Combine(root, "mappings.xml"), mappings))

        Dim factory As New NetSimTestEnvironmentFactory(Nothing, Path.Combine(root, "mappings.xml"), "File")
        Dim read = factory.GetTestScriptManager().GetTestScripts().Single()

        Assert.Equal("lab1", read.Name)
        Assert.Equal(script.ID, read.ID)
        Assert.Equal(script.Tests.Select(Function(c) c.GetType()), read.Tests.Select(Function(c) c.GetType()))
        Assert.Equal(script.Tests.Select(Function(c) c.ToString()), read.Tests.Select(Function(c) c.ToString()))
        Assert.Equal(script.Tests.Select(Function(c) c.DeviceID), read.Tests.Select(Function(c) c.DeviceID))
        Assert.Equal(1, DirectCast(read.Tests(0), PingCommand).PingRetries)
    End Sub

    <Fact>
    Public Sub FileLabSourceGivesTopologyAndLoadingTextsOfAMappedLab()
        Dim root = NewFolder()
        Directory.CreateDirectory(Path.Combine(root, "lab1"))
        File.WriteAllText(Path.Combine(root, "lab1.top"), "[General]")
        File.WriteAllText(Path.Combine(root, "Loading.nwc"), "nwc")
        File.WriteAllText(Path.Combine(root, "lab1", "Loading1.rtr"), "hostname R1")
        File.WriteAllText(Path.Combine(root, "lab1", "Loading2.rtr"), "hostname R2")
        Dim lab As New LabMapping With {.ID = Guid.NewGuid(), .Path = "lab1", .TopologyPath = "lab1.top", .LoadingPath = "Loading.nwc", .DeviceCount = 2}
        Assert.True(New SimpleSerializer(Of List(Of LabMapping))().WriteFile(Path.Combine(root, "labs.xml"), New List(Of LabMapping) From {lab}))

        Dim labs = New NetSimTestEnvironmentFactory(Path.Combine(root, "labs.xml"), Nothing, "File").GetLabManager()

        Assert.Equal("[General]", labs.GetTopologyText(lab.ID))
        Assert.Equal(New String() {"nwc", "hostname R1", "hostname R2"}, labs.GetLoadingText(lab.ID))
        Assert.Empty(labs.GetLoadingText(Guid.NewGuid()))
        Assert.Null(labs.GetTopologyText(Guid.NewGuid()))
    End Sub

    <Fact>
    Public Sub ScriptListedByTwoSourcesStillGivesATestEnvironment()
        Dim root = NewFolder()
        Directory.CreateDirectory(Path.Combine(root, "lab1"))
        File.WriteAllText(Path.Combine(root, "lab1.top"), "[General]")
        Dim script As New TestScript With {.ID = Guid.NewGuid(), .ProductID = "CCNA"}
        Assert.True(New SimpleSerializer(Of TestScript)().WriteFile(Path.Combine(root, "lab1", "test.artf"), script))
        Dim mappings = Path.Combine(root, "mappings.xml")
        Assert.True(New SimpleSerializer(Of List(Of LabMapping))().WriteFile(mappings, New List(Of LabMapping) From {New LabMapping With {.ID = script.ID, .Path = "lab1", .TopologyPath = "lab1.top"}}))
        Dim nsx = Path.Combine(root, "nsx.xml")
        Assert.True(New SimpleSerializer(Of List(Of Exam.NetSimXVO))().WriteFile(nsx, New List(Of Exam.NetSimXVO)))

        Dim factory As New AggregatedEnvironmentFactory(mappings, nsx, root, mappings)

        Assert.Equal(2, factory.GetTestScriptManager().GetTestScripts().Count)
        Assert.Equal("[General]", factory.GetLabManager().GetTopologyText(script.ID))
    End Sub

End Class
