Imports nsEngine

Public Class RoutingTests

    ''' <summary>
    ''' A router with Fa0/0 10.0.0.1/24 and Fa0/1 192.168.1.1/24, connected routes installed the
    ''' way the interface command installs them.
    ''' </summary>
    Private Shared Function NewRouter() As [global].router_type
        Dim r As [global].router_type = main_bas.init_router()
        r.Device_Type = "router"
        r.number_of_interfaces = 2
        ReDim r.interface(2)
        For i As Integer = 1 To 2
            r.interface(i).Initialize()
            r.interface(i).interface_name_pretty = "FastEthernet0/" & (i - 1)
        Next
        IP_Functions.ip_address_set_interface(r, 1, "10.0.0.1", "255.255.255.0")
        IP_Functions.ip_address_set_interface(r, 2, "192.168.1.1", "255.255.255.0")
        Return r
    End Function

    Private Shared Function StaticRoute(ByVal network As String, ByVal mask As String, ByVal nextHop As String, ByVal distance As Short) As [global].routing_table_mail_type
        Dim route As New [global].routing_table_mail_type
        route.route = network
        route.Mask = mask
        route.next_hop = nextHop
        route.Protocol = "S"
        route.admin_distance = distance
        Return route
    End Function

    <Fact>
    Public Sub Lookup_TakesLongestMatch_FollowsNextHops_AndFallsBackToDefault()
        Dim r = NewRouter()
        RouteTable.AddCandidateRoute(r, StaticRoute("172.16.0.0", "255.255.0.0", "10.0.0.2", 1))
        RouteTable.AddCandidateRoute(r, StaticRoute("172.16.5.0", "255.255.255.0", "192.168.1.2", 1))
        RouteTable.AddCandidateRoute(r, StaticRoute("0.0.0.0", "0.0.0.0", "172.16.9.9", 1))

        Dim specific = RouteTable.FindRoute(r, "172.16.5.7")
        Assert.Equal("172.16.5.0", r.ip_routes(specific).route)
        Assert.Equal("10.0.0.2", RouteTable.NextHopAddress(r, "172.16.9.1"))

        ' The default route's next hop is itself reached through 172.16.0.0/16 and 10.0.0.2.
        Dim viaDefault = RouteTable.RecursiveRouteLookup(r, "8.8.8.8")
        Assert.True(viaDefault.HasValue)
        Assert.Equal(1, CInt(r.ip_routes(viaDefault.Value).outgoing_interface_number))
        Assert.Equal("10.0.0.2", RouteTable.NextHopAddress(r, "8.8.8.8"))
        Assert.Equal("192.168.1.77", RouteTable.NextHopAddress(r, "192.168.1.77"))
    End Sub

    <Fact>
    Public Sub Lookup_FailsForUnreachableNextHopsAndLoops()
        Dim r = NewRouter()
        RouteTable.AddCandidateRoute(r, StaticRoute("20.0.0.0", "255.0.0.0", "30.0.0.1", 1))
        RouteTable.AddCandidateRoute(r, StaticRoute("30.0.0.0", "255.0.0.0", "20.0.0.1", 1))
        Assert.False(RouteTable.RecursiveRouteLookup(r, "20.1.1.1").HasValue)
        Assert.False(RouteTable.RecursiveRouteLookup(r, "99.1.1.1").HasValue)
    End Sub

    <Fact>
    Public Sub Table_PrefersLowerDistance_AndDropsWithdrawnOrRemovedRoutes()
        Dim r = NewRouter()
        RouteTable.AddCandidateRoute(r, StaticRoute("172.16.0.0", "255.255.0.0", "192.168.1.2", 120))
        RouteTable.AddCandidateRoute(r, StaticRoute("172.16.0.0", "255.255.0.0", "10.0.0.2", 1))
        Assert.Equal("10.0.0.2", r.ip_routes(RouteTable.FindRoute(r, "172.16.1.1")).next_hop)

        IP_Functions.Remove_IP_Route(r, "172.16.0.0", "255.255.0.0", "10.0.0.2", 1, "")
        Assert.Equal("192.168.1.2", r.ip_routes(RouteTable.FindRoute(r, "172.16.1.1")).next_hop)

        ' Taking the address off an interface withdraws its connected route.
        IP_Functions.ip_address_set_interface(r, 2, "", "")
        Assert.Equal(0, RouteTable.FindRoute(r, "192.168.1.5"))
        Assert.False(RouteTable.RecursiveRouteLookup(r, "172.16.1.1").HasValue)
    End Sub

    <Fact>
    Public Sub RunningConfig_WritesInterfaceAddressesShutdownAndStaticRoutes()
        Dim r = NewRouter()
        r.hostname = "R1"
        r.interface(2).shutdown_state = True
        r.interface(2).is_DCE = False
        r.static_routes_number_of = 1
        r.static_routes(1).network = "0.0.0.0"
        r.static_routes(1).Subnet = "0.0.0.0"
        r.static_routes(1).next_hop = "10.0.0.2"
        r.static_routes(1).admin_distance = "1"
        [global].temp_router = r

        Dim lines = cmds_show.Build_Running_Config().Split({vbCrLf}, StringSplitOptions.None).ToList()
        Assert.Contains("hostname R1", lines)
        Dim first = lines.IndexOf("interface FastEthernet0/0")
        Dim second = lines.IndexOf("interface FastEthernet0/1")
        Assert.True(first > 0 AndAlso second > first)
        Assert.Equal(" ip address 10.0.0.1 255.255.255.0", lines(first + 1))
        Assert.DoesNotContain(" shutdown", lines.GetRange(first, second - first))
        Assert.Equal(" ip address 192.168.1.1 255.255.255.0", lines(second + 1))
        Assert.Equal(" shutdown", lines(second + 2))
        Assert.Contains("ip route 0.0.0.0 0.0.0.0 10.0.0.2", lines)
        Assert.Equal("end", lines.Last(Function(l) l <> ""))
    End Sub

    <Fact>
    Public Sub RunningConfig_JoinsEigrpAndAccessListSectionsInDeviceOrder()
        Dim r = NewRouter()
        r.rtr.eigrp_AS = New List(Of EigrpRouting.IRouterConfigurator)
        EigrpRouting.EigrpFunctions.EnableEigrpProcess(r, 100)
        EigrpRouting.EigrpFunctions.AddEigrpNetwork(r, 0, "10.0.0.1")
        r.access_lists = New List(Of [global].AccessList)
        Dim numbered As New [global].AccessList With {.AclName = "10", .AclRemark = "STANDARD"}
        numbered.Entries.Add(New [global].AccessListEntry With {.SequenceNumber = 10, .FullList = "deny   host 10.0.0.9"})
        numbered.Entries.Add(New [global].AccessListEntry With {.SequenceNumber = 20, .FullList = "permit any"})
        Dim named As New [global].AccessList With {.AclName = "WEB", .AclRemark = "EXTENDED"}
        named.Entries.Add(New [global].AccessListEntry With {.SequenceNumber = 10, .FullList = "permit tcp any host 10.0.0.1 eq www"})
        r.access_lists.Add(numbered)
        r.access_lists.Add(named)
        r.interface(1).access_list_ip_inbound = "WEB"
        [global].temp_router = r

        Dim lines = cmds_show.Build_Running_Config().Split({vbCrLf}, StringSplitOptions.None).ToList()
        Dim eigrp = lines.IndexOf("router eigrp 100")
        Assert.True(eigrp > lines.IndexOf("interface FastEthernet0/1"))
        Assert.Equal(" network 10.0.0.0", lines(eigrp + 1))
        Assert.Contains(" ip access-group WEB in", lines)
        ' Named lists come before the numbered lines, both after the routing sections.
        Dim web = lines.IndexOf("ip access-list extended WEB")
        Assert.True(web > eigrp)
        Assert.Equal(" permit tcp any host 10.0.0.1 eq www", lines(web + 1))
        Dim acl10 = lines.IndexOf("access-list 10 deny   host 10.0.0.9")
        Assert.True(acl10 > web)
        Assert.Equal("access-list 10 permit any", lines(acl10 + 1))
        Assert.True(lines.IndexOf("line con 0") > acl10)
    End Sub

    <Fact>
    Public Sub MultilinkBundle_EnabledAgain_StaysEnabled()
        Dim bundle As New MultilinkInterface()
        bundle.Enable = True
        bundle.Enable = True
        Assert.True(bundle.Enable)
    End Sub

End Class
