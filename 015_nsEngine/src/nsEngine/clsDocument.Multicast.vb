' Keeps a simulated router's multicast state and a set of helper routines that act on the same
' router field. An incoming PIM packet refreshes the neighbor table. A multicast stream arriving
' on a PIM interface creates or refreshes a route for its group, and the route's outgoing
' interfaces are the other interfaces that have PIM neighbors. IP_Route_Multicast then sends a
' copy out each outgoing interface through Send_Multicast_Packet, which builds the packet and
' hands it to Send_Packet_Out_Interface_To_Network, while mSentPimUpdates stops the same update ID
' from being sent again. Separate maintenance routines expire routes against Krang_Time and age
' PIM join timers, and the rest covers SDM serialization, a VPN tunnel check, MPLS tag allocation,
' TACACS enable authentication and per-interface packet counts.
Imports SelneroSerialization

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Router whose tables every method here reads and writes; its arrays are used from index 1 up
    ''' to a separate count field (pim_Neighbors_Num_Of, ip_multicast_routes_num_of), and slot 0 is
    ''' never filled.
    ''' </summary>
    Private r As router_type
    ''' <summary>
    ''' Update IDs of multicast streams already sent: Send_Multicast_Packet records an ID and
    ''' refuses to send it again, and IP_Route_Multicast drops an arriving packet whose ID is
    ''' already in the list.
    ''' </summary>
    Private mSentPimUpdates As List(Of Guid)

    ''' <summary>
    ''' Purges expired neighbors first, so a neighbor that has timed out can be re-added as new by
    ''' this same packet; then it resets or creates the entry for the packet's sender on this
    ''' interface.
    ''' </summary>
    Private Sub Update_Pim_Neighbors(ByRef packet As packet_type, ByRef interface_number As Short)
        'Remove expired neighbors
        Dim neighbor_match As Boolean
        ' Walks from the top down so that shifting entries left never skips one: with 3 neighbors
        ' and neighbor 2 expired, neighbor 3 moves into slot 2, which the loop has already passed.
        For loopcount As Integer = r.rtr.pim_Neighbors_Num_Of To 1 Step -1
            ' A keepalive above 2 counts as expired; Update_Pim_Neighbors itself only ever resets
            ' it to 0.
            If r.rtr.pim_Neighbors(loopcount).keepalive > 2 Then
                ' Closes the gap by moving every later neighbor down one slot before the count and
                ' array shrink.
                For x As Integer = loopcount To r.rtr.pim_Neighbors_Num_Of - 1
                    r.rtr.pim_Neighbors(x) = r.rtr.pim_Neighbors(x + 1)
                Next
                r.rtr.pim_Neighbors_Num_Of = CShort(r.rtr.pim_Neighbors_Num_Of - 1)
                ' Shrinks the array to the new count, keeping slot 0 so the 1-based indexing still
                ' holds.
                ReDim Preserve r.rtr.pim_Neighbors(r.rtr.pim_Neighbors_Num_Of)
            End If
        Next

        'Add or update neighbors
        For loopcount As Integer = 1 To r.rtr.pim_Neighbors_Num_Of
            ' A known sender address just has its keepalive reset.
            If r.rtr.pim_Neighbors(loopcount).ip_Address = packet.ip_source_address Then
                r.rtr.pim_Neighbors(loopcount).keepalive = 0
                neighbor_match = True
            ElseIf r.rtr.pim_Neighbors(loopcount).local_Interface_Number = interface_number Then
                ' A different address on the same local interface takes over that entry, so an
                ' interface keeps one neighbor record and it follows the latest sender.
                r.rtr.pim_Neighbors(loopcount).ip_Address = packet.ip_source_address
                r.rtr.pim_Neighbors(loopcount).keepalive = 0
                neighbor_match = True
            End If
        Next
        ' Only when no entry matched either by address or by interface is a new neighbor appended,
        ' stamped with the current Krang_Time as its uptime.
        If neighbor_match = False Then
            r.rtr.pim_Neighbors_Num_Of = CShort(r.rtr.pim_Neighbors_Num_Of + 1)
            ReDim Preserve r.rtr.pim_Neighbors(r.rtr.pim_Neighbors_Num_Of)
            r.rtr.pim_Neighbors(r.rtr.pim_Neighbors_Num_Of).ip_Address = packet.ip_source_address
            r.rtr.pim_Neighbors(r.rtr.pim_Neighbors_Num_Of).local_Interface_Number = interface_number
            r.rtr.pim_Neighbors(r.rtr.pim_Neighbors_Num_Of).Uptime = Krang_Time
        End If

    End Sub
    ''' <summary>
    ''' Builds one packet addressed to the group, sourced from the chosen interface's IP, MAC and
    ''' name, and sends it out that interface. Any protocol other than "PIM-JOIN" is sent as
    ''' "MULTICAST-STREAM", and a non-empty pUpdateID goes out at most once while it stays in
    ''' mSentPimUpdates.
    ''' </summary>
    Private Sub Send_Multicast_Packet(ByRef multicast_Group As String, ByRef interface_number As Short, ByRef multicast_source_ip As String, ByRef ttl As Short, Optional ByRef layer4_protocol As String = "", Optional ByRef pim_Join_Leave_Group As String = "", Optional pUpdateID As Guid = Nothing)
        Dim Int As int_type
        Dim packet As packet_type

        ' Starts from a freshly initialized packet so no field is carried over from an earlier
        ' send.
        packet.Initialize()

        With r
            ' The outgoing interface supplies the source IP, MAC, pretty name and layer 2 protocol
            ' used below.
            Int = .interface(interface_number)

            'Group details
            packet.pim_Join_Leave_Group = pim_Join_Leave_Group

            'Destination address
            packet.ip_dest_address = multicast_Group

            'We're using IP
            packet.layer3_protocol = "IP"

            'Layer 4 (TCP/UDP/ICMP)
            packet.layer4_protocol = layer4_protocol
            ' Anything that is not a join, including the default empty protocol, becomes a stream:
            ' layer4_protocol "" is sent as "MULTICAST-STREAM".
            If (packet.layer4_protocol <> "PIM-JOIN") Then

                packet.layer4_protocol = "MULTICAST-STREAM"
                If pUpdateID <> Guid.Empty Then
                    packet.pim_UpdateID = pUpdateID
                    ' Returning here sends nothing at all; IP_Route_Multicast removes the ID
                    ' before each call so that each of its outgoing interfaces gets one copy.
                    If mSentPimUpdates.Contains(pUpdateID) Then
                        'Already sent this update
                        Exit Sub
                    Else
                        mSentPimUpdates.Add(pUpdateID)
                    End If

                End If


            End If
            'Source information for packet
            packet.ip_source_address = Trim(Int.ip_Address) 'Outgoing interface's ip address
            packet.ttl = ttl
            packet.ip_multicast_source_address = multicast_source_ip
            packet.source_interface = Int.interface_name_pretty
            packet.layer2_cdp.hostname = .hostname
            packet.layer2_address = Int.mac_address
            packet.layer2_dest_mac = ""

            ' Only frame relay is copied from the interface; on any other interface the layer 2
            ' protocol keeps the value set by Initialize.
            If Int.layer2_protocol = "FRAME-RELAY" Then
                packet.layer2_protocol = "FRAME-RELAY"
            End If

            'Send it out
            Send_Packet_Out_Interface_To_Network(packet, interface_number)

        End With

    End Sub
    ''' <summary>
    ''' Records or refreshes the route for a group heard on a PIM interface, giving it a 180-unit
    ''' lifetime. The first interface a group is learned on owns the route, and reports from other
    ''' interfaces are ignored. Neighbor interfaces are added as outgoing interfaces only when the
    ''' group is not covered by the access list named by send_rp_group_list.
    ''' </summary>
    Public Sub Update_Multicast_Routes(ByRef multicast_group_ip As String, ByRef incoming_interface_num As Short, ByRef multicast_source_ip As String)

        Dim route_match As Boolean
        Dim route_match_num As Short

        Dim Inside As Boolean

        ' A result of -1 means no access list has that name, which leaves Inside False.
        Dim AclIndex As Short = CShort(Utilities.EntryQueries.FindIndexByName(r.access_lists, r.rtr.pim_Send_RP_Announce.send_rp_group_list))
        If AclIndex > -1 Then
            ' Access list entries are 0-based, unlike the router arrays; Inside becomes True if
            ' any entry covers the group.
            For i As Integer = 0 To r.access_lists(AclIndex).Entries.Count - 1
                If (Various_Functions.Is_IP_Covered_In_Access_List(multicast_group_ip, r.access_lists(AclIndex).Entries(i).SourceIp, r.access_lists(AclIndex).Entries(i).SourceWildcard)) Then
                    Inside = True
                End If
            Next
        End If

        ' An empty pim_mode marks a non-PIM interface, and nothing is recorded for it.
        If r.interface(incoming_interface_num).pim_mode <> "" Then
            'It's a pim interface so it will receive and forward multicasts

            'See if there's an entry
            For loopcount As Integer = 1 To r.ip_multicast_routes_num_of
                If r.ip_multicast_routes(loopcount).group = multicast_group_ip Then
                    route_match = True
                    route_match_num = CShort(loopcount)
                    Exit For
                End If
            Next

            ' A group with no route gets a new slot appended at the end of the route array.
            If route_match = False Then
                'A new entry

                'Make a new entry for the multicast route
                r.ip_multicast_routes_num_of = CShort(r.ip_multicast_routes_num_of + 1)
                ReDim Preserve r.ip_multicast_routes(r.ip_multicast_routes_num_of)
                route_match_num = r.ip_multicast_routes_num_of

            ElseIf r.ip_multicast_routes(route_match_num).incoming_interface <> incoming_interface_num Then
                'A multicast route with this group has already been learned via another interface so ignore it
                Exit Sub

            End If

            r.ip_multicast_routes(route_match_num).group = multicast_group_ip
            r.ip_multicast_routes(route_match_num).incoming_interface = incoming_interface_num
            r.ip_multicast_routes(route_match_num).source_ip = multicast_source_ip
            ' Maintain_Multicast_Routes drops the route once Krang_Time reaches this value: a
            ' route refreshed at time 1000 expires at 1180.
            r.ip_multicast_routes(route_match_num).expire_timer = Krang_Time + 180
            r.ip_multicast_routes(route_match_num).time_added = Krang_Time

            'Make a new entry for the multicast route's outgoing interfaces
            Maintain_Multicast_Route_Outgoing_Interfaces(r.ip_multicast_routes(route_match_num))

            If Inside = False Then

                ' Checks every physical and created interface against every PIM neighbor,
                ' appending an interface once for each neighbor on it, except the interface the
                ' stream arrived on.
                For loopcount As Integer = 1 To CInt((r.number_of_interfaces + r.number_of_Created_Interfaces))
                    For path_num As Integer = 1 To r.rtr.pim_Neighbors_Num_Of
                        If r.rtr.pim_Neighbors(path_num).local_Interface_Number = loopcount Then
                            If r.rtr.pim_Neighbors(path_num).local_Interface_Number <> incoming_interface_num Then
                                'The interface is connected to a pim neighbor and is not the interface the multicast came from

                                'Add to the list of multicast route outgoing interfaces
                                r.ip_multicast_routes(route_match_num).outgoing_interface_count = CShort(r.ip_multicast_routes(route_match_num).outgoing_interface_count + 1)
                                ' Entries appended here get no pim_join_timer, so the prune at the
                                ' next refresh removes them unless a join has set their timer
                                ' above 0 in the meantime.
                                ReDim Preserve r.ip_multicast_routes(route_match_num).outgoing_interfaces(r.ip_multicast_routes(route_match_num).outgoing_interface_count)
                                r.ip_multicast_routes(route_match_num).outgoing_interfaces(r.ip_multicast_routes(route_match_num).outgoing_interface_count).interface = CShort(loopcount)
                                r.ip_multicast_routes(route_match_num).outgoing_interfaces(r.ip_multicast_routes(route_match_num).outgoing_interface_count).time_added = Krang_Time

                            End If 'If outgoing interface is not the same as the incoming interface
                        End If 'If the loopinterface is not the current pim neighbor's local interface index number
                    Next 'Next pim neighbor
                Next 'Next loopinterface

            End If 'If Inside = false then

        End If 'If this is a pim interface then

    End Sub
    ''' <summary>
    ''' Adds an interface to the outgoing list of an existing group route, or refreshes it there; a
    ''' group with no route is left alone. With pim_join the timer is set to 90, which
    ''' Maintain_Pim_Join_Interfaces takes to 0 in three calls (90, 60, 30, 0).
    ''' </summary>
    Private Sub Update_Multicast_Routes_Outgoing_Interface(ByRef multicast_group_ip As String, ByRef outgoing_interface_num As Short, Optional ByRef pim_join As Boolean = False)
        'See if there's an entry
        Dim route_match As Boolean
        Dim route_match_num As Short
        For loopcount As Integer = 1 To r.ip_multicast_routes_num_of
            If r.ip_multicast_routes(loopcount).group = multicast_group_ip Then
                route_match = True
                route_match_num = CShort(loopcount)
                Exit For
            End If
        Next

        If route_match Then
            'Update or add a new outgoing interface
            With r.ip_multicast_routes(route_match_num)
                'If the entry already exists then update it or else create it

                Dim oi_match As Boolean
                Dim loopcount As Integer
                ' loopcount is declared outside the For so that after Exit For it still indexes
                ' the matching entry.
                For loopcount = 1 To .outgoing_interface_count
                    If .outgoing_interfaces(loopcount).interface = outgoing_interface_num Then
                        oi_match = True
                        Exit For
                    End If
                Next
                If oi_match Then
                    ' A refresh without pim_join leaves an existing timer unchanged.
                    If pim_join Then .outgoing_interfaces(loopcount).pim_join_timer = 90
                End If

                If oi_match = False Then
                    'Create a new entry for the outgoing interface
                    .outgoing_interface_count = CShort(.outgoing_interface_count + 1)
                    ReDim Preserve .outgoing_interfaces(.outgoing_interface_count)
                    .outgoing_interfaces(.outgoing_interface_count).interface = outgoing_interface_num
                    .outgoing_interfaces(.outgoing_interface_count).time_added = Krang_Time
                    If pim_join Then .outgoing_interfaces(.outgoing_interface_count).pim_join_timer = 90

                End If
            End With

        End If
    End Sub
    ''' <summary>
    ''' Drops every route whose expire_timer has been reached by collecting the expired indexes and
    ''' then copying every other route into a new 1-based array. Here remove_entry is True for the
    ''' routes that are kept.
    ''' </summary>
    Private Sub Maintain_Multicast_Routes()

        Dim newarray() As multicast_route_type
        Dim array_index As Short
        Dim remove_entry As Boolean
        Dim p As Integer

        ' Sized to the route count, so it can hold every index even if every route has expired.
        Dim expired_index(r.ip_multicast_routes_num_of) As Int16
        Dim expired_entries_count As Short = 0
        ' Example: with 4 routes where routes 2 and 4 have expired, expired_index(1)=2 and
        ' expired_index(2)=4, and the new array holds routes 1 and 3 in slots 1 and 2, with a
        ' count of 2.
        For loop1 As Integer = 1 To r.ip_multicast_routes_num_of
            'Remove expired entries
            If r.ip_multicast_routes(loop1).expire_timer <= Krang_Time Then
                expired_entries_count = CShort(expired_entries_count + 1)
                expired_index(expired_entries_count) = CShort(loop1)
            End If
        Next
        For loop1 As Integer = 1 To r.ip_multicast_routes_num_of
            remove_entry = True
            For p = 1 To expired_entries_count
                If loop1 = expired_index(p) Then
                    remove_entry = False
                    Exit For
                End If
            Next
            If remove_entry = True Then
                array_index = CShort(array_index + 1)
                ReDim Preserve newarray(array_index)
                newarray(array_index) = r.ip_multicast_routes(loop1)
            End If

        Next

        'Copy back
        r.ip_multicast_routes_num_of = array_index
        ' When every route has expired, newarray is never allocated and the count becomes 0.
        r.ip_multicast_routes = CType(Various_Functions.TryClone(newarray), multicast_route_type())

    End Sub

    ''' <summary>
    ''' Forwards a stream packet out every outgoing interface of each route for its group. The whole
    ''' packet is dropped if it arrived on one of those outgoing interfaces, or if it carries an
    ''' update ID that has already been sent.
    ''' </summary>
    Private Sub IP_Route_Multicast(ByRef packet As packet_type, ByRef incoming_interface_num As Short)

        ' The packet is taken one hop further before forwarding, so every copy sent below carries
        ' this value: a packet arriving with ttl 32 goes out with 31.
        packet.ttl = CShort(packet.ttl - 1)

        For loopcount As Integer = 1 To r.ip_multicast_routes_num_of
            If r.ip_multicast_routes(loopcount).group = packet.ip_dest_address Then

                'Check if we've already sent a multicast out this interface
                'Mark if a packet with this dest is marked then send it out that interface
                For multicast_outgoing_interface_count As Integer = 1 To r.ip_multicast_routes(loopcount).outgoing_interface_count
                    ' Exit Sub ends the search over all routes, not just this one.
                    If r.ip_multicast_routes(loopcount).outgoing_interfaces(multicast_outgoing_interface_count).interface = incoming_interface_num Then
                        Exit Sub
                    End If
                Next

                ' The duplicate check applies only to non-join packets that carry a non-empty
                ' update ID.
                If packet.layer4_protocol <> "PIM-JOIN" AndAlso packet.pim_UpdateID <> Guid.Empty AndAlso mSentPimUpdates.Contains(packet.pim_UpdateID) Then
                    'Already sent this update
                    Exit Sub
                End If

                For multicast_outgoing_interface_count As Integer = 1 To r.ip_multicast_routes(loopcount).outgoing_interface_count
                    ' The update ID is checked once above. It is cleared before each call so that
                    ' every outgoing interface gets the packet, and it stays recorded afterwards.
                    mSentPimUpdates.Remove(packet.pim_UpdateID)
                    ' The packet's own join/leave group is not passed on; an empty one is sent
                    ' instead.
                    Send_Multicast_Packet(packet.ip_dest_address, r.ip_multicast_routes(loopcount).outgoing_interfaces(multicast_outgoing_interface_count).interface, packet.ip_multicast_source_address, packet.ttl, packet.layer4_protocol, "", packet.pim_UpdateID)
                Next

            End If

        Next

    End Sub
    ''' <summary>
    ''' Sends the packet back out the incoming interface of each route for its group, toward the
    ''' stream's source, unless it arrived on that same interface, and keeps its join/leave group.
    ''' No update ID is passed, so these sends are never blocked by mSentPimUpdates.
    ''' </summary>
    Private Sub IP_Route_Multicast_RPF(ByRef packet As packet_type, ByRef incoming_interface_num As Short)

        packet.ttl = CShort(packet.ttl - 1)

        For loopcount As Integer = 1 To r.ip_multicast_routes_num_of
            If packet.ip_dest_address = r.ip_multicast_routes(loopcount).group AndAlso incoming_interface_num <> r.ip_multicast_routes(loopcount).incoming_interface Then

                ' This changes only the caller's packet through ByRef; Send_Multicast_Packet
                ' builds a fresh packet and takes the MAC from the interface itself.
                packet.layer2_address = r.interface(r.ip_multicast_routes(loopcount).incoming_interface).mac_address
                Send_Multicast_Packet(packet.ip_dest_address, r.ip_multicast_routes(loopcount).incoming_interface, packet.ip_multicast_source_address, packet.ttl, packet.layer4_protocol, packet.pim_Join_Leave_Group)

            End If
        Next
    End Sub
    ''' <summary>
    ''' Ages every join timer by 30 per call and stops at 0, so a timer set to 90 reaches 0 after
    ''' three calls and the interface is pruned at the route's next refresh.
    ''' </summary>
    Private Sub Maintain_Pim_Join_Interfaces()

        For loopcount As Integer = 1 To r.ip_multicast_routes_num_of
            For loopcount2 As Integer = 1 To r.ip_multicast_routes(loopcount).outgoing_interface_count
                If r.ip_multicast_routes(loopcount).outgoing_interfaces(loopcount2).pim_join_timer > 0 Then r.ip_multicast_routes(loopcount).outgoing_interfaces(loopcount2).pim_join_timer = CShort(r.ip_multicast_routes(loopcount).outgoing_interfaces(loopcount2).pim_join_timer - 30)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the outgoing list of the given route, which is passed ByRef so the changes land in
    ''' the route table, keeping only the interfaces whose pim_join_timer is still above 0 and
    ''' renumbering them from 1.
    ''' </summary>
    Private Sub Maintain_Multicast_Route_Outgoing_Interfaces(ByRef multicast_route As multicast_route_type)
        Dim newarray() As multicast_outgoing_interface_type
        Dim array_index As Short

        For loopcount As Integer = 1 To multicast_route.outgoing_interface_count
            'Remove expired entries
            If multicast_route.outgoing_interfaces(loopcount).pim_join_timer > 0 Then
                array_index = CShort(array_index + 1)
                ReDim Preserve newarray(array_index)
                newarray(array_index) = multicast_route.outgoing_interfaces(loopcount)
            End If
        Next

        'Copy back
        multicast_route.outgoing_interface_count = array_index
        ' If no interface survives, the count becomes 0 and newarray is never allocated.
        multicast_route.outgoing_interfaces = CType(Various_Functions.TryClone(newarray), multicast_outgoing_interface_type())

    End Sub
    ''' <summary>
    ''' Finds the address an interface borrows. A non-BRI child interface returns its parent's IP,
    ''' and any other non-BRI interface returns an empty string. A BRI interface returns the IP of
    ''' the first created interface that shares its dialer pool and has an address.
    ''' </summary>
    Public Function Return_IP_Add_for_Parent_Interface(ByRef intnum As Short) As String
        ' The prefix test is case-insensitive: "bri0/0" counts as BRI.
        If Left(UCase(r.interface(intnum).interface_name_pretty), 3) <> "BRI" Then
            If r.interface(intnum).is_a_Child Then
                Return r.interface(r.interface(intnum).Parent_int_number).ip_Address
            Else
                Return String.Empty
            End If
        Else
            If r.interface(intnum).isdn.dialer_pool <> "" Then
                ' Created interfaces are stored after the physical ones, at index
                ' number_of_interfaces + i.
                For i As Integer = 1 To r.number_of_Created_Interfaces
                    If r.interface(r.number_of_interfaces + i).isdn.dialer_pool = r.interface(intnum).isdn.dialer_pool AndAlso r.interface(r.number_of_interfaces + i).ip_Address <> "" Then
                        Return r.interface(r.number_of_interfaces + i).ip_Address
                    End If
                Next
            End If
            Return String.Empty
        End If

    End Function
    ''' <summary>
    ''' For every policy that is not shut down, sends one generated packet per traffic class with
    ''' PacketsPerSecond above 0 through ip_route_packet, using interface 1's IP as the source
    ''' address.
    ''' </summary>
    Public Sub SendSimulatedTrafficPacket(Optional intnum As Short = 0S)
        Dim packet As New packet_type
        packet.Initialize()

        If Not r.TrafficGenerator.IsTraffic() Then Exit Sub
        For i As Integer = 0 To r.TrafficGenerator.TrafficPolicies.Count - 1
            'First check that the Policy is not shutdown
            If Not r.TrafficGenerator.TrafficPolicies(i).Shutdown Then
                'For each policy, check each traffic class. If single class is not shutdown then
                'continue sending packet
                For j As Integer = 0 To r.TrafficGenerator.TrafficPolicies(i).TrafficClasses.Count - 1
                    If r.TrafficGenerator.TrafficPolicies(i).TrafficClasses(j).PacketsPerSecond > 0 Then
                        'Generate simulated packet for that traffic class
                        packet = TrafficFunctions.GetPacketFromTrafficClass(r.TrafficGenerator.TrafficPolicies(i).TrafficClasses(j), r.TrafficGenerator.TrafficPolicies(i).Destination, r.interface(1).ip_Address)
                        ip_route_packet(packet)
                    End If
                Next
            End If
        Next

    End Sub

