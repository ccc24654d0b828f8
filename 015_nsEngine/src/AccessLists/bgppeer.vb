' Runs one neighbor session of a BGP-style protocol as a timer-driven state machine: the open
' timer sends opens from Idle or Active, incoming Open, OpenConfirm and Keepalive messages move
' the peer to Established, and OnStateToDown/OnStateToIdle reset it. Incoming messages arrive
' through the IMessageVisitor Process* methods. These gate on state or admin status, update
' counters and timestamps, and then call the overridable On*Received hooks. Subclasses supply the
' Send* methods and are expected to call the On*Sent hooks. OnUpdateMessageSent records each
' update in _outstandingUpdates, the retransmit timer resends it, and acks remove it; that
' dictionary is touched under _syncRoot. The constructor leaves the peer Idle with the open timer
' armed, and after Terminate the timer handlers do nothing.
Imports Api
Imports Bgp
Imports BgpMessages
Imports BgpRib

Namespace AccessLists

    Partial Friend MustInherit Class BgpPeer
        Implements IMessageVisitor, IPeerHost

#Region "Events"

        ''' <summary>
        ''' Raised from OnStateToUp before _state is set to Established, so a handler reading the
        ''' peer's state still sees the previous state.
        ''' </summary>
        Public Event StateChanged As EventHandler(Of BasicEventArgs)

#End Region

#Region "Internal Declaration"

        ''' <summary>
        ''' Reason why the session of the peer went down
        ''' </summary>
        ''' <remarks></remarks>
        Protected Enum DownReason As Integer
            ''' <summary>
            ''' Request was cleared
            ''' </summary>
            ''' <remarks></remarks>
            Cleared = 0
            ''' <summary>
            ''' The peer sent a close message
            ''' </summary>
            ''' <remarks></remarks>
            CloseReceived = 1
            ''' <summary>
            ''' Request was cleared because the peer was removed
            ''' </summary>
            ''' <remarks></remarks>
            Removed = 2
            ''' <summary>
            ''' These aliases share the numeric values of the three members above, so Cleared and
            ''' USER_RESET compare equal and are interchangeable as arguments.
            ''' </summary>
            USER_RESET = Cleared
            PEER_CLOSED_SESSION = CloseReceived
            NEIGHBOR_DELETED = Removed
        End Enum

#End Region

#Region "Protected Declarations"

        ''' <summary>
        ''' Parent object that was responsible for creating the peer
        ''' </summary>
        ''' <remarks></remarks>
        Private ReadOnly _hostProtocol As BgpProcess
        ''' <summary>
        ''' Name of the peer, used for identification
        ''' </summary>
        ''' <remarks></remarks>
        Private ReadOnly _identifier As String

        ''' <summary>
        ''' AutonomousSystem the peer is located in
        ''' </summary>
        ''' <remarks></remarks>
        Protected _localAsNumber As Integer
        ''' <summary>
        ''' Nothing means no override is configured; the Keepalive, Holdtime and AdvertisedHoldtime
        ''' properties then fall back to the Default* values, and the Clear* methods restore this
        ''' state.
        ''' </summary>
        Protected _keepaliveOverride As Integer?
        Protected _holdtimeOverride As Integer?
        Protected _peerDescription As String
        ''' <summary>
        ''' External BGP hopcount if neighbor is in another AS
        ''' </summary>
        ''' <remarks></remarks>
        Protected _ebgpHopCountOverride As Integer?

        ''' <summary>
        ''' Both are Nothing unless configured, in which case ConnectedCheck and EnabledState report
        ''' AdminState.Enabled.
        ''' </summary>
        Protected _connectedCheckOverride As AdminState?
        Protected _enabledStateOverride As AdminState?

        ''' <summary>
        ''' ClearSecret and ClearDescription reset these fields to String.Empty rather than Nothing.
        ''' </summary>
        Protected _peerSecret As String

        Private WithEvents _OpenTimer As System.Timers.Timer
        Private WithEvents _HelloTimer As System.Timers.Timer
        ''' <summary>
        ''' Unlike the other timers, the dead timer is not declared WithEvents; StartDeadTimer
        ''' creates a new instance each time and wires Elapsed with AddHandler, so every disposal
        ''' site must also call RemoveHandler.
        ''' </summary>
        Private _deadTimer As System.Timers.Timer
        Private WithEvents _RetransmitTimer As System.Timers.Timer
        Private WithEvents _UpdateTimer As System.Timers.Timer
        Private WithEvents _DebugCheckTimer As System.Timers.Timer

        ''' <summary>
        ''' The checks "&gt;= Established", "&gt;= OpenSent" and "&gt; Connect" in this class depend
        ''' on the numeric ordering of the PeerState members.
        ''' </summary>
        Protected _state As PeerState
        Protected _counters As MessageCounters

        Protected _upSince As DateTime
        Protected _downSince As DateTime

        ''' <summary>
        ''' Learned from the peer's Open or OpenConfirm while Active, and reset to Nothing by
        ''' OnStateToDown; RouterId returns Nothing until then.
        ''' </summary>
        Protected _remoteHoldtime As Integer?
        Protected _remoteRouterId As nsEngine.IPv4Address

        Protected _lastReceivedTime As DateTime
        Protected _lastSentTime As DateTime

        ''' <summary>
        ''' Re-randomized by OnStateToIdle every time the session returns to Idle.
        ''' </summary>
        Protected _localSequence As Integer
        Protected _remoteSequence As Integer
        ''' <summary>
        ''' Starts equal to _ackedSequence in OnStateToIdle and is incremented under _syncRoot for
        ''' each update recorded in OnUpdateMessageSent.
        ''' </summary>
        Protected _updateSequence As Integer
        Protected _ackedSequence As Integer

        ''' <summary>
        ''' Updates which are sent but not yet acknowledged by the peer
        ''' </summary>
        ''' <remarks></remarks>
        Protected _outstandingUpdates As IDictionary(Of Guid, UpdateMessage)

        Protected _debugFlags As New DebugFlags

        Protected _helloSeen As Boolean
        Protected _peerSeenFlag As Boolean
        ''' <summary>
        ''' Set once by Terminate; the timer handlers test it because an Elapsed event can still run
        ''' after the timers have been disabled and set to Nothing.
        ''' </summary>
        Protected _isTerminated As Boolean

        ''' <summary>
        ''' Guards _outstandingUpdates and _updateSequence against concurrent access from the send,
        ''' ack and retransmit paths.
        ''' </summary>
        Protected _syncRoot As Object = New Object

        ''' <summary>
        ''' Counts DebugCheckTimer ticks that were logged, so successive debug lines can be told
        ''' apart.
        ''' </summary>
        Private _debugCheckCount As Integer

