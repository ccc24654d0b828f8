' Runs a device's BGP process. It owns the peer list, tracks the router-ID and default local
' preference, reacts to interface changes reported by the device, and hands each incoming BGP
' message to the peer it came from. The constructor subscribes to the device's interface events
' and Terminate unsubscribes them and stops each peer, so these two calls must be paired. Setters
' call their change hooks only when the stored value actually changes. The Overridable On... hooks
' are empty here, so derived classes decide what each change does.
Imports System.Timers
Imports nsEngine
Imports Api
Imports RouteLookup
Imports Logging
Imports Routing2
Imports BgpMessages

Namespace AccessLists

    Friend MustInherit Class BgpProcess
        Implements IProtocolHost(Of InterfaceProviderBase), IPeerHost

        Public Event RouterIdChanged As EventHandler(Of RouterIdChangedEventArgs)
        Public Event LocalRouteTableChanged As EventHandler(Of RouteTableChangedEventArgs)

#Region "Required IProcess"

        Public MustOverride Function GetOutputBuilderFactory() As IRouteLookup Implements IPeerHost.GetOutputBuilderFactory

#End Region

#Region "Instance Variables"

        ''' <summary>
        ''' AS identifier compared as a plain string by FindBgpProcess, so no numeric normalisation
        ''' takes place.
        ''' </summary>
        Protected ReadOnly _identifier As String

        Protected ReadOnly _systemProvider As DeviceBase

        ''' <summary>
        ''' Manually set router-ID. Nothing means none is configured, and _routerId then holds the
        ''' device's choice.
        ''' </summary>
        Protected _localRouterId As IPv4Address

        ''' <summary>
        ''' The router-ID used by BGP in a BGP session.
        ''' </summary>
        Protected _routerId As IPv4Address

        ''' <summary>
        ''' SetConnectedCheck stores the given mode, and ClearConnectedCheck resets it to Enabled.
        ''' </summary>
        Protected _connectedCheckMode As AdminState

        ''' <summary>
        ''' Contains all the peers of this router.
        ''' </summary>
        Protected _peers As List(Of BgpPeer)

        ''' <summary>
        ''' Nothing means no configured value, and EffectiveLocalPreference then reports 100.
        ''' </summary>
        Protected _defaultLocalPreference As Integer?

        ''' <summary>
        ''' The BGP protocol flags.
        ''' </summary>
        Protected _debugFlags As DebugFlags = New DebugFlags()

        Private _PeerTimer As System.Timers.Timer

        Private _FoundPeer As BgpPeer

#End Region

        Public ReadOnly Property Identifier() As String Implements IPeerHost.Identifier
            Get
                Return _identifier
            End Get
        End Property

        Public ReadOnly Property Peers() As IEnumerable(Of BgpPeer)
            Get
                Return _peers
            End Get
        End Property

        Public ReadOnly Property RouterId() As IPv4Address
            Get
                Return _routerId
            End Get
        End Property

        ''' <summary>
        ''' Example: with nothing configured this returns 100, and after
        ''' SetDefaultLocalPreference(200) it returns 200 until ClearDefaultLocalPreference runs.
        ''' </summary>
        Public ReadOnly Property EffectiveLocalPreference() As Integer
            Get
                If (_defaultLocalPreference.HasValue) Then
                    Return _defaultLocalPreference.Value
                Else
                    Return 100
                End If
            End Get
        End Property

        ''' <summary>
        ''' The router-ID comes from the device first. The handlers are attached before the null
        ''' check, so a later interface event can still fill in a missing ID; at construction only
        ''' the error log is emitted.
        ''' </summary>
        Public Sub New(ByVal autonomousSystemIdentifier As String,
                       ByVal systemProvider As DeviceBase)

            _identifier = autonomousSystemIdentifier
            _systemProvider = systemProvider

            _peers = New List(Of BgpPeer)

            _routerId = systemProvider.GetRouterID()

            AddHandler _systemProvider.InterfaceProtocolStateChanged, AddressOf Me._NotifyInterfaceProtocolStateChanged
            AddHandler _systemProvider.InterfaceAddressChanged, AddressOf Me._NotifyInterfaceAddressChanged

            If (_routerId Is Nothing) Then

                OnRouterIDNotFound()

            End If

        End Sub

