Imports nsEngine

Namespace Nhrp
    ''' <summary>
    ''' State of an NHRP peer entry. Down, NHRP, IKE and Interfacestate are the tunnel states shown
    ''' by the peer report (any other prints UP); the Activ... and Holddown values are the
    ''' activation of a cache entry.
    ''' </summary>
    Public Enum EntryState As Integer
        Down = 0
        Up = 1
        NHRP = 2
        IKE = 3
        Interfacestate = 4
        Activating = 5
        Activated = 6
        Holddown = 7
        Deactivated = 8
    End Enum

    ''' <summary>
    ''' Attributes of an NHRP peer, in the letters of the peer report.
    ''' </summary>
    Public Enum PeerFlag As Integer
        Incomplete = 0
        Invalid = 1
        Dynamic = 2
        [Static] = 3
        NAT = 4
        Local = 5
    End Enum

    ''' <summary>
    ''' A peer entry of an NHRP interface: its addresses, state and activation. The tunnel calls
    ''' Activate and Deactivate as it gains and loses availability, StopHoldingTimer on traffic
    ''' from the peer or a reset of its sessions, and StartHoldingTimer when the peer is removed.
    ''' </summary>
    Public Interface IEntryState
        ReadOnly Property Name() As String
        ReadOnly Property NBMAAddress() As IPv4Address
        ReadOnly Property State() As EntryState
        ReadOnly Property TunnelAddress() As IPv4Address
        Sub Activate()
        Sub Deactivate()
        Sub StartHoldingTimer()
        Sub StopHoldingTimer()
        Function IsDeleted() As Boolean
        Function IsUnicast() As Boolean
    End Interface

    ''' <summary>
    ''' A peer entry as the peer report shows it.
    ''' </summary>
    Public Interface IEntryTimer
        ReadOnly Property Attributes() As IEnumerable(Of PeerFlag)
        ReadOnly Property DownUpTime() As TimeSpan
        ReadOnly Property ElapsedTime() As TimeSpan
        ReadOnly Property NBMAAddress() As IPv4Address
        ReadOnly Property State() As EntryState
        ReadOnly Property TunnelAddress() As IPv4Address
    End Interface

    ''' <summary>
    ''' A destination that tunnel traffic is sent to; NBMAAddress is the outer address.
    ''' </summary>
    Public Interface IRouteInfo
        ReadOnly Property NBMAAddress() As IPv4Address
        Function GetGroupAddress() As IPv4Address
        Function GetMulticastAddress() As IPv4Address
    End Interface

    ''' <summary>
    ''' The NHRP protocol of an interface, as its peer list sees it.
    ''' </summary>
    Public Interface INextHopNotifier
        Event PeerAdded As EventHandler(Of PeerEventArgs)
        Event PeerRemoved As EventHandler(Of PeerEventArgs)
        Event NextHopAdded As EventHandler(Of PeerEventArgs)
        Event NextHopRemoved As EventHandler(Of PeerEventArgs)
        ReadOnly Property InterfaceName() As String
        ReadOnly Property Routes() As IEnumerable(Of IRouteInfo)
        Sub AddServer(ByVal address As IPv4Address)
        Function GetFirstServerAddress(ByVal address As IPv4Address) As IPv4Address
    End Interface

    ''' <summary>
    ''' An NHRP interface and its peers, for the peer report.
    ''' </summary>
    Public Interface IInterfaceInfo
        ReadOnly Property InterfaceName() As String
        ReadOnly Property Peers() As IEnumerable(Of IEntryTimer)
    End Interface
End Namespace