#End Region

#Region "Abstract Send Methods"

        Protected MustOverride Sub SendOpen()
        Protected MustOverride Sub SendOpenConfirm()
        Protected MustOverride Sub SendKeepalive()
        Protected MustOverride Sub SendClose()
        Protected MustOverride Sub SendRefresh()
        Protected MustOverride Sub SendUpdate()
        Protected MustOverride Sub SendAcknowledge(ByVal updateID As Guid)
        Protected MustOverride Sub SendPacket(ByVal message As BgpMessage)

#End Region

#Region "Properties"

        ''' <summary>
        ''' The constructor reads this to set the hello interval, so an override in a subclass also
        ''' changes how often keepalives are sent.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultKeepalive As Integer
            Get
                Return 60
            End Get
        End Property

        ''' <summary>
        ''' Also sizes the dead timer: StartDeadTimer uses DefaultHoldtime * 1000 + 5000 ms, which
        ''' is 185000 ms with the default of 180.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultHoldtime As Integer
            Get
                Return 180
            End Get
        End Property

        Public ReadOnly Property Identifier As String Implements IPeerHost.Identifier
            Get
                Return _identifier
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultEBgpHopCount As Integer
            Get
                Return 1
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultIBgpHopCount As Integer
            Get
                Return 255
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the owning process, so the value follows that process's configuration.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultLocalPreference As Integer
            Get
                Return _hostProtocol.EffectiveLocalPreference
            End Get
        End Property

        Public Overridable ReadOnly Property HopCount As Integer
            Get
                ' The peer counts as internal when the host process Identifier string equals the
                ' configured AS number; with Identifier "65001" and a local AS of 65001 the result
                ' is 255, and the eBGP override is ignored.
                If _hostProtocol.Identifier = _localAsNumber.ToString() Then
                    Return DefaultIBgpHopCount
                ElseIf _ebgpHopCountOverride.HasValue Then
                    Return _ebgpHopCountOverride.Value
                Else
                    Return DefaultEBgpHopCount
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the configured override if there is one; otherwise the check counts as enabled.
        ''' </summary>
        Public Overridable ReadOnly Property ConnectedCheck As AdminState
            Get
                If _connectedCheckOverride.HasValue Then
                    Return _connectedCheckOverride.Value
                Else
                    Return AdminState.Enabled
                End If
            End Get
        End Property

        ''' <summary>
        ''' MessageCanBeReceived depends on this, so setting it to anything other than Enabled
        ''' causes incoming Open and OpenConfirm messages to be dropped.
        ''' </summary>
        Public Overridable ReadOnly Property EnabledState As AdminState
            Get
                If _enabledStateOverride.HasValue Then
                    Return _enabledStateOverride.Value
                Else
                    Return AdminState.Enabled
                End If
            End Get
        End Property

        ''' <summary>
        ''' The smallest of the default, the peer's offer and the local override; for example, a
        ''' default of 180, a remote 90 and an override of 120 give 90.
        ''' </summary>
        Public Overridable ReadOnly Property Holdtime As Integer
            Get
                Dim result As Integer = DefaultHoldtime
                If _remoteHoldtime.HasValue Then
                    result = Math.Min(_remoteHoldtime.Value, result)
                End If
                If _holdtimeOverride.HasValue Then
                    result = Math.Min(_holdtimeOverride.Value, result)
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The default is capped by a third of the remote holdtime, rounded down, and then by the
        ''' override; a remote holdtime of 90 gives Min(60, 30) = 30, and a remote 9 gives 3.
        ''' </summary>
        Public Overridable ReadOnly Property Keepalive As Integer
            Get
                Dim result As Integer = DefaultKeepalive
                If _remoteHoldtime.HasValue Then
                    result = Math.Min(result, CInt(Math.Floor(_remoteHoldtime.Value / 3)))
                End If
                If _keepaliveOverride.HasValue Then
                    result = Math.Min(result, _keepaliveOverride.Value)
                End If
                Return result
            End Get
        End Property

        Public Overridable ReadOnly Property SeenPeer As Boolean
            Get
                Return _peerSeenFlag
            End Get
        End Property

        ''' <summary>
        ''' This is the local offer, so unlike Holdtime it ignores the remote value: the override if
        ''' set, otherwise DefaultHoldtime.
        ''' </summary>
        Public Overridable ReadOnly Property AdvertisedHoldtime As Integer
            Get
                If _holdtimeOverride.HasValue Then
                    Return _holdtimeOverride.Value
                Else
                    Return DefaultHoldtime
                End If
            End Get
        End Property

        Public ReadOnly Property RouterId As nsEngine.IPv4Address
            Get
                Return _remoteRouterId
            End Get
        End Property

        Public ReadOnly Property LocalAs As Integer
            Get
                Return _localAsNumber
            End Get
        End Property

#End Region

#Region "Construction / Termination"

        ''' <summary>
        ''' The host process must not be Nothing, because its RouterIdChanged event is subscribed
        ''' here; Terminate unsubscribes it.
        ''' </summary>
        Public Sub New(ByVal hostProtocol As BgpProcess, ByVal peerIdentifier As String)
            _hostProtocol = hostProtocol
            _identifier = peerIdentifier
            AddHandler _hostProtocol.RouterIdChanged, AddressOf HostProtocolRouterIDChanged

            ' Every timer except the debug timer is one-shot (AutoReset False), so each handler
            ' re-arms its own timer when it needs another tick.
            _OpenTimer = New System.Timers.Timer()
            _OpenTimer.AutoReset = False
            ' Elapsed callbacks are marshaled through the shared GlobalSynchronizingObject rather
            ' than raised directly on thread-pool threads.
            _OpenTimer.SynchronizingObject = nsEngine.[global].GlobalSynchronizingObject

            _HelloTimer = New System.Timers.Timer()
            ' The interval is fixed here from DefaultKeepalive, 60 s giving 60000 ms, and is not
            ' changed later in this class.
            _HelloTimer.Interval = DefaultKeepalive * 1000
            _HelloTimer.AutoReset = False
            _HelloTimer.SynchronizingObject = nsEngine.[global].GlobalSynchronizingObject

            _DebugCheckTimer = New System.Timers.Timer()
            _DebugCheckTimer.Interval = 15000
            _DebugCheckTimer.AutoReset = True
            _DebugCheckTimer.SynchronizingObject = nsEngine.[global].GlobalSynchronizingObject

            _RetransmitTimer = New System.Timers.Timer()
            ' Unacknowledged updates are resent 5000 ms after the last send or round.
            _RetransmitTimer.Interval = 5000
            _RetransmitTimer.AutoReset = False
            _RetransmitTimer.SynchronizingObject = nsEngine.[global].GlobalSynchronizingObject

            _UpdateTimer = New System.Timers.Timer()
            ' The 1000 ms delay lets several StartUpdateTimer requests collapse into a single
            ' SendUpdate.
            _UpdateTimer.Interval = 1000
            _UpdateTimer.AutoReset = False
            _UpdateTimer.SynchronizingObject = nsEngine.[global].GlobalSynchronizingObject

            _outstandingUpdates = New Dictionary(Of Guid, UpdateMessage)

            ' Must run after the timers exist, since it starts _OpenTimer. Because it is
            ' Overridable and called from the base constructor, an override runs before the
            ' derived class's constructor body.
            OnStateToIdle()
        End Sub

        ''' <summary>
        ''' Running it a second time does nothing. Afterwards most timer fields are Nothing, so code
        ''' that touches them, such as OnStateToDown, must not be called again.
        ''' </summary>
        Public Overridable Sub Terminate() Implements IPeerHost.Terminate
            If Not _isTerminated Then
                _OpenTimer.Enabled = False
                _OpenTimer = Nothing
                _HelloTimer.Enabled = False
                _HelloTimer = Nothing
                ' The dead timer exists only between StartDeadTimer and the next reset, so it may
                ' already be Nothing.
                If _deadTimer IsNot Nothing Then
                    RemoveHandler _deadTimer.Elapsed, AddressOf DeadTimerElapsed
                    _deadTimer.Enabled = False
                    _deadTimer = Nothing
                End If
                _RetransmitTimer.Enabled = False
                _RetransmitTimer = Nothing
                _UpdateTimer.Enabled = False
                _UpdateTimer = Nothing
                ' The debug timer is disabled but keeps its reference, unlike the other timers.
                _DebugCheckTimer.Enabled = False
                RemoveHandler _hostProtocol.RouterIdChanged, AddressOf HostProtocolRouterIDChanged
                _isTerminated = True
            End If
        End Sub

#End Region

#Region "Configuration"

        ''' <summary>
        ''' The value is compared as a string with the AS in incoming Open messages and with the
        ''' host Identifier in HopCount.
        ''' </summary>
        Public Sub SetLocalAs(ByVal value As Integer)
            _localAsNumber = value
        End Sub

        ''' <summary>
        ''' Zero stands for no AS; OnOpenMessageReceived then compares the peer's AS against "0".
        ''' </summary>
        Public Sub ClearLocalAs()
            _localAsNumber = 0
        End Sub

        Public Sub SetKeepaliveOverride(ByVal value As Integer)
            _keepaliveOverride = value
        End Sub

        Public Sub ClearKeepaliveOverride()
            _keepaliveOverride = Nothing
        End Sub

        Public Sub SetHoldtimeOverride(ByVal value As Integer)
            _holdtimeOverride = value
        End Sub

        Public Sub ClearHoldtimeOverride()
            _holdtimeOverride = Nothing
        End Sub

        Public Sub SetDescription(ByVal value As String)
            _peerDescription = value
        End Sub

        Public Sub ClearDescription()
            _peerDescription = String.Empty
        End Sub

        Public Sub SetEbgpHopCount(ByVal value As Integer)
            _ebgpHopCountOverride = value
        End Sub

        Public Sub ClearEbgpHopCount()
            _ebgpHopCountOverride = Nothing
        End Sub

        Public Sub SetConnectedCheck(ByVal value As AdminState)
            _connectedCheckOverride = value
        End Sub

        Public Sub ClearConnectedCheck()
            _connectedCheckOverride = Nothing
        End Sub

        Public Sub SetEnabledState(ByVal value As AdminState)
            _enabledStateOverride = value
        End Sub

        Public Sub ClearEnabledState()
            _enabledStateOverride = Nothing
        End Sub

        Public Sub SetSecret(ByVal value As String)
            _peerSecret = value
        End Sub

        Public Sub ClearSecret()
            _peerSecret = String.Empty
        End Sub

