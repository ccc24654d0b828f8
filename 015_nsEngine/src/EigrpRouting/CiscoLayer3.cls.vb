Namespace EigrpRouting
Partial Friend Module EigrpFunctions
#Region "Module constants"
    ''' <summary>
    ''' Default EIGRP hello interval in seconds.
    ''' </summary>
    Private Const DefaultHelloInterval As Integer = 5
    ''' <summary>
    ''' Default weight of a metric component.
    ''' </summary>
    Private Const DefaultMetricWeight As Integer = 1
    ''' <summary>
    ''' Maximum reliability value.
    ''' </summary>
    Private Const MaxReliability As Integer = 255
    ''' <summary>
    ''' Default value of a disabled flag.
    ''' </summary>
    Private Const DefaultDisabledFlag As Boolean = False
#End Region

    ''' <summary>
    ''' Set default values for the EIGRP packet parameters.
    ''' </summary>
    ''' <param name="parameters">EIGRP packet parameters.</param>
    Public Sub SetDefaultParameters(ByRef parameters As nsEngine.global.EigrpPacketParameters)
        ' These weights reduce CalculateEigrpMetric to 256 * (bandwidth + delay).
        parameters.mK1 = DefaultMetricWeight
        parameters.mK2 = 0
        parameters.mK3 = DefaultMetricWeight
        parameters.mK4 = 0
        parameters.mK5 = 0
        ' 15 seconds is three times DefaultHelloInterval.
        parameters.mHoldTime = 15
    End Sub

    ''' <summary>
    ''' Set values for EIGRP cached data for specific interface.
    ''' </summary>
    ''' <param name="cachedData">EIGRP cached data for specific interface.</param>
    Public Sub ResetInterfaceCache(ByRef cachedData As nsEngine.global.EigrpInterfaceCachedData)
        cachedData.mEigrpNetworkAndMask = ""
        cachedData.mEigrpNetworkIndex = -1
        cachedData.mEverChecked = False
        cachedData.mInterfaceIPAddress = ""
        cachedData.mLastResult = False
    End Sub

    ''' <summary>
    ''' Set the default EIGRP values of an interface for the given EIGRP AS index.
    ''' </summary>
    ''' <param name="interfaceData">Interface type variables.</param>
    ''' <param name="asIndex">EIGRP AS index.</param>
    Friend Sub InitializeInterfaceState(ByRef interfaceData As nsEngine.global.int_type, ByVal asIndex As Integer)
        ' Every per-AS array on the interface must already have an element at asIndex. Split
        ' horizon and next-hop-self start on.
        interfaceData.eigrp_running(asIndex) = False
        interfaceData.eigrp_split_horizons(asIndex) = True
        interfaceData.eigrp_next_hop_self(asIndex) = True
        interfaceData.eigrp_ip_hello_interval(asIndex) = DefaultHelloInterval
        interfaceData.EigrpLastHello(asIndex) = 0
        interfaceData.EigrpTraffic(asIndex) = New TrafficCounters()
    End Sub

    ''' <summary>
    ''' Check if EIGRP AS list is not empty and existing AS ID valid.
    ''' </summary>
    ''' <param name="router">General router variables.</param>
    ''' <param name="asIndex">EIGRP AS index.</param>
    ''' <returns>True if the index is valid.</returns>
    Public Function IsAsIndexValid(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer) As Boolean
        Try
            ' Valid indexes run from 0 to Count - 1, and a missing AS list yields False. The
            ' per-AS neighbor and topology lists are not checked.
            If (router.rtr.eigrp_AS IsNot Nothing) AndAlso (asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count) Then Return True
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::IsEigrpASIndexValid()", ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Calculates new EIGRP metric for route.
    ''' </summary>
    ''' <param name="k1">K1 constant.</param>
    ''' <param name="k2">K2 constant.</param>
    ''' <param name="k3">K3 constant.</param>
    ''' <param name="k4">K4 constant.</param>
    ''' <param name="k5">K5 constant.</param>
    ''' <param name="bandwidth">Bandwidth.</param>
    ''' <param name="load">Load.</param>
    ''' <param name="delay">Delay.</param>
    ''' <param name="reliability">Reliability.</param>
    ''' <returns>The composite metric, or 2147483468 in case of failure.</returns>
    Public Function CalculateEigrpMetric(ByVal k1 As Integer, ByVal k2 As Integer, ByVal k3 As Integer, ByVal k4 As Integer, ByVal k5 As Integer, ByVal bandwidth As Integer, ByVal load As Integer, ByVal delay As Integer, ByVal reliability As Integer) As Integer
        Dim metric As Integer
        Try
            ' A load of 256 would make the K2 divisor 256 - load zero; clamping to 255 leaves a
            ' divisor of 1.
            If load = 256 Then load = 255
            ' A zero sum would make the K5 division below divide by zero. Reliability is forced to
            ' 255 and k4 to 0, since both assignments belong to the single-line If.
            If reliability + k4 = 0 Then reliability = MaxReliability : k4 = 0
            Dim reliabilityFactor As Double
            If k5 = 0 Then
                reliabilityFactor = 1
            Else
                reliabilityFactor = k5 / (reliability + k4)
            End If
            ' With the default weights (K1 = K3 = 1, K2 = K5 = 0) this reduces to 256 * (bandwidth
            ' + delay). For example, bandwidth 6476 and delay 2000 give 256 * 8476 = 2,169,856.
            ' The division makes the expression a Double, and a result beyond Integer range throws
            ' on assignment, so the catch returns 2147483468.
            metric = 256 * (k1 * bandwidth + (k2 * bandwidth) / (256 - load) + k3 * delay * reliabilityFactor)
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("CalculateEigrpMetric(...)", ex.ToString)
            Return nsEngine.Common.LONGMAX
        End Try
        Return metric
    End Function

    ''' <summary>
    ''' Get EIGRP delay for interface, which is the interface delay divided by 10.
    ''' </summary>
    ''' <param name="router">General router type variables.</param>
    ''' <param name="interfaceIndex">Interface identification.</param>
    ''' <returns>
    ''' The EIGRP delay, or 2147483468 if failed to get EIGRP delay for given interface.
    ''' </returns>
    Public Function GetEigrpDelayForInterface2(ByRef router As nsEngine.global.router_type, ByVal interfaceIndex As Integer) As Integer
        Try
            ' The quotient is rounded to the nearest Integer on return, with halves going to even.
            ' A Delay of 1005 gives 100.5 and returns 100; a Delay of 1015 returns 102.
            Return router.interface(interfaceIndex).Delay / 10
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("GetEigrpDelayForInterface(...)", ex.ToString)
            Return nsEngine.Common.LONGMAX
        End Try
    End Function

    ''' <summary>
    ''' Get EIGRP bandwidth cost for interface.
    ''' </summary>
    ''' <param name="router">General router type variables.</param>
    ''' <param name="interfaceIndex">Interface identification.</param>
    ''' <returns>
    ''' 10,000,000 divided by the interface bandwidth, at least 1; 1 for a loopback interface without bandwidth
    ''' OR in case of failure
    ''' 2147483468.
    ''' </returns>
    Public Function GetEigrpBandwidthCostForInterface(ByRef router As nsEngine.global.router_type, ByVal interfaceIndex As Integer) As Integer
        Try
            ' A name whose first letter is "l" with an empty Bandwidth string is taken as a
            ' loopback and costs 1. And evaluates both sides, so Bandwidth is read for every
            ' interface.
            If Left$(LCase$(router.interface(interfaceIndex).interface_name_pretty), 1) = "l" And router.interface(interfaceIndex).Bandwidth = "" Then Return 1
            ' Fix truncates, and Math.Max keeps the cost at least 1 for bandwidths above
            ' 10,000,000. For example, bandwidth 1544 gives 10,000,000 / 1544 = 6476.68, so 6476.
            ' A bandwidth of 0 makes the quotient infinite, the conversion throws and 2147483468
            ' is returned.
            Return Math.Max(1, CInt(Fix(10000000 / nsEngine.TrafficFunctions.GetBandwidthByInterface(router, interfaceIndex))))
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("GetEigrpBandwidthCostForInterface(...)", ex.ToString)
            Return nsEngine.Common.LONGMAX
        End Try
    End Function

    ''' <summary>
    ''' Get EIGRP Query packet general content.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <returns>Return EIGRP Query packet or EIGRP Query packet is empty if failure.</returns>
    Public Function GetEigrpQueryPacket2(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer) As nsEngine.global.EigrpPacket
        ' On success the Return leaves before L0. On an error the log runs and the function ends
        ' without a Return, so the caller gets the default value of EigrpPacket.
        On Error GoTo L0
        Return New nsEngine.global.EigrpPacket With {.mOpcode = "QUERY",
                                                     .mAS = router.rtr.eigrp_AS(asIndex).AsNumber,
                                                     .mEigrpVersion = "1.2",
                                                     .mIosVersion = "15.b",
                                                     .mSequence = router.rtr.eigrp_Topology(asIndex).mSequence,
                                                     .mAcknowledge = 0,
                                                     .mEigrpIPVersion = router.rtr.eigrp_AS(asIndex).IpVersion}
