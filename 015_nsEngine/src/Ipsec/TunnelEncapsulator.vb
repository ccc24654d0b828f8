' Wraps inner packets in TunnelPacket objects keyed with the tunnel's Lifetime value, and unwraps
' them only when an incoming key matches that same value. Two IPeerEventSink handlers drive the
' Encapsulator. The multicast handler sends one encapsulated copy per route returned for a new
' peer, while the point-to-point handler sends to one configured peer and filters received packets
' by source. Received packets arrive as DataPacket objects whose Data holds the TunnelPacket, and
' unwrapped inner packets go to the tunnel's Policy queue. The file also holds interface locators
' that look up by address or name on every read, a tunnel status formatter, and NegatableFlag
' option holders.
Imports nsEngine
Imports Api
Imports Forwarding

#Region "--- CLASS DECLARATIONS ---"

Namespace Ipsec
''' <summary>
''' Stateless apart from the tunnel it is bound to; the same instance serves both directions, so
''' sender and receiver agree on a key only when their tunnels report the same Lifetime.
''' </summary>
Public Class Encapsulator

    ' Public events
    Public Event PacketEncapsulated As EventHandler(Of PacketEventArgs)

    ''' <summary>
    ''' Read on every call rather than copied at construction, so a Lifetime change on the tunnel
    ''' takes effect for the next packet in either direction.
    ''' </summary>
    Private m_Tunnel As IpsecTunnel

#Region "--- GLOBAL METHODS ---"

    Public Sub New(ByVal tunnel As IpsecTunnel)
        If tunnel Is Nothing Then Throw New ArgumentNullException("tunnel")
        m_Tunnel = tunnel
    End Sub

    ''' <summary>
    ''' Cannot report failure: the result keeps the constructor's Success = True, and the packet is
    ''' wrapped as is, with the tunnel's current Lifetime stamped as the key.
    ''' </summary>
    Public Function Encapsulate(ByVal packet As InterfaceBinderBase, ByRef encapsulatedPacket As TunnelPacket) As EncapsulationResult
        Dim results As New EncapsulationResult
        encapsulatedPacket = New TunnelPacket()
        encapsulatedPacket.Key = m_Tunnel.Lifetime
        encapsulatedPacket.EncapsulatedPacket = packet
        Return results
    End Function

    Public Function Decapsulate(ByVal packet As TunnelPacket, ByRef encapsulatedPacket As InterfaceBinderBase) As EncapsulationResult
        Dim results As New EncapsulationResult
        results.Success = False
        ' Example: Lifetime 3600 and packet key 1800 return Success False with the mismatch
        ' message and leave encapsulatedPacket unassigned, so callers must test Success before
        ' using it.
        If Not (packet.Key = m_Tunnel.Lifetime) Then results.Message = String.Format("Tunnel key mismatch; expected {0} and received {1}.", m_Tunnel.Lifetime, packet.Key) : Return results

        results.Success = True
        encapsulatedPacket = packet.EncapsulatedPacket
        Return results
    End Function

#End Region


End Class

''' <summary>
''' Addresses and protocols are carried as plain strings; the constructor sets none of them, so each
''' starts as Nothing until the raiser fills it.
''' </summary>
Public Class PacketEventArgs
    Inherits EventArgs

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property DestinationAddress() As String
    Public Property SourceAddress() As String
    Public Property Layer3Protocol() As String
    Public Property Layer4Protocol() As String

End Class

''' <summary>
''' Defaults to success with an empty message, so code only has to touch the fields when something
''' goes wrong.
''' </summary>
Public Class EncapsulationResult
    ' The results of the encapsulation process.

    Public Sub New()
        Success = True
        Message = String.Empty
    End Sub

    Public Property Success() As Boolean
    Public Property Message() As String

End Class

