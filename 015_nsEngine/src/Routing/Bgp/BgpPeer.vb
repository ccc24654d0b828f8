' Implements one BGP neighbor on top of the AccessLists base peer. It stores per-neighbor policy
' (route map, filter list and prefix list on an inbound and an outbound path table), weight and
' next-hop-self, and exposes them with session state and counters through INeighborConfig,
' IBgpSession and IBgpNeighborStatistics. Outbound changes reach OnOutboundTableChanged, which
' copies and rewrites each path into pending withdrawal and addition lists under _outboundLock;
' SendUpdate then drains both lists into one UpdateMessage. Received updates go through
' OnUpdateMessageReceived, which checks the remote sequence number, skips paths already carrying
' the local AS, rewrites the rest and applies them to the inbound table under _inboundLock.
Imports AccessLists
Imports Api
Imports Bgp
Imports BgpAttributes
Imports BgpMessages
Imports BgpRib
Imports Forwarding
Imports Routing2

Namespace Routing.Bgp
Partial Friend NotInheritable Class BgpPeer
    Inherits Global.AccessLists.BgpPeer
    Implements INeighborConfig, IBgpSession, IBgpNeighborStatistics

#Region "FIELDS"
    ''' <summary>
    ''' Set once in the constructor; used as the update next hop, the packet destination and the
    ''' text for NeighborID and the log lines.
    ''' </summary>
    Private ReadOnly _neighborAddress As nsEngine.IPv4Address
    Private ReadOnly _instance As BgpInstance
    Private ReadOnly _device As DeviceBase
    Private _nextHopSelf As AdminState
    Private _weight As Int32?
    Private _localAddress As nsEngine.IPv4Address                'local ip address used as neighbor source for this peer.

    ''' <summary>
    ''' Receives the rewritten paths from OnUpdateMessageReceived; its Count feeds PrefixesReceived
    ''' and PrefixCount, and its entries marked PATH_SELECTED feed GetTotalPrefixesUsed.
    ''' </summary>
    Private ReadOnly _inboundTable As RouteMapFirstTable
    ''' <summary>
    ''' Holds the inbound and outbound policy slots set by the Set/Clear methods below; its Count is
    ''' reported as PrefixesSent.
    ''' </summary>
    Private ReadOnly _outboundTable As PrefixFirstTable
    ''' <summary>
    ''' Filled by OnOutboundTableChanged and emptied by SendUpdate, both under _outboundLock, so one
    ''' update message carries every change queued since the last send.
    ''' </summary>
    Private ReadOnly _pendingWithdrawals As New List(Of BgpPath)  'pending old routes to withdrawl during update statistics.
    Private ReadOnly _pendingAdditions As New List(Of BgpPath)    'pending new routes to advertise during update statistics.
    Private _syncRoot As Object
    ''' <summary>
    ''' Starts at the Int32 default of 0 and is incremented only after each keepalive has been sent,
    ''' so the first keepalive carries 0.
    ''' </summary>
    Private _keepaliveNumber As Int32                             'sequence number of the keepalive
    ''' <summary>
    ''' Time of the last bad-authentication notice; DateTime.MinValue at start, so the first
    ''' mismatch is always logged.
    ''' </summary>
    Private _lastBadAuthLog As DateTime
    ''' <summary>
    ''' Held for the whole of OnUpdateMessageReceived so the sequence check, the increment of
    ''' _remoteSequence and the inbound table changes happen as one step.
    ''' </summary>
    Private _inboundLock As Object = New Object                   'locks the inbound routes
    ''' <summary>
    ''' Guards _pendingWithdrawals and _pendingAdditions between OnOutboundTableChanged and
    ''' SendUpdate.
    ''' </summary>
    Private _outboundLock As Object = New Object                  'locks the outbound routes
