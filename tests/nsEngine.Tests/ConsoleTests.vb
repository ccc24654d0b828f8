Imports nsEngine

''' <summary>
''' Console commands: the grammar lines of the demo set (Parser_Class) and the routes of execute_cmd
''' (curr filled as Prepare_to_Parse fills it for a found command: every word typed in full).
''' </summary>
Public Class ConsoleTests

    Private ReadOnly mParser As New Parser_Class()

    Private Shared Function NewDevice(ByVal type As String, ByVal mode As Short, ParamArray names() As String) As [global].router_type
        Dim r As [global].router_type = main_bas.init_router()
        r.Device_Type = type
        r.hostname = "R1"
        r.mode = mode
        r.number_of_interfaces = CShort(names.Length)
        ReDim r.interface(names.Length)
        For i As Integer = 1 To names.Length
            r.interface(i).Initialize()
            r.interface(i).interface_name_pretty = names(i - 1)
        Next
        Return r
    End Function

    Private Function Runs(ByVal line As String) As Boolean
        mParser.Parse_Commands(line, False)
        Return mParser.Should_Execute
    End Function

    <Fact>
    Public Sub ExitAndLogout_AtTheExecPrompts_WaitForEnter()
        Dim r = NewDevice("Switch2900", UserMode)
        DispatcherTests.Run(r, "exit")
        Assert.Equal(NoLogMode, r.mode)
        Assert.Equal("WAITING-FOR-A-RETURN", r.Function)
        r = NewDevice("router", PrivMode)
        DispatcherTests.Run(r, "logout")
        Assert.Equal("WAITING-FOR-A-RETURN", r.Function)
    End Sub

    <Fact>
    Public Sub DemoGrammar_The2950SharesThe3550Lines()
        Assert.True(Runs("Switch2900 usermode enable"))
        Assert.True(Runs("Switch2900 privmode show vlan brief"))
        Assert.True(Runs("Switch2900 fastethermode shutdown"))
    End Sub

    <Fact>
    Public Sub ShowIpInterfaceBrief_ListsEachInterface()
        Dim r = NewDevice("router", PrivMode, "FastEthernet0/0", "Serial0/0")
        IP_Functions.ip_address_set_interface(r, 1, "10.0.0.1", "255.255.255.0")
        r.interface(1).line_state = "up"
        r.interface(1).protocol_state = "up"
        r.interface(2).shutdown_state = True
        DispatcherTests.Run(r, "show ip interface brief")
        Assert.Contains(vbCrLf & "Interface                  IP-Address      OK? Method Status                Protocol" & vbCrLf &
                        "FastEthernet0/0            10.0.0.1        YES manual up                    up" & vbCrLf &
                        "Serial0/0                  unassigned      YES unset  administratively down down" & vbCrLf, r.show_output)
    End Sub

    <Fact>
    Public Sub ShowIpRoute_GroupsTheRoutesUnderTheirMajorNetworks()
        Dim r = NewDevice("router", PrivMode, "FastEthernet0/0", "Serial0/0")
        IP_Functions.ip_address_set_interface(r, 1, "192.168.1.1", "255.255.255.0")
        IP_Functions.ip_address_set_interface(r, 2, "10.1.1.1", "255.255.255.252")
        For Each route In {"0.0.0.0 0.0.0.0 S 1 0", "10.2.0.0 255.255.0.0 O 110 65", "10.2.0.0 255.255.0.0 O 110 65 10.1.1.6", "172.16.1.0 255.255.255.0 S 1 0"}
            Dim w() As String = Split(route, " ")
            RouteTable.AddCandidateRoute(r, New [global].routing_table_mail_type With {.route = w(0), .Mask = w(1), .Protocol = w(2), .admin_distance = CShort(w(3)), .metric1 = CInt(w(4)),
                .next_hop = If(w.Length > 5, w(5), "10.1.1.2"), .outgoing_interface = If(w(2) = "O", "Serial0/0", ""), .time_added = Krang_Time})
        Next
        DispatcherTests.Run(r, "show ip route")
        Assert.StartsWith(vbCrLf & "Codes: C - connected, S - static, R - RIP, M - mobile, B - BGP" & vbCrLf, r.show_output)
        Assert.EndsWith(vbCrLf & vbCrLf & "Gateway of last resort is 10.1.1.2 to network 0.0.0.0" & vbCrLf & vbCrLf &
                        "S*   0.0.0.0/0 [1/0] via 10.1.1.2" & vbCrLf &
                        "     10.0.0.0/8 is variably subnetted, 2 subnets, 2 masks" & vbCrLf &
                        "C       10.1.1.0/30 is directly connected, Serial0/0" & vbCrLf &
                        "O       10.2.0.0/16 [110/65] via 10.1.1.2, 00:00:00, Serial0/0" & vbCrLf &
                        "                    [110/65] via 10.1.1.6, 00:00:00, Serial0/0" & vbCrLf &
                        "     172.16.0.0/24 is subnetted, 1 subnets" & vbCrLf &
                        "S       172.16.1.0 [1/0] via 10.1.1.2" & vbCrLf &
                        "C    192.168.1.0/24 is directly connected, FastEthernet0/0" & vbCrLf, r.show_output)
    End Sub

    <Fact>
    Public Sub ShowIpv6Route_ListsAConnectedPrefixOnce_AndALocalRouteOnlyForAnAddressInIt()
        ' Fa0/0 holds 2001:DB8:0:1::1 (its IPv6 child); Fa0/1 holds no address of its prefix.
        Dim r = NewDevice("router", PrivMode, "FastEthernet0/0", "FastEthernet0/1")
        r.number_of_Created_Interfaces = 1
        ReDim Preserve r.interface(3)
        r.interface(3).Initialize()
        r.interface(3).interface_type = "IPV6"
        r.interface(3).Parent_int_number = 1
        r.interface(3).ip_Address = "2001:DB8:0:1::1"
        r.interface(3).ip_address_network_portion = "2001:DB8:0:1::"
        For i As Integer = 1 To 2
            RouteTable.AddCandidateRoute(r, New [global].routing_table_mail_type With {.route = "2001:DB8:0:" & i & "::", .Mask = "64", .Protocol = "C",
                .outgoing_interface = r.interface(i).interface_name_pretty, .outgoing_interface_number = CShort(i)})
        Next
        DispatcherTests.Run(r, "show ipv6 route")
        Assert.EndsWith(vbCrLf & "C   2001:DB8:0:1::/64 [0/0]" & vbCrLf & "     via FastEthernet0/0, directly connected" & vbCrLf &
                        "L   2001:DB8:0:1::1/128 [0/0]" & vbCrLf & "     via FastEthernet0/0, receive" & vbCrLf &
                        "C   2001:DB8:0:2::/64 [0/0]" & vbCrLf & "     via FastEthernet0/1, directly connected" & vbCrLf &
                        "L   FF00::/8 [0/0]" & vbCrLf & "     via Null0, receive" & vbCrLf, r.show_output)
    End Sub

    <Fact>
    Public Sub ShowIpv6DhcpBinding_ExpiresWhenTheLeasesSecondsRunOut_OnATwelveHourClock()
        Dim r = NewDevice("router", PrivMode)
        Dim saved As Short = Krang_Time
        Try
            ' The lease ends 30 seconds after 3 PM tomorrow; the device has run for 600 seconds.
            Krang_Time = 600
            Dim expiry As Date = Today.AddDays(1).AddHours(15)
            Dim secondsLeft As Long = CLng((expiry - Now).TotalSeconds) + 30
            r.dhcpv6_table(1).client_duid = "00030001AABBCCDDEEFF:1"
            r.dhcpv6_table(1).ipv6_address = "2001:DB8::10"
            r.dhcpv6_table(1).expiration = Krang_Time + secondsLeft
            DispatcherTests.Run(r, "show ipv6 dhcp binding")
            Assert.Contains("expires at " & expiry.ToString("MMM d yyyy hh:mm tt") & " (" & secondsLeft & " seconds)", r.show_output)
        Finally
            Krang_Time = saved
        End Try
    End Sub

    <Fact>
    Public Sub ShowMacAddressTable_KeepsTheLineForTheTableBuiltAfterIt()
        Dim s = NewDevice("Switch3550", PrivMode, "FastEthernet0/1")
        DispatcherTests.Run(s, "show mac-address-table dynamic")
        Assert.Equal("MAC-TABLE", s.Function)
        Assert.Equal("dynamic", backupCurr.foundcmds(3))
    End Sub

    <Fact>
    Public Sub StpPort_ThatHeardNoBpdu_IsDesignated()
        ' Each port knows only this switch: as a new instance leaves it (port 1: the bridge
        ' priority of VLAN 10, cost 0) or as a reset port does (port 2: priority 32768, its cost).
        Dim s = NewDevice("Switch3550", PrivMode, "FastEthernet0/1", "FastEthernet0/2")
        s.my_Lowest_Mac = "0000.0000.0005"
        ReDim s.stp_Priority(1)
        s.stp_Priority(1) = "32778"
        For i As Integer = 1 To 2
            s.interface(i).Is_Connected = True
            ReDim s.interface(i).STP_Int(1)
            s.interface(i).STP_Int(1).Best_Learned_mac = s.my_Lowest_Mac
            s.interface(i).STP_Int(1).Best_Learned_Priority = If(i = 1, 32778, 32768)
            s.interface(i).STP_Int(1).Best_Learned_Cost = If(i = 1, 0S, 19S)
        Next
        newswitch.Find_STP_DP_RP(1, 1, s)
        For i As Integer = 1 To 2
            Assert.True(s.interface(i).STP_Int(1).is_Designated_port)
            Assert.False(s.interface(i).STP_Int(1).STP_Shutdown)
        Next
    End Sub

    <Fact>
    Public Sub ClockRate_IsKeptOnTheSerialInterface_AndShownForADceEnd()
        Dim r = NewDevice("router", SeriMode, "Serial0/0")
        r.interface(1).is_DCE = True
        r.SetCurrentInterfaceNumber(1)
        DispatcherTests.Run(r, "clock rate 64000")
        Assert.Equal("64000", r.interface(1).clock_rate)
        Assert.Contains(vbCrLf & " clock rate 64000" & vbCrLf, cmds_show.Build_Running_Config())
    End Sub

    ''' <summary>The device side of the setup dialogue: two FastEthernet ports; keeps what is shown.</summary>
    Private Class SetupDevice
        Implements ISetupWizardEventHandler
        Public ReadOnly Shown As New System.Text.StringBuilder
        Public Sub OutputReceived(ByVal sender As Object, ByVal e As OutputReceivedEventArgs) Implements ISetupWizardEventHandler.OutputReceived
            Shown.AppendLine(e.Output)
        End Sub
        Public Function IsFirstRun() As Boolean Implements ISetupWizardEventHandler.IsFirstRun
            Return True
        End Function
        Public ReadOnly Property Hostname As String Implements ISetupWizardEventHandler.Hostname
            Get
                Return "Router"
            End Get
        End Property
        Public Function GetInterfaceNameList() As List(Of String) Implements ISetupWizardEventHandler.GetInterfaceNameList
            Return New List(Of String) From {"FastEthernet0/0", "FastEthernet0/1"}
        End Function
        Public Function GetInterfaceSummary() As String Implements ISetupWizardEventHandler.GetInterfaceSummary
            Return ""
        End Function
        Public Function IsInterfaceNameValid(ByVal pName As String) As Boolean Implements ISetupWizardEventHandler.IsInterfaceNameValid
            Return True
        End Function
    End Class

    <Fact>
    Public Sub SetupDialogue_ShowsTheSubnetBits_AndTakesAnIPv6InterfaceAddress()
        Dim device As New SetupDevice
        Dim wizard As New SetupWizard(SetupWizard.SetupWizardDeviceTypeEnum.Router, device)
        ' Extended setup up to the interfaces: the first gets 10.1.1.1/24, the second 2001:DB8::1/64
        ' (an IPv6 address has no class mask to take by default).
        For Each answer As String In New String() {"yes", "no", "no", "", "secret1", "pass1", "vty1", "", "", "", "",
                                                   "yes", "yes", "10.1.1.1", "255.255.255.0", "",
                                                   "yes", "yes", "2001:DB8::1", "", "64", ""}
            wizard.ExecuteInput(answer)
        Next
        Dim shown As String = device.Shown.ToString()
        Assert.Contains("Class A network is 10.0.0.0, 16 subnet bits; mask is /24", shown)
        Assert.Contains("Subnet mask for this interface []: " & Environment.NewLine & "% Bad subnet mask", shown)
        Assert.Contains("Subnet mask for this interface []: 64", shown)
        Assert.Contains("mask is /64", shown)
        Assert.Equal("Enter your selection [2]: ", wizard.CurrentPrompt)
    End Sub

    <Fact>
    Public Sub PcConsole_PingTracertAndTheDhcpClient()
        Assert.True(Runs("pc usermode ping 10.0.0.1"))
        Assert.True(Runs("pc usermode tracert 10.0.0.1"))
        Assert.True(Runs("pc usermode ipconfig /renew"))
        Assert.False(Runs("pc usermode ipconfig"))
        Dim pc = NewDevice("pc", UserMode, "Ethernet0")
        DispatcherTests.Run(pc, "tracert 10.0.0.1")
        Assert.Equal("TRACEROUTE", pc.Function)
        Assert.Equal("10.0.0.1", pc.do_ping_packet.ip_dest_address)
        DispatcherTests.Run(pc, "ipconfig /renew")
        Assert.Equal("DHCP_REQUEST", pc.Function)
        DispatcherTests.Run(pc, "ipconfig /release6")
        Assert.Equal("DHCPV6_REQUEST", pc.Function)
    End Sub

    <Fact>
    Public Sub ExtendedTraceroute_AsksAgainForAMaximumBelowTheMinimumOrABadPort()
        Dim wizard As New ExtendedTraceroute()
        For Each answer In {"", "10.0.0.1", "", "", "", "", "40", ""}
            wizard.ExecuteInput(answer)
        Next
        Assert.Equal("Maximum Time to Live [30]: ", wizard.CurrentPrompt)
        wizard.ExecuteInput("50")
        wizard.ExecuteInput("abc")
        Assert.Equal("Port Number [33434]: ", wizard.CurrentPrompt)
        wizard.ExecuteInput("33435")
        Assert.Equal(50, wizard.MaximumTtl)
        Assert.Equal(33435, wizard.PortNumber)
    End Sub

End Class
