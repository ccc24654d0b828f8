Imports nsEngine
Imports AccessLists

''' <summary>
''' Commands of the licensed set routed by execute_cmd (the demo grammar does not hold them, so curr
''' is filled here as Prepare_to_Parse fills it for a found command: every word typed in full).
''' </summary>
Public Class DispatcherTests

    ''' <summary>The device under the BGP process: router ID 1.1.1.1, nothing sent.</summary>
    Friend Class Device
        Implements DeviceBase

        Public Event InterfaceAddressChanged As EventHandler(Of InterfaceAddressEventArgs) Implements DeviceBase.InterfaceAddressChanged
        Public Event InterfaceProtocolStateChanged As EventHandler(Of InterfaceProtocolStateEventArgs) Implements IInterfaceStateNotifier.InterfaceProtocolStateChanged
        Public ReadOnly Property Logger As Logging.ILogger Implements DeviceBase.Logger
        Public Function GetRouterID() As IPv4Address Implements DeviceBase.GetRouterID
            Return New IPv4Address("1.1.1.1")
        End Function
        Public Function GetIPv4SourceAddress(ByVal interfaceName As String) As IPv4Address Implements DeviceBase.GetIPv4SourceAddress
            Return Nothing
        End Function
        Public Function GetLocalSourceAddressForDestinationAddress(ByVal address As IPv4Address) As IPv4Address Implements DeviceBase.GetLocalSourceAddressForDestinationAddress
            Return Nothing
        End Function
        Public Function IsPeerDirectlyConnected(ByVal peer As IPv4Address) As Boolean Implements DeviceBase.IsPeerDirectlyConnected
            Return True
        End Function
        Public Sub SendPacket(ByVal packet As Forwarding.DataPacket) Implements DeviceBase.SendPacket
        End Sub
        Public Function GetInterfaceAddress(ByVal interfaceName As String) As IPv4Address Implements IInterfaceInfoProvider.GetInterfaceAddress
            Return Nothing
        End Function
        Public Function GetInterfaceMask(ByVal interfaceName As String) As IPv4Mask Implements IInterfaceInfoProvider.GetInterfaceMask
            Return Nothing
        End Function
        Public Function GetInterfaceProtocolState(ByVal interfaceName As String) As InterfaceProtocolState Implements IInterfaceInfoProvider.GetInterfaceProtocolState
            Return InterfaceProtocolState.Up
        End Function
        Public Function GetProtocolUpInterfaces() As IEnumerable(Of String) Implements IInterfaceInfoProvider.GetProtocolUpInterfaces
            Return New String() {}
        End Function
    End Class

    Friend Shared Function NewRouter(ByVal mode As Short) As [global].router_type
        Dim r As [global].router_type = main_bas.init_router()
        r.Device_Type = "router"
        r.hostname = "R1"
        r.mode = mode
        Return r
    End Function

    ''' <summary>Runs one line as clsDocument does, the words not typed empty as Prepare_to_Parse leaves them: in BGP mode through ExecuteBgpCommand.</summary>
    Friend Shared Sub Run(ByRef r As [global].router_type, ByVal text As String, Optional ByVal no As Boolean = False)
        curr.Initialize()
        For i As Integer = 0 To 26
            curr.cmds(i) = String.Empty
            curr.cmds_with_case(i) = String.Empty
            curr.foundcmds(i) = String.Empty
        Next
        curr.full_cmd = text
        curr.a_NO_command = no
        Dim words() As String = Split(text, " ")
        For i As Integer = 0 To UBound(words)
            curr.cmds_with_case(i + 1) = words(i)
            curr.cmds(i + 1) = LCase(words(i))
            curr.foundcmds(i + 1) = LCase(words(i))
        Next
        r.show_output = ""
        If r.mode = BgpMode Then
            execute_cmd.ExecuteBgpCommand(r, curr)
        Else
            temp_router = r
            execute_cmd.exec_cmd()
            r = temp_router
        End If
    End Sub

    Friend Shared Function BgpConfig(ByVal process As BgpProcess) As String
        Dim output As New Api.ConfigBuilder
        process.GetOutputBuilderFactory().GetDefaultRoute().WriteRoutes(output)
        Return output.ToString()
    End Function

    <Fact>
    Public Sub BgpModeCommands_ConfigureTheProcess_AndNoFormsUndoThem()
        Dim r = NewRouter(BgpMode)
        Dim process As New Routing.Bgp.BgpInstance("100", New Device)
        r.rtr.BgpProcess = process
        Try
            Run(r, "neighbor 10.0.0.2 remote-as 200")
            Run(r, "neighbor 10.0.0.2 weight 50")
            Run(r, "network 10.1.0.0 mask 255.255.0.0")
            Run(r, "bgp log-neighbor-changes", True)
            r.IPv4PrefixLists.Add(New PrefixFilters.IPv4PrefixList("PL1"))
            r.RouteMaps.Add(New RouteFilters.RouteMap("RM1"))
            Run(r, "neighbor 10.0.0.2 prefix-list PL1 in")
            Run(r, "neighbor 10.0.0.2 route-map RM1 out")
            Dim config As String = BgpConfig(process)
            Assert.Contains(" neighbor 10.0.0.2 prefix-list PL1 in", config)
            Assert.Contains(" neighbor 10.0.0.2 route-map RM1 out", config)
            Assert.Contains(" neighbor 10.0.0.2 remote-as 200", config)
            Assert.Contains(" neighbor 10.0.0.2 weight 50", config)
            Assert.Contains(" network 10.1.0.0 mask 255.255.0.0", config)
            Assert.Contains(" no bgp log-neighbor-changes", config)

            ' A setting of a neighbor without remote-as is refused.
            Run(r, "neighbor 10.0.0.3 weight 5")
            Assert.Contains("% Specify remote-as or peer-group commands first", r.show_output)

            Run(r, "neighbor 10.0.0.2", True)
            Run(r, "network 10.1.0.0 mask 255.255.0.0", True)
            Assert.Null(process.FindPeer(New IPv4Address("10.0.0.2")))
            Assert.DoesNotContain("network", BgpConfig(process))

            ' exit leaves BGP mode as any other mode does.
            Run(r, "exit")
            Assert.Equal(GlobMode, r.mode)
        Finally
            process.Terminate()
        End Try
    End Sub

    <Fact>
    Public Sub NoIpRoute_RemovesTheRouteThroughTheHopTyped_OrEveryRouteToThePrefix()
        Dim r = NewRouter(GlobMode)
        Dim routes = {"172.16.0.0 255.255.0.0 10.0.0.2", "172.16.0.0 255.255.0.0 10.0.0.3", "0.0.0.0 0.0.0.0 10.0.0.2"}
        For i As Integer = 0 To 2
            Dim words() As String = Split(routes(i), " ")
            r.static_routes(i + 1).network = words(0)
            r.static_routes(i + 1).Subnet = words(1)
            r.static_routes(i + 1).next_hop = words(2)
        Next
        r.static_routes_number_of = 3

        Run(r, "ip route 172.16.0.0 255.255.0.0 10.0.0.3", True)
        Assert.Equal(2S, r.static_routes_number_of)
        Assert.Equal("10.0.0.2", r.static_routes(1).next_hop)
        Run(r, "ip route 0.0.0.0 0.0.0.0", True)
        Assert.Equal(1S, r.static_routes_number_of)
        Assert.Equal("172.16.0.0", r.static_routes(1).network)
    End Sub

    <Fact>
    Public Sub RouterRip_RunsOnTheInterfacesInItsNetworks_AndPassiveInterfacesAreListed()
        Dim r = NewRouter(GlobMode)
        r.number_of_interfaces = 2
        ReDim r.interface(2)
        For i As Integer = 1 To 2
            r.interface(i).Initialize()
            r.interface(i).interface_name_pretty = "FastEthernet0/" & (i - 1)
        Next
        IP_Functions.ip_address_set_interface(r, 1, "10.0.0.1", "255.255.255.0")
        IP_Functions.ip_address_set_interface(r, 2, "192.168.1.1", "255.255.255.0")

        Run(r, "router rip")
        Assert.Equal(RipMode, r.mode)
        Run(r, "version 2")
        Run(r, "network 10.1.2.3")
        Assert.Equal("10.0.0.0", r.rtr.rip_networks(1))
        Assert.True(r.rtr.rip_v2_enabled)
        Assert.True(r.interface(1).rip_enabled)
        Assert.False(r.interface(2).rip_enabled)

        Run(r, "passive-interface FastEthernet0/0")
        Assert.True(r.rtr.IsRipInterfacePassive("FastEthernet0/0"))
        Run(r, "passive-interface default")
        Run(r, "passive-interface FastEthernet0/1", True)
        Assert.True(r.rtr.IsRipInterfacePassive("FastEthernet0/0"))
        Assert.False(r.rtr.IsRipInterfacePassive("FastEthernet0/1"))

        Run(r, "network 10.0.0.0", True)
        Assert.Equal(0S, r.rtr.rip_number_of_networks)
        Assert.False(r.interface(1).rip_enabled)
    End Sub

    <Fact>
    Public Sub PrefixList_EntriesDecideInSequenceOrder_AndBadRangesAreRefused()
        Dim r = NewRouter(GlobMode)
        Run(r, "ip prefix-list PL1 seq 10 permit 10.1.0.0/16 le 24")
        Run(r, "ip prefix-list PL1 deny 0.0.0.0/0 le 32")
        Dim list As PrefixFilters.IPv4PrefixList = r.IPv4PrefixLists.Single()
        Assert.True(list.IsSubnetIncluded(New IPv4Subnet("10.1.2.0", 24)))
        Assert.False(list.IsSubnetIncluded(New IPv4Subnet("10.2.0.0", 16)))
        Assert.Equal(15, list.HighSequenceNumber)

        Run(r, "ip prefix-list PL1 permit 10.0.0.0/24 le 16")
        Assert.Contains("% Invalid input detected", r.show_output)
        Run(r, "ip prefix-list PL1 seq 10 permit 10.1.0.0/16 le 24", True)
        Assert.Equal(1, list.Count)
        Run(r, "ip prefix-list PL1", True)
        Assert.Empty(r.IPv4PrefixLists)
    End Sub

    <Fact>
    Public Sub RouteMap_ClausesGoToTheEntryBeingEdited()
        Dim r = NewRouter(GlobMode)
        Run(r, "route-map RM1 permit 10")
        Assert.Equal(RMapMode, r.mode)
        Run(r, "set metric 100")
        Run(r, "match tag 5 6")
        Run(r, "set origin igp")
        Dim first As RouteFilters.RouteMapEntry = r.CurrentRouteMapSequence
        Assert.Equal(100, first.Metric)
        Assert.Equal({5, 6}, first.Tags)
        Assert.Equal(BgpAttributes.BgpOrigin.Igp, first.SetLevel)
        Run(r, "match tag 5", True)
        Assert.Equal({6}, first.Tags)

        Run(r, "route-map RM1 deny 20")
        Assert.NotSame(first, r.CurrentRouteMapSequence)
        Assert.Equal(2, r.RouteMaps.Single().EntryList.Count())
        ' With two entries the one meant must be named by its sequence number.
        Run(r, "route-map RM1")
        Assert.Contains("% Please specify the entry by its sequence", r.show_output)
        Run(r, "route-map RM1", True)
        Assert.Empty(r.RouteMaps)
    End Sub

    <Fact>
    Public Sub KeyChain_KeyAndLifetimesGoToTheKeyBeingEdited()
        Dim r = NewRouter(GlobMode)
        Run(r, "key chain KC1")
        Assert.Equal(KeychainMode, r.mode)
        Run(r, "key 1")
        Assert.Equal(KeychainKeyMode, r.mode)
        Run(r, "key-string Secret")
        Run(r, "accept-lifetime 10:00:00 1 jan 2026 duration 3600")
        Run(r, "send-lifetime 10:00:00 1 jan 2026 12:00:00 1 jan 2026")
        With r.key_chains(r.current_keychain_index)
            Assert.Equal("KC1", .keychainName)
            Assert.Equal("Secret", .Keys(1).keyString)
            Assert.Equal(New Date(2026, 1, 1, 10, 0, 0), .Keys(1).acceptLifetimeStartTime)
            Assert.Equal(3600, .Keys(1).acceptLifetimeDuration)
            Assert.Equal(New Date(2026, 1, 1, 12, 0, 0), .Keys(1).sendLifetimeEndTime)
            Assert.Equal(0, .Keys(1).sendLifetimeDuration)
        End With
    End Sub

    <Fact>
    Public Sub ShowCryptoKeyMypubkeyRsa_PrintsEverySectionOfTheKey()
        Dim r = NewRouter(PrivMode)
        Dim size As Short = 512
        cmds_crypto.Generate_RSA_Key(r, size, rsa_key_usage_enum.RSA_GENERAL_USE, "R1.lab")
        Run(r, "show crypto key mypubkey rsa")
        Dim sections() As String = Split(r.crypto.Key.rsa_keys(1).key_data, " ")
        Assert.Contains(" Key Data:" & vbCrLf & "  " & sections(0) & " " & sections(1) & " ", r.show_output)
    End Sub

    <Fact>
    Public Sub DhcpPool_HostWithClientIdentifier_IsAStaticBinding_AndTheDemoRefusesPools()
        Dim r = NewRouter(GlobMode)
        Dim demo As Boolean = DemoMode
        Try
            DemoMode = True
            Run(r, "ip dhcp pool PC1")
            Assert.Equal(GlobMode, r.mode)
            Assert.Equal(0, r.dhcp_number_of)
            DemoMode = False
            Run(r, "ip dhcp pool PC1")
            Assert.Equal(DHCPmode, r.mode)
            Assert.Equal("PC1", r.Dhcp_Pool(r.dhcp_current_num).pool_name)

            Run(r, "host 10.0.0.5 255.255.255.0")
            Assert.Equal(0, r.dhcp_num_of_entries)
            Run(r, "client-identifier 0100.1122.3344.55")
            Assert.Equal(1, r.dhcp_num_of_entries)
            Assert.True(r.dhcp_table(1).isStaticBinding)
            Assert.Equal("10.0.0.5", r.dhcp_table(1).ip_add)
            Assert.Equal("0100.1122.3344.55", r.dhcp_table(1).client_id)

            Run(r, "host", True)
            Assert.Equal(0, r.dhcp_num_of_entries)
            ' Editing the pool again finds it by name.
            Run(r, "exit")
            Run(r, "ip dhcp pool PC1")
            Assert.Equal(DHCPmode, r.mode)
            Assert.Equal(1, r.dhcp_number_of)
        Finally
            DemoMode = demo
        End Try
    End Sub

    <Fact>
    Public Sub AaaAuthentication_PppListKeepsTheLoginList_AndAListWithGroupIsDeleted()
        Dim r = NewRouter(GlobMode)
        Run(r, "aaa authentication login default local")
        Run(r, "aaa authentication ppp default local")
        Assert.Equal("login", r.aaa.authentication(1).auth_mode)
        Assert.Equal("ppp", r.aaa.authentication(2).auth_mode)

        Run(r, "aaa authentication login Admins group tacacs+ local")
        Assert.Equal("admins", r.aaa.authentication(3).auth_list)
        Run(r, "aaa authentication login Admins group tacacs+ local", True)
        Assert.Equal("", r.aaa.authentication(3).auth_mode & "")
    End Sub

    <Fact>
    Public Sub FrameRelayMap_RepeatedOnTheInterface_RewritesItsEntry()
        Dim r = NewRouter(SeriMode)
        ReDim r.interface(2)
        r.interface(2).Initialize()
        r.number_of_interfaces = 2
        r.SetCurrentInterfaceNumber(2)
        Dim demo As Boolean = DemoMode
        Try
            DemoMode = False
            Run(r, "frame-relay map ip 10.0.0.2 102 broadcast")
            Run(r, "frame-relay map ip 10.0.0.2 102 broadcast")
            Assert.Equal("", r.show_output)
            Assert.Equal(1S, r.interface(2).framerelay_map_num_of)
        Finally
            DemoMode = demo
        End Try
    End Sub

    <Fact>
    Public Sub ExtendedAccessList_HostSourceBeforeADottedDestination_MatchesOnlyTheHost()
        Dim r = NewRouter(GlobMode)
        r.access_lists = New List(Of [global].AccessList)
        Run(r, "access-list 101 permit ip host 10.0.0.1 2.2.2.2 0.0.0.0")
        Dim entry As [global].AccessListEntry = r.access_lists.Single().Entries.Single()
        Assert.Equal("0.0.0.0", entry.SourceWildcard)
        Assert.Equal("2.2.2.2", entry.DestIp)
    End Sub

    <Fact>
    Public Sub DhcpPoolNetwork_WithABadAddress_KeepsThePoolsNetwork()
        Dim r = NewRouter(DHCPmode)
        r.dhcp_number_of = 1
        r.dhcp_current_num = 1
        Run(r, "network 10.0.0.0 255.255.255.0")
        Run(r, "network 10.0.0.300 255.255.255.0")
        Assert.Contains("% Invalid input detected at '^' marker.", r.show_output)
        Assert.Equal("10.0.0.0", r.Dhcp_Pool(1).network_start_add)
        Assert.Equal("255.255.255.0", r.Dhcp_Pool(1).network_submask)
    End Sub

End Class
