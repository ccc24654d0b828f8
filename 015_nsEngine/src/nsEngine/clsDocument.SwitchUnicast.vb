' Sends locally originated unicast traffic for the simulated device and holds several small
' accessors and setup routines that work on the document's shared Router and rlocal state. A DNS
' query goes to each configured name server in turn until the name is marked resolved. Switches
' route such packets through UnicastPacket_Switch, which tries the ARP cache, layer-3 routing, an
' ARP on a matching created interface's subnet, the default gateway and finally a plain ARP
' broadcast. Packets leave through frmPatchPanel.packet_into_panel, Forward_Packet_from_Vlan_Int
' or ip_route_packet. The other members reset router and PC state, list DHCP leases per pool,
' check device addresses and rebuild the host table from hosts file text.
Option Explicit On

Imports System.Text.RegularExpressions

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Builds a DNS question for pNameToResolve and sends it to the servers in
    ''' Router.ip_domain_server in list order. The resolved flag is checked before each send, so
    ''' once Router.NameIsResolved is true the remaining servers get nothing, though the loop still
    ''' runs to its end.
    ''' </summary>
    Friend Sub SendDnsQuery(pNameToResolve As String)

        Dim int_number As Integer
        Dim channel_int As Integer
        Dim dns_query_packet As packet_type
        Dim ip As IIPAddress

        ' One packet object is created here and reused for every server. Initialize is called at
        ' the start of each pass, before its fields are filled in again.
        dns_query_packet = New packet_type

        For Each ip In Router.ip_domain_server
            If Not Router.NameIsResolved Then
                dns_query_packet.Initialize()

                dns_query_packet.layer2_keepalive = False
                dns_query_packet.layer2_cdp.is_cdp_packet = False
                dns_query_packet.layer3_protocol = "IP"
                dns_query_packet.layer4_protocol = "DNS"
                dns_query_packet.ttl = 15
                dns_query_packet.Dns = New Dns.DnsMessage
                dns_query_packet.Dns.Questions.Add(New Dns.DnsMessage.DnsQuestion(pNameToResolve))
                ' A server entry equal to BroadcastAddress turns the query into a broadcast. It is
                ' sent out of every interface that has an address and a protocol state of "up",
                ' each copy carrying that interface's address as its source.
                If ip.ToString = BroadcastAddress Then
                    dns_query_packet.ip_dest_address = BroadcastAddress
                    dns_query_packet.layer2_dest_mac = BroadcastMac
                    ' Interface indices are 1-based and span physical interfaces followed by
                    ' created ones, so the upper bound is the sum of both counts.
                    For int_number = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                        If Router.interface(int_number).ip_Address <> "" AndAlso Router.interface(int_number).protocol_state = "up" Then
                            dns_query_packet.source_interface = Router.interface(int_number).interface_name_pretty
                            dns_query_packet.ip_source_address = Router.interface(int_number).ip_Address
                            dns_query_packet.layer2_protocol = Router.interface(int_number).layer2_protocol
                            dns_query_packet.layer2_address = Router.interface(int_number).mac_address
                            ' The test is a case-insensitive prefix check on the device type. On
                            ' switches, a port-channel sends on one member port chosen by the
                            ' Etherchannel selector. A port with switchporting disabled sends
                            ' directly, and any other port floods within its own VLAN.
                            If LCase(Left(Router.Device_Type, 6)) = "switch" Then
                                If Router.interface(int_number).interface_type = "PORTCHANNEL" Then
                                    ' channel_int is the index of the member interface picked for
                                    ' this packet, and its name is what the patch panel receives.
                                    channel_int = Etherchannel.EtherchannelSelectInterfaceToSendPacket(Router, dns_query_packet, Router.interface(int_number).portChannel.PortChannelNumber)
                                    frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(channel_int).interface_name_pretty, dns_query_packet)
                                ElseIf Router.interface(int_number).Switchport_Disabled Then
                                    frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(int_number).interface_name_pretty, dns_query_packet)
                                Else
                                    Forward_Packet_from_Vlan_Int(CShort(int_number), dns_query_packet, Router.interface(int_number).vlan)
                                End If
                            Else
                                frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(int_number).interface_name_pretty, dns_query_packet)
                            End If
                        End If
                    Next int_number
                ElseIf LCase(Left(Router.Device_Type, 6)) = "switch" Then
                    dns_query_packet.ip_dest_address = ip.ToString
                    UnicastPacket_Switch(dns_query_packet)
                Else
                    dns_query_packet.ip_dest_address = ip.ToString
                    ip_route_packet(dns_query_packet)
                End If

            End If
        Next ip

    End Sub

    ''' <summary>
    ''' Sends a unicast packet from a switch. The order is: a known ARP entry, then L3 routing on
    ''' routing-capable models, then an SVI on the destination's subnet, then the default gateway,
    ''' and last a direct ARP. Every path either transmits or ends at Finished without sending.
    ''' </summary>
    Private Sub UnicastPacket_Switch(ByRef pPacket As packet_type)

        Dim source_int As Integer
        Dim int_number As Integer
        Dim vlan_int_number As Integer
        Dim source_int_number As Integer
        Dim arp_found As Boolean
        Dim arp_int As Short
        Dim arp_int_found As Boolean

        ' Scans the ARP cache for the destination, skipping entries whose interface is shut down.
        ' On a hit the jump leaves int_number indexing that entry, and Send_To_Arp_Entry depends
        ' on this. Both sides of And are evaluated, so the interface lookup runs for every entry.
        For int_number = 1 To rlocal.number_arp_entries
            If pPacket.ip_dest_address = rlocal.arp_table(int_number).ip_Address And Router.interface(rlocal.arp_table(int_number).interface).shutdown_state = False Then GoTo Send_To_Arp_Entry
        Next int_number

        'If we reach here the destination IP address is not on the layer 2 switch
        'so forward out the default gateway if it is set.

        'If the switch is a 3550 or 3750 with IP routing enabled then perform L3 routing


        If (Router.Device_Type = "Switch3550" Or Router.Device_Type = "Switch3700") And Router.Switch.ip_Routing_Enabled = True Then
            ip_route_packet(pPacket)
            GoTo Finished
        End If

        'GET SOURCE PORT


        For int_number = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Not String.IsNullOrEmpty(Router.interface(int_number).ip_Address) AndAlso Router.interface(int_number).protocol_state = "up" Then


                Dim lSourceInterfaceIpAddress As Double = ip_routines.Convert_Dotted_Decimal_Integer(Router.interface(int_number).ip_Address)
                Dim lSourceInterfaceMask As Double = ip_routines.Convert_Dotted_Decimal_Integer(Router.interface(int_number).subnet_mask)
                Dim lSourceInterfaceNetworkAddress = ip_routines.BOOLEAN_AND(lSourceInterfaceIpAddress, lSourceInterfaceMask)

                Dim lDestinationIpAddress As Double = ip_routines.Convert_Dotted_Decimal_Integer(pPacket.ip_dest_address)
                lSourceInterfaceMask = ip_routines.Convert_Dotted_Decimal_Integer(Router.interface(int_number).subnet_mask)

                ' temp_network_address is not declared in this method, so the destination's masked
                ' network is stored in class-level state.
                temp_network_address = ip_routines.BOOLEAN_AND(lDestinationIpAddress, lSourceInterfaceMask)

                If lSourceInterfaceNetworkAddress = temp_network_address Then
                    GoTo IpMatch
                End If

            End If
        Next int_number
        ' When no created interface matched, control skips IpMatch, and arp_int_found stays False.
        GoTo NoIpMatch

' Records the matching interface as source_int and then falls straight through into NoIpMatch.
IpMatch:
        arp_int_found = True
        source_int = int_number

NoIpMatch:
        'ARP FOR THIS IP ADDRESS

        If arp_int_found Then
            ' The ARP request goes out in the VLAN of the interface whose subnet matched.
            ' Afterwards the cache is searched again. If the destination is still not there, the
            ' jump to Finished drops the packet.
            Do_Broadcast_ARP_Switch(pPacket, "AA" & pPacket.ip_dest_address, 99, 0, "", Router.interface(source_int).vlan)
            Successfull_ARP = False
            For int_number = 1 To rlocal.number_arp_entries
                If rlocal.arp_table(int_number).ip_Address = pPacket.ip_dest_address Then
                    GoTo Found_Int
                End If
            Next int_number
            GoTo Finished

Found_Int:
            ' The source MAC comes from the interface the ARP entry points to. The VLAN tag, trunk
            ' encapsulation and source IP are taken from source_int, the matching created
            ' interface.
            pPacket.layer2_address = Router.interface(rlocal.arp_table(int_number).interface).mac_address
            pPacket.layer2_dest_mac = rlocal.arp_table(int_number).mac_address
            ' On a trunk, a tag is set only when the VLAN differs from the native VLAN. A trunk
            ' mode of "ON" uses the configured encapsulation, and "AUTO" uses trunk_encapsulation.
            If Router.interface(rlocal.arp_table(int_number).interface).trunk <> "off" Then 'If Switch has a trunk on this interface - tag with the destination vlan 
                If Router.interface(source_int).operating_native_vlan = Router.interface(source_int).vlan Then
                    'Do Nothing
                Else
                    pPacket.TaggedVlan = Router.interface(source_int).vlan
                End If
                If UCase(Router.interface(source_int).trunk) = "ON" Then
                    pPacket.encapsulation = Router.interface(source_int).trunk_encapsulation_Admin
                ElseIf UCase(Router.interface(source_int).trunk) = "AUTO" Then
                    pPacket.encapsulation = Router.interface(source_int).trunk_encapsulation
                End If
            Else 'Untag this packet as it is destined for a access port
                pPacket.TaggedVlan = Router.interface(source_int).vlan
            End If
            pPacket.ip_source_address = Router.interface(source_int).ip_Address
            frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(rlocal.arp_table(int_number).interface).interface_name_pretty, pPacket)
            GoTo Finished
        Else
            ' This is the default gateway path. It first looks for the gateway in the ARP cache,
            ' and a hit records the gateway's MAC and outgoing interface at Found_Int2.
            If Not String.IsNullOrEmpty(Router.Switch.default_gateway) Then
                'IP address not on local int - forward it out the default gateway if it is set
                For int_number = 1 To rlocal.number_arp_entries
                    If rlocal.arp_table(int_number).ip_Address = Router.Switch.default_gateway Then GoTo Found_Int2
                Next int_number

                'IF WE GET HERE - ARP FOR THE GATEWAY
                GoTo Arp_For_Gateway
Found_Int2:
                pPacket.layer2_dest_mac = rlocal.arp_table(int_number).mac_address
                arp_int = rlocal.arp_table(int_number).interface
                arp_found = True
Arp_For_Gateway:
                If arp_found = False Then ' Do ARP for Default Gateway

                    ' The destination is saved before the gateway ARP and restored after it. This
                    ' way the packet keeps its real destination no matter what the ARP call left
                    ' in that field. Here the VLAN argument is empty, unlike the subnet-match
                    ' path.
                    Dim dest_ip_address_backup = pPacket.ip_dest_address
                    Do_Broadcast_ARP_Switch(pPacket, "AA" & Router.Switch.default_gateway, 99, 0, "", "")
                    Successfull_ARP = False
                    pPacket.ip_dest_address = dest_ip_address_backup
                    For int_number = 1 To rlocal.number_arp_entries
                        If rlocal.arp_table(int_number).ip_Address = Router.Switch.default_gateway Then GoTo Found_Int3
                    Next int_number
                    ' If the gateway still has no ARP entry, arp_found stays False and
                    ' Send_To_Gateway sends nothing.
                    GoTo Send_To_Gateway

Found_Int3:
                    pPacket.layer2_dest_mac = rlocal.arp_table(int_number).mac_address
                    arp_int = rlocal.arp_table(int_number).interface
                    arp_found = True
                End If
Send_To_Gateway:
                If arp_found = True Then
                    ' Only a connected interface that is not shut down sends. int_number still
                    ' indexes the gateway's ARP entry from Found_Int2 or Found_Int3, and its VLAN
                    ' drives the trunk tagging below.
                    If Router.interface(arp_int).Is_Connected = True And Router.interface(arp_int).shutdown_state = False Then
                        pPacket.layer2_address = Router.interface(arp_int).mac_address
                        If Router.interface(arp_int).trunk <> "off" Then 'If Switch has a trunk on this interface - tag with the destination vlan 
                            If Router.interface(arp_int).operating_native_vlan = rlocal.arp_table(int_number).vlan Then
                                'Do Nothing
                            Else
                                pPacket.TaggedVlan = rlocal.arp_table(int_number).vlan
                            End If
                            If UCase(Router.interface(arp_int).trunk) = "ON" Then
                                pPacket.encapsulation = Router.interface(arp_int).trunk_encapsulation_Admin
                            ElseIf UCase(Router.interface(arp_int).trunk) = "AUTO" Then
                                pPacket.encapsulation = Router.interface(arp_int).trunk_encapsulation
                            End If
                        End If
                        'Find the static route with the next hop that equals the default gateway
                        source_int = Find_Static_Route_Source_IP_From_Next_Hop(Router.Switch.default_gateway)
                        ' The lookup returns an interface index, and 0 means no static route has
                        ' the gateway as its next hop. A nonzero result supplies both the source
                        ' IP and the VLAN tag.
                        If source_int <> 0 Then
                            pPacket.ip_source_address = Router.interface(source_int).ip_Address
                            pPacket.TaggedVlan = Router.interface(source_int).vlan
                        Else 'IF no static route exists then use the vlan ip address this packet came in on
                            ' Fallback: the first created interface whose name starts with "VLAN"
                            ' and that has an address and is up supplies the source IP and tag. If
                            ' none qualifies, both stay as they were.
                            For int_number = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                                If UCase(Left(Router.interface(int_number).interface_name_pretty, 4)) = "VLAN" Then
                                    If String.IsNullOrEmpty(Router.interface(int_number).ip_Address) = False Then
                                        If UCase(Router.interface(int_number).protocol_state) = "UP" Then
                                            GoTo foundVlanInt
                                        End If
                                    End If
                                End If
                            Next
                            GoTo NoVlanInt
foundVlanInt:
                            pPacket.ip_source_address = Router.interface(int_number).ip_Address
                            pPacket.TaggedVlan = Router.interface(int_number).vlan
                        End If
' On the fallback path source_int is still 0, so the VLAN flood only happens when a static route
' supplied the source interface.
NoVlanInt:
                        If source_int <> 0 AndAlso Router.interface(source_int).interface_name_pretty.ToLower.Contains("vlan") Then
                            'IF THE SOURCE INTERFACE IS A VLAN - FORWARD OUT ALL PORTS IN THAT VLAN
                            Forward_Packet_from_Vlan_Int(source_int, pPacket, "")
                            GoTo Finished
                        End If
                        ' Reached when no static route supplied a VLAN source interface. The
                        ' packet goes out of the interface where the gateway's ARP entry lives.
                        frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(arp_int).interface_name_pretty, pPacket)
                        GoTo Finished
                    End If
                End If
                ' Reached when the gateway is unresolved or its interface is down or disconnected,
                ' so nothing is sent.
                GoTo Finished

            End If

        End If

        'Do broadcast ARP - forward an ARP request
        Dim saved_dest_ip_address = pPacket.ip_dest_address

        ' This point is reached only when no SVI subnet matched and no default gateway is set. A
        ' gateway that is set but unresolved ends at Finished instead, and the packet is dropped.
        Do_Broadcast_ARP_Switch(pPacket, "AA" & pPacket.ip_dest_address, 99, 0, "", "")
        Successfull_ARP = False
        pPacket.ip_dest_address = saved_dest_ip_address
        ' Each ARP entry matching the destination leads to its own send, because the loop does not
        ' stop at the first hit.
        For int_number = 1 To rlocal.number_arp_entries
            If rlocal.arp_table(int_number).ip_Address = pPacket.ip_dest_address Then
                pPacket.layer2_dest_mac = rlocal.arp_table(int_number).mac_address
                arp_int = rlocal.arp_table(int_number).interface
                If Router.interface(arp_int).Is_Connected = True And Router.interface(arp_int).shutdown_state = False Then
                    pPacket.layer2_address = Router.interface(arp_int).mac_address

                    If Router.interface(arp_int).trunk <> "off" Then 'If Switch has a trunk on this interface - tag with the destination vlan 
                        If Router.interface(arp_int).operating_native_vlan = rlocal.arp_table(int_number).vlan Then
                            'Do Nothing
                        Else
                            pPacket.TaggedVlan = rlocal.arp_table(int_number).vlan
                        End If
                        If UCase(Router.interface(arp_int).trunk) = "ON" Then
                            pPacket.encapsulation = Router.interface(arp_int).trunk_encapsulation_Admin
                        ElseIf UCase(Router.interface(arp_int).trunk) = "AUTO" Then
                            pPacket.encapsulation = Router.interface(arp_int).trunk_encapsulation
                        End If
                    End If
                    'Find the static route with the next hop that equals the default gateway
                    source_int = Find_Static_Route_Source_IP_From_Next_Hop(Router.Switch.default_gateway)
                    ' As on the gateway path, a static route whose next hop is the default gateway
                    ' supplies the source interface.
                    If source_int <> 0 Then
                        pPacket.ip_source_address = Router.interface(source_int).ip_Address
                        pPacket.TaggedVlan = Router.interface(source_int).vlan
                    Else 'IF no static route exists then use the vlan ip address this packet came in on
                        ' A separate counter is used so that int_number keeps indexing the current
                        ' ARP entry of the enclosing loop.
                        For vlan_int_number = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                            If UCase(Left(Router.interface(vlan_int_number).interface_name_pretty, 4)) = "VLAN" Then
                                If String.IsNullOrEmpty(Router.interface(vlan_int_number).ip_Address) = False Then
                                    If UCase(Router.interface(vlan_int_number).protocol_state) = "UP" Then
                                        GoTo foundVlanInt2
                                    End If
                                End If
                            End If
                        Next
                        GoTo NoVlanInt2
foundVlanInt2:
                        pPacket.ip_source_address = Router.interface(vlan_int_number).ip_Address
                        pPacket.TaggedVlan = Router.interface(vlan_int_number).vlan
                    End If
NoVlanInt2:
                    If source_int <> 0 AndAlso Router.interface(source_int).interface_name_pretty.ToLower.Contains("vlan") Then
                        'IF THE SOURCE INTERFACE IS A VLAN - FORWARD OUT ALL PORTS IN THAT VLAN
                        Forward_Packet_from_Vlan_Int(source_int, pPacket, "")
                    Else
                        frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(arp_int).interface_name_pretty, pPacket)
                    End If
                End If
            End If
        Next int_number

        ' Without this jump, control would fall into Send_To_Arp_Entry with int_number past the
        ' end of the ARP table.
        GoTo Finished

' Reached only from the first ARP cache scan. The tag starts as the egress interface's VLAN and is
' replaced by the entry's VLAN on a trunk whose native VLAN differs.
Send_To_Arp_Entry:     'arp entry exists for this mac address
        pPacket.layer2_address = Router.interface(rlocal.arp_table(int_number).interface).mac_address
        pPacket.layer2_dest_mac = rlocal.arp_table(int_number).mac_address
        pPacket.TaggedVlan = Router.interface(rlocal.arp_table(int_number).interface).vlan
        If Router.interface(rlocal.arp_table(int_number).interface).trunk <> "off" Then 'If Switch has a trunk on this interface - tag with the destination vlan 
            If Router.interface(rlocal.arp_table(int_number).interface).operating_native_vlan = rlocal.arp_table(int_number).vlan Then
                'Do Nothing
            Else
                pPacket.TaggedVlan = rlocal.arp_table(int_number).vlan
            End If
            If UCase(Router.interface(rlocal.arp_table(int_number).interface).trunk) = "ON" Then
                pPacket.encapsulation = Router.interface(rlocal.arp_table(int_number).interface).trunk_encapsulation_Admin
            ElseIf UCase(Router.interface(rlocal.arp_table(int_number).interface).trunk) = "AUTO" Then
                pPacket.encapsulation = Router.interface(rlocal.arp_table(int_number).interface).trunk_encapsulation
            End If
        End If

        'Get source port

        source_int = Find_Static_Route_Source_IP_From_Next_Hop(pPacket.ip_dest_address)
        ' Here the destination itself is looked up as a static route next hop. Without a match,
        ' the loop does not exit early, so the last up, addressed created interface, meaning the
        ' one with the highest index, sets the source IP and tag.
        If source_int <> 0 Then
            pPacket.ip_source_address = Router.interface(source_int).ip_Address
            pPacket.TaggedVlan = Router.interface(source_int).vlan
        Else 'IF no static route exists then use the vlan ip address this packet came in on
            For source_int_number = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Not String.IsNullOrEmpty(Router.interface(source_int_number).ip_Address) AndAlso Router.interface(source_int_number).protocol_state = "up" Then
                    pPacket.ip_source_address = Router.interface(source_int_number).ip_Address
                    pPacket.TaggedVlan = Router.interface(source_int_number).vlan
                End If
            Next
        End If


        ' int_number still indexes the ARP entry found before the jump to Send_To_Arp_Entry, because the source
        ' search above uses its own counter.
        frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), rlocal.arp_table(int_number).interface_name_pretty, pPacket)

' Common exit for every path in this method, whether or not a packet was sent.
Finished:
    End Sub

    ''' <summary>
    ''' Returns the shutdown flag of one interface by its 1-based index, the same flag the ARP scans
    ''' above check.
    ''' </summary>
    Public Function GetInterfaceShutdownState(ByVal pInterfaceID As Integer) As Boolean

        Return Router.interface(pInterfaceID).shutdown_state

    End Function

    Public Sub SetFunction(ByVal pFunction As String)

        Router.Function = pFunction

    End Sub

    ''' <summary>
    ''' Checks physical and created interfaces with an exact string compare and stops at the first
    ''' match. No trimming or normalising is done, so the text must match character for character.
    ''' </summary>
    Public Function Is_Ip_on_device(ByRef ip As String) As Boolean
        Dim int_num As Short
        Is_Ip_on_device = False
        For int_num = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(int_num).ip_Address = ip Then
                Is_Ip_on_device = True
                Exit For
            End If
        Next int_num
    End Function

    Public Function GetIPAddressesLeased(ByVal pPoolName As String) As String

        Dim lStrIpAddressesLeased As String = String.Empty
        Dim lIndexOfPool As Integer = Common.GetIndexOfPool(Router.Dhcp_Pool, pPoolName)
        If lIndexOfPool <> -1 Then
            For i = 1 To Router.dhcp_num_of_entries
                If CStr(lIndexOfPool) = Router.dhcp_table(i).list_num Then
                    If lStrIpAddressesLeased <> String.Empty Then
                        lStrIpAddressesLeased = lStrIpAddressesLeased + ","
                    End If
                    lStrIpAddressesLeased = lStrIpAddressesLeased + Router.dhcp_table(i).ip_add
                End If
            Next
        End If
        Return lStrIpAddressesLeased

    End Function

    ''' <summary>
    ''' Resets a router record to its defaults. The existing OSPFv2, OSPFv3 and BGP objects are
    ''' terminated before being replaced, and BGP is left as Nothing. OspfV2 must be created before
    ''' the interface loop, because each interface's OSPF object is built against it.
    ''' </summary>
    Private Sub InitializeRouter(ByRef pRouter As router_type)

        pRouter.rtr.eigrp_AS = New List(Of EigrpRouting.IRouterConfigurator)
        pRouter.PacketQueue.LockObject = New Object
        ' A new queue and lock object replace any existing ones, so packets queued earlier are no
        ' longer reachable through the router.
        pRouter.PacketQueue.Packets = New Queue(Of KeyValuePair(Of Integer, packet_type))
        pRouter.cdp.inputPacketCount = 0
        pRouter.cdp.outputPacketCount = 0

        pRouter.cef_enabled = True
        pRouter.mpls_enabled = True
        ' ISAKMP is on by default; nothing else turns it on, and the crypto show and config
        ' writers read it.
        pRouter.crypto.isakmp_enable = True

        pRouter.history.vty_history_length = 10

        If Not pRouter.rtr.OspfV2 Is Nothing Then
            pRouter.rtr.OspfV2.Terminate()
        End If
        pRouter.rtr.OspfV2 = New OspfProtocol(OspfProtocol.eOspfVersion.Version2,
                                              Me)
        pRouter.rtr.OspfV2.Callback = Me

        If Not pRouter.rtr.OspfV3 Is Nothing Then
            pRouter.rtr.OspfV3.Terminate()
        End If
        pRouter.rtr.OspfV3 = New OspfProtocol(OspfProtocol.eOspfVersion.Version3,
                                              Me)
        pRouter.rtr.OspfV3.Callback = Me

        If Not pRouter.rtr.BgpProcess Is Nothing Then
            pRouter.rtr.BgpProcess.Terminate()
            pRouter.rtr.BgpProcess = Nothing
        End If

        ' OSPF Protocol Object for Each Interface
        Dim lInterfaceNumber As Integer
        ' Gives every interface a port-security limit of one MAC and its default delay. Any
        ' previous per-interface OSPF object is terminated before a new one is attached.
        For lInterfaceNumber = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces

            pRouter.interface(lInterfaceNumber).port_secure_max_mac_count = 1
            pRouter.interface(lInterfaceNumber).Delay = TrafficFunctions.GetDefaultDelayByInterface(pRouter, lInterfaceNumber)
            If Not pRouter.interface(lInterfaceNumber).OspfInterface Is Nothing Then
                pRouter.interface(lInterfaceNumber).OspfInterface.Terminate()
            End If
            pRouter.interface(lInterfaceNumber).OspfInterface = Various_Functions.GetIOspfInterfaceObject(pRouter,
                                                                                                          pRouter.rtr.OspfV2,
                                                                                                          lInterfaceNumber,
                                                                                                          Me)
        Next

        pRouter.ntp = New NtpClient.NtpConfig

        pRouter.ServiceDebugConfiguration = "service timestamps debug uptime"
        pRouter.ServiceDebugFormat = New Logging.UptimeLogFormat(pRouter)
        pRouter.ServiceLogConfiguration = "service timestamps log uptime"
        pRouter.ServiceLogFormat = New Logging.UptimeLogFormat(pRouter)

        'SSH
        pRouter.ip_ssh_retries = 3
        pRouter.ip_ssh_timeout = 120



    End Sub

    ''' <summary>
    ''' A failure to load the default hosts file is logged, and the rest of the PC setup still runs.
    ''' Interface 1 is the only one given an IPv6 IAID and a link-local address, both derived from
    ''' its MAC.
    ''' </summary>
    Private Sub InitializePC(ByRef pRouter As router_type)

        Try
            pRouter.PC.hosts_file_content = Various_Functions.GetDefaultPCHostsFile()
        Catch ex As Exception
            LogError(ex.ToString, "clsDocument::InitializePC()")
        End Try

        pRouter.ip_domain_lookup = True

        pRouter.interface(1).ipv6_iaid = Api.Ipv6Helpers.ConvertMacToDecimal(pRouter, 1)
        pRouter.interface(1).ipv6_link_local = ip_routines.MacToLinkLocalEui64(pRouter.interface(1).mac_address)

        pRouter.vty_login_set = False
    End Sub

    ''' <summary>
    ''' Clears the packet queue of this document's own Router.
    ''' </summary>
    Public Sub ClearPacketQueue2()
        ClearPacketQueue(Router)
    End Sub

    Public Function GetHostname() As String

        Return Router.hostname

    End Function

    Public Function GetHostsFileContent() As String
        Return Router.PC.hosts_file_content
    End Function

    ''' <summary>
    ''' Acts only on PCs; for any other device type the text is neither stored nor parsed. The raw
    ''' text is stored first and then parsed into the host table, which is cleared and rebuilt, so
    ''' names removed from the text disappear.
    ''' </summary>
    Public Sub SaveHostsFile(ByVal pContents As String)

        Dim lHostHasEntries As Boolean = False

        If LCase(Router.Device_Type) = "pc" Then

            Dim lHostNameIpEntryRegEx As New System.Text.RegularExpressions.Regex("^[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\s+\w+")
            Dim lHostIpEntryRegEx As New System.Text.RegularExpressions.Regex("^[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}")
            Dim lIpAddress As String
            Dim lNameAsString As String

            Dim lNewLineTokens() As String
            Dim lNewLineCharacter As Char = vbLf
            Dim lLineSeparators(0) As Char
            Dim lNewEntryLine As String
            lLineSeparators(0) = lNewLineCharacter
            Router.PC.hosts_file_content = pContents
            ' Lines are split on LF only, and Trim removes surrounding spaces. Empty lines and
            ' lines starting with "#" are dropped before matching.
            lNewLineTokens = pContents.Split(lLineSeparators)
            Dim lHostNameToIpAddressDictionary As New Dictionary(Of String, String)
            Dim lListLineEntriesWithoutComments As New List(Of String)
            Dim lFirstCharacterOfCurrentLine As Char

            Dim lMatch As System.Text.RegularExpressions.Match


            For Each lNewLine In lNewLineTokens

                lNewLine = Trim(lNewLine)

                If lNewLine.Length > 0 Then
                    lFirstCharacterOfCurrentLine = lNewLine(0)
                    If lFirstCharacterOfCurrentLine.ToString <> "#" Then
                        lListLineEntriesWithoutComments.Add(lNewLine)
                    End If
                End If

            Next

            For Each lNewEntryLine In lListLineEntriesWithoutComments

                lMatch = lHostNameIpEntryRegEx.Match(lNewEntryLine)

                If Not String.IsNullOrEmpty(lMatch.Value) Then

                    Dim lHostNameIpLine As String = lMatch.Value
                    lIpAddress = lHostIpEntryRegEx.Match(lHostNameIpLine).Value
                    lNameAsString = Trim(lHostNameIpLine.Replace(lIpAddress, ""))
                    ' Is_Ip_Valid is also required, because the pattern alone accepts octets up to
                    ' 999. Only the first address seen for a name is kept, and later lines with
                    ' the same name are ignored.
                    If (Not String.IsNullOrEmpty(lIpAddress)) And (Not String.IsNullOrEmpty(lNameAsString)) And ip_routines.Is_Ip_Valid(lIpAddress) Then
                        If Not lHostNameToIpAddressDictionary.ContainsKey(lNameAsString) Then
                            lHostNameToIpAddressDictionary.Add(lNameAsString, lIpAddress)
                        End If

                    End If

                End If
            Next

            Router.host_table.Clear()

            For Each lKeyValuePair In lHostNameToIpAddressDictionary
                Various_Functions.Add_Ip_Host_Entry(Router, lKeyValuePair.Key, lKeyValuePair.Value)

            Next

        End If

    End Sub

    ''' <summary>
    ''' When the interface has no address of its own, the address returned is that of the interface
    ''' Return_vlan_int_num_that_matches_int_num picks for it.
    ''' </summary>
    Public Function Return_Switch_IP_Address_for_Interface(ByVal intnum As Integer) As String

        If Various_Functions.IsStringEmpty(Router.interface(intnum).ip_Address) Then
            Return Router.interface(Return_vlan_int_num_that_matches_int_num(intnum, "0")).ip_Address
        Else
            Return Router.interface(intnum).ip_Address
        End If

    End Function


End Class

End Namespace
