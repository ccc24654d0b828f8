' Tracks one OSPF neighbor through the neighbor state machine from Down to Full, driven by router
' calls (hello, two-way, one-way, adjacency checks, database descriptor receipt, negotiation and
' exchange completion) and by two timers. Initialize must run before Start or any state call,
' because it creates both timers and both lists. The inactivity timer forces the neighbor Down
' when hellos stop restarting it, and the retransmit timer re-sends database descriptors every 5
' seconds until a descriptor arrives or the state moves on. Outgoing descriptors, state changes,
' exchange completion and synchronization are reported through the IOspfNeighborEventHandler
' callback, while IAdjacencyDelegate decides whether an adjacency should form. The same object
' acts as a DR/BDR election candidate and formats the neighbor "show" output.
Namespace nsEngine
    ''' <summary>
    ''' The constructor alone leaves the timers and lists Nothing, so every member that touches them
    ''' needs Initialize to have run with a non-Nothing neighbor ID and address.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("OspfNeighbor_NET.OspfNeighbor")> Friend Class OspfNeighbor
        Implements IElectionCandidate

#Region " Class-Level Members "

        ''' <summary>
        ''' The values are ordered so that RecordNeighborDbd can test mState &gt; emExstart to mean
        ''' Exchange, Loading or Full; reordering or renumbering them changes that test.
        ''' </summary>
        Public Enum eOspfNeighborState
            emDown = 0
            emAttempt = 1
            emInit = 2
            em2Way = 3
            emExstart = 4
            emExchange = 5
            emLoading = 6
            emFull = 7
        End Enum

        ''' <summary>
        ''' Chooses the neighbor's identity: Version2 uses the interface IP address for UniqueID and
        ''' the brief show line, and other versions use the router ID and interface ID.
        ''' </summary>
        Private mOspfVersion As OspfProtocol.eOspfVersion
        Private mState As eOspfNeighborState
        ''' <summary>
        ''' Declared WithEvents so Elapsed reaches mInactivityTimer_Tick; assigning a new Timer here
        ''' rewires that handler to the new instance.
        ''' </summary>
        Private WithEvents mInactivityTimer As System.Timers.Timer
        ''' <summary>
        ''' True makes RecordNeighborDbd take the master branch, which advances its own sequence
        ''' number; False takes the slave branch, which copies the neighbor's sequence number.
        ''' </summary>
        Private mMasterSlaveBit As Boolean
        Private mDDSequenceNumber As Integer
        Private mLastDBDescriptorReceived As OspfDBDescriptor
        Private mNeighborID As IPv4Address
        Private mNeighborPriority As Integer
        Private mNeighborIPAddress As IIPAddress
        Private mNeighborDR As IPv4Address
        Private mNeighborBDR As IPv4Address
        Private mNeighborDeadInterval As Integer
        Private mRequestingLSAs As UnorderedList
        Private mIsAdjacent As Boolean
        ''' <summary>
        ''' Counts SendDbd calls since the last reset to 0, including every retransmit tick; nothing
        ''' here caps it, so callers reading DbdSentAttempts decide when to give up.
        ''' </summary>
        Private mDbdSentAttempts As Integer
        Private WithEvents mReXmitTimer As System.Timers.Timer
        Private mDbdsToXmit As UnorderedList
        ''' <summary>
        ''' May stay Nothing; every use in this class is guarded, so events are simply not reported
        ''' until a handler is assigned.
        ''' </summary>
        Private mCallback As IOspfNeighborEventHandler
        ''' <summary>
        ''' Used without a Nothing check by AdjacencyOk and TwoWayReceived, so it must be supplied
        ''' to Initialize before either of those runs.
        ''' </summary>
        Private mAdjacencyDelegate As IAdjacencyDelegate
        ''' <summary>
        ''' Unix timestamp taken by Start and again on the Down/Attempt-to-Init transition;
        ''' ShowNeighbor subtracts it from the current timestamp for the uptime line.
        ''' </summary>
        Private mUpTime As Double
        ''' <summary>
        ''' Only StateChanged increments this, so transitions that skip StateChanged (Start to
        ''' Attempt, a hello to Init, ExchangeDone to Loading) are not counted in the detail output.
        ''' </summary>
        Private mStateChangeCount As Integer
        Private mNeighborLinkLocal As String
        Private mNeighborInterfaceID As Integer

        ''' <summary>
        ''' Shared by every neighbor and created by the first constructor; both timer handlers lock
        ''' on it, so ticks from different neighbors run one at a time.
        ''' </summary>
        Private Shared mLockObject As Object

#End Region

#Region " Constructors/Destructors "

        Private Sub Class_Initialize_Renamed()
        End Sub

        Public Sub New()
            MyBase.New()
            Class_Initialize_Renamed()

            If OspfNeighbor.mLockObject Is Nothing Then
                OspfNeighbor.mLockObject = New Object
            End If
        End Sub

        Private Sub Class_Terminate_Renamed()
            Terminate()
        End Sub

        ''' <summary>
        ''' Finalization calls Terminate, which checks each timer for Nothing, so it also works on
        ''' an instance whose Initialize skipped setup.
        ''' </summary>
        Protected Overrides Sub Finalize()
            Class_Terminate_Renamed()
            MyBase.Finalize()
        End Sub

#End Region

#Region " Interface Members "

#Region " Public Members "
        ''' <summary>
        ''' Does nothing when either the neighbor ID or the address is Nothing, leaving timers and
        ''' lists unset; the adjacency delegate itself is not checked here.
        ''' </summary>
        Public Sub Initialize(ByVal pNeighborID As IPv4Address, ByVal pAddress As IIPAddress, ByVal pAdjacencyDelegate As IAdjacencyDelegate, ByVal pVersion As OspfProtocol.eOspfVersion)

            If Not pNeighborID Is Nothing And Not pAddress Is Nothing Then

                Me.mOspfVersion = pVersion

                Me.mState = eOspfNeighborState.emDown
                Me.mInactivityTimer = New System.Timers.Timer
                ' 40000 ms matches the 40-second default dead interval set below; the
                ' NeighborDeadInterval setter keeps the two in step afterwards.
                Me.mInactivityTimer.Interval = 40000
                ' Elapsed events are marshalled through the global synchronizing object instead of
                ' being raised on a thread-pool thread.
                Me.mInactivityTimer.SynchronizingObject = [Global].GlobalSynchronizingObject

                Me.mNeighborDeadInterval = 40
                Me.mDDSequenceNumber = 0
                Me.mAdjacencyDelegate = pAdjacencyDelegate
                Me.mNeighborID = pNeighborID
                ' Priority starts at 1 until the router sets the value announced by the neighbor;
                ' ForceDownState later drops it to 0.
                Me.mNeighborPriority = 1
                Me.mNeighborIPAddress = pAddress

                Me.mNeighborDR = New IPv4Address("0.0.0.0")
                Me.mNeighborBDR = New IPv4Address("0.0.0.0")

                Me.mReXmitTimer = New System.Timers.Timer
                ' Retransmission period for database descriptors; each Elapsed event re-sends
                ' through SendDbd.
                Me.mReXmitTimer.Interval = 5000
                Me.mReXmitTimer.SynchronizingObject = [Global].GlobalSynchronizingObject

                Me.mDbdsToXmit = New UnorderedList
                Me.mRequestingLSAs = New UnorderedList

            End If
        End Sub

        ''' <summary>
        ''' Stops each timer before disposing it so no further Elapsed event re-enters the state
        ''' machine, then drops every reference, including the callback and the delegate.
        ''' </summary>
        Public Sub Terminate()
            If mInactivityTimer IsNot Nothing Then
                mInactivityTimer.Enabled = False
                mInactivityTimer.Dispose()
            End If
            If mReXmitTimer IsNot Nothing Then
                mReXmitTimer.Enabled = False
                mReXmitTimer.Dispose()
            End If
            mInactivityTimer = Nothing

            mLastDBDescriptorReceived = Nothing
            mNeighborID = Nothing
            mNeighborIPAddress = Nothing
            mNeighborDR = Nothing
            mNeighborBDR = Nothing
            mReXmitTimer = Nothing

            mRequestingLSAs = Nothing
            mDbdsToXmit = Nothing

            mCallback = Nothing
            mAdjacencyDelegate = Nothing

        End Sub

        Public ReadOnly Property DeadTime() As Integer
            Get
                ' Reports the configured dead interval in seconds, not the time left: 40000 ms
                ' gives 40; the remaining time is computed only in ShowNeighbor.
                DeadTime = CInt(Me.mInactivityTimer.Interval / 1000)
            End Get
        End Property

        Public ReadOnly Property State() As eOspfNeighborState
            Get
                State = mState
            End Get
        End Property

        Public ReadOnly Property NeighborID() As IPv4Address
            Get
                NeighborID = mNeighborID
            End Get
        End Property

        Public ReadOnly Property NeighborIPAddress() As IIPAddress
            Get
                NeighborIPAddress = mNeighborIPAddress
            End Get
        End Property

        Public Property DDSequenceNumber() As Integer
            Get
                DDSequenceNumber = mDDSequenceNumber
            End Get
            Set(ByVal Value As Integer)
                mDDSequenceNumber = Value
            End Set
        End Property

        Public ReadOnly Property LastDDSequenceReceived() As Integer
            Get
                ' Returns -1 until RecordNeighborDbd has stored a descriptor.
                If mLastDBDescriptorReceived Is Nothing Then
                    LastDDSequenceReceived = -1
                Else
                    LastDDSequenceReceived = mLastDBDescriptorReceived.SequenceNumber
                End If
            End Get
        End Property

        Public Property MasterSlaveBit() As Boolean
            Get
                MasterSlaveBit = mMasterSlaveBit
            End Get
            Set(ByVal Value As Boolean)
                mMasterSlaveBit = Value
            End Set
        End Property

        '   To be used during DR/BDR election
        Public Property NeighborPriority() As Integer
            Get
                NeighborPriority = Me.mNeighborPriority
            End Get
            Set(ByVal Value As Integer)
                ' Negative values are ignored and the old priority kept; 0 is accepted and makes
                ' FullStateToString show "  -" for an adjacent neighbor.
                If Value >= 0 Then
                    Me.mNeighborPriority = Value
                End If
            End Set
        End Property

        '   OSPF tracks each neighbor's opinion as to who the DR and BDR are.  These
        'two properties are provided to access these values.

        Public Property NeighborDR() As IPv4Address
            Get
                NeighborDR = mNeighborDR
            End Get
            Set(ByVal Value As IPv4Address)
                mNeighborDR = Value
            End Set
        End Property

        Public Property NeighborBDR() As IPv4Address
            Get
                NeighborBDR = mNeighborBDR
            End Get
            Set(ByVal Value As IPv4Address)
                mNeighborBDR = Value
            End Set
        End Property

        Public Property NeighborDeadInterval() As Integer
            Get
                NeighborDeadInterval = mNeighborDeadInterval
            End Get
            Set(ByVal Value As Integer)
                '   In seconds, default to 40
                mNeighborDeadInterval = Value
                ' Keeps the timer in milliseconds, e.g. 10 seconds becomes 10000; setting Interval
                ' on a running System.Timers.Timer restarts its countdown, and a value of 0 or
                ' less makes the Timer throw.
                Me.mInactivityTimer.Interval = Value * 1000
            End Set
        End Property

        Public ReadOnly Property DbdSentAttempts() As Integer
            Get
                DbdSentAttempts = Me.mDbdSentAttempts
            End Get
        End Property

        '   Store database descriptors that need to be transmitted to
        'this neighbor.  No specific order is assumed.
        Public Property DbdsToXmit() As UnorderedList
            Get
                DbdsToXmit = mDbdsToXmit
            End Get
            Set(ByVal Value As UnorderedList)
                mDbdsToXmit = Value
            End Set
        End Property

        '   This collection maintains a listing of Netsim link state
        'advertisements that need to be requested from this neighbor
        'using LS Request, Update and Ack messages.
        Public ReadOnly Property RequestingLSAs() As UnorderedList
            Get
                RequestingLSAs = mRequestingLSAs
            End Get
        End Property

        Public ReadOnly Property IsAdjacent() As Boolean
            Get
                IsAdjacent = Me.mIsAdjacent
            End Get
        End Property

        Public WriteOnly Property Callback() As IOspfNeighborEventHandler
            Set(ByVal Value As IOspfNeighborEventHandler)
                Me.mCallback = Value
            End Set
        End Property


        Public Property NeighborLinkLocal() As String
            Get
                NeighborLinkLocal = mNeighborLinkLocal
            End Get
            Set(ByVal Value As String)
                mNeighborLinkLocal = Value
            End Set
        End Property


        Public Property NeighborInterfaceID() As Integer
            Get
                NeighborInterfaceID = mNeighborInterfaceID
            End Get
            Set(ByVal Value As Integer)
                mNeighborInterfaceID = Value
            End Set
        End Property

#End Region

#End Region

#Region " Timers "

        Public Sub Start()
            '   Called when this neighbor is first created

            If Me.mState = eOspfNeighborState.emDown Then
                ' Start has effect only from Down: it moves to Attempt, arms the dead timer and
                ' records the start times used by ShowNeighbor.
                Me.mState = eOspfNeighborState.emAttempt
                Me.mInactivityTimer.Enabled = True
                mInactivityTimerLastStart = Krang_Time
                mUpTime = UnixTimeStamp()
            End If
        End Sub

        '   Handle neighboring state changes when a hello is received
        '   NOTE:   The router changes the neighbor to Full state in the
        'Negotiation-Done callback

        Public Sub HelloReceived()
            '   Restart inactivity timer
            If Me.mState = eOspfNeighborState.emDown Or Me.State = eOspfNeighborState.emAttempt Then
                ' From Down or Attempt a hello moves the neighbor to Init and resets the uptime;
                ' in every other state it only restarts the dead timer.
                RestartInactivityTimer()
                '   Move to init state
                Me.mState = eOspfNeighborState.emInit
                Me.mUpTime = UnixTimeStamp()
            Else
                RestartInactivityTimer()
            End If

        End Sub

        ''' <summary>
        ''' Forces Down without calling DeadTimerExpired, unlike the timer path, so the router is
        ''' told only through StateChanged.
        ''' </summary>
        Public Sub KillNbr()
            ForceDownState()
        End Sub

        ''' <summary>
        ''' Time of the last arm of the dead timer; ShowNeighbor subtracts it from the current time
        ''' to get the remaining dead time.
        ''' </summary>
        Private mInactivityTimerLastStart As Integer
        ''' <summary>
        ''' DeadTimerExpired is raised before ForceDownState, so the handler still sees the state
        ''' the neighbor held before expiry; StateChanged follows with the Down state.
        ''' </summary>
        Private Sub mInactivityTimer_Tick() Handles mInactivityTimer.Elapsed
            SyncLock mLockObject

                '   Receives this notification when the neighbor is dead and should be removed from this router

                If Me.mCallback IsNot Nothing Then
                    mCallback.DeadTimerExpired(Me)
                End If

                '   Move to down state
                ForceDownState()

            End SyncLock
        End Sub

        Private Sub RestartInactivityTimer()
            '   Called when the neighbor receives a hello from this neighbor to restart the idle timer

            mInactivityTimer.Enabled = False
            ' Disabling and re-enabling makes the System.Timers.Timer count the full interval
            ' again from now.
            mInactivityTimer.Enabled = True

            mInactivityTimerLastStart = Krang_Time
        End Sub

        Private Sub ForceDownState()
            ' Stops both timers and clears pending LSA requests; mIsAdjacent and the stored DR/BDR
            ' are left as they were.
            Me.mState = eOspfNeighborState.emDown
            Me.mInactivityTimer.Enabled = False
            Me.mReXmitTimer.Enabled = False
            mRequestingLSAs.Clear()

            '   Force this neighbor to have the worst possible priority so it will not
            'be elected DR
            mNeighborPriority = 0
            ' Priority 0 is set before StateChanged so a handler running an election already sees
            ' this neighbor ranked below any positive-priority candidate in CompareTo.
            StateChanged()
        End Sub

#End Region

#Region " State Events from Router Code "

        '   Called when the adjacency condition of the neighbor has changed.
        Public Sub AdjacencyOk()
            ' The adjacency decision is recomputed on every call and stored before the state test,
            ' so IsAdjacent and FullStateToString reflect it even when the state does not change.
            mIsAdjacent = mAdjacencyDelegate.ShouldFormAdjacency(Me)

            ' From 2-Way, becoming adjacent moves to ExStart and starts the first descriptor with
            ' attempts reset; from ExStart through Full, losing adjacency returns to 2-Way, stops
            ' retransmission and clears requested LSAs; Down, Attempt and Init only get the flag
            ' updated.
            If Me.mState = eOspfNeighborState.em2Way Then
                '   Check for change in state to exstart
                If mIsAdjacent Then
                    mState = eOspfNeighborState.emExstart
                    StateChanged()

                    '   Send the initial database description to the neighbor
                    mDbdSentAttempts = 0
                    SendDbd()
                End If
            ElseIf Me.mState = eOspfNeighborState.emExchange Or mState = eOspfNeighborState.emExstart Or mState = eOspfNeighborState.emFull Or mState = eOspfNeighborState.emLoading Then
                If Me.mIsAdjacent = False Then
                    mState = eOspfNeighborState.em2Way
                    mReXmitTimer.Enabled = False
                    mRequestingLSAs.Clear()
                    StateChanged()
                End If
            End If
        End Sub

        Public Sub RecordNeighborDbd(ByVal pDbd As OspfDBDescriptor)
            '   Called when this neigbor receives an OspfDBDescriptor packet

            Me.mLastDBDescriptorReceived = pDbd
            Me.mReXmitTimer.Enabled = False

            '   Handle the processing of the database descriptor based on our current state

            If Me.mMasterSlaveBit Then
                ' Master: advances its own sequence number; in Exchange it keeps sending while
                ' LSAs remain to be requested and otherwise finishes the exchange.
                Me.mDDSequenceNumber += 1

                If Me.mState = eOspfNeighborState.emExchange And mRequestingLSAs.Count > 0 Then
                    Me.mDbdSentAttempts = 0
                    SendDbd()
                ElseIf Me.mState = eOspfNeighborState.emExchange And mRequestingLSAs.Count = 0 Then
                    ExchangeDone()
                End If
            Else
                ' Slave: adopts the master's sequence number, e.g. receiving sequence 12 sets
                ' mDDSequenceNumber to 12 before replying.
                Me.mDDSequenceNumber = pDbd.SequenceNumber
                If Me.mState = eOspfNeighborState.emExchange And pDbd.MoreBit = False Then
                    ExchangeDone()
                End If

                '   Slave is responsible for repeating duplicate DBD packets
                If Me.mState > eOspfNeighborState.emExstart Then
                    Me.mDbdSentAttempts = 0
                    SendDbd()
                End If

                ' Example: a slave in Exchange with no requested LSAs gets a descriptor with
                ' MoreBit False; ExchangeDone takes it to Full, SendDbd replies and enables the
                ' timer, and this line stops it so Full does not retransmit.
                If mState = eOspfNeighborState.emFull Or mState = eOspfNeighborState.emLoading Then
                    mReXmitTimer.Enabled = False
                End If
            End If
        End Sub

        '   Handle neighboring state changes when two-way comm has been established
        Public Sub TwoWayReceived()
            mIsAdjacent = mAdjacencyDelegate.ShouldFormAdjacency(Me)

            ' Only Init reacts: the delegate's answer picks ExStart or 2-Way, and StateChanged
            ' fires before the first descriptor so handlers see ExStart first.
            If Me.mState = eOspfNeighborState.emInit Then
                If Me.mIsAdjacent Then
                    Me.mState = eOspfNeighborState.emExstart
                Else
                    Me.mState = eOspfNeighborState.em2Way
                End If
                StateChanged()

                '   Start the initial database exchange
                If Me.mState = eOspfNeighborState.emExstart Then
                    Me.mDbdSentAttempts = 0
                    SendDbd()
                End If

            End If
        End Sub

        '   Handle a one-way hello for states 2-Way and higher
        Public Sub OneWayReceived()

            ' The flag is cleared in every state; from 2-Way and above the neighbor also falls
            ' back to Init, stopping retransmission and clearing requested LSAs.
            mIsAdjacent = False

            If mState = eOspfNeighborState.em2Way Or mState = eOspfNeighborState.emExchange Or mState = eOspfNeighborState.emExstart Or mState = eOspfNeighborState.emFull Or mState = eOspfNeighborState.emLoading Then
                Me.mState = eOspfNeighborState.emInit
                Me.mReXmitTimer.Enabled = False

                mRequestingLSAs.Clear()
                StateChanged()
            End If
        End Sub

        Private Sub SendDbd()
            ' Each send counts an attempt and (re)enables retransmission, so if no descriptor
            ' arrives within the interval the tick calls back here; the packet itself is built by
            ' the callback, and without one the timer still runs and the count still climbs.
            Me.mDbdSentAttempts += 1
            Me.mReXmitTimer.Enabled = True

            If mCallback IsNot Nothing Then mCallback.SendDbd(Me)

        End Sub

        Public Sub LoadingDone()
            ' Only a neighbor in Loading moves on to Full here.
            If mState = eOspfNeighborState.emLoading Then
                Synchronized()
            End If
        End Sub

        Public Sub ExchangeDone()
            ' The router hears ExchangeDone before the state changes; with LSAs still requested
            ' the neighbor enters Loading without a StateChanged call, otherwise Synchronized
            ' moves it straight to Full.
            If mCallback IsNot Nothing Then mCallback.ExchangeDone(Me)
            Me.mReXmitTimer.Enabled = False
            If mRequestingLSAs.Count > 0 Then
                Me.mState = eOspfNeighborState.emLoading
            Else
                Synchronized()
            End If
        End Sub

        '   The router calls this function when the initial database negotiation
        'is done.  The router finds out about states and moves to full by the Synchronized event
        Public Sub NegotiationDone()
            ' Only acts in ExStart: moves to Exchange, resets attempts, reports the change and
            ' sends the first descriptor that carries database contents.
            If Me.mState = eOspfNeighborState.emExstart Then
                '   Start sending the actual database contents
                Me.mState = eOspfNeighborState.emExchange
                Me.mDbdSentAttempts = 0
                StateChanged()

                SendDbd()
            End If
        End Sub

        Public Sub Synchronized()
            '   Notification that the neighbor database is synchronized with ours
            If Me.mState = eOspfNeighborState.emExchange Or Me.mState = eOspfNeighborState.emLoading Then
                Me.mState = eOspfNeighborState.emFull
                Me.mReXmitTimer.Enabled = False

                '   Need to tell router the neighbor is sync'd
                If mCallback IsNot Nothing Then mCallback.Synchronized(Me)
                StateChanged()
            End If
        End Sub

#Region " State Notifications to User "

        Private Sub StateChanged()
            ' The running count is printed in ShowNeighbor's detail output.
            mStateChangeCount += 1
            If mCallback IsNot Nothing Then mCallback.StateChanged(Me)
        End Sub
#End Region

#End Region

#Region " IElectionCandidate Interface "

#Region " Properties "
        ''' <summary>
        ''' The election properties are private, so election code reaches them only through
        ''' IElectionCandidate.
        ''' </summary>
        Private ReadOnly Property RouterID() As IPv4Address Implements IElectionCandidate.RouterID
            Get
                RouterID = mNeighborID
            End Get
        End Property

        Private ReadOnly Property RouterPriority() As Integer Implements IElectionCandidate.RouterPriority
            Get
                RouterPriority = mNeighborPriority
            End Get
        End Property

        Private ReadOnly Property IPAddress() As IIPAddress Implements IElectionCandidate.IPAddress
            Get
                IPAddress = mNeighborIPAddress
            End Get
        End Property

        Private ReadOnly Property UniqueID() As IIPAddress Implements IElectionCandidate.UniqueID
            Get
                ' Version2 identifies the candidate by interface address and other versions by
                ' router ID.
                If mOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
                    UniqueID = mNeighborIPAddress
                Else
                    UniqueID = mNeighborID
                End If
            End Get
        End Property

#End Region

#Region " Methods "

        '   1 means Me has a higher priority than eNeighbor for the
        'purposes of DR/BDR election (higher priority means closer to winning 
        'the election)
        '   0 means Me is tied with eNeighbor for the highest priority (or there
        'are no neighbors)
        '   -1 means Me is of lesser priority than eNeighbor
        Private Function IElectionCandidate_CompareTo(ByVal pCandidate As IElectionCandidate) As Integer Implements IElectionCandidate.CompareTo
            ' Priority decides first, e.g. priority 0 against priority 1 gives -1 whatever the
            ' IDs; only on equal priority does the router ID decide, and just -1 or 1 from
            ' IPv4Address.CompareTo is passed on, any other result counting as a tie.
            Dim lRetVal As Integer

            '   compare priority
            If Me.mNeighborPriority < pCandidate.RouterPriority Then
                Return -1
            End If

            If Me.mNeighborPriority > pCandidate.RouterPriority Then
                Return 1
            End If

            '   if the priority was equal, resort to comparing the router IDs
            lRetVal = Me.mNeighborID.CompareTo(pCandidate.RouterID)
            If lRetVal = -1 Then
                Return -1
            ElseIf lRetVal = 1 Then
                Return 1
            End If

            '   this indicates those two candidates are equal (they represent the same entity)
            Return 0

        End Function

        Private Function HasDeclaredSelfBdr() As Boolean Implements IElectionCandidate.HasDeclaredSelfBdr
            If Me.mNeighborBDR Is Nothing Then
                HasDeclaredSelfBdr = False
            Else
                If TypeOf mNeighborIPAddress Is IPv4Address Then
                    If mNeighborIPAddress.ToString_Renamed = Me.mNeighborBDR.ToString_Renamed Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    '   This is correct - return true if BDR === ROUTER_ID
                    If Me.mNeighborID.ToString_Renamed = Me.mNeighborBDR.ToString_Renamed Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        End Function

        Private Function HasDeclaredSelfDr() As Boolean Implements IElectionCandidate.HasDeclaredSelfDR
            ' Same test as HasDeclaredSelfBdr, applied to the DR the neighbor announced.
            If Me.mNeighborDR Is Nothing Then
                HasDeclaredSelfDR = False
            Else
                If TypeOf mNeighborIPAddress Is IPv4Address Then
                    If mNeighborIPAddress.ToString_Renamed = Me.mNeighborDR.ToString_Renamed Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    '   This is correct - return true if DR === ROUTER_ID
                    If Me.mNeighborID.ToString_Renamed = Me.mNeighborDR.ToString_Renamed Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If

        End Function

#End Region

#End Region

#Region " Show/Debug Methods "

        Public Function ShowNeighbor(ByVal pInterfaceName As String, Optional ByVal pIndention As String = "", Optional ByVal pDetail As Boolean = False) As String

            Try

                Dim lReturn As String
                Dim lTimer As String

                ' Remaining dead time is the interval in seconds minus the time since the last
                ' restart, e.g. a 40-second interval restarted 12 units earlier shows 28.
                lTimer = CommonString.FormatTime(CInt(mInactivityTimer.Interval / 1000 - (Krang_Time - mInactivityTimerLastStart)))

                If pDetail = False Then
                    ' Brief mode builds one fixed-width row: ID in 16 columns, priority
                    ' right-aligned in 3, state/role in 16, dead time in 12, then the address or
                    ' interface ID in 16 and the interface name.
                    lReturn = pIndention & CommonString.FormatString(mNeighborID.ToString_Renamed, 16, "Left", " ")
                    lReturn = lReturn & CommonString.FormatString(CStr(mNeighborPriority), 3, "Right", " ") & "   "
                    lReturn = lReturn & CommonString.FormatString(Me.FullStateToString(State), 16, "Left", " ")
                    lReturn = lReturn & CommonString.FormatString(lTimer, 12, "Left", " ")

                    If mOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
                        lReturn = lReturn & CommonString.FormatString(Me.mNeighborIPAddress.ToString_Renamed, 16, "Left", " ")
                    Else
                        lReturn = lReturn & CommonString.FormatString(CStr(Me.mNeighborInterfaceID), 16, "Left", " ")
                    End If

                    lReturn = lReturn & pInterfaceName & vbCrLf

                Else
                    Dim lUptime As String

                    ' Uptime is the current Unix timestamp minus mUpTime, formatted by
                    ' CommonString.FormatTime.
                    lUptime = CommonString.FormatTime(CInt(UnixTimeStamp() - mUpTime))

                    If mOspfVersion = OspfProtocol.eOspfVersion.Version2 Then

                        lReturn = pIndention & " Neighbor " & mNeighborID.ToString_Renamed & ", interface address " & Me.mNeighborIPAddress.ToString_Renamed & vbCrLf
                        ' The area is printed as the literal 0, not read from any field.
                        lReturn = lReturn & pIndention & "    In the area " & 0 & " via interface " & pInterfaceName & vbCrLf
                        lReturn = lReturn & pIndention & "    Neighbor priority is " & mNeighborPriority & ", State is " & StateToString(mState) & ", " & mStateChangeCount & " state changes" & vbCrLf
                        lReturn = lReturn & pIndention & "    DR is " & mNeighborDR.ToString_Renamed & " BDR is " & mNeighborBDR.ToString_Renamed & vbCrLf
                        ' These option lines are fixed text and do not depend on the neighbor.
                        lReturn = lReturn & pIndention & "    Options is 0x52" & vbCrLf
                        lReturn = lReturn & pIndention & "    LLS Options is 0x1 (LR)" & vbCrLf

                    Else
                        lReturn = pIndention & " Neighbor " & mNeighborID.ToString_Renamed & vbCrLf
                        lReturn = lReturn & pIndention & "    In the area " & 0 & " via interface " & pInterfaceName & vbCrLf
                        lReturn = lReturn & pIndention & "    Neighbor: interface-id " & mNeighborInterfaceID & ", link-local address " & mNeighborLinkLocal & vbCrLf
                        lReturn = lReturn & pIndention & "    Neighbor priority is " & mNeighborPriority & ", State is " & StateToString(mState) & ", " & mStateChangeCount & " state changes" & vbCrLf
                        lReturn = lReturn & pIndention & "    Options is 0x645FA2DD" & vbCrLf

                    End If

                    lReturn = lReturn & pIndention & "    Dead timer due in " & lTimer & vbCrLf
                    lReturn = lReturn & pIndention & "    Neighbor is up for " & lUptime & vbCrLf
                    ' The retransmission statistics lines are constant text; the descriptor
                    ' attempt count is not shown in them.
                    lReturn = lReturn & pIndention & "    Index 0/0, retransmission queue length 0, number of retransmissions 0" & vbCrLf
                    lReturn = lReturn & pIndention & "    First 0x0(0)/0x0(0) Next 0x0(0)/0x0(0)" & vbCrLf
                    lReturn = lReturn & pIndention & "    Last retransmission scan length is 0, maximum is 0" & vbCrLf
                    lReturn = lReturn & pIndention & "    Last retransmission scan time is 0 msec, maximum is 0 msec" & vbCrLf
                End If

                ShowNeighbor = lReturn
            Catch ex As Exception
                ' Any exception, such as StateToString rejecting an unknown state or an unset
                ' field, is logged and turned into an empty string, so callers never see it
                ' thrown.
                Common.NetSimLogError("OspfNeighbor::ShowNeighbor()", ex.ToString)
                ShowNeighbor = ""
            End Try
        End Function

#Region " State String Functions "

        Public Function StateToString(ByVal pState As nsEngine.OspfNeighbor.eOspfNeighborState) As String

            ' Values outside the eight enum members throw; ShowNeighbor catches that through its
            ' handler.
            Select Case pState
                Case eOspfNeighborState.emDown
                    StateToString = "DOWN"
                Case eOspfNeighborState.emAttempt
                    StateToString = "ATTEMPT"
                Case eOspfNeighborState.emInit
                    StateToString = "INIT"
                Case eOspfNeighborState.em2Way
                    StateToString = "2WAY"
                Case eOspfNeighborState.emExstart
                    StateToString = "EXSTART"
                Case eOspfNeighborState.emExchange
                    StateToString = "EXCHANGE"
                Case eOspfNeighborState.emLoading
                    StateToString = "LOADING"
                Case eOspfNeighborState.emFull
                    StateToString = "FULL"
                Case Else
                    Throw New Exception("Unknown eOspfNeighborState")
            End Select
        End Function

        Private Function FullStateToString(ByVal pState As eOspfNeighborState) As String
            Dim lReturnString As String

            lReturnString = StateToString(pState) & "/"

            If mIsAdjacent Then
                ' The identity compared is the interface address for an IPv4 neighbor address and
                ' the router ID otherwise, matching HasDeclaredSelfDr and HasDeclaredSelfBdr.
                If TypeOf mNeighborIPAddress Is IPv4Address Then
                    If Me.mNeighborPriority = 0 Then
                        lReturnString = lReturnString & "  -"
                    ElseIf Not Me.mNeighborDR Is Nothing AndAlso Me.mNeighborDR.ToString_Renamed = mNeighborIPAddress.ToString_Renamed Then
                        lReturnString = lReturnString & "DR"
                    ElseIf Not Me.mNeighborBDR Is Nothing AndAlso Me.mNeighborBDR.ToString_Renamed = mNeighborIPAddress.ToString_Renamed Then
                        lReturnString = lReturnString & "BDR"
                    Else
                        lReturnString = lReturnString & "DROTHER"
                    End If
                Else
                    If Me.mNeighborPriority = 0 Then
                        lReturnString = lReturnString & "  -"
                    ElseIf Not Me.mNeighborDR Is Nothing AndAlso Me.mNeighborDR.ToString_Renamed = mNeighborID.ToString_Renamed Then
                        lReturnString = lReturnString & "DR"
                    ElseIf Not Me.mNeighborBDR Is Nothing AndAlso Me.mNeighborBDR.ToString_Renamed = mNeighborID.ToString_Renamed Then
                        lReturnString = lReturnString & "BDR"
                    Else
                        lReturnString = lReturnString & "DROTHER"
                    End If
                End If
            Else

                If Not Me.mNeighborDR Is Nothing AndAlso Me.mNeighborDR.ToDecimal <> 0 Then
                    lReturnString = lReturnString & "DROTHER"
                Else
                    lReturnString = lReturnString & "  -"
                End If

            End If

            FullStateToString = lReturnString
        End Function

#End Region

#End Region

#Region " ReXmit Timer "

        Private Sub mReXmitTimer_Tick() Handles mReXmitTimer.Elapsed

            SyncLock mLockObject

                ' Each tick re-sends and increments DbdSentAttempts under the shared lock;
                ' retransmission continues until a received descriptor, ExchangeDone, Synchronized
                ' or a state drop disables the timer.
                SendDbd()

            End SyncLock
        End Sub
#End Region


    End Class

End Namespace
