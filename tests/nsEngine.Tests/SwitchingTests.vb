Imports nsEngine

Public Class SwitchingTests

    <Fact>
    Public Sub VlanList_IsSortedWithoutRepeats_AndRunsOfThreeCollapse()
        Assert.Equal("1-3,5,10,11", newswitch.Create_Pretty_Vlan_List("5,1-3,,3,10,11"))
        Assert.Equal("1,2,4-6", newswitch.Create_Pretty_Vlan_List("6,,5,4,2,1,"))
        Assert.Equal("", newswitch.Create_Pretty_Vlan_List(",,x,"))
    End Sub

    ''' <summary>
    ''' A switch with bridge priority 32768 and MAC 0000.0000.0005 and three cabled ports of port
    ''' priority 128, each having learned root (priority, MAC), the cost to it through the port and
    ''' the neighbour (port priority 128, MAC), as a BPDU carries them.
    ''' </summary>
    Private Shared Function BuildSwitch() As [global].router_type
        Dim s As [global].router_type = main_bas.init_router()
        s.Device_Type = "Switch2900"
        s.number_of_interfaces = 3
        s.my_Lowest_Mac = "0000.0000.0005"
        ReDim s.stp_Priority(0)
        ReDim s.stp_designated_root_add(0)
        ReDim s.stp_designated_root_priority(0)
        ReDim s.stp_designated_root_cost(0)
        ReDim s.stp_designated_root_port(0)
        s.stp_Priority(0) = "32768"
        ReDim s.interface(3)
        For i As Integer = 1 To 3
            s.interface(i).Initialize()
            s.interface(i).interface_name_pretty = "FastEthernet0/" & i
            s.interface(i).Is_Connected = True
            ReDim s.interface(i).STP_Int(0)
            s.interface(i).STP_Int(0).cost = 19
            s.interface(i).STP_Int(0).MyPortPriority = 128
        Next
        Return s
    End Function

    Private Shared Sub Learn(ByRef s As [global].router_type, ByVal port As Integer, ByVal rootMac As String, ByVal cost As Short, ByVal neighborMac As String)
        s.interface(port).STP_Int(0).Best_Learned_Priority = 32768
        s.interface(port).STP_Int(0).Best_Learned_mac = rootMac
        s.interface(port).STP_Int(0).Best_Learned_Cost = cost
        s.interface(port).STP_Int(0).neighbor_priority = 128
        s.interface(port).STP_Int(0).neighbor_mac = neighborMac
    End Sub

    <Fact>
    Public Sub Stp_OwnLowestBridgeIsRoot_AndAllItsPortsAreDesignated()
        Dim s = BuildSwitch()
        ' Two links to a neighbour that has this switch as root at its cost 19 (19 + 19).
        Learn(s, 1, "0000.0000.0005", 38, "0000.0000.0009")
        Learn(s, 2, "0000.0000.0005", 38, "0000.0000.0009")
        newswitch.Find_STP_DP_RP(1, 0, s)
        Assert.Equal("0000.0000.0005", s.stp_designated_root_add(0))
        For i As Integer = 1 To 3
            Assert.False(s.interface(i).STP_Int(0).Is_Root_Port)
            Assert.True(s.interface(i).STP_Int(0).is_Designated_port)
        Next
    End Sub

    <Fact>
    Public Sub Stp_PicksCheapestRootPort_DesignatesOrBlocksTheOthers()
        Dim s = BuildSwitch()
        ' Port 1 reaches root 0000.0000.0001 directly (cost 0 + 19); ports 2 and 3 through
        ' neighbours at cost 19 (19 + 19).
        Learn(s, 1, "0000.0000.0001", 19, "0000.0000.0001")
        Learn(s, 2, "0000.0000.0001", 38, "0000.0000.0002")
        Learn(s, 3, "0000.0000.0001", 38, "0000.0000.0009")
        newswitch.Find_STP_DP_RP(1, 0, s)

        Assert.Equal("0000.0000.0001", s.stp_designated_root_add(0))
        Assert.Equal(19S, s.stp_designated_root_cost(0))
        Assert.Equal("FastEthernet0/1", s.stp_designated_root_port(0))
        Assert.True(s.interface(1).STP_Int(0).Is_Root_Port)
        ' Ports 2 and 3: the neighbour offers cost 19, this switch 19 too, at equal port priority;
        ' the lower MAC wins, port 2's neighbour's and this switch's over port 3's neighbour.
        Assert.False(s.interface(2).STP_Int(0).is_Designated_port)
        Assert.True(s.interface(2).STP_Int(0).STP_Shutdown)
        Assert.True(s.interface(3).STP_Int(0).is_Designated_port)
        Assert.False(s.interface(3).STP_Int(0).STP_Shutdown)
    End Sub

    <Fact>
    Public Sub VlanInterface_TakesTheMacOneBelowPortOne_InFourDigitGroups()
        Dim s As [global].router_type = main_bas.init_router()
        s.number_of_interfaces = 1
        ReDim s.interface(1)
        s.interface(1).Initialize()
        s.interface(1).mac_address = "00D0.0003.0002"
        Various_Functions.InitializeCreatedVlanInterfaceForSwitch(s)
        Assert.Equal("00D0.0003.0001", s.interface(2).mac_address)
    End Sub

    <Fact>
    Public Sub CatalystPortcost_AboveTheShortRange_IsStored()
        Dim s As [global].router_type = main_bas.init_router()
        s.Device_Type = "Switch5000"
        s.mode = SwitchMode
        s.number_of_interfaces = 1
        ReDim s.interface(1)
        s.interface(1).Initialize()
        s.interface(1).interface_name_pretty = "1/1"
        ReDim s.interface(1).STP_Int(0)
        DispatcherTests.Run(s, "set spantree portcost 1/1 40000")
        Assert.Equal(40000, s.interface(1).STP_Int(0).Best_Learned_Cost)
    End Sub

    <Fact>
    Public Sub VtpMode_IsTakenWithoutAnInvalidInputMark()
        Dim s As [global].router_type = main_bas.init_router()
        s.Device_Type = "Switch2900"
        s.mode = GlobMode
        DispatcherTests.Run(s, "vtp mode transparent")
        Assert.Equal("Transparent", s.Switch.vtp_mode)
        Assert.DoesNotContain("Invalid input", s.show_output)
    End Sub

    <Fact>
    Public Sub NewVlan_WithoutAName_IsNamedInFourDigits()
        Dim s As [global].router_type = main_bas.init_router()
        s.Device_Type = "Switch2900"
        s.mode = GlobMode
        DispatcherTests.Run(s, "vlan 1000")
        Assert.Equal("VLAN1000", s.Switch.vlans(1).vlan_name)
    End Sub

    <Fact>
    Public Sub Switchport_OnARoutedPortChannelWithMembers_IsRejected_AndThePortStaysRouted()
        Dim s As [global].router_type = main_bas.init_router()
        s.Device_Type = "Switch3550"
        s.mode = FastEtherMode
        s.number_of_interfaces = 1
        ReDim s.interface(1)
        s.interface(1).Initialize()
        s.interface(1).interface_type = "PORTCHANNEL"
        s.interface(1).Switchport_Disabled = True
        s.interface(1).portChannel = New PortChannelInterface()
        s.interface(1).portChannel.AddPort(2)
        s.SetCurrentInterfaceNumber(1)
        DispatcherTests.Run(s, "switchport")
        Assert.Contains("Command rejected: Not a convertible port.", s.show_output)
        Assert.True(s.interface(1).Switchport_Disabled)
    End Sub

    <Fact>
    Public Sub ShutPort_IsAdministrativelyDown_SwitchedAndBlockedOrRouted()
        ' Port 1 was blocked by spanning tree, port 2 was made a routed port (which resets its
        ' spanning tree to blocked); then both were shut down.
        Dim s = BuildSwitch()
        s.Device_Type = "Switch3550"
        s.interface(1).STP_Int(0).STP_Shutdown = True
        s.interface(2).STP_Int(0).STP_Shutdown = True
        s.interface(2).Switchport_Disabled = True
        For i As Integer = 1 To 2
            s.interface(i).shutdown_state = True
            Assert.Equal("disabled", newswitch.GetInterfaceHardwareStatus(s, i))
            Assert.Equal("administratively down down", Various_Functions.GetLineProtocolText(s, i))
        Next
    End Sub

    <Fact>
    Public Sub InterfaceNumber_OfAVlanInterface_TakesAllItsDigits()
        Dim s = BuildSwitch()
        s.number_of_Created_Interfaces = 2
        ReDim Preserve s.interface(5)
        s.interface(4).interface_name_pretty = "Vlan0100"
        s.interface(5).interface_name_pretty = "Vlan1000"
        temp_router = s
        Assert.Equal(4S, newswitch.Return_Interface_number("vlan", "100"))
        Assert.Equal(5S, newswitch.Return_Interface_number("vlan1000", ""))
    End Sub

    <Fact>
    Public Sub NoInstance0_KeepsTheMstInstances()
        Dim s = BuildSwitch()
        s.mode = MSTMode
        s.STP_Instance_Num_of = 1
        ReDim s.Switch.STP_MST_Inst(1)
        s.Switch.STP_MST_Inst(0).vlans = "1,3-4094"
        s.Switch.STP_MST_Inst(1).vlans = "2"
        DispatcherTests.Run(s, "instance 0", True)
        Assert.Equal(1S, s.STP_Instance_Num_of)
        Assert.Equal("1,3-4094", s.Switch.STP_MST_Inst(0).vlans)
    End Sub

    <Fact>
    Public Sub PortChannelHash_SourceXorDestinationIp_PicksTheMember()
        Dim packet As New [global].packet_type With {.ip_source_address = "10.0.0.1", .ip_dest_address = "10.0.0.2"}
        Dim hash As String = Etherchannel.EtherchannelComputeLoadBalanceHash(packet, [global].port_channel_load_balance_enum.src_dst_ip)
        Assert.Equal("11", Etherchannel.GetBinarySignificantDigits(hash, 4))
    End Sub

End Class