#End Region

    ''' <summary>
    ''' Each Set/Clear pair stores or removes one access list on the inbound or outbound table;
    ''' Clear sets the slot to Nothing, which the Inbound/OutboundFilterList string properties
    ''' report as an empty string.
    ''' </summary>
    Public Sub SetInboundRouteMap(ByVal accessList As IAccessList)
        _inboundTable.RouteMap = accessList
    End Sub
    Public Sub ClearInboundRouteMap()
        _inboundTable.RouteMap = Nothing
    End Sub
    Public Sub SetOutboundRouteMap(ByVal accessList As IAccessList)
        _outboundTable.RouteMap = accessList
    End Sub
    Public Sub ClearOutboundRouteMap()
        _outboundTable.RouteMap = Nothing
    End Sub
    Public Sub SetInboundFilterList(ByVal accessList As IAccessList)
        _inboundTable.FilterList = accessList
    End Sub
    Public Sub ClearInboundFilterList()
        _inboundTable.FilterList = Nothing
    End Sub
    Public Sub SetOutboundFilterList(ByVal accessList As IAccessList)
        _outboundTable.FilterList = accessList
    End Sub
    Public Sub ClearOutboundFilterList()
        _outboundTable.FilterList = Nothing
    End Sub
    Public Sub SetInboundPrefixList(ByVal accessList As IAccessList)
        _inboundTable.PrefixList = accessList
    End Sub
    Public Sub ClearInboundPrefixList()
        _inboundTable.PrefixList = Nothing
    End Sub
    Public Sub SetOutboundPrefixList(ByVal accessList As IAccessList)
        _outboundTable.PrefixList = accessList
    End Sub
    Public Sub ClearOutboundPrefixList()
        _outboundTable.PrefixList = Nothing
    End Sub
    ''' <summary>
    ''' Stored as a nullable so ClearWeight can return to the unset state; EffectiveWeight turns
    ''' unset into 0.
    ''' </summary>
    Public Sub SetWeight(ByVal weight As Int32)
        _weight = weight
    End Sub
    Public Sub ClearWeight()
        _weight = Nothing
    End Sub
    Public Sub SetNextHopSelf(ByVal state As AdminState)
        _nextHopSelf = state
    End Sub
    ''' <summary>
    ''' ANY is the same value OnUpdateMessageReceived writes after replacing a next hop, and
    ''' OnOutboundTableChanged copies this setting onto every outbound path copy.
    ''' </summary>
    Public Sub EnableNextHopSelf()
        _nextHopSelf = AdminState.ANY
    End Sub

#Region "Basic Neighbor Information"
    ''' <summary>
    ''' Returns the base field _localAsNumber; the string RemoteAS property below reads the same
    ''' field, so both report one value.
    ''' </summary>
    Private ReadOnly Property ConfiguredRemoteAS() As Int32 Implements INeighborConfig.RemoteAS
        Get
            Return MyBase._localAsNumber
        End Get
    End Property

    ''' <summary>
    ''' Nullable configured override from the base class; Keepalive below gives the base class's
    ''' effective value instead.
    ''' </summary>
    Public ReadOnly Property ConfiguredKeepalive() As Int32? Implements IBgpSession.ConfiguredKeepalive, INeighborConfig.Keepalive
        Get
            Return MyBase._keepaliveOverride
        End Get
    End Property
    Public Shadows ReadOnly Property Keepalive() As Int32 Implements IBgpSession.Keepalive
        Get
            Return MyBase.Keepalive
        End Get
    End Property
    Public ReadOnly Property ConfiguredHoldtime() As Int32? Implements IBgpSession.ConfiguredHoldtime, INeighborConfig.Holdtime
        Get
            Return MyBase._holdtimeOverride
        End Get
    End Property
    Public Shadows ReadOnly Property Holdtime() As Int32 Implements IBgpSession.Holdtime
        Get
            Return MyBase.Holdtime
        End Get
    End Property

    Public ReadOnly Property EbgpMultihop() As Int32? Implements INeighborConfig.EbgpMultihop
        Get
            Return MyBase._ebgpHopCountOverride
        End Get
    End Property

    ''' <summary>
    ''' Returns the base field _peerSecret, the same value LocalHost and SendPacket pass to
    ''' GetIPv4SourceAddress when it is not empty.
    ''' </summary>
    Public ReadOnly Property UpdateSource() As String Implements INeighborConfig.UpdateSource
        Get
            Return MyBase._peerSecret
        End Get
    End Property

    Public Shadows ReadOnly Property ConnectedCheck() As AdminState? Implements INeighborConfig.ConnectedCheck
        Get
            Return MyBase._connectedCheckOverride
        End Get
    End Property

    ''' <summary>
    ''' Returns the base field _peerDescription, the same value written into outgoing open and
    ''' open-confirm messages and compared with the Password of received ones.
    ''' </summary>
    Public ReadOnly Property Password() As String Implements INeighborConfig.Password
        Get
            Return MyBase._peerDescription
        End Get
    End Property

    Private ReadOnly Property InboundFilterAccessList() As IAccessList Implements INeighborConfig.InboundFilterList
        Get
            Return Me._inboundTable.FilterList
        End Get
    End Property

    Public ReadOnly Property InboundPrefixList() As IAccessList Implements INeighborConfig.InboundPrefixList
        Get
            Return Me._inboundTable.PrefixList
        End Get
    End Property


    Public ReadOnly Property InboundRouteMap() As IAccessList Implements INeighborConfig.InboundRouteMap
        Get
            Return Me._inboundTable.RouteMap
        End Get
    End Property


    Public ReadOnly Property Neighbor() As nsEngine.IPv4Address Implements INeighborConfig.Neighbor
        Get
            Return Me._neighborAddress
        End Get
    End Property

    Private ReadOnly Property OutboundFilterAccessList() As IAccessList Implements INeighborConfig.OutboundFilterList
        Get
            Return Me._outboundTable.FilterList
        End Get
    End Property

    Public ReadOnly Property OutboundPrefixList() As IAccessList Implements INeighborConfig.OutboundPrefixList
        Get
            Return Me._outboundTable.PrefixList
        End Get
    End Property

    Public ReadOnly Property OutboundRouteMap() As IAccessList Implements INeighborConfig.OutboundRouteMap
        Get
            Return Me._outboundTable.RouteMap
        End Get
    End Property



#End Region

#Region "Detailed Neighbor Information"
    ''' <summary>
    ''' Gives 0 while no weight is set; OnUpdateMessageReceived stamps this value on every accepted
    ''' path, withdrawn or added.
    ''' </summary>
    Public ReadOnly Property EffectiveWeight() As Int32
        Get
            If Me._weight.HasValue Then
                Return Me._weight.Value
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property Weight() As Int32? Implements INeighborConfig.Weight
        Get
            Return Me._weight
        End Get
    End Property

    Public ReadOnly Property NextHopSelf() As AdminState Implements INeighborConfig.NextHopSelf
        Get
            Return Me._nextHopSelf
        End Get
    End Property

    Public ReadOnly Property MessagesReceived() As Int32 Implements IBgpNeighborStatistics.MessagesReceived
        Get
            Return _counters.TotalReceived
        End Get
    End Property

    Public ReadOnly Property MessagesSent() As Int32 Implements IBgpNeighborStatistics.MessagesSent
        Get
            Return _counters.TotalSent
        End Get
    End Property
#End Region

#Region "Enhanced Neighbor Information"
    Public ReadOnly Property NeighborID() As String Implements IBgpNeighborStatistics.NeighborID, IBgpSession.Neighbor
        Get
            Return Me._neighborAddress.ToString
        End Get
    End Property

    Public ReadOnly Property RemoteRouterID() As String Implements IBgpSession.RemoteRouterID
        Get
            If MyBase._remoteRouterId IsNot Nothing Then
                Return MyBase._remoteRouterId.ToString
            Else
                Return "0.0.0.0"
            End If
        End Get
    End Property

    Public ReadOnly Property RemoteAS() As String Implements IBgpSession.RemoteAS, IBgpNeighborStatistics.RemoteAS
        Get
            Return MyBase._localAsNumber.ToString
        End Get
    End Property

    Public ReadOnly Property State() As PeerState Implements IBgpSession.State, IBgpNeighborStatistics.State
        Get
            Return MyBase._state
        End Get
    End Property

    ''' <summary>
    ''' DateTime.MinValue in _upSince means the session has not come up, so zero is returned instead
    ''' of a huge span from year one.
    ''' </summary>
    Public ReadOnly Property UpTime() As TimeSpan Implements IBgpSession.Uptime, IBgpNeighborStatistics.UpTime
        Get
            If MyBase._upSince = DateTime.MinValue Then
                Return TimeSpan.Zero
            Else
                Return DateTime.Now - MyBase._upSince
            End If
        End Get
    End Property

    ''' <summary>
    ''' Measured from the last received time at the moment of the call, so repeated reads grow until
    ''' the next message arrives.
    ''' </summary>
    Public ReadOnly Property LastRead() As TimeSpan Implements IBgpSession.LastRead
        Get
            Return DateTime.Now - MyBase._lastReceivedTime
        End Get
    End Property

    Public ReadOnly Property LastWrite() As TimeSpan Implements IBgpSession.LastWrite
        Get
            Return DateTime.Now - MyBase._lastSentTime
        End Get
    End Property

    ''' <summary>
    ''' INTERNAL when the instance Identifier equals RemoteAS, which is the base _localAsNumber as
    ''' text; every other case is EXTERNAL.
    ''' </summary>
    Public ReadOnly Property LinkType() As Global.Bgp.LinkType Implements IBgpSession.LinkType
        Get
            If Me._instance.Identifier = Me.RemoteAS Then Return Global.Bgp.LinkType.INTERNAL
            Return Global.Bgp.LinkType.EXTERNAL
        End Get
    End Property

    Public ReadOnly Property MessageStatistics() As MessageCounters Implements IBgpSession.MessageStatistics
        Get
            Return MyBase._counters
        End Get
    End Property

    Private ReadOnly Property LocalHost() As String Implements IBgpSession.LocalHost
        Get
            If Me._localAddress Is Nothing OrElse Me._localAddress.ToString = "0.0.0.0" Then
                If Not String.IsNullOrEmpty(MyBase._peerSecret) Then
                    Me._localAddress = Me._device.GetIPv4SourceAddress(MyBase._peerSecret)
                Else
                    Me._localAddress = Me._device.GetLocalSourceAddressForDestinationAddress(Me._neighborAddress)
                End If
            End If
            Return Me._localAddress.ToString
        End Get
    End Property

    Private ReadOnly Property LocalPort() As Int32 Implements IBgpSession.LocalPort
        Get
            Return MyBase._localSequence
        End Get
    End Property

    Private ReadOnly Property OutgoingTtl() As Int32 Implements IBgpSession.OutgoingTtl
        Get
            Return Me.HopCount
        End Get
    End Property

    ''' <summary>
    ''' While the session is IDLE or ACTIVE the count is 0 even if the outbound table still holds
    ''' entries.
    ''' </summary>
    Private ReadOnly Property PrefixesSent() As Int32 Implements IBgpSession.PrefixesSent
        Get
            If MyBase._state = PeerState.IDLE OrElse MyBase._state = PeerState.ACTIVE Then Return 0
            Return Me._outboundTable.Count
        End Get
    End Property

    Private ReadOnly Property PrefixesReceived() As Int32 Implements IBgpSession.PrefixesReceived
        Get
            If MyBase._state = PeerState.IDLE OrElse MyBase._state = PeerState.ACTIVE Then Return 0
            Return Me._inboundTable.Count
        End Get
    End Property

    ''' <summary>
    ''' In IDLE or ACTIVE, Nothing is returned, which an Int32 function turns into 0. Otherwise it
    ''' walks the inbound table and counts only paths marked PATH_SELECTED; with three inbound paths
    ''' of which one is selected, the result is 1.
    ''' </summary>
    Private Function GetTotalPrefixesUsed() As Int32 Implements IBgpSession.GetTotalPrefixesUsed
        If MyBase._state = PeerState.IDLE OrElse MyBase._state = PeerState.ACTIVE Then Return Nothing
        Dim count As Int32
        Using routes As IEnumerator(Of BgpPath) = Me._inboundTable.GetRouteEnumerator()
            While routes.MoveNext()
                If routes.Current.StatusCodes.Contains(BgpStatusCode.PATH_SELECTED) Then count += 1
            End While
        End Using
        Return count
    End Function

