Imports nsEngine

Namespace NhrpProtocol
    ''' <summary>
    ''' Kind of a cache entry. A complete entry learned by registration or resolution is dynamic.
    ''' </summary>
    Public Enum EntryKind As Integer
        Incomplete = 0
        Dynamic = 1
        Complete = 1
        [Static] = 2
    End Enum

    ''' <summary>
    ''' NHRP packet types, numbered as in the protocol.
    ''' </summary>
    Public Enum NhrpPacketType As Integer
        ResolutionRequest = 1
        ResolutionReply = 2
        RegistrationRequest = 3
        RegistrationReply = 4
        TrafficIndication = 8
    End Enum

    ''' <summary>
    ''' What a cache entry takes from a request that registers or resolves it: the holding time,
    ''' the reply and request flags and the request ID.
    ''' </summary>
    Public Interface HoldInfo
        ReadOnly Property HoldingTime() As UInt16
        ReadOnly Property IsReply() As Boolean
        ReadOnly Property IsRequest() As Boolean
        ReadOnly Property RequestId() As UInt32
    End Interface

    ''' <summary>
    ''' The addresses of the client that sent a request.
    ''' </summary>
    Public Interface IRequestInfo
        ReadOnly Property ClientProtocolAddress() As IPv4Address
        ReadOnly Property SourceNbmaAddress() As IPv4Address
    End Interface

    ''' <summary>
    ''' Interface name, lifetime and remaining hold time of a next hop.
    ''' </summary>
    Public Interface INextHopInfo
        Function GetInterfaceName() As String
        Function GetLifetime() As TimeSpan
        Function GetRemainingTime() As TimeSpan
    End Interface

    ''' <summary>
    ''' An NHRP cache entry as the cache display writes it.
    ''' </summary>
    Public Interface INhrpEntry
        ReadOnly Property Age() As TimeSpan
        ReadOnly Property ExpiryTime() As TimeSpan
        ReadOnly Property InterfaceName() As String
        ReadOnly Property IsAuthoritative() As Boolean
        ReadOnly Property IsImplicit() As Boolean
        ReadOnly Property IsLocal() As Boolean
        ReadOnly Property IsNat() As Boolean
        ReadOnly Property IsNegative() As Boolean
        ReadOnly Property IsNoSocket() As Boolean
        ReadOnly Property IsRegistered() As Boolean
        ReadOnly Property IsRouter() As Boolean
        ReadOnly Property IsTemporary() As Boolean
        ReadOnly Property IsUnique() As Boolean
        ReadOnly Property Kind() As EntryKind
        Property NbmaAddress() As IPv4Address
        ReadOnly Property NetworkAddress() As IPv4Subnet
        Property NextHopAddress() As IPv4Address
        ReadOnly Property Requests() As IEnumerable(Of KeyValuePair(Of UInteger, IPv4Address))
    End Interface

    ''' <summary>
    ''' The NHRP configuration and cache of an interface, for the configuration and cache output.
    ''' </summary>
    Public Interface INhrpDataSource
        Function GetMulticastTargets() As IEnumerable(Of MulticastTarget)
        Function GetCacheEntries() As IEnumerable(Of CacheEntry)
        Function GetServers() As IEnumerable(Of IPv4Address)
        Function GetStaticMappings() As IEnumerable(Of NbmaMapping)
        Function GetNetworkId() As UInt32
        Function IsMulticastDynamic() As Boolean
        Function IsRedirectEnabled() As Boolean
        Function IsShortcutEnabled() As Boolean
    End Interface

    ''' <summary>
    ''' Enabled, network ID, subscription and ready state of an NHRP client.
    ''' </summary>
    Public Interface IClockState
        Function GetCurrentTime() As UInt32
        Function GetIsEnabled() As Boolean
        Function GetIsReady() As Boolean
        Function GetIsSubscribed() As Boolean
    End Interface

    ''' <summary>
    ''' The tunnel interface an NHRP client runs on: its name, its state, its availability gained
    ''' (InterfaceUp) and lost (InterfaceDown), and a received packet.
    ''' </summary>
    Public Interface NhrpInterface
        ReadOnly Property InterfaceName() As String
        ReadOnly Property InterfaceStatus() As Api.AvailabilityState
        Event InterfaceUp As EventHandler(Of Api.AvailabilityEventArgs)
        Event InterfaceDown As EventHandler(Of Api.AvailabilityEventArgs)
        Event PacketReceived As EventHandler(Of PacketEventArgs)
    End Interface

    ''' <summary>
    ''' The addresses an NHRP client sends from (its tunnel address and its NBMA source address) and
    ''' the way it sends.
    ''' </summary>
    Public Interface NhrpInterface2
        Inherits NhrpInterface, Api.PeerHandle(Of Api.InterfaceBinderBase)
        ReadOnly Property TunnelAddress() As IPv4Address
        ReadOnly Property SourceNbmaAddress() As IPv4Address
    End Interface
End Namespace
