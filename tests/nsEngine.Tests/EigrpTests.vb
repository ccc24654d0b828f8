Imports nsEngine
Imports EigrpRouting

Public Class EigrpTests

    <Fact>
    Public Sub Metric_UsesBandwidthAndDelayWithDefaultWeights()
        ' T1 serial link: bandwidth term 10^7 / 1544 = 6476, delay 20000 us / 10 = 2000.
        Assert.Equal(256 * (6476 + 2000), EigrpFunctions.CalculateEigrpMetric2(1, 0, 1, 0, 0, 6476, 1, 2000, 255))
        ' K2 adds the load share of the bandwidth: 6476 / (256 - 128) = 50.59.
        Assert.Equal(CInt(256 * (6476 + 6476 / 128.0 + 2000)), EigrpFunctions.CalculateEigrpMetric2(1, 1, 1, 0, 0, 6476, 128, 2000, 255))
        ' A metric beyond the Integer range is reported as unreachable.
        Assert.Equal(2147483468, EigrpFunctions.CalculateEigrpMetric2(1, 0, 1, 0, 0, 10000000, 1, 10000000, 255))
    End Sub

    <Fact>
    Public Sub AddressFamily_SummarizesOnlyRoutesInsideTheSummary()
        Dim family As IRouterConfigurator = AddressFactory.Create(100, Common.ChecksumMode.IPv4)
        Dim summary As New EigrpInterfaceSummaryType With {.mNetwork = "172.16.0.0", .mSubnet = "255.255.0.0", .mWildcard = "0.0.255.255"}
        Assert.True(family.ShouldSummarize(summary, New EigrpIPRoute With {.mDestination = "172.16.4.0", .mDestinationSubnet = "255.255.255.0"}))
        Assert.False(family.ShouldSummarize(summary, New EigrpIPRoute With {.mDestination = "172.17.4.0", .mDestinationSubnet = "255.255.255.0"}))
        Assert.False(family.ShouldSummarize(summary, New EigrpIPRoute With {.mDestination = "172.0.0.0", .mDestinationSubnet = "255.0.0.0"}))
    End Sub

End Class
