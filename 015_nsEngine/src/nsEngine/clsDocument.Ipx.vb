Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Learns one IPX network from a RIP update heard on pInterfaceNumber: a network not yet in
    ''' the table is added one hop further than the sender has it; a known one is refreshed when the
    ''' update comes from its current next hop, or replaced by a route with fewer hops.
    ''' </summary>
    Friend Sub update_ipx_routes(ByVal pInterfaceName As String, ByVal pInterfaceIp As String, ByVal pAdminDistance As Short, ByVal pProtocol As String, ByVal pHopCount As Integer, ByVal pInterfaceNumber As Short, ByVal pNetwork As String, ByVal pNextHop As String)
        Dim hops As Integer = pHopCount + 1
        For i As Integer = 1 To Router.ipx_routes_number_of
            If Router.ipx_routes(i).route = pNetwork Then
                If Router.ipx_routes(i).Protocol = "C" Then Exit Sub
                If Router.ipx_routes(i).next_hop = pNextHop OrElse hops < Router.ipx_routes(i).hop_count Then
                    SetIpxRoute(i, pInterfaceName, pInterfaceIp, pAdminDistance, pProtocol, hops, pInterfaceNumber, pNetwork, pNextHop)
                End If
                Exit Sub
            End If
        Next
        Router.ipx_routes_number_of += 1S
        If Router.ipx_routes_number_of > UBound(Router.ipx_routes) Then ReDim Preserve Router.ipx_routes(Router.ipx_routes_number_of)
        SetIpxRoute(Router.ipx_routes_number_of, pInterfaceName, pInterfaceIp, pAdminDistance, pProtocol, hops, pInterfaceNumber, pNetwork, pNextHop)
    End Sub

    Private Sub SetIpxRoute(ByVal index As Integer, ByVal pInterfaceName As String, ByVal pInterfaceIp As String, ByVal pAdminDistance As Short, ByVal pProtocol As String, ByVal pHopCount As Integer, ByVal pInterfaceNumber As Short, ByVal pNetwork As String, ByVal pNextHop As String)
        With Router.ipx_routes(index)
            .route = pNetwork
            .Protocol = pProtocol
            .Admin_Dist = pAdminDistance
            .hop_count = pHopCount
            .next_hop = pNextHop
            .outgoing_interface = pInterfaceName
            .outgoing_interface_ip = pInterfaceIp
            .outgoing_interface_number = pInterfaceNumber
            .incoming_interface_number = pInterfaceNumber
            .age_timer = 0
        End With
    End Sub

    ''' <summary>
    ''' "ping ipx network.node": five echoes, answered when this device reaches the network (an up
    ''' interface on it or an IPX route to it) and some device has an up interface with that
    ''' address.
    ''' </summary>
    Friend Sub ipx_ping_execute(ByRef pPacket As packet_type)
        Dim target As String = Trim(pPacket.ip_dest_address)
        Dim network As String = If(InStr(target, ".") > 0, Find_Ipx_Network(target), target)
        Dim reachable As Boolean = False
        For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If InStr(Router.interface(i).ipx_address, ".") > 0 AndAlso Find_Ipx_Network(Router.interface(i).ipx_address) = network AndAlso Router.interface(i).protocol_state = "up" Then reachable = True
        Next
        For i As Integer = 1 To Router.ipx_routes_number_of
            If Router.ipx_routes(i).route = network Then reachable = True
        Next
        Dim answered As Boolean = False
        If reachable AndAlso frmrouter IsNot Nothing Then
            For Each device As clsDocument In frmrouter
                If device Is Nothing Then Continue For
                For i As Integer = 1 To device.Router.number_of_interfaces + device.Router.number_of_Created_Interfaces
                    If String.Equals(device.Router.interface(i).ipx_address, target, StringComparison.OrdinalIgnoreCase) AndAlso device.Router.interface(i).protocol_state = "up" Then answered = True
                Next
            Next
        End If
        Dim output As New Text.StringBuilder
        output.Append(vbCrLf & "Type escape sequence to abort." & vbCrLf)
        output.AppendFormat("Sending 5, 100-byte IPX Novell Echoes to {0}, timeout is 2 seconds:" & vbCrLf, target)
        output.Append(If(answered, "!!!!!", ".....") & vbCrLf)
        output.Append(If(answered, "Success rate is 100 percent (5/5), round-trip min/avg/max = 1/2/4 ms", "Success rate is 0 percent (0/5)") & vbCrLf)
        Router.show_output = output.ToString()
        Router.show_output_exist = True
    End Sub

    ''' <summary>
    ''' Keeps the neighbour that sent an IS-IS hello, on the IS-IS interface whose subnet holds the
    ''' sender's address: a new one is added, a known one (same address on the same interface) gets
    ''' a fresh 30-second hold time.
    ''' </summary>
    Friend Sub add_isis_neighbors(ByRef packet As packet_type)
        If Not Router.rtr.isis_enabled OrElse Not IPv4Address.IsValidAddress(packet.ip_source_address) Then Exit Sub
        Dim interfaceName As String = Nothing
        For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            With Router.interface(i)
                If .isis_enabled AndAlso IPv4Address.IsValidAddress(.ip_Address) AndAlso IPv4Mask.IsValidMask(.subnet_mask) Then
                    If New IPv4Subnet(New IPv4Address(.ip_Address), New IPv4Mask(.subnet_mask)).CoversAddress(New IPv4Address(packet.ip_source_address)) Then interfaceName = .interface_name_pretty
                End If
            End With
        Next
        If interfaceName Is Nothing Then Exit Sub
        Dim index As Integer = 0
        For i As Integer = 1 To Router.rtr.isis_neighbors_num_of
            If Router.rtr.isis_Neighbors(i).ip_Address = packet.ip_source_address AndAlso Router.rtr.isis_Neighbors(i).[interface] = interfaceName Then index = i
        Next
        If index = 0 Then
            Router.rtr.isis_neighbors_num_of += 1S
            index = Router.rtr.isis_neighbors_num_of
            If index > UBound(Router.rtr.isis_Neighbors) Then ReDim Preserve Router.rtr.isis_Neighbors(index)
            Router.rtr.isis_Neighbors(index).Uptime = 0
        End If
        With Router.rtr.isis_Neighbors(index)
            .ip_Address = packet.ip_source_address
            .[interface] = interfaceName
            .hostname = packet.layer2_cdp.hostname
            .Mac = packet.layer2_address
            .Level = packet.Isis_level
            .Area_ID = IsisArea(packet.isis_net)
            .Dead_time = 30
        End With
    End Sub

    ''' <summary>
    ''' The area part of an IS-IS NET: everything before the system ID and selector, so
    ''' "49.0001.1921.6800.1001.00" gives "49.0001".
    ''' </summary>
    Private Shared Function IsisArea(ByVal net As String) As String
        Dim parts() As String = Split(net, ".")
        If UBound(parts) < 4 Then Return net
        Return String.Join(".", parts, 0, UBound(parts) - 3)
    End Function

End Class
End Namespace