#End Region


    ''' <summary>
    ''' Returns the filter list Identifier, or an empty string when no filter list is set.
    ''' </summary>
    Public ReadOnly Property InboundFilterList() As String Implements IBgpSession.InboundFilterList
        Get
            If Me._inboundTable.FilterList IsNot Nothing Then Return Me._inboundTable.FilterList.Identifier
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property OutboundFilterList() As String Implements IBgpSession.OutboundFilterList
        Get
            If Me._outboundTable.FilterList IsNot Nothing Then Return Me._outboundTable.FilterList.Identifier
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property InboundTable() As PathTableBase
        Get
            Return Me._inboundTable
        End Get
    End Property

    Public ReadOnly Property OutboundTable() As PathTableBase
        Get
            Return Me._outboundTable
        End Get
    End Property


    ''' <summary>
    ''' Unlike PrefixesReceived this count is not zeroed in IDLE or ACTIVE.
    ''' </summary>
    Private ReadOnly Property PrefixCount() As Int32 Implements IBgpNeighborStatistics.PrefixCount
        Get
            Return Me._inboundTable.Count
        End Get
    End Property

#Region "CONSTRUCTORS"
    ''' <summary>
    ''' The base class is built with the neighbor address text as its identifier; both path tables
    ''' get this peer as owner.
    ''' </summary>
    Friend Sub New(ByVal peer As nsEngine.IPv4Address, ByVal instance As BgpInstance)
        MyBase.New(instance, peer.ToString())
        Me._device = instance.Equipment
        Me._neighborAddress = peer
        Me._instance = instance
        Me._inboundTable = New RouteMapFirstTable(Me)
        Me._outboundTable = New PrefixFirstTable(Me)
        ' OnOutboundTableChanged is subscribed to the base IncomingPacketDelayed event, so it runs
        ' whenever the base class raises that event.
        AddHandler MyBase.IncomingPacketDelayed, AddressOf OnOutboundTableChanged
    End Sub

    ''' <summary>
    ''' Turns table-change event data into pending update entries. Each path is copied so the source
    ''' table's object is left unchanged, its age and learned-from peer are reset, PATH_SELECTED is
    ''' dropped and this peer's NextHopSelf setting is stamped on it. After both lists are updated
    ''' under the lock, SendUpdate is called outside it.
    ''' </summary>
    Private Sub OnOutboundTableChanged(ByVal sender As Object, ByVal e As RouteTableChangedEventArgs)
        SyncLock Me._outboundLock
            If e.WithdrawnRoutes.Count > 0 Then
                For Each route As BgpPath In e.WithdrawnRoutes
                    route = New BgpPath(route)
                    route.Age = DateTime.MinValue
                    route.LearnedFromPeer = Nothing
                    route.NextHopSelf = Me._nextHopSelf
                    route.StatusCodes.Remove(BgpStatusCode.PATH_SELECTED)
                    ' Same AS on both ends marks the copy INTERNAL. Toward a peer in another AS,
                    ' the local AS is appended to AsNumbers and LocalPreference is set to the marker value that
                    ' OnUpdateMessageReceived replaces with DefaultLocalPreference.
                    If Me._instance.LocalAS = Me.RemoteAS Then
                        route.StatusCodes.Add(BgpStatusCode.INTERNAL)
                    Else
                        route.AsPath.AsNumbers.Add(Me._instance.LocalAS)
                        route.LocalPreference = -2147483647
                        route.StatusCodes.Remove(BgpStatusCode.INTERNAL)
                    End If
                    ' List.Contains uses BgpPath equality; when an equal copy is still waiting as
                    ' an addition, the addition is dropped instead of queuing a withdrawal, so the
                    ' peer never sees an add immediately followed by its withdrawal.
                    If Me._pendingAdditions.Contains(route) Then
                        If MyBase._debugFlags.Events Or MyBase._debugFlags.RibEvent Then Me._device.Logger.LogDebuggingFormat("BGP: adjacency out table changed; route {0}/{1}:{2} from {3} removed form pending new list instead of added to pending withdrawl", route.Destination.ToString, route.Mask.Slash.ToString, route.NextHop.ToString, Neighbor)
                        Me._pendingAdditions.Remove(route)
                    Else
                        Me._pendingWithdrawals.Add(route)
                    End If
                Next
            End If
            ' New routes get the same rewriting as withdrawn ones and are always appended, with no
            ' check against pending withdrawals, so one path can sit in both lists.
            If e.NewRoutes.Count > 0 Then
                For Each route As BgpPath In e.NewRoutes
                    route = New BgpPath(route)
                    route.Age = DateTime.MinValue
                    route.LearnedFromPeer = Nothing
                    route.NextHopSelf = Me._nextHopSelf
                    route.StatusCodes.Remove(BgpStatusCode.PATH_SELECTED)
                    If Me._instance.LocalAS = Me.RemoteAS Then
                        route.StatusCodes.Add(BgpStatusCode.INTERNAL)
                    Else
                        route.AsPath.AsNumbers.Add(Me._instance.LocalAS)
                        route.LocalPreference = -2147483647
                        route.StatusCodes.Remove(BgpStatusCode.INTERNAL)
                    End If
                    Me._pendingAdditions.Add(route)
                Next
            End If
        End SyncLock
        If MyBase._debugFlags.Events Or MyBase._debugFlags.RibEvent Then Me._device.Logger.LogDebuggingFormat("BGP: adjacency out table changed, sending update to peer {0}", Me.Identifier)
        ' Called even when the event carried no routes; SendUpdate then sends an update with empty
        ' lists if the state allows it.
        Me.SendUpdate()
    End Sub