''' <summary>
''' A receiving Encapsulator releases EncapsulatedPacket only when Key equals its tunnel's Lifetime.
''' </summary>
Public Class TunnelPacket
    Inherits InterfaceProviderBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property Key() As UInt32
    Public Property EncapsulatedPacket() As InterfaceBinderBase

    ''' <summary>
    ''' The router argument is ignored; the provider is whatever tunnel host the given interface
    ''' exposes, and CreateProvider simply delegates here.
    ''' </summary>
    Friend Function GetTunnel(ByVal the_router As nsEngine.[global].router_type, ByVal inInterface As nsEngine.[global].int_type) As IProtocolHost(Of InterfaceProviderBase)
        Return inInterface.Tunnel
    End Function

    Friend Overrides Function CreateProvider(ByVal router As nsEngine.[global].router_type, ByVal [interface] As nsEngine.[global].int_type) As IProtocolHost(Of InterfaceProviderBase)
        Return GetTunnel(router, [interface])
    End Function

End Class
End Namespace
#End Region

#Region "--- CLASS DECLARATION ---"

Namespace Ipsec
''' <summary>
''' Works against IPeerRoutes, so outgoing traffic is addressed per route rather than to one fixed
''' peer.
''' </summary>
Public Class MulticastTunnelHandler
    Implements IPeerEventSink

    Private m_Encapsulator As Encapsulator
    Private m_Tunnel As IPeerRoutes

#Region "--- GLOBAL METHODS ---"

    Public Sub New(ByVal encapsulator As Encapsulator, ByVal tunnel As IPeerRoutes)
        If encapsulator Is Nothing Then Throw New ArgumentNullException("encapsulator")
        If tunnel Is Nothing Then Throw New ArgumentNullException("tunnel")

        m_Encapsulator = encapsulator
        m_Tunnel = tunnel
    End Sub

    Public Sub ProcessReceivedPacket(ByVal packet As InterfaceBinderBase) Implements IPeerEventSink.ProcessReceivedPacket
        Dim encapsulatedPacket As NetworkPacket = Nothing
        ' Assumes the incoming binder is a DataPacket whose Data is a TunnelPacket; a key mismatch
        ' drops the packet silently with no event or log.
        Dim tunnelPacket As DataPacket = packet
        Dim deencapsulatedResults As EncapsulationResult = m_Encapsulator.Decapsulate(tunnelPacket.Data, encapsulatedPacket)
        If Not deencapsulatedResults.Success Then Return

        ' An unwrapped NHRP resolution request first removes the peer registered under its source
        ' address; the request itself is still queued below.
        If TypeOf encapsulatedPacket Is NhrpProtocol.ResolutionRequest Then
            m_Tunnel.RemovePeer(encapsulatedPacket.Source)
        End If

        m_Tunnel.Policy.EnqueueUnwrapped(encapsulatedPacket)

    End Sub

    Public Sub OnPeerAdded(ByVal packet As InterfaceBinderBase, ByVal address As nsEngine.IPv4Address) Implements IPeerEventSink.OnPeerAdded

        ' all the destinations behind the tunnel will get their own tunnel but same key
        ' build these nodes tunnels and send it to them.
        Dim sourceInterface As NetworkPacket = packet
        ' The same inner packet is encapsulated anew for each route, so every destination gets its
        ' own TunnelPacket carrying the same key.
        For Each destination As Nhrp.IRouteInfo In m_Tunnel.GetPeerRoutes(address)
            Dim encapsulatedPacket As TunnelPacket
            Dim encapsulatedResults As EncapsulationResult
            encapsulatedResults = m_Encapsulator.Encapsulate(sourceInterface, encapsulatedPacket)
            If Not encapsulatedResults.Success Then Continue For

            ' we've encapsulated this packet.
            Dim outgoingTunnel As New DataPacket()
            ' The outer source is always the tunnel's own address, whichever route is being
            ' served.
            outgoingTunnel.Source = m_Tunnel.Address
            ' Only the outer header targets the route's NBMA address. The inner packet is carried
            ' unchanged.
            outgoingTunnel.Destination = destination.NBMAAddress
            outgoingTunnel.Data = encapsulatedPacket

            ' A unicast peer is removed inside the loop after its packet is built, so with several
            ' routes RemovePeer runs once per route; multicast addresses stay registered.
            If Not nsEngine.IPv4Address.IsMulticast(address) Then
                m_Tunnel.RemovePeer(address)
            End If

            ' Each route's packet is forwarded as soon as it is built, before the next route is
            ' processed.
            m_Tunnel.Routes.ForwardOutbound(outgoingTunnel)
        Next

    End Sub

#End Region

End Class
End Namespace
#End Region

#Region "--- CLASS DECLARATION ---"

Namespace Ipsec
''' <summary>
''' Point-to-point variant: the only valid remote end is m_Tunnel.PeerAddress, used both to filter
''' incoming packets and to address outgoing ones.
''' </summary>
Public Class PointToPointTunnelHandler
    Implements IPeerEventSink

    Private m_Encapsulator As Encapsulator
    Private m_Tunnel As IPeerDetails

    Public Sub New(ByVal encapsulator As Encapsulator, ByVal tunnel As IPeerDetails)
        If encapsulator Is Nothing Then Throw New ArgumentNullException("encapsulator")
        If tunnel Is Nothing Then Throw New ArgumentNullException("tunnel")

        m_Encapsulator = encapsulator
        m_Tunnel = tunnel
    End Sub

    Public Sub ProcessReceivedPacket(ByVal packet As InterfaceBinderBase) Implements IPeerEventSink.ProcessReceivedPacket
        Dim encapsulatedPacket As InterfaceBinderBase = Nothing
        Dim tunnelPacket As DataPacket = packet

        ' With no peer configured, every received packet is dropped before any decapsulation is
        ' tried.
        If m_Tunnel.PeerAddress Is Nothing Then Return
        ' check if these the right GRE endpoints
        If Not (tunnelPacket.Source.ToString = m_Tunnel.PeerAddress.ToString) Then Return
        Dim deencapsulatedResults As EncapsulationResult = m_Encapsulator.Decapsulate(tunnelPacket.Data, encapsulatedPacket)
        If Not deencapsulatedResults.Success Then Return


        m_Tunnel.Policy.EnqueueUnwrapped(encapsulatedPacket)

    End Sub

    ''' <summary>
    ''' The address argument is not used: the encapsulated packet always goes to the configured
    ''' PeerAddress.
    ''' </summary>
    Public Sub OnPeerAdded(ByVal packet As InterfaceBinderBase, ByVal address As nsEngine.IPv4Address) Implements IPeerEventSink.OnPeerAdded

        Dim sourceInterface As InterfaceBinderBase = packet
        Dim encapsulatedPacket As TunnelPacket = Nothing
        Dim encapsulatedResults As EncapsulationResult
        encapsulatedResults = m_Encapsulator.Encapsulate(sourceInterface, encapsulatedPacket)
        If Not encapsulatedResults.Success Then Return

        ' we've encapsulated this packet.
        Dim outgoingTunnel As New DataPacket()
        ' The outer header runs from the tunnel's own address to the configured peer, the reverse
        ' of the filter used on receive.
        outgoingTunnel.Source = m_Tunnel.Address
        outgoingTunnel.Destination = m_Tunnel.PeerAddress
        outgoingTunnel.Data = encapsulatedPacket

        m_Tunnel.Routes.ForwardOutbound(outgoingTunnel)

    End Sub

End Class
End Namespace
#End Region

#Region "--- TUNNEL CLASS ---"

Namespace Api
''' <summary>
''' Lets callers read an interface's handle, address and availability without knowing whether it was
''' configured by address or by name.
''' </summary>
Public MustInherit Class InterfaceLocator
    Public MustOverride ReadOnly Property [Interface]() As InterfaceHandle(Of DataPacket)
    Public MustOverride ReadOnly Property Address() As nsEngine.IPv4Address
    Public MustOverride ReadOnly Property Kind() As AvailabilityState
End Class

''' <summary>
''' Holds only the address and the lookup source; the interface itself is never stored.
''' </summary>
Public Class AddressInterfaceLocator
    Inherits InterfaceLocator

    Private m_Address As nsEngine.IPv4Address
    Private m_InterfaceQueryable As IAccessListEvents

    Public Sub New(ByVal address As nsEngine.IPv4Address, ByVal interfaceQueryable As IAccessListEvents)
        If address Is Nothing Then Throw New ArgumentNullException("address")
        If interfaceQueryable Is Nothing Then Throw New ArgumentNullException("interfaceQueryable")
        m_Address = address
        m_InterfaceQueryable = interfaceQueryable
    End Sub

    ''' <summary>
    ''' Each read performs a new lookup, so the result follows later interface changes instead of a
    ''' cached value.
    ''' </summary>
    Public Overrides ReadOnly Property [Interface]() As InterfaceHandle(Of DataPacket)
        Get
            Return m_InterfaceQueryable.FindInterfaceByAddress(m_Address)
        End Get
    End Property

    Public Overrides ReadOnly Property Address() As nsEngine.IPv4Address
        Get
            Return m_Address
        End Get
    End Property

    Public Overrides ReadOnly Property Kind() As AvailabilityState
        Get
            Dim physInterface As IInterfaceResult = m_InterfaceQueryable.FindInterfaceByAddress(m_Address)
            ' When no interface holds the address, Kind returns Nothing, which is the default
            ' AvailabilityState value.
            If Not (physInterface Is Nothing) Then Return physInterface.InterfaceState
            Return Nothing
        End Get
    End Property

