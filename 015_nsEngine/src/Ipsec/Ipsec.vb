' Contracts for tunnel peers. ConnectionState records both a connection's progress and a tunnel
' mode. IPeerInfo gives a peer's address, its packet route handle and its policy notifier, and
' IPeerDetails and IPeerRoutes build on it. IPeerEventSink receives peer additions and received
' packets, and IAddressResolver turns a name into an address.
Namespace Ipsec
    Public Enum ConnectionState As Integer
        Idle = 0
        Connecting = 1
        Connected = 2
        Faulted = 3
        ' Tunnel modes: gre ip (point-to-point), gre multipoint, ipv6ip and gre ipv6.
        PointToPoint = 4
        ''' <summary>
        ''' GreIp shares the value 4 with PointToPoint, so the two names cannot be told apart at run
        ''' time.
        ''' </summary>
        GreIp = PointToPoint
        Multipoint = 5
        ipv6ip = 6
        GreIpv6Ip = 7
    End Enum

    Public Interface IPeerEventSink
        Sub OnPeerAdded(ByVal binder As Api.InterfaceBinderBase, ByVal address As nsEngine.IPv4Address)
        Sub ProcessReceivedPacket(ByVal binder As Api.InterfaceBinderBase)
    End Interface

    Public Interface IPeerInfo
        ReadOnly Property Address As nsEngine.IPv4Address
        ReadOnly Property Routes As Api.InterfaceHandle(Of Forwarding.DataPacket)
        ReadOnly Property Policy As Api.NotifierBase
    End Interface

    Public Interface IPeerDetails
        Inherits IPeerInfo
        ReadOnly Property PeerAddress As nsEngine.IPv4Address
    End Interface

    Public Interface IPeerRoutes
        Inherits IPeerInfo
        ''' <summary>
        ''' Peer routes are looked up by peer address, and RemovePeer takes the same key.
        ''' </summary>
        Function GetPeerRoutes(ByVal address As nsEngine.IPv4Address) As IEnumerable(Of Nhrp.IRouteInfo)
        Sub RemovePeer(ByVal address As nsEngine.IPv4Address)
    End Interface

    Public Interface IPeerSettings
        ReadOnly Property Name As String
        ReadOnly Property Description As String
        ReadOnly Property State As ConnectionState
        ReadOnly Property IsEnabled As Boolean
        ReadOnly Property IsActive As Boolean
        ReadOnly Property Label As String
        ReadOnly Property Tag As String
    End Interface

    Public Interface IAddressResolver
        Function Resolve(ByVal name As String) As nsEngine.IPv4Address
    End Interface
End Namespace
