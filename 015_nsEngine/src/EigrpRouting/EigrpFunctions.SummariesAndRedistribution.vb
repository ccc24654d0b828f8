' Maintains EIGRP summary routes and redistributed external routes in a router's per-AS topology
' tables. Manual summaries are stored per interface and per AS. Adding or removing one updates
' that list first, then edits the topology between InterfaceDownAS and InterfaceUpAS.
' AddSummaryRoute is the shared builder that turns the best covered route into a Null0 summary
' entry, and OnEigrpRouteAdded and OnEigrpRouteLost use it, together with the classful grouping
' from BuildClassfulRouteTable, to keep auto and manual summaries in step with topology changes.
' External routes enter through OnExternalRouteAdded and leave through OnExternalRouteLost. Both
' share a per-route-map tracking table with ApplyRouteMapRedistribution, so a route rejected by a
' route map can be admitted later when the map is re-evaluated.
Namespace EigrpRouting
Partial Module EigrpFunctions

#Region "Summaries and Redistribution"


    ''' <summary>
    ''' Records a manual summary for one interface in one AS. When the topology has no entry yet for
    ''' that network and mask, it also inserts a summary route built from the best covered route. It
    ''' returns silently when the AS index, network or mask fails validation, or when an identical
    ''' summary already exists on the interface. The network is reduced with Return_IP_Subnet before
    ''' it is compared or stored, so two spellings that reduce to the same subnet count as a
    ''' duplicate. The distance argument is stored only as the summary's administrative distance.
    ''' </summary>
    Public Sub AddManualSummary(ByRef router As nsEngine.Global.router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer, ByVal network As String, ByVal subnetMask As String, Optional ByVal distance As Integer = 5)
        Try
            If IsAsIndexValid(router, asIndex) = True Then
                If router.rtr.eigrp_AS(asIndex).IsValidNetwork(network) = False Or router.rtr.eigrp_AS(asIndex).IsValidAddress(subnetMask) = False Then Exit Sub
                ' The wildcard form of the mask is stored with the summary and later passed to
                ' MatchesWildcard to test which routes fall under it.
                Dim wildcard As String = router.rtr.eigrp_AS(asIndex).Normalize(subnetMask)
                Dim summaryIndex As Integer
                ' Duplicate check over the first eigrp_summaries_count entries. The count field,
                ' not the list length, bounds every scan of the per-interface summaries, so the
                ' two must stay in step.
                For summaryIndex = 0 To router.interface(interfaceIndex).eigrp_summaries_count(asIndex) - 1
                    If router.interface(interfaceIndex).eigrp_summaries(asIndex)(summaryIndex).mNetwork = nsEngine.ip_routines.Return_IP_Subnet(network, subnetMask) Then
                        If router.interface(interfaceIndex).eigrp_summaries(asIndex)(summaryIndex).mSubnet = subnetMask Then
                            Exit Sub
                        End If
                    End If
                Next

                Dim summary As New nsEngine.Global.EigrpInterfaceSummaryType
                summary.mAdministrativeDistance = distance
                summary.mNetwork = nsEngine.ip_routines.Return_IP_Subnet(network, subnetMask)
                summary.mSubnet = subnetMask
                summary.mWildcard = wildcard
                router.interface(interfaceIndex).eigrp_summaries(asIndex).Add(summary)
                ' The list is re-sorted after every insert, so positions of existing summaries can
                ' shift; no index into this list should be kept across an add.
                router.interface(interfaceIndex).eigrp_summaries(asIndex).Sort(router.rtr.eigrp_AS(asIndex).AddedSummarySort)
                ' After the duplicate loop runs to completion, summaryIndex equals the old count,
                ' so this stores old count plus one. With two summaries the loop leaves
                ' summaryIndex at 2 and the count becomes 3; with none the body never runs,
                ' summaryIndex stays 0 and the count becomes 1.
                router.interface(interfaceIndex).eigrp_summaries_count(asIndex) = summaryIndex + 1

                ' Marks the AS as summarizing; RemoveManualSummary recomputes this flag from all
                ' interfaces when auto-summary is off.
                router.rtr.eigrp_summarizing(asIndex) = True
                ' The summary list is already updated when InterfaceDownAS runs, and the topology
                ' insert below happens before InterfaceUpAS, so the interface comes back up with
                ' the new summary present in both places.
                InterfaceDownAS(router, interfaceIndex, asIndex, True, "summary")

                ' Look for the best route so far
                network = summary.mNetwork
                ' GetIndexOfEigrpTopologyRoute returns -1 when this exact network and mask are
                ' absent. A summary route is only inserted in that case, so an existing entry for
                ' the same prefix is not duplicated.
                Dim subnetIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, network, subnetMask)
                If subnetIndex = -1 Then
                    If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes IsNot Nothing Then
                        Dim routeIndex As Integer
                        For routeIndex = 0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1
                            Dim current As nsEngine.EigrpRoute = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex)
                            If current.IsSummary = False Then
                                ' A candidate is a non-summary route whose mask gives a larger
                                ' CountMatches value than the summary mask and whose network
                                ' passes MatchesWildcard against the summary.
                                If router.rtr.eigrp_AS(asIndex).CountMatches(current.subnet) > router.rtr.eigrp_AS(asIndex).CountMatches(subnetMask) Then ' a candidate
                                    If router.rtr.eigrp_AS(asIndex).MatchesWildcard(current.network, network, wildcard) Then ' insert summary route
                                        ' One candidate is enough here. AddSummaryRoute scans the
                                        ' table again to pick the best route and also requires
                                        ' code "P", so a candidate found here may still add
                                        ' nothing.
                                        AddSummaryRoute(router.rtr.eigrp_AS(asIndex), router.rtr.eigrp_Topology(asIndex), network, subnetMask, wildcard, False)
                                        Exit For
                                    End If
                                End If
                            End If
                            current = Nothing
                        Next
                    End If
                End If

                InterfaceUpAS(router, interfaceIndex, asIndex, True)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Any exception is logged under this tag and swallowed, so a failure part-way can
            ' leave the summary stored without InterfaceUpAS having run.
            nsEngine.Common.NetSimLogError("Eigrp::EigrpManualSummaryAddedAS()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a manual summary from one interface and AS, then deletes the matching topology entry
    ''' if it is flagged as a summary. The network is compared exactly as given against the stored
    ''' value, which AddManualSummary saved as the Return_IP_Subnet result, so the same subnet
    ''' address must be passed here to find it.
    ''' </summary>
    Public Sub RemoveManualSummary(ByRef router As nsEngine.Global.router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer, ByVal network As String, ByVal subnetMask As String)
        Try
            If IsAsIndexValid(router, asIndex) = True Then
                If router.rtr.eigrp_AS(asIndex).IsValidNetwork(network) = False Or router.rtr.eigrp_AS(asIndex).IsValidAddress(subnetMask) = False Then Exit Sub
                Dim found As Boolean = False
                Dim index As Integer
                For index = 0 To router.interface(interfaceIndex).eigrp_summaries_count(asIndex) - 1
                    If network = router.interface(interfaceIndex).eigrp_summaries(asIndex)(index).mNetwork Then
                        If subnetMask = router.interface(interfaceIndex).eigrp_summaries(asIndex)(index).mSubnet Then
                            found = True
                            Exit For
                        End If
                    End If
                Next

                ' Nothing stored matches: no flag changes and no interface down/up cycle happens.
                If found = False Then
                    Exit Sub
                End If

                ' index still points at the matched entry because the loop left through Exit For.
                router.interface(interfaceIndex).eigrp_summaries(asIndex).RemoveAt(index)
                router.interface(interfaceIndex).eigrp_summaries_count(asIndex) = router.interface(interfaceIndex).eigrp_summaries_count(asIndex) - 1
                ' With auto-summary on, the summarizing flag is left as it is. Otherwise it is
                ' true only if some interface, numbered 1 through created plus physical
                ' interfaces, still holds a manual summary for this AS.
                If router.rtr.eigrp_auto_summary(asIndex) = False Then
                    router.rtr.eigrp_summarizing(asIndex) = False
                    For index = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                        If router.interface(index).eigrp_summaries_count(asIndex) > 0 Then
                            router.rtr.eigrp_summarizing(asIndex) = True
                            Exit For
                        End If
                    Next
                End If
                ' Same bracket as in AddManualSummary: the list is updated first, and the topology
                ' is edited between InterfaceDownAS and InterfaceUpAS.
                InterfaceDownAS(router, interfaceIndex, asIndex, True, "summary")

                ' Look for the best route so far
                Dim subnetIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, network, subnetMask)
                If subnetIndex <> -1 Then
                    ' Only an entry marked IsSummary is removed, so a real route with the same
                    ' network and mask stays in the table.
                    If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(subnetIndex).IsSummary = True Then
                        router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(subnetIndex)
                    End If
                End If

                InterfaceUpAS(router, interfaceIndex, asIndex, True)
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::EigrpManualSummaryRemovedAS()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds one summary route for network and subnetMask and appends it to the topology, taking
    ''' its metrics from the covered route with the lowest feasible distance. A route is covered
    ''' when its mask yields more CountMatches than subnetMask, its network passes MatchesWildcard
    ''' against the summary, and its Code is "P"; if none qualifies, nothing is added. The new entry
    ''' is not checked against existing ones, so every caller tests GetIndexOfEigrpTopologyRoute
    ''' first.
    ''' </summary>
    Private Sub AddSummaryRoute(ByVal config As IRouterConfigurator, ByRef topology As nsEngine.Global.EigrpTopologyTableType, ByVal network As String, ByVal subnetMask As String, ByVal wildcard As String, Optional ByVal isAutoSummary As Boolean = True)
        Try
            If topology.mEigrpRoutes IsNot Nothing Then
                Dim bestIndex As Integer
                ' LONGMAX is the nothing-found sentinel. A route whose feasible distance equals
                ' LONGMAX can never win, because the test below is strictly less-than.
                Dim bestDistance As Integer = nsEngine.Common.LONGMAX
                Dim routeIndex As Integer
                For routeIndex = 0 To topology.mEigrpRoutes.Count - 1
                    If config.CountMatches(subnetMask) < config.CountMatches(topology.mEigrpRoutes(routeIndex).subnet) Then
                        If config.MatchesWildcard(topology.mEigrpRoutes(routeIndex).network, network, wildcard) = True Then
                            ' Ties keep the earlier route. With covered "P" routes at feasible
                            ' distances 3000, 2500 and 2500, bestIndex ends on the first 2500
                            ' route and the summary gets distance 2500.
                            If topology.mEigrpRoutes(routeIndex).FeasibleDistance < bestDistance Then
                                If topology.mEigrpRoutes(routeIndex).Code = "P" Then
                                    bestDistance = topology.mEigrpRoutes(routeIndex).FeasibleDistance
                                    bestIndex = routeIndex
                                End If
                            End If
                        End If
                    End If
                Next

                If bestDistance <> nsEngine.Common.LONGMAX Then
                    Dim summaryRoute As New nsEngine.EigrpRoute
                    summaryRoute.network = network
                    summaryRoute.subnet = subnetMask
                    summaryRoute.Wildcard = wildcard
                    summaryRoute.Code = "P"
                    summaryRoute.IsNew = True
                    summaryRoute.NextHop = "0.0.0.0"

                    Dim summaryLink As New nsEngine.EigrpRouteLink
                    summaryLink.AdvertisedDistance = 0
                    summaryLink.Bandwidth = topology.mEigrpRoutes(bestIndex).Bandwidth
                    summaryLink.Delay = topology.mEigrpRoutes(bestIndex).Delay
                    summaryLink.FeasibleDistance = bestDistance
                    summaryLink.HopCount = 0
                    summaryLink.NextHopAddress = "0.0.0.0"
                    summaryLink.ViaInterface = "Null0"
                    summaryLink.LearnedFromAddress = "Summary"

                    summaryRoute.AddLink2(summaryLink)

                    ' isAutoSummary defaults to True; manual-summary callers pass False so the
                    ' entry is flagged IsManualSummary.
                    If isAutoSummary = False Then
                        summaryRoute.IsManualSummary = True
                    End If
                    ' Appended at the end without sorting, so the indexes of existing topology
                    ' entries are unchanged by this call.
                    topology.mEigrpRoutes.Add(summaryRoute)
                End If
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::AddSummaryRoute()", ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Runs after a route is added at routeIndex. With auto-summary on and a connected route, it
    ''' adds classful summaries when the router's connected internal routes span more than one
    ''' classful network. Afterwards, whatever the auto-summary setting, it adds any configured
    ''' manual summary, on any interface, that the new route falls under and that is not yet in the
    ''' topology.
    ''' </summary>
    Private Sub OnEigrpRouteAdded(ByRef router As nsEngine.Global.router_type, ByVal asIndex As Integer, ByVal routeIndex As Integer)
        Try
            ' A routeIndex of -1 means no route, and the whole method, including the
            ' manual-summary pass, is skipped.
            If IsAsIndexValid(router, asIndex) And routeIndex <> -1 Then
                If router.rtr.eigrp_auto_summary(asIndex) = True Then
                    If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).IsConnectedRoute = True Then
                        ' Check if it advertises other networks in the class, and if yes then 
                        ' insert summary in the topology table
                        Dim classfulRoutes As System.Collections.Hashtable = BuildClassfulRouteTable(router, asIndex, True, True)
                        If classfulRoutes IsNot Nothing Then
                            ' More than one key means the connected routes span classful
                            ' boundaries, which is when auto-summary creates summaries. With a
                            ' single classful network nothing is summarized.
                            If classfulRoutes.Count > 1 Then
                                Dim routeValue As String = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).network
                                Dim classfulNetwork As String = nsEngine.ip_routines.get_classful_network(routeValue)
                                Dim masks(2) As String
                                masks(0) = "255.0.0.0"
                                masks(1) = "255.255.0.0"
                                masks(2) = "255.255.255.0"
                                Dim wildcards(2) As String
                                wildcards(0) = "0.255.255.255"
                                wildcards(1) = "0.0.255.255"
                                wildcards(2) = "0.0.0.255"
                                Dim index As Integer = -1
                                routeValue = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).ClassCode
                                If nsEngine.Various_Functions.IsStringEmpty(routeValue) = False Then
                                    index = Asc(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).ClassCode) - Asc("A"c)
                                End If
                                If index >= 0 And index <= 2 Then
                                    ' Check if summary exists
                                    If GetIndexOfEigrpTopologyRoute(router, asIndex, classfulNetwork, masks(index)) = -1 Then
                                        AddSummaryRoute(router.rtr.eigrp_AS(asIndex), router.rtr.eigrp_Topology(asIndex), classfulNetwork, masks(index), wildcards(index), True)
                                    End If
                                End If
                                ' With exactly two classful networks, the other one also gets its
                                ' summary. This route's key is removed, and the remaining key is
                                ' the other network, whose class comes from Return_Class instead
                                ' of a stored ClassCode.
                                If classfulRoutes.Count = 2 Then
                                    classfulRoutes.Remove(classfulNetwork)
                                    Dim keys As System.Collections.ICollection = classfulRoutes.Keys
                                    classfulNetwork = CStr(keys.Cast(Of Object)().ElementAtOrDefault(0))
                                    index = -1
                                    index = Asc(nsEngine.ip_routines.Return_Class(classfulNetwork)) - Asc("A"c)
                                    If index >= 0 And index <= 2 Then
                                        ' Check if summary exists
                                        If GetIndexOfEigrpTopologyRoute(router, asIndex, classfulNetwork, masks(index)) = -1 Then
                                            AddSummaryRoute(router.rtr.eigrp_AS(asIndex), router.rtr.eigrp_Topology(asIndex), classfulNetwork, masks(index), wildcards(index), True)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Manual summaries are checked for every added route, regardless of auto-summary.
                ' For each one missing from the topology, the new route triggers AddSummaryRoute
                ' only if it is more specific and under the summary wildcard; AddSummaryRoute then
                ' picks the best covered route, which need not be the new one.
                Dim npx As Integer
                For npx = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                    For m1 As Integer = 0 To router.interface(npx).eigrp_summaries_count(asIndex) - 1
                        Dim nt As String = router.interface(npx).eigrp_summaries(asIndex)(m1).mNetwork
                        Dim nst As String = router.interface(npx).eigrp_summaries(asIndex)(m1).mSubnet
                        Dim nsw As String = router.interface(npx).eigrp_summaries(asIndex)(m1).mWildcard
                        Dim ra As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, nt, nst)
                        If ra = -1 Then
                            If router.rtr.eigrp_AS(asIndex).CountMatches(nst) < router.rtr.eigrp_AS(asIndex).CountMatches(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).subnet) Then
                                If router.rtr.eigrp_AS(asIndex).MatchesWildcard(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).network, nt, nsw) = True Then
                                    AddSummaryRoute(router.rtr.eigrp_AS(asIndex), router.rtr.eigrp_Topology(asIndex), nt, nst, nsw, False)
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::EigrpRouteAddedAS()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Must run while the lost route is still in the topology at routeIndex, since its network,
    ''' ClassCode and connected flag are read from there. With auto-summary on and a connected
    ''' route, it re-derives the metric of the affected classful summary from the remaining routes
    ''' in the same classful network, rather than deleting the summary.
    ''' </summary>
    Private Sub OnEigrpRouteLost(ByRef router As nsEngine.Global.router_type, ByVal asIndex As Integer, ByVal routeIndex As Integer)
        Try
            If IsAsIndexValid(router, asIndex) And routeIndex <> -1 Then
                If router.rtr.eigrp_auto_summary(asIndex) = True Then
                    If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).IsConnectedRoute = True Then
                        ' Check if it advertises other networks in the class, and if yes then 
                        ' insert summary in the topology table
                        Dim classfulRoutes As System.Collections.Hashtable = BuildClassfulRouteTable(router, asIndex, True, True)
                        If classfulRoutes IsNot Nothing Then
                            If classfulRoutes.Count > 1 Then
                                Dim routeValue As String = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).network
                                Dim classfulNetwork As String = nsEngine.ip_routines.get_classful_network(routeValue)
                                Dim masks(2) As String
                                masks(0) = "255.0.0.0"
                                masks(1) = "255.255.0.0"
                                masks(2) = "255.255.255.0"
                                Dim wildcards(2) As String
                                wildcards(0) = "0.255.255.255"
                                wildcards(1) = "0.0.255.255"
                                wildcards(2) = "0.0.0.255"
                                Dim index As Integer = -1
                                routeValue = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).ClassCode
                                If nsEngine.Various_Functions.IsStringEmpty(routeValue) = False Then
                                    index = Asc(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).ClassCode) - Asc("A"c)
                                End If
                                If index >= 0 And index <= 2 Then
                                    ' The check against routeIndex covers the case where the lost
                                    ' entry is itself the summary; then nothing is recomputed.
                                    Dim subnetIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, classfulNetwork, masks(index))
                                    If subnetIndex <> -1 AndAlso subnetIndex <> routeIndex Then
                                        ' The classful table stores indexes as "i:j:k". A network
                                        ' with only one route holds a boxed Integer, whose
                                        ' ToString gives a single index, so Split returns one
                                        ' element. Routes 2 and 7 in one classful network give
                                        ' "2:7" and two candidates.
                                        Dim indexList As String = classfulRoutes.Item(classfulNetwork).ToString
                                        Dim indexes() As String
                                        indexes = Split(indexList, ":")
                                        Dim indexCount As Integer
                                        If indexes Is Nothing Then
                                            indexCount = 0
                                        Else
                                            indexCount = UBound(indexes) + 1
                                        End If
                                        Dim w As Integer
                                        Dim bestDistance As Integer
                                        Dim bestIndex As Integer
                                        Dim candidateIndex As Integer
                                        bestDistance = nsEngine.Common.LONGMAX
                                        For w = 0 To indexCount - 1
                                            candidateIndex = CInt(indexes(w))
                                            ' Skips the lost route and the summary itself, which
                                            ' can sit in the same classful bucket. The lowest
                                            ' remaining feasible distance wins, and ties keep the
                                            ' first.
                                            If routeIndex <> candidateIndex Then
                                                If candidateIndex <> subnetIndex Then
                                                    If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(candidateIndex).FeasibleDistance < bestDistance Then
                                                        bestDistance = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(candidateIndex).FeasibleDistance
                                                        bestIndex = candidateIndex
                                                    End If
                                                End If
                                            End If
                                        Next
                                        If bestDistance <> nsEngine.Common.LONGMAX Then
                                            With router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(bestIndex)
                                                ' Rewrites the summary's Null0 "Summary" link with
                                                ' the best remaining route's delay, bandwidth and
                                                ' feasible distance, matching how AddSummaryRoute
                                                ' first built it.
                                                router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(subnetIndex).UpdateLink("0.0.0.0", "Null0", 0, .Delay, .Bandwidth, 0, 0, 0, bestDistance, "Summary", 0)
                                            End With
                                        Else
                                            ' No other route is left in the classful network. The
                                            ' summary is kept, but its link gets LONGMAX delay and
                                            ' distance and zero bandwidth, the same values this
                                            ' module uses to withdraw a link.
                                            router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(subnetIndex).UpdateLink("0.0.0.0", "Null0", 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, "Summary", 0)
                                        End If
                                    End If
                                End If
                                ' With exactly two classful networks, the other network's summary,
                                ' if present and flagged IsSummary, is set to LONGMAX in the same
                                ' way.
                                If classfulRoutes.Count = 2 Then
                                    classfulRoutes.Remove(classfulNetwork)
                                    Dim keys As System.Collections.ICollection = classfulRoutes.Keys
                                    classfulNetwork = CStr(keys.Cast(Of Object)().ElementAtOrDefault(0))
                                    index = -1
                                    index = Asc(nsEngine.ip_routines.Return_Class(classfulNetwork)) - Asc("A"c)
                                    If index >= 0 And index <= 2 Then
                                        Dim otherIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, classfulNetwork, masks(index))
                                        If otherIndex <> -1 Then
                                            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(otherIndex).IsSummary = True Then
                                                router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(otherIndex).UpdateLink("0.0.0.0", "Null0", 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, "Summary", 0)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                Dim npx As Integer
                For npx = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                    For m1 As Integer = 0 To router.interface(npx).eigrp_summaries_count(asIndex) - 1
                        Dim nt As String = router.interface(npx).eigrp_summaries(asIndex)(m1).mNetwork
                        Dim nst As String = router.interface(npx).eigrp_summaries(asIndex)(m1).mSubnet
                        Dim nsw As String = router.interface(npx).eigrp_summaries(asIndex)(m1).mWildcard

                        Dim ra As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, nt, nst)
                        If ra <> -1 Then
                            Dim mLinks As nsEngine.LongCollection
                            mLinks = GetRouteIndexesCoveredBy(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes, nt, nst, nsw)
                            If mLinks.Count = 0 Then
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::EigrpRouteLostAS()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluates every route recorded under routeMapName against the current route map and moves
    ''' each one in or out of the topology to match. A record's Redistributed flag holds its state:
    ''' a match on a record not yet redistributed adds it through AddRouteToEigrpTopologyTable, and
    ''' a miss on a redistributed record withdraws its link. Nothing happens if no records were
    ''' collected under this name or the map cannot be found.
    ''' </summary>
    Public Sub ApplyRouteMapRedistribution(ByRef router As nsEngine.Global.router_type, ByVal asIndex As Integer, ByVal routeMapName As String)
        If router.EigrpRouteMapRedistribution.ContainsKey(routeMapName) = True Then
            Dim routeMap As RouteFilters.RouteMap = RouteFilters.RouteMapLookup.FindByName(router.RouteMaps, routeMapName)
            If routeMap IsNot Nothing Then
                Dim newRoutes As Boolean = False
                Dim rejectedRoutes As Boolean = False
                For Each currentInfo As RedistributionRecord In router.EigrpRouteMapRedistribution.Item(routeMapName).Routes.Values
                    Dim match As Boolean
                    match = routeMap.ApplyToUpdate(currentInfo.Route)
                    If match = True And currentInfo.Redistributed = False Then
                        ' Uses the metrics saved in the RouteEntry when the route was first seen,
                        ' with interface, AS number, originator and protocol taken from the saved
                        ' route update.
                        AddRouteToEigrpTopologyTable(router, currentInfo.LegacyRoute.outgoing_interface_number, asIndex, "Redistributed", "External", "0.0.0.0", currentInfo.Route.Delay, currentInfo.Route.Metric, currentInfo.Route.Mtu, 0, currentInfo.Route.Reliability, currentInfo.Route.Load, currentInfo.Route.NetworkAddress.Address.ToString, currentInfo.Route.NetworkAddress.Mask.ToString_Renamed(), nsEngine.Common.ConvertSubnetMaskToWildcardMask(currentInfo.Route.NetworkAddress.Mask.ToString_Renamed()), currentInfo.LegacyRoute.AS_Number, CStr(currentInfo.LegacyRoute.originating_router), currentInfo.LegacyRoute.metric1, currentInfo.LegacyRoute.Protocol, currentInfo.Route.Tag.GetValueOrDefault())
                        currentInfo.Redistributed = True
                        newRoutes = True
                    ElseIf match = False And currentInfo.Redistributed = True Then
                        Dim networkIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, currentInfo.Route.NetworkAddress.Address.ToString, currentInfo.Route.NetworkAddress.Mask.ToString_Renamed())
                        ' Withdraws only the redistributed link through the route's outgoing
                        ' interface by writing LONGMAX metrics. The entry is deleted only when
                        ' that leaves it with no links.
                        router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(networkIndex).UpdateLink("0.0.0.0", currentInfo.Route.OutInterfaceName, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, "Redistributed", currentInfo.Route.Tag.GetValueOrDefault())
                        If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(networkIndex).AllLinksCount = 0 Then
                            router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(networkIndex)
                        End If
                        currentInfo.Redistributed = False
                        newRoutes = True
                        rejectedRoutes = True
                    End If
                Next

                ' QUERY goes out before UPDATE, and only when something was withdrawn. Pure
                ' additions send just an UPDATE, and nothing is sent when no record changed.
                If newRoutes = True Then
                    If rejectedRoutes = True Then
                        BroadcastEigrpPacket3(router, "QUERY", True)
                    End If
                    BroadcastEigrpPacket3(router, "UPDATE", True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a route entering the routing table from another source. It acts only when EIGRP
    ''' redistributes and the route's protocol is covered by the redistribute command, or when the
    ''' route is connected ("C"). Metrics come from the command's metric, else its default metric,
    ''' else the source metric1. A named route map decides admission, and every route passing the
    ''' zero-metric check is recorded under that map name so ApplyRouteMapRedistribution can revisit
    ''' it.
    ''' </summary>
    Public Sub OnExternalRouteAdded(ByRef router As nsEngine.Global.router_type, ByVal asIndex As Integer, ByRef routeUpdate As nsEngine.Global.routing_table_mail_type, Optional ByVal notify As Boolean = True)
        Try
            ' Check if this is an already redistributed route with its metric, or new one
            If IsAsIndexValid(router, asIndex) Then
                If nsEngine.RouteRedistribution.IsRoutingProtocolRedistributing(router, "EIGRP") = True Then
                    Dim redistributeCommand As nsEngine.Global.Redistribute_Command_TYPE = nsEngine.RouteRedistribution.GetRoutingProtocolRedistributing(router, "EIGRP")
                    If nsEngine.RouteRedistribution.IsRedistributingForProtocol(redistributeCommand, routeUpdate.Protocol) OrElse routeUpdate.Protocol = "C" Then
                        ' It is redistributing for this protocol - Check the metric
                        Dim allowRoute As Boolean = True
                        Dim redistributedRoute As New RouteEntry
                        If String.IsNullOrEmpty(routeUpdate.next_hop) = False Then
                            redistributedRoute.LearnedFromAddress = New nsEngine.IPv4Address(routeUpdate.next_hop)
                            redistributedRoute.NextHopAddress = New nsEngine.IPv4Address(routeUpdate.next_hop)
                        End If
                        redistributedRoute.OutInterfaceName = routeUpdate.outgoing_interface
                        redistributedRoute.NetworkAddress = New nsEngine.IPv4Subnet(routeUpdate.route, nsEngine.ip_routines.Return_Subnet_Slash(routeUpdate.Mask))
                        redistributedRoute.Tag = routeUpdate.Tag
                        redistributedRoute.Metric = routeUpdate.metric1
                        If String.IsNullOrEmpty(redistributeCommand.metric) = False Then
                            ' Split() with no arguments splits on whitespace. Exactly five fields
                            ' are required, read as metric, delay, reliability, load and MTU:
                            ' "10000 100 255 1 1500" sets Metric 10000, Delay 100, Reliability
                            ' 255, Load 1 and Mtu 1500. Any other field count leaves metric1 in
                            ' Metric, and a non-numeric field throws and is logged by the Catch.
                            Dim metrics() As String = redistributeCommand.metric.Split()
                            If metrics.Length = 5 Then
                                redistributedRoute.Metric = Integer.Parse(metrics(0))
                                redistributedRoute.Delay = Integer.Parse(metrics(1))
                                redistributedRoute.Reliability = Integer.Parse(metrics(2))
                                redistributedRoute.Load = Integer.Parse(metrics(3))
                                redistributedRoute.Mtu = Integer.Parse(metrics(4))
                            End If
                        ElseIf String.IsNullOrEmpty(redistributeCommand.Default_Metric) = False Then
                            Dim metrics() As String = redistributeCommand.Default_Metric.Split()
                            If metrics.Length = 5 Then
                                redistributedRoute.Metric = Integer.Parse(metrics(0))
                                redistributedRoute.Delay = Integer.Parse(metrics(1))
                                redistributedRoute.Reliability = Integer.Parse(metrics(2))
                                redistributedRoute.Load = Integer.Parse(metrics(3))
                                redistributedRoute.Mtu = Integer.Parse(metrics(4))
                            End If
                        End If
                        If String.IsNullOrEmpty(redistributeCommand.Route_Map) = False Then
                            Dim routeMap As RouteFilters.RouteMap = RouteFilters.RouteMapLookup.FindByName(router.RouteMaps, redistributeCommand.Route_Map)
                            ' A named route map that cannot be found rejects the route; the route
                            ' is still recorded below as not redistributed.
                            allowRoute = False
                            If routeMap IsNot Nothing Then
                                allowRoute = routeMap.ApplyToUpdate(redistributedRoute)
                            End If
                        End If
                        ' A route whose five values are all zero is dropped before tracking, so
                        ' ApplyRouteMapRedistribution will not revisit it either.
                        If (redistributedRoute.Metric = 0 AndAlso redistributedRoute.Delay = 0 AndAlso redistributedRoute.Reliability = 0 AndAlso redistributedRoute.Load = 0 AndAlso redistributedRoute.Mtu = 0) Then
                            Return
                        End If
                        Dim subnetSlash As Short = CShort(routeUpdate.Mask)
                        Dim subnetMask As String = nsEngine.ip_routines.Return_Dotted_Subnet(subnetSlash)
                        Dim routeTag As Integer
                        If redistributedRoute.Tag.HasValue Then
                            routeTag = redistributedRoute.Tag.Value
                        End If
                        ' Tracking is keyed by route map name and then by the RouteEntry. The
                        ' record keeps the allow result as its starting Redistributed state, which
                        ' ApplyRouteMapRedistribution later compares with fresh map results.
                        If String.IsNullOrEmpty(redistributeCommand.Route_Map) = False Then
                            If router.EigrpRouteMapRedistribution.ContainsKey(redistributeCommand.Route_Map) = False Then
                                router.EigrpRouteMapRedistribution.Add(redistributeCommand.Route_Map, New RedistributionBucket)
                            End If
                            router.EigrpRouteMapRedistribution.Item(redistributeCommand.Route_Map).Routes.Add(redistributedRoute, New RedistributionRecord(redistributedRoute, routeUpdate, allowRoute))
                        End If
                        If allowRoute = True Then
                            AddRouteToEigrpTopologyTable(router, routeUpdate.outgoing_interface_number, asIndex, "Redistributed", "External", "0.0.0.0", redistributedRoute.Delay, redistributedRoute.Metric, redistributedRoute.Mtu, 0, redistributedRoute.Reliability, redistributedRoute.Load, routeUpdate.route, subnetMask, nsEngine.Common.ConvertSubnetMaskToWildcardMask(subnetMask), routeUpdate.AS_Number, CStr(routeUpdate.originating_router), routeUpdate.metric1, routeUpdate.Protocol, routeTag)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::EigrpExternalRouteAddedAS()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Undoes OnExternalRouteAdded for a route leaving the routing table, under the same
    ''' redistribute and protocol checks. It rebuilds the same RouteEntry key to drop the route's
    ''' tracking record. It then withdraws the redistributed link through the route's outgoing
    ''' interface and deletes the topology entry once no links remain.
    ''' </summary>
    Public Sub OnExternalRouteLost(ByRef router As nsEngine.Global.router_type, ByVal asIndex As Integer, ByRef routeUpdate As nsEngine.Global.routing_table_mail_type, Optional ByVal notify As Boolean = True)
        Try
            ' Check if this is an already redistributed route with its metric, or new one
            If IsAsIndexValid(router, asIndex) Then
                If nsEngine.RouteRedistribution.IsRoutingProtocolRedistributing(router, "EIGRP") = True Then
                    Dim redistributeCommand As nsEngine.Global.Redistribute_Command_TYPE = nsEngine.RouteRedistribution.GetRoutingProtocolRedistributing(router, "EIGRP")
                    If nsEngine.RouteRedistribution.IsRedistributingForProtocol(redistributeCommand, routeUpdate.Protocol) OrElse routeUpdate.Protocol = "C" Then
                        ' It is redistributing for this protocol - Check the metric
                        Dim redistributedRoute As New RouteEntry
                        If String.IsNullOrEmpty(routeUpdate.next_hop) = False Then
                            redistributedRoute.LearnedFromAddress = New nsEngine.IPv4Address(routeUpdate.next_hop)
                            redistributedRoute.NextHopAddress = New nsEngine.IPv4Address(routeUpdate.next_hop)
                        End If
                        redistributedRoute.OutInterfaceName = routeUpdate.outgoing_interface
                        redistributedRoute.NetworkAddress = New nsEngine.IPv4Subnet(routeUpdate.route, nsEngine.ip_routines.Return_Subnet_Slash(routeUpdate.Mask))
                        redistributedRoute.Tag = routeUpdate.Tag
                        redistributedRoute.Metric = routeUpdate.metric1
                        ' The route map's result is not used for any decision here; the route is
                        ' withdrawn whether or not the map would accept it.
                        If String.IsNullOrEmpty(redistributeCommand.Route_Map) = False Then
                            Dim routeMap As RouteFilters.RouteMap = RouteFilters.RouteMapLookup.FindByName(router.RouteMaps, redistributeCommand.Route_Map)
                            If routeMap IsNot Nothing Then
                                routeMap.ApplyToUpdate(redistributedRoute)
                            End If
                        End If
                        Dim subnetSlash As Short = CShort(routeUpdate.Mask)
                        Dim subnetMask As String = nsEngine.ip_routines.Return_Dotted_Subnet(subnetSlash)
                        Dim routeTag As Integer
                        If redistributedRoute.Tag.HasValue Then
                            routeTag = redistributedRoute.Tag.Value
                        End If
                        Dim currentSubnetIndex As Integer = GetIndexOfEigrpTopologyRoute(router, asIndex, routeUpdate.route, subnetMask)
                        ' The tracking entry is dropped whether or not the route is present in
                        ' the topology table.
                        If String.IsNullOrEmpty(redistributeCommand.Route_Map) = False Then
                            If router.EigrpRouteMapRedistribution.ContainsKey(redistributeCommand.Route_Map) = True Then
                                If router.EigrpRouteMapRedistribution.Item(redistributeCommand.Route_Map).Routes.ContainsKey(redistributedRoute) = True Then
                                    ' The element has been previously rejected - remove it from the tracking list
                                    router.EigrpRouteMapRedistribution.Item(redistributeCommand.Route_Map).Routes.Remove(redistributedRoute)
                                End If
                            End If
                        End If
                        If currentSubnetIndex <> -1 Then
                            'Unregistration
                            ' Try to find another path that can reach this destination (instead of just deleting it)
                            router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(currentSubnetIndex).UpdateLink("0.0.0.0", routeUpdate.outgoing_interface, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, 0, nsEngine.Common.LONGMAX, nsEngine.Common.LONGMAX, "Redistributed", routeTag)
                            ' Any other links on the entry keep it in the table; only an entry
                            ' left with no links is removed.
                            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(currentSubnetIndex).AllLinksCount = 0 Then
                                router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(currentSubnetIndex)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::EigrpExternalRouteLostAS()", ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Groups one AS's topology routes by classful network. Each key is get_classful_network of a
    ''' route's network, and each value holds that network's route indexes. The first index is
    ''' stored as an Integer and later ones are appended as text, so routes 0, 4 and 9 in one
    ''' classful network give "0:4:9". Returns Nothing when the AS index is invalid, the route list
    ''' is Nothing or an exception occurs, which callers check for.
    ''' </summary>
    Private Function BuildClassfulRouteTable(ByRef router As nsEngine.Global.router_type, ByVal asIndex As Integer, Optional ByVal connectedOnly As Boolean = False, Optional ByVal internalOnly As Boolean = True) As System.Collections.Hashtable
        Dim classfulRoutes As System.Collections.Hashtable = Nothing
        Dim routeIndex As Integer
        Dim classfulNetwork As String

        Try
            If IsAsIndexValid(router, asIndex) = True Then
                If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes IsNot Nothing Then

                    ' The capacity is only a sizing hint of 101 slots per configured AS.
                    classfulRoutes = New System.Collections.Hashtable(101 * router.rtr.eigrp_AS.Count)
                    For routeIndex = 0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1
                        ' Not A Or (A And B) equals Not A Or B, so each filter applies only when
                        ' its flag is set: connectedOnly keeps hop-count-0 routes, and
                        ' internalOnly drops external ones.
                        If Not connectedOnly Or (connectedOnly And router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).HopCount = 0) Then
                            If Not internalOnly Or (internalOnly And Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).IsExternal) Then
                                Dim network As String = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).network
                                classfulNetwork = nsEngine.ip_routines.get_classful_network(network)
                                If classfulRoutes.Contains(classfulNetwork) = False Then
                                    classfulRoutes.Add(classfulNetwork, routeIndex)
                                Else
                                    classfulRoutes.Item(classfulNetwork) = classfulRoutes.Item(classfulNetwork).ToString() & ":" & CStr(routeIndex)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::GetHashTableOfEigrpRoutes()", ex.ToString())
        End Try

        Return classfulRoutes
    End Function

    ''' <summary>
    ''' Decides passive state from a comma-separated interface list and a per-AS default. A listed
    ''' interface takes the opposite of the default: passive when the default is Disabled, active
    ''' when it is Enabled. An unlisted interface is passive only when the default is Enabled, so a
    ''' default of Enabled with list "Fa0/0,Fa0/1" makes those two active and every other interface
    ''' passive.
    ''' </summary>
    Public Function IsEigrpInterfacePassive(ByRef router As nsEngine.Global.router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer) As Boolean
        Try
            Dim interfaceName As String
            If router.rtr.eigrp_Passive_interfaces(asIndex) IsNot Nothing Then
                ' Names are compared exactly against interface_name_pretty, with no trimming, so a
                ' space after a comma becomes part of the next name.
                Dim passiveInterfaces As String() = router.rtr.eigrp_Passive_interfaces(asIndex).Split(New [Char]() {","c})
                For Each interfaceName In passiveInterfaces
                    If interfaceName = router.interface(interfaceIndex).interface_name_pretty Then
                        Return router.rtr.eigrp_passive_interface_default(asIndex) = Global.Api.PassiveDefault.Disabled
                    End If
                Next
            End If
            Return router.rtr.eigrp_passive_interface_default(asIndex) = Global.Api.PassiveDefault.Enabled
        Catch ex As Exception
            nsEngine.Global.LogError(ex.ToString(), "IsEigrpInterfacePassive()")
        End Try

        ' Reached only after an exception, which is logged; the interface is then reported as not
        ' passive.
        Return False
    End Function

#End Region

End Module
End Namespace