End Class

''' <summary>
''' Unlike the address locator, no arguments are checked, so a Nothing name or source is accepted
''' here and only surfaces on first property read.
''' </summary>
Public Class NameInterfaceLocator
    Inherits InterfaceLocator

    Private m_InterfaceName As String
    Private m_InterfaceQueryable As ICommandEvents

    Public Sub New(ByVal name As String, ByVal interfaceQueryable As ICommandEvents)
        m_InterfaceName = name
        m_InterfaceQueryable = interfaceQueryable
    End Sub

    Public Overrides ReadOnly Property [Interface]() As InterfaceHandle(Of DataPacket)
        Get
            Return m_InterfaceQueryable.FindInterfaceByName(m_InterfaceName)
        End Get
    End Property

    Public Overrides ReadOnly Property Address() As nsEngine.IPv4Address
        Get
            ' The lookup result is read directly, so the name must resolve to an interface
            ' whenever Address or Kind is read.
            Return m_InterfaceQueryable.FindInterfaceByName(m_InterfaceName).InterfaceIPv4Address
        End Get
    End Property

    Public Overrides ReadOnly Property Kind() As AvailabilityState
        Get
            Return m_InterfaceQueryable.FindInterfaceByName(m_InterfaceName).InterfaceState
        End Get
    End Property