#Region "Process Interface Implementation"

        ''' <summary>
        ''' Detaches the same delegates added in the constructor, which stops a terminated process
        ''' from reacting to later device events, and then terminates each peer.
        ''' </summary>
        Public Overridable Sub Terminate() Implements IPeerHost.Terminate

            RemoveHandler _systemProvider.InterfaceProtocolStateChanged, AddressOf Me._NotifyInterfaceProtocolStateChanged
            RemoveHandler _systemProvider.InterfaceAddressChanged, AddressOf Me._NotifyInterfaceAddressChanged

            For Each peer As BgpPeer In _peers
                peer.Terminate()
            Next

        End Sub

        Public ReadOnly Property Logger As ILogger
            Get
                Logger = _systemProvider.Logger
            End Get
        End Property

        Public Sub SetConnectedCheck(ByVal mode As AdminState)
            _connectedCheckMode = mode
        End Sub

        Public Sub ClearConnectedCheck()
            _connectedCheckMode = AdminState.Enabled
        End Sub

        ''' <summary>
        ''' There is no duplicate check: adding the same peer twice keeps two entries, and Process
        ''' dispatches to the first one.
        ''' </summary>
        Public Sub AddPeer(ByVal peer As BgpPeer)

            _peers.Add(peer)
            OnPeerAdded(peer)

        End Sub

        ''' <summary>
        ''' List.Remove drops only the first occurrence and returns quietly when the peer is absent,
        ''' yet OnPeerRemoved still runs in that case.
        ''' </summary>
        Public Sub RemovePeer(ByVal peer As BgpPeer)

            _peers.Remove(peer)
            OnPeerRemoved(peer)

        End Sub

        Private Sub _PeerTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            _peers.Remove(_FoundPeer)
            OnPeerRemoved(_FoundPeer)

        End Sub

        Protected Overridable Sub OnPeerAdded(ByVal peer As BgpPeer)

        End Sub

        Protected Overridable Sub OnPeerRemoved(ByVal peer As BgpPeer)

        End Sub

        ''' <summary>
        ''' IDs are compared by string form, so setting the current manual ID again does nothing.
        ''' The old value reported is the effective _routerId, which may be the device-chosen ID;
        ''' afterwards both the manual and the effective ID hold the new one.
        ''' </summary>
        Public Sub SetRouterId(ByVal routerID As IPv4Address)
            If (_localRouterId Is Nothing OrElse Not _localRouterId.ToString() = routerID.ToString()) Then

                Dim oldRouterID As IPv4Address = _routerId
                _localRouterId = routerID
                _routerId = routerID

                OnRouterIDChanged(oldRouterID, _localRouterId)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing when no manual ID is set. Otherwise it falls back to the device's ID, which
        ''' may be Nothing, and reports the old manual ID together with that fallback.
        ''' </summary>
        Public Sub ClearRouterId()
            If (Not _localRouterId Is Nothing) Then

                Dim oldRoutID As IPv4Address = _localRouterId
                _localRouterId = Nothing

                _routerId = _systemProvider.GetRouterID

                OnRouterIDChanged(oldRoutID, _routerId)
            End If

        End Sub

        Protected Overridable Sub OnRouterIDChanged(ByVal oldID As IPv4Address, ByVal newID As IPv4Address)
            RaiseEvent RouterIdChanged(Me, New RouterIdChangedEventArgs With {.NewRouterId = newID, .OldRouterId = oldID})
        End Sub

        Protected Overridable Sub OnRouterIDNotFound()
            _systemProvider.Logger.LogError("%BGP-4-NORTRID: BGP could not pick a router-id. Please configure manually.")
        End Sub

        Protected Overridable Sub OnLocalRouteTableChanged(
                newRoutes As Collections.IList,
                withdrawnRoutes As Collections.IList)
            RaiseEvent LocalRouteTableChanged(Me, New RouteTableChangedEventArgs With {.NewRoutes = newRoutes,
                                                                                      .WithdrawnRoutes = withdrawnRoutes})
        End Sub

        ''' <summary>
        ''' Example: setting 100 when nothing is configured still fires the hook, although
        ''' EffectiveLocalPreference was already 100; setting the same stored value again does not
        ''' fire it.
        ''' </summary>
        Public Sub SetDefaultLocalPreference(ByVal defaultLocalPreference As Integer)

            If (Not _defaultLocalPreference.HasValue OrElse _defaultLocalPreference.Value <> defaultLocalPreference) Then

                _defaultLocalPreference = defaultLocalPreference

                OnDefaultLocalPreferenceChanged()

            End If

        End Sub

        Public Sub ClearDefaultLocalPreference()
            If (_defaultLocalPreference.HasValue) Then

                _defaultLocalPreference = Nothing

                OnDefaultLocalPreferenceChanged()
            End If

        End Sub

        Protected Overridable Sub OnDefaultLocalPreferenceChanged()

        End Sub

        ''' <summary>
        ''' A missing router-ID is retried on every interface event before dispatching, so the
        ''' process picks one up once the device can supply it.
        ''' </summary>
        Private Sub _NotifyInterfaceProtocolStateChanged(ByVal sender As Object, ByVal e As InterfaceProtocolStateEventArgs)

            If (_routerId Is Nothing) Then
                _routerId = _systemProvider.GetRouterID
            End If

            If (e.NewState = InterfaceProtocolState.Up) Then
                Me.OnInterfaceProtocolUp(e.InterfaceName)
            Else
                Me.OnInterfaceProtocolDown(e.InterfaceName)
            End If

        End Sub

        Protected Overridable Sub OnInterfaceProtocolUp(ByVal interfaceName As String)

        End Sub

        Protected Overridable Sub OnInterfaceProtocolDown(ByVal interfaceName As String)

        End Sub

        ''' <summary>
        ''' The router-ID retry matches the state handler. Removal is reported before addition, so
        ''' for a replaced address the derived hooks see the new address last.
        ''' </summary>
        Private Sub _NotifyInterfaceAddressChanged(ByVal sender As Object, ByVal e As InterfaceAddressEventArgs)

            If (_routerId Is Nothing) Then
                _routerId = _systemProvider.GetRouterID
            End If

            If (Not e.OldAddress Is Nothing) Then
                OnInterfaceAddressRemoved(e.InterfaceName, e.OldAddress)
            End If

            If (Not e.NewAddress Is Nothing) Then
                OnInterfaceAddressAdded(e.InterfaceName, e.NewAddress)
            End If

        End Sub

        Protected Overridable Sub OnInterfaceAddressRemoved(ByVal interfaceName As String, ByVal oldAddress As IPv4Address)

        End Sub

        Protected Overridable Sub OnInterfaceAddressAdded(ByVal interfaceName As String, ByVal newAddress As IPv4Address)

        End Sub

