' Applies tunnel configuration options to the fields of IpsecTunnel and exposes that state through
' the NHRP and peer interfaces it implements. Options that affect reachability (source,
' destination and mode) call QueueUpdate, which later recomputes availability from _sourceName,
' _sourceLocator, _connectionState and _destination. Key, ISAKMP profile and tunnel address
' changes do not queue an update. Inbound and malformed packets produce rate-limited notices and
' stop the holding timer of NHRP entries whose tunnel address matches the inner packet's source,
' while RemovePeer starts those timers. Availability changes from the base component are passed to
' NHRP listeners and then applied to every entry.
Namespace Ipsec
Partial Public Class IpsecTunnel
    Implements NhrpProtocol.NhrpInterface2
    Implements IPeerDetails
    Implements IPeerRoutes
    Implements IPeerSettings
    Implements nsEngine.SDM.IVpnTunnel

#Region "Data Members"
    ''' <summary>
    ''' NHRP client created in the constructor with this tunnel as its interface; _tunnelEntries is
    ''' built over it.
    ''' </summary>
    Private _nhrpClient As NhrpProtocol.NhrpClient
    Private _connectionState As ConnectionState
    ''' <summary>
    ''' Handler that receives forwarded traffic. ApplyModeEvent swaps it between a point-to-point
    ''' and a multicast handler, and only Forward and ForwardOutbound call it, and only while the
    ''' tunnel is Up.
    ''' </summary>
    Private _peerSink As IPeerEventSink
    Private _encapsulator As Encapsulator
    ''' <summary>
    ''' _sourceLocator and _sourceName are set or cleared together by ApplyPeerEvent and
    ''' ApplyEndpointEvent, so a non-empty name implies a locator; UpdateAvailability relies on this
    ''' before reading the locator's Kind.
    ''' </summary>
    Private _sourceLocator As Api.InterfaceLocator
    Private _sourceName As String
    Private _destination As String
    ''' <summary>
    ''' Key set by ApplyLifetimeEvent, or 0 when negated. It is reported as Lifetime and, as text,
    ''' as the IPeerSettings label.
    ''' </summary>
    Private _tunnelKey As UInteger
    ''' <summary>
    ''' True from construction until the first UpdateAvailability runs; while set, InterfaceStatus
    ''' reports Unknown instead of the base availability.
    ''' </summary>
    Private _initializing As Boolean
    Private _tunnelEntries As Nhrp.NhrpInterface
    Private _isakmpProfile As App.IpsecProfiles.IpsecProfile
    ''' <summary>
    ''' UpdateAvailability recomputes availability under this lock and TunnelGREState reads under
    ''' it, so a read waits for any recalculation in progress.
    ''' </summary>
    Private m_Locker As Object
    Private _tunnelAddress As nsEngine.IPv4Address
    Private _tunnelMask As nsEngine.IPv4Mask
    ''' <summary>
    ''' Times of the last not-IPsec and bad-message notices. Both start at DateTime's default, so
    ''' the first notice of each kind always passes the 60-second check.
    ''' </summary>
    Private _lastNotIpsecMessage As DateTime
    Private _lastBadMessage As DateTime

    ''' <summary>
    ''' Private events that implement the NHRP interface events. SessionPacket is raised by
    ''' RaiseSessionEvent, and the availability pair by the handlers of the base component's
    ''' AvailabilityGained and AvailabilityLost.
    ''' </summary>
    Private Event SessionPacket As EventHandler(Of NhrpProtocol.PacketEventArgs) Implements NhrpProtocol.NhrpInterface.PacketReceived
    Private Event InterfaceAvailabilityLost As EventHandler(Of Api.AvailabilityEventArgs) Implements NhrpProtocol.NhrpInterface.InterfaceDown
    Private Event InterfaceAvailabilityGained As EventHandler(Of Api.AvailabilityEventArgs) Implements NhrpProtocol.NhrpInterface.InterfaceUp
#End Region
#Region "Properties"
    Public ReadOnly Property NhrpClient() As NhrpProtocol.NhrpClient
        Get
            Return _nhrpClient
        End Get
    End Property

    Public ReadOnly Property TunnelEntries() As Nhrp.NhrpInterface
        Get
            Return _tunnelEntries
        End Get
    End Property

    Public ReadOnly Property Lifetime() As UInteger
        Get
            Return _tunnelKey
        End Get
    End Property

    Private WriteOnly Property TunnelMode() As ConnectionState
        Set(value As ConnectionState)
            ' Assigning the current mode again does nothing; only a real change queues an
            ' availability update.
            If value <> _connectionState Then
                _connectionState = value
                QueueUpdate()
            End If
        End Set
    End Property

    Private WriteOnly Property TunnelDestination() As String
        Set(value As String)
            ' Compared as text. Setting String.Empty clears the destination, which takes a
            ' point-to-point tunnel down at the next update.
            If value <> _destination Then
                _destination = value
                QueueUpdate()
            End If
        End Set
    End Property

    Public Function GetTunnelAddress() As nsEngine.IPv4Address
        Return _tunnelAddress
    End Function

    Public Function GetTunnelMask() As nsEngine.IPv4Mask
        Return _tunnelMask
    End Function

    Private ReadOnly Property TunnelGREState() As Api.AvailabilityState
        Get
            SyncLock m_Locker
                Return MyBase.Availability
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property IsakmpProfile() As App.IpsecProfiles.IpsecProfile
        Get
            Return _isakmpProfile
        End Get
    End Property

    Private ReadOnly Property NhrpSourceAddress() As nsEngine.IPv4Address Implements NhrpProtocol.NhrpInterface2.SourceNbmaAddress
        Get
            Return _sourceLocator.Address
        End Get
    End Property

    Private ReadOnly Property NhrpTunnelAddress() As nsEngine.IPv4Address Implements NhrpProtocol.NhrpInterface2.TunnelAddress
        Get
            Return _tunnelAddress
        End Get
    End Property

    Private ReadOnly _
        Property NhrpName() As String Implements NhrpProtocol.NhrpInterface.InterfaceName
        Get
            Return ComponentName
        End Get
    End Property

    ''' <summary>
    ''' Reports Unknown until the first deferred update has completed, then the base component's
    ''' availability.
    ''' </summary>
    Private ReadOnly Property GRE_TunnelState() As Api.AvailabilityState Implements NhrpProtocol.NhrpInterface.InterfaceStatus
        Get
            If _initializing Then
                Return Api.AvailabilityState.Unknown
            Else
                Return TunnelGREState
            End If
        End Get
    End Property

    Private ReadOnly Property TunnelRegistry() As Api.NotifierBase Implements IPeerInfo.Policy
        Get
            Return Registry
        End Get
    End Property

    Private ReadOnly Property TunnelSourceAddress() As nsEngine.IPv4Address Implements IPeerInfo.Address
        Get
            Return _sourceLocator.Address
        End Get
    End Property

    Private ReadOnly Property SourceInterface() As Api.InterfaceHandle(Of Forwarding.DataPacket) Implements IPeerInfo.Routes
        Get
            Return _sourceLocator.[Interface]
        End Get
    End Property

    ''' <summary>
    ''' Parsed from the destination text on each read, giving a new address object every time;
    ''' Nothing when no destination is configured.
    ''' </summary>
    Private ReadOnly Property PeerAddress() As nsEngine.IPv4Address Implements IPeerDetails.PeerAddress
        Get
            If Not String.IsNullOrEmpty(Me._destination) Then
                Return New nsEngine.IPv4Address(Me._destination)
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Exposed to peers through IPeerSettings.IsActive.
    ''' </summary>
    Public Property UsingPreClassify() As Boolean


    ''' <summary>
    ''' Exposed to peers through IPeerSettings.IsEnabled.
    ''' </summary>
    Public Property PathMtuDiscovery() As Boolean


    Private ReadOnly Property DestinationIPAddress() As String Implements IPeerSettings.Description
        Get
            Return _destination
        End Get
    End Property
    Private ReadOnly Property TunnelConnectionState() As ConnectionState Implements IPeerSettings.State
        Get
            Return _connectionState
        End Get
    End Property
    Private ReadOnly Property PeerPathMtuDiscovery() As Boolean Implements IPeerSettings.IsEnabled
        Get
            Return PathMtuDiscovery
        End Get
    End Property
    Private ReadOnly Property PeerUsingPreClassify() As Boolean Implements IPeerSettings.IsActive
        Get
            Return UsingPreClassify
        End Get
    End Property
    Private ReadOnly Property SourceName() As String Implements IPeerSettings.Name
        Get
            Return _sourceName
        End Get
    End Property
    ''' <summary>
    ''' Key as decimal text; for example, key 100 gives "100" and a negated key gives "0".
    ''' </summary>
    Private ReadOnly Property KeyText() As String Implements IPeerSettings.Label
        Get
            Return CStr(_tunnelKey)
        End Get
    End Property
    Private ReadOnly Property PeerTag() As String Implements IPeerSettings.Tag

    Private ReadOnly _
        Property PeerIPAddress() As nsEngine.IPv4Address Implements nsEngine.SDM.IVpnTunnel.PeerIPAddress
        Get
            If Not String.IsNullOrEmpty(Me._destination) Then
                Return New nsEngine.IPv4Address(Me._destination)
            Else
                Return Nothing
            End If
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' m_Locker is created before QueueUpdate because the deferred update locks on it. The update
    ''' fires about one second later, after the encapsulator and the initial point-to-point peer
    ''' handler below exist.
    ''' </summary>
    Public Sub New(ByVal name As String)
        MyBase.New(name)
        _nhrpClient = New NhrpProtocol.NhrpClient(Me)
        _tunnelEntries = New Nhrp.NhrpInterface(_nhrpClient)
        _enabled = True
        _mode = Api.ModeState.Active
        _availability = Api.AvailabilityState.Down
        _initializing = True
        m_Locker = New Object()
        QueueUpdate()
        _encapsulator = New Encapsulator(Me)
        AddHandler _encapsulator.PacketEncapsulated, AddressOf OnPacketEncapsulated
        _peerSink = New PointToPointTunnelHandler(_encapsulator, Me)
    End Sub

    ''' <summary>
    ''' Sets the tunnel source from an address. An address and an interface name share _sourceName,
    ''' so either one replaces the other. Negation clears name and locator only if a source is set,
    ''' and an unchanged address text queues nothing.
    ''' </summary>
    Public Sub ApplyPeerEvent(ByVal pOption As Api.InterfaceAddressOption)
        If pOption.Negated Then
            If _sourceName <> String.Empty Then
                _sourceName = String.Empty
                _sourceLocator = Nothing
                QueueUpdate()
            End If
        ElseIf _sourceName <> pOption.Address.ToString() Then
            _sourceName = pOption.Address.ToString()
            _sourceLocator = New Api.AddressInterfaceLocator(pOption.Address, pOption.AddressQueryable)
            QueueUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Same rules as ApplyPeerEvent, but the source is located by interface name instead of by
    ''' address.
    ''' </summary>
    Public Sub ApplyEndpointEvent(ByVal pOption As Api.InterfaceNameOption)
        If pOption.Negated Then
            If _sourceName <> String.Empty Then
                _sourceName = String.Empty
                _sourceLocator = Nothing
                QueueUpdate()
            End If
        ElseIf _sourceName <> pOption.Name Then
            _sourceName = pOption.Name
            _sourceLocator = New Api.NameInterfaceLocator(pOption.Name, pOption.NameQueryable)
            QueueUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Together with ApplyModeEvent, this keeps a destination and multipoint mode from being set
    ''' together: a destination is refused while in multipoint, and multipoint is refused while a
    ''' destination exists. Negation is always accepted.
    ''' </summary>
    Public Sub ApplyDestinationEvent(ByVal pOption As AddressOption)
        If pOption.Negated Then
            TunnelDestination = String.Empty
        ElseIf _connectionState = ConnectionState.Multipoint Then
            RaiseMessage("The tunnel destination cannot be configured under the existing mode")
        Else
            TunnelDestination = pOption.Address.ToString()
        End If
    End Sub

    Public Sub IgnoreEvent(ByVal pOption As HostnameOption)
    End Sub

    Public Sub ApplyModeEvent(ByVal pOption As TunnelModeOption)
        If pOption.Negated Then
            If _connectionState = ConnectionState.Multipoint Then
                _peerSink = New PointToPointTunnelHandler(_encapsulator, Me)
            End If
            TunnelMode = ConnectionState.PointToPoint
        ElseIf Not String.IsNullOrEmpty(_destination) AndAlso pOption.Mode = ConnectionState.Multipoint Then
            RaiseMessage("The tunnel destination must be unconfigured before setting this mode")
        Else
            TunnelMode = pOption.Mode
            If pOption.Mode = ConnectionState.Multipoint Then
                _peerSink = New MulticastTunnelHandler(_encapsulator, Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Queues no update, since UpdateAvailability does not read the key.
    ''' </summary>
    Public Sub ApplyLifetimeEvent(ByVal pOption As KeyOption)
        If pOption.Negated Then
            _tunnelKey = 0UI
        Else
            _tunnelKey = pOption.Key
        End If
    End Sub

    ''' <summary>
    ''' An undefined profile name leaves any previous profile in place and only reports the error;
    ''' the ON/OFF notices start with the timestamp from GetDebugTime.
    ''' </summary>
    Public Sub ApplyIsakmpEvent(ByVal pOption As ProfileOption)
        If pOption.Negated Then
            _isakmpProfile = Nothing
            RaiseMessage(String.Format("{0}: %CRYPTO-6-ISAKMP_ON_OFF: ISAKMP is OFF", nsEngine.Common.GetDebugTime("")))
        Else
            Dim profile As App.IpsecProfiles.IpsecProfile = pOption.QueryExecutor.FindProfileByName(pOption.ProfileName)
            If profile Is Nothing Then
                RaiseMessage(String.Format("Profile {0} is not defined.", pOption.ProfileName))
            Else
                _isakmpProfile = profile
                RaiseMessage(String.Format("{0}: %CRYPTO-6-ISAKMP_ON_OFF: ISAKMP is ON", nsEngine.Common.GetDebugTime("")))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the entry whose ip_Address text equals the source locator's address text, or Nothing
    ''' when there is no source or no entry matches.
    ''' </summary>
    Friend Function FindMatchingEntry(ByVal pEntries As nsEngine.[global].int_type()) As nsEngine.[global].int_type
        Dim noMatch As nsEngine.[global].int_type = Nothing
        If _sourceLocator Is Nothing Then
            Return noMatch
        End If
        For i As Integer = 1 To pEntries.Length - 1
            If _sourceLocator.Address IsNot Nothing AndAlso pEntries(i).ip_Address = _sourceLocator.Address.ToString() Then
                Return pEntries(i)
            End If
        Next
        Return noMatch
    End Function

    ''' <summary>
    ''' Hands the bound interface to NHRP listeners through SessionPacket, which implements
    ''' PacketReceived.
    ''' </summary>
    Friend Sub RaiseSessionEvent(ByVal pInterface As Api.InterfaceBinderBase)
        RaiseEvent SessionPacket(Me, New NhrpProtocol.PacketEventArgs(pInterface))
    End Sub

    ''' <summary>
    ''' Compared by text, so re-applying the same address and mask changes nothing; negation clears
    ''' address and mask together. Queues no update, because availability does not depend on them.
    ''' </summary>
    Public Sub ApplyAddressEvent(ByVal pAddress As Forwarding.InterfaceAddress) Implements Forwarding.ITunnelAddressHandler.ApplyAddressEvent
        If pAddress.Negated Then
            If _tunnelAddress IsNot Nothing Then
                _tunnelAddress = Nothing
                _tunnelMask = Nothing
            End If
        ElseIf _tunnelAddress Is Nothing OrElse _tunnelAddress.ToString() <> pAddress.Address.ToString() OrElse _tunnelMask Is Nothing OrElse _tunnelMask.ToString() <> pAddress.Mask.ToString() Then
            _tunnelAddress = pAddress.Address
            _tunnelMask = pAddress.Mask
        End If
    End Sub

    ''' <summary>
    ''' Emits at most one not-IPsec notice per 60 seconds; the window is shared by encapsulator
    ''' events and ProcessInboundPacket, and notices inside it are dropped, not delayed. Example:
    ''' events at 0 s and 30 s show only the first; one at 61 s is shown.
    ''' </summary>
    Private Sub OnPacketEncapsulated(ByVal sender As Object, ByVal e As PacketEventArgs)
        If DateTime.Now - _lastNotIpsecMessage > TimeSpan.FromSeconds(60) Then
            RaiseMessage(String.Format("{0}: %CRYPTO-4-RECVD_PKT_NOT_IPSEC: Rec'd packet not an IPSEC packet. ({1}) des_addr= {2}, src_addr= {3}, prot= {4}", nsEngine.Common.GetDebugTime(""), e.Layer3Protocol, e.DestinationAddress, e.SourceAddress, e.Layer4Protocol))
            _lastNotIpsecMessage = DateTime.Now
        End If
    End Sub

    ''' <summary>
    ''' Same 60-second limit, but with its own timestamp, so bad-message notices and not-IPsec
    ''' notices do not suppress each other.
    ''' </summary>
    Private Sub OnBadMessage(ByVal sender As Object, ByVal e As PacketEventArgs)
        If DateTime.Now - _lastBadMessage > TimeSpan.FromSeconds(60) Then
            RaiseMessage(String.Format("{0}: %CRYPTO-4-IKMP_BAD_MESSAGE: IKE message from {1} failed its sanity check or is malformed.", nsEngine.Common.GetDebugTime(""), e.SourceAddress))
            _lastBadMessage = DateTime.Now
        End If
    End Sub

    ''' <summary>
    ''' Requires protocolPacket to be a DataPacket carrying a TunnelPacket whose EncapsulatedPacket
    ''' is a NetworkPacket; otherwise CType throws InvalidCastException before the notice or any
    ''' entry is touched.
    ''' </summary>
    Friend Sub ProcessInboundPacket(ByVal pPacket As nsEngine.[global].packet_type)
        Dim args As New PacketEventArgs()
        Dim received As TunnelPacket = CType(CType(pPacket.protocolPacket, Forwarding.DataPacket).Data, TunnelPacket)
        args.SourceAddress = pPacket.ip_source_address
        args.DestinationAddress = pPacket.ip_dest_address
        args.Layer3Protocol = pPacket.layer3_protocol
        args.Layer4Protocol = pPacket.layer4_protocol
        OnPacketEncapsulated(Me, args)
        ' Traffic from a peer's tunnel address stops that entry's holding timer, undoing the
        ' StartHoldingTimer done by RemovePeer; the match is by address text.
        For Each entry As Nhrp.IEntryState In _tunnelEntries
            If entry.TunnelAddress.ToString() = CType(received.EncapsulatedPacket, Forwarding.NetworkPacket).Source.ToString() Then
                entry.StopHoldingTimer()
            End If
        Next
    End Sub

    Friend Sub ResetSessionsForAddress(ByVal pAddress As nsEngine.IPv4Address)
        For Each entry As Nhrp.IEntryState In _tunnelEntries
            ' Matched on NBMAAddress by text, unlike the inbound paths, which compare TunnelAddress.
            If entry.NBMAAddress.ToString() = pAddress.ToString() Then
                entry.StopHoldingTimer()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors ProcessInboundPacket but raises the bad-message notice; a malformed message still
    ''' counts as traffic from the peer and stops its holding timer.
    ''' </summary>
    Friend Sub ProcessBadMessage(ByVal pPacket As nsEngine.[global].packet_type)
        Dim args As New PacketEventArgs()
        Dim received As TunnelPacket = CType(CType(pPacket.protocolPacket, Forwarding.DataPacket).Data, TunnelPacket)
        args.SourceAddress = pPacket.ip_source_address
        args.DestinationAddress = pPacket.ip_dest_address
        args.Layer3Protocol = pPacket.layer3_protocol
        args.Layer4Protocol = pPacket.layer4_protocol
        OnBadMessage(Me, args)
        For Each entry As Nhrp.IEntryState In _tunnelEntries
            If entry.TunnelAddress.ToString() = CType(received.EncapsulatedPacket, Forwarding.NetworkPacket).Source.ToString() Then
                entry.StopHoldingTimer()
            End If
        Next
    End Sub

    ''' <summary>
    ''' NHRP listeners are told before the entries are activated.
    ''' </summary>
    Private Sub OnComponentAvailabilityGained(ByVal sender As Object, ByVal e As Api.AvailabilityEventArgs) Handles MyBase.AvailabilityGained
        RaiseEvent InterfaceAvailabilityGained(sender, e)
        For Each entry As Nhrp.IEntryState In _tunnelEntries
            entry.Activate()
        Next
    End Sub

    ''' <summary>
    ''' NHRP listeners are told before the entries are deactivated.
    ''' </summary>
    Private Sub OnComponentAvailabilityLost(ByVal sender As Object, ByVal e As Api.AvailabilityEventArgs) Handles MyBase.AvailabilityLost
        RaiseEvent InterfaceAvailabilityLost(sender, e)
        For Each entry As Nhrp.IEntryState In _tunnelEntries
            entry.Deactivate()
        Next
    End Sub

    ''' <summary>
    ''' A mode change runs the deferred availability check again.
    ''' </summary>
    Private Sub OnModeEngaged(ByVal sender As Object, ByVal e As Api.ModeEventArgs) Handles MyBase.ModeEngaged
        QueueUpdate()
    End Sub

    Private Function GetPeerRoutes(ByVal pDest As nsEngine.IPv4Address) As IEnumerable(Of Nhrp.IRouteInfo) Implements IPeerRoutes.GetPeerRoutes
        Return Me._tunnelEntries.ResolveRoutes(pDest)
    End Function

    ''' <summary>
    ''' EnsureNextHop runs on the client before any timer starts. Every entry whose tunnel address
    ''' text equals pDest then starts its holding timer, which later inbound traffic from that peer
    ''' stops.
    ''' </summary>
    Private Sub RemovePeer(ByVal pDest As nsEngine.IPv4Address) Implements IPeerRoutes.RemovePeer
        Me._nhrpClient.EnsureNextHop(pDest)

        For Each entry As Nhrp.IEntryState In Me._tunnelEntries
            If entry.TunnelAddress.ToString() = pDest.ToString() Then
                entry.StartHoldingTimer()
            End If
        Next
    End Sub
#End Region

End Class
End Namespace
