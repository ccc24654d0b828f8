''' <summary>
''' First-commit members that the commands and the running configuration reach: EIGRP's
''' GetConfigLine, the NHRP and static MAC lines, route map next hop and interfaces, BGP filter
''' lists, the TACACS+ users and the SDM channel's ports.
''' </summary>
Public Class JoinedHandlersTests

    ''' <summary>A router in mode pMode with Fa0/0 10.0.0.1/24 and Fa0/1 192.168.1.1/24.</summary>
    Friend Shared Function NewRouter(ByVal pMode As Short) As nsEngine.[global].router_type
        Dim r As nsEngine.[global].router_type = nsEngine.main_bas.init_router()
        r.Device_Type = "router"
        r.mode = pMode
        r.number_of_interfaces = 2
        ReDim r.interface(2)
        For i As Integer = 1 To 2
            r.interface(i).Initialize()
            r.interface(i).interface_name_pretty = "FastEthernet0/" & (i - 1)
        Next
        nsEngine.IP_Functions.ip_address_set_interface(r, 1, "10.0.0.1", "255.255.255.0")
        nsEngine.IP_Functions.ip_address_set_interface(r, 2, "192.168.1.1", "255.255.255.0")
        Return r
    End Function

    <Fact>
    Public Sub RunningConfig_WritesEachEigrpAsThroughItsFamily_WithIpv6Processes()
        Dim r = NewRouter(nsEngine.[global].GlobMode)
        r.rtr.eigrp_AS = New List(Of EigrpRouting.IRouterConfigurator)
        EigrpRouting.EigrpFunctions.EnableEigrpProcess(r, 100)
        EigrpRouting.EigrpFunctions.AddEigrpNetwork(r, 0, "192.168.1.0")
        EigrpRouting.EigrpFunctions.AddEigrpNetwork(r, 0, "10.0.0.0")
        EigrpRouting.EigrpFunctions.EnableEigrpProcess(r, 200, nsEngine.Common.ChecksumMode.IPv6)
        EigrpRouting.EigrpFunctions.SetRouterId(r, 1, "2.2.2.2")

        ' The IPv4 networks come in address order; the IPv6 process has its own block.
        Assert.Equal("router eigrp 100| network 10.0.0.0| network 192.168.1.0|!|ipv6 router eigrp 200| eigrp router-id 2.2.2.2|!|",
                     nsEngine.cmds_show.RunningConfigEigrp(r).Replace(vbCrLf, "|"))
    End Sub

    <Fact>
    Public Sub RunningConfig_WritesTheTunnelsNhrpLines_AndASwitchsStaticMacs()
        Dim r = NewRouter(nsEngine.[global].GlobMode)
        r.interface(2).Tunnel = New Ipsec.IpsecTunnel("Tunnel0")
        Dim mapping As New NhrpProtocol.NbmaMapping(New nsEngine.IPv4Address("172.16.0.1"), New nsEngine.IPv4Address("192.0.2.1"))
        r.interface(2).Tunnel.NhrpClient.ProcessConfigChange(New NhrpProtocol.CacheEntryMessage With {.Mapping = mapping})
        Assert.Contains(" ip nhrp map 172.16.0.1 192.0.2.1", nsEngine.cmds_show.RunningConfigInterface(r, 2))

        r.Device_Type = "Switch2900"
        nsEngine.[global].temp_router = r
        nsEngine.[global].temp_rlocal.Initialize()
        nsEngine.[global].temp_rlocal.number_mac_entries = 1
        nsEngine.[global].temp_rlocal.mac_table(1) = New nsEngine.[global].Mac_table_type With {.mac_add = "0011.2233.4455", .vlan = "10", .[interface] = 1, .type = "STATIC"}
        Assert.Contains(vbCrLf & "mac-address-table static 0011.2233.4455 vlan 10" & vbCrLf, nsEngine.cmds_show.Build_Running_Config())
    End Sub

    <Fact>
    Public Sub RouteMap_SetIpNextHopAndMatchInterface_GoToTheEntry()
        Dim r = NewRouter(nsEngine.[global].GlobMode)
        DispatcherTests.Run(r, "route-map RM1 permit 10")
        DispatcherTests.Run(r, "match interface fastethernet0/1 serial 0/9")
        DispatcherTests.Run(r, "set ip next-hop 10.0.0.2")
        Dim config As String = nsEngine.cmds_show.RunningConfigRouteMaps(r)
        Assert.Contains(" match interface FastEthernet0/1" & Environment.NewLine, config)
        Assert.Contains(" set ip next-hop 10.0.0.2", config)

        DispatcherTests.Run(r, "set ip next-hop", True)
        DispatcherTests.Run(r, "match interface", True)
        Assert.Equal("route-map RM1 permit 10" & vbCrLf & "!" & vbCrLf, nsEngine.cmds_show.RunningConfigRouteMaps(r))
    End Sub

    <Fact>
    Public Sub BgpNeighborFilterList_TakesTheAsPathListOfTheDevice()
        Dim r = NewRouter(nsEngine.[global].BgpMode)
        Dim process As New Routing.Bgp.BgpInstance("100", New DispatcherTests.Device)
        r.rtr.BgpProcess = process
        Try
            r.rtr.BgpFilters.Add(1, New AccessLists.AccessList(1))
            DispatcherTests.Run(r, "neighbor 10.0.0.2 remote-as 200")
            DispatcherTests.Run(r, "neighbor 10.0.0.2 filter-list 1 in")
            DispatcherTests.Run(r, "neighbor 10.0.0.2 filter-list 2 out")
            Assert.Contains(" neighbor 10.0.0.2 filter-list 1 in", DispatcherTests.BgpConfig(process))
            Assert.DoesNotContain("filter-list 2", DispatcherTests.BgpConfig(process))

            DispatcherTests.Run(r, "neighbor 10.0.0.2 filter-list 1 in", True)
            Assert.DoesNotContain("filter-list", DispatcherTests.BgpConfig(process))
        Finally
            process.Terminate()
        End Try
    End Sub

    <Fact>
    Public Sub TacacsUsers_AreAddedListedAndDeleted()
        Dim r = NewRouter(nsEngine.[global].GlobMode)
        DispatcherTests.Run(r, "tacacs add alice password secret enable top")
        Assert.Equal(1S, r.aaa.tacacs_db_count)
        Assert.Equal("top", r.aaa.tacacs_db(1).enable_password)
        DispatcherTests.Run(r, "tacacs list")
        Assert.Contains("username:  alice", r.show_output)
        DispatcherTests.Run(r, "tacacs delete alice password wrong")
        Assert.Contains("User not found.", r.show_output)
        DispatcherTests.Run(r, "tacacs delete alice password secret")
        Assert.Equal(0S, r.aaa.tacacs_db_count)
    End Sub

    <Fact>
    Public Sub EngineStart_GivesTheSdmChannelItsPorts()
        Dim engine As nsEngine.clsMain = New nsEngine.SystemManager().GetNetSimInstance()
        engine.Timer1.Enabled = False
        With nsEngine.[global].SocketIPCPortNumbers
            Assert.True(.NETSIM_ENGINE > 0 AndAlso .SDM > 0 AndAlso .NETSIM_ENGINE <> .SDM)
        End With
    End Sub

End Class
