' Reacts to interface and configuration events for the EIGRP autonomous systems of one router. The
' per-AS methods do the work and the wrappers without "AS" in their names loop over
' router.rtr.eigrp_AS, sometimes filtered by AS type, and call them. Bringing an interface up adds
' its connected network to the topology table and may broadcast an UPDATE. Taking it down drops
' the neighbors reached through it via NeighborDown, marks the connected route unreachable and
' broadcasts QUERY then UPDATE. Address, split-horizon, next-hop-self, authentication and
' key-chain changes run as a down followed by an up, and every method catches and logs its own
' exceptions. The state they share is kept in parallel per-AS collections indexed by asIndex:
' eigrp_AS, eigrp_neighbors, eigrp_Topology, eigrp_running_router_id and each interface's
' eigrp_running flags.
Imports nsEngine

Namespace EigrpRouting
    Partial Module EigrpFunctions

        ''' <summary>
        ''' Brings one interface up in one AS, and does nothing unless eigrp_AS exists, asIndex is
        ''' in range and IsInterfaceInAS agrees. For an EIGRP-type AS, the interface's own network
        ''' is added as a Connected, Internal topology route and summarizing and redistribution are
        ''' handled. For any other type, network and mask come from the interface found by
        ''' FindIpv6InterfaceIndex, but the route is still recorded against interfaceIndex. An
        ''' UPDATE is broadcast at the end when sendUpdate is True.
        ''' </summary>
        Public Sub InterfaceUpAS(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, _
                       ByVal asIndex As Integer, Optional ByVal sendUpdate As Boolean = True)
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    If asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count Then

                        If IsInterfaceInAS(router, interfaceIndex, asIndex) Then
                            ' The flag is set before the route is added, and
                            ' MetricVariableChangedAS only recomputes links for interfaces where
                            ' it is True.
                            router.interface(interfaceIndex).eigrp_running(asIndex) = True
                            If router.rtr.eigrp_AS(asIndex).Type = Common.ChecksumMode.EIGRP Then
                                Dim network = router.interface(interfaceIndex).ip_address_network_portion
                                Dim mask = router.interface(interfaceIndex).subnet_mask
                                Dim wildcard As String = Common.ConvertSubnetMaskToWildcardMask(router.interface(interfaceIndex).subnet_mask)
                                AddRouteToEigrpTopologyTable(router, interfaceIndex, asIndex, "Connected", "Internal", "0.0.0.0", 0, 0, 1500, 0, MaxReliability, 1, network, mask, wildcard, -1, "", -1, "", 0)
                                If router.rtr.eigrp_summarizing(asIndex) Then
                                    ' With summarizing on, the new route is handed to
                                    ' OnEigrpRouteAdded by its topology index, looked up again by
                                    ' network and mask right after the insert.
                                    OnEigrpRouteAdded(router, asIndex, GetIndexOfEigrpTopologyRoute(router, asIndex, network, mask))
                                End If

                                If Not router.rtr.REDISTRIBUTION Is Nothing Then
                                    ' REDISTRIBUTION is walked from index 1, so slot 0 is never
                                    ' read. Only entries with Protocol "D" whose Process_ASNum
                                    ' equals this AS's number are examined further.
                                    For redistIndex = 1 To UBound(router.rtr.REDISTRIBUTION, 1)
                                        If router.rtr.REDISTRIBUTION(redistIndex).Protocol = "D" Then
                                            If router.rtr.REDISTRIBUTION(redistIndex).Process_ASNum = router.rtr.eigrp_AS(asIndex).ASNumber Then
                                                ' Each target protocol of the matching entry is
                                                ' checked from index 1. An "O" target whose
                                                ' ForWhatProtocolAsNum equals the interface's
                                                ' OspfInterface.ProcessID turns this connected
                                                ' network into an external route.
                                                For protocolIndex = 1 To UBound(router.rtr.REDISTRIBUTION(redistIndex).ForWhatProtocol, 1)
                                                    If router.rtr.REDISTRIBUTION(redistIndex).ForWhatProtocol(protocolIndex) = "O" Then
                                                        If Not router.interface(interfaceIndex).OspfInterface Is Nothing Then
                                                            If router.interface(interfaceIndex).OspfInterface.ProcessID = router.rtr.REDISTRIBUTION(redistIndex).ForWhatProtocolAsNum(protocolIndex) Then
                                                                ' The route given to OnExternalRouteAdded is marked
                                                                ' Protocol "C" with metric1 20, carries the
                                                                ' interface's network, mask and index, and names
                                                                ' this router as its origin.
                                                                Dim new_element As [global].routing_table_mail_type
                                                                new_element.metric1 = 20
                                                                new_element.route = router.interface(interfaceIndex).ip_address_network_portion
                                                                new_element.Mask = router.interface(interfaceIndex).subnet_mask
                                                                new_element.outgoing_interface_number = interfaceIndex
                                                                new_element.Protocol = "C"
                                                                new_element.originating_router = router.my_router_number
                                                                OnExternalRouteAdded(router, asIndex, new_element, False)
                                                                ' sendUpdate is ByVal, so forcing it True only makes
                                                                ' this call broadcast an UPDATE even when the caller
                                                                ' asked for none; the caller's variable is
                                                                ' untouched.
                                                                sendUpdate = True
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                                ' Only the first REDISTRIBUTION entry matching this
                                                ' AS number is processed; any later entry for the
                                                ' same AS is skipped.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            Else
                                ' For a non-EIGRP AS type the wildcard is left empty and neither
                                ' summarizing nor redistribution is checked.
                                Dim ipv6Index As Integer = FindIpv6InterfaceIndex(router, interfaceIndex)
                                Dim network = router.interface(ipv6Index).ip_address_network_portion
                                Dim mask = router.interface(ipv6Index).subnet_mask
                                Dim wildcard As String = ""
                                AddRouteToEigrpTopologyTable(router, interfaceIndex, asIndex, "Connected", "Internal", "0.0.0.0", 0, 0, 1500, 0, MaxReliability, 1, network, mask, wildcard, -1, "", -1, "", 0)
                            End If
                            ' Reached for both AS types; the UPDATE goes to the whole AS through
                            ' BroadcastEigrpPacketAS.
                            If sendUpdate Then
                                BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Errors are logged and swallowed, so a caller such as InterfaceUp carries on with
                ' the remaining ASes.
                Common.NetSimLogError("Eigrp::EigrpInterfaceUpAS()", ex.ToString)
            End Try

        End Sub

        Public Sub InterfaceUp(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, Optional ByVal sendUpdate As Boolean = True)
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    For asIndex = 0 To router.rtr.eigrp_AS.Count - 1
                        If router.rtr.eigrp_running_router_id(asIndex) Is Nothing Then
                            If Not String.IsNullOrEmpty(router.interface(interfaceIndex).ip_Address) Then
                                If Not router.interface(interfaceIndex).ip_Address.Contains(":") Then
                                    router.rtr.eigrp_running_router_id(asIndex) = New IPv4Address(router.interface(interfaceIndex).ip_Address)
                                End If
                            End If
                        End If
                        InterfaceUpAS(router, interfaceIndex, asIndex, sendUpdate)
                    Next
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpInterfaceUp()", ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Takes one interface out of one AS: clears its eigrp_running flag, drops every neighbor
        ''' reached through it, marks the interface's connected route unreachable and, when
        ''' sendUpdate is True, broadcasts QUERY then UPDATE. reason selects the log text and
        ''' whether GOODBYE is sent. Unlike InterfaceUpAS it does not check IsInterfaceInAS.
        ''' </summary>
        Public Sub InterfaceDownAS(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, _
                       ByVal asIndex As Integer, Optional ByVal sendUpdate As Boolean = True, _
                       Optional ByVal reason As String = "interface")
            Dim whether_to_log_neighbor_down As Boolean = False
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    If asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count Then
                        'remove old routes learned through this interface
                        router.interface(interfaceIndex).eigrp_running(asIndex) = False
                        'log all adjacencies over this interface going down
                        Dim skipCount As Integer = 0
                        ' Neighbors on this interface are removed by in-place compaction: each
                        ' kept neighbor is copied skipCount slots down and the leftover tail is
                        ' trimmed after the loop. Example: [A on 1, B on 2, C on 1, D on 2] with
                        ' interfaceIndex 1 becomes [B, D, C, D], then [B, D]. Only slots below
                        ' neighborIndex are overwritten, so the log lines and NeighborDown still
                        ' read the neighbor being dropped.
                        For neighborIndex = 0 To router.rtr.eigrp_neighbors(asIndex).Count - 1
                            If router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interfaceIndex = interfaceIndex Then
                                skipCount += 1
                                ' Logging needs neighbor-change logging on for this AS. Any reason
                                ' not listed below, including the default "interface", logs
                                ' "interface down".
                                If router.rtr.eigrp_log_neighbor_change(asIndex) Or whether_to_log_neighbor_down Then
                                    If reason = "address" Then
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: address changed")
                                    ElseIf reason = "split-horizons" Then
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: split horizon changed")
                                    ElseIf reason = "authentication mode" Then
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: authentication mode changed")
                                    ElseIf reason = "keychain" Then
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: keychain changed")
                                    ElseIf reason = "summary" Then
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: summary configured")
                                    ElseIf reason = "stub" Then
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: peer info changed")
                                    ElseIf reason = "next-hop-self" Then
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: next hop self changed")
                                    Else
                                        LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(asIndex).ASNumber & ": Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " (" & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface & ") is down: interface down")
                                    End If

                                End If

                                ' GOODBYE is sent only for split-horizons, summary, next-hop-self
                                ' and authentication mode; the address, keychain, stub and
                                ' interface reasons drop the neighbor without one.
                                If reason = "split-horizons" Or reason = "summary" Or reason = "next-hop-self" Or reason = "authentication mode" Then
                                    SendEigrpPacket(router, neighborIndex, asIndex, "GOODBYE", router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address)
                                End If
                                ' False keeps NeighborDown from broadcasting once per neighbor;
                                ' this method broadcasts once at the end instead.
                                NeighborDown(router, asIndex, neighborIndex, False)
                            Else
                                router.rtr.eigrp_neighbors(asIndex)(neighborIndex - skipCount) = router.rtr.eigrp_neighbors(asIndex)(neighborIndex)
                            End If
                        Next
                        ' The trailing entries are copies left by the shifting above, so exactly
                        ' skipCount removals from the end leave only the kept neighbors.
                        If skipCount > 0 Then
                            For removeCount = 1 To skipCount
                                router.rtr.eigrp_neighbors(asIndex).RemoveAt(router.rtr.eigrp_neighbors(asIndex).Count - 1)
                            Next
                        End If

                        If router.rtr.eigrp_neighbors(asIndex).Count = 0 Then
                            RemoveActiveRoutesAS(router, asIndex)
                        End If

                        ' The connected route is found by the interface's current network and
                        ' mask. After an address change these already hold the new values, which
                        ' is why AddressChangedAS repeats this step for the old network.
                        Dim routeIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, router.interface(interfaceIndex).ip_address_network_portion, router.interface(interfaceIndex).subnet_mask)
                        If routeIndex <> -1 Then
                            ' OnEigrpRouteLost is told about the route while it still sits at
                            ' routeIndex, before its Connected link gets LONGMAX values and the
                            ' route is possibly removed.
                            OnEigrpRouteLost(router, asIndex, routeIndex)
                            router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).UpdateLink("0.0.0.0", router.interface(interfaceIndex).interface_name_pretty, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, _
                                                                               0, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, "Connected", 0)
                            ' A route left with no links is deleted from the topology table.
                            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).AllLinksCount = 0 Then
                                router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(routeIndex)
                            End If
                        End If
                        If sendUpdate Then
                            ' QUERY is always sent before UPDATE.
                            BroadcastEigrpPacketAS(router, asIndex, "QUERY", True, "")
                            BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
                        End If
                    End If
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpInterfaceDownAS()", ex.ToString)
            End Try

        End Sub


        ''' <summary>
        ''' Runs InterfaceDownAS for every AS with sendUpdate and reason unchanged, so each AS sends
        ''' its own QUERY and UPDATE.
        ''' </summary>
        Public Sub InterfaceDown(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, _
                      Optional ByVal sendUpdate As Boolean = True, Optional ByRef reason As String = "interface")
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    For asIndex = 0 To router.rtr.eigrp_AS.Count - 1
                        InterfaceDownAS(router, interfaceIndex, asIndex, sendUpdate, reason)
                    Next
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpInterfaceDown()", ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Marks every topology link learned from one neighbor's address as unreachable in one AS
        ''' and reacts to the resulting route code changes. It does not remove the neighbor from
        ''' eigrp_neighbors; InterfaceDownAS does that itself. An out-of-range asIndex or
        ''' neighborIndex makes it a no-op.
        ''' </summary>
        Public Sub NeighborDown(ByRef router As [global].router_type, ByVal asIndex As Integer, _
                       ByVal neighborIndex As Integer, Optional ByVal sendUpdate As Boolean = True)
            Dim whether_to_log_neighbor_down As Boolean = False
            Try
                If router.rtr.eigrp_AS Is Nothing Then Exit Sub
                If asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count Then
                    If neighborIndex >= 0 And neighborIndex < router.rtr.eigrp_neighbors(asIndex).Count Then
                        'remove all routes learned through this neighbor
                        Dim s As Integer = cmds_show.Rand(994, 0)
                        ' The debug line is written only when neighbor debugging is on for this
                        ' router.
                        If router.DebugEigrp.mNeighbor Or whether_to_log_neighbor_down Then
                            LogMessage(router, "EIGRP: Neighbor " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address & " went down on " & router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface)
                        End If
                        If Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then
                            ' Address and interface are read once, before any route changes. The
                            ' address is the key for finding links and is also passed as the
                            ' learned-from value to UpdateLink.
                            Dim address As String = router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address
                            Dim ViaInterface As String = router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface
                            ' Routes are walked from last to first because one can be removed
                            ' mid-loop; going downward keeps the indexes still to be visited
                            ' valid.
                            For routeIndex = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1 To 0 Step -1
                                Dim linkIndex As Integer = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).GetIndexOfLinkLearnedByAddress(address)
                                If linkIndex <> -1 Then
                                    Dim prevCode As String = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).Code
                                    ' The link is rewritten with the route's NextHop and LONGMAX
                                    ' delay and metric values, which records the path as
                                    ' unreachable. The route's Code can change as a result, so it
                                    ' is compared with prevCode next.
                                    router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).UpdateLink(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).NextHop, ViaInterface, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, _
                                                                                        0, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, address, 0)
                                    ' P to A means the route lost its path, so it is flagged as
                                    ' queried by this router and OnEigrpRouteLost is raised. A to
                                    ' P with a FeasibleDistance of LONGMAX on a route this router
                                    ' queried means no path came back, so the route is deleted.
                                    If prevCode = "P" And router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).Code = "A" Then
                                        router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QueryOriginatedByMe = True
                                        OnEigrpRouteLost(router, asIndex, routeIndex)
                                    ElseIf prevCode = "A" And router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).Code = "P" And router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).FeasibleDistance = nsEngine.Common.LONGMAX AndAlso router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QueryOriginatedByMe Then
                                        router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(routeIndex)
                                    End If
                                End If
                            Next
                        End If

                        ' Broadcasts only when the caller asks; InterfaceDownAS passes False and
                        ' broadcasts on its own.
                        If sendUpdate Then
                            BroadcastEigrpPacketAS(router, asIndex, "QUERY", True, "")
                            BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
                        End If
                    End If
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpNeighborDown()", ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Recomputes the metric of every topology link that leaves through this interface after
        ''' its delay or bandwidth changed, and broadcasts a single UPDATE if any link was
        ''' rewritten. Nothing happens unless the interface is running EIGRP in this AS.
        ''' </summary>
        Public Sub MetricVariableChangedAS(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer)
            Try
                Dim whether_to_send_update As Boolean = False
                If Not router.rtr.eigrp_AS Is Nothing AndAlso (asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count) Then
                    If router.interface(interfaceIndex).eigrp_running(asIndex) Then
                        If Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then
                            Dim byInterface As LongCollection
                            Dim Delay As Integer
                            Dim bw As Integer
                            ' The K values are read once for the AS and used for every link.
                            Dim values = router.rtr.eigrp_metric_parameters(asIndex)
                            Dim k1 As Integer = values.mK1
                            Dim k2 As Integer = values.mK2
                            Dim k3 As Integer = values.mK3
                            Dim k4 As Integer = values.mK4
                            Dim k5 As Integer = values.mK5
                            For routeIndex = 0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1
                                ' byInterface holds indexes into the route's AllLinks for links
                                ' whose via interface matches this interface's pretty name; it is
                                ' read from 1 to Count.
                                byInterface = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).GetListOfIndexesByViaInterface(router.interface(interfaceIndex).interface_name_pretty)
                                If byInterface.Count > 0 Then
                                    Dim intAllLinks As List(Of EigrpRouteLink) = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).AllLinks
                                    For linkNumber = 1 To byInterface.Count
                                        ' Delay and bw restart from the interface's own values for
                                        ' each link, because the previous link's sums were added
                                        ' into them.
                                        Delay = GetEigrpDelayForInterface2(router, interfaceIndex)
                                        bw = GetEigrpBandwidthCostForInterface(router, interfaceIndex)
                                        With intAllLinks(byInterface.Item(linkNumber))
                                            ' Links with a reported delay of LONGMAX are
                                            ' unreachable and left alone, so they neither change
                                            ' nor cause an UPDATE.
                                            If .ReportedDelay <> nsEngine.Common.LONGMAX Then
                                                ' Total delay is interface delay plus reported
                                                ' delay, and the larger bandwidth figure is kept.
                                                ' Example: interface delay 100 with reported delay
                                                ' 2560 gives 2660; bandwidth values 2560 and 256
                                                ' give 2560.
                                                Delay += .ReportedDelay
                                                bw = System.Math.Max(.ReportedBandwidth, bw)
                                                ' Load is fixed at 1 and reliability at
                                                ' MaxReliability for this metric.
                                                Dim metric As Integer = CalculateEigrpMetric(k1, k2, k3, k4, k5, bw, 1, Delay, MaxReliability)
                                                ' Reported values, hop count and advertised distance
                                                ' stay as they were; only the computed delay,
                                                ' bandwidth and metric change.
                                                router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).UpdateLink(.NextHopAddress, .ViaInterface, .HopCount, Delay, bw, .ReportedDelay, .ReportedBandwidth, _
                                                                .AdvertisedDistance, metric, .LearnedFromAddress, 0)
                                                whether_to_send_update = True
                                            End If
                                        End With
                                    Next
                                End If
                            Next
                        End If
                    End If
                    If whether_to_send_update Then
                        BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
                    End If
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpMetricVariableChangedAS()", ex.ToString)
            End Try

        End Sub
        ''' <summary>
        ''' Calls MetricVariableChangedAS for each AS whose Type equals routeType; by default only
        ''' EIGRP-type ASes are touched.
        ''' </summary>
        Public Sub MetricVariableChanged(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, _
                       Optional ByVal routeType As Common.ChecksumMode = Common.ChecksumMode.EIGRP)
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    For asIndex = 0 To router.rtr.eigrp_AS.Count - 1
                        If router.rtr.eigrp_AS(asIndex).Type = routeType Then
                            MetricVariableChangedAS(router, interfaceIndex, asIndex)
                        End If
                    Next
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpMetricVariableChanged()", ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Handles a new address or mask on an interface for one AS and does nothing if neither
        ''' changed. It may set router IDs. If an old address existed and the interface was running
        ''' in this AS, it takes the interface down and clears the route for the old network. If the
        ''' new address is still covered by the AS, it brings the interface back up.
        ''' </summary>
        Public Sub AddressChangedAS(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, _
                       ByVal asIndex As Integer, ByVal oldAddress As String, ByVal oldMask As String, ByVal oldNetwork As String)

            Try
                With router.interface(interfaceIndex)
                    ' Address and mask are compared as strings; oldNetwork alone does not trigger
                    ' anything.
                    If .ip_Address <> oldAddress Or .subnet_mask <> oldMask Then
                        If Not router.rtr.eigrp_AS Is Nothing Then
                            If asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count Then
                                If Not String.IsNullOrEmpty(.ip_Address) Then
                                    If LCase(.protocol_state) = "up" Then
                                        ' Every AS without a router ID takes this address, not
                                        ' only asIndex, and only while the interface protocol
                                        ' state is "up" (case ignored) and the address is IPv4.
                                        For idIndex = 0 To router.rtr.eigrp_AS.Count() - 1
                                            If router.rtr.eigrp_running_router_id(idIndex) Is Nothing AndAlso Not .ip_Address.Contains(":") Then
                                                router.rtr.eigrp_running_router_id(idIndex) = New IPv4Address(.ip_Address)
                                            End If
                                        Next
                                    End If
                                End If
                                ' isInAS is checked against the new address, so it decides whether
                                ' the interface stays in this AS.
                                Dim isInAS As Boolean = IsInterfaceInAS(router, interfaceIndex, asIndex)
                                If Not Various_Functions.IsStringEmpty(oldAddress) Then
                                    If .eigrp_running(asIndex) Then
                                        ' Staying in the AS: down with reason "address" and no
                                        ' broadcasts, because a QUERY follows below and
                                        ' InterfaceUp sends the UPDATE. Leaving: down with reason
                                        ' "interface", and InterfaceDownAS broadcasts QUERY and
                                        ' UPDATE itself.
                                        If isInAS Then
                                            InterfaceDownAS(router, interfaceIndex, asIndex, False, "address")
                                        Else
                                            InterfaceDownAS(router, interfaceIndex, asIndex, True, "interface")
                                        End If
                                        ' InterfaceDownAS searched under the new network, so the
                                        ' route built from the old network and mask is cleared
                                        ' here the same way: its Connected link gets LONGMAX
                                        ' values and the route is dropped if no links remain.
                                        Dim routeIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, oldNetwork, oldMask)
                                        If routeIndex <> -1 Then
                                            router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).UpdateLink("0.0.0.0", router.interface(interfaceIndex).interface_name_pretty, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, _
                                                                                               0, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, "Connected", 0)
                                            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).AllLinksCount = 0 Then
                                                router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(routeIndex)
                                            End If
                                        End If
                                        ' Only an interface that stays in the AS sends this QUERY;
                                        ' a leaving one already sent it from InterfaceDownAS.
                                        If isInAS Then
                                            BroadcastEigrpPacketAS(router, asIndex, "QUERY", True, "")
                                        End If
                                    End If
                                End If
                                If isInAS Then
                                    ' InterfaceUp runs the up path for every AS, not only asIndex,
                                    ' with sendUpdate left True, and may assign router IDs again.
                                    InterfaceUp(router, interfaceIndex)
                                End If
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpAddressChangedAS()", ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Calls AddressChangedAS for each AS of routeType. Each matching AS the interface still
        ''' belongs to ends in its own full InterfaceUp pass over all ASes.
        ''' </summary>
        Public Sub AddressChanged(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, _
                       ByVal oldAddress As String, ByVal oldMask As String, ByVal oldNetwork As String, _
                       Optional ByVal routeType As Common.ChecksumMode = Common.ChecksumMode.EIGRP)
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    For asIndex = 0 To router.rtr.eigrp_AS.Count - 1
                        If router.rtr.eigrp_AS(asIndex).Type = routeType Then
                            AddressChangedAS(router, interfaceIndex, asIndex, oldAddress, oldMask, oldNetwork)
                        End If
                    Next
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpAddressChanged()", ex.ToString)
            End Try
        End Sub


        ''' <summary>
        ''' Resets one AS on the interface after a split-horizon change. A running interface goes
        ''' down with reason "split-horizons", which sends GOODBYE and broadcasts QUERY and UPDATE,
        ''' and then comes straight back up.
        ''' </summary>
        Public Sub SplitHorizonsChangedAS(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, ByRef asIndex As Integer)
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    If asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count Then
                        If router.interface(interfaceIndex).eigrp_running(asIndex) Then
                            InterfaceDownAS(router, interfaceIndex, asIndex, True, "split-horizons")
                            InterfaceUpAS(router, interfaceIndex, asIndex)
                        End If
                    End If
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpSplitHorizonsChangedAS()", ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Same down-then-up reset for next-hop-self; reason "next-hop-self" also sends GOODBYE to
        ''' each neighbor on the interface.
        ''' </summary>
        Public Sub NextHopSelfChangedAS(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, ByRef asIndex As Integer)
            Try
                If Not router.rtr.eigrp_AS Is Nothing Then
                    If asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count Then
                        If router.interface(interfaceIndex).eigrp_running(asIndex) Then
                            InterfaceDownAS(router, interfaceIndex, asIndex, True, "next-hop-self")
                            InterfaceUpAS(router, interfaceIndex, asIndex)
                        End If
                    End If
                End If
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpNextHopSelfChangedAS()", ex.ToString)
            End Try
        End Sub

        Public Sub StubChangedAS(ByRef router As [global].router_type, ByVal asIndex As Integer, ByRef stubParameters As [global].EigrpStubParameters)
            Try

                ' Returns at once for an invalid asIndex; otherwise no state is changed here.
                If Not IsAsIndexValid(router, asIndex) Then Exit Sub
                'assumed that event handler has already taken care of updating stub values
            Catch ex As Exception
                Common.NetSimLogError("Eigrp::EigrpStubChangedAS(...)", ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Adds or removes authentication on one interface for one AS between a down and an up.
        ''' Neighbors on the interface are dropped, with GOODBYE as the "authentication mode" reason
        ''' requires, before the setting changes; the connected route and UPDATE come back
        ''' afterwards. The AS number goes in as a string along with the AS type, and HashAlgorithm
        ''' is used only when adding.
        ''' </summary>
        Public Sub ConfigureAuthenticationMode(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer, ByVal authParams As AuthenticationParams)

            Try
                If IsAsIndexValid(router, asIndex) Then
                    Dim asConfig As IRouterConfigurator = router.rtr.eigrp_AS(asIndex)
                    ' Negated removes the authentication setting; otherwise it is added.
                    If authParams.Negated Then
                        InterfaceDownAS(router, interfaceIndex, asIndex, True, "authentication mode")
                        EigrpAuthentication.Remove_Eigrp_Authentication(router.interface(interfaceIndex), CStr(asConfig.ASNumber), asConfig.Type)
                        InterfaceUpAS(router, interfaceIndex, asIndex)
                    Else
                        InterfaceDownAS(router, interfaceIndex, asIndex, True, "authentication mode")
                        EigrpAuthentication.Add_Eigrp_Authentication(router.interface(interfaceIndex), CStr(asConfig.ASNumber), asConfig.Type, authParams.HashAlgorithm)
                        InterfaceUpAS(router, interfaceIndex, asIndex)
                    End If
                End If
            Catch ex As Exception
                ' Errors here go to [global].LogError rather than NetSimLogError.
                [global].LogError(ex.ToString(), "Eigrp::EigrpConfigureAuthenticationMode")
            End Try

        End Sub

        ''' <summary>
        ''' Same down, change, up sequence for the key chain, but reason "keychain" logs neighbor
        ''' changes without sending GOODBYE. KeyChainName is used only when adding.
        ''' </summary>
        Public Sub ConfigureKeyChain(ByRef router As [global].router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer, ByVal keyChain As KeyChainCondition)

            Try
                If IsAsIndexValid(router, asIndex) Then
                    Dim asConfig As IRouterConfigurator = router.rtr.eigrp_AS(asIndex)
                    ' Negated removes the key chain from the interface; otherwise the named key
                    ' chain is added.
                    If keyChain.Negated Then
                        InterfaceDownAS(router, interfaceIndex, asIndex, True, "keychain")
                        EigrpAuthentication.Remove_Eigrp_Authentication_Keychain(router.interface(interfaceIndex), CStr(asConfig.ASNumber), asConfig.Type)
                        InterfaceUpAS(router, interfaceIndex, asIndex)
                    Else
                        InterfaceDownAS(router, interfaceIndex, asIndex, True, "keychain")
                        EigrpAuthentication.Add_Eigrp_Authentication_Keychain(router.interface(interfaceIndex), CStr(asConfig.ASNumber), asConfig.Type, keyChain.KeyChainName)
                        InterfaceUpAS(router, interfaceIndex, asIndex)
                    End If
                End If
            Catch ex As Exception
                [global].LogError(ex.ToString(), "Eigrp::EigrpConfigureKeyChain")
            End Try

        End Sub

    End Module

End Namespace
