Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace nsEngine
Partial Public Class clsDocument

    Private Const BroadcastMac As String = "FFFF.FFFF.FFFF"
    Private Const BroadcastAddress As String = "255.255.255.255"

#Region "Route table upkeep"
    ''' <summary>
    ''' Offers a route learned by a routing protocol (or a connected /32 peer route). pMaskSlash is
    ''' the prefix length; pNetworkDecimal is the destination as a number, which the table does
    ''' not need.
    ''' </summary>
    Public Sub update_routes(ByVal pRoute As String, ByVal pOutgoingInterface As String, ByVal pNextHop As String, ByVal pNetworkDecimal As Double, ByVal pMaskSlash As Short, ByVal pAdminDistance As Short, ByVal pProtocol As String, ByVal pMetric As Integer, ByVal pOutgoingInterfaceIp As String, ByVal pInterfaceNumber As Short, ByVal pAsPath As String, ByVal pOriginatingRouter As Short, ByVal pAsNumber As Short, ByVal pRouterId As String, ByVal pTag As Integer)
        Dim entry As New routing_table_mail_type
        entry.route = pRoute
        entry.Mask = If(pRoute IsNot Nothing AndAlso pRoute.Contains(":"), CStr(pMaskSlash), RouteTable.DottedMask(pMaskSlash))
        entry.next_hop = pNextHop
        entry.admin_distance = pAdminDistance
        entry.Protocol = pProtocol
        entry.metric1 = pMetric
        entry.outgoing_interface = pOutgoingInterface
        entry.outgoing_interface_ip = pOutgoingInterfaceIp
        entry.outgoing_interface_number = If(pInterfaceNumber > 0, pInterfaceNumber, CShort(RouteTable.InterfaceIndexByName(Router, pOutgoingInterface)))
        entry.AS_Path = pAsPath
        entry.originating_router = pOriginatingRouter
        entry.AS_Number = pAsNumber
        entry.Router_ID = pRouterId
        entry.Tag = pTag
        entry.age_timer = 0
        entry.time_added = Krang_Time
        RouteTable.AddCandidateRoute(Router, entry)
    End Sub

    ''' <summary>
    ''' Installs a static route. pNextHop is an address or an interface name (a directly
    ''' connected static route). Unless pAlreadySaved, the route is also kept in static_routes
    ''' for the configuration. A next hop that cannot be reached now leaves the route withdrawn
    ''' until the static routes are renewed; pSilent suppresses the message about it.
    ''' </summary>
    Public Sub set_ip_route(ByVal pNetwork As String, ByVal pMask As String, ByVal pNextHop As String, ByVal pAdminDistance As String, ByVal pAlreadySaved As Boolean, ByVal pSilent As Boolean)
        If Not pAlreadySaved AndAlso Various_Functions.StaticRouteIndexOf(Router, pNetwork, pMask, pNextHop, pAdminDistance) < 0 Then
            Router.static_routes_number_of += 1S
            If UBound(Router.static_routes) < Router.static_routes_number_of Then ReDim Preserve Router.static_routes(Router.static_routes_number_of)
            With Router.static_routes(Router.static_routes_number_of)
                .network = pNetwork
                .Subnet = pMask
                .next_hop = pNextHop
                .admin_distance = pAdminDistance
            End With
        End If

        Dim entry As New routing_table_mail_type
        entry.route = pNetwork
        entry.Mask = If(pNetwork.Contains(":"), pMask, RouteTable.DottedMask(RouteTable.MaskLength(pMask)))
        entry.Protocol = "S"
        entry.admin_distance = pAdminDistance
        entry.time_added = Krang_Time
        Dim viaInterface As Integer = RouteTable.InterfaceIndexByName(Router, pNextHop)
        If viaInterface > 0 Then
            entry.outgoing_interface = Router.interface(viaInterface).interface_name_pretty
            entry.outgoing_interface_ip = Router.interface(viaInterface).ip_Address
            entry.outgoing_interface_number = CShort(viaInterface)
        Else
            entry.next_hop = pNextHop
            If Not RouteTable.RecursiveRouteLookup(Router, pNextHop).HasValue Then
                entry.age_timer = RouteTable.WithdrawnAge
                If Not pSilent Then LogError("Next hop " & pNextHop & " is not reachable; static route not installed.", "clsDocument::set_ip_route()")
            End If
        End If
        RouteTable.AddCandidateRoute(Router, entry)
    End Sub

    ''' <summary>
    ''' The route that carries packets to pDestination (the one with the outgoing interface, found
    ''' by following next hops), or Nothing.
    ''' </summary>
    Friend Function RecursiveRouteLookup(ByVal pDestination As String) As routing_table_mail_type?
        Dim index As Integer? = RouteTable.RecursiveRouteLookup(Router, pDestination)
        If Not index.HasValue Then Return Nothing
        Return Router.ip_routes(index.Value)
    End Function

    ''' <summary>
    ''' Empties the ARP cache of learned entries, of one interface (number) or of all (0);
    ''' configured (permanent) entries stay unless pIncludePermanent.
    ''' </summary>
    Public Sub Clear_Arp_Table(ByVal pIncludePermanent As Boolean, ByVal pInterfaceNumber As Integer)
        Dim kept As Integer = 0
        Dim interfaceName As String = If(pInterfaceNumber > 0 AndAlso pInterfaceNumber <= UBound(Router.interface), Router.interface(pInterfaceNumber).interface_name_pretty, "")
        For i As Integer = 1 To rlocal.number_arp_entries
            Dim entry = rlocal.arp_table(i)
            Dim onInterface As Boolean = pInterfaceNumber = 0 OrElse entry.interface_name_pretty = interfaceName
            If onInterface AndAlso (pIncludePermanent OrElse String.IsNullOrEmpty(entry.type)) Then Continue For
            kept += 1
            rlocal.arp_table(kept) = entry
        Next
        For i As Integer = kept + 1 To rlocal.number_arp_entries
            rlocal.arp_table(i) = Nothing
        Next
        rlocal.number_arp_entries = CShort(kept)
    End Sub

    Private Function ArpLookup(ByVal pAddress As String) As String
        For i As Integer = 1 To rlocal.number_arp_entries
            If rlocal.arp_table(i).ip_Address = pAddress Then Return rlocal.arp_table(i).mac_address
        Next
        Return Nothing
    End Function

    Private Sub ArpLearn(ByVal pAddress As String, ByVal pMac As String, ByVal pInterfaceNumber As Integer)
        If String.IsNullOrEmpty(pAddress) OrElse String.IsNullOrEmpty(pMac) Then Exit Sub
        Dim entry As Integer = 0
        For i As Integer = 1 To rlocal.number_arp_entries
            If rlocal.arp_table(i).ip_Address = pAddress Then entry = i
        Next
        If entry = 0 Then
            If rlocal.number_arp_entries >= UBound(rlocal.arp_table) Then Exit Sub
            rlocal.number_arp_entries += 1S
            entry = rlocal.number_arp_entries
        End If
        rlocal.arp_table(entry).ip_Address = pAddress
        rlocal.arp_table(entry).mac_address = pMac
        rlocal.arp_table(entry).[interface] = CStr(pInterfaceNumber)
        rlocal.arp_table(entry).interface_name_pretty = Router.interface(pInterfaceNumber).interface_name_pretty
        rlocal.arp_table(entry).vlan = Router.interface(pInterfaceNumber).vlan
        rlocal.arp_table(entry).age = Krang_Time
    End Sub
#End Region

#Region "Sending"
    ''' <summary>
    ''' Sends an IP packet towards its destination: the limited broadcast goes out of every
    ''' addressed interface; otherwise the route found (a switch without one uses its default
    ''' gateway) gives the outgoing interface and the next hop, whose MAC address comes from the
    ''' ARP cache or is asked for with an ARP request first. A packet with no route or an expired
    ''' TTL is dropped.
    ''' </summary>
    Friend Sub ip_route_packet(ByRef pPacket As packet_type)
        If pPacket.ttl <= 0 OrElse String.IsNullOrEmpty(pPacket.ip_dest_address) OrElse pPacket.ip_dest_address.Contains(":") Then Exit Sub

        If pPacket.ip_dest_address = BroadcastAddress Then
            For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Not Router.interface(i).shutdown_state AndAlso Not String.IsNullOrEmpty(Router.interface(i).ip_Address) Then
                    Dim copy As packet_type = pPacket
                    PrepareOutgoing(copy, i)
                    copy.layer2_dest_mac = BroadcastMac
                    SendPacketOutOfDevice(Router, i, copy)
                End If
            Next
            Exit Sub
        End If

        Dim destination As String = pPacket.ip_dest_address
        Dim routeIndex As Integer? = RouteTable.RecursiveRouteLookup(Router, destination)
        Dim outgoing As Integer
        Dim nextHop As String
        If routeIndex.HasValue Then
            outgoing = Router.ip_routes(routeIndex.Value).outgoing_interface_number
            nextHop = RouteTable.NextHopAddress(Router, destination)
        Else
            Dim gateway As String = If(VB.Left(UCase(Router.Device_Type), 6) = "SWITCH", Router.Switch.default_gateway, Nothing)
            outgoing = If(String.IsNullOrEmpty(gateway), 0, RouteTable.ConnectedInterfaceFor(Router, gateway))
            nextHop = gateway
        End If
        If outgoing = 0 OrElse Router.interface(outgoing).shutdown_state Then Exit Sub

        PrepareOutgoing(pPacket, outgoing)
        If Router.interface(outgoing).layer2_protocol = "ETHERNET" AndAlso VB.LCase(VB.Left(Router.interface(outgoing).interface_name_pretty, 4)) <> "vlan" Then
            Dim mac As String = ArpLookup(nextHop)
            If mac Is Nothing Then
                Do_SingleInterface_Broadcast_ARP(Router, outgoing, nextHop)
                mac = ArpLookup(nextHop)
                If mac Is Nothing Then Exit Sub
            End If
            pPacket.layer2_dest_mac = mac
        End If
        SendPacketOutOfDevice(Router, outgoing, pPacket)
    End Sub

    Private Sub PrepareOutgoing(ByRef pPacket As packet_type, ByVal pInterfaceNumber As Integer)
        With Router.interface(pInterfaceNumber)
            If String.IsNullOrEmpty(pPacket.ip_source_address) Then pPacket.ip_source_address = .ip_Address
            pPacket.source_interface = .interface_name_pretty
            pPacket.layer2_address = .mac_address
            pPacket.layer2_protocol = .layer2_protocol
        End With
        pPacket.layer3_protocol = If(String.IsNullOrEmpty(pPacket.layer3_protocol), "IP", pPacket.layer3_protocol)
        pPacket.router_number = Router.my_router_number
        pPacket.source_device_num = Router.my_router_number
    End Sub

    ''' <summary>
    ''' Puts a packet of a switch's VLAN interface pInterfaceNumber (or of VLAN pVlan) on the
    ''' switch ports: to the port its destination MAC was learned on, or flooded to every cabled
    ''' port of the VLAN (access ports of the VLAN and trunks).
    ''' </summary>
    Friend Sub Forward_Packet_from_Vlan_Int(ByVal pInterfaceNumber As Integer, ByRef pPacket As packet_type, ByVal pVlan As String)
        Dim vlan As String = If(String.IsNullOrEmpty(pVlan), Router.interface(pInterfaceNumber).vlan, pVlan)
        If String.IsNullOrEmpty(vlan) Then vlan = "1"
        If String.IsNullOrEmpty(pPacket.layer2_address) Then pPacket.layer2_address = Router.interface(pInterfaceNumber).mac_address
        SwitchFrame(pPacket, 0, vlan)
    End Sub

    ''' <summary>
    ''' Switches a frame within a VLAN, never back out of pIncomingPort nor out of a port that
    ''' spanning tree blocks.
    ''' </summary>
    Private Sub SwitchFrame(ByRef pPacket As packet_type, ByVal pIncomingPort As Integer, ByVal pVlan As String)
        Dim name As String = "Router" & Router.my_router_number
        If pPacket.layer2_dest_mac <> BroadcastMac Then
            For i As Integer = 1 To rlocal.number_mac_entries
                With rlocal.mac_table(i)
                    If String.Equals(.mac_add, pPacket.layer2_dest_mac, StringComparison.OrdinalIgnoreCase) AndAlso .[interface] > 0 AndAlso .[interface] <> pIncomingPort Then
                        If IsSwitchPortInVlan(.[interface], pVlan) Then frmPatchPanel.packet_into_panel(name, Router.interface(.[interface]).interface_name_pretty, pPacket)
                        Exit Sub
                    End If
                End With
            Next
        End If
        For i As Integer = 1 To Router.number_of_interfaces
            If i <> pIncomingPort AndAlso IsSwitchPortInVlan(i, pVlan) Then
                frmPatchPanel.packet_into_panel(name, Router.interface(i).interface_name_pretty, pPacket)
            End If
        Next
    End Sub

    ''' <summary>
    ''' True when spanning tree blocks pPort for the instance that carries pVlan (instance 0 when
    ''' no instance lists the VLAN).
    ''' </summary>
    Private Function IsStpBlocked(ByVal pPort As Integer, ByVal pVlan As String) As Boolean
        Dim instance As Integer = 0
        If Router.Switch.STP_MST_Inst IsNot Nothing Then
            For t As Integer = 0 To Math.Min(Router.STP_Instance_Num_of, UBound(Router.Switch.STP_MST_Inst))
                If isVlanInList(pVlan, Router.Switch.STP_MST_Inst(t).vlans) Then
                    instance = t
                    Exit For
                End If
            Next
        End If
        With Router.interface(pPort)
            ' A recalculating port waits out its forward delay (Switch_Interface_Up_And_Allowing_Packets).
            If .STP_Int IsNot Nothing AndAlso UBound(.STP_Int) >= instance AndAlso .STP_Int(instance).STP_Recalculating AndAlso .STP_Int(instance).STP_Delayed_Timer > Krang_Time Then Return True
            Return .STP_Int IsNot Nothing AndAlso UBound(.STP_Int) >= instance AndAlso .STP_Int(instance).STP_Shutdown
        End With
    End Function

    Private Function IsSwitchPortInVlan(ByVal pPort As Integer, ByVal pVlan As String) As Boolean
        If IsStpBlocked(pPort, pVlan) Then Return False
        With Router.interface(pPort)
            If Not .Is_Connected OrElse .shutdown_state Then Return False
            Return .trunk = "on" OrElse .vlan = pVlan OrElse (String.IsNullOrEmpty(.vlan) AndAlso pVlan = "1")
        End With
    End Function
#End Region

#Region "Receiving"
    ''' <summary>
    ''' A packet arriving on interface pInterfaceName. Switch ports take BPDUs and VTP messages
    ''' themselves; other frames teach them the source MAC and
    ''' switch the frame in the port's VLAN, handing it to the switch itself when it is for one of
    ''' its VLAN interfaces. Routed interfaces answer ARP (for their own address or a group's
    ''' virtual address), take packets addressed to the device
    ''' (or broadcast and multicast) and route the others on when the device routes.
    ''' </summary>
    Friend Sub packet_from_patch_panel_to_router(ByRef pPacket As packet_type, ByVal pInterfaceName As String)
        Dim port As Integer = RouteTable.InterfaceIndexByName(Router, pInterfaceName)
        If port = 0 OrElse Router.interface(port).shutdown_state Then Exit Sub
        Router.interface(port).Is_Connected = True

        If VB.Left(UCase(Router.Device_Type), 6) = "SWITCH" AndAlso IsDeviceSwitchingOnInterface(Router, port) Then
            If pPacket.layer4_protocol = "STP-Packet" Then
                ProcessStpPacket(pPacket, port)
                Exit Sub
            ElseIf pPacket.layer4_protocol = "VTP-Packet" Then
                Process_VTP_Packet(pPacket)
                Exit Sub
            End If
            Dim vlan As String = Router.interface(port).vlan
            If pPacket.TaggedVlan.HasValue Then vlan = CStr(pPacket.TaggedVlan.Value)
            If String.IsNullOrEmpty(vlan) Then vlan = "1"
            If IsStpBlocked(port, vlan) Then Exit Sub
            Add_or_Update_Mac_Table(vlan, pPacket.layer2_address, port)
            Dim svi As Integer = VlanInterfaceFor(vlan)
            Dim forSwitch As Boolean = svi > 0 AndAlso (pPacket.layer2_dest_mac = BroadcastMac OrElse String.Equals(pPacket.layer2_dest_mac, Router.interface(svi).mac_address, StringComparison.OrdinalIgnoreCase))
            If Not forSwitch OrElse pPacket.layer2_dest_mac = BroadcastMac Then SwitchFrame(pPacket, port, vlan)
            If forSwitch Then ReceiveOnInterface(pPacket, svi, vlan)
            Exit Sub
        End If

        If Router.interface(port).layer2_protocol = "ETHERNET" AndAlso Not String.IsNullOrEmpty(pPacket.layer2_dest_mac) AndAlso pPacket.layer2_dest_mac <> BroadcastMac _
            AndAlso Not String.Equals(pPacket.layer2_dest_mac, Router.interface(port).mac_address, StringComparison.OrdinalIgnoreCase) Then Exit Sub
        ReceiveOnInterface(pPacket, port, "")
    End Sub

    Private Function VlanInterfaceFor(ByVal pVlan As String) As Integer
        For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(i).interface_type = "VLAN" AndAlso Router.interface(i).vlan = pVlan AndAlso Not Router.interface(i).shutdown_state Then Return i
        Next
        Return 0
    End Function

    Private Function IsOwnAddress(ByVal pAddress As String) As Boolean
        For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(i).ip_Address = pAddress Then Return True
        Next
        Return False
    End Function

    Private Sub ReceiveOnInterface(ByRef pPacket As packet_type, ByVal pInterface As Integer, ByVal pVlan As String)
        Select Case pPacket.layer4_protocol
            Case "ARP-REQUEST"
                ArpLearn(pPacket.ip_source_address, pPacket.layer2_address, pInterface)
                Dim virtualMac As String = Return_Virtual_Mac_For_Arp(pInterface, pPacket.ip_dest_address)
                If pPacket.ip_dest_address = Router.interface(pInterface).ip_Address OrElse virtualMac <> "" Then
                    Dim reply As packet_type = pPacket
                    reply.layer4_protocol = "ARP-REPLY"
                    reply.ip_dest_address = pPacket.ip_source_address
                    reply.ip_source_address = pPacket.ip_dest_address
                    reply.layer2_dest_mac = pPacket.layer2_address
                    reply.layer2_address = If(virtualMac <> "", virtualMac, Router.interface(pInterface).mac_address)
                    reply.source_interface = Router.interface(pInterface).interface_name_pretty
                    reply.ttl = 1
                    SendPacketOutOfDevice(Router, pInterface, reply)
                End If
                Exit Sub
            Case "ARP-REPLY"
                If pPacket.ip_dest_address = Router.interface(pInterface).ip_Address Then
                    ArpLearn(pPacket.ip_source_address, pPacket.layer2_address, pInterface)
                    Successfull_ARP = True
                End If
                Exit Sub
            Case "STP-Packet", "VTP-Packet"
                If pPacket.layer4_protocol = "VTP-Packet" Then Process_VTP_Packet(pPacket)
                Exit Sub
        End Select

        Dim destination As String = pPacket.ip_dest_address
        Dim local As Boolean = destination = BroadcastAddress OrElse IsOwnAddress(destination) _
            OrElse (Not String.IsNullOrEmpty(destination) AndAlso Val(VB.Left(destination, InStr(destination & ".", ".") - 1)) >= 224)
        If Not local Then
            If Router.Device_Type = "router" OrElse Router.Switch.ip_Routing_Enabled Then
                pPacket.ttl -= 1S
                If pPacket.ttl > 0 Then
                    pPacket.ip_source_address = If(pPacket.ip_source_address, "")
                    ip_route_packet(pPacket)
                ElseIf pPacket.layer4_protocol = "PING-REQUEST" AndAlso Not String.IsNullOrEmpty(Router.interface(pInterface).ip_Address) Then
                    ' The probe's time ran out here: the sender learns this hop's address.
                    Dim exceeded As packet_type = pPacket
                    exceeded.layer4_protocol = "TIME-EXCEEDED"
                    exceeded.ip_dest_address = pPacket.ip_source_address
                    exceeded.ip_source_address = Router.interface(pInterface).ip_Address
                    exceeded.ttl = 255
                    ip_route_packet(exceeded)
                End If
            End If
            Exit Sub
        End If

        Dim port As Short = CShort(pInterface)
        Select Case pPacket.layer4_protocol
            Case "PING-REQUEST"
                Dim reply As packet_type = pPacket
                reply.layer4_protocol = "PING-REPLY"
                reply.ip_dest_address = pPacket.ip_source_address
                reply.ip_source_address = If(IsOwnAddress(destination), destination, Router.interface(pInterface).ip_Address)
                reply.ttl = 255
                ip_route_packet(reply)
            Case "PING-REPLY"
                Successfull_Ping = True
            Case "TIME-EXCEEDED"
                Traceroute_Path = pPacket.ip_source_address
            Case "DHCP-REQUEST"
                Handle_DHCP_Request(pPacket, port)
            Case "DHCP-REPLY"
                If Not String.IsNullOrEmpty(pPacket.router_config) AndAlso Not pPacket.router_config.Contains("$") Then
                    DhcpCommands.Process_DHCP_Reply(Router, pInterface, pPacket.router_config)
                End If
            Case "DNS"
                ProcessDnsPacket(pPacket, pInterface)
            Case "OSPF"
                ProcessOspfPacket(pInterface, pPacket)
            Case "GLBP-HELLO"
                Process_GLBP_Hello(pPacket, port)
            Case "HSRP-VRRP-HELLO"
                process_hsrp_vrrp_updates(pPacket, port)
            Case "RIP", "IGRP", "EIGRP", "BGP", "ISIS", "ISISHELLO"
                Routes_for_Switch(pPacket, port, pVlan)
        End Select
    End Sub
#End Region

#Region "Ping"
    ''' <summary>
    ''' Sends the echo requests of a prepared ping (do_ping) one by one and writes the result to
    ''' show_output: a "!" for each answer, a "." for each one missing, then the success rate.
    ''' A tunnel test (Tunnel_Ping_Test) only sets Successfull_Ping. While the device runs a
    ''' traceroute (Function "TRACEROUTE") the probes go out as a traceroute instead.
    ''' </summary>
    Friend Sub ip_ping_execute(ByRef pPacket As packet_type)
        If Router.Function = "TRACEROUTE" Then
            TraceRoute(pPacket)
            Exit Sub
        End If
        Dim count As Integer = CInt(Val(pPacket.Repeat_Count))
        If count <= 0 Then count = If(Tunnel_Ping_Test, 1, 5)
        Dim answered As Integer = 0
        Dim marks As New Text.StringBuilder
        For i As Integer = 1 To count
            Successfull_Ping = False
            Dim request As packet_type = pPacket
            If request.ttl <= 0 Then request.ttl = 255
            request.layer3_protocol = "IP"
            request.layer4_protocol = "PING-REQUEST"
            ip_route_packet(request)
            If Successfull_Ping Then answered += 1
            marks.Append(If(Successfull_Ping, "!", "."))
        Next
        Successfull_Ping = answered > 0
        If Tunnel_Ping_Test Then Exit Sub

        Dim size As String = If(String.IsNullOrEmpty(pPacket.Datagram_Size), "100", pPacket.Datagram_Size)
        Dim timeout As String = If(String.IsNullOrEmpty(pPacket.Timeout), "2", pPacket.Timeout)
        Dim output As New Text.StringBuilder
        output.Append(vbCrLf & "Type escape sequence to abort." & vbCrLf)
        output.AppendFormat("Sending {0}, {1}-byte ICMP Echos to {2}, timeout is {3} seconds:" & vbCrLf, count, size, pPacket.ip_dest_address, timeout)
        output.Append(marks.ToString() & vbCrLf)
        output.AppendFormat("Success rate is {0} percent ({1}/{2})", answered * 100 \ count, answered, count)
        If answered > 0 Then output.Append(", round-trip min/avg/max = 1/2/4 ms")
        output.Append(vbCrLf)
        Router.show_output = output.ToString()
        Router.show_output_exist = True
        ' Done: the next key must not send the ping again.
        Router.Function = ""
    End Sub

    ''' <summary>
    ''' Traceroute: probes with a time to live of 1, 2, ... up to 30; each router where a probe's
    ''' time runs out reports itself (TIME-EXCEEDED, kept in Traceroute_Path), and the trace ends
    ''' when the destination answers, or after three silent hops. One line per hop goes to
    ''' show_output ("*" for silence).
    ''' </summary>
    Private Sub TraceRoute(ByRef pPacket As packet_type)
        Const MaxHops As Integer = 30
        Dim output As New Text.StringBuilder
        output.Append(vbCrLf & "Type escape sequence to abort." & vbCrLf)
        output.Append("Tracing the route to " & pPacket.ip_dest_address & vbCrLf & vbCrLf)
        Dim silentHops As Integer = 0
        For hop As Integer = 1 To MaxHops
            Successfull_Ping = False
            Traceroute_Path = ""
            Dim probe As packet_type = pPacket
            probe.layer3_protocol = "IP"
            probe.layer4_protocol = "PING-REQUEST"
            probe.ttl = CShort(hop)
            ip_route_packet(probe)
            If Successfull_Ping Then
                output.AppendFormat("{0,3} {1} 4 msec 4 msec 4 msec" & vbCrLf, hop, pPacket.ip_dest_address)
                Exit For
            ElseIf Traceroute_Path <> "" Then
                output.AppendFormat("{0,3} {1} 4 msec 4 msec 4 msec" & vbCrLf, hop, Traceroute_Path)
                silentHops = 0
            Else
                output.AppendFormat("{0,3}  *  *  *" & vbCrLf, hop)
                silentHops += 1
                If silentHops >= 3 Then Exit For
            End If
        Next
        Router.show_output = output.ToString()
        Router.show_output_exist = True
        Router.Function = ""
    End Sub

    ''' <summary>
    ''' The ping of a switch without IP routing: sent from its VLAN interface address, through its
    ''' default gateway when the target is not on that network.
    ''' </summary>
    Friend Sub switch_ip_ping_execute(ByRef pPacket As packet_type)
        If String.IsNullOrEmpty(pPacket.ip_source_address) Then
            For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Router.interface(i).interface_type = "VLAN" AndAlso Not String.IsNullOrEmpty(Router.interface(i).ip_Address) AndAlso Not Router.interface(i).shutdown_state Then
                    pPacket.ip_source_address = Router.interface(i).ip_Address
                    Exit For
                End If
            Next
        End If
        ip_ping_execute(pPacket)
    End Sub
#End Region

#Region "Queued protocol packets"
    ''' <summary>
    ''' The device's one-second timer: each tick brings cabled links up or down, sends the
    ''' spanning-tree BPDUs (switches), the HSRP/VRRP/GLBP hellos, RIP, IGRP and RIPng updates and
    ''' NTP polls, hands the protocol packets queued by AddPacketToQueue to their protocol, and runs
    ''' the EIGRP processes.
    ''' Commands switch it off and on (DISABLE_1_SEC_TIMER, ENABLE_1_SEC_TIMER).
    ''' </summary>
    Private WithEvents Timer1sec As System.Timers.Timer

    Private Sub StartDeviceTimer()
        If Timer1sec Is Nothing Then
            Timer1sec = New System.Timers.Timer(1000.0#)
            Timer1sec.SynchronizingObject = GlobalSynchronizingObject
        End If
        Timer1sec.Enabled = True
    End Sub

    Private Sub Timer1sec_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1sec.Elapsed
        UpdateLinkStates()
        ' Switches send their BPDUs every hello time (2 seconds).
        If VB.Left(Router.Device_Type, 6) = "Switch" AndAlso Krang_Time Mod 2 = 0 Then Send_STP_BPDU_Packets()
        If VB.Left(Router.Device_Type, 6) = "Switch" Then End_Stp_Forward_Delays()
        Send_Hsrp_Vrrp_Glbp_Hellos()
        ' RIP and RIPng updates every 30 seconds, IGRP every 90, NTP polls every 64.
        If Krang_Time Mod 30 = 0 Then Send_Routing_Updates("RIP")
        If Krang_Time Mod 90 = 0 Then Send_Routing_Updates("IGRP")
        If Krang_Time Mod 30 = 0 Then SendRIPngUpdates()
        If Krang_Time Mod 64 = 0 Then SendNtpRequestPackets()
        ProcessQueuedPackets()
        ' Routes the OSPF processes chose since the last tick go into the routing table.
        If Router.rtr.OspfV2 IsNot Nothing AndAlso Router.rtr.OspfV2.IsChangedRoutes Then Router.rtr.OspfV2.MaintainRoutes()
        ' EIGRP: hellos, neighbour hold times and the topology's routes into the routing table.
        If Router.rtr.eigrp_enabled Then EigrpRouting.EigrpFunctions.RunEigrpProcesses(Router)
    End Sub

    ''' <summary>
    ''' Takes every queued packet off the queue and hands it, with the interface it arrived on, to
    ''' its protocol: OSPF or EIGRP.
    ''' </summary>
    Friend Sub ProcessQueuedPackets()
        If Router.PacketQueue.Packets Is Nothing Then Exit Sub
        Dim queued As List(Of KeyValuePair(Of Integer, packet_type))
        SyncLock Router.PacketQueue.LockObject
            queued = Router.PacketQueue.Packets.ToList()
            Router.PacketQueue.Packets.Clear()
        End SyncLock
        For Each item In queued
            Dim packet As packet_type = item.Value
            If item.Key <= 0 Then Continue For
            If packet.layer4_protocol = "OSPF" Then
                ProcessOspfPacket(item.Key, packet)
            ElseIf packet.layer4_protocol = "EIGRP" Then
                EigrpRouting.EigrpFunctions.ProcessIncomingPacket(Router, item.Key, packet.Eigrp)
            End If
        Next
    End Sub
    ''' <summary>
    ''' True when the device has an interface pInterfaceName that is not shut down.
    ''' </summary>
    Friend Function IsInterfaceEnabled(ByVal pInterfaceName As String) As Boolean
        Dim index As Integer = RouteTable.InterfaceIndexByName(Router, pInterfaceName)
        Return index > 0 AndAlso Not Router.interface(index).shutdown_state
    End Function

    ''' <summary>
    ''' Keepalive result of each cabled physical port: the line comes up when neither end is shut
    ''' down and goes down when one end is shut or the cable is gone; the change is logged and
    ''' handed to InterfaceProtocolUp / InterfaceProtocolDown. Frame relay ports are left to the
    ''' frame relay switch.
    ''' </summary>
    Private Sub UpdateLinkStates()
        Dim name As String = "Router" & Router.my_router_number
        For i As Integer = 1 To Router.number_of_interfaces
            With Router.interface(i)
                If .connected_to_FR_Switch OrElse String.IsNullOrEmpty(.interface_name_pretty) Then Continue For
                Dim peerUp As Boolean = False
                Dim wanted As String = Replace(.interface_name_pretty, " ", "")
                For X As Integer = 1 To numconnectors
                    Dim peerName As String = Nothing
                    Dim peerInterface As String = Nothing
                    If Connector(X).dev1name = name AndAlso String.Equals(Connector(X).dev1interface, wanted, StringComparison.OrdinalIgnoreCase) Then
                        peerName = Connector(X).dev2name : peerInterface = Connector(X).dev2interface
                    ElseIf Connector(X).dev2name = name AndAlso String.Equals(Connector(X).dev2interface, wanted, StringComparison.OrdinalIgnoreCase) Then
                        peerName = Connector(X).dev1name : peerInterface = Connector(X).dev1interface
                    End If
                    If peerName Is Nothing Then Continue For
                    Dim peer As Integer = CInt(Val(Mid(peerName, 7)))
                    peerUp = peer >= 1 AndAlso peer <= number_of_devices AndAlso frmrouter(peer) IsNot Nothing AndAlso frmrouter(peer).IsInterfaceEnabled(peerInterface)
                    Exit For
                Next
                Dim up As Boolean = Not .shutdown_state AndAlso peerUp
                Try
                    If up AndAlso .protocol_state <> "up" Then
                        .line_state = "up"
                        .protocol_state = "up"
                        If Router.Device_Type <> "pc" Then Logger.LogErrorFormat("%LINK-3-UPDOWN: Interface {0}, changed state to up", New Object() {.interface_name_pretty})
                        InterfaceProtocolUp(i)
                    ElseIf Not up AndAlso .protocol_state = "up" Then
                        InterfaceProtocolDown(i)
                    End If
                Catch ex As Exception
                    LogError(ex.ToString(), "clsDocument::UpdateLinkStates()")
                End Try
            End With
        Next
    End Sub
#End Region

End Class
End Namespace