#End Region

        ''' <summary>
        ''' The data must be a BgpMessage, or DirectCast throws. The message goes to the first peer
        ''' whose Identifier equals its SourceIdentifier, and ProcessMessage calls back that peer's
        ''' method for the message type. An unmatched message is dropped and logged only when Events
        ''' debugging is on.
        ''' </summary>
        Public Sub Process(ByVal data As InterfaceProviderBase) Implements IProtocolHost(Of InterfaceProviderBase).Process

            Dim message As BgpMessage = DirectCast(data, BgpMessage)

            If (_debugFlags.Events) Then
                _systemProvider.Logger.LogDebuggingFormat("BGP: determining protocol processing src_identifier={0}", message.SourceIdentifier)
            End If

            For Each peer In _peers

                If (peer.Identifier = message.SourceIdentifier) Then

                    message.ProcessMessage(peer)
                    Return
                End If
            Next

            If (_debugFlags.Events) Then
                _systemProvider.Logger.LogDebuggingFormat("BGP: no peer found! src_identifier={0}", message.SourceIdentifier)
            End If

        End Sub

        Public Sub ResetAllPeers()
            For Each peer As BgpPeer In _peers
                peer.ClearPeer()
            Next
        End Sub

        ''' <summary>
        ''' Matches on each peer's LocalAs rather than any remote AS, and clears every peer that
        ''' matches, not only the first.
        ''' </summary>
        Public Sub ResetPeersByAsn(ByVal asn As Integer)
            For Each peer As BgpPeer In _peers
                If (peer.LocalAs = asn) Then

                    peer.ClearPeer()
                End If
            Next
        End Sub

    End Class

End Namespace
