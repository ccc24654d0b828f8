' Implements the version-independent part of an OSPF interface: its configuration values, its
' interface state, its list of OspfNeighbor objects and its hello timer, while subclasses supply
' the configured network type. Neighbors report back through the IOspfNeighborEventHandler
' methods. The class answers by building DBD, LS request and LS update packets, which it hands out
' through the SendPacket event rather than transmitting them. Incoming DBD, LS request and LS
' update packets enter through the Process methods. These update each neighbor's RequestingLSAs,
' DbdsToXmit and master/slave fields and read or write the area database through
' AreaDatabaseProvider. Initialize must run before anything else because it creates the timer,
' neighbor list and authentication object; Terminate releases them all.
Option Strict Off
Option Explicit On

Imports System.Timers

Namespace nsEngine

    ''' <summary>
    ''' Abstract interface base exposed under a COM ProgID; every instance is also the event handler
    ''' its neighbors call back into.
    ''' </summary>
    <System.Runtime.InteropServices.ProgIdAttribute("OspfBaseInterface_NET.OspfBaseInterface")> Friend MustInherit Class OspfBaseInterface

        Implements IOspfNeighborEventHandler


#Region "Enumerations"
        ''' <summary>
        ''' Interface states; StateToString maps each value to a short or long label and throws on
        ''' any value outside this list.
        ''' </summary>
        Public Enum eOspfInterfaceState As Integer
            emDown = 0
            emLoopback = 1
            emWaiting = 2
            emPointToPoint = 3
            emDROther = 4
            emBackup = 5
            Dr = 6
        End Enum
#End Region

#Region "Private Data Members"
        ''' <summary>
        ''' Interface name, used in every debug message and, by prefix, to pick the default network
        ''' type in ShowRunningConfig.
        ''' </summary>
        Private mName As String
        ''' <summary>
        ''' Area number, stored as Double and printed with CStr in flood debug output and in the
        ''' area line of the running config.
        ''' </summary>
        Private mAreaID As Double
        Private mState As eOspfInterfaceState

        Private mBandwidth As Double
        Private mRouterID As IPv4Address
        Private mHelloInterval As Integer
        Private mRouterDeadInterval As Integer
        Private mRouterPriority As Integer
        ''' <summary>
        ''' Compared against mRouterPriority only by ShowRunningConfig; while it is left at 0, the
        ''' priority 1 set by Initialize differs from it, so a priority line is emitted.
        ''' </summary>
        Private mDefaultPriority As Integer
        ''' <summary>
        ''' Declared WithEvents so that its Elapsed event is routed to mHelloTimer_Tick.
        ''' </summary>
        Private WithEvents mHelloTimer As Timer

        ''' <summary>
        ''' Set to Krang_Time plus mHelloInterval when the timer starts and again on every tick;
        ''' visible to subclasses.
        ''' </summary>
        Protected mNextHelloDue As Integer

        ''' <summary>
        ''' Holds OspfNeighbor objects indexed from 0; becomes Nothing after Terminate.
        ''' </summary>
        Private mNeighbors As UnorderedList
        ''' <summary>
        ''' Zero means no cost was configured, so Cost derives one from the bandwidth and
        ''' ShowRunningConfig omits the cost line.
        ''' </summary>
        Private mConfiguredCost As Integer
        Private mAddress As IIPAddress
        Private mMask As IIPSubnetMask
        Private mDebug As OspfDebug
        Private mOutputStream As Routing.OutputStream
        Private mAreaDatabaseProvider As IOspfAreaDBProvider
        Private mAuthentication As OspfAuthentication
        Private mProcessID As Double
        Private mOspfVersion As OspfProtocol.eOspfVersion
        Private mIsPassive As Boolean
        ''' <summary>
        ''' When True, ShowRunningConfig emits the per-interface process and area line.
        ''' </summary>
        Private mIsAreaMaskConfigured As Boolean
        'IPv6.
        Private mLinkLocal As String
        Private mInterfaceID As Integer

        ''' <summary>
        ''' Shared by all instances, so hello ticks of every interface are serialized against each
        ''' other.
        ''' </summary>
        Private Shared mLockObject As Object
#End Region

#Region "Events"
        ''' <summary>
        ''' Raised for every outgoing DBD, LS request and LS update; listeners perform the actual
        ''' transmission.
        ''' </summary>
        Public Event SendPacket(ByVal pPacket As IOspfPacket)
        ''' <summary>
        ''' Raised on each hello timer tick while holding the shared lock; this class builds no
        ''' hello packet itself.
        ''' </summary>
        Public Event HelloTimerTick()
        ''' <summary>
        ''' Carries the neighbor ID and the old and new state labels as text, plus a reason string.
        ''' </summary>
        Public Event AdjacencyChange(ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String)
        ''' <summary>
        ''' Raised when the interface goes down and for neighbor state changes other than 2-Way and
        ''' Exchange.
        ''' </summary>
        Public Event NeighborChange()
#End Region

