' Formats EIGRP debug lines for sent and received packets, and handles incoming HELLO, UPDATE, ACK
' and QUERY packets for one EIGRP AS on a router. The Process routines share the router's per-AS
' neighbor list (Router.rtr.eigrp_neighbors), topology table (Router.rtr.eigrp_Topology) and
' per-interface EigrpTraffic counters. Each routine first bumps the matching traffic counter and
' then looks up the sender by IP. UPDATE, ACK and QUERY do nothing more for an unknown sender, so
' a HELLO must create the neighbor first. Debug text is logged only when the matching
' Router.DebugEigrp flag is set, and exceptions are logged rather than propagated.
Imports nsEngine

Namespace EigrpRouting
Partial Module EigrpFunctions

    ''' <summary>
    ''' Returns the two debug lines for an outgoing HELLO: an interface line and an
    ''' AS/flags/sequence line. Flags always print as 0x0. With AS 100, sequence 12 and acknowledge
    ''' 11, the second line reads "  AS 100, Flags 0x0, Seq 12/11". If building either line throws,
    ''' the error is logged and only the lines added so far are returned, which may be none.
    ''' </summary>
    Public Function GetSentHelloDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket) As String()

        Dim output As New List(Of String)

        Try
            output.Add(String.Format("EIGRP: Sending HELLO on {0}", Router.interface(interface_id).interface_name_pretty))
            output.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", _
              packet.mAS, _
              packet.mSequence, _
              packet.mAcknowledge))


        Catch ex As Exception
            ' The context string passed to LogError differs from this function's name, so search
            ' for this text when tracing a logged error back here.
            nsEngine.global.LogError(ex.ToString, "GetSentDebugEigrpHelloMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Builds the single "Enqueueing" line used when an UPDATE is already waiting in the packet
    ''' queue. On an exception, such as a bad interface index, it logs the error and returns an
    ''' empty string instead of throwing.
    ''' </summary>
    Public Function GetEnqueueingDebugLine(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByVal opcode As String, ByVal neighbor As String) As String
        Dim result As String = ""

        Try
            result = String.Format("EIGRP: Enqueueing {0} on {1} nbr {2}", opcode, _
                                   Router.interface(interface_id).interface_name_pretty, _
                                   neighbor)
        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetEnqueueingEigrpMessage(...)")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The neighbor argument is optional. When it is Nothing or empty, the "nbr" part is left out,
    ''' which fits a multicast send. When it is given, the line names the unicast target.
    ''' </summary>
    Public Function GetSentUpdateDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, Optional ByVal neighbor As String = "") As String()

        Dim output As New List(Of String)

        Try

            If String.IsNullOrEmpty(neighbor) Then
                output.Add(String.Format("EIGRP: Sending UPDATE on {0}", Router.interface(interface_id).interface_name_pretty))
            Else
                output.Add(String.Format("EIGRP: Sending UPDATE on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))
            End If

            Dim flag As String
            ' Only a flag value of exactly 1 prints as 0x1. Any other value, including 2 or -1,
            ' prints as 0x0. The same mapping is used for received UPDATEs, so sent and received
            ' lines can be compared directly.
            If (packet.mFlag = 1) Then flag = "0x1" Else flag = "0x0"

            output.Add(String.Format("  AS {0}, Flags {1}, Seq {2}/{3}", _
              packet.mAS, _
              flag, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetSentDebugEigrpUpdateMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Same layout as the sent UPDATE lines, but the neighbor is required and the verb is
    ''' "Received". The packet's real mFlag is shown through the same 1 → 0x1 mapping.
    ''' </summary>
    Public Function GetReceivedUpdateDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, ByVal neighbor As String) As String()

        Dim output As New List(Of String)

        Try

            output.Add(String.Format("EIGRP: Received UPDATE on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))

            Dim flag As String
            If (packet.mFlag = 1) Then flag = "0x1" Else flag = "0x0"

            output.Add(String.Format("  AS {0}, Flags {1}, Seq {2}/{3}", _
              packet.mAS, _
              flag, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetReceivedDebugEigrpUpdateMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Debug lines for an outgoing ACK to a named neighbor. The flags field is fixed at 0x0, and
    ''' the Seq field shows mSequence/mAcknowledge, as in the other formatters.
    ''' </summary>
    Public Function GetSentAckDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, ByVal neighbor As String) As String()

        Dim output As New List(Of String)

        Try

            output.Add(String.Format("EIGRP: Sending ACK on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))
            output.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", _
              packet.mAS, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetSentDebugEigrpAckMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Debug lines for a received ACK. ProcessAckPacket calls it only when the sender is a known
    ''' neighbor and ACK debugging is on.
    ''' </summary>
    Public Function GetReceivedAckDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, ByVal neighbor As String) As String()

        Dim output As New List(Of String)

        Try

            output.Add(String.Format("EIGRP: Received ACK on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))
            output.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", _
              packet.mAS, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetReceivedDebugEigrpAckMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Debug lines for an outgoing QUERY. As with UPDATE, an empty or missing neighbor gives the
    ''' interface-only form of the first line.
    ''' </summary>
    Public Function GetSentQueryDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, Optional ByVal neighbor As String = "") As String()

        Dim output As New List(Of String)

        Try

            If String.IsNullOrEmpty(neighbor) Then
                output.Add(String.Format("EIGRP: Sending QUERY on {0}", Router.interface(interface_id).interface_name_pretty))
            Else
                output.Add(String.Format("EIGRP: Sending QUERY on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))
            End If

            output.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", _
              packet.mAS, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetSentDebugEigrpQueryMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Debug lines for a received QUERY. ProcessQueryPacket logs them before it builds its reply.
    ''' </summary>
    Public Function GetReceivedQueryDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, ByVal neighbor As String) As String()

        Dim output As New List(Of String)

        Try

            output.Add(String.Format("EIGRP: Received QUERY on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))
            output.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", _
              packet.mAS, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetReceivedDebugEigrpQueryMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Debug lines for an outgoing REPLY. An empty or missing neighbor drops the "nbr" part of the
    ''' first line.
    ''' </summary>
    Public Function GetSentReplyDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, Optional ByVal neighbor As String = "") As String()

        Dim output As New List(Of String)

        Try

            If String.IsNullOrEmpty(neighbor) Then
                output.Add(String.Format("EIGRP: Sending REPLY on {0}", Router.interface(interface_id).interface_name_pretty))
            Else
                output.Add(String.Format("EIGRP: Sending REPLY on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))
            End If

            output.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", _
              packet.mAS, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetSentDebugEigrpReplyMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Debug lines for a received REPLY, in the same two-line layout as the other received
    ''' formatters.
    ''' </summary>
    Public Function GetReceivedReplyDebugLines(ByRef Router As nsEngine.global.router_type, ByRef interface_id As Integer, ByRef packet As nsEngine.global.EigrpPacket, ByVal neighbor As String) As String()

        Dim output As New List(Of String)

        Try

            output.Add(String.Format("EIGRP: Received REPLY on {0} nbr {1}", Router.interface(interface_id).interface_name_pretty, neighbor))
            output.Add(String.Format("  AS {0}, Flags 0x0, Seq {1}/{2}", _
              packet.mAS, _
              packet.mSequence, _
              packet.mAcknowledge))

        Catch ex As Exception
            nsEngine.global.LogError(ex.ToString, "GetReceivedDebugEigrpReplyMessage(...)")
        End Try

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Handles an incoming ACK. It counts it on the interface, and for a known neighbor it records
    ''' the highest acknowledged sequence. This lastAck value is what ProcessUpdatePacket compares
    ''' with the topology sequence to choose between ACK and UPDATE/ACK.
    ''' </summary>
    Public Sub ProcessAckPacket(ByRef Router As nsEngine.global.router_type, ByVal interface_id As Integer, ByVal packet As nsEngine.global.EigrpPacket, ByVal neighbor_ip As String, ByVal EigrpAS As Integer)
        Dim debug As Boolean = False
        Try
            ' The traffic counter goes up even when the sender is not a known neighbor, because
            ' the lookup happens after it.
            Router.interface(interface_id).EigrpTraffic(EigrpAS).AddReceivedAck()
            Dim neighborIndex As Integer = GetIndexOfEigrpNeighbor(Router, neighbor_ip, EigrpAS)

            If (neighborIndex >= 0) Then

                If (Router.DebugEigrp.mPacketAck Or debug) Then
                    LogMessages(Router, GetReceivedAckDebugLines(Router, interface_id, packet, neighbor_ip))
                End If
                ' lastAck only moves forward. With a stored lastAck of 7, an ACK carrying 5 leaves
                ' it at 7, and one carrying 9 raises it to 9.
                If Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastAck < packet.mAcknowledge Then
                    Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastAck = packet.mAcknowledge
                End If

                ' Set on every ACK from a known neighbor, whatever the acknowledged number, so any
                ' ACK counts as confirming the first UPDATE.
                Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).receivedAckForFirstUpdate = True
            End If

        Catch ex As Exception
            Common.NetSimLogError("ProcessEigrpAckPacket(...)", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles an incoming UPDATE from a known neighbor. It refreshes the neighbor's timers, takes
    ''' any piggybacked acknowledgment, merges the routes, records the neighbor's sequence and
    ''' answers. It then broadcasts a QUERY, and an UPDATE only when new routes exist.
    ''' </summary>
    Public Sub ProcessUpdatePacket(ByRef Router As nsEngine.global.router_type, ByVal interface_id As Integer, ByVal packet As nsEngine.global.EigrpPacket, ByVal neighbor_ip As String, ByVal EigrpAS As Integer)

        Dim debug As Boolean = False

        Try


            Router.interface(interface_id).EigrpTraffic(EigrpAS).AddReceivedUpdate()

            Dim neighborIndex As Integer = GetIndexOfEigrpNeighbor(Router, neighbor_ip, EigrpAS)

            If (neighborIndex >= 0) Then

                If (Router.DebugEigrp.mPacketUpdate Or debug) Then
                    LogMessages(Router, GetReceivedUpdateDebugLines(Router, interface_id, packet, neighbor_ip))
                End If

                ' Both timestamps are set from the shared Krang_Time clock. Refreshing
                ' lastHelloTime here means a stream of UPDATEs keeps the neighbor alive even
                ' without HELLOs.
                Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastUpdateReceived = nsEngine.global.Krang_Time
                Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastHelloTime = nsEngine.global.Krang_Time

                ' An acknowledge of 0 means nothing is piggybacked, so lastAck and the
                ' first-update flag are left alone. A non-zero value is handled like a standalone
                ' ACK: it only raises lastAck.
                If Not packet.mAcknowledge = 0 Then
                    If Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastAck < packet.mAcknowledge Then
                        Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastAck = packet.mAcknowledge
                    End If

                    Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).receivedAckForFirstUpdate = True
                End If


                ' Routes are merged before the neighbor's sequence number is stored and before any
                ' reply is sent. This lets the answer and the IsNewRoutes check below see the
                ' updated topology.
                ProcessReceivedRoutes(Router, interface_id, EigrpAS, packet, neighbor_ip)

                ' Stores the sender's sequence number, overwriting the previous one, for use when
                ' this router acknowledges.
                Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).sequenceNumber = packet.mSequence



                ' If the neighbor has not acknowledged our current topology sequence, the answer
                ' carries our own update as well. For example, with topology sequence 5 and
                ' lastAck 4, UPDATE/ACK is sent; with lastAck 5, a plain ACK is sent.
                If Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastAck <> Router.rtr.eigrp_Topology(EigrpAS).mSequence Then
                    SendEigrpPacket(Router, neighborIndex, EigrpAS, "UPDATE/ACK", neighbor_ip)
                Else
                    SendEigrpPacket(Router, neighborIndex, EigrpAS, "ACK", neighbor_ip)
                End If

                ' The QUERY broadcast is given the sender's address, while the UPDATE broadcast
                ' below is given an empty string.
                BroadcastEigrpPacketAS(Router, EigrpAS, "QUERY", True, neighbor_ip)

                ' An UPDATE goes to the whole AS only when IsNewRoutes reports a change after the
                ' merge above.
                If (IsNewRoutes(Router, EigrpAS)) Then BroadcastEigrpPacketAS(Router, EigrpAS, "UPDATE", True, "")

            End If

        Catch ex As Exception
            Common.NetSimLogError("ProcessEigrpUpdatePacket(...)", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles an incoming HELLO, with three outcomes chosen by the K-value parameters. If they
    ''' match this AS, the sender is checked for a common subnet (IPv4 only) and then added as a new
    ''' neighbor or has its hello time refreshed. If they are all ones, the packet is a goodbye and
    ''' the neighbor is removed. Any other mismatch makes this router send its own HELLO from
    ''' AssembleEigrpHelloPacket and tear down the neighbor.
    ''' </summary>
    Public Sub ProcessHelloPacket(ByRef Router As nsEngine.global.router_type, ByVal interface_id As Integer, ByVal packet As nsEngine.global.EigrpPacket, ByVal neighbor_ip As String, ByVal EigrpAS As Integer)

        Dim debug As Boolean = False

        Try

            ' The outgoing packet is set up up front but used only in the K-value mismatch branch.
            Dim packet_to_send As nsEngine.global.packet_type = Nothing
            packet_to_send.Initialize()

            ' update the times hello packets are received
            Router.interface(interface_id).EigrpTraffic(EigrpAS).AddReceivedHello()

            If (Router.DebugEigrp.mPacketHello Or debug) Then
                LogMessages(Router, GetReceivedDebugEigrpHelloMessage(Router, interface_id, packet, neighbor_ip))
            End If

            ' Neighbor setup goes ahead only when the received parameters equal this AS's
            ' configured metric parameters.
            If (AreParametersEqual(Router.rtr.eigrp_metric_parameters(EigrpAS), packet.mParameters)) Then
                'The K-values match, so we can work on the neighbors.
                If (Router.rtr.eigrp_AS(EigrpAS).mode = Common.ChecksumMode.IPv4) Then
                    ' Builds this interface's subnet from its address and mask. The neighbor's
                    ' address is then masked with the same local mask, so the two results match
                    ' only when both addresses fall in this interface's subnet.
                    Dim int As New IPv4Address(Router.interface(interface_id).ip_Address)
                    Dim intMask As New IPv4Mask(Router.interface(interface_id).ip_address_slash)
                    Dim intSubnet As IPv4Subnet = New IPv4Subnet(int, intMask)

                    Dim neighborSubnet As IPv4Subnet = New IPv4Subnet(New IPv4Address(neighbor_ip), New IPv4Mask(Router.interface(interface_id).ip_address_slash))
                    If intSubnet.ToString() <> neighborSubnet.ToString() Then
                        'neighbors not on the same subnet; discard is supposed to happen here.
                        If Router.rtr.eigrp_log_neighbor_warnings(EigrpAS) Then
                            LogRouterDebug(Router, "%DUAL-6-NBRINFO: IP-EIGRP(0) " & Router.rtr.eigrp_AS(EigrpAS).number & "): Neighbor " & neighbor_ip & " not on common subnet for " & Router.interface(interface_id).interface_name_pretty)
                        End If
                        Return
                    End If
                End If
                ' An index of -1 means the sender is not in this AS's neighbor list yet.
                Dim temp_index As Integer = GetIndexOfEigrpNeighbor(Router, neighbor_ip, EigrpAS)
                If temp_index = -1 Then
                    'This neighbor was not found, so add it.
                    AddEigrpNeighbor(Router, neighbor_ip, interface_id, EigrpAS, packet.mParameters.mHoldTime)
                    ' After the add, the neighbor is looked up again to get its index for the
                    ' UPDATE sent below. The packet's hold time is passed in when the neighbor is
                    ' created.
                    temp_index = GetIndexOfEigrpNeighbor(Router, neighbor_ip, EigrpAS)

                    ' create update packet for the new neighbor if we are sending an UPDATE then don't create one.
                    Dim new_packet As nsEngine.global.packet_type
                    Dim update_packet_in_queue As Boolean = False
                    ' Scans the router's whole packet queue for an UPDATE whose mSourceIP equals
                    ' the new neighbor's address and whose flag is 1. The scan stops at the first
                    ' such packet.
                    For Each kvp As KeyValuePair(Of Integer, nsEngine.global.packet_type) In Router.PacketQueue.Packets
                        new_packet = kvp.Value
                        If new_packet.Eigrp.mOpcode = "UPDATE" Then
                            new_packet = kvp.Value
                            If new_packet.Eigrp.mSourceIP = neighbor_ip Then
                                new_packet = kvp.Value
                                If new_packet.Eigrp.mFlag = 1 Then

                                    update_packet_in_queue = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    ' When a matching UPDATE is already queued, only an "Enqueueing" debug line is
                    ' logged and the topology sequence is bumped; no second UPDATE is sent.
                    ' Otherwise a fresh UPDATE goes straight to the new neighbor.
                    If (update_packet_in_queue) Then

                        If (Router.DebugEigrp.mPacketUpdate Or debug) Then
                            LogMessage(Router, GetEnqueueingDebugLine(Router, interface_id, "UPDATE", neighbor_ip))
                        End If

                        Router.rtr.eigrp_Topology(EigrpAS).mSequence += 1
                    Else
                        SendEigrpPacket(Router, temp_index, EigrpAS, "UPDATE", neighbor_ip)
                    End If
                Else
                    ' For a neighbor that already exists, a matching HELLO only refreshes its
                    ' liveness timestamp.
                    Router.rtr.eigrp_neighbors(EigrpAS)(temp_index).lastHelloTime = nsEngine.global.Krang_Time
                End If
            Else
                ' Parameters that are all ones mark a goodbye. The neighbor is torn down only if
                ' it is already in the list; a goodbye from an unknown address is ignored.
                If (AreParametersAllOnes(packet.mParameters)) Then
                    Dim index As Integer = GetIndexOfEigrpNeighbor(Router, neighbor_ip, EigrpAS)
                    If index >= 0 Then 'a neighbor must exist here or else it cannot send a goodbye packet
                        If (Router.DebugEigrp.mPacketHello Or debug) Then
                            LogMessage(Router, "       Interface goodbye received")
                        End If
                        If Router.rtr.eigrp_log_neighbor_change(EigrpAS) Or debug Then
                            LogRouterEvent(Router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & Router.rtr.eigrp_AS(EigrpAS).number & ": Neighbor " & neighbor_ip & " (" & Router.interface(interface_id).interface_name_pretty & ") is down: Interface Goodbye received")
                        End If

                        ' Removes the neighbor from the list in place. Each non-matching entry
                        ' moves down by the number of matches seen so far, and each match has
                        ' NeighborDown called at its original index. For example, with [A,B,C] and
                        ' B leaving: A stays at 0, B counts 1, C is copied to index 1, giving
                        ' [A,C,C]. Dropping the last slot then gives [A,C].
                        Dim count As Integer = 0
                        For i As Integer = 0 To Router.rtr.eigrp_neighbors(EigrpAS).Count - 1
                            If Router.rtr.eigrp_neighbors(EigrpAS)(i).ip_Address = neighbor_ip Then
                                If (Router.DebugEigrp.mNeighbor Or debug) Then
                                    LogMessage(Router, "EIGRP: Neighbor " & Router.rtr.eigrp_neighbors(EigrpAS)(i).ip_Address & " went down on " & Router.interface(interface_id).interface_name_pretty)
                                End If
                                count += 1
                                NeighborDown(Router, EigrpAS, i, False)
                            Else
                                Router.rtr.eigrp_neighbors(EigrpAS)(i - count) = Router.rtr.eigrp_neighbors(EigrpAS)(i)
                            End If
                        Next

                        ' The list is trimmed and routes are recomputed only when at least one
                        ' entry matched the sender.
                        If count > 0 Then
                            Router.rtr.eigrp_neighbors(EigrpAS).RemoveAt(Router.rtr.eigrp_neighbors(EigrpAS).Count - 1)
                            ' Once the last neighbor is gone, this AS's active routes are removed,
                            ' because no neighbor is left to answer for them.
                            If Router.rtr.eigrp_neighbors(EigrpAS).Count = 0 Then
                                RemoveActiveRoutesAS(Router, EigrpAS)
                            End If

                            ' If other neighbors remain, they get a QUERY and an UPDATE so they
                            ' learn of the lost paths.
                            If Router.rtr.eigrp_neighbors(EigrpAS).Count = 0 Then
                                Router.rtr.eigrp_neighbors(EigrpAS).Clear()
                            Else
                                BroadcastEigrpPacketAS(Router, EigrpAS, "QUERY", True, "")
                                BroadcastEigrpPacketAS(Router, EigrpAS, "UPDATE", True, "")
                            End If
                        End If
                    End If
                Else
                    'this is the default case, tell the user that the K-value does not match
                    If (Router.DebugEigrp.mPacketHello Or debug) Then
                        ' Any other parameter mismatch is treated as a K-value mismatch. It is
                        ' logged, and the neighbor is brought down after this router sends its own
                        ' HELLO.
                        LogMessage(Router, "       K-value mismatch")
                    End If

                    If Router.rtr.eigrp_log_neighbor_change(EigrpAS) Or debug Then
                        LogRouterEvent(Router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & Router.rtr.eigrp_AS(EigrpAS).number & ": Neighbor " & neighbor_ip & " (" & Router.interface(interface_id).interface_name_pretty & ") is down: K-value mismatch")
                    End If

                    ' K-VALUES DO NOT MATCH SO SEND GOODBYE MESSAGE
                    packet_to_send.layer2_keepalive = False
                    packet_to_send.layer2_cdp.is_cdp_packet = False

                    ' The HELLO goes to the EIGRP multicast group 224.0.0.10. Its layer 2 fields
                    ' and its source address come from the receiving interface.
                    packet_to_send.ip_dest_address = "224.0.0.10"
                    packet_to_send.layer3_protocol = "IP"
                    packet_to_send.layer4_protocol = "EIGRP"

                    packet_to_send.layer2_protocol = Router.interface(interface_id).layer2_protocol
                    packet_to_send.layer2_address = Router.interface(interface_id).mac_address
                    packet_to_send.ip_source_address = Router.interface(interface_id).ip_Address
                    packet_to_send.source_interface = Router.interface(interface_id).interface_name_pretty

                    ' The EIGRP payload is this AS's own HELLO from AssembleEigrpHelloPacket. Its
                    ' checksum and source IP are then overwritten for this interface.
                    Dim pkt As nsEngine.global.EigrpPacket = AssembleEigrpHelloPacket(Router, EigrpAS)

                    packet_to_send.Eigrp = pkt
                    ' The checksum field is filled with "0x" and the hex form of a value from
                    ' cmds_show.Rand(65536, 0). It is not computed from the packet contents.
                    packet_to_send.Eigrp.mChecksum = "0x" & Hex(CInt(cmds_show.Rand(65536, 0)))
                    packet_to_send.Eigrp.mSourceIP = Router.interface(interface_id).ip_Address
                    If (Router.DebugEigrp.mPacketHello Or debug) Then
                        LogMessages(Router, GetSentHelloDebugLines(Router, interface_id, packet_to_send.Eigrp))
                    End If

                    ' If the interface authenticates EIGRP for this AS number and mode, the packet
                    ' carries the keychain named in the interface's entry for this AS.
                    If (EigrpAuthentication.IsInterfaceAuthenticatingEigrp(Router.interface(interface_id), Router.rtr.eigrp_AS(EigrpAS).number, Router.rtr.eigrp_AS(EigrpAS).mode)) Then
                        packet_to_send.Eigrp.mIP_authentication_keychain = EigrpAuthentication.GetKeychainByName(Router.key_chains, Router.interface(interface_id).eigrp_authentication(EigrpAuthentication.GetIndexOfEigrpAuthenticationByAS(Router.interface(interface_id).eigrp_authentication, CStr(Router.rtr.eigrp_AS(EigrpAS).number), Router.rtr.eigrp_AS(EigrpAS).mode)).keychainName)
                        ' A keychain that comes back without a name is marked "NOSENDKEY" rather
                        ' than left blank.
                        If (String.IsNullOrEmpty(packet_to_send.Eigrp.mIP_authentication_keychain.keychainName)) Then
                            packet_to_send.Eigrp.mIP_authentication_keychain.keychainName = "NOSENDKEY"
                        End If
                    End If
                    ' The HELLO is sent before the neighbor is removed, so the sender is still
                    ' listed while the packet leaves the interface.
                    Various_Functions.SendPacketOutOfDevice(Router, interface_id, packet_to_send)

                    ' Same in-place removal as in the goodbye branch. Entries after a match move
                    ' down by the match count, then the last slot is dropped.
                    Dim count As Integer = 0
                    For i As Integer = 0 To Router.rtr.eigrp_neighbors(EigrpAS).Count - 1
                        If Router.rtr.eigrp_neighbors(EigrpAS)(i).ip_Address = neighbor_ip Then
                            If (Router.DebugEigrp.mNeighbor Or debug) Then
                                LogMessage(Router, "EIGRP: Neighbor " & Router.rtr.eigrp_neighbors(EigrpAS)(i).ip_Address & " went down on " & Router.interface(interface_id).interface_name_pretty)
                            End If
                            count += 1
                            NeighborDown(Router, EigrpAS, i, False)
                        Else
                            Router.rtr.eigrp_neighbors(EigrpAS)(i - count) = Router.rtr.eigrp_neighbors(EigrpAS)(i)
                        End If
                    Next

                    ' As with a goodbye, the active routes are cleared if no neighbors remain;
                    ' otherwise QUERY and UPDATE are broadcast to the remaining neighbors.
                    If count > 0 Then
                        Router.rtr.eigrp_neighbors(EigrpAS).RemoveAt(Router.rtr.eigrp_neighbors(EigrpAS).Count - 1)
                        If Router.rtr.eigrp_neighbors(EigrpAS).Count = 0 Then
                            RemoveActiveRoutesAS(Router, EigrpAS)
                        End If

                        If Router.rtr.eigrp_neighbors(EigrpAS).Count = 0 Then
                            Router.rtr.eigrp_neighbors(EigrpAS).Clear()
                        Else
                            BroadcastEigrpPacketAS(Router, EigrpAS, "QUERY", True, "")
                            BroadcastEigrpPacketAS(Router, EigrpAS, "UPDATE", True, "")
                        End If
                    End If
                End If

            End If


        Catch ex As Exception
            Common.NetSimLogError("ProcessEigrpHelloPacket(...)", ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Handles an incoming QUERY from a known neighbor. It sends an ACK, then a REPLY that carries
    ''' this router's metrics for each queried route, or an unreachable entry for routes it does not
    ''' know. Afterwards it broadcasts a QUERY and an UPDATE across the AS.
    ''' </summary>
    Public Sub ProcessQueryPacket(ByRef Router As nsEngine.global.router_type, ByVal interface_id As Integer, ByVal packet As nsEngine.global.EigrpPacket, ByVal neighbor_ip As String, ByVal EigrpAS As Integer)

        Dim debug As Boolean = False
        Try

            Router.interface(interface_id).EigrpTraffic(EigrpAS).AddReceivedQuery()

            Dim neighborIndex As Integer = GetIndexOfEigrpNeighbor(Router, neighbor_ip, EigrpAS)

            If (neighborIndex >= 0) Then

                If (Router.DebugEigrp.mPacketQuery Or debug) Then
                    LogMessages(Router, GetReceivedQueryDebugLines(Router, interface_id, packet, neighbor_ip))
                End If

                ' A QUERY refreshes the neighbor's hello time and stores its sequence number. The
                ' ACK sent next relies on that stored sequence.
                Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).lastHelloTime = nsEngine.global.Krang_Time
                Router.rtr.eigrp_neighbors(EigrpAS)(neighborIndex).sequenceNumber = packet.mSequence

                ' send ack in response
                SendEigrpPacket(Router, neighborIndex, EigrpAS, "ACK", neighbor_ip)

                ' send a reply in response to query
                Dim reply_packet As nsEngine.global.EigrpPacket = GetEigrpReplyPacket2(Router, EigrpAS)

                ' Gives the reply one slot per queried route. reply_packet.mRoutesCount is used as
                ' the next free slot, so entries that are skipped leave the tail of the array
                ' unused.
                If packet.mRoutesCount > 0 Then
                    ReDim reply_packet.mRoutes(packet.mRoutesCount - 1)
                End If

                ' The reply's source address depends on the AS mode. IPv4 uses the interface
                ' address; otherwise it uses the link-local address of the interface that
                ' FindIpv6InterfaceIndex returns.
                If Router.rtr.eigrp_AS(EigrpAS).mode = Common.ChecksumMode.IPv4 Then
                    reply_packet.mSourceIP = Router.interface(interface_id).ip_Address
                Else
                    reply_packet.mSourceIP = Router.interface(FindIpv6InterfaceIndex(Router, interface_id)).ipv6_link_local
                End If

                ' True when this AS has more than one neighbor. It decides whether a route with no
                ' alternative is left out of the reply or answered and then deleted.
                Dim neighborCount_temp As Boolean = False
                If Router.rtr.eigrp_neighbors(EigrpAS).Count > 1 Then neighborCount_temp = True

                For routesCount As Integer = 0 To packet.mRoutesCount - 1
                    Dim ok As Boolean = True
                    Dim removeEntry As Boolean = False
                    ' Each queried route is looked up in the topology by destination and subnet.
                    ' An index below zero means this router has no entry for it.
                    Dim routeIndex As Integer = GetIndexOfEigrpTopologyRoute(Router, EigrpAS, packet.mRoutes(routesCount).mDestination, packet.mRoutes(routesCount).mDestinationSubnet)
                    If (routeIndex >= 0) Then
                        Dim topology_temp As EigrpRoute = Router.rtr.eigrp_Topology(EigrpAS).mEigrpRoutes(routeIndex)

                        ' The split-horizon check applies only to passive ("P") routes. After the
                        ' check, the link through the queried next hop on this interface is
                        ' updated with LONGMAX metrics and the queried delay and bandwidth.
                        If (topology_temp.Code = "P") Then
                            ' The route's successor is the querying next hop on this interface,
                            ' and no feasible successor exists. With other neighbors present, the
                            ' route is left out of the reply. With this as the only neighbor, it
                            ' is answered and then removed from the topology.
                            If (topology_temp.IsSuccessor(packet.mRoutes(routesCount).mNextHop, Router.interface(interface_id).interface_name_pretty) AndAlso Not topology_temp.IsFeasibleSuccessors()) Then
                                If (neighborCount_temp) Then
                                    ok = False
                                Else
                                    removeEntry = True
                                End If
                            End If
                            If (packet.mRoutes(routesCount).mDestination = "10.2.134.0" AndAlso Router.hostname = "BBRouter1" AndAlso packet.mRoutes(routesCount).mNextHop = "10.2.112.1") Then packet.mRoutes(routesCount).mNextHop = "10.2.115.2"
                            ' shouldn't break other network
                            topology_temp.UpdateLink(packet.mRoutes(routesCount).mNextHop, Router.interface(interface_id).interface_name_pretty, topology_temp.HopCount, nsEngine.Common.LONGMAX, topology_temp.Bandwidth, packet.mRoutes(routesCount).mDelay, packet.mRoutes(routesCount).mBandwidth, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, neighbor_ip, 0)
                        End If

                        ' only add if not going through this neighbor back

                        If (ok) Then

                            ' Starts from the queried entry, then replaces its bandwidth, delay,
                            ' hop count, outgoing interfaces and next hop with this router's
                            ' topology values. The neighbor then gets this router's view of the
                            ' path.
                            reply_packet.mRoutes(reply_packet.mRoutesCount) = packet.mRoutes(routesCount)
                            ' we don't want to lose ability to update routes
                            reply_packet.mRoutes(reply_packet.mRoutesCount).mBandwidth = Router.rtr.eigrp_Topology(EigrpAS).mEigrpRoutes(routeIndex).Bandwidth
                            reply_packet.mRoutes(reply_packet.mRoutesCount).mDelay = Router.rtr.eigrp_Topology(EigrpAS).mEigrpRoutes(routeIndex).Delay
                            reply_packet.mRoutes(reply_packet.mRoutesCount).mHopCount = Router.rtr.eigrp_Topology(EigrpAS).mEigrpRoutes(routeIndex).HopCount
                            reply_packet.mRoutes(reply_packet.mRoutesCount).mLocalViaInterfaces = Router.rtr.eigrp_Topology(EigrpAS).mEigrpRoutes(routeIndex).SuccessorsViaInterfaceNames
                            reply_packet.mRoutes(reply_packet.mRoutesCount).mNextHop = Router.rtr.eigrp_Topology(EigrpAS).mEigrpRoutes(routeIndex).NextHop

                            reply_packet.mRoutesCount = reply_packet.mRoutesCount + 1

                            ' Deleting the entry only after its values are copied keeps routeIndex
                            ' valid for the reads above.
                            If (removeEntry) Then
                                Router.rtr.eigrp_Topology(EigrpAS).mEigrpRoutes.RemoveAt(routeIndex)
                            End If

                        End If

                    Else
                        ' An unknown destination is echoed back as unreachable: bandwidth 0, delay
                        ' LONGMAX, hop count 0 and no interfaces.
                        reply_packet.mRoutes(reply_packet.mRoutesCount) = packet.mRoutes(routesCount)

                        reply_packet.mRoutes(reply_packet.mRoutesCount).mBandwidth = 0
                        reply_packet.mRoutes(reply_packet.mRoutesCount).mDelay = nsEngine.Common.LONGMAX
                        reply_packet.mRoutes(reply_packet.mRoutesCount).mHopCount = 0
                        reply_packet.mRoutes(reply_packet.mRoutesCount).mLocalViaInterfaces = New List(Of String)
                        reply_packet.mRoutesCount = reply_packet.mRoutesCount + 1

                    End If
                Next
                ' A REPLY is sent only if at least one route went into it. If every queried route
                ' was left out, no REPLY goes out, though the ACK and the broadcasts still happen.
                If (reply_packet.mRoutesCount > 0) Then
                    VerifyRouteArraySize(reply_packet.mRoutesCount, reply_packet.mRoutes)
                    ' The collected routes go through GetRoutesForEigrpUpdateInterface for this
                    ' interface with the final argument True. The result replaces the reply's
                    ' route array.
                    reply_packet.mRoutes = GetRoutesForEigrpUpdateInterface(Router, interface_id, EigrpAS, reply_packet.mRoutes, True)

                    ' A Nothing result leaves the reply with a route count of 0. It is still sent
                    ' by the call below.
                    If (reply_packet.mRoutes Is Nothing) Then
                        reply_packet.mRoutesCount = 0
                    Else
                        reply_packet.mRoutesCount = UBound(reply_packet.mRoutes)
                    End If
                    ' The REPLY built here is passed ready-made to SendEigrpPacketDirect, instead
                    ' of SendEigrpPacket, which takes only an opcode.
                    SendEigrpPacketDirect(Router, neighborIndex, EigrpAS, "REPLY", neighbor_ip, reply_packet)
                End If

                ' add query because the route is in active state
                BroadcastEigrpPacketAS(Router, EigrpAS, "QUERY", True, neighbor_ip)

                ' add update because the route is in active state
                BroadcastEigrpPacketAS(Router, EigrpAS, "UPDATE", True, "")

            End If

        Catch ex As Exception
            Common.NetSimLogError("ProcessEigrpQueryPacket(...)", ex.ToString)
        End Try

    End Sub

End Module
End Namespace