#End Region

#Region "State Changes"

        ''' <summary>
        ''' Sets Idle, randomizes the local sequence numbers and arms the open timer, which starts
        ''' the Idle -&gt; Active -&gt; open sequence in OpenTimerElapsed.
        ''' </summary>
        Protected Overridable Sub OnStateToIdle()
            Dim oldState As PeerState = _state
            _state = PeerState.Idle

            If _debugFlags.StateChanges Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: state changed for peer {0}, '{1}' -> 'Idle' OnStateToIdle", _identifier, oldState)
            End If

            ' The random values come from the Rand helper in nsEngine.cmds_show and are drawn anew
            ' on every return to Idle.
            _localSequence = CInt(nsEngine.cmds_show.Rand(65535, 1023))
            _updateSequence = CInt(nsEngine.cmds_show.Rand(0, 1000000))
            ' The acked sequence starts equal to the update sequence.
            _ackedSequence = _updateSequence

            ' The first open waits a random delay drawn from Rand(3000, 5000); after that
            ' OpenTimerElapsed retries every 5000 ms.
            _OpenTimer.Interval = CInt(nsEngine.cmds_show.Rand(3000, 5000))
            ' Calling Stop before Start restarts the countdown even if the timer was already
            ' running.
            _OpenTimer.Stop()
            _OpenTimer.Start()
        End Sub

        ''' <summary>
        ''' Reached when the peer receives OpenConfirm while Active, or Keepalive while OpenConfirm.
        ''' It stops open retries, starts keepalives and the dead timer, then sends a keepalive and
        ''' the initial update.
        ''' </summary>
        Protected Overridable Sub OnStateToUp()
            Dim oldState As PeerState = _state

            ' The event fires before any timer or state change below.
            RaiseEvent StateChanged(Me, New BasicEventArgs())

            _OpenTimer.Enabled = False
            _HelloTimer.Enabled = True
            ' This creates a new dead timer without removing any existing one, and the next
            ' received keepalive replaces it through OnKeepaliveMessageReceived.
            StartDeadTimer()

            _state = PeerState.Established
            _upSince = DateTime.Now

            If _debugFlags.StateChanges Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: state changed for peer {0}, '{1}' -> 'Established' OnStateToUp", Identifier, oldState)
            End If

            If _debugFlags.Events Or _debugFlags.RibEvent Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: peer up, sending initial update to peer {0}", Identifier)
            End If

            ' The keepalive lets a peer waiting in OpenConfirm complete the handshake through
            ' ProcessKeepaliveMessage.
            SendKeepalive()
            SendUpdate()

            ' Starts the 15 s diagnostic tick, which only logs when the timer debug flags are set.
            _DebugCheckTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' Only sets the state and logs; no timers are touched and nothing is sent, unlike
        ''' OnStateToUp.
        ''' </summary>
        Protected Overridable Sub OnStateToEstablished()
            Dim oldState As PeerState = _state

            If _debugFlags.StateChanges Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: state changed for peer {0}, '{1}' -> 'Established' OnStateToEstablished", Identifier, oldState)
            End If

            _state = PeerState.Established
        End Sub

        ''' <summary>
        ''' The reason parameter is not read here. The peer is left Idle with the open timer
        ''' disabled, so callers that want reconnection follow this with OnStateToIdle.
        ''' </summary>
        Protected Overridable Sub OnStateToDown(ByVal reason As DownReason)
            Dim oldState As PeerState = _state
            _state = PeerState.Idle

            ' Clearing the learned values resets Holdtime and Keepalive to local values and makes
            ' RouterId Nothing, which disables the keepalive check in ProcessKeepaliveMessage.
            _remoteHoldtime = Nothing
            _remoteRouterId = Nothing
            _peerSeenFlag = False
            _helloSeen = False

            ' The hello and retransmit timers are only disabled; _UpdateTimer and _DebugCheckTimer
            ' are not touched here.
            _OpenTimer.Enabled = False
            If _deadTimer IsNot Nothing Then
                RemoveHandler _deadTimer.Elapsed, AddressOf DeadTimerElapsed
                _deadTimer.Enabled = False
                _deadTimer = Nothing
            End If
            _HelloTimer.Enabled = False
            _RetransmitTimer.Enabled = False

            ' Pending updates are dropped rather than resent, so acks that arrive later find no
            ' entry and are ignored.
            _outstandingUpdates.Clear()
            _downSince = DateTime.Now

            If _debugFlags.StateChanges Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: state changed for peer {0}, '{1}' -> 'Idle' OnStateToDown", Identifier, oldState)
            End If
        End Sub

#End Region

#Region "Time Event Handlers"

        ''' <summary>
        ''' Sent open messages in idle and active
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub OpenTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _OpenTimer.Elapsed
            ' Exceptions are swallowed inside the timer callback. If SendOpen throws, the catch
            ' re-arms the timer while Idle or Active.
            Try
                ' Further opens are sent only while Idle or Active. Once OnOpenMessageReceived
                ' moves to OpenConfirm or OnStateToUp runs, the open timer is disabled and is not
                ' re-armed here.
                If Not _isTerminated Then

                    If _debugFlags.Timers Or _debugFlags.OpenTimer Then
                        _hostProtocol.Logger.LogDebuggingFormat("BGP: open timer event for peer {0}, current state is '{1}'", Identifier, _state)
                    End If

                    ' Logged before SendOpen, so the line appears even if sending then throws.
                    If _state = PeerState.Idle AndAlso _debugFlags.StateChanges Then
                        _hostProtocol.Logger.LogDebuggingFormat("BGP: state changed for peer {0}, 'Idle' -> 'Active'", Identifier)
                    End If

                    ' Each open sends the first from Idle and moves to Active; every later tick
                    ' resends from Active until the handshake advances.
                    If _state = PeerState.Idle OrElse _state = PeerState.Active Then
                        SendOpen()

                        ' idle -> active
                        If _state = PeerState.Idle Then _state = PeerState.Active

                        ' retry after 5 sec
                        _OpenTimer.Interval = 5000
                        _OpenTimer.Enabled = True
                    End If

                End If
            Catch ex As Exception
                ' should not fail!
                If Not _isTerminated AndAlso (_state = PeerState.Idle OrElse _state = PeerState.Active) Then
                    _OpenTimer.Interval = 5000
                    _OpenTimer.Enabled = True
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Send a keepalive after each interval
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub HelloTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _HelloTimer.Elapsed
            ' If SendKeepalive throws, the catch leaves the one-shot hello timer disabled, so no
            ' further keepalives are sent until something enables it again.
            Try
                If Not _isTerminated Then

                    If _debugFlags.Timers Or _debugFlags.KeepaliveTimer Then
                        _hostProtocol.Logger.LogDebuggingFormat("BGP: keepalive timer event for peer {0}", Identifier)
                    End If

                    ' Keepalives go out at DefaultKeepalive intervals whether or not the peer is
                    ' Established, because this handler does not check _state.
                    SendKeepalive()

                    If _debugFlags.Timers Or _debugFlags.KeepaliveTimer Then
                        _hostProtocol.Logger.LogDebuggingFormat("BGP: keepalive sent to peer {0}", Identifier)
                    End If

                    ' and enable the timer again
                    _HelloTimer.Enabled = True

                    If _debugFlags.Timers Or _debugFlags.KeepaliveTimer Then
                        _hostProtocol.Logger.LogDebuggingFormat("BGP: keepalive timer enabled for peer {0}", Identifier)
                    End If

                End If
            Catch ex As Exception
                ' should not happen
            End Try
        End Sub

        ''' <summary>
        ''' Creates a new one-shot timer each time; callers that replace an existing timer detach
        ''' and disable it first.
        ''' </summary>
        Private Sub StartDeadTimer()
            _deadTimer = New System.Timers.Timer()
            ' Example: with the default holdtime of 180 s the interval is 180 * 1000 + 5000 =
            ' 185000 ms.
            _deadTimer.Interval = DefaultHoldtime * 1000 + 5000
            _deadTimer.AutoReset = False
            _deadTimer.SynchronizingObject = nsEngine.[global].GlobalSynchronizingObject
            AddHandler _deadTimer.Elapsed, AddressOf DeadTimerElapsed
            _deadTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' Dead timer only logs; connections are not re-established if keepalives fail
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub DeadTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            ' Beyond the debug log, the session state and the other timers are left unchanged.
            Try
                If Not _isTerminated AndAlso (_debugFlags.Timers Or _debugFlags.DeadTimer) Then
                    _hostProtocol.Logger.LogDebuggingFormat("BGP: dead timer event for peer {0}", Identifier)
                End If
            Catch ex As Exception
                ' should not happen
            End Try
        End Sub

        ''' <summary>
        ''' Resends all outstanding update messages, in order of their sequence number
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub RxmitTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _RetransmitTimer.Elapsed

            ' The snapshot is built under the lock, so the list is local to one retransmit round.
            Dim mycopy As New List(Of UpdateMessage) ' list of updates sorted by order

            Try
                If Not _isTerminated Then

                    SyncLock _syncRoot
                        If _debugFlags.Timers Or _debugFlags.RetransmitTimer Then
                            _hostProtocol.Logger.LogDebuggingFormat("BGP: rxmit timer event for peer {0}", Identifier)
                        End If

                        ' The outstanding updates are copied under the lock and sent outside it,
                        ' so an ack that removes an entry during a round cannot disturb the
                        ' enumeration. The copy is then sorted by SequenceNumber.
                        For Each x As UpdateMessage In _outstandingUpdates.Values
                            mycopy.Add(x)
                        Next
                        mycopy.Sort(Function(a, b) a.SequenceNumber.CompareTo(b.SequenceNumber))
                    End SyncLock

                    ' Updates are resent in ascending SequenceNumber order, and each one keeps its
                    ' original UpdateId so an ack for either copy clears it.
                    For Each x As UpdateMessage In mycopy
                        If _debugFlags.Events Or _debugFlags.RibEvent Then
                            _hostProtocol.Logger.LogDebuggingFormat("BGP: re sending update to peer {0} ({1}) #{2}", Identifier, x.UpdateId, x.SequenceNumber)

                            ' Add withdraw routes to debug output
                            For Each we As BgpPath In x.WithdrawnRoutes
                                _hostProtocol.Logger.LogDebuggingFormat("     withdrawl route {0}/{1}:{2}", we.Destination.ToString(), we.Mask.Slash.ToString(), we.NextHop.ToString())
                            Next

                            ' and prefixes
                            For Each wi As BgpPath In x.AddedRoutes
                                _hostProtocol.Logger.LogDebuggingFormat("     add route {0}/{1}:{2}", wi.Destination.ToString(), wi.Mask.Slash.ToString(), wi.NextHop.ToString())
                            Next
                        End If

                        SendPacket(x)
                    Next

                    ' restart timer
                    _RetransmitTimer.Start()

                End If
            Catch ex As Exception
                ' should not happen
                If Not _isTerminated Then
                    ' An exception part-way through a round still re-arms the timer, so the
                    ' remaining updates are retried on the next 5000 ms tick.
                    _RetransmitTimer.Start()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Only starts the timer when it is idle, so requests made within one 1000 ms window lead
        ''' to a single SendUpdate.
        ''' </summary>
        Protected Sub StartUpdateTimer()
            If Not _UpdateTimer.Enabled Then
                _UpdateTimer.Start()
            End If
        End Sub

        ''' <summary>
        ''' Send a bulk update
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub UpdateTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _UpdateTimer.Elapsed

            ' A terminated peer sends no update, and the one-shot timer is not re-armed here; only
            ' StartUpdateTimer starts it again.
            If Not _isTerminated Then
                SendUpdate()
            End If

        End Sub

        ''' <summary>
        ''' This handler does not check _isTerminated; Terminate only disables this timer.
        ''' </summary>
        Private Sub DebugCheckTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _DebugCheckTimer.Elapsed
            If _debugFlags.Timers Or _debugFlags.KeepaliveTimer Then
                If _HelloTimer.Enabled Then
                    _hostProtocol.Logger.LogDebuggingFormat("BGP: debug check, hello is enabled for peer {0}; {1}", Identifier, _debugCheckCount)
                Else
                    _hostProtocol.Logger.LogDebuggingFormat("BGP: debug check, hello is disabled for peer {0}; {1}", Identifier, _debugCheckCount)
                End If
                _debugCheckCount += 1
            End If
        End Sub