End Class
End Namespace
#End Region

Namespace Ipsec
Public Module TunnelReportFormatter
    ''' <summary>
    ''' Example: Name "Tunnel0", empty Description and State GreIp give "  Tunnel source Tunnel0,
    ''' destination UNKNOWN" followed by "  Tunnel protocol/transport GRE/IP" and the fixed lines.
    ''' </summary>
    Public Function DescribeTunnel(ByVal tunnelInterface As IPeerSettings) As String
        Dim line As System.Text.StringBuilder = New System.Text.StringBuilder()

        Dim source As String
        If String.IsNullOrEmpty(tunnelInterface.Name) = True Then
            source = "UNKNOWN"
        Else
            source = tunnelInterface.Name
        End If

        Dim destination As String
        If String.IsNullOrEmpty(tunnelInterface.Description) = True Then
            destination = "UNKNOWN"
        Else
            destination = tunnelInterface.Description
        End If

        line.AppendFormat("  Tunnel source {0}, destination {1}", source, destination).AppendLine()
        ' GreIp maps to GRE/IP, both ipv6ip and GreIpv6Ip map to IPv6/IP, and every other state
        ' falls through to multi-GRE/IP.
        If (tunnelInterface.State = ConnectionState.GreIp) Then
            line.AppendLine("  Tunnel protocol/transport GRE/IP")
        ElseIf (tunnelInterface.State = ConnectionState.ipv6ip Or tunnelInterface.State = ConnectionState.GreIpv6Ip) Then
            line.AppendLine("  Tunnel protocol/transport IPv6/IP")
        Else
            line.AppendLine("  Tunnel protocol/transport multi-GRE/IP")
        End If
        ' Everything from here on is fixed text and does not depend on tunnelInterface.
        line.AppendLine("    Key disabled, sequencing disabled")
        line.AppendLine("    Checksumming of packets disabled")
        line.AppendLine("  Tunnel TTL 255")
        line.AppendLine("  Fast tunneling enabled")
        line.AppendLine("  Tunnel transmit bandwidth 8000 (kbps)")
        line.AppendLine("  Tunnel receive bandwidth 8000 (kbps)")

        Return line.ToString()
    End Function
