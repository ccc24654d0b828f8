Imports nsEngine

Public Class OspfTests

    ''' <summary>
    ''' Collects what the protocol writes to the device console.
    ''' </summary>
    Private Class ConsoleLines
        Implements Routing.OutputStream
        Public ReadOnly Lines As New List(Of String)
        Public Sub OutputDebug(ByVal pMessage As String) Implements Routing.OutputStream.OutputDebug
            Lines.Add(pMessage)
        End Sub
        Public Sub OutputDebugLines(ByVal pMessages() As String) Implements Routing.OutputStream.OutputDebug
            Lines.AddRange(pMessages)
        End Sub
        Public Sub OutputInformation(ByVal pMessage As String) Implements Routing.OutputStream.OutputInformation
            Lines.Add(pMessage)
        End Sub
        Public Sub OutputNotification(ByVal pMessage As String) Implements Routing.OutputStream.OutputNotification
            Lines.Add(pMessage)
        End Sub
        Public Sub OutputWarning(ByVal pMessage As String) Implements Routing.OutputStream.OutputWarning
            Lines.Add(pMessage)
        End Sub
    End Class

    Private Shared Function NewArea(ByVal output As ConsoleLines) As OspfArea
        Dim area As New OspfArea
        area.Initialize(0, New OspfDebug, output)
        Return area
    End Function

    Private Shared Function NewEthernet(ByVal name As String, ByVal address As String, ByVal output As ConsoleLines) As IOspfInterface
        Dim ospfInterface As IOspfInterface = New OspfBroadcastInterface(name, OspfProtocol.eOspfVersion.Version2, New OspfDebug, output)
        ospfInterface.ConfigureAddress(New IPv4Address(address), New IPv4Mask(24))
        ' The device sets the bandwidth (kbit/s) on every interface it creates; the cost comes from it.
        ospfInterface.Bandwidth = 100000
        Return ospfInterface
    End Function

    ''' <summary>
    ''' A hello of a neighbor on 10.0.0.0/24 that already lists 1.1.1.1, so the exchange is two-way.
    ''' </summary>
    Private Shared Function HelloFrom(ByVal routerId As String, ByVal source As String, ByVal priority As Integer,
                                      ByVal designated As String, ByVal backup As String) As OspfHello
        Dim hello As New OspfHello
        hello.Initialize()
        hello.OspfHeader = New OspfPacketHeader
        hello.OspfHeader.Initialize(2, 1, 0, New IPv4Address(routerId))
        hello.SourceAddress = New IPv4Address(source)
        hello.DestinationAddress = New IPv4Address("224.0.0.5")
        hello.HelloInterval = 10
        hello.DeadInterval = 40
        hello.NetworkMask = New IPv4Mask(24)
        hello.Priority = priority
        hello.DesignatedRouter = New IPv4Address(designated)
        hello.BackDesignatedRouter = New IPv4Address(backup)
        hello.Neighbors.Add(New IPv4Address("1.1.1.1"))
        Return hello
    End Function

    ''' <summary>
    ''' The process side of an area: keeps the packets the area sends and the routes it reports.
    ''' </summary>
    Private Class AreaEvents
        Implements IOspfAreaEventHandler
        Public ReadOnly Updates As New List(Of KeyValuePair(Of String, OspfLSUpdate))
        Public ReadOnly Routes As New List(Of OspfRoute)
        Public Sub AdjacencyChange(ByVal pInterface As IOspfInterface, ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String) Implements IOspfAreaEventHandler.AdjacencyChange
        End Sub
        Public Sub AreaDown(ByVal pArea As OspfArea) Implements IOspfAreaEventHandler.AreaDown
        End Sub
        Public Sub AreaUp(ByVal pArea As OspfArea) Implements IOspfAreaEventHandler.AreaUp
        End Sub
        Public Sub AsbrSummaryChanged(ByVal pArea As OspfArea) Implements IOspfAreaEventHandler.AsbrSummaryChanged
        End Sub
        Public Sub SendPacket(ByVal pArea As OspfArea, ByVal pInterface As IOspfInterface, ByVal pPacket As IOspfPacket) Implements IOspfAreaEventHandler.SendPacket
            If TypeOf pPacket Is OspfLSUpdate Then Updates.Add(New KeyValuePair(Of String, OspfLSUpdate)(pInterface.Name, DirectCast(pPacket, OspfLSUpdate)))
        End Sub
        Public Sub SendRequestedExternalLsas(ByVal pArea As OspfArea, ByVal pList As Collection) Implements IOspfAreaEventHandler.SendRequestedExternalLsas
        End Sub
        Public Sub StubChangedState(ByVal pArea As OspfArea) Implements IOspfAreaEventHandler.StubChangedState
        End Sub
        Public Sub SummaryAdded(ByVal pArea As OspfArea, ByVal pSummary As OspfSummary) Implements IOspfAreaEventHandler.SummaryAdded
        End Sub
        Public Sub SummaryRemoved(ByVal pArea As OspfArea, ByVal pSummary As OspfSummary) Implements IOspfAreaEventHandler.SummaryRemoved
        End Sub
        Public Sub UpdateExternalLsas(ByVal pLsaList As UnorderedList) Implements IOspfAreaEventHandler.UpdateExternalLsas
        End Sub
        Public Sub UpdateRoutes(ByVal pArea As OspfArea, ByVal pRoutes As OrderedList) Implements IOspfAreaEventHandler.UpdateRoutes
            For i As Integer = 0 To pRoutes.Count - 1
                Routes.Add(CType(pRoutes.Item(i), OspfRoute))
            Next
        End Sub
        Public Function GetExternalLsas(ByVal pArea As OspfArea) As OrderedList Implements IOspfAreaEventHandler.GetExternalLsas
            Return New OrderedList
        End Function
    End Class

    Private Shared Function Header(ByVal id As String, ByVal router As String, ByVal type As OspfLsaHeader.eOspfLsaType) As OspfLsaHeader
        Dim lsaHeader As New OspfLsaHeader
        lsaHeader.Initialize(New IPv4Address(id), New IPv4Address(router), type)
        lsaHeader.LSSequenceNumber = 1
        Return lsaHeader
    End Function

    Private Shared Function RouterLink(ByVal id As String, ByVal data As String, ByVal type As OspfRouterLsa.eOspfRouterLsaType, ByVal metric As Integer) As OspfRouterLsaLink
        Dim link As New OspfRouterLsaLink
        link.Initialize(New IPv4Address(id), data, type, metric)
        Return link
    End Function

    Private Shared Function NetworkLink(ByVal router As String, ByVal address As String) As OspfNetworkLsaLink
        Dim link As New OspfNetworkLsaLink
        link.Initialize(New IPv4Address(router), New IPv4Address(address), 0)
        Return link
    End Function

    <Fact>
    Public Sub PacketInQueueDescription_NamesTheHelloAndItsSource()
        Dim r As [global].router_type = main_bas.init_router()
        r.hostname = "R1"
        Dim hello As IOspfPacket = HelloFrom("2.2.2.2", "10.0.0.2", 1, "10.0.0.2", "0.0.0.0")
        Assert.Equal("R1: Hello from 10.0.0.2", Various_Functions.GetPacketInQueueDescription(r, hello))
    End Sub

    <Fact>
    Public Sub Spf_RoutesToNetworksBehindTheSegmentAndWithdrawsThem()
        Dim output As New ConsoleLines
        Dim area As OspfArea = NewArea(output)
        Dim events As New AreaEvents
        area.Callback = events
        area.InterfaceProtocolUp(NewEthernet("FastEthernet0/0", "10.0.0.1", output), 1, New IPv4Address("1.1.1.1"))

        ' 1.1.1.1 and 2.2.2.2 share 10.0.0.0/24, where 10.0.0.2 is DR; 2.2.2.2 also has 192.168.2.0/24.
        Dim own As OspfRouterLsa = CType(area.RouterLSAs.Item(0), OspfRouterLsa)
        own.Links.Clear()
        own.Links.Add(RouterLink("10.0.0.2", "10.0.0.1", OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork, 10))
        Dim other As New OspfRouterLsa
        other.Initialize()
        other.LsaHeader = Header("2.2.2.2", "2.2.2.2", OspfLsaHeader.eOspfLsaType.emRouter)
        other.Links.Add(RouterLink("10.0.0.2", "10.0.0.2", OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork, 10))
        other.Links.Add(RouterLink("192.168.2.0", "24", OspfRouterLsa.eOspfRouterLsaType.emStubNetwork, 1))
        area.RouterLSAs.Add(other)
        Dim segment As New OspfNetworkLsa
        segment.LsaHeader = Header("10.0.0.2", "2.2.2.2", OspfLsaHeader.eOspfLsaType.emNetwork)
        segment.Mask = New IPv4Mask(24)
        segment.Links.Add(NetworkLink("1.1.1.1", "10.0.0.1"))
        segment.Links.Add(NetworkLink("2.2.2.2", "10.0.0.2"))
        area.NetworkLSAs.Add(segment)

        area.ForceRecalculation()
        Assert.Equal(1, area.IntraAreaRoutes.Count)
        Dim route As OspfRoute = CType(area.IntraAreaRoutes.Item(0), OspfRoute)
        Assert.Equal("192.168.2.0", route.NetworkAddress.Address.ToString_Renamed())
        Assert.Equal(24, route.NetworkAddress.PrefixLength)
        Assert.Equal("10.0.0.2", route.NextHopAddress.ToString_Renamed())
        Assert.Equal("FastEthernet0/0", route.OutInterfaceName)
        Assert.Equal(11, route.Metric)
        Assert.Contains(events.Routes, Function(r) r.NetworkAddress.Address.ToString_Renamed() = "192.168.2.0" AndAlso Not r.IsMarkedForRemoval)

        ' Without the other router's LSA the route is gone and reported withdrawn.
        area.RouterLSAs.Remove(other, True)
        area.ForceRecalculation()
        Assert.Equal(0, area.IntraAreaRoutes.Count)
        Assert.Contains(events.Routes, Function(r) r.NetworkAddress.Address.ToString_Renamed() = "192.168.2.0" AndAlso r.IsMarkedForRemoval)
    End Sub

    ''' <summary>
    ''' A router LSA of pRouter with one transit link per "DR,own address,cost" and one stub link
    ''' per "network/prefix,cost".
    ''' </summary>
    Private Shared Function RouterLsa(ByVal pRouter As String, ByVal pTransit() As String, ByVal pStubs() As String) As OspfRouterLsa
        Dim lsa As New OspfRouterLsa
        lsa.Initialize()
        lsa.LsaHeader = Header(pRouter, pRouter, OspfLsaHeader.eOspfLsaType.emRouter)
        For Each t As String In pTransit
            Dim f() As String = t.Split(","c)
            lsa.Links.Add(RouterLink(f(0), f(1), OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork, CInt(f(2))))
        Next
        For Each t As String In pStubs
            Dim f() As String = t.Split("/"c, ","c)
            lsa.Links.Add(RouterLink(f(0), f(1), OspfRouterLsa.eOspfRouterLsaType.emStubNetwork, CInt(f(2))))
        Next
        Return lsa
    End Function

    ''' <summary>
    ''' A /24 segment whose DR is pDesignated (advertised by pRouter), with one "router,address" per
    ''' attached router.
    ''' </summary>
    Private Shared Function Segment(ByVal pDesignated As String, ByVal pRouter As String, ParamArray pAttached() As String) As OspfNetworkLsa
        Dim lsa As New OspfNetworkLsa
        lsa.LsaHeader = Header(pDesignated, pRouter, OspfLsaHeader.eOspfLsaType.emNetwork)
        lsa.Mask = New IPv4Mask(24)
        For Each a As String In pAttached
            lsa.Links.Add(NetworkLink(a.Split(","c)(0), a.Split(","c)(1)))
        Next
        Return lsa
    End Function

    ''' <summary>
    ''' The area of 1.1.1.1 with FastEthernet0/0 (10.0.0.1) and FastEthernet0/1 (10.0.1.1) up, its
    ''' own router LSA holding the given transit links, and the other LSAs added; SPF has run.
    ''' </summary>
    Private Shared Function TwoPortArea(ByVal pOwnTransit() As String, ByVal pLsas() As Object) As OspfArea
        Dim output As New ConsoleLines
        Dim area As OspfArea = NewArea(output)
        area.InterfaceProtocolUp(NewEthernet("FastEthernet0/0", "10.0.0.1", output), 1, New IPv4Address("1.1.1.1"))
        area.InterfaceProtocolUp(NewEthernet("FastEthernet0/1", "10.0.1.1", output), 1, New IPv4Address("1.1.1.1"))
        Dim own As OspfRouterLsa = CType(area.RouterLSAs.Item(0), OspfRouterLsa)
        own.Links.Clear()
        For Each t As String In pOwnTransit
            Dim f() As String = t.Split(","c)
            own.Links.Add(RouterLink(f(0), f(1), OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork, CInt(f(2))))
        Next
        For Each lsa As Object In pLsas
            If TypeOf lsa Is OspfNetworkLsa Then area.NetworkLSAs.Add(CType(lsa, OspfNetworkLsa)) Else area.RouterLSAs.Add(CType(lsa, OspfRouterLsa))
        Next
        area.ForceRecalculation()
        Return area
    End Function

    ''' <summary>"next hop interface metric" of each intra-area route to network, sorted.</summary>
    Private Shared Function PathsTo(ByVal area As OspfArea, ByVal network As String) As String()
        Dim paths As New List(Of String)
        For i As Integer = 0 To area.IntraAreaRoutes.Count - 1
            Dim route As OspfRoute = CType(area.IntraAreaRoutes.Item(i), OspfRoute)
            If route.NetworkAddress.Address.ToString_Renamed() = network Then paths.Add(route.NextHopAddress.ToString_Renamed() & " " & route.OutInterfaceName & " " & route.Metric)
        Next
        paths.Sort()
        Return paths.ToArray()
    End Function

    <Fact>
    Public Sub Spf_ANeighborOnTwoSegments_IsReachedThroughBoth()
        ' 2.2.2.2 is DR on both segments of 1.1.1.1 and has 192.168.2.0/24: two equal paths.
        Dim area As OspfArea = TwoPortArea(New String() {"10.0.0.2,10.0.0.1,10", "10.0.1.2,10.0.1.1,10"}, New Object() {
            RouterLsa("2.2.2.2", New String() {"10.0.0.2,10.0.0.2,10", "10.0.1.2,10.0.1.2,10"}, New String() {"192.168.2.0/24,1"}),
            Segment("10.0.0.2", "2.2.2.2", "1.1.1.1,10.0.0.1", "2.2.2.2,10.0.0.2"),
            Segment("10.0.1.2", "2.2.2.2", "1.1.1.1,10.0.1.1", "2.2.2.2,10.0.1.2")})
        Assert.Equal(New String() {"10.0.0.2 FastEthernet0/0 11", "10.0.1.2 FastEthernet0/1 11"}, PathsTo(area, "192.168.2.0"))
    End Sub

    <Fact>
    Public Sub Spf_AShorterPathFoundLater_ReplacesTheLongerOne()
        ' 10.0.9.0/24 is reached first from 2.2.2.2 (cost 1 + 100), then from 3.3.3.3 (cost 2 + 1);
        ' 4.4.4.4 on it, with 192.168.4.0/24, is reached only through 3.3.3.3.
        Dim area As OspfArea = TwoPortArea(New String() {"10.0.0.2,10.0.0.1,1", "10.0.1.3,10.0.1.1,2"}, New Object() {
            RouterLsa("2.2.2.2", New String() {"10.0.0.2,10.0.0.2,1", "10.0.9.4,10.0.9.2,100"}, New String() {}),
            RouterLsa("3.3.3.3", New String() {"10.0.1.3,10.0.1.3,1", "10.0.9.4,10.0.9.3,1"}, New String() {}),
            RouterLsa("4.4.4.4", New String() {"10.0.9.4,10.0.9.4,1"}, New String() {"192.168.4.0/24,1"}),
            Segment("10.0.0.2", "2.2.2.2", "1.1.1.1,10.0.0.1", "2.2.2.2,10.0.0.2"),
            Segment("10.0.1.3", "3.3.3.3", "1.1.1.1,10.0.1.1", "3.3.3.3,10.0.1.3"),
            Segment("10.0.9.4", "4.4.4.4", "2.2.2.2,10.0.9.2", "3.3.3.3,10.0.9.3", "4.4.4.4,10.0.9.4")})
        Assert.Equal(New String() {"10.0.1.3 FastEthernet0/1 4"}, PathsTo(area, "192.168.4.0"))
    End Sub

    <Fact>
    Public Sub OrderedList_AddList_KeepsTheListSorted()
        Dim list As New OrderedList
        list.Add(New IPv4Address("10.0.0.5"))
        list.Add(New IPv4Address("10.0.0.9"))
        Dim more As New OrderedList
        more.Add(New IPv4Address("10.0.0.1"))
        more.Add(New IPv4Address("10.0.0.7"))
        list.AddList(more)
        Assert.Equal(New String() {"10.0.0.1", "10.0.0.5", "10.0.0.7", "10.0.0.9"},
                     Enumerable.Range(0, list.Count).Select(Function(i) CType(list.Item(i), IPv4Address).ToString_Renamed()).ToArray())
    End Sub

    <Fact>
    Public Sub Flooding_SkipsTheArrivalInterfaceUnlessThisRouterIsDR()
        Dim output As New ConsoleLines
        Dim area As OspfArea = NewArea(output)
        Dim events As New AreaEvents
        area.Callback = events
        ' On FastEthernet0/0 the neighbor is DR; on FastEthernet0/1 this router is DR.
        Dim backup As IOspfInterface = NewEthernet("FastEthernet0/0", "10.0.0.1", output)
        Dim designated As IOspfInterface = NewEthernet("FastEthernet0/1", "10.0.1.1", output)
        area.InterfaceProtocolUp(backup, 1, New IPv4Address("1.1.1.1"))
        area.InterfaceProtocolUp(designated, 1, New IPv4Address("1.1.1.1"))
        backup.ProcessPacket(HelloFrom("2.2.2.2", "10.0.0.2", 1, "10.0.0.2", "0.0.0.0"))
        Dim helloOnSecond As OspfHello = HelloFrom("3.3.3.3", "10.0.1.3", 0, "10.0.1.3", "0.0.0.0")
        designated.ProcessPacket(helloOnSecond)
        Assert.True(designated.IsDesignatedRouter())

        events.Updates.Clear()
        Dim fromBackup As New OspfSummaryNetLsa
        fromBackup.LsaHeader = Header("172.16.0.0", "9.9.9.9", OspfLsaHeader.eOspfLsaType.emSummary)
        fromBackup.LsaHeader.LsaLearnedOn = "FastEthernet0/0"
        fromBackup.Mask = New IPv4Mask(16)
        fromBackup.Metric = 5
        Dim list As New OrderedList
        list.Add(fromBackup)
        area.ProcessInterAreaAndExternalLsas(list)
        Assert.Equal(New String() {"FastEthernet0/1"}, events.Updates.Select(Function(u) u.Key).ToArray())

        events.Updates.Clear()
        Dim fromDesignated As New OspfSummaryNetLsa
        fromDesignated.LsaHeader = Header("172.17.0.0", "9.9.9.9", OspfLsaHeader.eOspfLsaType.emSummary)
        fromDesignated.LsaHeader.LsaLearnedOn = "FastEthernet0/1"
        fromDesignated.Mask = New IPv4Mask(16)
        fromDesignated.Metric = 5
        list = New OrderedList
        list.Add(fromDesignated)
        area.ProcessInterAreaAndExternalLsas(list)
        Assert.Equal(New String() {"FastEthernet0/0", "FastEthernet0/1"}, events.Updates.Select(Function(u) u.Key).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Public Sub Area_OriginatesOneRouterLsaWithALinkPerInterface()
        Dim output As New ConsoleLines
        Dim area As OspfArea = NewArea(output)

        area.InterfaceProtocolUp(NewEthernet("FastEthernet0/0", "10.0.0.1", output), 1, New IPv4Address("1.1.1.1"))
        Assert.Equal(1, area.RouterLSAs.Count)
        Dim first As OspfRouterLsa = CType(area.RouterLSAs.Item(0), OspfRouterLsa)
        Assert.Equal("1.1.1.1", first.LsaHeader.AdvertisingRouter.ToString())
        Assert.Equal(1, first.LinkCount)

        ' A second interface replaces the LSA with the next sequence number and both links.
        area.InterfaceProtocolUp(NewEthernet("FastEthernet0/1", "10.0.1.1", output), 1, New IPv4Address("1.1.1.1"))
        Assert.Equal(1, area.RouterLSAs.Count)
        Dim second As OspfRouterLsa = CType(area.RouterLSAs.Item(0), OspfRouterLsa)
        Assert.Equal(2, second.LinkCount)
        Assert.Equal(first.LsaHeader.LSSequenceNumber + 1, second.LsaHeader.LSSequenceNumber)
    End Sub

    <Fact>
    Public Sub Election_FollowsDeclaredRoutersAndSkipsPriorityZero()
        Dim output As New ConsoleLines

        ' A neighbor that declares itself DR keeps the role; this router becomes BDR.
        Dim area As OspfArea = NewArea(output)
        Dim ospfInterface As IOspfInterface = NewEthernet("FastEthernet0/0", "10.0.0.1", output)
        area.InterfaceProtocolUp(ospfInterface, 1, New IPv4Address("1.1.1.1"))
        Assert.Equal(OspfBaseInterface.eOspfInterfaceState.emWaiting, ospfInterface.State)
        ospfInterface.ProcessPacket(HelloFrom("2.2.2.2", "10.0.0.2", 1, "10.0.0.2", "0.0.0.0"))
        Assert.Equal(OspfBaseInterface.eOspfInterfaceState.emBackup, ospfInterface.State)
        Assert.False(ospfInterface.IsDesignatedRouter())

        ' A priority 0 neighbor is not a candidate even when it claims the role.
        Dim otherArea As OspfArea = NewArea(output)
        Dim otherInterface As IOspfInterface = NewEthernet("FastEthernet0/0", "10.0.0.1", output)
        otherArea.InterfaceProtocolUp(otherInterface, 1, New IPv4Address("1.1.1.1"))
        otherInterface.ProcessPacket(HelloFrom("3.3.3.3", "10.0.0.3", 0, "10.0.0.3", "0.0.0.0"))
        Assert.Equal(OspfBaseInterface.eOspfInterfaceState.Dr, otherInterface.State)
        Assert.True(otherInterface.IsDesignatedRouter())
    End Sub

    <Fact>
    Public Sub Hello_WithOtherTimersMakesNoNeighbor()
        Dim output As New ConsoleLines
        Dim area As OspfArea = NewArea(output)
        Dim ospfInterface As IOspfInterface = NewEthernet("FastEthernet0/0", "10.0.0.1", output)
        area.InterfaceProtocolUp(ospfInterface, 1, New IPv4Address("1.1.1.1"))
        Dim hello As OspfHello = HelloFrom("2.2.2.2", "10.0.0.2", 1, "10.0.0.2", "0.0.0.0")
        hello.DeadInterval = 120
        ospfInterface.ProcessPacket(hello)
        Assert.Equal(OspfBaseInterface.eOspfInterfaceState.emWaiting, ospfInterface.State)
    End Sub

    <Fact>
    Public Sub NeighborTimes_OfMoreThanNineHours_AreShown()
        Assert.Equal("11:06:40", CommonString.FormatTime(40000))
    End Sub

End Class