#End Region

#Region "Msg Send / Receive"

#Region "Received Msgs"

        ''' <summary>
        ''' Close messages are handled in every state and regardless of EnabledState.
        ''' </summary>
        Public Sub ProcessCloseMessage(ByVal message As CloseMessage) Implements IMessageVisitor.ProcessCloseMessage
            OnCloseMessageReceived(message)
        End Sub

        Protected Overridable Sub OnCloseMessageReceived(ByVal message As CloseMessage)
            _counters.NotificationsReceived += 1
            _lastReceivedTime = DateTime.Now
            ' The session is torn down and then moved back to Idle, which re-arms the open timer
            ' so the peer tries to reconnect.
            OnStateToDown(DownReason.CloseReceived)
            OnStateToIdle()
        End Sub

        Protected Overridable Sub OnCloseMessageSent(ByVal message As CloseMessage)
            _counters.NotificationsSent += 1
            _lastSentTime = DateTime.Now
        End Sub

        ''' <summary>
        ''' Before any Open or OpenConfirm has been stored, RouterId is Nothing and the keepalive
        ''' only refreshes counters and the dead timer.
        ''' </summary>
        Public Sub ProcessKeepaliveMessage(ByVal message As KeepaliveMessage) Implements IMessageVisitor.ProcessKeepaliveMessage
            If RouterId IsNot Nothing Then
                Dim comparison As Integer
                comparison = _hostProtocol.RouterId.CompareTo(RouterId)
                ' Completes the handshake on the side that sent OpenConfirm: only when the local
                ' router ID compares exactly -1 against the peer's ID while in OpenConfirm.
                If _state = PeerState.OpenConfirm AndAlso comparison = -1 Then
                    OnStateToUp()
                End If
            End If
            ' This runs after any transition above, so the dead timer started by OnStateToUp is
            ' immediately replaced with a fresh one.
            OnKeepaliveMessageReceived(message)
        End Sub

        Protected Overridable Sub OnKeepaliveMessageReceived(ByVal message As KeepaliveMessage)
            _counters.KeepalivesReceived += 1
            _lastReceivedTime = DateTime.Now

            ' Each keepalive discards the old dead timer and starts a new one, so the dead timer
            ' fires only after a full 185 s without a keepalive.
            If _deadTimer IsNot Nothing Then
                RemoveHandler _deadTimer.Elapsed, AddressOf DeadTimerElapsed
                _deadTimer.Enabled = False
                _deadTimer = Nothing
            End If
            StartDeadTimer()
        End Sub

        Protected Overridable Sub OnKeepaliveMessageSent(ByVal message As KeepaliveMessage)
            _counters.KeepalivesSent += 1
            _lastSentTime = DateTime.Now
        End Sub

        ''' <summary>
        ''' Peer up...
        ''' </summary>
        ''' <param name="message"></param>
        ''' <remarks></remarks>
        Public Sub ProcessOpenConfirmMessage(ByVal message As OpenConfirmMessage) Implements IMessageVisitor.ProcessOpenConfirmMessage

            If MessageCanBeReceived(message) Then OnOpenConfirmMessageReceived(message)

        End Sub

        ''' <summary>
        ''' Only the Active state reacts; an OpenConfirm arriving in any other state only updates
        ''' the counter and timestamp.
        ''' </summary>
        Protected Overridable Sub OnOpenConfirmMessageReceived(ByVal message As OpenConfirmMessage)
            _counters.OpensReceived += 1
            _lastReceivedTime = DateTime.Now

            ' Reached on the side whose router ID compares 0 or 1 and which therefore did not send
            ' OpenConfirm: it adopts the peer's values and goes straight to Established.
            If _state = PeerState.Active Then
                _remoteHoldtime = message.HoldTime
                _remoteRouterId = message.SourceRouterId
                _peerSeenFlag = True
                _remoteSequence = message.UpdateSequence
                OnStateToUp()
            End If
        End Sub

        Protected Overridable Sub OnOpenConfirmMessageSent(ByVal message As OpenConfirmMessage)
            _counters.OpensSent += 1
            _lastSentTime = DateTime.Now
        End Sub

        ''' <summary>
        ''' Dropped without counting when EnabledState is not Enabled.
        ''' </summary>
        Public Sub ProcessOpenMessage(ByVal message As OpenMessage) Implements IMessageVisitor.ProcessOpenMessage
            If MessageCanBeReceived(message) Then OnOpenMessageReceived(message)
        End Sub

        ''' <summary>
        ''' Checks the AS, then stores the peer's values while Active; the router ID comparison
        ''' decides which side sends OpenConfirm.
        ''' </summary>
        Protected Overridable Sub OnOpenMessageReceived(ByVal message As OpenMessage)
            _counters.OpensReceived += 1
            _lastReceivedTime = DateTime.Now

            ' The comparison is between strings, so the configured number must match the peer's
            ' AutonomousSystem text exactly; for example, 65001 matches "65001".
            If _localAsNumber.ToString() <> message.AutonomousSystem Then
                OnPeerInWrongAS()
            Else
                Dim comparison As Integer
                ' The comparison is made before the state test and is used in both the Active and
                ' the OpenConfirm branch below.
                comparison = _hostProtocol.RouterId.CompareTo(message.SourceRouterId)

                ' The peer's holdtime, router ID and update sequence are stored only here in the
                ' Active state; in OpenConfirm they are kept from the first open.
                If _state = PeerState.Active Then
                    _remoteHoldtime = message.HoldTime
                    _remoteRouterId = message.SourceRouterId
                    _peerSeenFlag = True
                    _remoteSequence = message.UpdateSequence

                    If _debugFlags.Messages Or _debugFlags.UpdateMessages Then
                        _hostProtocol.Logger.LogDebuggingFormat("BGP: storing update sequence from peer {0}; #{1}", Identifier, _remoteSequence)
                    End If

                    Select Case comparison
                        ' When the local ID compares equal or higher, the peer stays Active and
                        ' keeps sending opens while it waits for the other side's OpenConfirm.
                        Case 0, 1
                        Case Else
                            SendOpenConfirm()
                            _state = PeerState.OpenConfirm
                            _OpenTimer.Enabled = False
                    End Select
                ElseIf _state = PeerState.OpenConfirm AndAlso comparison = -1 Then
                    ' A repeated open from the peer while in OpenConfirm gets another OpenConfirm,
                    ' which covers one that was lost; state and timers stay unchanged.
                    SendOpenConfirm()
                End If
            End If
        End Sub

        Protected Overridable Sub OnOpenMessageSent(ByVal message As OpenMessage)
            _counters.OpensSent += 1
            _lastSentTime = DateTime.Now
        End Sub

        Public Sub ProcessRefreshMessage(ByVal message As RefreshMessage) Implements IMessageVisitor.ProcessRefreshMessage
            OnRefreshMessageReceived(message)
        End Sub

        ''' <summary>
        ''' Only counted and timestamped; no route refresh is triggered here.
        ''' </summary>
        Protected Overridable Sub OnRefreshMessageReceived(ByVal message As RefreshMessage)
            _counters.RefreshesReceived += 1
            _lastReceivedTime = DateTime.Now
        End Sub

        Protected Overridable Sub OnRefreshMessageSent(ByVal message As RefreshMessage)
            _counters.RefreshesSent += 1
            _lastSentTime = DateTime.Now
        End Sub

        ''' <summary>
        ''' Process updates, only when the session is established
        ''' </summary>
        ''' <param name="message"></param>
        ''' <remarks></remarks>
        Public Sub ProcessUpdateMessage(ByVal message As UpdateMessage) Implements IMessageVisitor.ProcessUpdateMessage
            ' Updates that arrive before the session is Established are dropped without an ack, so
            ' the sender keeps them outstanding and retransmits them.
            If _state >= PeerState.Established Then OnUpdateMessageReceived(message)
        End Sub

        Protected Overridable Sub OnUpdateMessageReceived(ByVal message As UpdateMessage)
            _counters.UpdatesReceived += 1
            _lastReceivedTime = DateTime.Now
            ' Every accepted update is acked by its UpdateId, including a retransmitted copy, so a
            ' lost ack is repaired by the next retransmission.
            SendAcknowledge(message.UpdateId)
        End Sub

        ''' <summary>
        ''' Subclasses are expected to call this after sending each new update; retransmissions go
        ''' through SendPacket and do not return here.
        ''' </summary>
        Protected Overridable Sub OnUpdateMessageSent(ByVal message As UpdateMessage)
            _counters.UpdatesSent += 1
            _lastSentTime = DateTime.Now

            SyncLock _syncRoot
                If _debugFlags.Events Or _debugFlags.RibEvent Then
                    _hostProtocol.Logger.LogDebuggingFormat("BGP: outstanding update logged for peer {0} ({1}) #{2}", Identifier, message.UpdateId, message.SequenceNumber)
                End If
                ' Dictionary.Add throws if the same UpdateId is recorded twice, and
                ' _updateSequence is then not incremented.
                _outstandingUpdates.Add(message.UpdateId, message)
                _updateSequence += 1
            End SyncLock

            ' Arms the 5000 ms retransmit timer for this new outstanding update.
            _RetransmitTimer.Start()
        End Sub

        Public Sub ProcessAckMessage(ByVal message As AckMessage) Implements IMessageVisitor.ProcessAckMessage
            ' Acks are accepted from OpenSent upward, a lower threshold than the Established
            ' required for updates.
            If _state >= PeerState.OpenSent Then
                OnAckMessageReceived(message)
            ElseIf _debugFlags.Messages Or _debugFlags.UpdateMessages Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: ignored update acknowledged from peer {0} ({1}) because we are not high enough state", Identifier, message.UpdateId)
            End If
        End Sub

        Protected Overridable Sub OnAckMessageReceived(ByVal message As AckMessage)
            _lastReceivedTime = DateTime.Now

            SyncLock _syncRoot
                If _debugFlags.Events Or _debugFlags.RibEvent Then
                    _hostProtocol.Logger.LogDebuggingFormat("BGP: update acknowledged from peer {0} ({1})", Identifier, message.UpdateId)
                End If

                ' An ack for an unknown or already acknowledged UpdateId changes nothing.
                If _outstandingUpdates.ContainsKey(message.UpdateId) Then
                    _outstandingUpdates.Remove(message.UpdateId)
                End If

                ' Retransmission stops once every outstanding update has been acknowledged.
                If _outstandingUpdates.Count = 0 Then
                    _RetransmitTimer.Stop()
                End If
            End SyncLock
        End Sub

        Protected Overridable Sub OnAckMessageSent(ByVal message As AckMessage)
            _lastSentTime = DateTime.Now
        End Sub

        ''' <summary>
        ''' The message itself is not examined; only the peer's admin state decides.
        ''' </summary>
        Protected Overridable Function MessageCanBeReceived(ByVal message As BgpMessage) As Boolean
            Return EnabledState = AdminState.Enabled
        End Function

