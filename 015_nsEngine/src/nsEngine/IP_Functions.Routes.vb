Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Module IP_Functions

    ''' <summary>
    ''' Gives interface int_num its IPv4 address, mask and network (an empty address removes
    ''' them) and replaces the interface's connected route: network of the address, administrative
    ''' distance 0, through the interface (route lookups pass it over while it is shut down).
    ''' </summary>
    Public Sub ip_address_set_interface(ByRef pRouter As router_type, ByVal int_num As Integer, ByVal ipaddress As String, ByVal submask As String)
        If int_num < 1 OrElse int_num > pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces Then Exit Sub
        Dim previousAddress As String = pRouter.interface(int_num).ip_Address
        With pRouter.interface(int_num)
            If Not String.IsNullOrEmpty(.ip_Address) Then
                RouteTable.WithdrawCandidateRoutes(pRouter, RouteTable.NetworkOf(.ip_Address, .subnet_mask), .subnet_mask, "", 0, .interface_name_pretty, "C")
            End If
            .ip_Address = ipaddress
            .subnet_mask = submask
            .ip_address_network_portion = RouteTable.NetworkOf(ipaddress, submask)
        End With
        ' OSPF learns the new address (or its removal) on the interface.
        If pRouter.rtr.OspfV2 IsNot Nothing AndAlso pRouter.interface(int_num).OspfInterface IsNot Nothing AndAlso Not (String.IsNullOrEmpty(previousAddress) AndAlso String.IsNullOrEmpty(ipaddress)) Then
            Api.OspfCommandHandler.OspfAddressChanged(pRouter, pRouter.rtr.OspfV2, int_num, previousAddress)
        End If
        If String.IsNullOrEmpty(ipaddress) Then Exit Sub

        Dim connected As New routing_table_mail_type
        connected.route = RouteTable.NetworkOf(ipaddress, submask)
        connected.Mask = RouteTable.DottedMask(RouteTable.MaskLength(submask))
        connected.Protocol = "C"
        connected.admin_distance = 0
        connected.metric1 = 0
        connected.next_hop = ""
        connected.outgoing_interface = pRouter.interface(int_num).interface_name_pretty
        connected.outgoing_interface_ip = ipaddress
        connected.outgoing_interface_number = CShort(int_num)
        connected.originating_router = pRouter.my_router_number
        connected.time_added = Krang_Time
        RouteTable.AddCandidateRoute(pRouter, connected)
    End Sub

    ''' <summary>
    ''' Removes routes to network/mask: those through next hop (or interface name) pNextHop when
    ''' given, out of interface pInterface when given, at most pCount of them (all for 0). A
    ''' matching configured static route is forgotten too.
    ''' </summary>
    Public Sub Remove_IP_Route(ByRef pRouter As router_type, ByVal pNetwork As String, ByVal pMask As String, ByVal pNextHop As String, ByVal pCount As Integer, ByVal pInterface As String)
        RouteTable.WithdrawCandidateRoutes(pRouter, pNetwork, pMask, pNextHop, pCount, pInterface)
        Dim index As Integer = Various_Functions.StaticRouteIndexOf(pRouter, pNetwork, pMask, pNextHop, "")
        If index > 0 Then
            For i As Integer = index To pRouter.static_routes_number_of - 1
                pRouter.static_routes(i) = pRouter.static_routes(i + 1)
            Next
            pRouter.static_routes_number_of -= 1S
        End If
    End Sub

    ''' <summary>
    ''' Queues a received protocol packet with the number of the interface it came in on.
    ''' </summary>
    Public Sub AddPacketToQueue(ByRef pRouter As router_type, ByVal pInterfaceNumber As Integer, ByVal pPacket As packet_type)
        If pRouter.PacketQueue.Packets Is Nothing Then Exit Sub
        SyncLock pRouter.PacketQueue.LockObject
            If pRouter.PacketQueue.Packets.Count < PACKET_QUEUE_LIMIT Then
                pRouter.PacketQueue.Packets.Enqueue(New KeyValuePair(Of Integer, packet_type)(pInterfaceNumber, pPacket))
            End If
        End SyncLock
    End Sub

    Public Sub ClearPacketQueue(ByRef pRouter As router_type)
        If pRouter.PacketQueue.Packets Is Nothing Then Exit Sub
        SyncLock pRouter.PacketQueue.LockObject
            pRouter.PacketQueue.Packets.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Prepares the active device's ping (temp_router.do_ping_packet) to pTarget. pOptions is
    ''' empty for the defaults or, from the extended ping, "protocol, target, repeat count,
    ''' datagram size, timeout[, source address or interface]". pTftp marks a ping that carries a
    ''' TFTP transfer.
    ''' </summary>
    Public Sub do_ping(ByVal pTarget As String, ByVal pOptions As String, ByVal pTftp As TftpPacketEnum)
        Dim packet As New packet_type
        packet.Initialize()
        packet.ip_dest_address = Trim(pTarget)
        packet.layer3_protocol = "IP"
        packet.layer4_protocol = "PING-REQUEST"
        packet.Repeat_Count = "5"
        packet.Datagram_Size = "100"
        packet.Timeout = "2"
        packet.ttl = 255
        packet.TftpType = pTftp
        packet.router_number = temp_router.my_router_number

        If Not String.IsNullOrEmpty(pOptions) Then
            Dim fields() As String = Split(pOptions, ",")
            If fields.Length > 2 AndAlso IsNumeric(Trim(fields(2))) Then packet.Repeat_Count = Trim(fields(2))
            If fields.Length > 3 AndAlso IsNumeric(Trim(fields(3))) Then packet.Datagram_Size = Trim(fields(3))
            If fields.Length > 4 AndAlso IsNumeric(Trim(fields(4))) Then packet.Timeout = Trim(fields(4))
            If fields.Length > 5 Then
                Dim source As String = Trim(fields(5))
                Dim sourceInterface As Integer = RouteTable.InterfaceIndexByName(temp_router, source)
                If sourceInterface > 0 Then
                    packet.ip_source_address = temp_router.interface(sourceInterface).ip_Address
                Else
                    packet.ip_source_address = source
                End If
            End If
        End If
        temp_router.do_ping_packet = packet
    End Sub

End Module
End Namespace
