Namespace nsEngine
''' <summary>Route maps: "route-map" and the match / set clauses of the entry being edited (RMapMode).</summary>
Partial Module execute_cmd

    ''' <summary>
    ''' route-map NAME [permit | deny] [sequence]: edits that entry (the map is created when new);
    ''' "no route-map NAME" removes the map.
    ''' </summary>
    Private Sub Route_Map_Command()
        Dim name As String = curr.cmds_with_case(2)
        Dim map As RouteFilters.RouteMap = RouteFilters.RouteMapLookup.FindByName(temp_router.RouteMaps, name)
        If curr.a_NO_command Then
            If map IsNot Nothing AndAlso curr.cmds(3) = "" Then temp_router.RouteMaps.Remove(map)
            Exit Sub
        End If
        Dim entry As New RouteFilters.RouteMapParameters With {.Name = name}
        Dim at As Integer = 3
        If curr.foundcmds(3) = "permit" Or curr.foundcmds(3) = "deny" Then
            entry.Action = If(curr.foundcmds(3) = "permit", RouteFilters.RouteAction.Permit, RouteFilters.RouteAction.Deny)
            at = 4
        End If
        If IsNumeric(curr.cmds(at)) Then entry.SequenceNumber = CInt(curr.cmds(at))
        If map Is Nothing Then
            map = New RouteFilters.RouteMap(name)
            temp_router.RouteMaps.Add(map)
        End If
        If Not map.AddOrUpdateEntry(entry) Then
            Output(vbCrLf & "% Please specify the entry by its sequence" & vbCrLf)
            Exit Sub
        End If
        temp_router.CurrentRouteMapSequence = map.CurrentEntry
        Set_Mode(RMapMode)
    End Sub

    ''' <summary>The match and set clauses of the route map entry being edited; "no" takes them back.</summary>
    Private Function Exec_Route_Map_Command() As Boolean
        Dim entry As RouteFilters.RouteMapEntry = temp_router.CurrentRouteMapSequence
        Dim no As Boolean = curr.a_NO_command
        If entry Is Nothing Then Return False
        Dim numbers As New List(Of Integer)
        For i As Integer = 3 To UBound(curr.cmds)
            If IsNumeric(curr.cmds(i)) Then numbers.Add(CInt(curr.cmds(i)))
        Next
        Select Case curr.foundcmds(1) & " " & curr.foundcmds(2)
            Case "match ip"
                Return Route_Map_Match_Ip(entry)
            Case "match metric"
                entry.ConfigureMatchMetrics(New RouteFilters.MetricPolicy With {.Negated = no, .Metrics = numbers.Where(Function(m) m > 0).Select(Function(m) New RouteFilters.RouteMetric(m)).ToList()})
            Case "match tag"
                entry.ConfigureMatchTags(New RouteFilters.TagPolicy With {.Negated = no, .Tags = numbers})
            Case "match local-preference"
                If no Then entry.RemoveLocalPreferences(numbers) Else entry.AddLocalPreferences(numbers)
            Case "match as-path"
                If no Then entry.RemoveAsPathLists(numbers) Else entry.AddAsPathLists(numbers)
            Case "match interface"
                ' match interface NAME...: each interface as it is named in the configuration; one
                ' typed as two words ("serial 0/0") takes the number that follows it.
                Dim names As New List(Of String)
                For i As Integer = 3 To UBound(curr.cmds) - 1
                    If curr.cmds(i) = "" OrElse IsNumeric(Left(curr.cmds(i), 1)) Then Continue For
                    Dim number As Short = Return_Routers_Interface_number(curr.cmds(i), If(IsNumeric(Left(curr.cmds(i + 1), 1)), curr.cmds(i + 1), ""))
                    If number > 0 Then names.Add(temp_router.interface(number).interface_name_pretty.Replace(" ", ""))
                Next
                entry.ConfigureMatchInterfaces(New RouteFilters.InterfacePolicy With {.Negated = no, .InterfaceNames = names})
            Case "set ip"
                ' set ip next-hop A.B.C.D (the verify-availability form needs a track object).
                If curr.foundcmds(3) <> "next-hop" Then Return False
                If no Then
                    entry.ConfigureNextHop(New RouteFilters.TrackedAddress With {.Negated = True})
                ElseIf Ip_Routines.Is_Ip_Valid(curr.cmds(4)) Then
                    entry.ConfigureNextHop(New RouteFilters.TrackedAddress With {.Address = New IPv4Address(curr.cmds(4))})
                Else
                    Invalid_Input()
                End If
            Case "set metric"
                If no OrElse IsNumeric(curr.cmds(3)) Then entry.ConfigureMetric(New RouteFilters.MetricSetting With {.Negated = no, .Metric = CInt(Val(curr.cmds(3)))})
            Case "set metric-type"
                entry.ConfigureMetricType(New RouteFilters.MetricTypePolicy With {.Negated = no, .MetricType = If(curr.foundcmds(3) = "type-1", RouteFilters.MetricKind.Type1, If(curr.foundcmds(3) = "type-2", RouteFilters.MetricKind.Type2, RouteFilters.MetricKind.None))})
            Case "set tag"
                entry.ConfigureTag(New RouteFilters.TagSetting With {.Negated = no, .Tag = CInt(Val(curr.cmds(3)))})
            Case "set local-preference"
                If no Then entry.ClearLocalPreference() Else entry.SetLocalPreference(CInt(Val(curr.cmds(3))))
            Case "set weight"
                If no Then entry.ClearWeight() Else entry.SetWeight(CInt(Val(curr.cmds(3))))
            Case "set as-path"
                If no Then entry.ClearAsPathPrepend() Else entry.SetAsPathPrepend(CInt(Val(curr.cmds(4))))
            Case "set origin"
                If no Then
                    entry.ClearOrigin()
                ElseIf curr.foundcmds(3) = "igp" Or curr.foundcmds(3) = "egp" Or curr.foundcmds(3) = "incomplete" Then
                    entry.SetOrigin(If(curr.foundcmds(3) = "igp", BgpAttributes.BgpOrigin.Igp, If(curr.foundcmds(3) = "egp", BgpAttributes.BgpOrigin.Egp, BgpAttributes.BgpOrigin.Incomplete)))
                Else
                    Invalid_Input()
                End If
            Case Else
                If curr.foundcmds(1) <> "description" Then Return False
                entry.ConfigureDescription(New RouteFilters.PolicyDescription With {.Negated = no, .Description = Rest_Of_Line(2)})
        End Select
        Return True
    End Function

    ''' <summary>
    ''' match ip address | next-hop | route-source [prefix-list] NAME...: the access lists or prefix
    ''' lists of the device (the device answers the queries of the entry).
    ''' </summary>
    Private Function Route_Map_Match_Ip(ByVal entry As RouteFilters.RouteMapEntry) As Boolean
        Dim prefixList As Boolean = curr.foundcmds(4) = "prefix-list"
        Dim names As New List(Of String)
        For i As Integer = If(prefixList, 5, 4) To UBound(curr.cmds_with_case)
            If curr.cmds_with_case(i) <> "" Then names.Add(curr.cmds_with_case(i))
        Next
        Dim device As clsDocument = frmrouter(temp_router.my_router_number)
        Dim acls As New RouteFilters.AclPolicy With {.Negated = curr.a_NO_command, .AclNames = names, .AclQuery = device}
        Dim lists As New RouteFilters.PrefixListPolicy With {.Negated = curr.a_NO_command, .PrefixListNames = names, .PrefixListQuery = device}
        Select Case curr.foundcmds(3)
            Case "address"
                If prefixList Then entry.ConfigureAddressPrefixLists(lists) Else entry.ConfigureAddressAcls(acls)
            Case "next-hop"
                If prefixList Then entry.ConfigureNextHopPrefixLists(lists) Else entry.ConfigureNextHopAcls(acls)
            Case "route-source"
                If prefixList Then entry.ConfigureSourcePrefixLists(lists) Else entry.ConfigureSourceAcls(acls)
            Case Else
                Return False
        End Select
        Return True
    End Function

End Module
End Namespace