#End Region

#End Region

#Region "Peer Handling"

        Protected Overridable Sub HostProtocolRouterIDChanged(ByVal sender As Object, ByVal e As RouterIdChangedEventArgs)
            ' A change is assumed whenever either ID is Nothing; otherwise the string forms are
            ' compared. A close is sent, the session is reset to Idle, and a new open is sent.
            If e.OldRouterId Is Nothing OrElse e.NewRouterId Is Nothing OrElse e.OldRouterId.ToString() <> e.NewRouterId.ToString() Then
                SendClose()
                _hostProtocol.Logger.LogNoticeFormat("%BGP-5-ADJCHANGE: neighbor {0} Down Router ID changed", Identifier)
                _hostProtocol.Logger.LogNoticeFormat("%BGP_SESSION-5-ADJCHANGE: neighbor {0} IPv4 Unicast topology base removed from session  Router ID changed", Identifier)
                OnStateToDown(DownReason.Cleared)
                OnStateToIdle()
                ' The open is sent right away instead of after the random delay; the open timer
                ' armed by OnStateToIdle then moves the peer to Active on its first tick.
                SendOpen()
            End If
        End Sub

        ''' <summary>
        ''' Does nothing by default, so a peer in the wrong AS only updates the counter and
        ''' timestamp and stays in its current state.
        ''' </summary>
        Protected Overridable Sub OnPeerInWrongAS()
        End Sub

        ''' <summary>
        ''' Sends a close only; the local state and timers are left unchanged.
        ''' </summary>
        Protected Overridable Sub OnPeerExpired()
            SendClose()
        End Sub

        ''' <summary>
        ''' Sends a close regardless of state and then resets the session, so the peer starts
        ''' reconnecting from Idle.
        ''' </summary>
        Public Sub ClearPeer()
            If _debugFlags.Events Or _debugFlags.ClearEvent Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: peer cleared {0}", Identifier)
            End If

            SendClose()
            OnStateToDown(DownReason.Cleared)
            OnStateToIdle()
        End Sub

        Public Sub RemovePeer()
            If _debugFlags.Events Or _debugFlags.DeletedEvent Then
                _hostProtocol.Logger.LogDebuggingFormat("BGP: peer removed {0}", Identifier)
            End If

            ' A close is sent only once the state is past Connect.
            If _state > PeerState.Connect Then
                SendClose()
            End If

            ' No OnStateToIdle follows, so the open timer stays disabled and a removed peer does
            ' not try to reconnect.
            OnStateToDown(DownReason.Removed)
        End Sub

#End Region

    End Class
End Namespace