#Region "MustOverride Methods and Properties"
        ''' <summary>
        ''' Network type keyword such as "broadcast", "point-to-point" or "loopback";
        ''' ShowRunningConfig prints it only when it differs from the default for the interface
        ''' name.
        ''' </summary>
        Protected MustOverride ReadOnly Property ConfiguredNetworkType() As String
#End Region

#Region "Standard Methods and Properties"

        ''' <summary>
        ''' The first instance creates the shared lock object, and later instances reuse it.
        ''' </summary>
        Protected Sub New()
            If mLockObject Is Nothing Then mLockObject = New Object
        End Sub

        ''' <summary>
        ''' Runs the same teardown as Terminate.
        ''' </summary>
        Private Sub Class_Terminate_Renamed()
            Terminate()
        End Sub

        ''' <summary>
        ''' Must be called before any other member. It raises error 5 (invalid argument) for an
        ''' empty name, a missing debug settings object or a missing output stream. It then resets
        ''' state to emDown, priority to 1 and cost to automatic, and creates a fresh timer,
        ''' authentication object and neighbor list.
        ''' </summary>
        Public Sub Initialize(ByVal pName As String, ByVal pVersion As OspfProtocol.eOspfVersion, ByVal pDebugSettings As OspfDebug, ByVal pOutputStream As Routing.OutputStream)
            If Len(pName) = 0 Then Err.Raise(5, "OspfInterface::Initialize()", "Parameter pName is not valid.")
            If pDebugSettings Is Nothing Then Err.Raise(5, "OspfInterface::Initialize()", "Parameter pDebugSettings must be set to an instance of an Object")
            If pOutputStream Is Nothing Then Err.Raise(5, "OspfInterface::Initialize()", "Parameter pOutputStream must be set to an instance of an Object.")
            mName = pName
            mOspfVersion = pVersion
            mDebug = pDebugSettings
            mOutputStream = pOutputStream
            mState = eOspfInterfaceState.emDown
            mRouterPriority = 1
            ' The timer keeps System.Timers.Timer's default interval until HelloInterval is set,
            ' and it stays stopped until StartHelloTimer enables it.
            mHelloTimer = New System.Timers.Timer
            ' When a synchronizing object is set, Elapsed handlers are marshaled through it
            ' instead of running on a thread-pool thread.
            mHelloTimer.SynchronizingObject = GlobalSynchronizingObject
            mAuthentication = New OspfAuthentication
            mAuthentication.Initialize()
            mConfiguredCost = 0
            mNeighbors = New UnorderedList
        End Sub

        ''' <summary>
        ''' Stops and disposes the timer, terminates each neighbor and drops every reference.
        ''' Afterwards members that use the debug settings, output stream or timer cannot be used
        ''' until Initialize runs again.
        ''' </summary>
        Public Sub Terminate()
            Dim i As Integer
            Dim Neighbor As OspfNeighbor
            mState = eOspfInterfaceState.emDown
            mLinkLocal = ""
            mRouterID = Nothing
            If Not mHelloTimer Is Nothing Then
                mHelloTimer.Stop()
                mHelloTimer.Dispose()
            End If
            mHelloTimer = Nothing
            mAddress = Nothing
            mMask = Nothing
            mDebug = Nothing
            mOutputStream = Nothing
            mAreaDatabaseProvider = Nothing
            mAuthentication = Nothing
            ' The loop runs only when a list exists, so calling Terminate twice does nothing the
            ' second time.
            If Not mNeighbors Is Nothing Then
                For i = 0 To mNeighbors.Count - 1
                    Neighbor = CType(mNeighbors.Item(i), OspfNeighbor)
                    Neighbor.Terminate()
                Next i
                mNeighbors = Nothing
            End If
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property Version() As OspfProtocol.eOspfVersion
            Get
                Return mOspfVersion
            End Get
        End Property

        Public Property State() As eOspfInterfaceState
            Get
                State = mState
            End Get
            Set(ByVal Value As eOspfInterfaceState)
                mState = Value
            End Set
        End Property

        Public Property RouterID() As IPv4Address
            Get
                Return mRouterID
            End Get
            Set(ByVal value As IPv4Address)
                mRouterID = value
            End Set
        End Property

        ''' <summary>
        ''' Returns 0 once Terminate has cleared the list, rather than failing.
        ''' </summary>
        Public ReadOnly Property NeighborCount() As Integer
            Get
                If Not mNeighbors Is Nothing Then
                    NeighborCount = mNeighbors.Count
                Else
                    NeighborCount = 0
                End If
            End Get
        End Property

        Public Property AreaID() As Double
            Get
                AreaID = mAreaID
            End Get
            Set(ByVal Value As Double)
                mAreaID = Value
            End Set
        End Property

        Public Property ProcessID() As Double
            Get
                ProcessID = mProcessID
            End Get
            Set(ByVal Value As Double)
                mProcessID = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as Double, but validated after CInt rounding, so 0.4 rounds to 0 and is rejected,
        ''' while 0.6 is accepted as a valid value.
        ''' </summary>
        Public Property InterfaceBandwidth() As Double
            Get
                InterfaceBandwidth = mBandwidth
            End Get
            Set(ByVal Value As Double)
                If IsValidInterfaceBandwidth(CInt(Value)) Then
                    mBandwidth = Value
                Else
                    Err.Raise(5, "OspfInterface::InterfaceBandwidth", "Parameter pBandwidth is not valid.")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored in seconds; the timer interval is set in milliseconds, so a value of 10 gives a
        ''' 10000 ms tick. Requires Initialize to have created the timer first.
        ''' </summary>
        Public Property HelloInterval() As Integer
            Get
                HelloInterval = mHelloInterval
            End Get
            Set(ByVal Value As Integer)
                If IsValidHelloInterval(Value) Then
                    mHelloInterval = Value
                    mHelloTimer.Interval = Value * 1000
                Else
                    Err.Raise(5, "OspfInterface::RouterPriority", "Parameter value is not valid.")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Checked only against 1 to 65535; nothing relates it to the hello interval.
        ''' </summary>
        Public Property RouterDeadInterval() As Integer
            Get
                RouterDeadInterval = mRouterDeadInterval
            End Get
            Set(ByVal Value As Integer)
                If IsValidDeadInterval(Value) Then
                    mRouterDeadInterval = Value
                Else
                    Err.Raise(5, "OspfInterface::DeadInterval", "Parameter pDeadInterval is not valid.")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Accepts 0 to 255. InterfaceDown briefly sets 0 before signaling NeighborChange and
        ''' restores the stored value afterwards.
        ''' </summary>
        Public Property RouterPriority() As Integer
            Get
                RouterPriority = mRouterPriority
            End Get
            Set(ByVal Value As Integer)
                If IsValidRouterPriority(Value) Then
                    mRouterPriority = Value
                Else
                    Err.Raise(5, "OspfInterface::RouterPriority", "Parameter pRouterPriority is not valid.")
                End If
            End Set
        End Property

        Public Property DefaultPriority() As Integer
            Get
                Return mDefaultPriority
            End Get
            Set(ByVal value As Integer)
                mDefaultPriority = value
            End Set
        End Property

        ''' <summary>
        ''' Uses ConfiguredCost when non-zero; otherwise computes 100,000,000 divided by bandwidth
        ''' times 1000, truncated, with a floor of 1. With no cost configured, a bandwidth must have
        ''' been set, because 0 makes the quotient infinite and CInt then raises an overflow.
        ''' </summary>
        Public ReadOnly Property Cost() As Integer
            Get
                Dim lCalculatedCost As Integer

                If mConfiguredCost = 0 Then
                    ' Bandwidth 1544 gives 100000000 / 1544000 = 64.77, and Fix truncates it to
                    ' 64; bandwidth 10000 gives exactly 10.
                    lCalculatedCost = CInt(Fix(100000000.0# / (mBandwidth * 1000.0#)))
                    ' Bandwidth 1000000 gives 0.1, which truncates to 0 and is lifted to the
                    ' minimum cost of 1.
                    If lCalculatedCost < 1 Then
                        Cost = 1
                    Else
                        Cost = lCalculatedCost
                    End If
                Else
                    Cost = mConfiguredCost
                End If
            End Get
        End Property

        ''' <summary>
        ''' Zero is accepted here even though IsValidCost rejects it, because 0 means the cost is
        ''' derived from the bandwidth; any other value outside 1 to 65535 raises error 5.
        ''' </summary>
        Public Property ConfiguredCost() As Integer
            Get
                ConfiguredCost = mConfiguredCost
            End Get
            Set(ByVal Value As Integer)
                If IsValidCost(Value) Then
                    mConfiguredCost = Value
                ElseIf Value = 0 Then
                    mConfiguredCost = 0
                Else
                    Err.Raise(5, "OspfInterface::OutputCost", "Property pCost is not valid.")
                End If
            End Set
        End Property

        Public Property Address() As IIPAddress
            Get
                Return mAddress
            End Get
            Set(ByVal value As IIPAddress)
                mAddress = value
            End Set
        End Property

        Public Property Mask() As IIPSubnetMask
            Get
                Return mMask
            End Get
            Set(ByVal value As IIPSubnetMask)
                mMask = value
            End Set
        End Property

        ''' <summary>
        ''' Creates an empty list when none exists, so callers always get a list, even after
        ''' Terminate.
        ''' </summary>
        Public ReadOnly Property Neighbors() As UnorderedList
            Get
                If mNeighbors Is Nothing Then mNeighbors = New UnorderedList
                Neighbors = mNeighbors
            End Get
        End Property

        Public Property Authentication() As OspfAuthentication
            Get
                Return mAuthentication
            End Get
            Set(ByVal value As OspfAuthentication)
                mAuthentication = value
            End Set
        End Property

        Public Property AreaDatabaseProvider() As IOspfAreaDBProvider
            Get
                Return mAreaDatabaseProvider
            End Get
            Set(ByVal value As IOspfAreaDBProvider)
                mAreaDatabaseProvider = value
            End Set
        End Property

        Public Property IsPassive() As Boolean
            Get
                Return mIsPassive
            End Get
            Set(ByVal value As Boolean)
                ' Acts only on an actual change, so setting the same value twice has no effect.
                If mIsPassive <> value Then
                    mIsPassive = value
                    If value Then                                                'always set passive interface attribute...
                        If mState <> eOspfInterfaceState.emDown Then           'if interface is up send the necessary messages; otherwise hold
                            ' InterfaceDown forces emDown, so the previous state is saved and
                            ' restored; the interface keeps its state while its neighbors are
                            ' dropped and its hello timer stops.
                            Dim lState As eOspfInterfaceState = mState
                            InterfaceDown()
                            mState = lState
                        End If
                    Else                                                        'if not passive, check if we should start the hello timer
                        ' StartHelloTimer re-checks mIsPassive, which has already been cleared, so
                        ' the timer is enabled.
                        StartHelloTimer()
                    End If
                End If
            End Set
        End Property

        Public Property IsAreaMaskConfigured() As Boolean
            Get
                Return mIsAreaMaskConfigured
            End Get
            Set(ByVal value As Boolean)
                mIsAreaMaskConfigured = value
            End Set
        End Property

        Public Property LinkLocal() As String
            Get
                Return mLinkLocal
            End Get
            Set(ByVal value As String)
                mLinkLocal = value
            End Set
        End Property

        Public Property InterfaceID() As Integer
            Get
                Return mInterfaceID
            End Get
            Set(ByVal value As Integer)
                mInterfaceID = value
            End Set
        End Property


        ''' <summary>
        ''' Range 0 to 255 inclusive, so 0 is valid.
        ''' </summary>
        Public Function IsValidRouterPriority(ByVal pPriority As Integer) As Boolean
            If pPriority >= 0 And pPriority <= 255 Then
                IsValidRouterPriority = True
            Else
                IsValidRouterPriority = False
            End If
        End Function

        ''' <summary>
        ''' Range 1 to 65535 seconds; 0 and negative values are rejected.
        ''' </summary>
        Public Function IsValidHelloInterval(ByVal pHelloInterval As Integer) As Boolean
            If pHelloInterval < 1 Or pHelloInterval > 65535 Then
                IsValidHelloInterval = False
            Else
                IsValidHelloInterval = True
            End If
        End Function

        Public Function IsValidDeadInterval(ByVal pDeadInterval As Integer) As Boolean
            If pDeadInterval >= 1 And pDeadInterval <= 65535 Then
                IsValidDeadInterval = True
            Else
                IsValidDeadInterval = False
            End If
        End Function

        ''' <summary>
        ''' Range 1 to 10,000,000; callers pass a value already rounded by CInt.
        ''' </summary>
        Public Function IsValidInterfaceBandwidth(ByVal pBandwidth As Integer) As Boolean
            If pBandwidth >= 1 And pBandwidth <= 10000000 Then
                IsValidInterfaceBandwidth = True
            Else
                IsValidInterfaceBandwidth = False
            End If
        End Function

        ''' <summary>
        ''' Range 1 to 65535; ConfiguredCost handles 0 separately.
        ''' </summary>
        Public Function IsValidCost(ByVal pCost As Integer) As Boolean
            If pCost >= 1 And pCost <= 65535 Then
                IsValidCost = True
            Else
                IsValidCost = False
            End If
        End Function

        ''' <summary>
        ''' Does nothing on a passive interface. Enabling the timer makes ticks repeat at
        ''' HelloInterval, and the next hello becomes due one interval from Krang_Time.
        ''' </summary>
        Friend Sub StartHelloTimer()
            If Not mIsPassive Then
                mHelloTimer.Enabled = True
                mNextHelloDue = Krang_Time + mHelloInterval
            End If
        End Sub

#End Region

#Region "Private Methods"

        Private Sub mHelloTimer_Tick() Handles mHelloTimer.Elapsed
            ' The lock spans the event, so every HelloTimerTick handler runs before the next due
            ' time is written.
            SyncLock mLockObject
                RaiseEvent HelloTimerTick()
                mNextHelloDue = Krang_Time + mHelloInterval
            End SyncLock
        End Sub

        ''' <summary>
        ''' Builds one DBD for the neighbor. In ExStart it sends an initial packet with the I, M and
        ''' MS bits set and no headers. Otherwise it moves every pending header from DbdsToXmit into
        ''' a single packet and clears that list, so the next call sends an empty packet with the M
        ''' bit cleared.
        ''' </summary>
        Private Sub SendDbd(ByVal pNeighbor As OspfNeighbor)
            Dim i As Integer
            Dim Dbd As OspfDBDescriptor
            Dim LsaHeader As OspfLsaHeader
            Dbd = New OspfDBDescriptor
            Dbd.Initialize()
            Dbd.SourceAddress = mAddress
            Dbd.DestinationAddress = pNeighbor.NeighborIPAddress
            If pNeighbor.State = OspfNeighbor.eOspfNeighborState.emExstart Then
                ' The starting sequence number is drawn only while it is still 0, so
                ' retransmissions in ExStart reuse the same number.
                If pNeighbor.DDSequenceNumber = 0 Then
                    pNeighbor.DDSequenceNumber = RandomLong(65535, 0)
                End If
                Dbd.InitBit = True
                Dbd.MoreBit = True
                Dbd.MSBit = True
                ' The MTU is advertised as a fixed 1500 in both branches.
                Dbd.InterfaceMtu = 1500
                Dbd.SequenceNumber = pNeighbor.DDSequenceNumber
            Else
                Dbd.InitBit = False
                ' Outside ExStart, the MS bit copies the role recorded on the neighbor during
                ' negotiation.
                Dbd.MSBit = pNeighbor.MasterSlaveBit
                Dbd.InterfaceMtu = 1500
                Dbd.SequenceNumber = pNeighbor.DDSequenceNumber
                ' DbdsToXmit is filled by IOspfNeighborEventHandler_StateChanged when the neighbor
                ' enters Exchange.
                If pNeighbor.DbdsToXmit.Count > 0 Then
                    Dbd.MoreBit = True
                    For i = 0 To pNeighbor.DbdsToXmit.Count - 1
                        LsaHeader = CType(pNeighbor.DbdsToXmit.Item(i), OspfLsaHeader)
                        Dbd.LinkStateDescriptions.Add(LsaHeader)
                    Next i
                    pNeighbor.DbdsToXmit.Clear()
                Else
                    Dbd.MoreBit = False
                End If
            End If
            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetSendDBD(pNeighbor.NeighborID.ToString_Renamed(), mName, Dbd))
            End If
            ' DbdSentAttempts counts the first send, so a third attempt is reported as
            ' retransmission number 2.
            If (mDebug.DebugAll Or mDebug.Events) AndAlso pNeighbor.DbdSentAttempts > 1 Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetRetransmittingDbd(pNeighbor.NeighborID.ToString_Renamed(), mName, pNeighbor.DbdSentAttempts - 1))
            End If
            RaiseEvent SendPacket(Dbd)
        End Sub

        ''' <summary>
        ''' Sends nothing when no LSAs are outstanding. The request copies every entry of
        ''' RequestingLSAs but leaves the list untouched; entries are removed only when
        ''' ProcessLSUpdatePacket receives a matching LSA.
        ''' </summary>
        Private Sub SendLSRequest(ByVal pNeighbor As OspfNeighbor)
            Dim i As Integer
            Dim Lsr As OspfLSRequest
            Dim LsaHeader As OspfLsaHeader
            If pNeighbor.RequestingLSAs.Count > 0 Then
                Lsr = New OspfLSRequest
                Lsr.Initialize()
                Lsr.SourceAddress = mAddress
                Lsr.DestinationAddress = pNeighbor.NeighborIPAddress
                For i = 0 To pNeighbor.RequestingLSAs.Count - 1
                    LsaHeader = CType(pNeighbor.RequestingLSAs.Item(i), OspfLsaHeader)
                    Lsr.LsaList.Add(LsaHeader)
                Next i
                If mDebug.DebugAll Or mDebug.Events Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetLSRequestSent(pNeighbor.NeighborID.ToString_Renamed(), Lsr))
                End If
                RaiseEvent SendPacket(Lsr)
            End If
        End Sub

        ''' <summary>
        ''' Logged under the Flood debug flag rather than Events, together with the area ID as text.
        ''' </summary>
        Private Sub SendLSUpdate(ByVal pPacket As OspfLSUpdate)
            If mDebug.DebugAll Or mDebug.Flood Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetSendingLSUpdate(mName, pPacket, CStr(mAreaID)))
            End If
            RaiseEvent SendPacket(pPacket)
        End Sub

        ''' <summary>
        ''' Stops the hello timer and raises NeighborChange while the priority is 0. It then reports
        ''' each neighbor as DOWN, kills it, empties the list, sets emDown and restores the saved
        ''' priority. Handlers of NeighborChange therefore still see the neighbor list intact.
        ''' </summary>
        Friend Sub InterfaceDown()
            Dim pNeighbor As OspfNeighbor
            Dim i As Integer
            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetInterfaceDown(mName))
            End If
            mHelloTimer.Enabled = False
            'If interface was attached to BMA, must set mRouterPriority to 0 to force an election
            Dim lTempPriority As Integer = mRouterPriority
            mRouterPriority = 0
            RaiseEvent NeighborChange()
            For i = 0 To mNeighbors.Count - 1
                pNeighbor = CType(mNeighbors.Item(i), OspfNeighbor)
                RaiseEvent AdjacencyChange(pNeighbor.NeighborID.ToString_Renamed(), pNeighbor.StateToString(pNeighbor.State), "DOWN", "Neighbor Down: Interface down or detached")
                pNeighbor.KillNbr()
            Next i
            mNeighbors.Clear()
            mState = eOspfInterfaceState.emDown
            ' Restoring the priority keeps the configured value for ShowRunningConfig and for when
            ' the interface comes back up.
            mRouterPriority = lTempPriority
        End Sub

        ''' <summary>
        ''' Drops every neighbor with a reset reason, but leaves the timer, interface state and
        ''' priority unchanged and raises no NeighborChange.
        ''' </summary>
        Friend Sub ResetInterface()
            Dim pNeighbor As OspfNeighbor
            Dim i As Integer
            For i = 0 To mNeighbors.Count - 1
                pNeighbor = CType(mNeighbors.Item(i), OspfNeighbor)
                RaiseEvent AdjacencyChange(pNeighbor.NeighborID.ToString_Renamed(), pNeighbor.StateToString(pNeighbor.State), "DOWN", "Neighbor Down: Adjacency forced to reset")
                pNeighbor.KillNbr()
            Next i
            mNeighbors.Clear()
        End Sub

        ''' <summary>
        ''' True as soon as one neighbor is in Full; False for an empty list.
        ''' </summary>
        Friend Function FullNeighborsExist() As Boolean
            Dim i As Integer
            Dim pNeighbor As OspfNeighbor
            For i = 0 To mNeighbors.Count - 1
                pNeighbor = CType(mNeighbors.Item(i), OspfNeighbor)
                If pNeighbor.State = OspfNeighbor.eOspfNeighborState.emFull Then
                    FullNeighborsExist = True
                    Exit For
                End If
            Next i
        End Function

        ''' <summary>
        ''' Concatenates each neighbor's own report in list order; with no neighbors the result is
        ''' Nothing.
        ''' </summary>
        Friend Function ShowNeighbors(Optional ByVal pIndention As String = "", Optional ByVal pDetail As Boolean = False) As String
            Dim i As Integer
            Dim pNeighbor As OspfNeighbor
            For i = 0 To mNeighbors.Count - 1
                pNeighbor = CType(mNeighbors.Item(i), OspfNeighbor)
                ShowNeighbors = ShowNeighbors & pNeighbor.ShowNeighbor(mName, pIndention, pDetail)
            Next i
        End Function

        ''' <summary>
        ''' Returns a new list, so changes to it do not alter the interface's neighbor list.
        ''' </summary>
        Friend Function GetAdjacentNeighbors() As UnorderedList
            Dim i As Integer
            Dim pNeighbor As OspfNeighbor
            Dim hU As UnorderedList
            hU = New UnorderedList
            For i = 0 To mNeighbors.Count - 1
                pNeighbor = CType(mNeighbors.Item(i), OspfNeighbor)
                If pNeighbor.IsAdjacent Then hU.Add(pNeighbor)
            Next i
            GetAdjacentNeighbors = hU
        End Function

        ''' <summary>
        ''' For example, emDROther becomes "DROT" in short form and "DROTHER" in long form.
        ''' </summary>
        Friend Function StateToString(Optional ByVal pShort As Boolean = False) As String
            If pShort Then
                Select Case mState
                    Case eOspfInterfaceState.emDown : StateToString = "DOWN"
                    Case eOspfInterfaceState.emLoopback : StateToString = "LOOP"
                    Case eOspfInterfaceState.emWaiting : StateToString = "WAIT"
                    Case eOspfInterfaceState.emPointToPoint : StateToString = "P2P"
                    Case eOspfInterfaceState.emDROther : StateToString = "DROT"
                    Case eOspfInterfaceState.emBackup : StateToString = "BDR"
                    Case eOspfInterfaceState.Dr : StateToString = "DR"
                    Case Else : Throw New Exception("Unknown eOspfInterfaceState")
                End Select
            Else
                Select Case mState
                    Case eOspfInterfaceState.emDown : StateToString = "DOWN"
                    Case eOspfInterfaceState.emLoopback : StateToString = "LOOPBACK"
                    Case eOspfInterfaceState.emWaiting : StateToString = "WAITING"
                    Case eOspfInterfaceState.emPointToPoint : StateToString = "POINT_TO_POINT"
                    Case eOspfInterfaceState.emDROther : StateToString = "DROTHER"
                    Case eOspfInterfaceState.emBackup : StateToString = "BACKUP"
                    Case eOspfInterfaceState.Dr : StateToString = "DR"
                    Case Else : Throw New Exception("Unknown eOspfInterfaceState")
                End Select
            End If
        End Function

        ''' <summary>
        ''' True when this router's ID appears among the neighbors listed in the received hello,
        ''' meaning the sender has heard us. The comparison uses string forms, so RouterID must be
        ''' set before calling; an empty list returns False.
        ''' </summary>
        Friend Function IsInNeighborsList(ByVal pPacket As OspfHello) As Boolean
            Dim i As Integer
            Dim tIPv4Address As IPv4Address
            For i = 0 To pPacket.Neighbors.Count - 1
                tIPv4Address = CType(pPacket.Neighbors.Item(i), IPv4Address)
                If tIPv4Address.ToString_Renamed() = mRouterID.ToString_Renamed() Then
                    IsInNeighborsList = True
                    Exit For
                End If
            Next i
        End Function

        ''' <summary>
        ''' Logs the event, reports the neighbor as DOWN and removes it from the list. Unlike
        ''' InterfaceDown, it does not call KillNbr here.
        ''' </summary>
        Private Sub IOspfNeighborEventHandler_DeadTimerExpired(ByVal pNeighbor As OspfNeighbor) Implements IOspfNeighborEventHandler.DeadTimerExpired
            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetNeighborDead(pNeighbor.NeighborID.ToString_Renamed(), pNeighbor.NeighborID.ToString_Renamed(), mName))
            End If
            RaiseEvent AdjacencyChange(pNeighbor.NeighborID.ToString_Renamed(), pNeighbor.StateToString(pNeighbor.State), "DOWN", "Neighbor Down: Dead timer expired")
            mNeighbors.Remove(pNeighbor)
        End Sub

        ''' <summary>
        ''' Only logs; the final exchange step is not acted on here.
        ''' </summary>
        Private Sub IOspfNeighborEventHandler_ExchangeDone(ByVal pNeighbor As OspfNeighbor) Implements IOspfNeighborEventHandler.ExchangeDone
            If mDebug.DebugAll Or mDebug.Events Then mOutputStream.OutputDebug(OspfDebugMessages.GetExchangeDone(pNeighbor.NeighborID.ToString_Renamed(), mName))
        End Sub

        Private Sub IOspfNeighborEventHandler_SendDbd(ByVal pNeighbor As OspfNeighbor) Implements IOspfNeighborEventHandler.SendDbd
            SendDbd(pNeighbor)
        End Sub

        ''' <summary>
        ''' In 2-Way it only logs. On entering Exchange it loads the area database summary into
        ''' DbdsToXmit so that the next SendDbd carries those headers. Every other new state raises
        ''' NeighborChange.
        ''' </summary>
        Private Sub IOspfNeighborEventHandler_StateChanged(ByVal pNeighbor As OspfNeighbor) Implements IOspfNeighborEventHandler.StateChanged
            If pNeighbor.State = OspfNeighbor.eOspfNeighborState.em2Way Then
                If mDebug.DebugAll Or mDebug.Hello Or mDebug.Events Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetTwoWayCommunication(pNeighbor.NeighborID.ToString_Renamed(), mName))
                End If
            ElseIf pNeighbor.State = OspfNeighbor.eOspfNeighborState.emExchange Then
                ' This replaces any earlier pending list, and SendDbd sends the whole list in one
                ' packet.
                pNeighbor.DbdsToXmit = mAreaDatabaseProvider.GetDatabaseSummary()
                If mDebug.DebugAll Or mDebug.Events Then
                    If pNeighbor.MasterSlaveBit Then
                        mOutputStream.OutputDebug(OspfDebugMessages.GetWeAreMaster())
                    Else
                        mOutputStream.OutputDebug(OspfDebugMessages.GetWeAreSlave())
                    End If
                End If
            Else
                RaiseEvent NeighborChange()
            End If
        End Sub

        Private Sub IOspfNeighborEventHandler_Synchronized(ByVal pNeighbor As OspfNeighbor) Implements IOspfNeighborEventHandler.Synchronized
            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetSynchronized(pNeighbor.NeighborID.ToString_Renamed(), mName))
            End If
            ' The from and to labels are fixed text and are not read from the neighbor state.
            RaiseEvent AdjacencyChange(pNeighbor.NeighborID.ToString_Renamed(), "LOADING", "FULL", "Loading Done")
        End Sub

        ''' <summary>
        ''' Ignores the packet while the neighbor is Down or Attempt. A DBD from a neighbor in Init
        ''' is treated as proof of two-way contact before negotiation runs. The Exchange branch is
        ''' an ElseIf, so when negotiation moves the neighbor to Exchange, the same packet is not
        ''' processed again as an exchange packet.
        ''' </summary>
        Friend Sub ProcessDbdPacket(ByVal pDbdPacket As OspfDBDescriptor, ByVal pNeighbor As OspfNeighbor)
            If Not (pNeighbor.State = OspfNeighbor.eOspfNeighborState.emDown Or pNeighbor.State = OspfNeighbor.eOspfNeighborState.emAttempt) Then
                If mDebug.DebugAll Or mDebug.Events Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetReceivedDbd(pDbdPacket.SourceAddress.ToString_Renamed(), mName, pNeighbor.StateToString(pNeighbor.State), pDbdPacket))
                End If
                If pNeighbor.State = OspfNeighbor.eOspfNeighborState.emInit Then
                    pNeighbor.TwoWayReceived()
                ElseIf pNeighbor.State = OspfNeighbor.eOspfNeighborState.em2Way Then
                    If mDebug.DebugAll Or mDebug.Events Then
                        mOutputStream.OutputDebug(OspfDebugMessages.GetNbrStateIs2Way())
                    End If
                End If
                If pNeighbor.State = OspfNeighbor.eOspfNeighborState.emExstart Then
                    'negotiation of master slave
                    If pDbdPacket.InitBit And pDbdPacket.MoreBit And pDbdPacket.MSBit Then
                        ' Only an empty initial packet with the I, M and MS bits set counts. If
                        ' the sender's router ID compares greater than ours, MasterSlaveBit is
                        ' cleared, the packet is recorded and negotiation completes.
                        If pDbdPacket.LinkStateDescriptions.Count = 0 Then
                            If pDbdPacket.OspfHeader.RouterID.CompareTo(mRouterID) = 1 Then
                                pNeighbor.MasterSlaveBit = False
                                pNeighbor.RecordNeighborDbd(pDbdPacket)
                                pNeighbor.NegotiationDone()
                            ElseIf pNeighbor.LastDDSequenceReceived <> 0 Then 'show that we have sent it before we rec it back...
                                If mDebug.DebugAll Or mDebug.Events Then
                                    mOutputStream.OutputDebug(OspfDebugMessages.GetWeAreNotSlave())
                                End If
                            End If
                        End If
                    End If
                    'end negotiation
                    If Not pDbdPacket.InitBit And Not pDbdPacket.MSBit Then
                        If pDbdPacket.SequenceNumber = pNeighbor.DDSequenceNumber Then 'we have seen this packet...and accept it ONLY if it is a dup...(see pg 105 for details)
                            If pDbdPacket.OspfHeader.RouterID.CompareTo(mRouterID) = -1 Then
                                pNeighbor.MasterSlaveBit = True 'we are slave
                                pNeighbor.RecordNeighborDbd(pDbdPacket)
                                pNeighbor.NegotiationDone()
                                AnalyzeDbd(pNeighbor, pDbdPacket.LinkStateDescriptions)
                                SendLSRequest(pNeighbor)
                            End If
                        End If
                    End If
                ElseIf pNeighbor.State = OspfNeighbor.eOspfNeighborState.emExchange Then
                    'sound the alarm if the following statements are met
                    If pNeighbor.MasterSlaveBit = pDbdPacket.MSBit Then
                        ' Mismatches are only logged under DebugAll, and the packet is still
                        ' processed below.
                        If mDebug.DebugAll Then mOutputStream.OutputDebug("seq number mismatch...")
                    End If
                    If pDbdPacket.InitBit Then 'raise flag in sight
                        If mDebug.DebugAll Then mOutputStream.OutputDebug("seq number mismatch...")
                    End If
                    If Not pNeighbor.MasterSlaveBit Then        'process packet as SLAVE
                        ' With MasterSlaveBit False, only the next number is recorded; with
                        ' DDSequenceNumber 500, only a packet numbered 501 is accepted.
                        If (pNeighbor.DDSequenceNumber + 1) = pDbdPacket.SequenceNumber Then
                            pNeighbor.RecordNeighborDbd(pDbdPacket)
                        End If
                    Else                                        'process packet as MASTER
                        ' With MasterSlaveBit True, only a packet echoing our current number is
                        ' recorded.
                        If pNeighbor.DDSequenceNumber = pDbdPacket.SequenceNumber Then
                            pNeighbor.RecordNeighborDbd(pDbdPacket)
                        End If
                    End If
                    ' Header analysis and the LS request follow the M bit, independently of
                    ' whether the sequence check above recorded the packet.
                    If pDbdPacket.MoreBit Then 'if more bit set, proccess lsas advertised
                        AnalyzeDbd(pNeighbor, pDbdPacket.LinkStateDescriptions)
                        SendLSRequest(pNeighbor)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' A header is queued for request when the database has no copy of it or when the
        ''' advertised copy is newer than the stored one. No check is made for an entry already
        ''' queued.
        ''' </summary>
        Private Sub AnalyzeDbd(ByVal pNeighbor As OspfNeighbor, ByVal pLsas As UnorderedList)
            Dim lsaC As IOspfLsa
            Try

                For i As Integer = 0 To pLsas.Count - 1
                    Dim lsaH As OspfLsaHeader = CType(pLsas.Item(i), OspfLsaHeader)
                    lsaC = mAreaDatabaseProvider.GetLsa(lsaH)
                    If lsaC Is Nothing Then 'DBD if first request is NOT in the DB, add to requesting lsa list
                        pNeighbor.RequestingLSAs.Add(lsaH)
                    ElseIf lsaH.IsNewerThan(lsaC.OspfLsaHeader) Then 'DBD if first is newer, add to the collection to request info on
                        pNeighbor.RequestingLSAs.Add(lsaH)
                    End If
                Next i
            Catch ex As Exception
                ' Errors are logged and swallowed, and headers queued before the failure stay
                ' queued.
                NetSimLogError("OspfBaseInterface::AnalyzeDbd()", ex.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Accepted only when the neighbor state's numeric value is at least emExchange. Each LSA
        ''' is cloned, tagged with this interface and matched against the outstanding requests.
        ''' External LSAs go to UpdateExternalLsas, and all others go to UpdateLsas.
        ''' </summary>
        Friend Sub ProcessLSUpdatePacket(ByVal pPacket As OspfLSUpdate, ByVal pNeighbor As OspfNeighbor)
            Dim flag As Boolean
            Dim lsaIndex As Integer
            Dim i As Integer

            Dim extLSAs As UnorderedList
            Dim lsa As IOspfLsa
            Dim sharedLsa As OspfLsaHeader
            Dim updateLsas As New Collection
            If pNeighbor.State >= OspfNeighbor.eOspfNeighborState.emExchange Then
                If mDebug.DebugAll Or mDebug.Flood Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetReceivedLSUpdate(mName, pPacket))
                End If
                extLSAs = New UnorderedList()
                For i = 1 To pPacket.LsaList.Count              'see if we requested the lsa...
                    lsa = CType(pPacket.LsaList.Item(i), IOspfLsa)
                    ' The clone gets the LsaLearnedOn tag and enters the database, so the packet's
                    ' own LSA objects are not stored.
                    lsa = lsa.Clone()
                    lsa.OspfLsaHeader.LsaLearnedOn = mName
                    If lsa.OspfLsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emExternal Then
                        If pNeighbor.RequestingLSAs.Count > 0 Then
                            lsaIndex = 0
                            flag = True
                            ' Stops at the first matching request, so only one queued copy is
                            ' removed per received LSA.
                            Do While lsaIndex < pNeighbor.RequestingLSAs.Count And flag       'do not let lsaindex go out of bounds
                                sharedLsa = CType(pNeighbor.RequestingLSAs.Item(lsaIndex), OspfLsaHeader)
                                'If the lsa in the update does not match the one in requestion then remove it from requesting list
                                If (sharedLsa.LSType = lsa.OspfLsaHeader.LSType) And (sharedLsa.LSID.CompareTo(lsa.OspfLsaHeader.LSID) = 0) And (sharedLsa.AdvertisingRouter.CompareTo(lsa.OspfLsaHeader.AdvertisingRouter) = 0) Then
                                    pNeighbor.RequestingLSAs.RemoveAt(lsaIndex)
                                    flag = False 'set boolean value to false if match
                                End If
                                lsaIndex = lsaIndex + 1 'increment
                            Loop
                        End If 'this should be the end of ext
                        extLSAs.Add(lsa)
                    Else ' regular lsa handle, same as ext
                        If pNeighbor.RequestingLSAs.Count > 0 Then
                            lsaIndex = 0
                            flag = True
                            Do While lsaIndex < pNeighbor.RequestingLSAs.Count And flag       'do not let lsaindex go out of bounds
                                sharedLsa = CType(pNeighbor.RequestingLSAs.Item(lsaIndex), OspfLsaHeader)
                                'If the lsa in the update does not match the one in requestion then remove it from requesting list
                                If sharedLsa.LSType = lsa.OspfLsaHeader.LSType And sharedLsa.LSID.CompareTo(lsa.OspfLsaHeader.LSID) = 0 And sharedLsa.AdvertisingRouter.CompareTo(lsa.OspfLsaHeader.AdvertisingRouter) = 0 Then
                                    ' A V3LinkID is compared only when both headers have one; if
                                    ' only one side has it, the type, LSID and advertising router
                                    ' alone decide the match.
                                    If sharedLsa.V3LinkID IsNot Nothing AndAlso lsa.OspfLsaHeader.V3LinkID IsNot Nothing Then
                                        If sharedLsa.V3LinkID.ToString_Renamed() = lsa.OspfLsaHeader.V3LinkID.ToString_Renamed() Then
                                            pNeighbor.RequestingLSAs.RemoveAt(lsaIndex)
                                            flag = False
                                        End If
                                    Else
                                        pNeighbor.RequestingLSAs.RemoveAt(lsaIndex)
                                        flag = False 'set boolean value to false if match
                                    End If
                                End If
                                lsaIndex = lsaIndex + 1 'increment
                            Loop
                        End If
                        ' Adds the LSA to the Collection without a key, so repeated LSAs are all
                        ' kept.
                        updateLsas.Add(lsa, Nothing, Nothing, Nothing)
                    End If
                Next i
                'Add the new lsa into the database
                If updateLsas.Count > 0 Then
                    ' Regular LSAs are stored before the done checks below; external LSAs are
                    ' stored after them.
                    mAreaDatabaseProvider.UpdateLsas(updateLsas)
                End If
                ' An update that satisfies the last request finishes Loading; for example, two
                ' requests answered by one update empty the list and trigger LoadingDone.
                If pNeighbor.State = OspfNeighbor.eOspfNeighborState.emLoading And (pNeighbor.RequestingLSAs.Count = 0) Then 'done exch...notify
                    pNeighbor.LoadingDone()
                ElseIf pNeighbor.State = OspfNeighbor.eOspfNeighborState.emExchange And (pNeighbor.RequestingLSAs.Count = 0) Then
                    pNeighbor.ExchangeDone()
                End If
                If extLSAs.Count > 0 Then
                    mAreaDatabaseProvider.UpdateExternalLsas(extLSAs)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Answered only in Exchange, Loading or Full. Requested LSAs missing from the database are
        ''' skipped, and the update is sent even when none were found.
        ''' </summary>
        Friend Sub ProcessLSRequestPacket(ByVal pPacket As OspfLSRequest, ByVal pNeighbor As OspfNeighbor)
            Dim i As Integer
            Dim lsa As IOspfLsa
            Dim lsaHeader As OspfLsaHeader
            Dim update As OspfLSUpdate
            ' External and NSSA external LSAs are placed in the update as well as in this
            ' collection.
            Dim extLSAs As New Collection 'container for external lsas
            If pNeighbor.State = OspfNeighbor.eOspfNeighborState.emExchange Or pNeighbor.State = OspfNeighbor.eOspfNeighborState.emLoading Or pNeighbor.State = OspfNeighbor.eOspfNeighborState.emFull Then
                update = New OspfLSUpdate
                update.Initialize()
                update.SourceAddress = mAddress
                update.DestinationAddress = pNeighbor.NeighborIPAddress
                For i = 0 To pPacket.LsaList.Count - 1
                    lsaHeader = CType(pPacket.LsaList.Item(i), OspfLsaHeader)
                    lsa = mAreaDatabaseProvider.GetLsa(lsaHeader)
                    If Not lsa Is Nothing Then
                        'insert external lsas into temp data container
                        If (lsa.OspfLsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emExternal) Or (lsa.OspfLsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emNssaExternal) Then
                            extLSAs.Add(lsa)
                        End If
                        update.LsaList.Add(lsa)
                    End If
                Next i
                ' The reply update is sent before the external LSAs are passed on.
                SendLSUpdate(update)
                If extLSAs.Count > 0 Then
                    mAreaDatabaseProvider.SendRequestedExternalLsas(extLSAs)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the interface's OSPF configuration lines, using the "ip" prefix for version 2 and
        ''' "ipv6" otherwise, and always ends with the authentication lines.
        ''' </summary>
        Friend Function ShowRunningConfig(Optional ByVal pIndention As String = "") As String
            Dim proto As String
            If mOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
                proto = "ip"
            Else
                proto = "ipv6"
            End If
            ' The default network type follows the name prefix: Loopback means "loopback"; Serial,
            ' Dialer, Bri and Tunnel mean "point-to-point"; every other name means "broadcast". An
            ' Ethernet interface set to point-to-point therefore prints "ip ospf network
            ' point-to-point".
            If mName.StartsWith("Loopback") Then
                If ConfiguredNetworkType <> "loopback" Then ShowRunningConfig = pIndention & proto & " ospf network " + ConfiguredNetworkType & vbCrLf
            ElseIf mName.StartsWith("Serial") OrElse mName.StartsWith("Dialer") OrElse mName.StartsWith("Bri") OrElse _
                    mName.StartsWith("Tunnel") Then
                If ConfiguredNetworkType <> "point-to-point" Then ShowRunningConfig = pIndention & proto & " ospf network " + ConfiguredNetworkType & vbCrLf
            Else
                If ConfiguredNetworkType <> "broadcast" Then ShowRunningConfig = pIndention & proto & " ospf network " + ConfiguredNetworkType & vbCrLf
            End If
            ' An automatic cost (0) is left out.
            If mConfiguredCost <> 0 Then ShowRunningConfig = ShowRunningConfig & pIndention & proto & " ospf cost " & CStr(mConfiguredCost) & vbCrLf
            If mRouterPriority <> mDefaultPriority Then ShowRunningConfig = ShowRunningConfig & pIndention & proto & " ospf priority " & CStr(mRouterPriority) & vbCrLf
            ' For version 2 with process 1 in area 0, this prints "ip ospf 1 area 0".
            If mIsAreaMaskConfigured Then ShowRunningConfig = ShowRunningConfig & pIndention & proto & " ospf " & CStr(mProcessID) & " area " & CStr(mAreaID) & vbCrLf
            ShowRunningConfig = ShowRunningConfig & mAuthentication.ShowRunningConfig(pIndention)
        End Function

#End Region

    End Class

End Namespace