#Region "SDM Functions"
    Public Function SerializeRouterForSDM() As String
        Return SDM.SerializeRouterForSDM_v2(r)
    End Function

    Public Function GetRunningConfigForSDM() As String
        Dim selneroSerializer As New Serializer
        ' Make_Active_Router runs before the running configuration is built and serialized.
        Make_Active_Router()
        Return selneroSerializer.SerializeObject(cmds_show.Build_Running_Config())
    End Function

    ''' <summary>
    ''' Looks up the interface behind the crypto map named in pArgument. If a tunnel ping succeeds,
    ''' the response has a single "Up" activity. Otherwise it reports the tunnel as down with zero
    ''' counters, adds the status of the tunnel's source interface, a reason and a suggested action,
    ''' and serializes the result. An ID of 0 or less is logged and gives an empty string.
    ''' </summary>
    Public Function TroubleshootVPNForSDM(ByVal pMessage As String, ByRef pArgument As String) As String
        Dim vpnTestResponse As New SDMClasses.VPNTestResponse

        Dim interfaceID As Integer = GetInterfaceIDFromCryptoMapName(pArgument)

        If interfaceID > 0 Then

            If IsTunnelUp(interfaceID) Then
                vpnTestResponse.AddActivity("Checking the tunnel status...", "Up")
            Else
                vpnTestResponse.AddActivity("Checking the tunnel status...", "Down")
                vpnTestResponse.AddDetailedActivity(0, "  Encapsulation: 0")
                vpnTestResponse.AddDetailedActivity(0, "  Decapsulation: 0")
                vpnTestResponse.AddDetailedActivity(0, "  Send Error: 0")
                vpnTestResponse.AddDetailedActivity(0, "  Received Error: 0")
                Dim crytoInterface As int_type
                ' Source_Interface_Pointer resolves the tunnel's source interface from the
                ' router's interface array.
                crytoInterface = r.interface(interfaceID).Tunnel.Source_Interface_Pointer(r.interface)
                ' Both states are compared with lowercase "up", and both must be up for "Passed".
                If (crytoInterface.line_state = "up" And crytoInterface.protocol_state = "up") Then
                    vpnTestResponse.AddActivity("Checking interface status...", "Passed")
                Else
                    vpnTestResponse.AddActivity("Checking interface status...", "Failed")
                End If
                vpnTestResponse.AddDetailedActivity(1, "  Interface: " + crytoInterface.interface_name_pretty)
                If (crytoInterface.shutdown_state = True) Then
                    vpnTestResponse.AddDetailedActivity(1, "  Interface physical status: Down")
                Else
                    vpnTestResponse.AddDetailedActivity(1, "  Interface physical status: Up")
                End If
                If (crytoInterface.line_state = "up") Then
                    vpnTestResponse.AddDetailedActivity(1, "  Line protocol status: Up")
                Else
                    vpnTestResponse.AddDetailedActivity(1, "  Line protocol status: Down")
                End If

                vpnTestResponse.AddReason("All the crypto applied interface(s) are down or no" + ControlChars.CrLf + "crypto applied interface is present.", "Make the connection up and then proceed" + ControlChars.CrLf + "with VPN troubleshooting.")
            End If
            Dim selneroSerializer As New Serializer
            Return selneroSerializer.SerializeObject(vpnTestResponse)
        Else
            Common.NetSimLogError("TroubleshootVPNForSDM(...)", "An invalid interface name was received from SDM.")
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Pings from the tunnel's source to its destination with the crypto settings of its first
    ''' crypto map, and reads the outcome from Successfull_Ping. Any failed precondition (range,
    ''' "Tu" name, missing tunnel, source or destination, or protocol state not "UP") returns False
    ''' without pinging.
    ''' </summary>
    Private Function IsTunnelUp(ByVal interfaceID As Integer) As Boolean
        Dim map_count As Integer
        Dim packet As New packet_type
        packet.Initialize()
        Dim checkTunnelUp As Boolean = False
        ' Cleared first so that a success left over from an earlier ping cannot be read as this
        ' one.
        Successfull_Ping = False
        ' The range test is evaluated before r.interface is indexed, and the protocol state is
        ' compared case-insensitively.
        If interfaceID > 0 And interfaceID <= r.number_of_Created_Interfaces + r.number_of_interfaces AndAlso Left(r.interface(interfaceID).interface_name_pretty, 2) = "Tu" AndAlso r.interface(interfaceID).Tunnel IsNot Nothing AndAlso UCase(r.interface(interfaceID).protocol_state) = "UP" Then
            With r.interface(interfaceID).Tunnel
                If .Source IsNot Nothing Then
                    packet.ip_source_address = .Source.ToString_Renamed()
                    If .Destination IsNot Nothing Then
                        packet.ip_dest_address = .Destination.ToString_Renamed()
                        packet.layer2_address = r.interface(interfaceID).mac_address
                        'Check whether crypto map match exists on the interface or not
                        'If yes, set the packet crypto map to that crypto map
                        For map_count = 1 To r.crypto.num_of_maps
                            ' Only the interface's first crypto map tag is matched; if no map
                            ' matches, the packet keeps the crypto map left by Initialize.
                            If r.crypto.maps(map_count).Tag = r.interface(interfaceID).crypto_map(1) Then
                                packet.crypto.map = r.crypto.maps(map_count)
                                Exit For
                            End If
                        Next map_count
                        packet.crypto.isakmp = r.crypto.isakmp
                        ' The first ISAKMP key is always the one used.
                        packet.crypto.Key = r.crypto.isakmp.Keys(1)
                        packet.pokingTunnel = True
                        packet.layer3_protocol = "IP"
                        packet.layer4_protocol = "PING-REQUEST"
                        packet.ttl = 15
                        ' Tunnel_Ping_Test is True only while ip_ping_execute runs.
                        Tunnel_Ping_Test = True
                        ip_ping_execute(packet)
                        Tunnel_Ping_Test = False
                        If Successfull_Ping Then
                            checkTunnelUp = True
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With
        End If
        Return checkTunnelUp
    End Function

