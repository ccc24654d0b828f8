Namespace nsEngine
    Partial Friend Class OspfArea

        ''' <summary>
        ''' Inter-area routes from the last summary calculation, so that the next one can withdraw
        ''' those that are gone.
        ''' </summary>
        Private mInterAreaRoutes As New OrderedList

#Region "Origination"

        ''' <summary>
        ''' Builds this router's router LSA for the area from the links of every interface that is
        ''' up, leaving out pExcludedInterface (an interface going down). The sequence number goes
        ''' one past that of the LSA it replaces, and the new LSA takes its place in the database.
        ''' </summary>
        Private Function OriginateRouterLsa(ByVal pExcludedInterface As IOspfInterface) As OspfRouterLsa

            Dim lLsa As New OspfRouterLsa
            lLsa.Initialize()
            Dim lHeader As New OspfLsaHeader
            lHeader.Initialize(mMyRouterID.Clone(), mMyRouterID.Clone(), OspfLsaHeader.eOspfLsaType.emRouter)
            If Not mMyRouterLsa Is Nothing Then lHeader.LSSequenceNumber = mMyRouterLsa.LsaHeader.LSSequenceNumber + 1 Else lHeader.LSSequenceNumber = 1
            lLsa.LsaHeader = lHeader

            Dim lIndex As Integer
            For lIndex = 0 To mInterfaces.Count - 1
                Dim lInterface As IOspfInterface = CType(mInterfaces.Item(lIndex), IOspfInterface)
                If (pExcludedInterface Is Nothing OrElse Not pExcludedInterface Is lInterface) _
                    AndAlso lInterface.State <> OspfBaseInterface.eOspfInterfaceState.emDown Then
                    lLsa.AddLinkForInterface(lInterface)
                End If
            Next

            If mDebug.DebugAll Or mDebug.LsaGeneration Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetBuildRouterLsa(mAreaID, mMyRouterID.ToString_Renamed(), lHeader.SequenceNumberToString()))
            End If

            If Not mMyRouterLsa Is Nothing Then mRouterLSAs.Remove(mMyRouterLsa, True)
            mRouterLSAs.Add(lLsa)
            Return lLsa

        End Function

        ''' <summary>
        ''' Builds the network LSA of a segment on which this router is DR: its link state ID is
        ''' the interface address (router ID for version 3), its links are this router and every
        ''' neighbor on the segment. It replaces the one held for the same segment with the next
        ''' sequence number.
        ''' </summary>
        Private Function OriginateNetworkLsa(ByVal pInterface As IOspfInterface) As IOspfLsa

            Dim lLsa As New OspfNetworkLsa
            Dim lHeader As New OspfLsaHeader
            Dim lIsV3 As Boolean = Not TypeOf pInterface.Address Is IPv4Address
            Dim lLsid As IPv4Address
            If lIsV3 Then lLsid = mMyRouterID.Clone() Else lLsid = New IPv4Address(pInterface.Address.ToString_Renamed())
            lHeader.Initialize(lLsid, mMyRouterID.Clone(), OspfLsaHeader.eOspfLsaType.emNetwork)
            lLsa.LsaHeader = lHeader
            lLsa.Mask = pInterface.Mask
            lLsa.InterfaceID = pInterface.InterfaceID
            If lIsV3 Then lLsa.V3Network = New IPv6Address(pInterface.Mask.GetMaskedAddress(pInterface.Address).ToString_Renamed())
            lLsa.AddLinksForInterface(DirectCast(pInterface, OspfBroadcastInterface))

            lHeader.LSSequenceNumber = 1
            Dim lIndex As Integer
            For lIndex = 0 To mNetworkLSAs.Count - 1
                Dim lOld As OspfNetworkLsa = CType(mNetworkLSAs.Item(lIndex), OspfNetworkLsa)
                If lOld.CompareTo(lLsa) = 0 Then
                    lHeader.LSSequenceNumber = lOld.LsaHeader.LSSequenceNumber + 1
                    mNetworkLSAs.RemoveAt(lIndex)
                    Exit For
                End If
            Next
            mNetworkLSAs.Add(lLsa)
            Return lLsa

        End Function

        ''' <summary>
        ''' Builds the summary LSA (type 3, or type 4 for an ASBR) that this router as ABR
        ''' advertises into the area for pRoute: the route's prefix with its metric. A route marked
        ''' for removal gives a poisoned LSA. The summaries this router generates are kept in
        ''' mMySummaries, each new one one sequence number past the one it replaces.
        ''' </summary>
        Private Function OriginateSummaryNetLsa(ByVal pRoute As OspfRoute, ByVal pSummarizingAsbrs As Boolean) As OspfSummaryNetLsa

            Dim lLsa As New OspfSummaryNetLsa
            Dim lHeader As New OspfLsaHeader
            Dim lType As OspfLsaHeader.eOspfLsaType
            If pSummarizingAsbrs Then lType = OspfLsaHeader.eOspfLsaType.emAsbrSummary Else lType = OspfLsaHeader.eOspfLsaType.emSummary
            Dim lAddress As IIPAddress = pRoute.NetworkAddress.Address
            If TypeOf lAddress Is IPv4Address Then
                lHeader.Initialize(New IPv4Address(lAddress.ToString_Renamed()), mMyRouterID.Clone(), lType)
            Else
                lHeader.Initialize(New IPv4Address("0.0.0.0"), mMyRouterID.Clone(), lType)
                lLsa.V3Network = New IPv6Address(lAddress.ToString_Renamed())
            End If
            lLsa.LsaHeader = lHeader
            lLsa.Mask = pRoute.NetworkAddress.Mask
            lLsa.Metric = pRoute.Metric
            lLsa.IsAsbr = pSummarizingAsbrs

            lHeader.LSSequenceNumber = 1
            Dim lIndex As Integer = mMySummaries.IndexOf(lLsa, True)
            If lIndex <> -1 Then
                Dim lOld As OspfSummaryNetLsa = CType(mMySummaries.Item(lIndex), OspfSummaryNetLsa)
                lHeader.LSSequenceNumber = lOld.LsaHeader.LSSequenceNumber + 1
                mMySummaries.RemoveAt(lIndex)
            End If

            If pRoute.IsMarkedForRemoval Then
                lHeader.PoisonLsa()
            Else
                mMySummaries.Add(lLsa)
            End If
            Return lLsa

        End Function

#End Region

#Region "Flooding"

        ''' <summary>
        ''' Sends the queued LSAs in one link state update out of every interface of the area that
        ''' is up and has neighbors, then empties the queue. An LSA is not sent back out of the
        ''' interface it was learned on, unless this router is DR there and so floods it to the
        ''' rest of that segment.
        ''' </summary>
        Private Sub FloodChangedLsas()

            If mFloodList Is Nothing OrElse mFloodList.Count = 0 Then Exit Sub

            Dim lQueued As Collection = mFloodList
            mFloodList = New Collection

            Dim lIndex As Integer
            For lIndex = 0 To mInterfaces.Count - 1
                Dim lInterface As IOspfInterface = CType(mInterfaces.Item(lIndex), IOspfInterface)
                If lInterface.State = OspfBaseInterface.eOspfInterfaceState.emDown _
                    OrElse lInterface.State = OspfBaseInterface.eOspfInterfaceState.emLoopback _
                    OrElse lInterface.NeighborCount = 0 Then Continue For

                Dim lUpdate As New OspfLSUpdate
                lUpdate.Initialize()
                lUpdate.SourceAddress = lInterface.Address
                If TypeOf lInterface.Address Is IPv4Address Then
                    lUpdate.DestinationAddress = New IPv4Address("224.0.0.5")
                Else
                    lUpdate.DestinationAddress = New IPv6Address("FF02::5")
                End If

                Dim lLsaIndex As Integer
                For lLsaIndex = 1 To lQueued.Count
                    Dim lLsa As IOspfLsa = CType(lQueued.Item(lLsaIndex), IOspfLsa)
                    If lLsa.OspfLsaHeader.LsaLearnedOn <> lInterface.Name OrElse lInterface.IsDesignatedRouter() Then
                        lUpdate.LsaList.Add(lLsa)
                    End If
                Next

                If lUpdate.LsaList.Count > 0 Then
                    If mDebug.DebugAll Or mDebug.Flood Then
                        mOutputStream.OutputDebug(OspfDebugMessages.GetSendingLSUpdate(lInterface.Name, lUpdate, CStr(mAreaID)))
                    End If
                    SendPacket(lInterface, lUpdate)
                End If
            Next

        End Sub

#End Region

#Region "Route calculation"

        ''' <summary>
        ''' The topology changed: runs the shortest-path calculation over the router and network
        ''' LSAs with this router as root, takes the routes each reached LSA yields through its
        ''' next hops (networks attached to this router are connected and give none), and reports
        ''' them with the vanished routes marked for removal. The inter-area routes follow.
        ''' </summary>
        Private Sub TreeChangingEventOccured()

            Try
                Dim lNewRoutes As New OrderedList

                If Not mMyRouterLsa Is Nothing Then
                    Dim lCandidates As New Collection
                    Dim lIndex As Integer
                    For lIndex = 0 To mRouterLSAs.Count - 1
                        Dim lLsa As IOspfLsa = CType(mRouterLSAs.Item(lIndex), IOspfLsa)
                        If Not lLsa.OspfLsaHeader.IsPoisoned Then lCandidates.Add(lLsa)
                    Next
                    For lIndex = 0 To mNetworkLSAs.Count - 1
                        Dim lLsa As IOspfLsa = CType(mNetworkLSAs.Item(lIndex), IOspfLsa)
                        If Not lLsa.OspfLsaHeader.IsPoisoned Then lCandidates.Add(lLsa)
                    Next

                    Dim lNodes() As DijkstraNode = Nothing
                    Dim lEdges(,) As Integer = Nothing
                    InitializeTreeData(lNodes, lEdges, lCandidates)

                    Dim lRootID As String = DirectCast(mMyRouterLsa, IDijkstraVertex).ID
                    Dim lRoot As Integer = -1
                    If Not lNodes Is Nothing Then
                        For lIndex = 0 To UBound(lNodes)
                            If lNodes(lIndex).mID_Renamed = lRootID Then lRoot = lIndex : Exit For
                        Next
                    End If

                    If lRoot <> -1 AndAlso CalculateTree(lNodes, lEdges, lRoot) Then
                        CalculateNextHops(mParents, mTreeNodes, mTreeNodesCount, mNextHops)
                        mCalculations += 1
                        If mDebug.DebugAll Or mDebug.Tree Then DebugTreeNodes(mTreeNodes, mTreeNodesCount)
                        If mDebug.DebugAll Or mDebug.Spf Then DebugNextHops(mNextHops)

                        For lIndex = 0 To mTreeNodesCount - 1
                            If lIndex = lRoot OrElse mDistances(lIndex) >= Common.LONGMAX Then Continue For
                            For Each lNextHop As IIPAddress In mNextHops(lIndex)
                                If lNextHop Is Nothing Then Continue For
                                Dim lRoutes As UnorderedList = mTreeNodes(lIndex).mLsa.GetRoutes(mDistances(lIndex), lNextHop, GetOutInterfaceName(lNextHop))
                                Dim lRouteIndex As Integer
                                For lRouteIndex = 0 To lRoutes.Count - 1
                                    Dim lRoute As OspfRoute = CType(lRoutes.Item(lRouteIndex), OspfRoute)
                                    If Not IsRouteListed(lNewRoutes, lRoute) Then lNewRoutes.Add(lRoute)
                                Next
                            Next
                        Next
                    End If
                End If

                Dim lUpdate As OrderedList = WithWithdrawals(mRoutes, lNewRoutes)
                mRoutes = lNewRoutes
                If mDebug.DebugAll Or mDebug.Spf Then DebugCalculatedRoutes(mRoutes)
                If lUpdate.Count > 0 AndAlso Not mCallback Is Nothing Then mCallback.UpdateRoutes(Me, lUpdate)

                CalculateSummaryRoutes()

            Catch ex As Exception
                Common.NetSimLogError("OspfArea::TreeChangingEventOccured()", ex.ToString())
            End Try

        End Sub

        ''' <summary>
        ''' Inter-area routes: each summary LSA of another router whose advertising router the last
        ''' tree reaches gives a route at the cost to that router plus the summary metric, through
        ''' the next hop towards it. Routes gone since the last calculation are reported withdrawn.
        ''' </summary>
        Private Sub CalculateSummaryRoutes()

            Try
                Dim lNewRoutes As New OrderedList
                Dim lIndex As Integer

                If Not mMyRouterID Is Nothing AndAlso mTreeNodesCount > 0 Then
                    For lIndex = 0 To mSummaryLSAs.Count - 1
                        Dim lSummary As OspfSummaryNetLsa = CType(mSummaryLSAs.Item(lIndex), OspfSummaryNetLsa)
                        If lSummary.LsaHeader.IsPoisoned Then Continue For
                        If lSummary.LsaHeader.AdvertisingRouter.CompareTo(mMyRouterID) = 0 Then Continue For
                        Dim lCost As Integer = GetSummaryCostToNode(lSummary)
                        If lCost >= Common.LONGMAX Then Continue For
                        Dim lNextHop As IIPAddress = GetSummaryNextHop(lSummary)
                        If lNextHop Is Nothing Then Continue For
                        Dim lRoutes As UnorderedList = DirectCast(lSummary, IOspfRouteProvider).GetRoutes(lCost, lNextHop, GetOutInterfaceName(lNextHop))
                        Dim lRouteIndex As Integer
                        For lRouteIndex = 0 To lRoutes.Count - 1
                            Dim lRoute As OspfRoute = CType(lRoutes.Item(lRouteIndex), OspfRoute)
                            Dim lListed As Integer = IndexOfRoute(lNewRoutes, lRoute)
                            If lListed = -1 Then
                                lNewRoutes.Add(lRoute)
                            ElseIf CType(lNewRoutes.Item(lListed), OspfRoute).Metric > lRoute.Metric Then
                                lNewRoutes.RemoveAt(lListed)
                                lNewRoutes.Add(lRoute)
                            End If
                        Next
                    Next
                End If

                Dim lUpdate As OrderedList = WithWithdrawals(mInterAreaRoutes, lNewRoutes)
                mInterAreaRoutes = lNewRoutes
                If lUpdate.Count > 0 AndAlso Not mCallback Is Nothing Then mCallback.UpdateRoutes(Me, lUpdate)

            Catch ex As Exception
                Common.NetSimLogError("OspfArea::CalculateSummaryRoutes()", ex.ToString())
            End Try

        End Sub

        ''' <summary>
        ''' The new routes plus, marked for removal, copies of the old routes whose prefix and
        ''' outgoing interface no new route has.
        ''' </summary>
        Friend Shared Function WithWithdrawals(ByVal pOldRoutes As OrderedList, ByVal pNewRoutes As OrderedList) As OrderedList
            Dim lResult As New OrderedList
            Dim lIndex As Integer
            For lIndex = 0 To pNewRoutes.Count - 1
                Dim lRoute As OspfRoute = CType(pNewRoutes.Item(lIndex), OspfRoute)
                lResult.Add(lRoute)
            Next
            For lIndex = 0 To pOldRoutes.Count - 1
                Dim lOld As OspfRoute = CType(pOldRoutes.Item(lIndex), OspfRoute)
                If IndexOfRoute(pNewRoutes, lOld) = -1 Then
                    Dim lGone As OspfRoute = lOld.Clone()
                    lGone.MarkForRemoval()
                    lResult.Add(lGone)
                End If
            Next
            Return lResult
        End Function

        Friend Shared Function IndexOfRoute(ByVal pRoutes As OrderedList, ByVal pRoute As OspfRoute) As Integer
            Dim lIndex As Integer
            For lIndex = 0 To pRoutes.Count - 1
                Dim lRoute As OspfRoute = CType(pRoutes.Item(lIndex), OspfRoute)
                If lRoute.NetworkAddress.CompareTo(pRoute.NetworkAddress) = 0 AndAlso lRoute.OutInterfaceName = pRoute.OutInterfaceName Then Return lIndex
            Next
            Return -1
        End Function

        Private Function IsRouteListed(ByVal pRoutes As OrderedList, ByVal pRoute As OspfRoute) As Boolean
            Dim lIndex As Integer
            For lIndex = 0 To pRoutes.Count - 1
                Dim lRoute As OspfRoute = CType(pRoutes.Item(lIndex), OspfRoute)
                If lRoute.NetworkAddress.CompareTo(pRoute.NetworkAddress) = 0 AndAlso lRoute.OutInterfaceName = pRoute.OutInterfaceName _
                    AndAlso lRoute.NextHopAddress.ToString_Renamed() = pRoute.NextHopAddress.ToString_Renamed() Then Return True
            Next
            Return False
        End Function

#End Region

    End Class
End Namespace
