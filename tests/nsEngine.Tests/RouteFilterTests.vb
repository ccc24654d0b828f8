Imports nsEngine
Imports PrefixFilters
Imports RouteFilters

Public Class RouteFilterTests

    Private Shared Function Prefix(network As String, length As Integer, Optional ge As Integer? = Nothing, Optional le As Integer? = Nothing, Optional seq As Integer? = Nothing) As PrefixEntryParameters
        Return New PrefixEntryParameters With {.Network = New IPv4Address(network), .Length = length, .MinimumPrefix = ge, .MaximumPrefix = le, .SequenceNumber = seq}
    End Function

    <Fact>
    Public Sub PrefixList_FirstMatchingEntryDecides()
        Dim list As New IPv4PrefixList("LIST")
        Assert.True(list.ConfigurePrefixToReject(Prefix("10.1.0.0", 16, seq:=5)))
        Assert.True(list.ConfigurePrefixToForward(Prefix("10.0.0.0", 8, le:=24)))
        Assert.False(list.IsSubnetIncluded(New IPv4Subnet("10.1.0.0", 16)))
        Assert.True(list.IsSubnetIncluded(New IPv4Subnet("10.2.3.0", 24)))
        Assert.False(list.IsSubnetIncluded(New IPv4Subnet("10.2.3.0", 25)))
        Assert.False(list.IsSubnetIncluded(New IPv4Subnet("11.0.0.0", 8)))
    End Sub

    <Fact>
    Public Sub PrefixList_RefusesBadRangesAndTakenSequenceNumbers()
        Dim list As New IPv4PrefixList("LIST")
        Assert.False(list.ConfigurePrefixToForward(Prefix("10.0.0.0", 24, ge:=16)))
        Assert.True(list.ConfigurePrefixToForward(Prefix("10.0.0.0", 8, seq:=10)))
        Assert.False(list.ConfigurePrefixToForward(Prefix("20.0.0.0", 8, seq:=10)))
        Assert.Equal(1, list.Count)
    End Sub

    <Fact>
    Public Sub AccessList_MatchesAddressAndMaskOfTheFirstEntry()
        Dim acl As New [global].AccessList()
        acl.Entries.Add(New [global].AccessListEntry With {.SequenceNumber = 10, .PermitOrDeny = "DENY", .SourceIp = "10.1.0.0", .SourceWildcard = "0.0.255.255", .DestIp = "0.0.0.0", .DestWildcard = "255.255.255.255"})
        acl.Entries.Add(New [global].AccessListEntry With {.SequenceNumber = 20, .PermitOrDeny = "PERMIT", .SourceIp = "10.0.0.0", .SourceWildcard = "0.255.255.255", .DestIp = "255.255.0.0", .DestWildcard = "0.0.255.255"})
        Assert.False(acl.IsSubnetIncluded(New IPv4Subnet("10.1.4.0", 24)))
        Assert.True(acl.IsSubnetIncluded(New IPv4Subnet("10.2.4.0", 24)))
        Assert.False(acl.IsSubnetIncluded(New IPv4Subnet("10.2.0.0", 15)))
        Assert.False(acl.IsSubnetIncluded(New IPv4Subnet("192.168.0.0", 24)))
    End Sub

    Private Shared Function Route(network As String, length As Integer, metric As Integer, Optional tag As Integer? = Nothing) As EigrpRouting.RouteEntry
        Return New EigrpRouting.RouteEntry With {.NetworkAddress = New IPv4Subnet(network, length), .Metric = metric, .Tag = tag}
    End Function

    Private Shared Function Entry(map As RouteMap, action As RouteAction, seq As Integer) As RouteMapEntry
        Assert.True(map.AddOrUpdateEntry(New RouteMapParameters With {.Name = map.Name, .Action = action, .SequenceNumber = seq}))
        Return map.CurrentEntry
    End Function

    <Fact>
    Public Sub RouteMap_DenyEntryStopsAndPermitAppliesSetActions()
        Dim map As New RouteMap("MAP")
        Dim deny = Entry(map, RouteAction.Deny, 10)
        Dim tags As New TagPolicy()
        tags.Tags.Add(7)
        Assert.True(deny.ConfigureMatchTags(tags))
        Dim permit = Entry(map, RouteAction.None, 20)
        Assert.Equal(RouteAction.Permit, permit.Action)
        Assert.True(permit.ConfigureTag(New TagSetting With {.Tag = 99}))
        Assert.True(permit.ConfigureMetric(New MetricSetting With {.Metric = 500}))

        Dim tagged = Route("10.0.0.0", 8, 1, 7)
        Assert.False(map.ApplyToUpdate(tagged))
        Assert.Equal(7, tagged.Tag.Value)

        Dim other = Route("10.0.0.0", 8, 1)
        Assert.True(map.ApplyToUpdate(other))
        Assert.Equal(99, other.Tag.Value)
        Assert.Equal(500, other.Metric)
    End Sub

    <Fact>
    Public Sub RouteMap_NoMatchDeniesAndNegatedSetIsCleared()
        Dim map As New RouteMap("MAP")
        Dim permit = Entry(map, RouteAction.Permit, 10)
        Dim tags As New TagPolicy()
        tags.Tags.Add(5)
        permit.ConfigureMatchTags(tags)
        Assert.False(map.ApplyToUpdate(Route("10.0.0.0", 8, 1)))

        Assert.True(permit.ConfigureTag(New TagSetting With {.Tag = 1}))
        Assert.True(permit.ConfigureTag(New TagSetting With {.Negated = True}))
        Dim matched = Route("10.0.0.0", 8, 1, 5)
        Assert.True(map.ApplyToUpdate(matched))
        Assert.Equal(5, matched.Tag.Value)
        Assert.False(permit.ConfigureMetric(New MetricSetting With {.Metric = -1}))
        Assert.False(map.AddOrUpdateEntry(New RouteMapParameters With {.Name = "MAP", .Negated = True}))
    End Sub

    <Fact>
    Public Sub RouteMap_ConfigTextListsMatchAndSetClauses()
        Dim map As New RouteMap("MAP")
        Dim permit = Entry(map, RouteAction.Permit, 10)
        Dim tags As New TagPolicy()
        tags.Tags.Add(7)
        permit.ConfigureMatchTags(tags)
        permit.ConfigureMetric(New MetricSetting With {.Metric = 500})
        permit.ConfigureTag(New TagSetting With {.Tag = 99})
        Dim nl = Environment.NewLine
        Assert.Equal(nl & "route-map MAP permit 10" & nl & " match tag 7" & nl & " set metric 500" & nl & " set tag 99",
                     RouteMapFormatter.ToConfigText(permit))
    End Sub

    ''' <summary>
    ''' The device the entry asks for its prefix lists by name.
    ''' </summary>
    Private Class PrefixListDevice
        Implements Api.IInterfaceEvents2
        Public ReadOnly Lists As New Dictionary(Of String, IPv4PrefixList)
        Public Function FindPrefixListByName(ByVal name As String) As IPv4PrefixList Implements Api.IInterfaceEvents2.FindPrefixListByName
            Return Lists(name)
        End Function
    End Class

    <Fact>
    Public Sub RouteMap_NextHopAndRouteSourcePrefixListsMustBothHit()
        Dim lan As New IPv4PrefixList("LAN")
        Assert.True(lan.ConfigurePrefixToForward(Prefix("192.168.1.0", 24, le:=32)))
        Dim device As New PrefixListDevice()
        device.Lists.Add("LAN", lan)
        Dim map As New RouteMap("MAP")
        Dim permit = Entry(map, RouteAction.Permit, 10)
        Assert.True(permit.ConfigureNextHopPrefixLists(New PrefixListPolicy With {.PrefixListNames = New List(Of String) From {"LAN"}, .PrefixListQuery = device}))
        Assert.True(permit.ConfigureSourcePrefixLists(New PrefixListPolicy With {.PrefixListNames = New List(Of String) From {"LAN"}, .PrefixListQuery = device}))

        Dim fromLan = Route("10.0.0.0", 8, 1)
        fromLan.NextHopAddress = New IPv4Address("192.168.1.2")
        fromLan.LearnedFromAddress = New IPv4Address("192.168.1.2")
        Assert.True(map.ApplyToUpdate(fromLan))

        ' A next hop outside the list fails the entry, and so does a source outside it.
        Dim viaOther = Route("10.0.0.0", 8, 1)
        viaOther.NextHopAddress = New IPv4Address("172.16.0.2")
        viaOther.LearnedFromAddress = New IPv4Address("192.168.1.2")
        Assert.False(map.ApplyToUpdate(viaOther))
        Dim fromOther = Route("10.0.0.0", 8, 1)
        fromOther.NextHopAddress = New IPv4Address("192.168.1.2")
        fromOther.LearnedFromAddress = New IPv4Address("172.16.0.2")
        Assert.False(map.ApplyToUpdate(fromOther))
    End Sub

End Class