End Module
End Namespace

Namespace Api
''' <summary>
''' This and the option classes below are plain property holders with no validation; each pairs a
''' parsed value with the source that can resolve it.
''' </summary>
Public Class InterfaceNameOption
    Inherits NegatableFlag

    Private _Name As String
    Private _NameQueryable As ICommandEvents

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property NameQueryable() As ICommandEvents
        Get
            Return _NameQueryable
        End Get
        Set(ByVal value As ICommandEvents)
            _NameQueryable = value
        End Set
    End Property


End Class

Public Class InterfaceAddressOption
    Inherits NegatableFlag

    Private _Address As nsEngine.IPv4Address
    Private _AddressQueryable As IAccessListEvents

    Public Property Address() As nsEngine.IPv4Address
        Get
            Return _Address
        End Get
        Set(ByVal value As nsEngine.IPv4Address)
            _Address = value
        End Set
    End Property


    Public Property AddressQueryable() As IAccessListEvents
        Get
            Return _AddressQueryable
        End Get
        Set(ByVal value As IAccessListEvents)
            _AddressQueryable = value
        End Set
    End Property

End Class
End Namespace

Namespace Ipsec
''' <summary>
''' Stores a ConnectionState, the same enum the report formatter uses to pick the protocol/transport
''' line.
''' </summary>
Public Class TunnelModeOption
    Inherits NegatableFlag

    Private _Mode As ConnectionState

    Public Property Mode() As ConnectionState
        Get
            Return _Mode
        End Get
        Set(ByVal value As ConnectionState)
            _Mode = value
        End Set
    End Property

End Class

Public Class AddressOption
    Inherits NegatableFlag

    Private _Address As IPv4Address

    Public Property Address() As IPv4Address
        Get
            Return _Address
        End Get
        Set(ByVal value As IPv4Address)
            _Address = value
        End Set
    End Property


End Class

Public Class HostnameOption
    Inherits NegatableFlag

    Private _Hostname As String
    Private _Resolver As IAddressResolver

    Public Property Hostname() As String
        Get
            Return _Hostname
        End Get
        Set(ByVal value As String)
            _Hostname = value
        End Set
    End Property

    Public Property Resolver() As IAddressResolver
        Get
            Return _Resolver
        End Get
        Set(ByVal value As IAddressResolver)
            _Resolver = value
        End Set
    End Property

End Class

''' <summary>
''' The query source has only a Friend accessor, so code outside this assembly can set the profile
''' name but not the source that resolves it.
''' </summary>
Public Class ProfileOption
    Inherits NegatableFlag

    Private _ProfileName As String
    Private _QueryExecuter As App.IpsecProfiles.ICommandEventSource

    Public Property ProfileName() As String
        Get
            Return _ProfileName
        End Get
        Set(ByVal value As String)
            _ProfileName = value
        End Set
    End Property

    Friend Property QueryExecutor() As App.IpsecProfiles.ICommandEventSource
        Get
            Return _QueryExecuter
        End Get
        Set(ByVal value As App.IpsecProfiles.ICommandEventSource)
            _QueryExecuter = value
        End Set
    End Property
End Class

''' <summary>
''' Key is an unsigned 32-bit value, the same type as TunnelPacket.Key.
''' </summary>
Public Class KeyOption
    Inherits NegatableFlag

    Private _Key As UInt32

    Public Property Key() As UInt32
        Get
            Return _Key
        End Get
        Set(ByVal value As UInt32)
            _Key = value
        End Set
    End Property


End Class
End Namespace
