Imports nsEngine
Imports EigrpRouting

Public Class EigrpTests

    <Fact>
    Public Sub Metric_UsesBandwidthAndDelayWithDefaultWeights()
        ' T1 serial link: bandwidth term 10^7 / 1544 = 6476, delay 20000 us / 10 = 2000.
        Assert.Equal(256 * (6476 + 2000), EigrpFunctions.CalculateEigrpMetric(1, 0, 1, 0, 0, 6476, 1, 2000, 255))
        ' K2 adds the load share of the bandwidth: 6476 / (256 - 128) = 50.59.
        Assert.Equal(CInt(256 * (6476 + 6476 / 128.0 + 2000)), EigrpFunctions.CalculateEigrpMetric(1, 1, 1, 0, 0, 6476, 128, 2000, 255))
        ' A metric beyond the Integer range is reported as unreachable.
        Assert.Equal(2147483468, EigrpFunctions.CalculateEigrpMetric(1, 0, 1, 0, 0, 10000000, 1, 10000000, 255))
    End Sub

    <Fact>
    Public Sub AddressFamily_SummarizesOnlyRoutesInsideTheSummary()
        Dim family As IRouterConfigurator = AddressFactory.Create(100, Common.ChecksumMode.IPv4)
        Dim summary As New EigrpInterfaceSummaryType With {.mNetwork = "172.16.0.0", .mSubnet = "255.255.0.0", .mWildcard = "0.0.255.255"}
        Assert.True(family.ShouldSummarize(summary, New EigrpIPRoute With {.mDestination = "172.16.4.0", .mDestinationSubnet = "255.255.255.0"}))
        Assert.False(family.ShouldSummarize(summary, New EigrpIPRoute With {.mDestination = "172.17.4.0", .mDestinationSubnet = "255.255.255.0"}))
        Assert.False(family.ShouldSummarize(summary, New EigrpIPRoute With {.mDestination = "172.0.0.0", .mDestinationSubnet = "255.0.0.0"}))
    End Sub

    <Fact>
    Public Sub Ipv6Family_RefusesAPrefixLengthThatIsNoNumber()
        Dim family As IRouterConfigurator = AddressFactory.Create(100, Common.ChecksumMode.IPv6)
        Assert.True(family.IsValidAddress("64"))
        Assert.False(family.IsValidAddress(""))
        Assert.False(family.IsValidAddress("6x"))
    End Sub

    ''' <summary>R1 (Fa0/0 10.0.0.1/24, line up) with "router eigrp 100" and "network 10.0.0.0".</summary>
    Private Shared Function RouterWithEigrp() As nsEngine.[global].router_type
        Dim r = JoinedHandlersTests.NewRouter(nsEngine.[global].GlobMode)
        r.interface(1).protocol_state = "up"
        r.rtr.eigrp_AS = New List(Of IRouterConfigurator)
        DispatcherTests.Run(r, "router eigrp 100")
        DispatcherTests.Run(r, "network 10.0.0.0")
        r.mode = nsEngine.[global].GlobMode
        Return r
    End Function

    <Fact>
    Public Sub NoRouterEigrp_LeavesNoProcessInTheRunningConfig()
        Dim r = RouterWithEigrp()
        DispatcherTests.Run(r, "router eigrp 100", True)
        Assert.Equal("", nsEngine.cmds_show.RunningConfigEigrp(r))
    End Sub

    <Fact>
    Public Sub RouterEigrp_EnteredAgain_RunsTheStoppedProcessOnItsInterfaces()
        Dim r = RouterWithEigrp()
        Assert.True(r.interface(1).eigrp_running(0))
        DispatcherTests.Run(r, "router eigrp 100", True)
        Assert.False(r.interface(1).eigrp_running(0))

        DispatcherTests.Run(r, "router eigrp 100")
        Assert.Equal(nsEngine.[global].EigrpMode, r.mode)
        Assert.True(r.rtr.eigrp_AS.Single().IsEnabled)
        Assert.True(r.interface(1).eigrp_running(0))
    End Sub

    <Fact>
    Public Sub TopologyRoute_NextHopFollowsTheFirstSuccessor()
        Dim route As New EigrpRoute With {.Code = "P"}
        route.AddLink("10.1.1.2", "Serial0/0", 1, 2000, 6476, 1000, 3000, 6476, 1000, "10.1.1.2")
        Assert.Equal("10.1.1.2", route.NextHop)
        ' An equal-cost path whose neighbour is nearer becomes the first successor.
        route.AddLink("10.1.2.2", "Serial0/1", 1, 2000, 6476, 500, 3000, 6476, 500, "10.1.2.2")
        Assert.Equal("10.1.2.2", route.NextHop)
        ' Its neighbour then reports the network unreachable: the other successor carries it.
        route.UpdateLink("10.1.2.2", "Serial0/1", 0, 2147483468, 0, 2147483468, 0, 2147483468, 2147483468, "10.1.2.2")
        Assert.Equal("10.1.1.2", route.NextHop)
        Assert.Equal("P", route.Code)
    End Sub

End Class