#End Region

    ''' <summary>
    ''' Returns True as soon as an interface whose protocol state is exactly "up", and which has an
    ''' address, has a subnet covering the network.
    ''' </summary>
    Public Function Is_Network_Directly_Connected(ByRef network As String) As Boolean
        For j As Integer = 1 To r.number_of_interfaces + r.number_of_Created_Interfaces
            If r.interface(j).protocol_state = "up" AndAlso r.interface(j).ip_Address <> "" AndAlso Various_Functions.Is_IP_Covered_In_subnet(network, r.interface(j).ip_Address, r.interface(j).subnet_mask) Then
                Return True
            End If
        Next j
        Return False
    End Function
    ''' <summary>
    ''' Makes sure the local router has an entry for the network with Tag "0", then, for a Source
    ''' other than this router, adds a remote entry with a generated tag that no existing entry
    ''' uses. Tag is ByRef, so the caller sees the generated value, and any error is swallowed by
    ''' the empty Catch.
    ''' </summary>
    Public Function Add_MPLS_Entry(ByRef network As String, ByRef Source As String, ByRef Tag As String, ByRef sender As String) As String 'Add an entry to the MPLS table and make a unique entry if possible
        Try
            Dim mpls_router_id As String = Me.Return_MPLS_Router_ID
            Dim outer_loop_flag As Boolean
            Dim inner_loop_flag As Boolean
            If Source = mpls_router_id Then
                outer_loop_flag = False
            Else
                outer_loop_flag = True
            End If

            'check for an identical entry i.e. where tag=0
            inner_loop_flag = False 'reset inner loop flag
            For loop2 As Integer = 1 To r.mpls_table_num_entries
                ' A local entry counts only if its Tag is "0"; otherwise an entry is appended with
                ' the Tag that was passed in.
                If r.mpls_table(loop2).network = network And r.mpls_table(loop2).Source = mpls_router_id And r.mpls_table(loop2).Tag = "0" Then
                    inner_loop_flag = True
                    Exit For
                End If
            Next

            'If match returned then make an entry - Create a new entry in the mpls table
            If inner_loop_flag = False Then
                r.mpls_table_num_entries = CShort(r.mpls_table_num_entries + 1)
                ' Writes one slot past the current count without resizing, so mpls_table must
                ' already have room for it.
                r.mpls_table(r.mpls_table_num_entries).network = network
                r.mpls_table(r.mpls_table_num_entries).Source = mpls_router_id
                r.mpls_table(r.mpls_table_num_entries).Tag = Tag
                r.mpls_table(r.mpls_table_num_entries).sending_ip = sender
            End If

            If outer_loop_flag = True Then
                inner_loop_flag = False
                For loop2 As Integer = 1 To r.mpls_table_num_entries 'If a matching entry is found in the mpls_table then exit
                    ' A remote entry for this network and Source with any non-zero tag means
                    ' nothing more is added.
                    If r.mpls_table(loop2).network = network And r.mpls_table(loop2).Source = Source And r.mpls_table(loop2).Tag <> "0" Then
                        inner_loop_flag = True
                        Exit For
                    End If
                Next
                'Create a new entry in the mpls table
                If inner_loop_flag = False Then
                    inner_loop_flag = True
                    Dim inner2_loop_count As Short = 0
                    Do While inner_loop_flag = True
                        inner_loop_flag = False
                        Tag = CStr(CDbl(Replace(network, ".", "")) * r.my_router_number Mod 70R) 'Generate a unique tag number for the network
                        ' Raises values 0 to 15 out of the reserved range, so a base tag of 5
                        ' becomes 21.
                        If CDbl(Tag) < 16R Then Tag = CStr(CDbl(Tag) + 16R)   ' tag numbers less than 16 are reserved
                        ' inner2_loop_count grows by one for every clash found and is added to the
                        ' base tag: if 50 is taken, the next pass tries 51.
                        If inner2_loop_count > 0 Then Tag = CStr(CDbl(Tag) + inner2_loop_count)
                        For inner_loop_count As Integer = 1 To r.mpls_table_num_entries 'Loop through to make sure the tag number is unique. If not incrament and check again.
                            If (r.mpls_table(inner_loop_count).Tag = Tag) Then
                                inner_loop_flag = True
                                inner2_loop_count = CShort(inner2_loop_count + 1)
                            End If
                        Next
                    Loop
                    r.mpls_table_num_entries = CShort(r.mpls_table_num_entries + 1)
                    r.mpls_table(r.mpls_table_num_entries).network = network
                    r.mpls_table(r.mpls_table_num_entries).Source = Source
                    r.mpls_table(r.mpls_table_num_entries).sending_ip = sender
                    r.mpls_table(r.mpls_table_num_entries).Tag = Tag
                End If
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Sends the user name and password to the configured TACACS host through
    ''' Authenticate_Tacacs_User. If the router ends up authenticated, it succeeds only when the
    ''' packet's returned database holds that user with that enable password, and otherwise gives
    ''' AUTHENTICATION_FAILED. With no authentication it reports no response from the server.
    ''' </summary>
    Private Function Tacacs_Enable_Authentication(ByRef userName As String, ByRef Password As String) As Tacacs_Enable_Authentication_Response
        Dim packet As New packet_type
        packet.Initialize()
        packet.ip_dest_address = r.aaa.tacacs.host
        packet.aaa.tacacs_enable = True
        packet.aaa.tacacs_user = userName
        packet.aaa.tacacs_password = Password
        Authenticate_Tacacs_User(packet, r.aaa.tacacs.host, "", "")
        If r.aaa.authenticated = True Then
            ' Sets the default result, which the loop replaces only on an exact user and enable
            ' password match.
            Tacacs_Enable_Authentication = Tacacs_Enable_Authentication_Response.AUTHENTICATION_FAILED
            For count As Integer = 1 To packet.aaa.tacacs_db_count
                If packet.aaa.tacacs_db(count).user = userName AndAlso packet.aaa.tacacs_db(count).enable_password = Password Then
                    Return Tacacs_Enable_Authentication_Response.SUCCESSFUL_AUTHENTICATION
                End If
            Next count
        Else
            Return Tacacs_Enable_Authentication_Response.NO_RESPONSE_FROM_TACACS_SERVER
        End If
    End Function
    ''' <summary>
    ''' Adds one to the packet count of the first interface whose pretty name matches exactly; an
    ''' unknown name leaves intnum at 0, and the range check then skips it.
    ''' </summary>
    Public Sub Increment_Packet_Count(intname As String)
        Dim intnum As Integer
        For loop1 As Integer = 1 To r.number_of_interfaces + r.number_of_Created_Interfaces
            If r.interface(loop1).interface_name_pretty = intname Then
                intnum = loop1
                Exit For
            End If
        Next

        If intnum > 0 And intnum <= r.number_of_Created_Interfaces + r.number_of_interfaces Then
            r.interface(intnum).packet_count += 1
        End If
    End Sub

End Class
End Namespace
