' Builds and sends EIGRP packets from a simulated router, and keeps the per-AS settings that
' control them: auto-summary, new AS processes and passive interfaces. BroadcastEigrpPacket2 sends
' one prepared HELLO, GOODBYE, UPDATE or QUERY body out of each eligible interface.
' SendEigrpPacket builds a body for a single neighbor and hands it to SendEigrpPacketDirect, which
' fills in the addressing, logs, counts and sends it. All of them index the router's per-AS lists
' (eigrp_AS, eigrp_Topology, eigrp_neighbors and the per-interface arrays) with the same
' zero-based AS index, so those lists must stay aligned. The passive-interface helpers share one
' comma-terminated name list whose meaning depends on the passive-interface-default setting.
Imports nsEngine
Imports nsEngine.[Global]
Imports nsEngine.Common
Imports Api

Namespace EigrpRouting
Partial Module EigrpFunctions

#Region "EIGRP Network Broadcast Functions"
    ''' <summary>
    ''' Sends sPacket out of each chosen interface at most once, reusing one packet and rewriting
    ''' its per-interface fields on every pass. With routerIdentified False every interface is a
    ''' candidate. With it True, only interfaces that have a neighbor in this AS are candidates, and
    ''' a non-empty neighborIP drops that neighbor's entry. Exceptions are logged, not raised.
    ''' </summary>
    Public Sub BroadcastEigrpPacket2(ByRef r As router_type, ByVal AS_index As Integer, ByVal sPacket As String, ByRef EigrpPacket As EigrpPacket, Optional ByVal routerIdentified As Boolean = False, Optional ByVal neighborIP As String = "")
        ' When True, debug lines are logged for every packet regardless of the router's EIGRP
        ' debug switches.
        Dim log As Boolean = False    'Set to true to receive verbose details about this function.
        Try
            'Initialize the working packet structure
            Dim packet As New packet_type
            packet.Initialize()

            ' Both checks guard the per-AS arrays indexed below; a missing AS list or an
            ' out-of-range index silently sends nothing.
            If r.rtr.eigrp_AS Is Nothing Then Exit Sub
            If AS_index >= r.rtr.eigrp_AS.Count Then Exit Sub

            'Increment and synchronize the AS Sequence numbers.
            If sPacket = "UPDATE" Then r.rtr.eigrp_Topology(AS_index).mSequence = r.rtr.eigrp_Topology(AS_index).mSequence + 1

            ' Only UPDATE advances the topology sequence, and only once per call rather than once
            ' per interface. UPDATE and QUERY both carry the current value, so a QUERY reuses the
            ' last UPDATE's number. Example: sequence 7, then an UPDATE sent on three interfaces
            ' makes all three carry 8.
            If sPacket = "UPDATE" Or sPacket = "QUERY" Then
                EigrpPacket.mSequence = r.rtr.eigrp_Topology(AS_index).mSequence
            End If

            Dim interface_indices() As Integer    'Array of int_index
            Dim count As Integer                  'total # of interfaces to handle

            'Get list of indices to send out from.
            If Not routerIdentified Then
                'Interfaces.
                count = r.number_of_interfaces + r.number_of_Created_Interfaces
                ' Slot 0 is unused: interfaces are numbered from 1, so the array is sized count+1
                ' and filled 1..count.
                ReDim interface_indices(count)
                For i = 1 To count
                    interface_indices(i) = i
                Next i
            Else
                'or a Neighbor.
                count = r.rtr.eigrp_neighbors(AS_index).Count
                ' Entry i+1 holds the interface of neighbor i, so several entries may name the
                ' same interface; prevInd below ensures each interface is handled only once.
                ReDim interface_indices(count)
                For i = 0 To count - 1
                    If Various_Functions.IsStringEmpty(neighborIP) Or r.rtr.eigrp_neighbors(AS_index)(i).ip_Address <> neighborIP Then
                        interface_indices(i + 1) = r.rtr.eigrp_neighbors(AS_index)(i).interfaceIndex
                    Else
                        interface_indices(i + 1) = -1
                    End If
                Next
            End If

            ' Clear the keepalive and CDP markers so the frame is not flagged as either.
            packet.layer2_keepalive = False
            packet.layer2_cdp.is_cdp_packet = False

            'Setup destination for this packet.
            packet.ip_dest_address = r.rtr.eigrp_AS(AS_index).DestinationAddress       ' multicast neighbors

            packet.layer3_protocol = "IP"
            packet.layer4_protocol = "EIGRP"

            packet.Eigrp = EigrpPacket      'Assign the packet directly since we populate the packets individually below.

            'Load up the packet with the proper data.
            Dim prevInd() As Boolean = New Boolean(r.number_of_Created_Interfaces + r.number_of_interfaces) {}
            ' prevInd is indexed by interface number, sized to cover 1..total interfaces, and
            ' marks each interface once it has been reached.
            For i = 1 To count
                Dim currentInterfaceNum As Integer = interface_indices(i)
                If currentInterfaceNum = -1 Then Continue For          'If the index is flagged as -1 then ignore it.
                If prevInd(currentInterfaceNum) Then Continue For
                ' Interface entries typed IPV6 are never used as send interfaces, even for an IPv6
                ' AS; that AS sends with the link-local address of the entry selected here.
                If r.interface(currentInterfaceNum).interface_type = "IPV6" Then Continue For 'We don't want IPv6 interfaces to participate in IPv4 packets and vice versa.
                ' Marking happens before the enable and passive checks, so a disabled or passive
                ' interface is also tested only once.
                prevInd(currentInterfaceNum) = True

                'Make sure both the interface & AS are enabled.
                If Not (IsEigrpAsEnabledOnInterface(r, currentInterfaceNum, AS_index)) Then Continue For

                'Skip the interface if it is passive for this AS.
                If IsEigrpInterfacePassive(r, currentInterfaceNum, AS_index) Then Continue For

                ' The two branches differ only in the source address: the interface's IPv4 address
                ' or its IPv6 link-local address. The checksum is a random value written as a
                ' 0x-prefixed hex string, not computed from the packet contents.
                If r.rtr.eigrp_AS(AS_index).AddressFamily = ChecksumMode.IPv4 Then

                    packet.layer2_protocol = r.interface(currentInterfaceNum).layer2_protocol
                    packet.layer2_address = r.interface(currentInterfaceNum).mac_address
                    packet.ip_source_address = r.interface(currentInterfaceNum).ip_Address
                    packet.Eigrp.mSourceIP = r.interface(currentInterfaceNum).ip_Address
                    packet.source_interface = r.interface(currentInterfaceNum).interface_name_pretty

                    packet.Eigrp.mChecksum = "0x" & Hex(CInt(cmds_show.Rand(65536, 0)))

                Else
                    'Different encapsulation, but same packet structure for IPv6
                    packet.layer2_protocol = r.interface(currentInterfaceNum).layer2_protocol
                    packet.layer2_address = r.interface(currentInterfaceNum).mac_address
                    packet.ip_source_address = r.interface(currentInterfaceNum).ipv6_link_local
                    packet.Eigrp.mSourceIP = r.interface(currentInterfaceNum).ipv6_link_local
                    packet.source_interface = r.interface(currentInterfaceNum).interface_name_pretty
                    packet.Eigrp.mChecksum = "0x" & Hex(CInt(cmds_show.Rand(65536, 0)))
                End If

                'Add the list of advertised routes for this interface to the packet.
                If sPacket = "UPDATE" Then
                    ' Routes are filtered from the caller's EigrpPacket.mRoutes separately for
                    ' each interface, so each interface can advertise a different subset.
                    packet.Eigrp.mRoutes = GetRoutesForEigrpUpdateInterface(r, currentInterfaceNum, AS_index, EigrpPacket.mRoutes, False)

                    If packet.Eigrp.mRoutes Is Nothing Then
                        packet.Eigrp.mRoutesCount = 0
                    Else
                        ' UBound gives the highest index, so an array with indices 0-3 yields 3.
                        packet.Eigrp.mRoutesCount = UBound(packet.Eigrp.mRoutes)
                    End If

                    If r.rtr.eigrp_AS(AS_index).AddressFamily = ChecksumMode.IPv6 AndAlso packet.Eigrp.mRoutes IsNot Nothing Then   'In IPv6 we need to alter the Next-Hop contained within the routes when sending routing updates.
                        Dim ipv6Index = FindIpv6InterfaceIndex(r, currentInterfaceNum)
                        For k = 0 To packet.Eigrp.mRoutes.Count - 1
                            If Not (r.interface(ipv6Index).eigrp_next_hop_self(AS_index) OrElse packet.Eigrp.mRoutes(k).mNextHop = "0.0.0.0" OrElse LCase(packet.Eigrp.mRoutes(k).mNextHop) = "connected" OrElse LCase(packet.Eigrp.mRoutes(k).mNextHop) = "redistributed") Then Continue For
                            packet.Eigrp.mRoutes(k).mNextHop = r.interface(currentInterfaceNum).ipv6_link_local
                        Next
                    End If
                End If

                If sPacket = "QUERY" Then
                    If packet.Eigrp.mRoutes Is Nothing Then
                        packet.Eigrp.mRoutesCount = 0
                    Else
                        ' UBound+1 is the element count: four routes at indices 0-3 give 4.
                        packet.Eigrp.mRoutesCount = UBound(packet.Eigrp.mRoutes) + 1
                    End If

                    ' Same rewrite rule as for UPDATE, but the condition reads the caller's
                    ' EigrpPacket routes while the writes go to packet.Eigrp. For IPv4, the
                    ' sending interface's own next-hop-self flag and IP address are used.
                    If r.rtr.eigrp_AS(AS_index).AddressFamily = ChecksumMode.IPv4 Then
                        For k = 0 To packet.Eigrp.mRoutes.Count - 1 ' Change next-hop to local-hop
                            If Not (r.interface(currentInterfaceNum).eigrp_next_hop_self(AS_index) OrElse EigrpPacket.mRoutes(k).mNextHop = "0.0.0.0" OrElse LCase(EigrpPacket.mRoutes(k).mNextHop) = "connected" OrElse LCase(EigrpPacket.mRoutes(k).mNextHop) = "redistributed") Then Continue For
                            packet.Eigrp.mRoutes(k).mNextHop = r.interface(currentInterfaceNum).ip_Address
                        Next
                    Else
                        Dim ipv6Index = FindIpv6InterfaceIndex(r, currentInterfaceNum)
                        For k = 0 To packet.Eigrp.mRoutes.Count - 1 ' Change next-hop to local-hop-ipv6
                            If Not (r.interface(ipv6Index).eigrp_next_hop_self(AS_index) OrElse EigrpPacket.mRoutes(k).mNextHop = "0.0.0.0" OrElse LCase(EigrpPacket.mRoutes(k).mNextHop) = "connected" OrElse LCase(EigrpPacket.mRoutes(k).mNextHop) = "redistributed") Then Continue For
                            packet.Eigrp.mRoutes(k).mNextHop = r.interface(currentInterfaceNum).ipv6_link_local
                        Next
                    End If
                End If

                Dim send_packet As Boolean = True

                If sPacket = "HELLO" Then
                    ' Hello throttle per interface and AS. A negative difference means the clock
                    ' is behind the stored time, so the stored time is reset and the hello goes
                    ' out. Inside the hello interval the hello is held back unless
                    ' AreParametersAllOnes holds for its parameters. Example: interval 5, last
                    ' hello 100; at 103 it is suppressed, at 105 it is sent and 105 is stored.
                    If Krang_Time - r.interface(currentInterfaceNum).EigrpLastHello(AS_index) < 0 Then
                        r.interface(currentInterfaceNum).EigrpLastHello(AS_index) = Krang_Time
                    ElseIf Krang_Time - r.interface(currentInterfaceNum).EigrpLastHello(AS_index) < r.interface(currentInterfaceNum).eigrp_ip_hello_interval(AS_index) And Not AreParametersAllOnes(packet.Eigrp.mParameters) Then
                        send_packet = False
                    Else
                        r.interface(currentInterfaceNum).EigrpLastHello(AS_index) = Krang_Time     'Note the current hello time for this interface
                    End If
                End If

                If send_packet Then     'We want to send the packet.

                    ' GOODBYE is logged and counted as a hello. Any type not listed ends the whole
                    ' broadcast, so the remaining interfaces get nothing.
                    If sPacket = "HELLO" Or sPacket = "GOODBYE" Then
                        If (r.DebugEigrp.mPacketHello Or log) Then LogMessages(r, GetSentHelloDebugLines(r, currentInterfaceNum, packet.Eigrp))
                        r.interface(currentInterfaceNum).EigrpTraffic(AS_index).IncreaseHelloOutPacketCounter()
                    ElseIf sPacket = "UPDATE" Then
                        If (r.DebugEigrp.mPacketUpdate Or log) Then LogMessages(r, GetSentUpdateDebugLines(r, currentInterfaceNum, packet.Eigrp, ""))
                        r.interface(currentInterfaceNum).EigrpTraffic(AS_index).IncreaseUpdateOutPacketCounter()
                    ElseIf sPacket = "QUERY" Then
                        If (r.DebugEigrp.mPacketQuery Or log) Then LogMessages(r, GetSentQueryDebugLines(r, currentInterfaceNum, packet.Eigrp, ""))
                        r.interface(currentInterfaceNum).EigrpTraffic(AS_index).IncreaseQueryOutPacketCounter()
                    Else
                        NetSimLogError("BroadcastEigrpPacketAS2(...)", "Unsupported EIGRP packet type.")
                        Exit Sub
                    End If

                    ' The keychain comes from the interface's authentication entry that matches
                    ' this AS number and address family, and a keychain without a name is marked
                    ' NOSENDKEY. Non-authenticating interfaces get an empty name and zero keys.
                    ' This also clears any keychain set for an earlier interface in this loop.
                    If EigrpAuthentication.IsInterfaceAuthenticatingEigrp(r.interface(currentInterfaceNum), r.rtr.eigrp_AS(AS_index).AsNumber, r.rtr.eigrp_AS(AS_index).AddressFamily) Then
                        packet.Eigrp.mIP_authentication_keychain = EigrpAuthentication.GetKeychainByName(r.key_chains, r.interface(currentInterfaceNum).eigrp_authentication(EigrpAuthentication.GetIndexOfEigrpAuthenticationByAS(r.interface(currentInterfaceNum).eigrp_authentication, CStr(r.rtr.eigrp_AS(AS_index).AsNumber), r.rtr.eigrp_AS(AS_index).AddressFamily)).keychainName)
                        If String.IsNullOrEmpty(packet.Eigrp.mIP_authentication_keychain.keychainName) Then
                            packet.Eigrp.mIP_authentication_keychain.keychainName = "NOSENDKEY"
                        End If
                    Else
                        packet.Eigrp.mIP_authentication_keychain.keychainName = String.Empty
                        packet.Eigrp.mIP_authentication_keychain.keysNumOf = 0
                    End If

                    Various_Functions.SendPacketOutOfDevice(r, currentInterfaceNum, packet)

                End If

            Next i
            Exit Sub

        Catch ex As Exception
            ' An exception ends the broadcast for the remaining interfaces and is only logged.
            NetSimLogError("Eigrp::BroadcastEigrpPacketAS2(...)", ex.ToString)
        End Try
    End Sub
