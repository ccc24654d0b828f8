Namespace nsEngine
    ''' <summary>
    ''' Receives what an area reports to its process.
    ''' </summary>
    Friend Interface IOspfAreaEventHandler
        Sub AdjacencyChange(ByVal pInterface As IOspfInterface, ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String)
        Sub AreaDown(ByVal pArea As OspfArea)
        Sub AreaUp(ByVal pArea As OspfArea)
        Sub AsbrSummaryChanged(ByVal pArea As OspfArea)
        Sub SendPacket(ByVal pArea As OspfArea, ByVal pInterface As IOspfInterface, ByVal pPacket As IOspfPacket)
        Sub SendRequestedExternalLsas(ByVal pArea As OspfArea, ByVal pList As Collection)
        Sub StubChangedState(ByVal pArea As OspfArea)
        Sub SummaryAdded(ByVal pArea As OspfArea, ByVal pSummary As OspfSummary)
        Sub SummaryRemoved(ByVal pArea As OspfArea, ByVal pSummary As OspfSummary)
        Sub UpdateExternalLsas(ByVal pLsaList As UnorderedList)
        Sub UpdateRoutes(ByVal pArea As OspfArea, ByVal pRoutes As OrderedList)
        Function GetExternalLsas(ByVal pArea As OspfArea) As OrderedList
    End Interface

    ''' <summary>
    ''' The area's link-state database as its interfaces and neighbors use it.
    ''' </summary>
    Friend Interface IOspfAreaDBProvider
        ReadOnly Property AreaID() As Double
        ReadOnly Property IsNssa() As Boolean
        ReadOnly Property IsStub() As Boolean
        Function GetDatabaseSummary() As UnorderedList
        Function GetLsa(ByVal pLsaHeader As OspfLsaHeader) As IOspfLsa
        Sub SendRequestedExternalLsas(ByVal pLsaList As Collection)
        Sub UpdateExternalLsas(ByVal pLsaList As UnorderedList)
        Sub UpdateLsas(ByVal pLsaList As Collection)
    End Interface

    ''' <summary>
    ''' Receives what an interface reports to its area.
    ''' </summary>
    Friend Interface IOspfInterfaceEventHandler
        Sub AdjacencyChange(ByVal pInterface As IOspfInterface, ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String)
        Sub BandwidthChanged(ByVal pInterface As IOspfInterface)
        Sub CostChanged(ByVal pInterface As IOspfInterface)
        Sub DRChanged(ByVal pInterface As IOspfInterface, ByVal pOldValue As String)
        Sub SendPacket(ByVal pInterface As IOspfInterface, ByVal pPacket As IOspfPacket)
        Property LastDupeRouterIDInAreaMsg() As Integer
        Function DuplicateRouterIDDetected(ByVal pPacket As OspfHello, ByVal receiveInterface As IOspfInterface) As Boolean
    End Interface

    ''' <summary>
    ''' Receives what a neighbor's state machine reports to its interface.
    ''' </summary>
    Friend Interface IOspfNeighborEventHandler
        Sub DeadTimerExpired(ByVal pNeighbor As OspfNeighbor)
        Sub ExchangeDone(ByVal pNeighbor As OspfNeighbor)
        Sub SendDbd(ByVal pNeighbor As OspfNeighbor)
        Sub StateChanged(ByVal pNeighbor As OspfNeighbor)
        Sub Synchronized(ByVal pNeighbor As OspfNeighbor)
    End Interface

    ''' <summary>
    ''' Receives what a process reports to the protocol.
    ''' </summary>
    Friend Interface IOspfProcessEventHandler
        ReadOnly Property OspfVersion() As Integer
        Function DefaultRouteExists() As Boolean
        Sub SendPacket(ByVal pPacket As IOspfPacket, ByVal pInterfaceName As String)
        Sub UpdateRoute(ByVal pRoute As IRoute)
        Sub ProcessRouterIDChanged(ByVal process As OspfProcess, ByVal routerID As IPv4Address)
    End Interface

    ''' <summary>
    ''' The device that runs the protocol: router ID choice, packet output, routing table.
    ''' </summary>
    Friend Interface IOspfProtocolEventHandler
        Function DefaultRouteExists() As Boolean
        Function GetAvailableRouterID(ByVal pProtocol As OspfProtocol) As IPv4Address
        Sub OutputMessage(ByVal sender As Object, ByVal e As Api.MessageEventArgs)
        Sub RouteUpdate(ByVal pProtocol As OspfProtocol, ByVal pRoute As IRoute)
        Sub SendPacket(ByVal pProtocol As OspfProtocol, ByVal pPacket As IOspfPacket, ByVal pInterfaceName As String)
    End Interface
End Namespace
