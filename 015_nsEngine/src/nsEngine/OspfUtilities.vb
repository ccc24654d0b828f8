' Selects the preferred OSPF routes from a mixed candidate list, compares a current route set
' against a newly computed one, and builds the discard route for a summary. It also produces
' heading lines for link-state database listings and creates IPv4 or IPv6 address and subnet
' objects from text. The module keeps no state of its own. GetChangedRoutes changes both lists
' passed to it, so callers must not reuse those lists as they were before the call. The factory
' functions choose their result only from their arguments.
Namespace nsEngine
Module OspfUtilities

    ''' <summary>
    ''' Returns a new list and leaves pMixedRoutes untouched. For each group of routes that IndexOf
    ''' treats as matching, only the most preferred routes survive, and routes that tie on every
    ''' criterion are kept side by side.
    ''' </summary>
    Public Function FilterForBestRoutes(ByRef pMixedRoutes As UnorderedList) As OrderedList
        Dim lNewList As OrderedList = New OrderedList
        Dim i As Integer

        For i = 0 To pMixedRoutes.Count - 1
            Dim lRoute As OspfRoute = pMixedRoutes.Item(i)
            ' A result of -1 means nothing matching is kept yet, so the route is simply added.
            Dim lIndex As Integer = lNewList.IndexOf(lRoute, True)

            If lIndex <> -1 Then
                Dim lExistingRoute As OspfRoute = lNewList.Item(lIndex)
                ' Lower route type wins first, then lower Metric, then lower ExternalMetric. And
                ' binds tighter than OrElse, so each line reads as one whole condition. For
                ' example, with the same type, a metric of 10 against an existing 20 replaces the
                ' existing entry, while a metric of 30 is dropped.
                If lRoute.OspfRouteType < lExistingRoute.OspfRouteType OrElse _
                   lRoute.OspfRouteType = lExistingRoute.OspfRouteType And lRoute.Metric < lExistingRoute.Metric OrElse _
                   lRoute.OspfRouteType = lExistingRoute.OspfRouteType And lRoute.Metric = lExistingRoute.Metric And lRoute.ExternalMetric < lExistingRoute.ExternalMetric Then
                    ' Removes every matching entry, not just the first, because equal-cost ties
                    ' may have left several. Comparing against only the first match is enough
                    ' since all kept matches tie with each other.
                    Do While lIndex <> -1
                        lNewList.RemoveAt(lIndex)
                        lIndex = lNewList.IndexOf(lRoute, True)
                    Loop
                    lNewList.Add(lRoute)
                ElseIf lRoute.OspfRouteType = lExistingRoute.OspfRouteType And lRoute.Metric = lExistingRoute.Metric And lRoute.ExternalMetric = lExistingRoute.ExternalMetric Then
                    ' A full tie is kept as an additional entry. A route that is worse on any
                    ' criterion falls through and is discarded.
                    lNewList.Add(lRoute)
                End If
            Else
                lNewList.Add(lRoute)
            End If

        Next

        Return lNewList

    End Function



    ''' <summary>
    ''' Returns the routes that were removed (marked for removal), replaced or added, and updates
    ''' pCurrentRoutes to the new set. pNewRoutes is consumed: every matched entry is removed from
    ''' it. On an exception the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetChangedRoutes(ByRef pCurrentRoutes As OrderedList, ByRef pNewRoutes As OrderedList) As OrderedList

        Try

            Dim lTemp As OrderedList = New OrderedList
            Dim lChangedRoutesList As OrderedList = New OrderedList
            Dim i As Integer
            Dim i2 As Integer
            Dim lNewRoute As OspfRoute
            Dim lCurrentRoute As OspfRoute
            Dim lFoundPosInNewRoutesList As Integer

            'First Prep the return list that may get populated
            'with any changed routes.

            'Lets figuire what has been deleted from the current list and what
            'has changed. 
            If pCurrentRoutes.Count = 0 Then
                ' With no current routes, the result, pCurrentRoutes and pNewRoutes all become the
                ' same list object, and nothing is removed from pNewRoutes.
                lChangedRoutesList = pNewRoutes
                pCurrentRoutes = pNewRoutes
            Else
                ' Walks backwards so that RemoveAt(i) only shifts entries that have already been
                ' visited.
                For i = pCurrentRoutes.Count - 1 To 0 Step -1
                    lCurrentRoute = pCurrentRoutes.Item(i)
                    lFoundPosInNewRoutesList = -1
                    'First find if this route exists in the newroutes list
                    For i2 = 0 To pNewRoutes.Count - 1
                        lNewRoute = pNewRoutes.Item(i2)
                        ' A current route and a new route are the same route only when both the
                        ' network address and the outgoing interface name match.
                        If lNewRoute.NetworkAddress.CompareTo(lCurrentRoute.NetworkAddress) = 0 Then
                            If lNewRoute.OutInterfaceName = lCurrentRoute.OutInterfaceName Then
                                lFoundPosInNewRoutesList = i2
                                Exit For
                            End If
                        End If
                    Next

                    'If a route has been deleted then mark it for removal and 
                    'add it to the changed routes list.
                    If lFoundPosInNewRoutesList = -1 Then
                        ' The deleted route is still returned in the changed list, carrying its
                        ' removal mark, so the receiver can withdraw it.
                        lCurrentRoute.MarkForRemoval()
                        lChangedRoutesList.Add(lCurrentRoute)
                        pCurrentRoutes.RemoveAt(i)
                    Else
                        'Look for changed routes
                        lNewRoute = pNewRoutes.Item(lFoundPosInNewRoutesList)

                        'Handle Optimization of routes that only differ by metric
                        If lNewRoute.Metric <> lCurrentRoute.Metric Then
                            ' An unchanged route leaves its current entry in place and produces no
                            ' change. Example: current is A with metric 10 and B; new is A with
                            ' metric 20 and C. The result holds B marked for removal, the new A,
                            ' and C, and the current list ends with C and the new A.
                            GoTo Addtochanges
                        ElseIf lNewRoute.OutInterfaceName <> lCurrentRoute.OutInterfaceName Then
                            GoTo Addtochanges
                        ElseIf lNewRoute.OspfRouteType <> lCurrentRoute.OspfRouteType Then
                            GoTo Addtochanges
                        ElseIf lNewRoute.ExternalMetric <> lCurrentRoute.ExternalMetric Then
Addtochanges:
                            'This choice will override the current route and be sent to the RIB
                            lChangedRoutesList.Add(lNewRoute)
                            'All of the currents virtues are transferred to the new route
                            pCurrentRoutes.RemoveAt(i)
                            ' Replacements wait in lTemp and are added after the additions, each
                            ' in its sorted place.
                            lTemp.Add(lNewRoute)
                        End If

                        'This has now been removed from the new list so that we
                        'do not add it in again in the next phase
                        pNewRoutes.RemoveAt(lFoundPosInNewRoutesList)
                    End If

                Next

                'Now lets figure out which routes are new and add them to the changes list
                For i = 0 To pNewRoutes.Count - 1
                    ' Only entries never matched remain in pNewRoutes at this point, so each one
                    ' is a true addition.
                    lNewRoute = pNewRoutes.Item(i)
                    lChangedRoutesList.Add(lNewRoute)
                    pCurrentRoutes.Add(lNewRoute)
                Next

                ' lTemp holds only the replacements collected in the first pass.
                pCurrentRoutes.AddList(lTemp)

            End If
            Return lChangedRoutesList
        Catch ex As Exception
            NetSimLogError("OspfUtilities::GetChangedRoutes()", ex.ToString)
        End Try

        ' Reached only when the Try block failed, because every path through the Try returns
        ' earlier.
        Return Nothing
    End Function

    Public Function GetNullSummaryRoute(ByRef pSummary As OspfSummary) As OspfRoute

        Dim lNewRoute As OspfRoute = New OspfRoute
        ' The summary address is passed with the fixed values "Null0", 0 and type O, and no second
        ' argument.
        lNewRoute.Initialize(pSummary.SummaryAddress, Nothing, "Null0", 0, OspfRoute.eOspfRouteType.O)
        Return lNewRoute

    End Function

    Public Function FactoryGetDatabaseHeader(ByVal pType As String, Optional ByVal pAreaID As Double = 0, Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String
        ' Matching on pType is exact and case-sensitive. Any type not listed leaves the function
        ' without a Return, so the caller receives Nothing. An area ID of 0 produces "(Area 0)".
        If pType = "router" Then
            Return "                Router Link States (Area " & pAreaID & ")"
        ElseIf pType = "network" Then
            Return "                Net Link States (Area " & pAreaID & ")"
        ElseIf pType = "summary" Then
            If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
                Return "                Summary Net Link States (Area " & pAreaID & ")"
            Else
                Return "                Inter Area Prefix Link States (Area " & pAreaID & ")"
            End If
        ElseIf pType = "asbr-summary" Then
            If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
                Return "                Summary ASB Link States (Area " & pAreaID & ")"
            Else
                Return "                Inter Area Router Link States (Area " & pAreaID & ")"
            End If
        ElseIf pType = "nssa-external" Then
            Return "                Type-7 AS External Link States (Area " & pAreaID & ")"
        ElseIf pType = "external" Then
            ' This heading takes no area, because pAreaID is not used for this type.
            Return "                Type-5 AS External Link States"
        ElseIf pType = "link" Then
            Return String.Format("                Link (Type-8) Link States (Area {0})", CStr(pAreaID))
        ElseIf pType = "intra-area-prefix" Then
            Return String.Format("                Intra Area Prefix Link States (Area {0})", CStr(pAreaID))
        End If
    End Function

    Public Function FactoryGetDatabaseTableHeader(ByVal pType As String, Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String
        ' Version2 has its own column sets. Every other version uses the second set, which is also
        ' the only set that accepts "inter-area-prefix". Unknown types return Nothing.
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            If pType = "router" Then
                Return "Link ID         ADV Router      Age         Seq#       Checksum Link count"
            ElseIf pType = "network" Or pType = "summary" Or pType = "asbr-summary" Then
                Return "Link ID         ADV Router      Age         Seq#       Checksum"
            ElseIf pType = "nssa-external" Then
                Return "Link ID         ADV Router      Age         Seq#       Checksum Tag"
            ElseIf pType = "external" Then
                Return "Link ID         ADV Router      Age         Seq#       Checksum Tag"
            End If
        Else
            If pType = "router" Then
                Return "ADV Router      Age         Seq#       Fragment ID  Link count  Bits"
            ElseIf pType = "network" Then
                Return "ADV Router      Age         Seq#       Link ID    Rtr count"
            ElseIf pType = "inter-area-prefix" Or pType = "summary" Or pType = "asbr-summary" Then
                Return "ADV Router      Age         Seq#       Prefix"
            ElseIf pType = "nssa-external" Then
                Return "ADV Router      Age         Seq#       Preifx"
            ElseIf pType = "external" Then
                Return "ADV Router      Age         Seq#       Prefix"
            ElseIf pType = "link" Then
                Return "ADV Router      Age         Seq#       Link ID    Interface"
            ElseIf pType = "intra-area-prefix" Then
                Return "ADV Router      Age         Seq#       Link ID    Ref-lstype  Ref-LSID"
            End If
        End If
    End Function


    Public Function FactoryGetIPSubnet(ByVal pAddress As String, ByVal pMaskSlash As Integer) As IIPSubnet

        ' InStr returns the 1-based position of the colon, or 0 when there is none. Any non-zero
        ' position counts as True, so a string containing a colon is treated as IPv6 and anything
        ' else as IPv4. pMaskSlash is the prefix length used to build the mask.
        If InStr(1, pAddress, ":") Then
            Dim lIPAdd As IPv6Address = New IPv6Address(pAddress)
            Dim lIPMask As IPv6Mask = New IPv6Mask(pMaskSlash)
            Return New IPv6Subnet(lIPAdd, lIPMask)
        Else
            Dim lIPAdd As IPv4Address = New IPv4Address(pAddress)
            Dim lIPMask As IPv4Mask = New IPv4Mask(pMaskSlash)
            Return New IPv4Subnet(lIPAdd, lIPMask)
        End If

    End Function

    Public Function FactoryGetIPAddress(ByVal pAddress As String) As IIPAddress

        ' Uses the same colon test as FactoryGetIPSubnet, so both functions classify the same
        ' string the same way.
        If InStr(1, pAddress, ":") Then
            Return New IPv6Address(pAddress)
        Else
            Return New IPv4Address(pAddress)
        End If

    End Function


End Module
End Namespace