#End Region

#Region "EIGRP function to send packet"

    ''' <summary>
    ''' Fills in layer-2 and layer-3 addressing for an already built Packet_Eigrp and sends it out
    ''' of the interface the neighbor was learned on. Nothing is sent for an out-of-range
    ''' neighbor_index. Nothing is sent either when the neighbor's stored interface name no longer
    ''' matches the interface at its stored index. Exceptions are logged, not raised.
    ''' </summary>
    Public Sub SendEigrpPacketDirect(ByRef r As router_type, ByVal neighbor_index As Integer, ByVal AS_index As Integer, ByVal pType As String, ByVal p_ip_dest_address As String, ByRef Packet_Eigrp As EigrpPacket)
        Dim log As Boolean = False

        Try
            'Initialize the working packet structure
            Dim packet As New packet_type
            packet.Initialize()

            If neighbor_index >= 0 And neighbor_index < r.rtr.eigrp_neighbors(AS_index).Count Then
                Dim interface_index = r.rtr.eigrp_neighbors(AS_index)(neighbor_index).interfaceIndex

                'Check if the records for this neighbor have been up-dated.
                If r.interface(interface_index).interface_name_pretty <> r.rtr.eigrp_neighbors(AS_index)(neighbor_index).interface Then
                    'don't send.
                    Exit Sub
                End If

                packet.layer2_protocol = r.interface(interface_index).layer2_protocol
                packet.layer2_address = r.interface(interface_index).mac_address
                packet.layer2_keepalive = False
                packet.layer2_cdp.is_cdp_packet = False

                packet.layer3_protocol = "IP"

                packet.ip_dest_address = p_ip_dest_address

                ' The source address follows the packet's own mEigrpIPVersion rather than the AS's
                ' address family.
                If Packet_Eigrp.mEigrpIPVersion = ChecksumMode.IPv4 Then
                    packet.ip_source_address = r.interface(interface_index).ip_Address
                Else
                    packet.ip_source_address = r.interface(interface_index).ipv6_link_local
                End If

                packet.source_interface = r.interface(interface_index).interface_name_pretty

                packet.layer4_protocol = "EIGRP"

                ' The AS number is stored as text on the outer packet, in addition to the EIGRP
                ' body.
                packet.eigrp_as_number = CStr(r.rtr.eigrp_AS(AS_index).AsNumber)

                'Update packet's EigrpPacket structure
                packet.Eigrp = Packet_Eigrp

                ' UPDATE/ACK is counted as an update and GOODBYE as a hello. A pType not listed is
                ' neither logged nor counted, but is still sent.
                If pType = "UPDATE" Or pType = "UPDATE/ACK" Then

                    If (r.DebugEigrp.mPacketUpdate Or log) Then
                        LogMessages(r, GetSentUpdateDebugLines(r, interface_index, packet.Eigrp, packet.ip_dest_address))
                    End If
                    r.interface(interface_index).EigrpTraffic(AS_index).IncreaseUpdateOutPacketCounter()      'EIGRP Cisco Traffic Count
                ElseIf pType = "ACK" Then

                    If (r.DebugEigrp.mPacketAck Or log) Then
                        LogMessages(r, GetSentAckDebugLines(r, interface_index, packet.Eigrp, packet.ip_dest_address))
                    End If
                    r.interface(interface_index).EigrpTraffic(AS_index).IncreaseAckOutPacketCounter()      'EIGRP Cisco Traffic Count

                ElseIf pType = "GOODBYE" Then
                    If (r.DebugEigrp.mPacketHello Or log) Then
                        LogMessages(r, GetSentHelloDebugLines(r, interface_index, packet.Eigrp))
                    End If
                    r.interface(interface_index).EigrpTraffic(AS_index).IncreaseHelloOutPacketCounter()      'EIGRP Cisco Traffic Count

                ElseIf pType = "REPLY" Then
                    If (r.DebugEigrp.mPacketReply Or log) Then
                        LogMessages(r, GetSentReplyDebugLines(r, interface_index, packet.Eigrp, packet.ip_dest_address))
                    End If
                    r.interface(interface_index).EigrpTraffic(AS_index).IncreaseReplyOutPacketCounter()      'EIGRP Cisco Traffic Count
                End If

                ' There is no else branch here: on a non-authenticating interface the packet keeps
                ' whatever keychain Packet_Eigrp already carries.
                If EigrpAuthentication.IsInterfaceAuthenticatingEigrp(r.interface(interface_index), r.rtr.eigrp_AS(AS_index).AsNumber, r.rtr.eigrp_AS(AS_index).AddressFamily) Then
                    packet.Eigrp.mIP_authentication_keychain = EigrpAuthentication.GetKeychainByName(r.key_chains, r.interface(interface_index).eigrp_authentication(EigrpAuthentication.GetIndexOfEigrpAuthenticationByAS(r.interface(interface_index).eigrp_authentication, CStr(r.rtr.eigrp_AS(AS_index).AsNumber), r.rtr.eigrp_AS(AS_index).AddressFamily)).keychainName)
                    If String.IsNullOrEmpty(packet.Eigrp.mIP_authentication_keychain.keychainName) Then
                        packet.Eigrp.mIP_authentication_keychain.keychainName = "NOSENDKEY"
                    End If
                End If

                Various_Functions.SendPacketOutOfDevice(r, interface_index, packet)

            End If
        Catch ex As Exception
            NetSimLogError("SendEigrpPacket2(...)", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the EIGRP body for one neighbor according to pType, then delegates addressing and
    ''' sending to SendEigrpPacketDirect, which repeats the neighbor checks. neighbor_index runs
    ''' 0..n-1 over this AS's neighbor list. p_ip_dest_address is the destination and, for REPLY,
    ''' also the key passed to GetRoutesForEigrpReply.
    ''' </summary>
    Public Sub SendEigrpPacket(ByRef r As router_type, ByVal neighbor_index As Integer, ByVal AS_index As Integer, ByVal pType As String, ByVal p_ip_dest_address As String)

        'Initialize the EigrpPacket
        Dim Eigrp_Packet As New EigrpPacket

        Try
            ' neighbor_index = 0 To n-1 neighbors    

            If neighbor_index >= 0 And neighbor_index < r.rtr.eigrp_neighbors(AS_index).Count Then
                Dim interface_index = r.rtr.eigrp_neighbors(AS_index)(neighbor_index).interfaceIndex

                'Check if the records for this neighbor have been up-dated.
                If r.interface(interface_index).interface_name_pretty <> r.rtr.eigrp_neighbors(AS_index)(neighbor_index).interface Then
                    'don't send.
                    Exit Sub
                End If

                'Increment and synchronize the AS Sequence numbers.
                If pType = "UPDATE" Then r.rtr.eigrp_Topology(AS_index).mSequence = r.rtr.eigrp_Topology(AS_index).mSequence + 1

                ' Only a plain UPDATE advances the topology sequence above; UPDATE/ACK reuses the
                ' current value and acknowledges the neighbor's stored sequenceNumber.
                If pType = "UPDATE" Or pType = "UPDATE/ACK" Then
                    Eigrp_Packet = GenerateEigrpPacket(r, AS_index)
                    Eigrp_Packet.mSourceIP = r.interface(interface_index).ip_Address

                    If pType = "UPDATE/ACK" Then
                        Eigrp_Packet.mAcknowledge = r.rtr.eigrp_neighbors(AS_index)(neighbor_index).sequenceNumber
                    End If

                    ' mFlag 1 is set on every update to this neighbor until the neighbor has
                    ' acknowledged the first one.
                    If Not r.rtr.eigrp_neighbors(AS_index)(neighbor_index).receivedAckForFirstUpdate Then
                        Eigrp_Packet.mFlag = 1
                    End If

                    ' The full AS route list is filtered down to what this neighbor's interface
                    ' may advertise.
                    Dim routeList = GetRoutesForEigrpUpdate(r, AS_index, False)
                    Eigrp_Packet.mRoutes = GetRoutesForEigrpUpdateInterface(r, interface_index, AS_index, routeList, False)

                    If Eigrp_Packet.mRoutes Is Nothing Then
                        Eigrp_Packet.mRoutesCount = 0
                    Else
                        Eigrp_Packet.mRoutesCount = UBound(Eigrp_Packet.mRoutes)
                    End If

                    If r.rtr.eigrp_AS(AS_index).AddressFamily = ChecksumMode.IPv6 AndAlso Eigrp_Packet.mRoutes IsNot Nothing Then   'In IPv6 we need to alter the Next-Hop contained within the routes when sending routing updates.
                        Dim index = FindIpv6InterfaceIndex(r, interface_index)
                        For i = 0 To Eigrp_Packet.mRoutes.Count - 1
                            If Not (r.interface(index).eigrp_next_hop_self(AS_index) OrElse Eigrp_Packet.mRoutes(i).mNextHop = "0.0.0.0" OrElse LCase(Eigrp_Packet.mRoutes(i).mNextHop) = "connected" OrElse LCase(Eigrp_Packet.mRoutes(i).mNextHop) = "redistributed") Then Continue For
                            Eigrp_Packet.mRoutes(i).mNextHop = r.interface(interface_index).ipv6_link_local
                        Next
                    End If

                ElseIf pType = "ACK" Then

                    ' mAcknowledge echoes the neighbor's stored sequenceNumber.
                    Eigrp_Packet = GenerateEigrpPacketAck(r, AS_index)
                    Eigrp_Packet.mSourceIP = r.interface(interface_index).ip_Address
                    Eigrp_Packet.mAcknowledge = r.rtr.eigrp_neighbors(AS_index)(neighbor_index).sequenceNumber

                ElseIf pType = "GOODBYE" Then

                    Eigrp_Packet = GenerateEigrpPacketGoodbye(r, AS_index)
                    Eigrp_Packet.mSourceIP = r.interface(interface_index).ip_Address

                ElseIf pType = "REPLY" Then

                    Eigrp_Packet = GetEigrpReplyPacket2(r, AS_index)
                    Eigrp_Packet.mSourceIP = r.interface(interface_index).ip_Address

                    Eigrp_Packet.mRoutes = GetRoutesForEigrpReply(r, AS_index, p_ip_dest_address)

                    If Eigrp_Packet.mRoutes Is Nothing Then
                        Eigrp_Packet.mRoutesCount = 0
                    Else
                        Eigrp_Packet.mRoutesCount = UBound(Eigrp_Packet.mRoutes) + 1
                    End If

                    ' A REPLY with no routes for this destination is dropped before anything is
                    ' sent or counted.
                    If Eigrp_Packet.mRoutesCount = 0 Then
                        Exit Sub
                    End If

                Else
                    NetSimLogError("SendEigrpPacket(...)", "Calling function passed in an unsupported pType.")
                End If

                ' Each branch first sets the IPv4 address; for an IPv6 AS it is replaced here with
                ' the link-local address.
                If r.rtr.eigrp_AS(AS_index).AddressFamily = ChecksumMode.IPv6 Then
                    Eigrp_Packet.mSourceIP = r.interface(interface_index).ipv6_link_local
                End If

                SendEigrpPacketDirect(r, neighbor_index, AS_index, pType, p_ip_dest_address, Eigrp_Packet)

            End If
        Catch ex As Exception
            NetSimLogError("SendEigrpPacket(...)", ex.ToString)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Sets auto-summary for one AS and recomputes whether the AS summarizes at all, then
    ''' reprocesses summaries through EigrpSplitHorizonsChangedAS. Nothing happens when the value
    ''' already matches, and an invalid index is only logged.
    ''' </summary>
    Public Sub SetEigrpAutoSummary(ByRef e As router_type, ByVal as_index As Integer, ByVal b As Boolean)
        ' This is for classfull topologys

        Try
            'Verify the AS index is valid.
            If IsAsIndexValid(e, as_index) Then

                'Only perform this if the value is diff the RUNNING value
                If b <> e.rtr.eigrp_auto_summary(as_index) Then

                    e.rtr.eigrp_auto_summary(as_index) = b
                    e.rtr.eigrp_summarizing(as_index) = b

                    'With auto-summary off, the AS still summarizes if any interface has a summary configured.
                    If b = False Then
                        ' Example: with b False and interface 3 holding one summary,
                        ' eigrp_summarizing is set back to True; with no interface summaries it
                        ' stays False.
                        For i = 1 To e.number_of_Created_Interfaces + e.number_of_interfaces
                            If Not (e.interface(i).eigrp_summaries_count(as_index) > 0) Then Continue For
                            e.rtr.eigrp_summarizing(as_index) = True
                            Exit For
                        Next
                    End If

                    'Finally process the summarizations with this in mind.
                    EigrpSplitHorizonsChangedAS(e, as_index)
                End If
            Else
                NetSimLogError("Eigrp::SetEigrpAutoSummary()", "Invalid AS Index")
                Exit Sub
            End If
        Catch ex As Exception
            LogError(ex.ToString, "Eigrp::SetEigrpAutoSummary()")
        End Try

    End Sub
    ''' <summary>
    ''' An AS equal to the one built from as_index and afType that is already configured is only
    ''' enabled again (after StopEigrpProcess).
    ''' </summary>
    Public Sub EnableEigrpProcess(ByRef r As router_type, as_index As Integer, Optional afType As ChecksumMode = ChecksumMode.IPv4)
        ' as_index is the AS key given to AddressFactory.Create and GetIndexOfEigrpAs, not a list
        ' position. If an equal AS already exists, it is only restarted and none of the structures
        ' below are touched.
        Dim temp_as As IRouterConfigurator = AddressFactory.Create(as_index, afType)

        'Check if the AS is already enabled.
        If IsEigrpAsConfigured(r, temp_as) Then
            StartEigrpProcess(r, GetIndexOfEigrpAs(r, as_index, afType))
            Exit Sub
        End If

        'Enable EIGRP on the device.
        r.rtr.eigrp_enabled = True

        'Add the AS to the EIGRP protocol
        r.rtr.eigrp_AS.Add(temp_as)

        ' Count after Add is the one-based position of the new AS: the first AS gives 1 and lives
        ' in slot 0. The sizing helpers take this count, while per-AS values are written at
        ' actualIndex-1.
        Dim actualIndex = r.rtr.eigrp_AS.Count      'actual AS index where the current temp_as was added to

        'Update structures for matching AS index.
        IncreaseEigrpStructuresForAsIndex(r, actualIndex)
        ' A new AS starts with auto-summary off but summarizing on.
        r.rtr.eigrp_auto_summary(actualIndex - 1) = False
        r.rtr.eigrp_summarizing(actualIndex - 1) = True

        ' Every interface, created ones included, gets array slots, a reset cache and initial
        ' state for the new AS before the router ID is chosen.
        For i = 1 To r.number_of_Created_Interfaces + r.number_of_interfaces

            'Add AS data to the interface
            AddEigrpAsArrayToInterface(r.interface(i), actualIndex)

            'Initialize the EigrpCachedData object at the actualIndex
            ResetInterfaceCache(r.interface(i).EigrpCachedData(actualIndex - 1))
            InitializeInterfaceState(r.interface(i), actualIndex - 1)
        Next

        'Now that the AS is configured, assign the router ID that will be used by this AS.
        r.rtr.eigrp_running_router_id(actualIndex - 1) = SelectRouterId(r)

    End Sub
    ''' <summary>
    ''' Turns on passive-interface default for the AS and drops every adjacency. The list is cleared
    ''' because its meaning flips: with the default disabled it holds passive interfaces, and with
    ''' it enabled it holds exceptions (see RemoveEigrpPassiveInterface). Calling it when already
    ''' enabled does nothing.
    ''' </summary>
    Public Sub SetPassiveInterfaceDefault(ByRef r As router_type, ByVal as_index As Integer, ByVal p As PassiveDefault)
        Dim is_debug As Boolean = False

        If r.rtr.eigrp_passive_interface_default(as_index) <> PassiveDefault.Enabled Then

            'Update running config value
            r.rtr.eigrp_passive_interface_default(as_index) = PassiveDefault.Enabled
            'Clear out currently running passive interfaces since this command overrides all currently configured interfaces.
            r.rtr.eigrp_Passive_interfaces(as_index) = String.Empty


            ' Each neighbor gets a GOODBYE to the EIGRP multicast address 224.0.0.10. When
            ' neighbor-change logging is on, a DUAL-5-NBRCHANGE event is also logged.
            For i = 0 To r.rtr.eigrp_neighbors(as_index).Count - 1
                SendEigrpPacket(r, i, as_index, "GOODBYE", "224.0.0.10")
                If r.rtr.eigrp_log_neighbor_change(as_index) Or is_debug Then LogRouterEvent(r, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & r.rtr.eigrp_AS(as_index).AsNumber & ": Neighbor " & r.rtr.eigrp_neighbors(as_index)(i).ip_Address & " (" & r.interface(r.rtr.eigrp_neighbors(as_index)(i).interfaceIndex).interface_name_pretty & ") is down: interface passive")
            Next
        End If


    End Sub
    ''' <summary>
    ''' Reverts to per-interface passive configuration, clearing the list for the same reason as
    ''' when enabling; nothing changes if the default is already disabled.
    ''' </summary>
    Public Sub ClearPassiveInterfaceDefault(ByRef r As router_type, ByVal as_index As Integer)
        If r.rtr.eigrp_passive_interface_default(as_index) <> PassiveDefault.Disabled Then
            r.rtr.eigrp_passive_interface_default(as_index) = PassiveDefault.Disabled
            r.rtr.eigrp_Passive_interfaces(as_index) = String.Empty
        End If
    End Sub
    ''' <summary>
    ''' Acts only when passive-interface default is off; with it on, the request is ignored. An
    ''' interface already in the list is not added again and triggers no GOODBYE.
    ''' </summary>
    Public Sub AddEigrpPassiveInterface(ByRef r As router_type, ByVal interface_index As Integer, ByVal as_index As Integer)
        Dim is_debug As Boolean = False

        Try
            If as_index >= 0 And as_index < r.rtr.eigrp_AS.Count Then
                'Default option -> passive interface default overrides the >specified< passive interfaces
                If r.rtr.eigrp_passive_interface_default(as_index) = PassiveDefault.Disabled Then
                    ' The list is comma-terminated, e.g. "Fa0/10,Se0/1,". Prefixing both sides
                    ' with a comma matches whole names only: searching ",Fa0/1," in
                    ' ",Fa0/10,Se0/1," finds nothing.
                    If Not (InStr(1, "," & r.rtr.eigrp_Passive_interfaces(as_index), "," & r.interface(interface_index).interface_name_pretty & ",") <> 0) Then
                        ' Only neighbors learned on this interface are sent a GOODBYE before the
                        ' interface is recorded as passive.
                        For j = 0 To r.rtr.eigrp_neighbors(as_index).Count - 1
                            If Not (r.rtr.eigrp_neighbors(as_index)(j).interfaceIndex = interface_index) Then Continue For
                            SendEigrpPacket(r, j, as_index, "GOODBYE", "224.0.0.10")
                            If r.rtr.eigrp_log_neighbor_change(as_index) Or is_debug Then LogRouterEvent(r, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & r.rtr.eigrp_AS(as_index).AsNumber & ": Neighbor " & r.rtr.eigrp_neighbors(as_index)(j).ip_Address & " (" & r.interface(interface_index).interface_name_pretty & ") is down: interface passive")
                        Next
                        r.rtr.eigrp_Passive_interfaces(as_index) = r.rtr.eigrp_Passive_interfaces(as_index) & r.interface(interface_index).interface_name_pretty & ","
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex.ToString, "AddEigrpPassiveInterface()")
        End Try

    End Sub
    ''' <summary>
    ''' An out-of-range as_index is ignored; interface names are matched with their trailing comma,
    ''' as in the passive list.
    ''' </summary>
    Public Sub RemoveEigrpPassiveInterface(ByRef r As router_type, ByVal interface_index As Integer, ByVal as_index As Integer)
        Try
            If as_index >= 0 And as_index < r.rtr.eigrp_AS.Count Then
                If r.rtr.eigrp_passive_interface_default(as_index) = PassiveDefault.Enabled Then
                    ' With passive-interface default, "no passive-interface" records the interface as an exception
                    r.rtr.eigrp_Passive_interfaces(as_index) = r.rtr.eigrp_Passive_interfaces(as_index) & r.interface(interface_index).interface_name_pretty & ","
                Else
                    ' It removes an interface from the passive list
                    r.rtr.eigrp_Passive_interfaces(as_index) = Replace(r.rtr.eigrp_Passive_interfaces(as_index), r.interface(interface_index).interface_name_pretty & ",", "")
                End If
            End If
        Catch ex As Exception
            LogError(ex.ToString, "RemoveEigrpPassiveInterface")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the two HELLO debug lines, e.g. "AS 100, Flags 0x0, Seq 5/3" built from mAS,
    ''' mSequence and mAcknowledge; the flags field is always written as 0x0. On an exception, the
    ''' lines already added are returned.
    ''' </summary>
    Public Function GetReceivedDebugEigrpHelloMessage(ByRef r As router_type, ByRef receivedInterface As Integer, ByRef EigrpPacket As EigrpPacket, ByVal helloFrom As String) As String()
        Dim pckText As New List(Of String)
        Try
            'Build the text for the HELLO message
            pckText.Add(String.Format("EIGRP: Received HELLO on {0} nbr {1}", r.interface(receivedInterface).interface_name_pretty, helloFrom))
            pckText.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", EigrpPacket.mAS, EigrpPacket.mSequence, EigrpPacket.mAcknowledge))
        Catch ex As Exception
            LogError(ex.ToString, "GetReceivedDebugEigrpHelloMessage(...)")
        End Try
        Return pckText.ToArray()
    End Function

End Module
End Namespace
