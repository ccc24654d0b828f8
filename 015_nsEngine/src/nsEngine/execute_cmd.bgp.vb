Namespace nsEngine
''' <summary>
''' The BGP commands of the dispatcher: "router bgp" in global mode and the neighbor, network and
''' bgp commands of the process (BgpMode), run by ExecuteBgpCommand.
''' </summary>
Partial Module execute_cmd

    ''' <summary>
    ''' router bgp &lt;as&gt;: starts the device's BGP process (one a device) and edits it; its best
    ''' paths go to the device routing table. The "no" form stops it.
    ''' </summary>
    Private Sub Router_Bgp()
        If Not Is_Command_Allowed(curr.cmds(1), curr.cmds(2), curr.cmds(3)) Then Exit Sub
        Dim process As AccessLists.BgpProcess = AccessLists.FindBgpProcess(temp_router, curr.cmds(3))
        If curr.a_NO_command Then
            If process Is Nothing Then Exit Sub
            process.Terminate()
            temp_router.rtr.BgpProcess = Nothing
            Exit Sub
        End If
        If process Is Nothing Then
            If temp_router.rtr.BgpProcess IsNot Nothing Then
                Output(vbCrLf & "BGP is already running; AS is " & temp_router.rtr.BgpProcess.Identifier & vbCrLf)
                Exit Sub
            End If
            Dim device As clsDocument = frmrouter(temp_router.my_router_number)
            Dim instance As New Routing.Bgp.BgpInstance(curr.cmds(3), device)
            AddHandler instance.LocalRouteTableChanged, AddressOf device.BgpProtocol_RouteTableChanged
            temp_router.rtr.BgpProcess = instance
        End If
        Set_Mode(BgpMode)
    End Sub

    ''' <summary>network A.B.C.D [mask M]: the prefix the process originates (classful without a mask).</summary>
    Private Sub Bgp_Network(ByVal instance As Routing.Bgp.BgpInstance, ByRef pCurr As curr_type)
        Dim mask As String = If(pCurr.foundcmds(3) = "mask", pCurr.cmds(4), Ip_Routines.Return_Subnet_Mask(pCurr.cmds(2)))
        If Not (Ip_Routines.Is_Ip_Valid(pCurr.cmds(2)) AndAlso Ip_Routines.Is_Mask_Valid(mask)) Then
            Invalid_Input()
        ElseIf pCurr.a_NO_command Then
            instance.RemoveNetwork(New IPv4Address(pCurr.cmds(2)), New IPv4Mask(mask))
        Else
            instance.AddNetwork(New IPv4Address(pCurr.cmds(2)), New IPv4Mask(mask))
        End If
    End Sub

    ''' <summary>
    ''' neighbor A.B.C.D ...: remote-as adds the peer (or changes its AS), "no" of it removes the
    ''' peer; the other settings need the peer configured first.
    ''' </summary>
    Private Sub Bgp_Neighbor(ByVal instance As Routing.Bgp.BgpInstance, ByRef pCurr As curr_type)
        If Not Ip_Routines.Is_Ip_Valid(pCurr.cmds(2)) Then
            Invalid_Input()
            Exit Sub
        End If
        Dim address As New IPv4Address(pCurr.cmds(2))
        Dim peer As Routing.Bgp.BgpPeer = instance.FindPeer(address)
        Dim no As Boolean = pCurr.a_NO_command
        If pCurr.foundcmds(3) = "remote-as" OrElse (no AndAlso pCurr.foundcmds(3) = "") Then
            If no Then
                If peer Is Nothing Then Exit Sub
                instance.RemovePeer(peer)
                peer.Terminate()
            ElseIf Not IsNumeric(pCurr.cmds(4)) Then
                Invalid_Input()
            Else
                If peer Is Nothing Then peer = New Routing.Bgp.BgpPeer(address, instance)
                peer.SetLocalAs(CInt(pCurr.cmds(4)))
                If instance.FindPeer(address) Is Nothing Then instance.AddPeer(peer)
            End If
            Exit Sub
        End If
        If peer Is Nothing Then
            Output(vbCrLf & "% Specify remote-as or peer-group commands first" & vbCrLf)
            Exit Sub
        End If
        Dim value As String = pCurr.cmds(4)
        Select Case pCurr.foundcmds(3)
            Case "description"
                If no Then peer.ClearDescription() Else peer.SetDescription(Rest_Of_Line(4))
            Case "ebgp-multihop"
                If no Then peer.ClearEbgpHopCount() Else peer.SetEbgpHopCount(If(IsNumeric(value), CInt(value), 255))
            Case "password"
                If no Then peer.ClearSecret() Else peer.SetSecret(pCurr.cmds_with_case(4))
            Case "timers"
                If no Then
                    peer.ClearKeepaliveOverride()
                    peer.ClearHoldtimeOverride()
                ElseIf IsNumeric(value) AndAlso IsNumeric(pCurr.cmds(5)) Then
                    peer.SetKeepaliveOverride(CInt(value))
                    peer.SetHoldtimeOverride(CInt(pCurr.cmds(5)))
                Else
                    Invalid_Input()
                End If
            Case "shutdown"
                If no Then peer.ClearEnabledState() Else peer.SetEnabledState(AccessLists.AdminState.Disabled)
            Case "disable-connected-check"
                If no Then peer.ClearConnectedCheck() Else peer.SetConnectedCheck(AccessLists.AdminState.Disabled)
            Case "next-hop-self"
                If no Then peer.SetNextHopSelf(AccessLists.AdminState.Disabled) Else peer.EnableNextHopSelf()
            Case "weight"
                If no Then
                    peer.ClearWeight()
                ElseIf IsNumeric(value) Then
                    peer.SetWeight(CInt(value))
                Else
                    Invalid_Input()
                End If
            Case "route-map", "prefix-list"
                ' neighbor A route-map|prefix-list NAME in|out: a route map or prefix list of the device.
                Dim filter As BgpRib.IAccessList = Nothing
                If Not no Then
                    If pCurr.foundcmds(3) = "route-map" Then
                        filter = RouteFilters.RouteMapLookup.FindByName(temp_router.RouteMaps, pCurr.cmds_with_case(4))
                    Else
                        filter = PrefixFilters.FindPrefixListByName(temp_router.IPv4PrefixLists, pCurr.cmds_with_case(4))
                    End If
                    If filter Is Nothing Then Exit Sub
                End If
                Select Case pCurr.foundcmds(3) & " " & pCurr.foundcmds(5)
                    Case "route-map in"
                        If no Then peer.ClearInboundRouteMap() Else peer.SetInboundRouteMap(filter)
                    Case "route-map out"
                        If no Then peer.ClearOutboundRouteMap() Else peer.SetOutboundRouteMap(filter)
                    Case "prefix-list in"
                        If no Then peer.ClearInboundPrefixList() Else peer.SetInboundPrefixList(filter)
                    Case "prefix-list out"
                        If no Then peer.ClearOutboundPrefixList() Else peer.SetOutboundPrefixList(filter)
                    Case Else
                        Invalid_Input()
                End Select
            Case "filter-list"
                ' neighbor A filter-list N in|out: an as-path access list of the device.
                Dim filter As AccessLists.AccessList = Nothing
                If Not no Then
                    If IsNumeric(value) Then temp_router.rtr.BgpFilters.TryGetValue(CInt(value), filter)
                    If filter Is Nothing Then Exit Sub
                End If
                Select Case pCurr.foundcmds(5)
                    Case "in"
                        If no Then peer.ClearInboundFilterList() Else peer.SetInboundFilterList(filter)
                    Case "out"
                        If no Then peer.ClearOutboundFilterList() Else peer.SetOutboundFilterList(filter)
                    Case Else
                        Invalid_Input()
                End Select
            Case Else
                Invalid_Input()
        End Select
    End Sub

    ''' <summary>
    ''' show ip bgp [summary | neighbors [A [routes]] | A]: written by the builders of the process.
    ''' </summary>
    Private Function Show_Ip_Bgp() As String
        If temp_router.rtr.BgpProcess Is Nothing Then Return ""
        Dim factory As RouteLookup.IRouteLookup = temp_router.rtr.BgpProcess.GetOutputBuilderFactory()
        Dim command As Api.CommandBase
        If curr.foundcmds(4) = "summary" Then
            command = factory.GetAllRoutes()
        ElseIf curr.foundcmds(4) <> "neighbors" Then
            command = If(Ip_Routines.Is_Ip_Valid(curr.cmds(4)), factory.GetRouteDetail(New IPv4Address(curr.cmds(4))), factory.GetBgpTable())
        ElseIf Not Ip_Routines.Is_Ip_Valid(curr.cmds(5)) Then
            command = factory.GetRoutes()
        ElseIf curr.foundcmds(6) = "routes" Then
            command = factory.GetRouteTo(New IPv4Address(curr.cmds(5)))
        Else
            command = factory.GetRoutesFor(New IPv4Address(curr.cmds(5)))
        End If
        Dim output As New Api.ConfigBuilder
        command.WriteRoutes(output)
        Return output.ToString() & vbCrLf
    End Function

End Module
End Namespace