#End Region

#Region "OVERRIDABLE"
    Protected Overrides Sub OnStateToIdle()
        MyBase.OnStateToIdle()
    End Sub
    Protected Overrides Sub OnStateToUp()
        Me._device.Logger.LogNoticeFormat("%BGP-5-ADJCHANGE: neighbor {0} Up", Me._neighborAddress.ToString)
        MyBase.OnStateToUp()
    End Sub
    ''' <summary>
    ''' Maps the reason to log text, with every reason not listed becoming "Unknown".
    ''' </summary>
    Protected Overrides Sub OnStateToDown(ByVal reason As DownReason)
        ' Read before MyBase.OnStateToDown so the log decision uses the state the session was in
        ' when the down began.
        Dim previousState As PeerState = Me.State
        Dim reasonText As String
        Select Case reason
            Case DownReason.USER_RESET : reasonText = "User reset"
            Case DownReason.PEER_CLOSED_SESSION : reasonText = "Peer closed the session"
            Case DownReason.NEIGHBOR_DELETED : reasonText = "Neighbor deleted"
            Case Else : reasonText = "Unknown"
        End Select

        MyBase.OnStateToDown(reason)
        ' The ADJCHANGE notices are written only when the previous state ranks above CONNECT in
        ' the PeerState order, so a session that never got past connecting goes down silently.
        If previousState > PeerState.CONNECT Then
            Me._device.Logger.LogNoticeFormat("%BGP-5-ADJCHANGE: neighbor {0} Down {1}", Me._neighborAddress.ToString, reasonText)
            Me._device.Logger.LogNoticeFormat("%BGP_SESSION-5-ADJCHANGE: neighbor {0} IPv4 Unicast topology base removed from session  {1}", Me._neighborAddress.ToString, reasonText)
        End If

        ' Both path tables and both pending lists are emptied, so a session that comes back starts
        ' with no learned routes and no queued changes.
        Me._inboundTable.Clear()
        Me._outboundTable.Clear()
        Me._pendingAdditions.Clear()
        Me._pendingWithdrawals.Clear()
    End Sub


    ''' <summary>
    ''' Sends an open only once LocalHost has resolved to a real address and an instance exists;
    ''' otherwise only a debug line is written. Any exception thrown while building or sending is
    ''' caught and discarded.
    ''' </summary>
    Protected Overrides Sub SendOpen()
        Try
            If Me.LocalHost <> "0.0.0.0" AndAlso Me._instance IsNot Nothing Then
                If MyBase._debugFlags.Messages Or MyBase._debugFlags.UpdateMessages Then Me._device.Logger.LogDebuggingFormat("BGP: initial update sequence for peer {0} is {1}; {2}", Me.NeighborID, Me._updateSequence, Me.SeenPeer)


                ' Carries the instance identifier, advertised hold time, router id and
                ' _ackedSequence; _peerDescription goes into Password, which the remote peer
                ' compares in its OnOpenMessageReceived.
                Dim openMessage As New OpenMessage(Me._instance.Identifier, Me.AdvertisedHoldtime, Me._instance.RouterId, Me._ackedSequence)
                openMessage.Password = MyBase._peerDescription
                If MyBase._debugFlags.Messages Or MyBase._debugFlags.OpenMessages Then Me._device.Logger.LogDebuggingFormat("BGP: sending open to peer {0}", Me.NeighborID)
                Me.SendPacket(openMessage)
                MyBase.OnOpenMessageSent(openMessage)
            Else
                If MyBase._debugFlags.Messages Or MyBase._debugFlags.OpenMessages Then Me._device.Logger.LogDebuggingFormat("BGP: skipped sending open to peer {0}", Me.NeighborID)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Built the same way as the open message, with the same fields and password, but reported to
    ''' the base through OnOpenConfirmMessageSent.
    ''' </summary>
    Protected Overrides Sub SendOpenConfirm()
        Dim confirmMessage As New OpenConfirmMessage(Me._instance.Identifier, Me.AdvertisedHoldtime, Me._instance.RouterId, Me._ackedSequence)
        confirmMessage.Password = MyBase._peerDescription
        If MyBase._debugFlags.Messages Or MyBase._debugFlags.OpenMessages Then Me._device.Logger.LogDebuggingFormat("BGP: sending open confirm to peer {0}", Me.NeighborID)
        Me.SendPacket(confirmMessage)
        MyBase.OnOpenConfirmMessageSent(confirmMessage)
    End Sub

    ''' <summary>
    ''' The base class is told about the keepalive before the counter is advanced, so it sees the
    ''' number that was actually sent.
    ''' </summary>
    Protected Overrides Sub SendKeepalive()
        Dim keepaliveMessage As New KeepaliveMessage(Me._keepaliveNumber)
        If MyBase._debugFlags.Messages Or MyBase._debugFlags.KeepaliveMessages Then Me._device.Logger.LogDebuggingFormat("BGP: sending keepalive to peer {0}; {1}", Me.NeighborID, Me._keepaliveNumber)
        Me.SendPacket(keepaliveMessage)
        MyBase.OnKeepaliveMessageSent(keepaliveMessage)
        Me._keepaliveNumber += 1
    End Sub

    Protected Overrides Sub SendClose()
        Dim closeMessage As New CloseMessage
        If MyBase._debugFlags.Messages Or MyBase._debugFlags.CloseMessages Then Me._device.Logger.LogDebuggingFormat("BGP: sending close to peer {0}", Me.NeighborID)
        Me.SendPacket(closeMessage)
        MyBase.OnCloseMessageSent(closeMessage)
    End Sub

    ''' <summary>
    ''' Only states at or above UDPATING in PeerState order send anything; below that nothing is
    ''' sent and the pending lists are left untouched, so queued changes wait for a later call.
    ''' </summary>
    Protected Overrides Sub SendUpdate()
        If MyBase._state >= PeerState.UDPATING Then
            ' The pending lists are copied for the message and cleared under the same lock, so the
            ' message's lists stay filled after the Clear calls.
            Dim withdrawnRoutes As List(Of RouteItem)
            Dim addedRoutes As List(Of RouteItem)
            SyncLock Me._outboundLock
                withdrawnRoutes = New List(Of RouteItem)(Me._pendingWithdrawals)
                addedRoutes = New List(Of RouteItem)(Me._pendingAdditions)
                Me._pendingWithdrawals.Clear()
                Me._pendingAdditions.Clear()
            End SyncLock
            ' Uses the current _updateSequence; this method does not advance it.
            Dim updateMessage As New UpdateMessage(addedRoutes, withdrawnRoutes, Me._updateSequence)
            If MyBase._debugFlags.Messages Or MyBase._debugFlags.UpdateMessages Then
                Me._device.Logger.LogDebuggingFormat("BGP: sending update to peer {0} ({1}) #{2}", Me.NeighborID, updateMessage.UpdateId, Me._updateSequence)
                For Each route As BgpPath In withdrawnRoutes
                    Me._device.Logger.LogDebuggingFormat("     withdrawl route {0}/{1}:{2} from {3} ", route.Destination.ToString, route.Mask.Slash.ToString, route.NextHop.ToString, Me.Neighbor)
                Next
                For Each route As BgpPath In addedRoutes
                    Me._device.Logger.LogDebuggingFormat("     add route {0}/{1}:{2} from {3} ", route.Destination.ToString, route.Mask.Slash.ToString, route.NextHop.ToString, Me.Neighbor)
                Next
            End If
            Me.SendPacket(updateMessage)
            MyBase.OnUpdateMessageSent(updateMessage)
        Else
            If MyBase._debugFlags.Messages Or MyBase._debugFlags.UpdateMessages Then Me._device.Logger.LogDebuggingFormat("BGP: aborted sending update b/c peer is less than UPDATING: {0}", Me.NeighborID)
        End If
    End Sub

    Protected Overrides Sub SendAcknowledge(ByVal updateID As Guid)
        Dim ackMessage As New AckMessage(updateID)
        If MyBase._debugFlags.Messages Or MyBase._debugFlags.AckMessages Then Me._device.Logger.LogDebuggingFormat("BGP: sending ack to peer {0} ({1})", Me.NeighborID, updateID)
        Me.SendPacket(ackMessage)
        MyBase.OnAckMessageSent(ackMessage)
    End Sub

    ''' <summary>
    ''' Has no body, so a refresh request sends nothing.
    ''' </summary>
    Protected Overrides Sub SendRefresh()

    End Sub

    Protected Overrides Sub SendPacket(ByVal packet As BgpMessage)
        ' Packets go out only to a peer in the same AS, or when HopCount is above 1, or when
        ' ConnectedCheck is not NEVER or the neighbor is directly connected. Otherwise the message is
        ' silently not sent.
        If Me._instance.Identifier = Me.RemoteAS OrElse Me.HopCount > 1 OrElse (MyBase.ConnectedCheck <> AdminState.NEVER OrElse Me._device.IsPeerDirectlyConnected(Me._neighborAddress)) Then
            Dim dataPacket As New DataPacket
            ' TTL is one more than HopCount; with a HopCount of 1 the packet leaves with TTL 2.
            dataPacket.TimeToLive = Me.HopCount + 1
            dataPacket.Destination = Me._neighborAddress.Clone
            dataPacket.Data = packet
            ' The source address is set only when _peerSecret is not empty; otherwise it stays as
            ' DataPacket leaves it.
            If Not String.IsNullOrEmpty(Me._peerSecret) Then
                dataPacket.Source = Me._device.GetIPv4SourceAddress(Me._peerSecret)
            End If
            Me._device.SendPacket(dataPacket)
        End If
    End Sub

    ''' <summary>
    ''' Writes the NBR_RESET notice before the base class handles the close.
    ''' </summary>
    Protected Overrides Sub OnCloseMessageReceived(ByVal message As CloseMessage)
        If MyBase._debugFlags.Messages Or MyBase._debugFlags.CloseMessages Then Me._device.Logger.LogDebuggingFormat("BGP: received close from peer {0}", Me.NeighborID)
        Me._device.Logger.LogNoticeFormat("%BGP-5-NBR_RESET: Neighbor {0} reset (Peer closed the session)", Me._neighborAddress.ToString)
        MyBase.OnCloseMessageReceived(message)
    End Sub
    ''' <summary>
    ''' When a password is configured and the received one differs, the message never reaches the
    ''' base class, so the handshake does not advance. The BADAUTH notice is throttled: after a
    ''' notice at second 0, mismatches at seconds 2 and 4 log nothing and one at second 5 logs
    ''' again.
    ''' </summary>
    Protected Overrides Sub OnOpenConfirmMessageReceived(ByVal message As OpenConfirmMessage)
        If Not String.IsNullOrEmpty(MyBase._peerDescription) AndAlso MyBase._peerDescription <> message.Password Then
            If Me._lastBadAuthLog.AddSeconds(4) < DateTime.Now Then
                Me._device.Logger.LogInformationalFormat("%TCP-6-BADAUTH: Invalid MD5 digest from {0}({1}) to {2}(179) tableid - 0", Me._neighborAddress.ToString, Me._localSequence, Me._instance.RouterId)
                Me._lastBadAuthLog = DateTime.Now
            End If
        Else
            MyBase.OnOpenConfirmMessageReceived(message)
        End If
    End Sub
    ''' <summary>
    ''' Same password check and 4-second log throttle as OnOpenConfirmMessageReceived; with no
    ''' password configured every open is passed on.
    ''' </summary>
    Protected Overrides Sub OnOpenMessageReceived(ByVal message As OpenMessage)
        If Not String.IsNullOrEmpty(MyBase._peerDescription) AndAlso MyBase._peerDescription <> message.Password Then
            If Me._lastBadAuthLog.AddSeconds(4) < DateTime.Now Then
                Me._device.Logger.LogInformationalFormat("%TCP-6-BADAUTH: Invalid MD5 digest from {0}({1}) to {2}(179) tableid - 0", Me._neighborAddress.ToString, Me._localSequence, Me._instance.RouterId)
                Me._lastBadAuthLog = DateTime.Now
            End If
        Else
            If MyBase._debugFlags.Messages Or MyBase._debugFlags.OpenMessages Then Me._device.Logger.LogDebuggingFormat("BGP: received open from peer {0}, current state '{1}'", Me.NeighborID, Me._state)
            MyBase.OnOpenMessageReceived(message)
        End If
    End Sub
    Protected Overrides Sub OnKeepaliveMessageReceived(ByVal message As KeepaliveMessage)
        If MyBase._debugFlags.Messages Or MyBase._debugFlags.KeepaliveMessages Then Me._device.Logger.LogDebuggingFormat("BGP: received keepalive from peer {0}; {1}", Me.NeighborID, message.KeepaliveNumber)
        MyBase.OnKeepaliveMessageReceived(message)
    End Sub
    ''' <summary>
    ''' The sequence number controls handling. With _remoteSequence at 5, message 5 is applied and
    ''' the expected value becomes 6; message 3 is older, so it goes to the base class without
    ''' touching the inbound table; message 7 is ahead, so it is logged and dropped without reaching
    ''' the base class.
    ''' </summary>
    Protected Overrides Sub OnUpdateMessageReceived(ByVal message As UpdateMessage)
        If MyBase._debugFlags.Messages Or MyBase._debugFlags.UpdateMessages Then Me._device.Logger.LogDebuggingFormat("BGP: received update from peer {0} ({1}) #{2}", Me.NeighborID, message.UpdateId, message.SequenceNumber)
        SyncLock Me._inboundLock
            If Me._remoteSequence = message.SequenceNumber Then
                Me._remoteSequence += 1
                If message.WithdrawnRoutes.Count() > 0 Then
                    Dim withdrawnPaths As New List(Of BgpPath)
                    For Each path As BgpPath In message.WithdrawnRoutes
                        ' Loop prevention: a path whose AsNumbers already hold the local AS is skipped.
                        If Not path.AsPath.AsNumbers.Contains(Me._instance.LocalAS) Then
                            If MyBase._debugFlags.Events Or MyBase._debugFlags.RibEvent Then Me._device.Logger.LogDebuggingFormat("BGP: withdrawal route {0}/{1}:{2} from {3} received and uninstalled; ASSegment: {4}; LocalAS: {5} ({6})", path.Destination.ToString, path.Mask.Slash.ToString, path.NextHop.ToString, Neighbor, String.Join(" ", path.AsPath.AsNumbers), Me._instance.LocalAS, message.UpdateId)
                            ' Withdrawn paths get the same rewriting as added paths below, so both
                            ' carry matching LearnedFromPeer, weight, INTERNAL flag, next hop and
                            ' LocalPreference.
                            path = New BgpPath(path)
                            path.LearnedFromPeer = Me
                            path.Age = DateTime.Now
                            path.Weight = Me.EffectiveWeight
                            If Me._instance.LocalAS = Me.RemoteAS Then
                                path.StatusCodes.Add(BgpStatusCode.INTERNAL)
                                If path.NextHop.ToString = "0.0.0.0" OrElse path.NextHopSelf = AdminState.NEVER Then path.NextHop = Me.Neighbor : path.NextHopSelf = AdminState.ANY
                            Else
                                path.StatusCodes.Remove(BgpStatusCode.INTERNAL)
                                path.NextHop = Me.Neighbor
                            End If
                            ' A LocalPreference equal to the value OnOutboundTableChanged writes
                            ' for other-AS peers is replaced with DefaultLocalPreference; any
                            ' other value is kept.
                            If path.LocalPreference = -2147483647 Then path.LocalPreference = Me.DefaultLocalPreference
                            withdrawnPaths.Add(path)
                        Else
                            If MyBase._debugFlags.Events Or MyBase._debugFlags.RibEvent Then Me._device.Logger.LogDebuggingFormat("BGP: withdrawal route {0}/{1}:{2} from {3} ignored because BGP split-horizon; ASSegment: {4}; LocalAS: {5} ({6})", path.Destination.ToString, path.Mask.Slash.ToString, path.NextHop.ToString, Neighbor, String.Join(" ", path.AsPath.AsNumbers), Me._instance.LocalAS, message.UpdateId)
                        End If
                    Next
                    ' Called only when the message listed at least one withdrawal, but the list
                    ' passed may be empty if every path was skipped.
                    Me._inboundTable.Remove(withdrawnPaths)
                End If

                ' Added paths are rewritten exactly like withdrawn ones so the inbound table can
                ' match a later withdrawal against the stored entry.
                If message.AddedRoutes.Count() > 0 Then
                    Dim addedPaths As New List(Of BgpPath)
                    For Each path As BgpPath In message.AddedRoutes
                        If Not path.AsPath.AsNumbers.Contains(Me._instance.LocalAS) Then
                            If MyBase._debugFlags.Events Or MyBase._debugFlags.RibEvent Then Me._device.Logger.LogDebuggingFormat("BGP: route {0}/{1}:{2} from {3} received and installed; ASSegment: {4}; LocalAS: {5}; RemoteAS: {6} ({7})", path.Destination.ToString, path.Mask.Slash.ToString, path.NextHop.ToString, Neighbor, String.Join(" ", path.AsPath.AsNumbers), Me._instance.LocalAS, Me.RemoteAS, message.UpdateId)
                            path = New BgpPath(path)
                            path.LearnedFromPeer = Me
                            path.Age = DateTime.Now
                            path.Weight = Me.EffectiveWeight
                            If Me._instance.LocalAS = Me.RemoteAS Then
                                path.StatusCodes.Add(BgpStatusCode.INTERNAL)
                                If path.NextHop.ToString = "0.0.0.0" OrElse path.NextHopSelf = AdminState.NEVER Then path.NextHop = Me.Neighbor : path.NextHopSelf = AdminState.ANY
                            Else
                                path.StatusCodes.Remove(BgpStatusCode.INTERNAL)
                                path.NextHop = Me.Neighbor
                            End If
                            If path.LocalPreference = -2147483647 Then path.LocalPreference = Me.DefaultLocalPreference
                            addedPaths.Add(path)
                        Else
                            If MyBase._debugFlags.Events Or MyBase._debugFlags.RibEvent Then Me._device.Logger.LogDebuggingFormat("BGP: route {0}/{1}:{2} from {3} ignored because BGP split-horizon; ASSegment: {4}; LocalAS: {5} ({6})", path.Destination.ToString, path.Mask.Slash.ToString, path.NextHop.ToString, Neighbor, String.Join(" ", path.AsPath.AsNumbers), Me._instance.LocalAS, message.UpdateId)
                        End If
                    Next
                    ' Withdrawals are applied before additions, so a message that withdraws and
                    ' re-adds one prefix leaves the new path installed.
                    Me._inboundTable.Add(addedPaths)
                End If
                ' The base class sees the message only after the inbound table is updated and the
                ' expected sequence advanced.
                MyBase.OnUpdateMessageReceived(message)
            Else
                If Me._remoteSequence > message.SequenceNumber Then
                    MyBase.OnUpdateMessageReceived(message)
                Else
                    If MyBase._debugFlags.Messages Or MyBase._debugFlags.UpdateMessages Then Me._instance.Logger.LogDebuggingFormat("BGP: ignored out of order update from peer {0}; received: {1}; expected: {2}", Me.Identifier, message.SequenceNumber, Me._remoteSequence)
                End If
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes the NOTIFICATION error line before the base class handles the wrong-AS case.
    ''' </summary>
    Protected Overrides Sub OnPeerInWrongAS()
        Me._device.Logger.LogErrorFormat("%BGP-3-NOTIFICATION: received from neighbor {0} (peer in wrong AS) 2 bytes", Me._neighborAddress.ToString)
        MyBase.OnPeerInWrongAS()
    End Sub
    ''' <summary>
    ''' Rejects a message only when the peer is in another AS, HopCount is 1 or less, ConnectedCheck
    ''' is NEVER and the neighbor is not directly connected, the same case in which SendPacket sends
    ''' nothing; every other message goes to the base check.
    ''' </summary>
    Protected Overrides Function MessageCanBeReceived(ByVal message As BgpMessage) As Boolean
        If Me._instance.Identifier <> Me.RemoteAS Then
            If Me.HopCount > 1 Then
                Return MyBase.MessageCanBeReceived(message)
            Else
                If MyBase.ConnectedCheck = AdminState.NEVER AndAlso Not Me._device.IsPeerDirectlyConnected(Me._neighborAddress) = True Then
                    Return False
                End If
            End If
        End If
        Return MyBase.MessageCanBeReceived(message)
    End Function


#End Region

End Class
End Namespace