L0:
        nsEngine.Common.NetSimLogError("GetEigrpQueryPacket(...)", "")
    End Function

    ''' <summary>
    ''' Get EIGRP Reply packet general content.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <returns>Return EIGRP Reply packet or EIGRP Reply packet is empty if failure.</returns>
    Public Function GetEigrpReplyPacket2(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer) As nsEngine.global.EigrpPacket
        ' Same error path as GetEigrpQueryPacket2: after the log the caller gets the default value
        ' of EigrpPacket.
        On Error GoTo L0
        Return New nsEngine.global.EigrpPacket With {.mOpcode = "REPLY",
                                                     .mAS = router.rtr.eigrp_AS(asIndex).AsNumber,
                                                     .mEigrpVersion = "1.2",
                                                     .mIosVersion = "15.b",
                                                     .mSequence = router.rtr.eigrp_Topology(asIndex).mSequence,
                                                     .mAcknowledge = 0,
                                                     .mEigrpIPVersion = router.rtr.eigrp_AS(asIndex).IpVersion}
L0:
        nsEngine.Common.NetSimLogError("GetEigrpReplyPacket(...)", "")
    End Function

    ''' <summary>
    ''' Get EIGRP neighbor peer count for interface in given EIGRP AS.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="interfaceIndex">Interface identification.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <returns>EIGRP neighbor peer count for interface in given EIGRP AS or 0 in case of failure.</returns>
    Public Function GetEigrpInterfacePeerCount2(ByRef router As nsEngine.global.router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer) As Integer
        Try
            Dim peerCount As Integer = 0
            If (router.rtr.eigrp_AS IsNot Nothing) AndAlso (asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count) Then
                ' A neighbor listed twice on this interface is counted twice. Only eigrp_AS is
                ' bounds-checked, so eigrp_neighbors(asIndex) must exist; an exception there
                ' returns 0.
                For neighborIndex = 0 To router.rtr.eigrp_neighbors(asIndex).Count - 1
                    If router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interfaceIndex = interfaceIndex Then peerCount += 1
                Next
            End If
            Return peerCount
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::GetEigrpInterfacePeerCount()", ex.ToString)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Get EIGRP average round trip time between local router and each neighbor peer for the interface in given EIGRP AS.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="interfaceIndex">Interface identification.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <returns>
    ''' Return average round trip time between local router and each neighbor peer for the interface of certain EIGRP AS.
    ''' OR in case of failure
    ''' 0 will be returned.
    ''' </returns>
    Public Function GetEigrpInterfaceAverageSrtt(ByRef router As nsEngine.global.router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer) As Integer
        Try
            Dim srttTotal As Integer = 0
            Dim peerCount As Integer = 0
            If (router.rtr.eigrp_AS IsNot Nothing) AndAlso (asIndex >= 0 And asIndex < router.rtr.eigrp_AS.Count) Then
                For neighborIndex = 0 To router.rtr.eigrp_neighbors(asIndex).Count - 1
                    If router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interfaceIndex = interfaceIndex Then
                        peerCount += 1
                        srttTotal = srttTotal + router.rtr.eigrp_neighbors(asIndex)(neighborIndex).SRTT
                    End If
                Next
            End If
            ' The average is rounded to the nearest Integer with halves to even, so SRTTs of 10
            ' and 11 give 10. With no matching peers the total stays 0.
            If peerCount > 0 Then srttTotal = srttTotal / peerCount
            Return srttTotal
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::GetEigrpInterfacePeerCount()", ex.ToString)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Get list of EIGRP neighbors who triggered the query for routes.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <returns>List of EIGRP neighbors who triggered the query for routes or empty list if failure.</returns>
    Private Function GetListOfNeighborsForReplies(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer) As IList(Of String)
        Try
            Dim queryOrigins As New List(Of String)
            For routeIndex = 0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1
                ' Collects each distinct QueryOrigin once, in first-seen order. Only Passive
                ' routes that were queried about, whose query did not originate here and that
                ' still await a reply are considered.
                If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).Code = "P" AndAlso router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QuerySent AndAlso Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QueryOriginatedByMe AndAlso Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).ReplySent AndAlso
                   Not queryOrigins.Contains(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QueryOrigin) Then
                    queryOrigins.Add(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QueryOrigin)
                End If
            Next
            Return queryOrigins
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::GetListOfNeighborsForReplies()", ex.ToString)
        End Try
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Get EIGRP routes for Query of all Active routes in Topology table that have not been queried yet.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="asIndex">AS Index.</param>
    ''' <returns>List of EIGRP IP routes for Query, Nothing if there are none or in case of failure.</returns>
    Private Function GetRoutesForEigrpQuery(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer) As nsEngine.global.EigrpIPRoute()
        Try
            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then Return Nothing
            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count > 0 Then
                Dim routeIndex As Integer, linkIndex As Integer
                Dim queryRoutes As nsEngine.global.EigrpIPRoute()
                ReDim queryRoutes(0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1)
                Dim routeCount As Integer = 0
                For routeIndex = 0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1
                    If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).Code = "A" AndAlso Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QuerySent Then
                        ' When the route already has as many links as there are neighbors, each
                        ' neighbor is taken to have one. Only the counts are compared, not which
                        ' neighbors the links belong to.
                        If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).AllLinksCount <> router.rtr.eigrp_neighbors(asIndex).Count Then
                            Dim neighborIndex As Integer
                            For neighborIndex = 0 To router.rtr.eigrp_neighbors(asIndex).Count - 1
                                ' Neighbors with an empty address or interface get no placeholder
                                ' link.
                                If Not nsEngine.Various_Functions.IsStringEmpty(router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address) And Not nsEngine.Various_Functions.IsStringEmpty(router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface) Then
                                    linkIndex = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).GetIndexOfLinkByViaInterfaceAndAddress(router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface, router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address)
                                    If linkIndex = -1 Then
                                        ' A neighbor without a link for this route gets a
                                        ' placeholder link with every metric at 2147483468 and
                                        ' QuerySent set, so each neighbor holds a link for the
                                        ' outstanding query.
                                        Dim newLink As New nsEngine.EigrpRouteLink
                                        newLink.AdvertisedDistance = nsEngine.Common.LONGMAX
                                        newLink.FeasibleDistance = nsEngine.Common.LONGMAX
                                        newLink.Bandwidth = nsEngine.Common.LONGMAX
                                        newLink.Delay = nsEngine.Common.LONGMAX
                                        newLink.HopCount = nsEngine.Common.LONGMAX
                                        newLink.QuerySent = True
                                        newLink.ReportedBandwidth = nsEngine.Common.LONGMAX
                                        newLink.ReportedDelay = nsEngine.Common.LONGMAX
                                        newLink.NextHopAddress = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).NextHop
                                        newLink.ViaInterface = router.rtr.eigrp_neighbors(asIndex)(neighborIndex).interface
                                        newLink.LearnedFromAddress = router.rtr.eigrp_neighbors(asIndex)(neighborIndex).ip_Address
                                        router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).AddLink2(newLink)
                                    End If
                                End If
                            Next
                        End If
                        queryRoutes(routeCount) = ConvertRouteToRouteUdt(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex), True)
                        routeCount += 1
                        ' Setting QuerySent makes later calls skip this route, so each Active
                        ' route is queried once. Calling this method changes the topology even if
                        ' the packet is never sent.
                        router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QuerySent = True
                    End If
                Next
                ' If every route was selected, the full-size array is returned unchanged. If none
                ' was selected, the result is Nothing rather than an empty array.
                If routeCount <> router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count Then
                    If routeCount = 0 Then
                        queryRoutes = Nothing
                    Else
                        ReDim Preserve queryRoutes(0 To routeCount - 1)
                    End If
                End If
                Return queryRoutes
            Else
                Return Nothing
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::GetRoutesForEigrpQuery()", ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get EIGRP routes for Reply for neighbor EIGRP peers who triggered the query for routes.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <param name="queryOrigin">Route's QueryOrigin.</param>
    ''' <returns>EIGRP routes for Reply for neighbor EIGRP peers who triggered the query for routes, Nothing if there are none or in case of failure.</returns>
    Private Function GetRoutesForEigrpReply(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer, ByVal queryOrigin As String) As nsEngine.global.EigrpIPRoute()
        Try
            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then Return Nothing
            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count > 0 Then
                Dim replyRoutes As nsEngine.global.EigrpIPRoute()
                ReDim replyRoutes(0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1)
                Dim routeCount As Integer = 0
                ' Walks the topology from the end because matching routes whose FeasibleDistance
                ' is 2147483468 are removed inside the loop. Counting down keeps the indices of
                ' entries not yet visited valid. The reply array therefore lists routes in reverse
                ' topology order.
                For routeIndex = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1 To 0 Step -1
                    If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).Code = "P" AndAlso Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).ReplySent AndAlso
                       Not router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QueryOriginatedByMe AndAlso queryOrigin = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).QueryOrigin Then
                        replyRoutes(routeCount) = ConvertRouteToRouteUdt(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex), True)
                        routeCount += 1
                        router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).ReplySent = True
                        If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).FeasibleDistance = nsEngine.Common.LONGMAX Then
                            ' The route is removed only after it has been copied into the reply,
                            ' so the reply still carries it while the topology drops it.
                            router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.RemoveAt(routeIndex)
                        End If
                    End If
                Next
                If routeCount <> replyRoutes.Length Then
                    If routeCount = 0 Then
                        replyRoutes = Nothing
                    Else
                        ReDim Preserve replyRoutes(0 To routeCount - 1)
                    End If
                End If
                Return replyRoutes
            Else
                Return Nothing
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::GetRoutesForEigrpReply()", ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get EIGRP routes for Update in given AS; when only new routes are requested they are set to not new.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <param name="onlyNewRoutes">Indicate if only new routes are taken.</param>
    ''' <returns>List of EIGRP IP routes for Update, Nothing if there are none or in case of failure.</returns>
    Public Function GetRoutesForEigrpUpdate(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer, Optional ByVal onlyNewRoutes As Boolean = False) As nsEngine.global.EigrpIPRoute()
        Try
            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes Is Nothing Then Return Nothing
            If router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count > 0 Then
                Dim routeIndex As Integer
                Dim updateRoutes As nsEngine.global.EigrpIPRoute(), selectedCount As Integer = 0
                Dim routeCount As Integer = router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count
                ReDim updateRoutes(0 To routeCount - 1)
                For routeIndex = 0 To router.rtr.eigrp_Topology(asIndex).mEigrpRoutes.Count - 1
                    ' Active routes are never put in an update. Without onlyNewRoutes every other
                    ' route is taken; with it, only routes flagged IsNew.
                    If (Not onlyNewRoutes Or (onlyNewRoutes And router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).IsNew)) AndAlso router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).Code <> "A" Then
                        updateRoutes(selectedCount) = ConvertRouteToRouteUdt(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex), True)
                        selectedCount += 1
                        If onlyNewRoutes Then
                            ' Clearing IsNew here means a route is handed out as new only once. If
                            ' the caller then sends nothing, the route is not offered as new
                            ' again.
                            router.rtr.eigrp_Topology(asIndex).mEigrpRoutes(routeIndex).IsNew = False
                        End If
                    End If
                Next
                If selectedCount <> routeCount Then
                    If selectedCount = 0 Then
                        updateRoutes = Nothing
                    Else
                        ReDim Preserve updateRoutes(0 To selectedCount - 1)
                    End If
                End If
                Return updateRoutes
            Else
                Return Nothing
            End If
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("GetRoutesForEigrpUpdate(...)", ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get EIGRP routes for Update of a given Interface, applying route filtering, summarization, split horizon and next-hop handling.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="interfaceIndex">Interface index.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <param name="routes">EIGRP IP route array.</param>
    ''' <param name="blockChangedRoutes">Indicate if routes that are left out are still sent as unreachable.</param>
    ''' <returns>List of EIGRP IP routes for Update of the interface or Nothing in case of failure.</returns>
    Public Function GetRoutesForEigrpUpdateInterface(ByRef router As nsEngine.global.router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer, ByRef routes As nsEngine.global.EigrpIPRoute(), Optional ByVal blockChangedRoutes As Boolean = False) As nsEngine.global.EigrpIPRoute()
        Dim strDestClassNetwork As String = String.Empty
        Try
            'set next-hop-self
            Dim nextHopSelf As Boolean, filterInterfaceIndex As Integer
            ' For IPv6 the next-hop-self setting and the route filter come from the entry
            ' FindIpv6InterfaceIndex returns. Split horizon, summarization and the advertised
            ' address below still use interfaceIndex itself.
            If router.rtr.eigrp_AS(asIndex).IpVersion = nsEngine.Common.ChecksumMode.IPv4 Then
                nextHopSelf = router.interface(interfaceIndex).eigrp_next_hop_self(asIndex)
                filterInterfaceIndex = interfaceIndex
            Else
                Dim ipv6InterfaceIndex As Integer = FindIpv6InterfaceIndex(router, interfaceIndex)
                nextHopSelf = router.interface(ipv6InterfaceIndex).eigrp_next_hop_self(asIndex)
                filterInterfaceIndex = ipv6InterfaceIndex
            End If

            Dim routeTotal As Integer
            If routes Is Nothing Then routeTotal = 0 Else routeTotal = UBound(routes) + 1
            Dim aNetwork() As String, sMask(2) As String
            ' sMask is indexed by class (0 = A, 1 = B, 2 = C) and is read only when auto-summary
            ' is on.
            If router.rtr.eigrp_auto_summary(asIndex) Then
                ReDim aNetwork(2), sMask(2)
                aNetwork(0) = "10.0.0.0" : sMask(0) = "255.0.0.0"
                aNetwork(1) = "172.16.0.0" : sMask(1) = "255.255.0.0"
                aNetwork(2) = "192.168.1.0" : sMask(2) = "255.255.255.0"
            End If
            Dim updateRoutes As nsEngine.global.EigrpIPRoute() = New nsEngine.global.EigrpIPRoute(routeTotal) {}
            Dim selected As Integer = 0
            For routeIndex As Integer = 0 To routeTotal - 1
                Dim includeRoute As Boolean = False
                If router.rtr.eigrp_AS(asIndex).IsRouteAllowedOnInterface(router.interface(filterInterfaceIndex), routes(routeIndex).mDestination, routes(routeIndex).mDestinationSubnet) Then
                    includeRoute = True
                    ' When the interface summarizes this route, only a route marked
                    ' mLocalIsManualSummary passes. On an interface that does not summarize it,
                    ' manual summaries are dropped and the components pass.
                    If router.rtr.eigrp_summarizing(asIndex) Then
                        If IsInterfaceSummarizingRoute(router, interfaceIndex, asIndex, routes(routeIndex)) Then
                            If Not routes(routeIndex).mLocalIsManualSummary Then includeRoute = False
                        Else
                            If routes(routeIndex).mLocalIsManualSummary Then includeRoute = False
                        End If
                    End If
                    If router.rtr.eigrp_auto_summary(asIndex) And includeRoute And Not routes(routeIndex).mLocalIsManualSummary Then
                        'check if in list, and skip if yes
                        Dim iDestClass As Integer = Asc(nsEngine.ip_routines.Return_Class(routes(routeIndex).mDestination)) - 65
                        Dim iInterfaceClass As Integer = Asc(nsEngine.ip_routines.Return_Class(router.interface(interfaceIndex).ip_Address)) - 65
                        If iDestClass < 0 Or iDestClass > 2 Or iInterfaceClass < 0 Or iInterfaceClass > 2 Then
                            nsEngine.Common.NetSimLogError("Eigrp::GetRoutesForEigrpUpdateInterface()", "Invalid Major Class ID.")
                        Else
                            Dim sameClassNetwork As Boolean = False
                            If iDestClass = iInterfaceClass Then
                                'same net class like the interface, is it the same network?
                                strDestClassNetwork = nsEngine.ip_routines.get_classful_network(routes(routeIndex).mDestination)
                                Dim strInterfaceClassNetwork As String = nsEngine.ip_routines.get_classful_network(router.interface(interfaceIndex).ip_Address)
                                If strDestClassNetwork = strInterfaceClassNetwork And Not nsEngine.Various_Functions.IsStringEmpty(strDestClassNetwork) Then
                                    sameClassNetwork = True
                                End If
                            End If
                            If Not sameClassNetwork Then
                                ' When the classes match, strDestClassNetwork was already set
                                ' above for this route. Otherwise it is computed here, so the
                                ' variable never carries a value left over from an earlier route.
                                If iDestClass <> iInterfaceClass Then strDestClassNetwork = nsEngine.ip_routines.get_classful_network(routes(routeIndex).mDestination)
                                If GetIndexOfRouteInCollection(router.rtr.eigrp_Topology(asIndex).mEigrpRoutes, strDestClassNetwork, sMask(iDestClass)) <> -1 AndAlso Not routes(routeIndex).mLocalViaInterfaces(0) = "Null0" AndAlso (routes(routeIndex).mDestination <> strDestClassNetwork Or routes(routeIndex).mDestinationSubnet <> sMask(iDestClass)) Then includeRoute = False
                            Else
                                'skip connected interface net
                                If routes(routeIndex).mLocalViaInterfaces(0) = "Null0" Then includeRoute = False
                            End If
                        End If
                    End If
                End If

                If includeRoute Then
                    updateRoutes(selected) = routes(routeIndex)
                    'set delay to unreachable if the destination is reached via this interface
                    If router.interface(interfaceIndex).eigrp_split_horizons(asIndex) Then
                        If router.rtr.eigrp_AS(asIndex).IpVersion = nsEngine.Common.ChecksumMode.IPv4 Then
                            ' Split horizon here poisons rather than omits: a route reached
                            ' through this interface is still sent, but with delay 2147483468.
                            If routes(routeIndex).mLocalViaInterfaces.Contains(router.interface(interfaceIndex).interface_name_pretty) Then updateRoutes(selected).mDelay = nsEngine.Common.LONGMAX
                        Else
                            If routes(routeIndex).mLocalViaInterfaces.Contains(router.interface(interfaceIndex).interface_name_pretty) AndAlso updateRoutes(selected).mNextHop <> "0.0.0.0" AndAlso LCase(updateRoutes(selected).mNextHop) <> "connected" AndAlso LCase(updateRoutes(selected).mNextHop) <> "redistributed" Then updateRoutes(selected).mDelay = nsEngine.Common.LONGMAX
                        End If
                    End If
                    'use the interface address as next hop
                    If nextHopSelf OrElse updateRoutes(selected).mNextHop = "0.0.0.0" OrElse LCase$(updateRoutes(selected).mNextHop) = "connected" OrElse LCase$(updateRoutes(selected).mNextHop) = "redistributed" Then
                        If router.rtr.eigrp_AS(asIndex).IpVersion = nsEngine.Common.ChecksumMode.IPv4 Then
                            updateRoutes(selected).mNextHop = router.interface(interfaceIndex).ip_Address
                        Else
                            updateRoutes(selected).mNextHop = router.interface(interfaceIndex).ipv6_link_local
                        End If
                    End If
                    selected += 1
                ElseIf blockChangedRoutes Then
                    'block a route changed to this interface
                    updateRoutes(selected) = routes(routeIndex)

                    ' Routes that the filter or summarization left out are still listed, carrying
                    ' the same unreachable delay 2147483468 used by split horizon.
                    updateRoutes(selected).mDelay = nsEngine.Common.LONGMAX
                    selected += 1
                End If
            Next routeIndex
            If selected <> routeTotal Then
                ReDim Preserve updateRoutes(0 To selected)
            End If
            Return updateRoutes
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("GetRoutesForEigrpUpdateInterface(...)", ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Form EIGRP packet of HELLO, GOODBYE, UPDATE or QUERY type and deliver it for each EIGRP AS.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="packetType">EIGRP packet type.</param>
    ''' <param name="unicast">Indicate if the packet is only sent to known neighbors.</param>
    Public Sub BroadcastEigrpPacket3(ByRef router As nsEngine.global.router_type, ByVal packetType As String, Optional ByVal unicast As Boolean = False)
        Try
            If router.rtr.eigrp_AS Is Nothing Then Exit Sub
            ' BroadcastEigrpPacketAS catches its own exceptions, so a failure in one AS does not
            ' stop the others.
            For asIndex As Integer = 0 To router.rtr.eigrp_AS.Count - 1
                BroadcastEigrpPacketAS(router, asIndex, packetType, unicast, "")
            Next
        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::BroadcastEigrpPacket(...)", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Form EIGRP packet of HELLO, GOODBYE, UPDATE or QUERY type and deliver it for EIGRP AS of given AS index.
    ''' </summary>
    ''' <param name="router">Router type variables.</param>
    ''' <param name="asIndex">EIGRP AS identification.</param>
    ''' <param name="packetType">EIGRP packet type.</param>
    ''' <param name="unicast">Indicate if the packet is only sent to known neighbors.</param>
    ''' <param name="unicastNeighbors">Send the Unicast only to neighbor of this list.</param>
    Public Sub BroadcastEigrpPacketAS(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer, ByVal packetType As String, Optional ByVal unicast As Boolean = False, Optional ByVal unicastNeighbors As String = "")
        Try
            If router.rtr.eigrp_AS Is Nothing Then Exit Sub
            ' Indexes past the end are ignored quietly. A negative index throws and is logged by
            ' the catch.
            If asIndex >= router.rtr.eigrp_AS.Count Then Exit Sub ' nothing to do
            ' An IPv6 AS sends nothing until it has a running router id and is enabled. IPv4 AS
            ' entries are not checked here.
            If router.rtr.eigrp_AS(asIndex).IpVersion = nsEngine.Common.ChecksumMode.IPv6 Then
                If router.rtr.eigrp_running_router_id(asIndex) Is Nothing OrElse Not router.rtr.eigrp_AS(asIndex).IsEnabled Then Exit Sub
            End If
            ' And evaluates both sides, so eigrp_neighbors(asIndex) is read even for broadcasts.
            ' This exit comes before GetRoutesForEigrpUpdate, which is where IsNew is otherwise
            ' cleared for updates.
            If unicast And router.rtr.eigrp_neighbors(asIndex).Count = 0 Then
                If packetType = "UPDATE" Then
                    ClearNewRouteFlags(router, asIndex)
                End If
                Exit Sub
            End If

            Dim packet As nsEngine.global.EigrpPacket
            If packetType = "HELLO" Then 'SEND OR ACKNOWLEDGE
                packet = GetEigrpHelloPacket2(router, asIndex)
            ElseIf packetType = "GOODBYE" Then
                packet = GetEigrpGoodbyePacket2(router, asIndex)
            ElseIf packetType = "UPDATE" Then
                packet = GetEigrpUpdatePacket2(router, asIndex)
                ' Taking only new routes clears their IsNew flag, and taking Query routes marks
                ' them QuerySent, before the empty check below. Both changes stay even when
                ' nothing is sent.
                packet.mRoutes = GetRoutesForEigrpUpdate(router, asIndex, True)
            ElseIf packetType = "QUERY" Then
                packet = GetEigrpQueryPacket2(router, asIndex)
                packet.mRoutes = GetRoutesForEigrpQuery(router, asIndex)
            Else
                nsEngine.Common.NetSimLogError("BroadcastEigrpPacketAS(...)", "Unsupported EIGRP packet type.")
                Exit Sub
            End If
            'Special handling if no routes to send
            If packetType = "UPDATE" Then
                ' UPDATE and QUERY go out only with routes. HELLO and GOODBYE are sent without
                ' setting mRoutesCount.
                If packet.mRoutes Is Nothing Then Exit Sub
                packet.mRoutesCount = UBound(packet.mRoutes) + 1
                If packet.mRoutesCount = 0 Then Exit Sub
            End If
            If packetType = "QUERY" Then
                If packet.mRoutes Is Nothing Then Exit Sub
                packet.mRoutesCount = UBound(packet.mRoutes) + 1
                If packet.mRoutesCount = 0 Then Exit Sub
            End If
            BroadcastEigrpPacket2(router, asIndex, packetType, packet, unicast, unicastNeighbors)

        Catch ex As Exception
            nsEngine.Common.NetSimLogError("Eigrp::BroadcastEigrpPacketAS(...)", ex.ToString)
        End Try
    End Sub
End Module
End Namespace
