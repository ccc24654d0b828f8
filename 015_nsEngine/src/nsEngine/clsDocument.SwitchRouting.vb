' Takes routing and authentication traffic that arrives at a switching device and either applies
' it to the local routing table or queues it for the matching protocol handler. Routes_for_Switch
' is the entry point for routing updates: it maps the incoming VLAN to its VLAN interface, calls
' Set_Switch_Interface_Routing_Protocol to switch protocol flags on for the member ports, then
' branches on layer4_protocol. Authenticate_Tacacs_User and the ARP flood in
' Do_Broadcast_ARP_Switch share the router's ARP table, and the sentinel route number 99 selects
' the flooding path. The PIM and RP routines build multicast control packets from per-interface
' and router-wide PIM settings.
Option Strict Off
Option Explicit On
Imports System

Imports System.Threading
Imports System.Timers
Imports System.Windows.Threading

Namespace nsEngine
Partial Public Class clsDocument



    ''' <summary>
    ''' Counts calls to Set_Switch_Interface_Routing_Protocol since the per-port protocol flags were
    ''' last cleared; it persists across calls on this document.
    ''' </summary>
    Private ProtocolSetCount As Short

    ''' <summary>
    ''' Sends an AAA-REQUEST to tacacs_ip and marks the router unauthenticated until a reply
    ''' arrives. With no VLAN it uses normal IP routing. With a VLAN it resolves the server's MAC
    ''' itself, broadcasting an ARP if needed, and sends out the VLAN interface. Because packet is
    ''' ByRef, the caller's packet also receives the TACACS database copied from temp_telnet.
    ''' </summary>
    Private Sub Authenticate_Tacacs_User(ByRef packet As packet_type, ByRef tacacs_ip As String, Optional ByRef current_vlan As String = "", Optional ByRef authentication_type As String = "")
        Dim current_port As Short
        Dim i As Integer

        Router.aaa.authenticated = False
        Dim aaa_packet As packet_type
        ' The request is built in aaa_packet and sent from there, so the caller's packet keeps its
        ' original addressing.
        aaa_packet = packet

        aaa_packet.ip_dest_address = tacacs_ip
        aaa_packet.layer3_protocol = "IP"
        aaa_packet.layer4_protocol = "AAA-REQUEST"
        aaa_packet.aaa.tacacs_key = Router.aaa.tacacs.Key
        aaa_packet.ttl = 15

        'now we need an arp entry for the destination

        If current_vlan = "" Then ' The incoming vlan from authentication type
            ip_route_packet(aaa_packet)
        Else
            ' Scans physical and created interfaces for a name starting with "vlan" in any case
            ' whose VLAN equals current_vlan; the first match wins, and current_port stays 0 if
            ' none matches.
            For i = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If LCase(Left(Router.interface(i).interface_name_pretty, 4)) = "vlan" Then
                    If Router.interface(i).vlan = current_vlan Then
                        current_port = i
                        Exit For
                    End If
                End If
            Next i

            ' Looks up the server's MAC; on a hit the loop exits early with i at most
            ' number_arp_entries.
            For i = 1 To rlocal.number_arp_entries
                If rlocal.arp_table(i).ip_Address = tacacs_ip Then
                    aaa_packet.layer2_dest_mac = rlocal.arp_table(i).mac_address
                    Exit For
                End If
            Next i

            ' A miss leaves i at number_arp_entries + 1; an empty table skips the loop, so it is
            ' tested separately. Either way an ARP is broadcast.
            If rlocal.number_arp_entries = 0 Or i = rlocal.number_arp_entries + 1 Then
                ' The "AA" prefix and route number 99 make Do_Broadcast_ARP_Switch flood the
                ' request. Nothing for good_matched_route becomes 0, and no VLAN is passed, so the
                ' flood uses the empty-VLAN match rules.
                Do_Broadcast_ARP_Switch(aaa_packet, "AA" & tacacs_ip, 99, Nothing)
                Successfull_ARP = False
                'Verify that it got into arp table, otherwise packet is lost (switch does not flood unknown MAC into the vlan)
                aaa_packet.ip_dest_address = tacacs_ip
                ' The ARP table is searched again after the broadcast; if the reply has not filled
                ' it, layer2_dest_mac keeps whatever value it had before.
                For i = 1 To rlocal.number_arp_entries
                    If rlocal.arp_table(i).ip_Address = tacacs_ip Then
                        aaa_packet.layer2_dest_mac = rlocal.arp_table(i).mac_address
                        Exit For
                    End If
                Next i
            End If
            Forward_Packet_from_Vlan_Int(current_port, aaa_packet, "")
        End If
        ' Only telnet or enable logins get the TACACS user database attached, and only when
        ' temp_telnet holds at least one entry.
        If packet.aaa.tacacs_telnet = True Or packet.aaa.tacacs_enable = True Then
            If temp_telnet.tacacs_db_count > 0 Then
                packet.aaa.tacacs_db_count = temp_telnet.tacacs_db_count
                ReDim packet.aaa.tacacs_db(temp_telnet.tacacs_db_count)
                packet.aaa.tacacs_db = CType(temp_telnet.tacacs_db.Clone, tacacs_database())
            End If
        End If
    End Sub

    ''' <summary>
    ''' current_active_interface is the receiving port and current_vlan its VLAN (empty for a routed
    ''' port). Route installs use the VLAN interface's name and IP when a VLAN is given, but always
    ''' pass current_active_interface as the interface number.
    ''' </summary>
    Private Sub Routes_for_Switch(ByRef packet As packet_type, ByRef current_active_interface As Short, ByRef current_vlan As String)
        Dim i As Short

        Dim current_port As Short
        ' Unlike the TACACS lookup, "vlan" may appear anywhere in the name, and the loop does not
        ' exit early, so the last matching interface is used.
        For i = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If InStr(1, Router.interface(i).interface_name_pretty, "vlan", CompareMethod.Text) Then
                If Router.interface(i).vlan = current_vlan Then
                    current_port = i
                End If
            End If
        Next i
        ' Runs before any protocol branch, so member ports have their protocol flags set before
        ' the enabled checks below read them.
        Set_Switch_Interface_Routing_Protocol(packet.layer4_protocol, current_port)

        If packet.layer4_protocol = "RIP" Then
            If Router.Debug_IP_Rip = True Then
                Output_Debug_Ip_Rip_Receiving(packet, current_active_interface)
            End If
            ' RIP updates are applied only when RIP is on globally and on the receiving port, and
            ' that port is not passive.
            If Router.rtr.rip_enabled = True And Router.interface(current_active_interface).rip_enabled = True And Not Router.rtr.IsRipInterfacePassive(Router.interface(current_active_interface).interface_name_pretty) Then
                For i = 1 To packet.ip_routes_number_of ' See if we need to update our routing table.
                    ' Routes this router originated are ignored, so its own advertisements are
                    ' never learned back.
                    If packet.route(i).originating_router <> Router.my_router_number Then
                        NET_PORTION = packet.route(i).route
                        Dim ad As Double = 22
                        Dim mask As String = packet.route(i).Mask
                        Dim interface_name As String
                        Dim interface_ip As String
                        If current_vlan <> "" Then  'Routing through vlan
                            interface_name = Router.interface(current_port).interface_name_pretty
                            interface_ip = Router.interface(current_port).ip_Address
                        Else
                            interface_name = Router.interface(current_active_interface).interface_name_pretty
                            interface_ip = Router.interface(current_active_interface).ip_Address
                        End If

                        Dim ar As Integer = 120
                        Dim ip As String = packet.ip_source_address
                        Dim ro As String = "R"
                        Dim metric As Integer = packet.route(i).metric1
                        ' Without version 2, a route whose classful network differs from the
                        ' sender's is replaced by its classful network and class mask. With
                        ' version 2, routes not flagged rip_v2 are set to metric 16, so the check
                        ' below drops them.
                        If Router.rtr.rip_v2_enabled = False Then
                            If ip_routines.get_classful_network(NET_PORTION) <> ip_routines.get_classful_network(ip) Then
                                NET_PORTION = ip_routines.get_classful_network(NET_PORTION)
                                mask = ip_routines.Return_Class_Mask(NET_PORTION)
                            End If
                        Else
                            If Not packet.route(i).rip_v2 Then
                                metric = 16
                            End If
                        End If
                        ' Only metrics 0 to 15 are installed; 16 and above are discarded. The mask
                        ' text goes through CShort, so it must be a number, not dotted notation.
                        If metric < 16 Then
                            update_routes(NET_PORTION, interface_name, ip, ad, CShort(mask), CShort(ar), ro, metric, interface_ip, current_active_interface, "", packet.route(i).originating_router, 0, "", 0)
                        End If
                    End If
                Next i
            End If
        End If
        If packet.layer4_protocol = "IPX" Then
            ' IPX routes are accepted only from a sender on the same IPX network as the receiving
            ' port.
            If Find_Ipx_Network(packet.ip_source_address) = Find_Ipx_Network(Router.interface(current_active_interface).ipx_address) Then
                If Router.ipx_routing_enabled = True Then
                    For i = 1 To packet.ipx_routes_number_of ' See if we need to update our routing table.
                        NET_PORTION = packet.ipx_route(i).route
                        Dim interface_name As String
                        Dim interface_ip As String
                        If current_vlan <> "" Then  'Routing through vlan
                            interface_name = Router.interface(current_port).interface_name_pretty
                            interface_ip = Router.interface(current_port).ip_Address
                        Else
                            interface_name = Router.interface(current_active_interface).interface_name_pretty
                            interface_ip = Router.interface(current_active_interface).ip_Address
                        End If
                        Dim ar As Integer = 120
                        Dim ip As String = packet.ip_source_address
                        Dim ro As String = "R"
                        Dim Hop As Integer = packet.hop_count
                        ' Every route in the packet is installed with the packet's hop_count, not
                        ' a per-route value.
                        update_ipx_routes(interface_name, interface_ip, 120, ro, Hop, current_active_interface, NET_PORTION, ip)
                    Next i
                End If
            End If
        End If

        Dim interface_two As Integer

        If packet.layer4_protocol = "IGRP" Then
            If Router.rtr.igrp_enabled = True And Router.interface(current_active_interface).igrp_enabled = True Then

                For i = 1 To packet.ip_routes_number_of ' See if we need to update our routing table.
                    If packet.route(i).originating_router <> Router.my_router_number Then
                        NET_PORTION = packet.route(i).route
                        Dim ad As Double = 22
                        Dim mask As String = packet.route(i).Mask
                        Dim interface_name As String
                        Dim interface_ip As String
                        If current_vlan <> "" Then  'Routing through vlan
                            interface_name = Router.interface(current_port).interface_name_pretty
                            interface_ip = Router.interface(current_port).ip_Address
                        Else
                            interface_name = Router.interface(current_active_interface).interface_name_pretty
                            interface_ip = Router.interface(current_active_interface).ip_Address
                        End If

                        ' The base metric depends on whether the receiving port's name starts with
                        ' "E" (273) or not (651).
                        If Left(Router.interface(current_active_interface).interface_name_pretty, 1) = "E" Then
                            interface_two = 273
                        Else
                            interface_two = 651
                        End If

                        'all we do here is convert the metric to standard metric from from the
                        'converted metric this keeps it within reason.
                        If packet.route(i).metric1 < interface_two And packet.route(i).metric1 <> 1 Then
                            If interface_two Mod 273 = 0 Then
                                packet.route(i).metric1 = interface_two + 112
                            Else
                                packet.route(i).metric1 = interface_two + 213
                            End If
                        ElseIf packet.route(i).metric1 > interface_two And packet.route(i).metric1 <> 1 Then
                            If interface_two Mod 273 = 0 Then
                                packet.route(i).metric1 = packet.route(i).metric1 + 141
                            Else
                                packet.route(i).metric1 = packet.route(i).metric1 + 219
                            End If
                        Else
                            packet.route(i).metric1 = interface_two
                        End If

                        Dim ar As Integer = 100
                        Dim ip As String = packet.ip_source_address
                        Dim t1 As String = "I"
                        Dim Hop As Integer = packet.hop_count + 1
                        ' IGRP routes are always summarised to the classful network when it
                        ' differs from the sender's, whatever the RIP version setting.
                        If ip_routines.get_classful_network(NET_PORTION) <> ip_routines.get_classful_network(ip) Then
                            NET_PORTION = ip_routines.get_classful_network(NET_PORTION)
                            mask = ip_routines.Return_Class_Mask(NET_PORTION)
                        End If
                        ' The AS number is taken from the first configured IGRP AS.
                        update_routes(NET_PORTION, interface_name, ip, ad, CShort(mask), CShort(ar), t1, packet.route(i).metric1, interface_ip, current_active_interface, "", packet.route(i).originating_router, Router.rtr.igrp_as_number(1), "", 0)
                        ' The debug line runs once per accepted route and shows the converted
                        ' metric.
                        If Router.DEbug_Ip_Igrp_Transactions = True Then
                            output_Debug_IP_Igrp_Transactions_Receive(packet, current_active_interface, i, packet.route(i).metric1)
                        End If
                    End If
                Next i
                If Router.Debug_ip_Igrp_Events = True Then
                    output_Debug_Ip_Igrp_Events_Received(packet, current_active_interface)
                End If
            End If
        End If
        If packet.layer4_protocol = "EIGRP" Then
            ' The packet is skipped only when a VLAN was named but no VLAN interface matched it.
            ' With no VLAN (a routed interface), it is queued on the interface it came in on.
            If Not (IsStringEmpty(current_vlan) = False And current_port = 0) Then
                ' Queued on the VLAN interface when one matched, otherwise on the receiving port.
                AddPacketToQueue(Router, If(current_port = 0, current_active_interface, current_port), packet)
            End If
        ElseIf packet.layer4_protocol = "BGP" Then
            ' A BGP packet is queued only if its source is reachable. If not, the thread pauses
            ' 100 ms and checks once more; if it still fails, the packet is dropped.
            If RecursiveRouteLookup(packet.ip_source_address).HasValue Then
                AddPacketToQueue(Router, current_active_interface, packet)
            Else
                System.Threading.Thread.Sleep(100)
                If RecursiveRouteLookup(packet.ip_source_address).HasValue Then
                    AddPacketToQueue(Router, current_active_interface, packet)
                End If
            End If
        ElseIf packet.layer4_protocol = "OSPF" Then
            If Not (IsStringEmpty(current_vlan) = False And current_port = 0) Then
                ' Uses the same skip condition as EIGRP, but always queues on current_port, with
                ' no fallback to the receiving port.
                AddPacketToQueue(Router, current_port, packet)
            End If
        ElseIf packet.layer4_protocol = "ISISHELLO" Then
            add_isis_neighbors(packet)
        ElseIf packet.layer4_protocol = "ISIS" Then
            Dim int_level As Integer
            ' An interface-level IS-IS level overrides the router-wide level; 0 means not set on
            ' the interface.
            If Router.interface(current_active_interface).Isis_level <> 0 Then
                int_level = Router.interface(current_active_interface).Isis_level
            Else
                int_level = Router.rtr.Isis_level
            End If
            ' The port must have IS-IS enabled both globally and locally, and its area must equal
            ' the packet's area ID.
            If Router.rtr.isis_enabled = True And Router.interface(current_active_interface).isis_enabled = True And Router.interface(current_active_interface).isis_area = packet.isis_AreaID Then
                ' Rejects a level 1 port receiving a level 2 packet and a level 2 port receiving a
                ' level 1 packet. Example: int_level 1 with packet level 2 makes the first clause
                ' False. Any other level pairing passes.
                If (int_level <> 1 Or packet.Isis_level <> 2) And (int_level <> 2 Or packet.Isis_level <> 1) Then
                    For i = 1 To packet.ip_routes_number_of ' See if we need to update our routing table.
                        If packet.route(i).originating_router <> Router.my_router_number Then
                            NET_PORTION = packet.route(i).route
                            Dim ad As Double = 22
                            Dim mask As String = packet.route(i).Mask
                            Dim interface_name As String = Router.interface(current_active_interface).interface_name_pretty
                            Dim interface_ip As String = Router.interface(current_active_interface).ip_Address
                            Dim ar As Integer = 115

                            If Left(Router.interface(current_active_interface).interface_name_pretty, 1) = "E" Then
                                interface_two = 10
                            Else
                                interface_two = 20
                            End If

                            ' Adds 10 on ports whose name starts with "E" and 20 on others,
                            ' changing metric1 in the caller's packet. Example: 10 received on an
                            ' "E" port becomes 20.
                            packet.route(i).metric1 = packet.route(i).metric1 + interface_two

                            Dim ip As String = packet.ip_source_address
                            Dim ip2 As String = packet.ip_source_address
                            Dim t1 As String = "i"

                            ' The route code records the packet's level: "i L1" for level 1,
                            ' otherwise "i L2".
                            If packet.Isis_level = 1 Then
                                t1 = "i L1"
                            Else
                                t1 = "i L2"
                            End If

                            update_routes(NET_PORTION, interface_name, ip, ad, CShort(mask), CShort(ar), t1, packet.route(i).metric1, interface_ip, current_active_interface, "", packet.route(i).originating_router, Nothing, "", 0)
                        End If
                    Next i
                End If
            End If
        End If
    End Sub

    Friend Sub Do_Broadcast_ARP_Switch(ByRef pPacket As packet_type, ByRef temp_string As String, ByRef matched_route As Short, ByRef good_matched_route As Short, Optional ByRef Incoming_Int_Name As String = "", Optional ByRef vlan As String = "")
        Dim s_packet As packet_type
        s_packet = pPacket


        Dim seenbefore As Boolean = False
        Dim isIPV6 As Boolean
        ' IPv6 is detected from the original destination, before it is replaced by the ARP target
        ' below.
        If s_packet.ip_dest_address.Contains(":") Then
            isIPV6 = True
        End If

        If Left(temp_string, 2) <> "AA" Then
            Exit Sub
        End If

        If matched_route = 99 Then
            ' matched_route is ByRef, so the caller's 99 is replaced by good_matched_route.
            matched_route = good_matched_route
            seenbefore = True
        End If

        s_packet.ip_dest_address = Right(temp_string, Len(temp_string) - 2)
        s_packet.layer2_dest_mac = BroadcastMac
        s_packet.layer4_protocol = "ARP-REQUEST"

        Dim i As Short
        Dim okay_to_send As Boolean
        If seenbefore Then
            'only need to do this once per arp request to find the destination
            'ill flood it out the particular vlan that contains it.

            ' When we route we always come in on the L3 interface. When we switch we need to flood all access ports in the VLAN of the
            ' incoming port.
            For i = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                'examine every switch port interface.
                If i <= Router.number_of_interfaces Then
                    ' Physical ports with switchporting disabled are skipped; created interfaces
                    ' are not checked for this.
                    If Router.interface(i).Switchport_Disabled Then Continue For
                End If

                ' A port is eligible if its VLAN equals the requested one. With no VLAN requested,
                ' it qualifies if it has an IPv4 address or, for IPv6, its paired IPv6 interface
                ' has an address.
                If Router.interface(i).vlan = vlan Or (vlan = "" And Router.interface(i).ip_Address <> "") _
                                Or (isIPV6 = True And Router.interface(Return_IPv6_Interface_Number(Router, i)).ip_Address <> "" And vlan = "") Then ' We are sending ipv6 broadcast so we need /all ports in this vlan
                    okay_to_send = True
                    ' Devices other than switch2900 also require the target to lie in the port's
                    ' subnet (IPv4) or be covered by the paired IPv6 interface's address and mask;
                    ' a switch2900 floods to every eligible port.
                    If Router.Device_Type.ToLower <> "switch2900" Then
                        okay_to_send = False
                        If isIPV6 = True Then
                            If Return_IPv6_Interface_Number(Router, i) > 0 Then
                                If Is_IPv6_Covered_In_Access_List(s_packet.ip_dest_address, Router.interface(Return_IPv6_Interface_Number(Router, i)).ip_Address, Router.interface(Return_IPv6_Interface_Number(Router, i)).subnet_mask) Then
                                    okay_to_send = True
                                End If
                            End If
                        Else
                            If Is_IP_Covered_In_subnet(s_packet.ip_dest_address, Router.interface(i).ip_Address, Router.interface(i).subnet_mask) = True Then
                                okay_to_send = True
                            End If
                        End If
                    End If
                    'end legacy switch 2900 section


                    If okay_to_send Then

                        ' Only ports that are protocol up, line up and not shut down send the
                        ' request.
                        If Router.interface(i).protocol_state = "up" And Router.interface(i).line_state = "up" And Router.interface(i).shutdown_state = False Then
                            'Only send from interfaces that are up
                            Dim output_port_name As String
                            output_port_name = Router.interface(i).interface_name_pretty
                            ' s_packet is reused for every port, so each send overwrites the
                            ' source interface, addresses and layer-2 fields with that port's
                            ' values.
                            s_packet.source_interface = output_port_name
                            If isIPV6 = True Then
                                s_packet.ip_source_address = Router.interface(Return_IPv6_Interface_Number(Router, i)).ip_Address
                            Else
                                s_packet.ip_source_address = Router.interface(i).ip_Address
                            End If

                            s_packet.layer2_protocol = Router.interface(i).layer2_protocol
                            s_packet.layer2_address = Router.interface(i).mac_address
                            s_packet.layer2_keepalive = False
                            s_packet.layer3_protocol = "IP"
                            s_packet.ttl = 1

                            'Broadcast packets are forwarded to every port in the VLAN that is not the
                            'port that it received it on even if the MAC of the interface that it was received on is the destination.
                            If Router.interface(i).interface_type <> "PORTCHANNEL" Then
                                ' Physical ports send through the patch panel; created (VLAN)
                                ' interfaces pass the request to Forward_Packet_from_Vlan_Int with
                                ' their own VLAN.
                                If i <= Router.number_of_interfaces Then
                                    frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(i).interface_name_pretty, s_packet)
                                Else
                                    Forward_Packet_from_Vlan_Int(i, s_packet, Router.interface(i).vlan)
                                End If
                            Else
                                ' For a port channel, one member link is chosen for this packet,
                                ' and the request goes out of that member's name.
                                Dim intexPt As Integer = EtherchannelSelectInterfaceToSendPacket(Router, s_packet, Router.interface(i).portChannel.PortChannelNumber)
                                frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(intexPt).interface_name_pretty, s_packet)
                            End If
                        End If
                    End If
                End If
            Next i

        Else
            'only ip appears here so we can just send to pPacket
            s_packet.source_interface = Router.ip_routes(matched_route).outgoing_interface
            'send the arp request out the matched route interface
            s_packet.ip_source_address = Router.ip_routes(matched_route).outgoing_interface_ip
            ' Layer-2 protocol and MAC come from the route's outgoing interface number, while the
            ' source interface name and IP come from the route entry itself.
            s_packet.layer2_protocol = Router.interface(Router.ip_routes(matched_route).outgoing_interface_number).layer2_protocol
            s_packet.layer2_address = Router.interface(Router.ip_routes(matched_route).outgoing_interface_number).mac_address
            s_packet.layer2_keepalive = False
            s_packet.layer3_protocol = "IP"

            ' When the outgoing interface has ISL routing, the request is tagged with the VLAN
            ' held in isl_routing(1), which must convert to an integer.
            If Router.interface(Router.ip_routes(matched_route).outgoing_interface_number).isl_routing(0) <> "" Then
                s_packet.TaggedVlan = CInt(Router.interface(Router.ip_routes(matched_route).outgoing_interface_number).isl_routing(1))
            End If

            s_packet.ttl = 1
            frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(Router.ip_routes(matched_route).outgoing_interface_number).interface_name_pretty, s_packet)

        End If

    End Sub

    ''' <summary>
    ''' Turns on RIP, IGRP or IS-IS for every physical port that carries the VLAN of a VLAN
    ''' interface. The flags are cleared periodically based on ProtocolSetCount.
    ''' </summary>
    Private Sub Set_Switch_Interface_Routing_Protocol(ByRef Protocol As String, ByRef current_interface As Short)
        Dim x As Short
        Dim current_Vlan As String
        ' With 3 created interfaces the threshold is 2: calls 1 and 2 raise the count to 2, and
        ' call 3 clears all RIP, IGRP and IS-IS flags, then counts 1. With 1 created interface
        ' every call clears them; with none the flags are never cleared here.
        If Me.ProtocolSetCount = Router.number_of_Created_Interfaces - 1 Then
            For x = 1 To Router.number_of_interfaces
                Router.interface(x).rip_enabled = False
                Router.interface(x).igrp_enabled = False
                Router.interface(x).isis_enabled = False
            Next
            ProtocolSetCount = 0
        End If
        ProtocolSetCount = ProtocolSetCount + 1
        Dim my_vlan As Boolean
        Dim trunk As Boolean
        ' Ports are changed only when current_interface is a VLAN interface.
        If InStr(1, Router.interface(current_interface).interface_name_pretty, "vlan", CompareMethod.Text) Then
            current_Vlan = Router.interface(current_interface).vlan
            For x = 1 To Router.number_of_interfaces
                my_vlan = Router.interface(x).vlan = current_Vlan
                trunk = Router.interface(x).trunk = "on"

                ' And binds tighter than Or, so a port in the VLAN qualifies even when shut down.
                ' A trunk port must support the VLAN and be up.
                If my_vlan = True Or trunk = True And Vlan_Is_Supported(current_Vlan, x, "") And Router.interface(x).shutdown_state = False Then

                    ' EIGRP skips the port; OSPF, BGP and any other protocol change no flag.
                    If Protocol = "EIGRP" Then
                        Continue For
                    ElseIf Protocol = "IGRP" Then
                        Router.interface(x).igrp_enabled = True
                    ElseIf Protocol = "RIP" Then
                        Router.interface(x).rip_enabled = True
                    ElseIf Protocol = "ISIS" Then
                        Router.interface(x).isis_enabled = True
                    End If
                End If
            Next x
        End If
    End Sub

    ''' <summary>
    ''' Sends one PIM-QUERY to the broadcast address out of interface_number, but only if that
    ''' interface has a PIM mode set.
    ''' </summary>
    Sub Send_PIM_Query(ByRef interface_number As Short)

        Dim int As int_type
        Dim pPacket As packet_type
        int = Router.interface(interface_number)
        pPacket = New packet_type
        pPacket.Initialize()
        pPacket.ip_dest_address = BroadcastAddress
        pPacket.layer3_protocol = "IP"
        pPacket.layer4_protocol = "PIM-QUERY"
        'need to do this on each PIM enabled interface
        If int.pim_mode <> "" Then
            pPacket.ip_source_address = Trim(int.ip_Address)
            pPacket.source_interface = int.interface_name_pretty
            pPacket.layer2_cdp.hostname = Router.hostname
            pPacket.layer2_address = int.mac_address
            ' Only frame relay overrides the layer-2 protocol; other interfaces keep the value
            ' from Initialize.
            If int.layer2_protocol = "FRAME-RELAY" Then
                pPacket.layer2_protocol = "FRAME-RELAY"
            End If
            Send_Packet_Out_Interface_To_Network(pPacket, interface_number)
        End If
    End Sub
    ''' <summary>
    ''' For each IGMP group joined on int_num, sends a PIM-JOIN naming that group. It goes out the
    ''' incoming interface of every multicast route for the group given below. One packet object is
    ''' reused for all sends.
    ''' </summary>
    Private Sub Send_PIM_Join(ByRef int_num As Short)
        Dim interface_number As Short
        Dim o As Integer
        Dim i As Integer

        Dim pPacket As New packet_type
        pPacket.Initialize()
        'now stuff in the data

        For o = 1 To Router.interface(int_num).igmp_groups_num_of
            For i = 1 To Router.ip_multicast_routes_num_of
                ' Each match sends one join per IGMP group, and only when the route's incoming
                ' interface has a PIM mode set.
                If Router.ip_multicast_routes(i).group = "224.0.1.39" Then
                    interface_number = Router.ip_multicast_routes(i).incoming_interface
                    pPacket.ip_source_address = Trim(Router.interface(interface_number).ip_Address)
                    pPacket.ip_dest_address = Router.ip_multicast_routes(i).group
                    pPacket.layer4_protocol = "PIM-JOIN"
                    pPacket.pim_Join_Leave_Group = Router.interface(int_num).igmp_groups(o)
                    pPacket.layer3_protocol = "IP"
                    pPacket.ttl = 255
                    If Router.interface(interface_number).pim_mode <> "" Then 'need to do this on each PIM enabled interface
                        pPacket.ip_source_address = Trim(Router.interface(interface_number).ip_Address)
                        pPacket.source_interface = Router.interface(interface_number).interface_name_pretty
                        pPacket.layer2_cdp.hostname = Router.hostname
                        pPacket.layer2_address = Router.interface(interface_number).mac_address
                        If Router.interface(interface_number).layer2_protocol = "FRAME-RELAY" Then
                            pPacket.layer2_protocol = "FRAME-RELAY"
                        End If
                        Send_Packet_Out_Interface_To_Network(pPacket, interface_number)
                    End If
                End If
            Next
        Next o
    End Sub
    ''' <summary>
    ''' Builds an RP announcement whose TTL is the configured scope and whose multicast source is
    ''' the configured interface's IP. It is handed to IP_Route_Multicast starting from that
    ''' interface.
    ''' </summary>
    Sub Send_RP_Announce()
        Dim pPacket As packet_type
        pPacket = New packet_type
        pPacket.Initialize()
        pPacket.ip_dest_address = "224.0.1.39"
        pPacket.ttl = Router.rtr.pim_Send_RP_Announce.scope
        pPacket.ip_multicast_source_address = Router.interface(Router.rtr.pim_Send_RP_Announce.interface).ip_Address
        IP_Route_Multicast(pPacket, Router.rtr.pim_Send_RP_Announce.interface)
    End Sub
    ''' <summary>
    ''' Works like Send_RP_Announce but targets the discovery group and uses pim_Send_RP_Discovery
    ''' settings.
    ''' </summary>
    Sub Send_RP_Discovery()
        Dim pPacket As packet_type
        pPacket = New packet_type
        pPacket.Initialize()
        pPacket.ip_dest_address = "224.0.1.40"
        ' The TTL, the source address and the outgoing interface come from the discovery
        ' settings.
        pPacket.ttl = Router.rtr.pim_Send_RP_Discovery.scope
        pPacket.ip_multicast_source_address = Router.interface(Router.rtr.pim_Send_RP_Discovery.interface).ip_Address
        IP_Route_Multicast(pPacket, Router.rtr.pim_Send_RP_Discovery.interface)
    End Sub
End Class
End Namespace
