Namespace Bgp
    Friend Interface INetworkStatement
        ReadOnly Property Address As nsEngine.IPv4Address
        ReadOnly Property Mask As nsEngine.IPv4Mask
    End Interface

    ''' <summary>
    ''' Nullable members may hold no value. Check HasValue first, because reading Value when it is
    ''' empty throws.
    ''' </summary>
    Friend Interface INeighborConfig
        ''' <summary>
        ''' Neighbor is an IPv4Address here, while IBgpSession.Neighbor and
        ''' IBgpNeighborStatistics.NeighborID are Strings, so matching a configured peer to its
        ''' session needs a conversion.
        ''' </summary>
        ReadOnly Property Neighbor As nsEngine.IPv4Address
        ''' <summary>
        ''' RemoteAS is an Integer here but a String on IBgpSession and IBgpNeighborStatistics, so
        ''' compare them in one form.
        ''' </summary>
        ReadOnly Property RemoteAS As Integer
        ReadOnly Property Password As String
        ''' <summary>
        ''' IBgpSession exposes both a non-nullable Keepalive and Holdtime and nullable Configured
        ''' values, so these configured values are not the timers a session reports.
        ''' </summary>
        ReadOnly Property Keepalive As Integer?
        ReadOnly Property Holdtime As Integer?
        ReadOnly Property EbgpMultihop As Integer?
        ReadOnly Property ConnectedCheck As AccessLists.AdminState?
        ReadOnly Property UpdateSource As String
        ''' <summary>
        ''' All six route maps, filter lists and prefix lists share the type BgpRib.IAccessList, so
        ''' the compiler cannot catch an inbound list placed in an outbound slot or a filter list
        ''' used as a prefix list.
        ''' </summary>
        ReadOnly Property InboundRouteMap As BgpRib.IAccessList
        ReadOnly Property OutboundRouteMap As BgpRib.IAccessList
        ReadOnly Property InboundFilterList As BgpRib.IAccessList
        ReadOnly Property OutboundFilterList As BgpRib.IAccessList
        ReadOnly Property InboundPrefixList As BgpRib.IAccessList
        ReadOnly Property OutboundPrefixList As BgpRib.IAccessList
        ReadOnly Property Weight As Integer?
        ''' <summary>
        ''' Unlike ConnectedCheck, NextHopSelf is not nullable, so every neighbor reports a state
        ''' for it.
        ''' </summary>
        ReadOnly Property NextHopSelf As AccessLists.AdminState
    End Interface

    ''' <summary>
    ''' IBgpProcess and IBgpInstance both extend Api.IPeerHost. RouterID here is an IPv4Address,
    ''' while IBgpInstance.LocalRouterID is a String.
    ''' </summary>
    Friend Interface IBgpProcess
        Inherits Api.IPeerHost
        ReadOnly Property LogNeighborChanges As AccessLists.AdminState
        ReadOnly Property RouterID As nsEngine.IPv4Address
        ''' <summary>
        ''' Peers and Networks are exposed only as IEnumerable, so callers can read them but cannot
        ''' add or remove entries through this interface.
        ''' </summary>
        ReadOnly Property Peers As IEnumerable(Of INeighborConfig)
        ReadOnly Property Networks As IEnumerable(Of INetworkStatement)
        ''' <summary>
        ''' Nullable, so a process may have no configured default local preference, and callers need
        ''' their own fallback.
        ''' </summary>
        ReadOnly Property ConfiguredDefaultLocalPreference As Integer?
    End Interface

    ''' <summary>
    ''' RemoteRouterID is a String, while IBgpRoute.LearnedFromRouterID is an IPv4Address, so
    ''' compare them in a common form.
    ''' </summary>
    Friend Interface IBgpSession
        ReadOnly Property RemoteRouterID As String
        ReadOnly Property LocalHost As String
        ReadOnly Property LocalPort As Integer
        ''' <summary>
        ''' Because External is 0, a session whose link type was never set reports External.
        ''' </summary>
        ReadOnly Property LinkType As LinkType
        ReadOnly Property MessageStatistics As MessageCounters
        ReadOnly Property Holdtime As Integer
        ReadOnly Property Keepalive As Integer
        ReadOnly Property LastRead As TimeSpan
        ReadOnly Property LastWrite As TimeSpan
        ReadOnly Property OutgoingTtl As Integer
        ReadOnly Property PrefixesSent As Integer
        ReadOnly Property PrefixesReceived As Integer
        ReadOnly Property Neighbor As String
        ReadOnly Property RemoteAS As String
        ReadOnly Property State As AccessLists.PeerState
        ReadOnly Property Uptime As TimeSpan
        ReadOnly Property ConfiguredKeepalive As Integer?
        ReadOnly Property ConfiguredHoldtime As Integer?
        ''' <summary>
        ''' Filter lists are Strings here, while INeighborConfig holds them as BgpRib.IAccessList
        ''' objects.
        ''' </summary>
        ReadOnly Property InboundFilterList As String
        ReadOnly Property OutboundFilterList As String
        Function GetTotalPrefixesUsed() As Integer
    End Interface

    ''' <summary>
    ''' Internal is 1 and External is 0, so an unassigned LinkType reads as External.
    ''' </summary>
    Friend Enum LinkType As Integer
        Internal = 1
        External = 0
    End Enum

    Friend Interface IBgpRoute
        ''' <summary>
        ''' The network is a single IPv4Subnet, while INetworkStatement carries the address and mask
        ''' as separate values.
        ''' </summary>
        ReadOnly Property Network As nsEngine.IPv4Subnet
        ReadOnly Property NextHop As nsEngine.IPv4Address
        ReadOnly Property Metric As Integer
        ReadOnly Property LocalPreference As Integer
        ReadOnly Property Weight As Integer
        ReadOnly Property Origin As BgpAttributes.BgpOrigin
        ReadOnly Property Path As BgpAttributes.AsPath
        ''' <summary>
        ''' A route can carry several status codes at once, so test for membership instead of
        ''' expecting exactly one.
        ''' </summary>
        ReadOnly Property StatusCodes As IEnumerable(Of BgpAttributes.BgpStatusCode)
        ReadOnly Property LearnedFromRouterID As nsEngine.IPv4Address
    End Interface

    Friend Interface IBgpRouteTable
        ''' <summary>
        ''' LocalRouterID is an IPv4Address here, matching IBgpProcess.RouterID but not the String
        ''' IBgpInstance.LocalRouterID.
        ''' </summary>
        ReadOnly Property LocalRouterID As nsEngine.IPv4Address
        Function GetRoutes() As IEnumerable(Of IBgpRoute)
        ReadOnly Property TableVersion As Integer
        ''' <summary>
        ''' Returns a sequence, so one address may match zero, one or several routes, and callers
        ''' must handle each case.
        ''' </summary>
        Function GetRoutesByAddress(ByVal address As nsEngine.IPv4Address) As IEnumerable(Of IBgpRoute)
    End Interface

    Friend Interface IBgpNeighborStatistics
        ReadOnly Property MessagesReceived As Integer
        ReadOnly Property MessagesSent As Integer
        ReadOnly Property PrefixCount As Integer
        ReadOnly Property NeighborID As String
        ReadOnly Property RemoteAS As String
        ReadOnly Property State As AccessLists.PeerState
        ReadOnly Property UpTime As TimeSpan
    End Interface

    ''' <summary>
    ''' Neighbors yields IBgpNeighborStatistics, a narrower read-only view than IBgpSession, so
    ''' timers, TTL and filter lists are not reachable through this interface.
    ''' </summary>
    Friend Interface IBgpInstance
        Inherits Api.IPeerHost
        ReadOnly Property LocalRouterID As String
        ReadOnly Property LocalAS As Integer
        ReadOnly Property TableVersion As Integer
        ReadOnly Property Neighbors As IEnumerable(Of IBgpNeighborStatistics)
    End Interface
End Namespace
