' Runs the per-tick EIGRP work for a simulated router and keeps its per-AS EIGRP topology tables
' up to date. RunEigrpProcesses ages the router's EIGRP entries in ip_routes_possible. It then
' calls ManageEigrpRoutes once per address family, which picks the best topology entry for each
' prefix across every matching AS, installs its successors and any feasible successors within
' variance through update_routes, and removes entries that were not refreshed. Routes received
' from neighbors go through ProcessReceivedRoutes, which drops unchanged ones; the rest reach
' AddRouteToEigrpTopologyTable, which computes composite metrics and adds or updates links. All
' routines index eigrp_AS, eigrp_Topology, eigrp_variance and eigrp_metric_parameters with the
' same zero-based asIndex, while interfaces, ip_routes_possible and LongCollection are used
' one-based.
Imports nsEngine
Imports nsEngine.Common
Imports nsEngine.[global]
Imports nsEngine.ip_routines
Imports nsEngine.Various_Functions

Namespace EigrpRouting
Partial Module EigrpFunctions


#Region "EIGRP IMPLEMENT"


    ''' <summary>
    ''' Handles the entries returned by GetListOfNeighborsForReplies. For an entry that matches a
    ''' known neighbor in the AS, a REPLY is sent to that neighbor. For any other entry, each
    ''' passive route whose query came from that entry is marked as replied, and the route is
    ''' removed if its feasible distance is infinite.
    ''' </summary>
    Private Sub ManageOutstandingEigrpQueries(ByRef rtr As router_type, ByVal asIndex As Integer)

        Try

            ' Each string is used both as the neighbor lookup key and as the value compared with a
            ' route's QueryOrigin, so both must use the same address form.
            Dim AffectedRoutes As IList(Of String) = GetListOfNeighborsForReplies(rtr, asIndex)

            If AffectedRoutes.Count > 0 Then

                Dim i As Integer
                Dim j As Integer

                Dim idx As Integer

                For i = 0 To AffectedRoutes.Count - 1

                    idx = GetIndexOfEigrpNeighbor(rtr, AffectedRoutes(i), asIndex)

                    If idx <> -1 Then

                        SendEigrpPacket(rtr, idx, asIndex, "REPLY", AffectedRoutes(i))

                    Else

                        ' Walks backwards so that RemoveAt only shifts entries that have already
                        ' been visited.
                        For j = rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1 To 0 Step -1

                            If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(j).Code = "P" Then

                                If Not rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(j).ReplySent Then

                                    ' Queries this router started itself are not answered here;
                                    ' only routes whose query came from the current entry are
                                    ' affected.
                                    If Not rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(j).QueryOriginatedByMe Then

                                        If AffectedRoutes(i) = rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(j).QueryOrigin Then

                                            rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(j).ReplySent = True

                                            ' A route left with an infinite distance after its
                                            ' reply is dropped from the topology. A route with a
                                            ' finite distance stays, with ReplySent set so it is
                                            ' not handled twice.
                                            If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(j).FeasibleDistance = nsEngine.Common.LONGMAX Then
                                                rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(j)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            NetSimLogError("Eigrp::ManageOutstandingEigrpQueries()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Merges the topology tables of every AS in the requested address family into one list, with
    ''' one winner per network and subnet pair. A lower administrative distance wins first, then a
    ''' lower feasible distance, and exact ties are all kept. Each returned route has a matching AS
    ''' index appended to asIndexes at the same position.
    ''' </summary>
    Private Function GetAllEigrpRoutes(ByRef rtr As router_type, ByRef asIndexes As LongCollection, ByVal ipv6 As Common.ChecksumMode) As List(Of EigrpRoute)

        Try

            ' When the router has no AS, routes stays Nothing and is returned as Nothing, not as
            ' an empty list. ManageEigrpRoutes calls this only after checking that an AS exists.
            Dim routes As List(Of EigrpRoute) = Nothing

            If rtr.rtr.eigrp_AS IsNot Nothing AndAlso rtr.rtr.eigrp_AS.Count > 0 Then

                Dim i As Integer
                Dim j As Integer


                ' The initial capacity assumes about 100 prefixes per AS. The Hashtable grows
                ' beyond that if needed.
                Dim hashtbl As New System.Collections.Hashtable((100 * rtr.rtr.eigrp_AS.Count))
                Dim curRoute As EigrpRoute
                Dim tmpcount As Integer
                Dim val As Integer
                Dim idx As String
                Dim keys() As String

                For i = 0 To rtr.rtr.eigrp_AS.Count - 1
                    ' ChecksumMode serves as the address-family tag, so IPv4 and IPv6 processes
                    ' never compete with each other.
                    If rtr.rtr.eigrp_AS(i).AddressFamily = ipv6 Then
                        tmpcount = 0
                        If rtr.rtr.eigrp_Topology(i).mEigrpRoutes IsNot Nothing Then
                            tmpcount = rtr.rtr.eigrp_Topology(i).mEigrpRoutes.Count
                        End If

                        For j = 0 To tmpcount - 1
                            curRoute = rtr.rtr.eigrp_Topology(i).mEigrpRoutes(j)
                            val = GetAdministrativeDistance(rtr, i, curRoute)

                            ' The key holds no AS number, so the same prefix learned in two ASes
                            ' competes for a single slot.
                            idx = curRoute.network & "_" & curRoute.subnet

                            ' The value packs AD, FD, AS index and route index. For example, AD
                            ' 90, FD 2816, AS index 1 and route 3 give "90_2816_1_3".
                            Dim tmpIdx As String = val.ToString() & "_" & curRoute.FeasibleDistance.ToString() & "_" & i.ToString() & "_" & j.ToString()


                            If hashtbl.Contains(idx) = True Then

                                ' When ties were appended, the stored text looks like
                                ' "90_2816_1_3,90_2816_0_5". keys(0) and keys(1) still read the
                                ' first candidate's AD and FD, which every tied candidate shares.
                                keys = Split(hashtbl(idx).ToString(), "_")

                                ' Example: the stored value has AD 170 and the new route has AD
                                ' 90, so the new route replaces it. With equal ADs, FD 2000
                                ' replaces a stored FD of 2816.
                                If val < CDbl(keys(0)) Then
                                    hashtbl(idx) = tmpIdx
                                ElseIf val = CDbl(keys(0)) Then

                                    If curRoute.FeasibleDistance < CDbl(keys(1)) Then
                                        hashtbl(idx) = tmpIdx
                                    ElseIf curRoute.FeasibleDistance = CDbl(keys(1)) Then
                                        ' An equal AD and equal FD keeps both candidates,
                                        ' separated by a comma, so both get installed.
                                        hashtbl.Item(idx) = hashtbl.Item(idx).ToString() & "," & tmpIdx
                                    End If
                                End If
                            Else
                                hashtbl.Add(idx, tmpIdx)
                            End If

                        Next
                    End If
                Next

                routes = New List(Of EigrpRoute)

                If hashtbl.Count > 0 Then

                    Dim allkeys As System.Collections.ICollection = hashtbl.Values
                    Dim j2 As Integer
                    Dim k As Integer

                    ' asIndexes is passed ByRef, so a collection created here is the one the
                    ' caller reads back.
                    If asIndexes Is Nothing Then
                        asIndexes = New LongCollection()
                    End If

                    For j2 = 0 To hashtbl.Count - 1

                        ' Each comma-separated candidate becomes its own entry in routes.
                        keys = Split(allkeys(j2).ToString(), ",")

                        For k = 0 To UBound(keys)

                            Dim parts() As String = Split(keys(k), "_")
                            ' parts(2) is the AS index and parts(3) is the position in that AS's
                            ' topology list.
                            i = CInt(parts(2))
                            j = CInt(parts(3))

                            routes.Add(rtr.rtr.eigrp_Topology(i).mEigrpRoutes(j))
                            ' asIndexes grows in step with routes so callers can look up each
                            ' route's AS by the same position.
                            asIndexes.Add(i)

                        Next
                    Next
                End If
            End If

            Return routes

        Catch ex As Exception
            NetSimLogError("Eigrp::GetAllEigrpRoutes()", ex.ToString())
        End Try

        ' This is reached only after an exception. The caller then gets an empty list, not
        ' Nothing.
        Return New List(Of EigrpRoute)()

    End Function

    ''' <summary>
    ''' Installs the EIGRP routes of one address family into the router's routing table, then sweeps
    ''' out EIGRP entries that were not refreshed. RunEigrpProcesses calls it twice per tick, once
    ''' for IPv4 and once for IPv6. If the router has no AS, every D and D EX entry is removed.
    ''' </summary>
    Public Sub ManageEigrpRoutes(ByRef rtr As router_type, ByVal IPv6 As Common.ChecksumMode)

        Try

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            Dim protocol As String = String.Empty
            Dim adThreshold As Short

            Dim Eigrp_Router_Has_Eigrp_AS As Boolean = False

            ' This flag also drives the sweep at the end, where a router with no AS loses all of
            ' its EIGRP entries regardless of age.
            If rtr.rtr.eigrp_AS IsNot Nothing AndAlso rtr.rtr.eigrp_AS.Count > 0 Then
                Eigrp_Router_Has_Eigrp_AS = True
            End If

            If Eigrp_Router_Has_Eigrp_AS Then

                Dim pid_list As New LongCollection
                Dim routes As List(Of EigrpRoute)
                Dim curRoute As EigrpRoute

                ' routes and pid_list are filled in step with each other; pid_list is one-based.
                routes = GetAllEigrpRoutes(rtr, pid_list, IPv6)

                For i = 0 To routes.Count - 1

                    curRoute = routes(i)

                    ' Only passive routes are installed. A route with a zero
                    ' FeasibleReportedDistance is skipped unless it is a summary.
                    If (Not (curRoute.FeasibleReportedDistance = 0) Or curRoute.IsSummary) AndAlso curRoute.Code = "P" Then

                        If curRoute.SuccessorsCount > 0 Then

                            For j = 0 To curRoute.SuccessorsCount - 1

                                ' The subnet is turned into a prefix length. A non-numeric result
                                ' stops the whole sub.
                                Dim strSlash As String = CStr(Return_Subnet_Slash(curRoute.subnet))

                                If IsNumeric(strSlash) Then

                                    Dim slashNmbr As Short = CShort(strSlash)

                                    ' The external flag is checked per successor, so two
                                    ' successors of the same prefix can install with different
                                    ' protocol codes.
                                    If curRoute.Successors(j).IsExternal Then
                                        protocol = "D EX"
                                    Else
                                        protocol = "D"
                                    End If

                                    ' pid_list was filled in the same order as routes, so entry i + 1
                                    ' is the AS index that the route at position i came from.
                                    adThreshold = CShort(GetAdministrativeDistance(rtr, pid_list.Item(i + 1), routes(i)))

                                    Dim NextHop As String = curRoute.Successors(j).NextHopAddress

                                    Dim networkAsNumber As Double = IPv4ToDecimal(curRoute.network)

                                    Dim InterfNm As String = curRoute.Successors(j).ViaInterface
                                    Dim InterfIdx As Integer
                                    Dim InterfIP4 As String

                                    ' Null0 has no interface entry, so neither the interface index
                                    ' nor the interface address can be looked up.
                                    If Not InterfNm = "Null0" Then

                                        InterfIdx = GetInterfaceIndexFromInterfaceName(rtr, InterfNm)

                                        InterfIP4 = rtr.[interface](InterfIdx).ip_Address

                                    Else

                                        ' ONLY GOES HERE WHEN A MANUAL SUMMARY ADVERTISEMENT HAS A SUCHR0. MANUAL SUMMARY ADVERTISEMENT MANUALY HAS A NULL0/200 ROUTE INSTALLED IN THE ROUTING TABLE.
                                        InterfIdx = -1
                                        InterfIP4 = "0.0.0.0"
                                        NextHop = "Summary"

                                        If curRoute.IsManualSummary Then
                                            ' A manual summary is installed with administrative
                                            ' distance 5, taking precedence over the value from
                                            ' GetAdministrativeDistance.
                                            adThreshold = 5
                                        End If

                                    End If

                                    ' Each successor is installed with the route's own
                                    ' FeasibleDistance as the metric, so equal-cost successors
                                    ' load-share.
                                    frmrouter(rtr.my_router_number).update_routes(curRoute.network, InterfNm,
                                                                                  NextHop, networkAsNumber,
                                                                                  slashNmbr, adThreshold, protocol, curRoute.FeasibleDistance,
                                                                                  InterfIP4, CShort(InterfIdx), "", Nothing, curRoute.OriginatingAS, String.Empty,
                                                                                  curRoute.Tag)

                                Else
                                    NetSimLogError("Eigrp::ManageEigrpRoutes()", "Invalid slash,")
                                    ' Exit Sub returns straight away, so the stale-entry sweep
                                    ' below does not run in this call.
                                    Exit Sub
                                End If
                            Next

                            ' A variance of 1 installs only the successors. Any other value also
                            ' admits feasible successors whose distance is within variance times
                            ' the best distance.
                            If Not rtr.rtr.eigrp_variance(pid_list.Item(i + 1)) = 1 Then

                                ' Example: variance 2 and FeasibleDistance 1000 give a threshold
                                ' of 2000. A feasible successor with distance 1800 is installed;
                                ' one with 2500 is not.
                                Dim variancethreshold As Integer = rtr.rtr.eigrp_variance(pid_list.Item(i + 1)) * curRoute.FeasibleDistance

                                ' After the successor loop, j equals SuccessorsCount, so the scan
                                ' begins at that position in FeasibleSuccessors and skips the
                                ' earlier entries.
                                For k = j To curRoute.FeasibleSuccessorsCount - 1
                                    If curRoute.FeasibleSuccessors(k).FeasibleDistance <= variancethreshold Then

                                        Dim strSlash As String = CStr(Return_Subnet_Slash(curRoute.subnet))

                                        If IsNumeric(strSlash) Then

                                            Dim slashNmbr As Short = CShort(strSlash)

                                            Dim NextHop As String = curRoute.FeasibleSuccessors(k).NextHopAddress

                                            Dim networkAsNumber As Double = IPv4ToDecimal(curRoute.network)

                                            Dim InterfNm As String = curRoute.FeasibleSuccessors(k).ViaInterface
                                            Dim InterfIdx As Integer
                                            Dim InterfIP4 As String

                                            If Not InterfNm = "Null0" Then

                                                InterfIdx = GetInterfaceIndexFromInterfaceName(rtr, InterfNm)

                                                InterfIP4 = rtr.[interface](InterfIdx).ip_Address
                                            Else

                                                ' ONLY GOES HERE WHEN A MANUAL SUMMARY ADVERTISEMENT HAS A SUCHR0. MANUAL SUMMARY ADVERTISEMENT MANUALY HAS A NULL0/200 ROUTE INSTALLED IN THE ROUTING TABLE.
                                                InterfIdx = -1
                                                InterfIP4 = "0.0.0.0"
                                                NextHop = "Summary"

                                                If curRoute.IsManualSummary Then
                                                    adThreshold = 5
                                                End If

                                            End If

                                            ' protocol and adThreshold keep the values set for the
                                            ' last successor above. Only the metric and the tag
                                            ' come from the feasible successor.
                                            frmrouter(rtr.my_router_number).update_routes(curRoute.network, InterfNm,
                                                                                          NextHop, networkAsNumber,
                                                                                          slashNmbr, adThreshold, protocol, curRoute.FeasibleSuccessors(k).FeasibleDistance,
                                                                                          InterfIP4, CShort(InterfIdx), "", Nothing, curRoute.OriginatingAS, String.Empty,
                                                                                          curRoute.FeasibleSuccessors(k).Tag)


                                        Else
                                            NetSimLogError("Eigrp::ManageEigrpRoutes()", "Invalid slash,")

                                            Exit Sub
                                        End If
                                    End If
                                Next
                            End If

                        Else
                            ' A passive route with no successors is only logged and is not
                            ' installed.
                            NetSimLogError("Eigrp::ManageEigrpRoutes()", "Invalid number of successors.")
                        End If

                    End If

                    curRoute = Nothing

                Next

            End If

            Dim toRemove As Integer
            Dim x As Boolean

            toRemove = 0

            ' Compacts the one-based array in place. Example: with five entries where entries 2
            ' and 4 are stale, entry 3 moves to slot 2, entry 5 moves to slot 3, and the count
            ' drops to 3.
            For i = 1 To rtr.ip_routes_possible_number_of

                x = False
                ' Age above 1 means the entry was not offered again through update_routes since
                ' the last aging pass in RunEigrpProcesses.
                If (rtr.ip_routes_possible(i).Protocol = "D" Or rtr.ip_routes_possible(i).Protocol = "D EX") AndAlso (rtr.ip_routes_possible(i).age_timer > 1 Or Not Eigrp_Router_Has_Eigrp_AS) Then
                    x = True
                End If

                If x Then
                    toRemove += 1
                Else
                    ' Each kept entry shifts down by the number removed before it, so relative
                    ' order is preserved.
                    rtr.ip_routes_possible(i - toRemove) = rtr.ip_routes_possible(i)
                End If

            Next

            rtr.ip_routes_possible_number_of -= toRemove

            If toRemove > 0 Then

                ' The array is trimmed to the new count, and the routing table is rebuilt only
                ' when something was actually removed.
                ReDim Preserve rtr.ip_routes_possible(rtr.ip_routes_possible_number_of)
                RouteTable.RebuildRouteTable(rtr)

            End If

        Catch ex As Exception
            NetSimLogError("Eigrp::ManageEigrpRoutes()", ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Runs every route map attached to a redistribution command whose protocol is "D". The second
    ''' argument is always passed as 0.
    ''' </summary>
    Friend Sub ApplyRedistributionRouteMaps(ByRef rtr As router_type)

        For Each rmt As Redistribute_Command_TYPE In rtr.rtr.REDISTRIBUTION
            If rmt.Protocol = "D" AndAlso Not String.IsNullOrEmpty(rmt.Route_Map) Then
                ApplyRouteMapRedistribution(rtr, 0, rmt.Route_Map)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Active routes whose query was sent too long ago get their query flag cleared and the query is sent again.
    ''' </summary>
    ''' <param name="rtr"></param>
    ''' <remarks></remarks>
    Friend Sub RetransmitStuckQueries(ByRef rtr As router_type)

        For i As Integer = 0 To rtr.rtr.eigrp_AS.Count - 1

            Dim found As Boolean = False

            If rtr.rtr.eigrp_Topology(i).mEigrpRoutes Is Nothing Then Continue For

            For j As Integer = 0 To rtr.rtr.eigrp_Topology(i).mEigrpRoutes.Count - 1

                Dim r As EigrpRoute = rtr.rtr.eigrp_Topology(i).mEigrpRoutes(j)

                If r.Code = "A" Then

                    If r.QuerySent Then
                        ' Example: a query sent at time 10 is retransmitted when Krang_Time
                        ' reaches 14 or later.
                        If r.QuerySentTime + 4 <= Krang_Time Then
                            r.QuerySent = False
                            found = True
                        End If
                    End If
                End If
            Next

            ' Only one QUERY broadcast goes out per AS, however many routes in it timed out.
            If found Then
                BroadcastEigrpPacketAS(rtr, i, "QUERY", True, "")
            End If

        Next

    End Sub

    ''' <summary>
    ''' Drives one simulation tick for a router's EIGRP work. The steps run in a fixed order: aging,
    ''' route installation for IPv4 then IPv6, hellos, neighbor upkeep, route maps, then query
    ''' retransmission.
    ''' </summary>
    Public Sub RunEigrpProcesses(ByRef rtr As router_type)

        Try

            ' EIGRP's routes in the routing table age by one tick. The ones still in the topology
            ' are offered again below (age 0); ManageEigrpRoutes drops those older than one tick.
            For i As Integer = 1 To rtr.ip_routes_possible_number_of
                If rtr.ip_routes_possible(i).Protocol = "D" Or rtr.ip_routes_possible(i).Protocol = "D EX" Then rtr.ip_routes_possible(i).age_timer += 1S
            Next

            ' Both address families must run after the aging loop above; otherwise refreshed
            ' entries would still count as old and be swept.
            ManageEigrpRoutes(rtr, Common.ChecksumMode.IPv4)
            ManageEigrpRoutes(rtr, Common.ChecksumMode.IPv6)
            ' Hellos go out before MaintainEigrpNeighbors runs its checks in the same tick.
            BroadcastEigrpPacket3(rtr, "HELLO", False)
            MaintainEigrpNeighbors(rtr)
            ApplyRedistributionRouteMaps(rtr)

            ' Runs last, so routes that went active during this tick are checked against their
            ' query send time.
            RetransmitStuckQueries(rtr)

        Catch ex As Exception
            NetSimLogError("RunEigrpProcesses(...)", ex.ToString())

        End Try

    End Sub

#End Region


#Region "ADD ROUTES TO EIGRP TOPOLOGY TABLE"

    ''' <summary>
    ''' Adds a route to eigrp topology table for the specific process id
    ''' </summary>
    ''' <param name="rtr"></param>
    ''' <param name="interface_number"></param>
    ''' <param name="asIndex"></param>
    ''' <param name="Type"></param>
    ''' <param name="RouteType"></param>
    ''' <param name="NextHop"></param>
    ''' <param name="Delay"></param>
    ''' <param name="Bandwidth"></param>
    ''' <param name="Mtu"></param>
    ''' <param name="Hopcount"></param>
    ''' <param name="Reliability"></param>
    ''' <param name="Load"></param>
    ''' <param name="Destination"></param>
    ''' <param name="DestinationSubnet"></param>
    ''' <param name="DestinationWildcard"></param>
    ''' <param name="OriginatingAS"></param>
    ''' <param name="OriginatingIPAddress"></param>
    ''' <param name="ExternalMetric"></param>
    ''' <param name="ExternalProtocol"></param>
    ''' <param name="Tag"></param>
    ''' <remarks></remarks>
    Public Sub AddRouteToEigrpTopologyTable(ByRef rtr As router_type, ByVal interface_number As Integer, ByVal asIndex As Integer, ByVal Type As String,
                                            ByVal RouteType As String, ByVal NextHop As String, ByVal Delay As Integer,
                                            ByVal Bandwidth As Integer, ByVal Mtu As Integer, ByVal Hopcount As Integer,
                                            ByVal Reliability As Integer, ByVal Load As Integer, ByVal Destination As String,
                                            ByVal DestinationSubnet As String, ByVal DestinationWildcard As String,
                                            Optional ByVal OriginatingAS As Integer = -1,
                                            Optional ByVal OriginatingIPAddress As String = "", Optional ByVal ExternalMetric As Integer = -1,
                                            Optional ByVal ExternalProtocol As String = "", Optional ByVal Tag As Integer = 0)
        Try

            Dim Redistribute_Mail As Redistribute_Command_TYPE = Nothing
            ' Validation failures below leave with no log, so a rejected route simply does not
            ' appear in the topology.
            Redistribute_Mail.Initialize()

            Dim delay2 As Integer
            Dim reported_bandwidth As Integer
            Dim Bandwidth2 As Integer
            Dim total_fd As Integer
            Dim reported_distance As Integer

            ' Checks the interface number

            If interface_number < 1 Or interface_number > rtr.number_of_Created_Interfaces + rtr.number_of_interfaces Then
                ' Valid interface numbers run from 1 up to the created plus physical interface
                ' count.
                Exit Sub
            End If

            ' Checks the process id.

            If asIndex < 0 Or asIndex > rtr.rtr.eigrp_AS.Count - 1 Then
                Exit Sub
            End If

            ' For IPv4 the subnet must be a mask and the wildcard must be valid. For IPv6 the
            ' subnet carries a prefix length from 1 to 128, and the wildcard is not checked.
            If rtr.rtr.eigrp_AS(asIndex).AddressFamily = Common.ChecksumMode.IPv4 Then
                If Not Is_Ip_Valid(Destination) Then
                    Exit Sub
                End If
                If Not Is_Mask_Valid(DestinationSubnet) Then
                    Exit Sub
                End If
                If Not Is_Wildcard_Valid(DestinationWildcard) Then
                    Exit Sub
                End If
            Else
                If Not Is_Valid_IPV6_Address(Destination) Then
                    Exit Sub
                End If

                If Not IsNumericRange(DestinationSubnet, 1, 128) Then
                    Exit Sub
                End If
            End If

            ' If the subnet is passed with the IP Address, retrieve the IP subnet from the IP Address and the subnet mask

            Destination = Return_IP_Subnet(Destination, DestinationSubnet)
            Dim Redistributed As Boolean = False

            ' Confirms that the route exists in the topology table if it does not exists it creates it.

            Dim index_o As Integer

            ' The lookup uses the normalized network address, so a host address and its network
            ' map to the same topology entry.
            index_o = GetIndexOfEigrpTopologyRoute(rtr, asIndex, Destination, DestinationSubnet)

            If index_o = -1 Then

                Dim new_eigrp_route As New EigrpRoute
                ' A new entry starts passive and is flagged IsNew, which IsNewRoutes then reports
                ' until ClearNewRouteFlags runs.
                new_eigrp_route.Code = "P"
                new_eigrp_route.network = Destination
                new_eigrp_route.subnet = DestinationSubnet
                new_eigrp_route.Wildcard = DestinationWildcard
                new_eigrp_route.IsNew = True
                new_eigrp_route.NextHop = NextHop
                If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then
                    rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes = New List(Of EigrpRoute)()
                End If
                rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Add(new_eigrp_route)

                ' get index.
                index_o = GetIndexOfEigrpTopologyRoute(rtr, asIndex, Destination, DestinationSubnet)

                ' This flag is set only when the entry was created in this call. Such an entry has
                ' no links yet, so the link lookup below is skipped.
                Redistributed = True
            End If

            ' An infinite advertised delay marks the destination unreachable. The delay, the
            ' reported distance and the feasible distance are all set to infinite, and no metric
            ' is computed.
            If Delay = nsEngine.Common.LONGMAX Then

                delay2 = nsEngine.Common.LONGMAX
                reported_bandwidth = Bandwidth
                Bandwidth2 = Math.Max(GetEigrpBandwidthCostForInterface(rtr, interface_number), Bandwidth) ' So at least we pass the value passed as argument if is higher.
                total_fd = nsEngine.Common.LONGMAX
                reported_distance = nsEngine.Common.LONGMAX

            Else


                ' GETS THE CALCULATION OF THE OF THE EIGRP METRIC PARAMETERS

                With rtr.rtr.eigrp_metric_parameters(asIndex)

                    Dim K1 As Integer = .mK1
                    Dim K2 As Integer = .mK2
                    Dim K3 As Integer = .mK3
                    Dim K4 As Integer = .mK4
                    Dim K5 As Integer = .mK5

                    ' For the type "Redistributed", delay2 and Bandwidth2 are not read from any
                    ' interface and start from zero, so only the advertised values count.
                    If Not Type = "Redistributed" Then
                        delay2 = GetEigrpDelayForInterface2(rtr, interface_number)
                        Bandwidth2 = GetEigrpBandwidthCostForInterface(rtr, interface_number)
                    End If

                    ' A hop count of zero gives a reported distance of zero, which
                    ' ManageEigrpRoutes uses to keep the route out of installation unless it is a
                    ' summary.
                    If Hopcount = 0 Then
                        reported_distance = 0
                    Else
                        reported_distance = CalculateEigrpMetric(K1, K2, K3, K4, K5, Bandwidth,
                        Load, Delay, Reliability)
                    End If

                    ' The path delay is the local interface delay plus the advertised delay. For
                    ' example, 10 locally plus 20 advertised gives 30.
                    delay2 = delay2 + Delay
                    reported_bandwidth = Bandwidth
                    ' The larger of the advertised bandwidth value and the local interface value
                    ' goes into the feasible-distance formula.
                    Bandwidth2 = Math.Max(Bandwidth, Bandwidth2) ' So at least we pass the value passed as argument if is higher.
                    total_fd = CalculateEigrpMetric(K1, K2, K3, K4, K5, Bandwidth2,
                    Load, delay2, Reliability)

                End With
            End If


            Dim ExistentRoute As Boolean = False

            If Not Redistributed Then

                Dim link_idx As Integer

                ' A link is identified by the local interface's display name plus Type. For
                ' received routes, Type carries the sending neighbor's address, passed in as
                ' Gateway.
                link_idx = rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).GetIndexOfLinkByViaInterfaceAndAddress(rtr.[interface](interface_number).interface_name_pretty, Type)

                If link_idx <> -1 Then
                    ExistentRoute = True
                End If
            End If

            If ExistentRoute Then

                ' While the route is active, an existing link keeps its old metrics.
                If Not rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).Code = "A" Then
                    rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).UpdateLink(NextHop, rtr.[interface](interface_number).interface_name_pretty, Hopcount, delay2, Bandwidth2, Delay, reported_bandwidth, reported_distance, total_fd, Type, Tag)
                End If
            Else

                ' An empty ExternalProtocol means an internal link, and all external fields are
                ' stored as zero or empty.
                If IsStringEmpty(ExternalProtocol) Then
                    rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).AddLink(NextHop, rtr.[interface](interface_number).interface_name_pretty, Hopcount, delay2, Bandwidth2, reported_distance, total_fd, reported_bandwidth, Delay, Type, False, 0, "", 0, "", 0)
                Else
                    rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).AddLink(NextHop, rtr.[interface](interface_number).interface_name_pretty, Hopcount, delay2, Bandwidth2, reported_distance, total_fd, reported_bandwidth, Delay, Type, True, OriginatingAS, OriginatingIPAddress, ExternalMetric, ExternalProtocol, Tag)
                End If

                ' The summarizing hook runs only when a new link is added, not when an existing
                ' link is updated.
                If rtr.rtr.eigrp_summarizing(asIndex) Then

                    OnEigrpRouteAdded(rtr, asIndex, index_o)

                End If

            End If

        Catch ex As Exception
            NetSimLogError("AddRouteToEigrpTopologyTable(...)", ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Unpacks a received EigrpIPRoute into the long argument list. Type is passed through
    ''' unchanged and becomes the link's address key.
    ''' </summary>
    Public Sub AddReceivedRouteToTopology(ByRef rtr As router_type, ByVal InterfaceNumber As Integer, ByVal asIndex As Integer, ByVal Type As String, ByRef Route As EigrpIPRoute)
        AddRouteToEigrpTopologyTable(rtr, InterfaceNumber, asIndex, Type, Route.mType, Route.mNextHop, Route.mDelay, Route.mBandwidth, Route.mMtu, Route.mHopCount, Route.mReliability, Route.mLoad, Route.mDestination, Route.mDestinationSubnet, Route.mDestinationWildcard, Route.mOriginatingAS, Route.mOriginatingRouter, Route.mExternalMetric, Route.mExternalProtocol, Route.mTag)
    End Sub

#Region "EIGRP TOPOLOGY TABLE"

    ''' <summary>
    ''' Linear search on network and subnet text. Because the loop does not stop early, the last
    ''' match wins if duplicates exist. A Nothing collection yields -1.
    ''' </summary>
    Private Function GetIndexOfRouteInCollection(ByRef collection As List(Of EigrpRoute), ByVal network As String, ByVal subnet As String) As Integer

        Try

            Dim index As Integer = -1

            If collection IsNot Nothing Then

                Dim i As Integer

                For i = 0 To collection.Count - 1
                    If collection(i).network = network AndAlso collection(i).subnet = subnet Then
                        index = i
                    End If
                Next
            End If

            Return index

        Catch ex As Exception
            NetSimLogError("Eigrp::GetIndexOfRouteInCollection(...)", ex.ToString())
        End Try

        Return -1

    End Function

    ''' <summary>
    ''' Returns the index of route in the EIGRP Topology Table in referred process id. Returns -1 
    ''' if the route is no found
    ''' </summary>
    ''' <param name="rtr"></param>
    ''' <param name="asIndex"></param>
    ''' <param name="network"></param>
    ''' <param name="subnet"></param>
    ''' <returns></returns>
    Public Function GetIndexOfEigrpTopologyRoute(ByRef rtr As router_type, ByVal asIndex As Integer, ByVal network As String, ByVal subnet As String) As Integer

        Try

            ' An out-of-range asIndex throws here; the exception is logged and -1 is returned.
            Return GetIndexOfRouteInCollection(rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes, network, subnet)

        Catch ex As Exception
            NetSimLogError("GetIndexOfEigrpTopologyRoute(...)", ex.ToString())
        End Try

        Return -1

    End Function

#End Region

    ''' <summary>
    ''' Receives EIGRP network information. The EIGRP topology table is updated with this information. 
    ''' EIGRP does not send an update message in response to the reception of a hello message. It sends
    ''' an Update message in response to an Ack message receiving
    ''' </summary>
    ''' <param name="rtr"></param>
    ''' <param name="interface_number">local interface number</param>
    ''' <param name="asIndex">Process ID engaging message</param>
    ''' <param name="eigrp_packet">Packet received</param>
    ''' <param name="Gateway">Neighbor that sent the update message</param>
    ''' <remarks></remarks>
    Public Sub ProcessReceivedRoutes(ByRef rtr As router_type, ByVal interface_number As Integer, ByVal asIndex As Integer, ByRef eigrp_packet As EigrpPacket, ByVal Gateway As String)

        Try
            Dim j As Integer

            ' Each route in the packet is decided on its own, so one packet can add some routes
            ' and ignore others.
            For j = 0 To eigrp_packet.mRoutesCount - 1

                Dim reply As Boolean = False
                Dim changed As Boolean = False

                ' reply and changed both mean "pass the route to the topology". They differ only
                ' in which check set them.
                Dim index_o As Integer = GetIndexOfEigrpTopologyRoute(rtr, asIndex, eigrp_packet.mRoutes(j).mDestination, eigrp_packet.mRoutes(j).mDestinationSubnet)

                ' If the Route is found in Topology Table
                ' 1. must be immune to outside updates unless changes occurs in the EIGRP topology table
                ' The active state is only exited when all the prefix reply messages are received.
                ' Cannot come into use when the active timer runs out. In this case it is considered active stuck or
                ' SIA.

                If index_o >= 0 Then

                    If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).Code = "A" Then
                        'Replies to all neighbors can only be sent when timer expired, and all neighbors replied.
                        ' Then the route code should be updated from active to passive.
                    End If


                    Dim links As LongCollection = rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).GetListOfIndexesByViaInterface(rtr.[interface](interface_number).interface_name_pretty)

                    ' No link through this interface yet, so the route is taken as new
                    ' information.
                    If links.Count = 0 Then
                        reply = True
                    Else
                        ' The link exists
                        Dim idx_link As Integer = rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).GetIndexOfLinkByViaInterfaceAndAddress(rtr.[interface](interface_number).interface_name_pretty, eigrp_packet.mRoutes(j).mNextHop)

                        ' The interface already has links, but none with this next hop, so this is
                        ' a new path.
                        If idx_link = -1 Then
                            reply = True
                        Else

                            ' an infinite reported metric message is considered.
                            If eigrp_packet.mRoutes(j).mDelay = nsEngine.Common.LONGMAX Then 'IF IS INFINITE
                                ' If the reported metric is inifite 

                                If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).AllLinks(idx_link).FeasibleDistance = nsEngine.Common.LONGMAX Then
                                    ' ALREADY HAVE RCVD IT

                                Else
                                    ' The neighbor now reports unreachable where the stored link
                                    ' was still finite, so the change is applied. A repeated
                                    ' infinite report is ignored.
                                    changed = True
                                End If
                            Else

                                'If the received metric is different from the metric stored should be verified if the previously stored metric was infinite or if is different from infinite but different from the received.
                                Dim tlnk As EigrpRouteLink = rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).AllLinks(idx_link)
                                ' Only bandwidth and delay are compared. A change in load,
                                ' reliability or hop count alone does not trigger an update.
                                If eigrp_packet.mRoutes(j).mBandwidth <> tlnk.Bandwidth Then  'RECEIVED BANDIWIDTH
                                    changed = True
                                ElseIf eigrp_packet.mRoutes(j).mDelay <> tlnk.Delay Then ' DELAY 
                                    changed = True
                                End If
                                tlnk = Nothing


                            End If

                        End If
                    End If

                Else

                    ' An unknown destination that arrives with an infinite metric is ignored, so
                    ' no entry is created just to hold an unreachable route.
                    If eigrp_packet.mRoutes(j).mDelay <> nsEngine.Common.LONGMAX Then
                        reply = True
                    End If

                End If

                If reply Or changed Then

                    If index_o >= 0 Then

                        If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(index_o).Code = "A" Then
                            ' cannot accept a FC because the active timer is running. Destination routing is not allowed
                            If eigrp_packet.mRoutes(j).mDelay = nsEngine.Common.LONGMAX Then
                                ' No relevance
                            End If
                        End If
                    End If

                    ' The increment is written into the packet's own route entry before it is
                    ' stored, so the stored hop count counts this router.
                    eigrp_packet.mRoutes(j).mHopCount = eigrp_packet.mRoutes(j).mHopCount + 1


                    ' Gateway becomes the link's address key in the topology entry.
                    AddReceivedRouteToTopology(rtr, interface_number, asIndex, Gateway, eigrp_packet.mRoutes(j))

                End If
            Next

        Catch ex As Exception
            NetSimLogError("ProcessReceivedRoutes(...)", ex.ToString())
        End Try

    End Sub

#End Region


#Region "EIGRP REMOVE ACTIVE ROUTES"

    ''' <summary>
    ''' Deletes every active route of one AS. Invalid AS indexes and a missing route list are
    ''' ignored quietly.
    ''' </summary>
    Public Sub RemoveActiveRoutesAS(ByRef rtr As router_type, ByVal asIndex As Integer)

        Try

            If Not rtr.rtr.eigrp_AS Is Nothing Then

                If asIndex >= 0 And asIndex < rtr.rtr.eigrp_AS.Count Then

                    If Not rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then

                        Dim i As Integer

                        ' Walks backwards so that RemoveAt does not skip the entry that moves into
                        ' a freed slot.
                        For i = rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1 To 0 Step -1

                            If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(i).Code = "A" Then
                                rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(i)
                            End If

                        Next

                    End If

                End If

            End If

        Catch ex As Exception
            NetSimLogError("Eigrp::RemoveActiveRoutesAS()", ex.ToString())
        End Try

    End Sub

#End Region

#Region "EIGRP HAS NEW ROUTES"

    ''' <summary>
    ''' Marks every topology route of the AS as already announced, which makes IsNewRoutes return
    ''' False until a new route is created.
    ''' </summary>
    Public Sub ClearNewRouteFlags(ByRef rtr As router_type, ByVal asIndex As Integer)

        Try

            If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then Exit Sub

            Dim i As Integer

            For i = 0 To rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1

                rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(i).IsNew = False

            Next

        Catch ex As Exception
            NetSimLogError("ClearNewRouteFlags(...)", ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Checks if there are new unsent-changes routes in the Eigrp Topology Table 
    ''' </summary>
    ''' <param name="rtr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsNewRoutes(ByRef rtr As router_type, ByVal asIndex As Integer) As Boolean

        Try

            Dim i As Integer

            ' If the route list is Nothing, the access throws; the exception is logged and False
            ' is returned.
            For i = 0 To rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1
                If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes(i).IsNew Then
                    Return True
                End If
            Next

        Catch ex As Exception
            NetSimLogError("Eigrp::IsNewRoutes(...)", ex.ToString())
        End Try

        Return False

    End Function


#End Region

#Region "EIGRP METRIC PARAMETERS"

    ''' <summary>
    ''' Returns 5 for every router, AS and interface.
    ''' </summary>
    Public Function GetFixedHopLimit(ByRef rtr As router_type, ByVal asIndex As Integer, ByVal interface_number As Integer) As Integer

        Return 5

    End Function

#End Region


#Region "SPLIT HORIZON STATES CHANGED NOTIFICATION"

    ''' <summary>
    ''' Rebuilds one AS's topology after a split-horizon setting changes. Every interface running
    ''' the AS is taken down, the topology is emptied, and the same interfaces are brought up again
    ''' so routes are learned afresh.
    ''' </summary>
    Public Sub EigrpSplitHorizonsChangedAS(ByRef rtr As router_type, ByVal asIndex As Integer)

        Try
            If IsAsIndexValid(rtr, asIndex) Then
                Dim interfaces As New LongCollection()
                Dim i As Integer

                ' PHASE 1
                For i = 1 To rtr.number_of_Created_Interfaces + rtr.number_of_interfaces

                    ' The interfaces are recorded here so that phase 3 brings back exactly this
                    ' set, whatever InterfaceDownAS changed in between.
                    If rtr.[interface](i).eigrp_running(asIndex) Then

                        InterfaceDownAS(rtr, i, asIndex, True, "summary")

                        interfaces.Add(i)

                    End If


                Next

                ' PHASE 2
                ' CLEARS ROUTE TABLE.

                If rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes IsNot Nothing Then rtr.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Clear()

                ' PHASE 3
                ' GET NEW ROUTES IN NEIGHBORS


                For i = 1 To interfaces.Count

                    ' LongCollection is one-based, so this loop runs from 1 through Count.
                    InterfaceUpAS(rtr, interfaces.Item(i), asIndex, True)

                Next


            End If

        Catch ex As Exception
            NetSimLogError("Eigrp::EigrpSplitHorizonsChangedAS()", ex.ToString())
        End Try

    End Sub
#End Region


End Module
End Namespace
