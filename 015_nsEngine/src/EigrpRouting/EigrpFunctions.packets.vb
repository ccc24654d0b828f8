Imports nsEngine
Imports nsEngine.[Global]

Namespace EigrpRouting
Partial Module EigrpFunctions

#Region "Packet builders"

    ''' <summary>
    ''' The header every EIGRP packet of an AS carries: opcode, AS number, versions, the AS's
    ''' current sequence number and its address family.
    ''' </summary>
    Private Function NewEigrpPacket(ByRef r As router_type, ByVal asIndex As Integer, ByVal opcode As String) As EigrpPacket
        Return New EigrpPacket With {.mOpcode = opcode,
                                     .mAS = r.rtr.eigrp_AS(asIndex).AsNumber,
                                     .mEigrpVersion = "1.2",
                                     .mIosVersion = "15.b",
                                     .mSequence = r.rtr.eigrp_Topology(asIndex).mSequence,
                                     .mAcknowledge = 0,
                                     .mEigrpIPVersion = r.rtr.eigrp_AS(asIndex).IpVersion}
    End Function

    ''' <summary>
    ''' A hello carries the AS's K values and hold time, which a neighbor must match.
    ''' </summary>
    Public Function GetEigrpHelloPacket2(ByRef router As router_type, ByVal asIndex As Integer) As EigrpPacket
        Dim packet As EigrpPacket = NewEigrpPacket(router, asIndex, "HELLO")
        packet.mParameters = router.rtr.eigrp_metric_parameters(asIndex)
        packet.mSequence = 0
        Return packet
    End Function

    ''' <summary>
    ''' A goodbye is a hello whose K values are all 255, which tells neighbors to drop this router.
    ''' </summary>
    Public Function GetEigrpGoodbyePacket2(ByRef router As router_type, ByVal asIndex As Integer) As EigrpPacket
        Dim packet As EigrpPacket = GetEigrpHelloPacket2(router, asIndex)
        packet.mParameters.mK1 = 255
        packet.mParameters.mK2 = 255
        packet.mParameters.mK3 = 255
        packet.mParameters.mK4 = 255
        packet.mParameters.mK5 = 255
        Return packet
    End Function

    Public Function GetEigrpUpdatePacket2(ByRef router As router_type, ByVal asIndex As Integer) As EigrpPacket
        Return NewEigrpPacket(router, asIndex, "UPDATE")
    End Function

    Public Function AssembleEigrpHelloPacket(ByRef router As router_type, ByVal asIndex As Integer) As EigrpPacket
        Return GetEigrpHelloPacket2(router, asIndex)
    End Function

    ''' <summary>
    ''' The hello sent when an interface leaves the AS; it carries the goodbye K values so the
    ''' neighbors on the segment drop this router at once.
    ''' </summary>
    Public Function eigrp_create_hello_ack_packet(ByRef router As router_type, ByVal asIndex As Integer) As EigrpPacket
        Return GetEigrpGoodbyePacket2(router, asIndex)
    End Function

    Public Function GenerateEigrpPacket(ByRef r As router_type, ByVal asIndex As Integer) As EigrpPacket
        Return GetEigrpUpdatePacket2(r, asIndex)
    End Function

    ''' <summary>
    ''' An acknowledgement carries no routes and no sequence number of its own.
    ''' </summary>
    Public Function GenerateEigrpPacketAck(ByRef r As router_type, ByVal asIndex As Integer) As EigrpPacket
        Dim packet As EigrpPacket = NewEigrpPacket(r, asIndex, "ACK")
        packet.mSequence = 0
        Return packet
    End Function

    Public Function GenerateEigrpPacketGoodbye(ByRef r As router_type, ByVal asIndex As Integer) As EigrpPacket
        Return GetEigrpGoodbyePacket2(r, asIndex)
    End Function

#End Region

#Region "Interfaces and neighbors"

    ''' <summary>
    ''' An interface belongs to an IPv4 AS when one of its network statements covers the
    ''' interface address: with a wildcard through the family's wildcard match, without one when
    ''' the classful network is the statement's. An IPv6 AS takes the interfaces on which it was
    ''' enabled.
    ''' </summary>
    Public Function eigrp_interface_should_be_attached_to_AS(ByRef router As router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer) As Boolean
        If Not IsAsIndexValid(router, asIndex) Then Return False
        Dim config As IRouterConfigurator = router.rtr.eigrp_AS(asIndex)
        If config.IpVersion = Common.ChecksumMode.IPv6 Then
            Return router.interface(interfaceIndex).eigrp_enabled IsNot Nothing AndAlso router.interface(interfaceIndex).eigrp_enabled(asIndex)
        End If
        Dim address As String = router.interface(interfaceIndex).ip_Address
        If String.IsNullOrEmpty(address) OrElse router.interface(interfaceIndex).interface_type = "IPV6" Then Return False
        For n As Integer = 0 To router.rtr.eigrp_number_of_routes(asIndex) - 1
            Dim network As String = router.rtr.eigrp_networks(asIndex, n)
            Dim wildcard As String = router.rtr.eigrp_network_wcards(asIndex, n)
            If String.IsNullOrEmpty(wildcard) Then
                If get_classful_network(address) = network Then Return True
            ElseIf config.MatchesWildcard(address, network, wildcard) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The interface is covered by the AS and its line protocol is up.
    ''' </summary>
    Public Function IsInterfaceInAS(ByRef router As router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer) As Boolean
        Return LCase(router.interface(interfaceIndex).protocol_state) = "up" AndAlso eigrp_interface_should_be_attached_to_AS(router, interfaceIndex, asIndex)
    End Function

    ''' <summary>
    ''' Both the AS and EIGRP on the interface are running.
    ''' </summary>
    Public Function IsEigrpAsEnabledOnInterface(ByRef r As router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer) As Boolean
        If Not IsAsIndexValid(r, asIndex) Then Return False
        Return r.rtr.eigrp_AS(asIndex).IsEnabled AndAlso r.interface(interfaceIndex).eigrp_running(asIndex)
    End Function

    ''' <summary>
    ''' Records a new neighbor heard on the interface, with the hold time from its hello; its hold
    ''' timer runs from now.
    ''' </summary>
    Public Sub AddEigrpNeighbor(ByRef router As router_type, ByVal neighborIP As String, ByVal interfaceIndex As Integer, ByVal asIndex As Integer, ByVal holdTime As Integer)
        Dim neighbor As New router_eigrp_neighbors
        neighbor.ip_Address = neighborIP
        neighbor.interface = router.interface(interfaceIndex).interface_name_pretty
        neighbor.interfaceIndex = interfaceIndex
        neighbor.Hold_Time = holdTime
        neighbor.lastHelloTime = Krang_Time
        neighbor.receivedAckForFirstUpdate = False
        router.rtr.eigrp_neighbors(asIndex).Add(neighbor)
        If router.rtr.eigrp_log_neighbor_change(asIndex) Then
            LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).number & ": Neighbor " & neighborIP & " (" & router.interface(interfaceIndex).interface_name_pretty & ") is up: new adjacency")
        End If
    End Sub

    ''' <summary>
    ''' A reply answers this router's query: its routes are taken into the topology like those of
    ''' an update, and it is acknowledged.
    ''' </summary>
    Public Sub ProcessReplyPacket(ByRef router As router_type, ByVal interfaceIndex As Integer, ByVal packet As EigrpPacket, ByVal neighborIP As String, ByVal asIndex As Integer)
        Try
            router.interface(interfaceIndex).EigrpTraffic(asIndex).AddReceivedReply()
            Dim neighborIndex As Integer = GetIndexOfEigrpNeighbor(router, neighborIP, asIndex)
            If neighborIndex >= 0 Then
                router.rtr.eigrp_neighbors(asIndex)(neighborIndex).lastHelloTime = Krang_Time
                ProcessReceivedRoutes(router, interfaceIndex, asIndex, packet, neighborIP)
                router.rtr.eigrp_neighbors(asIndex)(neighborIndex).sequenceNumber = packet.mSequence
                SendEigrpPacket(router, neighborIndex, asIndex, "ACK", neighborIP)
                If IsNewRoutes(router, asIndex) Then BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
            End If
        Catch ex As Exception
            Common.NetSimLogError("ProcessEigrpReplyPacket(...)", ex.ToString)
        End Try
    End Sub

#End Region

#Region "Per-AS storage"

    ''' <summary>
    ''' Grows the router's per-AS storage to asCount entries and gives the new AS its defaults:
    ''' no router ID or networks, K values 1 0 1 0 0 with hold time 15, variance 1, distances 90
    ''' and 170, neighbor changes logged, an empty topology and neighbor list.
    ''' </summary>
    Public Sub IncreaseEigrpStructuresForAsIndex(ByRef r As router_type, ByVal asCount As Integer)
        Dim last As Integer = asCount - 1
        With r.rtr
            ReDim Preserve .eigrp_configured_router_id(last)
            ReDim Preserve .eigrp_running_router_id(last)
            ReDim Preserve .eigrp_number_of_routes(last)
            ReDim Preserve .eigrp_auto_summary(last)
            ReDim Preserve .eigrp_summarizing(last)
            ReDim Preserve .eigrp_Passive_interfaces(last)
            ReDim Preserve .eigrp_passive_interface_default(last)
            ReDim Preserve .eigrp_all_configured_networks(last)
            ReDim Preserve .eigrp_log_neighbor_change(last)
            ReDim Preserve .eigrp_log_neighbor_warnings(last)
            ReDim Preserve .eigrp_metric_parameters(last)
            ReDim Preserve .eigrp_neighbors(last)
            ReDim Preserve .eigrp_Topology(last)
            ReDim Preserve .eigrp_variance(last)
            ReDim Preserve .eigrp_internal_AD(last)
            ReDim Preserve .eigrp_external_AD(last)
            .eigrp_networks = GrowPerAsTable(.eigrp_networks, last)
            .eigrp_network_wcards = GrowPerAsTable(.eigrp_network_wcards, last)

            .eigrp_number_of_routes(last) = 0
            .eigrp_all_configured_networks(last) = ""
            .eigrp_passive_interface_default(last) = Api.PassiveDefault.Disabled
            .eigrp_log_neighbor_change(last) = True
            .eigrp_log_neighbor_warnings(last) = True
            SetDefaultParameters(.eigrp_metric_parameters(last))
            .eigrp_neighbors(last) = New List(Of router_eigrp_neighbors)
            Dim asNumber As String = CStr(.eigrp_AS(last).AsNumber)
            .eigrp_Topology(last) = New EigrpTopologyTableType With {.mAS = asNumber, .mEigrpRoutes = New List(Of EigrpRoute), .mSequence = 0}
            .eigrp_variance(last) = 1
            .eigrp_internal_AD(last) = 90
            .eigrp_external_AD(last) = 170
        End With
    End Sub

    ''' <summary>
    ''' The network statement tables are indexed (AS, statement); a new AS row is added with room
    ''' for the same number of statements (at least 100).
    ''' </summary>
    Private Function GrowPerAsTable(ByVal table As String(,), ByVal lastAs As Integer) As String(,)
        Dim columns As Integer = 99
        If table IsNot Nothing Then columns = Math.Max(columns, table.GetUpperBound(1))
        Dim grown(lastAs, columns) As String
        If table IsNot Nothing Then
            For a As Integer = 0 To Math.Min(lastAs, table.GetUpperBound(0))
                For c As Integer = 0 To table.GetUpperBound(1)
                    grown(a, c) = table(a, c)
                Next
            Next
        End If
        Return grown
    End Function

    ''' <summary>
    ''' Grows an interface's per-AS storage to asCount entries; the caller then sets the new
    ''' entry's defaults.
    ''' </summary>
    Public Sub AddEigrpAsArrayToInterface(ByRef intf As int_type, ByVal asCount As Integer)
        Dim last As Integer = asCount - 1
        ReDim Preserve intf.eigrp_running(last)
        ReDim Preserve intf.eigrp_enabled(last)
        ReDim Preserve intf.eigrp_split_horizons(last)
        ReDim Preserve intf.eigrp_next_hop_self(last)
        ReDim Preserve intf.eigrp_ip_hello_interval(last)
        ReDim Preserve intf.eigrp_summaries(last)
        ReDim Preserve intf.eigrp_summaries_count(last)
        ReDim Preserve intf.EigrpCachedData(last)
        ReDim Preserve intf.EigrpLastHello(last)
        ReDim Preserve intf.EigrpTraffic(last)
        intf.eigrp_summaries(last) = New List(Of EigrpInterfaceSummaryType)
        intf.eigrp_summaries_count(last) = 0
    End Sub

#End Region

End Module
End Namespace
