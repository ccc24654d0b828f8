' Builds the text of the IPv6 show commands (interfaces, routes, protocols, RIP and DHCPv6
' bindings) from router state. Most functions read the shared temp_router, and some take the
' router as a parameter. All interfaces sit in one array: physical ones occupy 1 to
' number_of_interfaces and created ones follow, so created interface j is at number_of_interfaces
' + j. An IPv6 address is a created interface of type "IPV6" whose Parent_int_number holds the
' index of the interface it belongs to. The route listing gathers RouteEntry objects keyed by
' prefix and asks GetPathForRoute for each path line, and ages and lifetimes are shown as
' differences from Krang_Time.
Namespace nsEngine
Partial Module show_ipv6_module

    ''' <summary>
    ''' Outputs the brief version of the 'show ipv6 interface' command
    ''' </summary>
    Public Function build_show_ipv6_int_brief() As String
        Dim foundint As Boolean
        Dim i, j As Integer
        Dim s2 As String = vbCrLf

        ' Created interfaces are stored after the physical ones, so this count is the offset added
        ' to j to reach created interface j.
        Dim temp_number_of_interfaces = temp_router.number_of_interfaces

        ' Walks physical and created interfaces alike, but entries of type IPV6 print no row of
        ' their own; only non-IPv6 interfaces get a status row.
        For i = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            foundint = False
            If temp_router.interface(i).interface_type = "IPV6" Then
            Else
                ' Pads the name with spaces and cuts it at 27 characters, so the status column
                ' starts at the same place for every row; a name of 27 or more characters is
                ' truncated.
                s2 = s2 & Left(temp_router.interface(i).interface_name_pretty & "                          ", 27)
                ' Shutdown is checked before line_state, so a shut interface shows
                ' administratively down even when its line state is up.
                If temp_router.interface(i).shutdown_state = True Then
                    s2 = s2 & "[administratively down/down]" & vbCrLf
                ElseIf temp_router.interface(i).line_state = "up" Then
                    s2 = s2 & "[up/up]" & vbCrLf
                Else
                    s2 = s2 & "[down/down]" & vbCrLf
                End If
            End If

            ' Every IPv6 child of interface i adds the parent's link-local address followed by its
            ' own address, so an interface with two IPv6 entries lists the link-local line twice.
            For j = 1 To temp_router.number_of_Created_Interfaces
                If i = temp_router.interface(temp_number_of_interfaces + j).Parent_int_number And temp_router.interface(temp_number_of_interfaces + j).interface_type = "IPV6" Then
                    s2 = s2 & "    " & temp_router.interface(i).ipv6_link_local & vbCrLf
                    s2 = s2 & "    " & temp_router.interface(temp_number_of_interfaces + j).ip_Address & vbCrLf
                    foundint = True
                End If
            Next
            ' A non-IPv6 interface with no IPv6 child gets the unassigned marker instead of
            ' addresses.
            If foundint = False And Not temp_router.interface(i).interface_type = "IPV6" Then
                s2 = s2 & "    unassigned" & vbCrLf
            End If
        Next

        build_show_ipv6_int_brief = s2
    End Function

    ''' <summary>
    ''' Builds the detailed per-interface IPv6 listing; a specificInterface of 0 or less lists every
    ''' interface, and a positive value limits output to the interface with that index.
    ''' </summary>
    Public Function build_show_ipv6_int(Optional specificInterface As Integer = 0) As String
        Dim i, j As Integer
        Dim s As String
        Dim foundint As Boolean
        ' Interface order comes from ReturnSortedInterfaces, and each element is used directly as
        ' an index into temp_router.interface.
        Dim sortedInterfaces = Various_Functions.ReturnSortedInterfaces(temp_router)

        s = vbCrLf
        For Each encodedInterfaceNumber In sortedInterfaces

            i = encodedInterfaceNumber

            If specificInterface > 0 Then
                If i <> specificInterface Then
                    Continue For
                End If
            End If

            foundint = False
            ' An interface without an IPv6 child leaves foundint False and produces no text at
            ' all.
            For j = 1 To temp_router.number_of_Created_Interfaces
                If temp_router.interface(temp_router.number_of_interfaces + j).Parent_int_number = i And temp_router.interface(temp_router.number_of_interfaces + j).interface_type = "IPV6" Then
                    ' The header (state, link-local address, autoconfig note) is written once, on
                    ' the first matching IPv6 child, so the autoconfig line reflects that child;
                    ' later children only add their address blocks.
                    If Not foundint Then
                        s = s & temp_router.interface(i).interface_name_pretty
                        ' This state uses protocol_state, while the brief listing uses line_state.
                        If temp_router.interface(i).shutdown_state = True Then
                            s = s & " is administratively down, line protocol is down" & vbCrLf
                        ElseIf temp_router.interface(i).protocol_state = "up" Then

                            s = s & " is up, line protocol is up" & vbCrLf
                        Else
                            s = s & " is down, line protocol is down" & vbCrLf
                        End If
                        s = s & "  IPv6 is enabled, link-local address is " & temp_router.interface(i).ipv6_link_local & vbCrLf
                        s = s & "  No Virtual link-local address(es):" & vbCrLf
                        If temp_router.interface(temp_router.number_of_interfaces + j).ipv6_autoconfig = True Then
                            s = s & "  Stateless address autoconfig enabled" & vbCrLf
                        End If
                        foundint = True
                    End If

                    ' Each child with an address adds its own "Global unicast address(es)"
                    ' heading, so two addressed children print that heading twice.
                    If Not String.IsNullOrEmpty(temp_router.interface(temp_router.number_of_interfaces + j).ip_Address) Then
                        s = s & "  Global unicast address(es):" & vbCrLf
                        s = s & "    " & temp_router.interface(temp_router.number_of_interfaces + j).ip_Address
                        ' The subnet is the stored network portion shortened by
                        ' Create_Short_IPv6_Address, followed by the prefix length held in
                        ' ip_address_network_portion_int.
                        s = s & ", subnet is " & Create_Short_IPv6_Address(temp_router.interface(temp_router.number_of_interfaces + j).ip_address_network_portion)
                        s = s & "/" & temp_router.interface(temp_router.number_of_interfaces + j).ip_address_network_portion_int
                        If temp_router.interface(temp_router.number_of_interfaces + j).ipv6_autoconfig = True Then
                            s = s & " [EUI/CAL/PRE]"
                        End If
                        s = s & vbCrLf
                        If temp_router.interface(temp_router.number_of_interfaces + j).ipv6_autoconfig = True Then
                            ' Lifetimes count down from 30 days (2,592,000 s) and 7 days (604,800
                            ' s) by the time elapsed since ipv6_timestamp. Example: timestamp
                            ' 1,000 and Krang_Time 4,600 give 3,600 elapsed, so valid 2,588,400
                            ' and preferred 601,200.
                            s = s & "      valid lifetime " & 3600 * 24 * 30 - (Krang_Time - temp_router.interface(temp_router.number_of_interfaces + j).ipv6_timestamp)
                            s = s & " preferred lifetime " & 3600 * 24 * 7 - (Krang_Time - temp_router.interface(temp_router.number_of_interfaces + j).ipv6_timestamp) & vbCrLf
                        End If
                    Else
                        s = s & "  No global unicast address is configured" & vbCrLf
                    End If
                End If
            Next

            If foundint = True Then
                ' Splitting the link-local address on colons lets its last two groups form the
                ' solicited-node group. Example: FE80::20C:29FF:FE12:3456 splits into six pieces;
                ' "FE12" gives "12" and the last is "3456", printing FF02::1:FF12:3456.
                Dim groupDetails As String() = Split(temp_router.interface(i).ipv6_link_local, ":")
                s = s & "  Joined group address(es):" & vbCrLf
                s = s & "    FF02::1" & vbCrLf
                s = s & "    FF02::2" & vbCrLf
                s = s & "    FF02::1:FF00:1" & vbCrLf
                ' With fewer than three pieces, as for an empty link-local address, the
                ' solicited-node line is skipped rather than indexing outside the array.
                If groupDetails.Count > 2 Then
                    s = s & "    FF02::1:FF" & String.Format("{0}:{1}", Right(groupDetails(groupDetails.Count - 2), 2), groupDetails(groupDetails.Count - 1)) & vbCrLf
                End If

                ' The remaining lines are fixed text, identical for every interface.
                s = s & "  MTU is 1500 bytes" & vbCrLf
                s = s & "  ICMP error messages limited to one every 100 milliseconds" & vbCrLf
                s = s & "  ICMP redirects are enabled" & vbCrLf
                s = s & "  ND DAD is enabled, number of DAD attempts: 1" & vbCrLf
                s = s & "  ND reachable time is 30000 milliseconds" & vbCrLf
                s = s & "  Hosts use stateless autoconfig for addresses." & vbCrLf
            End If

        Next

        s = s & vbCrLf

        build_show_ipv6_int = s
    End Function

    ''' <summary>
    ''' Returns the array index of the first created interface of type IPV6 whose parent is
    ''' parentInterfaceNumber. With no created interfaces or no match, nothing is assigned and the
    ''' Integer result is 0.
    ''' </summary>
    Public Function Return_IPv6_Interface_Number(ByRef pRouter As router_type, parentInterfaceNumber As Integer) As Integer
        'Runs through all the created interfaces to find the IPv6 interface associated with a regular interface
        Dim i As Integer

        If pRouter.number_of_Created_Interfaces > 0 Then
            ' Scans only the created range, number_of_interfaces + 1 onward, since IPv6 entries
            ' are stored there.
            For i = pRouter.number_of_interfaces + 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                If pRouter.interface(i).interface_type = "IPV6" Then
                    If pRouter.interface(i).Parent_int_number = parentInterfaceNumber Then
                        Return i
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns the indented "via" line for one route, its form chosen by Protocol. A code not
    ''' handled here (for example L or B) leaves s unset, so the result is Nothing and adds nothing
    ''' when concatenated.
    ''' </summary>
    Private Function GetPathForRoute(pRouteIndex As Integer) As String


        Dim s As String
        Dim nextHop As String

        If temp_router.ip_routes(pRouteIndex).Protocol = "C" Then
            s = "     via " & temp_router.ip_routes(pRouteIndex).outgoing_interface & ", directly connected" & vbCrLf

        ElseIf temp_router.ip_routes(pRouteIndex).Protocol = "S" Then
            ' Static paths print the unspecified address "::" followed by next_hop.
            s = "     via ::, " & temp_router.ip_routes(pRouteIndex).next_hop & vbCrLf

        ElseIf temp_router.ip_routes(pRouteIndex).Protocol = "R" Then
            s = "     via " & temp_router.ip_routes(pRouteIndex).next_hop & ", " & temp_router.ip_routes(pRouteIndex).outgoing_interface & vbCrLf
        ElseIf temp_router.ip_routes(pRouteIndex).Protocol = "D" Then
            s = "     via " & temp_router.ip_routes(pRouteIndex).next_hop & ", " & temp_router.ip_routes(pRouteIndex).outgoing_interface & vbCrLf
        ElseIf Left(temp_router.ip_routes(pRouteIndex).Protocol, 1) = "O" Then

            ' OSPF routes show the neighbour's link-local address instead of its global next hop,
            ' found among the OSPFv3 neighbours.
            Dim pOspfArea As OspfArea
            Dim pOspfInterface As IOspfInterface
            Dim pOspfNeighbor As OspfNeighbor
            Dim pOspfProcess As OspfProcess

            'Backbone
            For i = 0 To temp_router.rtr.OspfV3.Processes.Count - 1
                ' Only each process's backbone area is searched; neighbours in other areas are not
                ' examined.
                pOspfProcess = temp_router.rtr.OspfV3.Processes.Item(i)
                pOspfArea = pOspfProcess.Backbone
                For j = 0 To pOspfArea.Interfaces.Count - 1
                    pOspfInterface = pOspfArea.Interfaces.Item(j)
                    For k = 0 To pOspfInterface.Neighbors.Count - 1
                        pOspfNeighbor = pOspfInterface.Neighbors.Item(k)

                        ' A neighbour matches when the string form of its address equals the
                        ' route's IPv6NextHop.
                        If pOspfNeighbor.NeighborIPAddress.ToString_Renamed = temp_router.ip_routes(pRouteIndex).IPv6NextHop Then
                            nextHop = pOspfNeighbor.NeighborLinkLocal
                            ' Exit For leaves only the neighbour loop; the empty-string checks
                            ' below carry the break out through the interface and process loops.
                            Exit For
                        End If
                    Next
                    If Not String.IsNullOrEmpty(nextHop) Then
                        Exit For
                    End If
                Next
                If Not String.IsNullOrEmpty(nextHop) Then
                    Exit For
                End If
            Next

            ' nextHop starts as Nothing in each call, so this test catches both "no neighbour
            ' found" and a neighbour whose link-local address is empty.
            If String.IsNullOrEmpty(nextHop) Then
                'Neighbour not found in any process/area/int, may be connected with different line protocols
                nextHop = temp_router.ip_routes(pRouteIndex).IPv6NextHop
            End If
            s = "     via " & nextHop & ", " & temp_router.ip_routes(pRouteIndex).outgoing_interface & vbCrLf

        End If

        GetPathForRoute = s
    End Function

    ''' <summary>
    ''' Describes the first route whose network (route and Mask passed through Return_IPv6_Subnet)
    ''' equals route.Address and whose Mask equals its prefix length; with no match the result is an
    ''' empty string.
    ''' </summary>
    Public Function build_show_ipv6_route_detail(ByRef router As router_type, route As IPv6Subnet) As String
        Dim results As New Text.StringBuilder
        Try
            For i As Integer = 1 To router.ip_routes_number_of
                If ip_routines.Return_IPv6_Subnet(router.ip_routes(i).route, router.ip_routes(i).Mask) = route.Address.ToString Then
                    If router.ip_routes(i).Mask = route.Mask.Slash.ToString Then
                        ' The leading AppendLine writes an empty line, so the entry is preceded by
                        ' a blank line.
                        results.AppendLine.AppendFormat("Routing entry for {0}/{1}", route.Address, route.Mask.Slash).AppendLine
                        ' Distance and metric are fixed for connected, local and static routes,
                        ' while the other protocols print the stored admin_distance and metric1. A
                        ' code outside these lists gets no "Known via" line.
                        If router.ip_routes(i).Protocol = "C" Or router.ip_routes(i).Protocol = "L" Then
                            results.Append("  Known via ""connected"", distance 0, metric 0, type connected").AppendLine
                        ElseIf router.ip_routes(i).Protocol = "S" Then
                            results.Append("  Known via ""static"", distance 1, metric 0").AppendLine
                        ElseIf router.ip_routes(i).Protocol = "R" Then
                            results.AppendFormat("  Known via ""{0}"", distance {1}, metric {2}", router.rtr.rip_ipv6_name, router.ip_routes(i).admin_distance, router.ip_routes(i).metric1).AppendLine
                        ElseIf router.ip_routes(i).Protocol = "B" Then
                            results.AppendFormat("  Known via ""{0}"", distance {1}, metric {2}", "bgp", router.ip_routes(i).admin_distance, router.ip_routes(i).metric1).AppendLine
                        ElseIf router.ip_routes(i).Protocol = "D" Or router.ip_routes(i).Protocol = "D EX" Then
                            results.AppendFormat("  Known via ""{0}"", distance {1}, metric {2}", "eigrp", router.ip_routes(i).admin_distance, router.ip_routes(i).metric1).AppendLine
                        Else
                            If {"O", "O IA", "O E1", "O E2", "O N1", "O N2"}.Contains(router.ip_routes(i).Protocol) Then
                                results.AppendFormat("  Known via ""{0}"", distance {1}, metric {2}", "ospf", router.ip_routes(i).admin_distance, router.ip_routes(i).metric1).AppendLine
                            End If
                        End If
                        results.Append("  Route count is 1/1, share count 0" & vbCrLf)
                        results.Append("  Routing paths:" & vbCrLf)
                        ' Static routes share the "directly connected via" form with C and L,
                        ' showing the outgoing interface rather than next_hop.
                        If router.ip_routes(i).Protocol = "C" Or router.ip_routes(i).Protocol = "L" Or router.ip_routes(i).Protocol = "S" Then
                            results.AppendFormat("    directly connected via {0}", router.ip_routes(i).outgoing_interface).AppendLine
                        Else
                            results.AppendFormat("    {0}, {1}", router.ip_routes(i).next_hop, router.ip_routes(i).outgoing_interface).AppendLine
                        End If

                        ' Age is Krang_Time minus time_added in seconds, shown as
                        ' hours:minutes:seconds; 3,725 s gives 01:02:05. The hh specifier shows
                        ' only the hours within a day, so 90,000 s (one day, one hour) prints
                        ' 01:00:00.
                        results.AppendFormat("      Last updated {0} ago", TimeSpan.FromSeconds(Krang_Time - router.ip_routes(i).time_added).ToString("hh\:mm\:ss")).AppendLine
                        ' Only the first matching entry is described.
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' On an exception the text built so far is still returned.
            LogError(ex.ToString, "build_show_ipv6_route_detail")
        End Try
        Return results.ToString
    End Function

    ''' <summary>
    ''' Builds the full IPv6 routing table: the legend, one entry per distinct prefix with all its
    ''' paths, a local /128 entry after each connected route, and finally the fixed FF00::/8 route.
    ''' </summary>
    Public Function build_show_ipv6_route() As String
        ' With On Error Resume Next a failing statement is skipped and building continues with the
        ' text gathered so far.
        On Error Resume Next
        Dim s As String
        Dim i As Integer
        Dim ad, metric As String
        Dim routes_allowed As IList(Of String)
        Dim routes As New List(Of RouteEntry)
        Dim route As RouteEntry
        Dim ipvpath As RoutePath

        s = vbCrLf
        s &= "IPv6 Routing Table" & vbCrLf
        s &= "Codes: C - Connected, L - Local, S - Static, R - RIP, B - BGP" & vbCrLf
        s &= "       U - Per-user Static route" & vbCrLf
        s &= "       I1 - ISIS L1, I2 - ISIS L2, IA - ISIS interarea, IS - ISIS summary" & vbCrLf
        s &= "       O - OSPF intra, OI - OSPF inter, OE1 - OSPF ext 1, OE2 - OSPF ext 2" & vbCrLf
        s &= "       ON1 - OSPF NSSA ext 1, ON2 - OSPF NSSA ext 2" & vbCrLf
        s &= "       D - EIGRP, EX - EIGRP external" & vbCrLf
        ' The protocol filter comes from curr.foundcmds(4) via GetAllowedProtocols; an empty list
        ' means every protocol is shown.
        routes_allowed = GetAllowedProtocols(curr.foundcmds(4))

        For i = 1 To temp_router.ip_routes_number_of
            ' Routes without a colon are IPv4 and are skipped.
            If InStr(1, temp_router.ip_routes(i).route, ":") = 0 Then Continue For
            If routes_allowed.Count > 0 Then
                ' A non-empty filter must contain the route's exact Protocol code, so "O IA" must
                ' be listed itself; "O" alone does not admit it.
                If routes_allowed.Contains(temp_router.ip_routes(i).Protocol) = False Then Continue For
            End If

            route = New RouteEntry
            ' The prefix string is the shortened address plus the mask, for example 2001:DB8::/64,
            ' and it is the key under which rows are merged.
            route.Prefix = ip_routines.Create_Short_IPv6_Address(temp_router.ip_routes(i).route) & "/" & temp_router.ip_routes(i).Mask

            ' Contains uses RouteEntry.Equals, which compares only Prefix, so a later row with the
            ' same prefix becomes another path under the first entry.
            If routes.Contains(route) = False Then
                ' OSPF (any code starting with O), D and R print their stored distance and metric;
                ' every other code, including "D EX", prints [0/0].
                If Left(temp_router.ip_routes(i).Protocol, 1) = "O" Then
                    ad = temp_router.ip_routes(i).admin_distance
                    metric = temp_router.ip_routes(i).metric1

                ElseIf temp_router.ip_routes(i).Protocol = "D" Then
                    ad = temp_router.ip_routes(i).admin_distance
                    metric = temp_router.ip_routes(i).metric1
                ElseIf temp_router.ip_routes(i).Protocol = "R" Then
                    ad = temp_router.ip_routes(i).admin_distance
                    metric = temp_router.ip_routes(i).metric1
                Else
                    ad = "0"
                    metric = "0"

                End If

                ' The code column is four characters wide: "O IA" becomes "OI" plus padding, "C"
                ' gets three spaces, and "O E2" fills it exactly, giving lines such as "C
                ' 2001:DB8:1::/64 [0/0]".
                route.Text = Left(Replace(temp_router.ip_routes(i).Protocol, "O IA", "OI") & "    ", 4) & route.Prefix & " [" & ad & "/" & metric & "]" & vbCrLf

                ipvpath = New RoutePath
                ipvpath.PathText = GetPathForRoute(i)

                ipvpath.PathProtocol = temp_router.ip_routes(i).Protocol
                route.Paths.Add(ipvpath)

                routes.Add(route)

                ' Each connected route is followed by the local /128 entry for the interface
                ' address inside it.
                If temp_router.ip_routes(i).Protocol = "C" Then
                    route = New RouteEntry
                    For j = 1 To temp_router.number_of_Created_Interfaces
                        ' An IPv6 child is considered when its parent's pretty name equals the
                        ' route's outgoing interface.
                        If temp_router.interface(temp_router.interface(temp_router.number_of_interfaces + j).Parent_int_number).interface_name_pretty = temp_router.ip_routes(i).outgoing_interface Then
                            route = New RouteEntry
                            ' The route is compared with the child's network portion both in full
                            ' form and as stored, so either spelling matches.
                            If Return_Full_ipv6_Address(temp_router.ip_routes(i).route) = temp_router.interface(temp_router.number_of_interfaces + j).ip_address_network_portion Then
                                route.Prefix = ip_routines.Create_Short_IPv6_Address(temp_router.interface(temp_router.number_of_interfaces + j).ip_Address) & "/128"
                                route.Text = "L   " & route.Prefix & " [0/0]" & vbCrLf
                                Exit For
                            ElseIf temp_router.ip_routes(i).route = temp_router.interface(temp_router.number_of_interfaces + j).ip_address_network_portion Then
                                route.Prefix = ip_routines.Create_Short_IPv6_Address(temp_router.interface(temp_router.number_of_interfaces + j).ip_Address) & "/128"
                                route.Text = "L   " & route.Prefix & " [0/0]" & vbCrLf
                                Exit For
                            End If
                        End If
                    Next

                    ' If no child matched, Prefix is still Nothing and no local entry is added.
                    If Not String.IsNullOrEmpty(route.Prefix) Then
                    ipvpath = New RoutePath
                    ipvpath.PathText = "     via " & temp_router.ip_routes(i).outgoing_interface & ", receive" & vbCrLf
                    ipvpath.PathProtocol = "L"
                    route.Paths.Add(ipvpath)

                    ' Local entries are added without the Contains check used for the other
                    ' prefixes.
                    routes.Add(route)
                    End If

                End If
            Else
                'There is already a route, so this is just another path
                route = routes.Item(routes.IndexOf(route))
                ' The existing entry keeps the header text of its first row, including that row's
                ' distance and metric; only a path line is appended.
                ipvpath = New RoutePath
                ipvpath.PathText = GetPathForRoute(i)
                ipvpath.PathProtocol = temp_router.ip_routes(i).Protocol
                route.Paths.Add(ipvpath)

            End If

        Next i

        ' Output follows insertion order, each header followed by its path lines.
        For Each item In routes
            s &= item.Text
            For Each item2 In item.Paths
                s &= item2.PathText
            Next
        Next

        'After all routes have been checked, a generic local route is still included for FF00::

        If routes_allowed.Count = 0 OrElse routes_allowed.Contains("L") Then
            ' Printed when the listing is unfiltered or when the filter includes L.
            s &= "L   FF00::/8 [0/0]" & vbCrLf
            s &= "     via Null0, receive" & vbCrLf
        End If

        Return s

    End Function

    ''' <summary>
    ''' One "via" line under a route entry, paired with the protocol code of the table row it came
    ''' from.
    ''' </summary>
    Private Class RoutePath
        Public PathText As String
        Public PathProtocol As String
    End Class

    ''' <summary>
    ''' A routing-table entry made of header text and path lines, identified by Prefix alone.
    ''' </summary>
    Private Class RouteEntry
        Implements IEquatable(Of RouteEntry)
        Public Prefix As String
        Public Text As String
        Public Paths As New List(Of RoutePath)

        Public Overloads Function Equals(ByVal other As RouteEntry) As Boolean Implements IEquatable(Of RouteEntry).Equals
            ' Text and Paths are ignored, which is what lets List.Contains and IndexOf find an
            ' entry by its prefix string.
            Return String.Equals(Prefix, other.Prefix)
        End Function
    End Class

    ''' <summary>
    ''' Lists the IPv6 routing protocols in use. Connected and static are decided from interfaces
    ''' and static routes whatever the unicast-routing setting, while OSPFv3, RIP and EIGRP appear
    ''' only when ipv6_unicast_routing_enabled is set.
    ''' </summary>
    Public Function Build_Show_IPv6_Protocols() As String

        Dim s As String
        Dim i As Integer
        Dim found_a_protocol As Boolean

        s = vbCrLf
        found_a_protocol = False

        'Connected
        For i = temp_router.number_of_interfaces To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            ' Connected is reported if any IPV6 entry in the range, which starts at index
            ' number_of_interfaces and runs through the created interfaces, has an address.
            If temp_router.interface(i).interface_type = "IPV6" Then
                If Not String.IsNullOrEmpty(temp_router.interface(i).ip_Address) Then
                    found_a_protocol = True
                End If
            End If
        Next
        If found_a_protocol = True Then
            s = s & "IPv6 Routing Protocol is ""connected"""
            ' The flag is reset so the static check starts fresh.
            found_a_protocol = False
        End If

        For i = 1 To temp_router.static_routes_number_of
            ' A static route counts as IPv6 when its network contains a colon.
            If temp_router.static_routes(i).network.Contains(":") = True Then
                found_a_protocol = True
            End If
        Next
        If found_a_protocol = True Then
            s = s & vbCrLf & "IPv6 Routing Protocol is ""static"""
            found_a_protocol = False
        End If

        'EIGRP, OSPFv3, RIP
        If temp_router.ipv6_unicast_routing_enabled Then


            'OSPFv3
            If temp_router.rtr.ospf_v3_enabled Then
                ' OSPFv3 formats its own section, called with an empty string and -1.
                s &= vbCrLf & temp_router.rtr.OspfV3.ShowProtocol("", -1)
            End If

            'RIP IPv6
            found_a_protocol = False
            If temp_router.rtr.rip_ipv6_enabled Then
                'Check interface states
                s = s & vbCrLf & "IPv6 Routing Protocol is ""rip " & temp_router.rtr.rip_ipv6_name & """"

                ' Only physical interfaces are listed under RIP here, whereas GetShowIPv6Rip also
                ' scans created interfaces.
                For i = 1 To temp_router.number_of_interfaces
                    If temp_router.interface(i).rip_ipv6_enabled Then
                        s = s & vbCrLf & "    " & temp_router.interface(i).interface_name_pretty
                        found_a_protocol = True
                    End If
                Next

                If Not found_a_protocol Then s = s & vbCrLf & "    None"

                s &= vbCrLf & "Redistribution:" & vbCrLf & "    None"
            End If

            'EIGRP IPv6
            If temp_router.rtr.eigrp_enabled Then
                ' The EIGRP text comes from the IPv4 protocols routine, switched to IPv6 by the
                ' eigrp_ipv6 checksum mode.
                s &= vbCrLf & show_ip_module.GetShowIPProtocolsEigrp(temp_router, Common.ChecksumMode.eigrp_ipv6)
            End If

        End If

        Return s

    End Function

    ''' <summary>
    ''' Lists each distinct RIP next hop once, taken from the candidate routes in ip_routes_possible
    ''' rather than the installed table; the result is empty when IPv6 RIP is off.
    ''' </summary>
    Friend Function GetShowIPv6RipNextHops(router As router_type) As String
        Dim s As New Text.StringBuilder
        Dim nextHops As New List(Of String)

        If router.rtr.rip_ipv6_enabled = True Then
            s.AppendFormat("RIP process ""{0}"", Next Hops", router.rtr.rip_ipv6_name).AppendLine


            For i = 1 To router.ip_routes_possible_number_of
                If router.ip_routes_possible(i).Protocol = "R" Then
                    If router.ip_routes_possible(i).route.Contains(":") = True Then
                        ' Deduplication is by Router_ID, so the outgoing interface shown is the
                        ' one from the first candidate seen for that neighbour.
                        If nextHops.Contains(router.ip_routes_possible(i).Router_ID) = False Then
                            nextHops.Add(router.ip_routes_possible(i).Router_ID)
                            s.AppendFormat(" {0}/{1} [1 paths]", router.ip_routes_possible(i).Router_ID, router.ip_routes_possible(i).outgoing_interface).AppendLine
                        End If
                    End If
                End If
            Next
        End If

        Return s.ToString
    End Function

    ''' <summary>
    ''' Prints every IPv6 RIP candidate route with its metric and marks those that also appear in
    ''' the installed table.
    ''' </summary>
    Friend Function GetShowIPv6RipDatabase(router As router_type) As String
        Dim s As New Text.StringBuilder

        If router.rtr.rip_ipv6_enabled = True Then
            s.AppendFormat("RIP process ""{0}"", local RIB", router.rtr.rip_ipv6_name).AppendLine
            For i = 1 To router.ip_routes_possible_number_of
                Dim found As Boolean = False
                ' A candidate counts as installed when ip_routes holds an R entry with the same
                ' route and Mask strings.
                For j = 1 To router.ip_routes_number_of
                    If router.ip_routes(j).Protocol = "R" Then
                        If router.ip_routes(j).route = router.ip_routes_possible(i).route Then
                            If router.ip_routes(j).Mask = router.ip_routes_possible(i).Mask Then
                                found = True
                                Exit For
                            End If
                        End If
                    End If
                Next


                If router.ip_routes_possible(i).Protocol = "R" Then
                    If router.ip_routes_possible(i).route.Contains(":") = True Then
                        s.AppendFormat(" {0}/{1}, metric {2}", router.ip_routes_possible(i).route, router.ip_routes_possible(i).Mask, router.ip_routes_possible(i).metric1)
                        If found Then
                            s.Append(", installed")
                        End If
                        s.AppendLine
                        ' The remaining time is 180 minus age_timer; for example, an age_timer of
                        ' 45 prints "expires in 135 secs".
                        s.AppendFormat("     {0}/{1}, expires in {2} secs", router.ip_routes_possible(i).outgoing_interface, router.ip_routes_possible(i).Router_ID, 180 - router.ip_routes_possible(i).age_timer).AppendLine
                    End If
                End If
            Next
        End If

        Return s.ToString

    End Function

    ''' <summary>
    ''' Builds the "show ipv6 rip" block with pIndention prefixed to every line; when IPv6 RIP is
    ''' off, s is never assigned and Nothing is returned.
    ''' </summary>
    Public Function GetShowIPv6Rip(ByRef pRouter As router_type, Optional pIndention As String = "") As String
        Dim s As String
        Dim defaultRoutesGenerated As Boolean
        Try

            If pRouter.rtr.rip_ipv6_enabled = True Then
                ' Default routes count as generated if any interface, physical or created, has
                ' rip_ipv6_default_information set.
                For i = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                    If pRouter.interface(i).rip_ipv6_default_information Then
                        defaultRoutesGenerated = True
                        Exit For
                    End If
                Next

                ' The pid and the update counters below come from Rand, so they can differ between
                ' calls.
                s = pIndention & "RIP process """ & pRouter.rtr.rip_ipv6_name & """, port 521, multicast-group FF02::9, pid " & Rand(999, 101) & vbCrLf
                s = s & pIndention & "     Administrative distance is 120. Maximum paths is 16" & vbCrLf
                s = s & pIndention & "     Updates every 30 seconds, expire after 180" & vbCrLf
                s = s & pIndention & "     Holddown lasts 0 seconds, garbage collect after 120" & vbCrLf
                s = s & pIndention & "     Split horizon is on; poison reverse is off" & vbCrLf

                If defaultRoutesGenerated Then
                    s = s & pIndention & "     Default routes are generated" & vbCrLf
                Else
                    s = s & pIndention & "     Default routes are not generated" & vbCrLf
                End If

                s = s & pIndention & "     Periodic updates " & Rand(9, 1) & ", trigger updates 1" & vbCrLf
                s = s & pIndention & "     Full Advertisement " & Rand(9, 1) & ", Delayed Events 0" & vbCrLf
                s = s & pIndention & "  Interfaces:" & vbCrLf

                Dim counter As Integer = 0
                ' Created interfaces are included here when listing RIP interfaces.
                For i = 1 To pRouter.number_of_Created_Interfaces + pRouter.number_of_interfaces
                    If pRouter.interface(i).rip_ipv6_enabled Then
                        counter += 1
                        s = s & pIndention & "    " & pRouter.interface(i).interface_name_pretty & vbCrLf
                    End If
                Next
                If counter = 0 Then
                    s = s & pIndention & "    None:" & vbCrLf
                End If

                'Redistribution
                s = s & pIndention & "  Redistribution:" & vbCrLf
                s = s & pIndention & "    None:"
            End If

        Catch ex As Exception
            ' After an exception is logged, the text built so far is returned.
            Common.NetSimLogError("show_ipv6_module::GetShowIPv6Rip()", ex.ToString)

        End Try

        Return s
    End Function

    ''' <summary>
    ''' Formats one block per DHCPv6 binding. When the table is Nothing or holds no entry with a
    ''' client_duid, binding is never assigned and Nothing is returned.
    ''' </summary>
    Public Function Build_show_ipv6_dhcp_binding(ByRef pRouter As router_type) As String
        Dim binding As String
        ' Entries with an empty client_duid are skipped.
        If pRouter.dhcpv6_table Is Nothing = False Then
            For Each dhcpv6 In pRouter.dhcpv6_table
                If Not String.IsNullOrEmpty(dhcpv6.client_duid) Then

                    Dim values() As String = Split(dhcpv6.client_duid, ":")
                    Dim duid As String = ""
                    Dim iid As String = ""
                    'Examine the creation host value, it is broken into pieces sometimes
                    Try
                        ' client_duid holds the DUID and the IA ID separated by ":". With fewer than
                        ' two pieces, the index error is caught and logged, iid stays empty, and the
                        ' binding is still printed.
                        duid = values(0)
                        iid = values(1)
                        duid = duid.Replace("-", "") 'Windows automatically appends in the display
                    Catch ex As Exception
                        LogError(ex.ToString, "Build_show_ipv6_dhcp_binding")
                    End Try

                    Dim d As String
                    Try
                        ' The expiry date is the current time plus the seconds left until expiration.
                        ' If this fails, d stays Nothing and prints as empty text.
                        d = Now.AddSeconds(CLng(dhcpv6.expiration) - Krang_Time).ToString("MMM d yyyy hh:mm tt")
                    Catch
                    End Try

                    binding &= "Client: " & dhcpv6.link_local_address & vbCrLf
                    binding &= "  DUID: " & duid & vbCrLf
                    binding &= "  Username : unassigned" & vbCrLf
                    binding &= "  VRF : default" & vbCrLf
                    ' iid is printed after "0x" exactly as stored; T1, T2 and the lifetimes on the
                    ' next lines are fixed values.
                    binding &= "  IA NA: IA ID 0x" & iid & ", T1 43200, T2 69120" & vbCrLf
                    binding &= "    Address: " & Create_Short_IPv6_Address(dhcpv6.ipv6_address) & vbCrLf
                    binding &= "            preferred lifetime 86400, valid lifetime 172800" & vbCrLf
                    ' The remaining seconds are expiration minus Krang_Time; for example,
                    ' expiration 5,000 with Krang_Time 1,400 prints 3600 seconds, the same offset
                    ' used for the date above.
                    binding &= "            expires at " & d & " (" & CLng(dhcpv6.expiration) - Krang_Time & " seconds)" & vbCrLf

                End If

            Next
        End If

        ' A leading line break is added only when at least one binding was written.
        If Not String.IsNullOrEmpty(binding) Then
            binding = vbCrLf & binding
        End If
        Return binding
    End Function

    Public Function Build_show_ipv6_dhcp_interface(ByRef pRouter As router_type) As String

    End Function

End Module
End Namespace
