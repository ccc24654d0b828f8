Namespace nsEngine
    Partial Friend Class OspfProcess

        ''' <summary>
        ''' Floods external LSAs out of every interface of an area, as for a neighbor's request.
        ''' </summary>
        Private Sub FloodExternalLsaListOutArea(pArea As OspfArea, pLsaList As Collection)
            IOspfAreaEventHandler_SendRequestedExternalLsas(pArea, pLsaList)
        End Sub

        ''' <summary>
        ''' External routes: every AS-external LSA of another router, and every NSSA-external LSA
        ''' of an area, whose advertising router (ASBR) is reachable gives a route through the next
        ''' hop towards that router, at the cheapest cost over the areas, directly or through an
        ''' ASBR summary. The routes gone since the last calculation are withdrawn.
        ''' </summary>
        Private Sub CalculateExternalRoutes()

            Try
                Dim lNewRoutes As New OrderedList
                Dim lIndex As Integer

                For lIndex = 0 To mExternalLSAs.Count - 1
                    AddExternalRoutes(lNewRoutes, CType(mExternalLSAs.Item(lIndex), OspfExternalLsa), Nothing)
                Next
                For Each lArea As OspfArea In AllAreas()
                    For lIndex = 0 To lArea.ExternalLsas.Count - 1
                        AddExternalRoutes(lNewRoutes, CType(lArea.ExternalLsas.Item(lIndex), OspfExternalLsa), lArea)
                    Next
                Next

                Dim lChanged As OrderedList = OspfArea.WithWithdrawals(mExternalRoutes, lNewRoutes)
                mExternalRoutes = lNewRoutes
                If lChanged.Count > 0 Then UpdateExternalRoutes(lChanged)

            Catch ex As Exception
                Common.NetSimLogError("OspfProcess::CalculateExternalRoutes()", ex.ToString())
            End Try

        End Sub

        ''' <summary>
        ''' Adds the route of one external LSA: pArea is the NSSA that holds a type 7 LSA, Nothing
        ''' for a type 5 LSA, which may be reached through any area.
        ''' </summary>
        Private Sub AddExternalRoutes(pRoutes As OrderedList, pLsa As OspfExternalLsa, pArea As OspfArea)

            If pLsa.LsaHeader.IsPoisoned Then Exit Sub
            If mRouterID IsNot Nothing AndAlso pLsa.LsaHeader.AdvertisingRouter.CompareTo(mRouterID) = 0 Then Exit Sub

            Dim lBestCost As Integer = Common.LONGMAX
            Dim lBestHop As IIPAddress = Nothing
            Dim lAreas As List(Of OspfArea)
            If pArea Is Nothing Then lAreas = AllAreas() Else lAreas = New List(Of OspfArea)({pArea})

            For Each lArea As OspfArea In lAreas
                Dim lCost As Integer = lArea.GetCostToNode(pLsa.LsaHeader.AdvertisingRouter)
                Dim lHop As IIPAddress = Nothing
                If lCost < Common.LONGMAX Then lHop = lArea.GetNextHop(pLsa.LsaHeader.AdvertisingRouter)
                If lHop Is Nothing Then
                    ' Not in the area's tree: through an ASBR summary of an ABR in that area.
                    Dim lIndex As Integer
                    For lIndex = 0 To lArea.AsbSummaryLsas.Count - 1
                        Dim lSummary As OspfSummaryNetLsa = CType(lArea.AsbSummaryLsas.Item(lIndex), OspfSummaryNetLsa)
                        If lSummary.LsaHeader.IsPoisoned OrElse lSummary.LsaHeader.LSID.CompareTo(pLsa.LsaHeader.AdvertisingRouter) <> 0 Then Continue For
                        Dim lToAbr As Integer = lArea.GetCostToNode(lSummary.LsaHeader.AdvertisingRouter)
                        If lToAbr >= Common.LONGMAX - lSummary.Metric Then Continue For
                        Dim lAbrHop As IIPAddress = lArea.GetNextHop(lSummary.LsaHeader.AdvertisingRouter)
                        If lAbrHop IsNot Nothing AndAlso (lHop Is Nothing OrElse lToAbr + lSummary.Metric < lCost) Then
                            lCost = lToAbr + lSummary.Metric
                            lHop = lAbrHop
                        End If
                    Next
                End If
                If lHop IsNot Nothing AndAlso (lBestHop Is Nothing OrElse lCost < lBestCost) Then
                    lBestCost = lCost
                    lBestHop = lHop
                End If
            Next

            If lBestHop Is Nothing Then Exit Sub

            Dim lRoutes As UnorderedList = DirectCast(pLsa, IOspfRouteProvider).GetRoutes(lBestCost, lBestHop, GetOutInterfaceName(lBestHop))
            Dim lRouteIndex As Integer
            For lRouteIndex = 0 To lRoutes.Count - 1
                Dim lRoute As OspfRoute = CType(lRoutes.Item(lRouteIndex), OspfRoute)
                Dim lListed As Integer = OspfArea.IndexOfRoute(pRoutes, lRoute)
                If lListed = -1 Then
                    pRoutes.Add(lRoute)
                Else
                    ' Of two routes to one prefix the lower type, then the lower cost, then the
                    ' nearer ASBR is kept.
                    Dim lOther As OspfRoute = CType(pRoutes.Item(lListed), OspfRoute)
                    If lRoute.OspfRouteType < lOther.OspfRouteType _
                        OrElse (lRoute.OspfRouteType = lOther.OspfRouteType AndAlso lRoute.Metric < lOther.Metric) _
                        OrElse (lRoute.OspfRouteType = lOther.OspfRouteType AndAlso lRoute.Metric = lOther.Metric AndAlso lRoute.ExternalMetric < lOther.ExternalMetric) Then
                        pRoutes.RemoveAt(lListed)
                        pRoutes.Add(lRoute)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' As ABR, hands changed routes of one area to the other areas as summaries: intra-area
        ''' routes go to every other area, inter-area routes only from the backbone into the other
        ''' areas. Routes inside a range configured on their area are left to the range, and
        ''' totally stubby areas take no summaries.
        ''' </summary>
        Private Sub DistributeSummaryForRoutes(pRoutes As IList)

            For Each lTarget As OspfArea In AllAreas()
                If lTarget.StubType = OspfArea.AreaStubType.emTotallyStubby OrElse lTarget.StubType = OspfArea.AreaStubType.emNssaTotallyStub Then Continue For
                Dim lRoutes As New OrderedList
                Dim lIndex As Integer
                For lIndex = 0 To pRoutes.Count - 1
                    Dim lRoute As OspfRoute = CType(pRoutes.Item(lIndex), OspfRoute)
                    If lRoute.AreaID = lTarget.AreaID Then Continue For
                    If lRoute.OspfRouteType = OspfRoute.eOspfRouteType.O Then
                        Dim lSource As OspfArea = GetAreaByID(lRoute.AreaID)
                        If lSource IsNot Nothing AndAlso IsAreaSummarizingRoute(lSource, lRoute) Then Continue For
                    ElseIf lRoute.OspfRouteType = OspfRoute.eOspfRouteType.OIA Then
                        If lRoute.AreaID <> 0 OrElse lTarget.AreaID = 0 Then Continue For
                    Else
                        Continue For
                    End If
                    lRoutes.Add(lRoute)
                Next
                If lRoutes.Count > 0 Then lTarget.SummarizeRoutes(lRoutes, False)
            Next

        End Sub

        ''' <summary>
        ''' The backbone (when configured) and every other area.
        ''' </summary>
        Private Function AllAreas() As List(Of OspfArea)
            Dim lAreas As New List(Of OspfArea)
            If mBackbone IsNot Nothing Then lAreas.Add(mBackbone)
            Dim lIndex As Integer
            For lIndex = 0 To mAreas.Count - 1
                Dim lArea As OspfArea = CType(mAreas.Item(lIndex), OspfArea)
                If Not lAreas.Contains(lArea) Then lAreas.Add(lArea)
            Next
            Return lAreas
        End Function

    End Class
End Namespace
