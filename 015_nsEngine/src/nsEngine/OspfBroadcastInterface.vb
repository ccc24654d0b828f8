' Runs the broadcast-network variant of an OSPF interface on top of OspfBaseInterface: it answers
' its owner's IOspfInterface calls, sends periodic Hellos through the registered callback, turns
' received Hellos into per-neighbor state, and decides when the designated and backup designated
' router calculation runs. InterfaceUp moves the interface from down to waiting and arms the wait
' timer. The calculation then runs on the first wait-timer tick, on a Hello that shows an existing
' backup, or on a neighbor change once the interface is Dr, backup or DROther. The elected DR and
' BDR are echoed in every Hello, decide which neighbors need adjacencies, and name the transit
' link in router LSA links. Version 2 identifies routers by interface address and version 3 by
' router ID throughout.
#Region "Imports"

Imports System.Math
Imports System.Net
Imports Microsoft.VisualBasic.Compatibility
Imports System.Timers
Imports Routing

#End Region

Namespace nsEngine
<System.Runtime.InteropServices.ProgId("OspfBroadcastInterface_NET.OspfBroadcastInterface")> _
Partial Friend Class OspfBroadcastInterface

    Inherits OspfBaseInterface

    Implements IComparable
    Implements IOspfInterface
    Implements IAdjacencyDelegate
    Implements IElectionCandidate

#Region "Member Variables"

    ''' <summary>
    ''' Counts down one router dead interval from InterfaceUp, and its handler ends the waiting
    ''' state. Its Elapsed events are raised through GlobalSynchronizingObject.
    ''' </summary>
    Private WithEvents mWaitTimer As System.Timers.Timer
    Private mDesignatedRouter As IPv4Address
    ''' <summary>
    ''' Currently elected BDR, in the same form as mDesignatedRouter and also starting at 0.0.0.0.
    ''' </summary>
    Private mBackupDesignatedRouter As IPv4Address
    Private mCalculationsCount As Integer

    ''' <summary>
    ''' The owner's sink for outgoing packets and for bandwidth, cost and adjacency notices. Every
    ''' use checks it for Nothing, so until Callback is set nothing is sent and no change is
    ''' reported.
    ''' </summary>
    Private mCallback As IOspfInterfaceEventHandler

    Private mDebug As OspfDebug
    Private mOutputStream As OutputStream

    ''' <summary>
    ''' Shared by every instance and created by the first constructor; the wait-timer handler locks
    ''' it, so tick-driven calculations on different interfaces never overlap.
    ''' </summary>
    Private Shared mLockObject As Object
    Private Shared mElectionLockObject As Object

    Private mLastDupeMsg As Integer
    Private mLastAreaMismatchMsg As Integer

#End Region

#Region "Constructors, initializers, destructors"

    Private Sub Class_Terminate_Renamed()
        IOspfInterface_Terminate()
    End Sub

    ''' <summary>
    ''' Disposes the wait timer before dropping it so it raises no further ticks, clears the
    ''' references held here, and then lets the base class release its own state.
    ''' </summary>
    Private Sub IOspfInterface_Terminate() Implements IOspfInterface.Terminate
        If (mWaitTimer Is Nothing = False) Then mWaitTimer.Dispose()
        mWaitTimer = Nothing
        mDesignatedRouter = Nothing
        mBackupDesignatedRouter = Nothing
        mDebug = Nothing
        mOutputStream = Nothing
        mCallback = Nothing
        Terminate()
    End Sub

    ''' <summary>
    ''' Sets the defaults of Hello 10 s, dead interval 40 s and priority 1. The wait timer's 40000
    ''' ms equals the default dead interval in milliseconds, but InterfaceUp recomputes it, and a
    ''' new Timer stays disabled until InterfaceUp enables it.
    ''' </summary>
    Public Sub New(ByVal pName As String, ByVal pVersion As OspfProtocol.eOspfVersion, _
                 ByVal pDebugSettings As OspfDebug, ByVal pOutputStream As OutputStream)

        If mLockObject Is Nothing Then
            mLockObject = New Object
        End If

        If mElectionLockObject Is Nothing Then
            mElectionLockObject = New Object
        End If

        Initialize(pName, pVersion, pDebugSettings, pOutputStream)

        HelloInterval = 10
        RouterDeadInterval = 40
        DefaultPriority = 1

        mWaitTimer = New System.Timers.Timer
        mWaitTimer.Interval = 40000
        mWaitTimer.SynchronizingObject = GlobalSynchronizingObject
        mCalculationsCount = 0

        mDesignatedRouter = New IPv4Address("0.0.0.0")
        mBackupDesignatedRouter = New IPv4Address("0.0.0.0")

        mDebug = pDebugSettings
        mOutputStream = pOutputStream

    End Sub

#End Region

#Region "Base Interface Implementation"

#Region "IOSPFInterface Implementation"

    ''' <summary>
    ''' These IOspfInterface members forward to the base-class members of the same name; the setters
    ''' that notify the owner do so only when the value really changes.
    ''' </summary>
    Private ReadOnly Property IOspfInterface_Address() As IIPAddress Implements IOspfInterface.Address
        Get
            IOspfInterface_Address = Address
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_AreaID() As Double Implements IOspfInterface.AreaID
        Get
            IOspfInterface_AreaID = AreaID
        End Get
    End Property

    Private Property IOspfInterface_Authentication() As OspfAuthentication Implements IOspfInterface.Authentication
        Get
            IOspfInterface_Authentication = Authentication
        End Get
        Set(ByVal value As OspfAuthentication)
            Authentication = value
        End Set
    End Property

    Private Property IOspfInterface_Bandwidth() As Integer Implements IOspfInterface.Bandwidth
        Get
            IOspfInterface_Bandwidth = CInt(InterfaceBandwidth)
        End Get
        Set(ByVal value As Integer)
            ' Only a real change is stored and reported, so setting the same bandwidth twice
            ' raises BandwidthChanged at most once.
            If (InterfaceBandwidth <> value) Then
                InterfaceBandwidth = value
                If (mCallback Is Nothing = False) _
                Then mCallback.BandwidthChanged(Me)
            End If
        End Set
    End Property

    Private WriteOnly Property IOspfInterface_Callback() As IOspfInterfaceEventHandler Implements IOspfInterface.Callback
        Set(ByVal value As IOspfInterfaceEventHandler)
            mCallback = value
        End Set
    End Property

    Private Property IOspfInterface_HelloInterval() As Integer Implements IOspfInterface.HelloInterval
        Get
            IOspfInterface_HelloInterval = HelloInterval
        End Get
        Set(ByVal value As Integer)
            HelloInterval = value
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_Mask() As IIPSubnetMask Implements IOspfInterface.Mask
        Get
            IOspfInterface_Mask = Mask
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_Name() As String Implements IOspfInterface.Name
        Get
            IOspfInterface_Name = Name
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_NeighborCount() As Integer Implements IOspfInterface.NeighborCount
        Get
            IOspfInterface_NeighborCount = NeighborCount
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_Neighbors() As UnorderedList Implements IOspfInterface.Neighbors
        Get
            IOspfInterface_Neighbors = Neighbors
        End Get
    End Property

    Private Property IOspfInterface_ConfiguredCost() As Integer Implements IOspfInterface.ConfiguredCost
        Get
            IOspfInterface_ConfiguredCost = ConfiguredCost
        End Get
        Set(ByVal value As Integer)
            ' -1 is mapped to 0 before the comparison, so passing -1 resets the configured cost;
            ' CostChanged fires only when the stored value changes.
            If (value = -1) _
            Then value = 0
            If (ConfiguredCost <> value) Then
                ConfiguredCost = value
                If (mCallback Is Nothing = False) Then mCallback.CostChanged(Me)
            End If
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_Cost() As Integer Implements IOspfInterface.Cost
        Get
            IOspfInterface_Cost = Cost
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_ProcessID() As Integer Implements IOspfInterface.ProcessID
        Get
            IOspfInterface_ProcessID = CInt(ProcessID)
        End Get
    End Property

    Private Property IOspfInterface_RouterDeadInterval() As Integer Implements IOspfInterface.RouterDeadInterval
        Get
            IOspfInterface_RouterDeadInterval = RouterDeadInterval
        End Get
        Set(ByVal value As Integer)
            RouterDeadInterval = value
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_RouterID() As IPv4Address Implements IOspfInterface.RouterID
        Get
            IOspfInterface_RouterID = RouterID
        End Get
    End Property

    Private Property IOspfInterface_RouterPriority() As Integer Implements IOspfInterface.RouterPriority
        Get
            IOspfInterface_RouterPriority = RouterPriority
        End Get
        Set(ByVal value As Integer)
            ' -1 restores priority 1, the constructor default. No callback is raised, so a new
            ' priority reaches neighbors only through later Hellos and elections.
            If (value = -1) Then value = 1
            If (RouterPriority <> value) Then
                RouterPriority = value
            End If
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_State() As eOspfInterfaceState Implements IOspfInterface.State
        Get
            IOspfInterface_State = MyBase.State
        End Get
    End Property

    Private Property IOspfInterface_IsPassive() As Boolean Implements IOspfInterface.IsPassive
        Get
            IOspfInterface_IsPassive = IsPassive
        End Get
        Set(ByVal Value As Boolean)
            IsPassive = Value
        End Set
    End Property

    Private Property IOspfInterface_LinkLocal() As String Implements IOspfInterface.LinkLocal
        Get
            IOspfInterface_LinkLocal = LinkLocal
        End Get
        Set(ByVal Value As String)
            LinkLocal = Value
        End Set
    End Property

    Private Property IOspfInterface_InterfaceID() As Integer Implements IOspfInterface.InterfaceID
        Get
            IOspfInterface_InterfaceID = InterfaceID
        End Get
        Set(ByVal Value As Integer)
            InterfaceID = Value
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_UniqueID() As IPv4Address Implements IOspfInterface.UniqueID
        Get
            Dim lAddress As IPv4Address
            ' Under version 2 the interface address identifies this router; other versions use the
            ' router ID. The DirectCast requires a version 2 address to be an IPv4Address.
            If (Version = OspfProtocol.eOspfVersion.Version2) _
            Then lAddress = DirectCast(Address, IPv4Address) Else lAddress = RouterID
            IOspfInterface_UniqueID = lAddress
        End Get
    End Property

    Private Function IOspfInterface_ShowRunningConfig(Optional ByVal pIndention As String = "") As String Implements IOspfInterface.ShowRunningConfig
        Return ShowRunningConfig(pIndention)
    End Function

    Private Sub IOspfInterface_ConfigureAreaMask(ByVal pProcessID As Double, ByVal pAreaID As Double, _
    ByVal pValue As Boolean) Implements IOspfInterface.ConfigureAreaMask

        IsAreaMaskConfigured = pValue
        ' The process ID is taken only while it is still 0, so the first process that configures
        ' the interface keeps it.
        If (ProcessID = 0) Then ProcessID = pProcessID

    End Sub

    ''' <summary>
    ''' Identifies this subclass to the base class as the broadcast network type.
    ''' </summary>
    Protected Overrides ReadOnly Property ConfiguredNetworkType() As String
        Get
            Return "broadcast"
        End Get
    End Property

    Private Function IOspfInterface_FullNeighborsExist() As Boolean Implements IOspfInterface.FullNeighborsExist
        Return FullNeighborsExist()
    End Function

    Private Sub IOspfInterface_ResetInterface() Implements IOspfInterface.ResetInterface
        ResetInterface()
    End Sub

    Private Function IOspfInterface_IsDesignatedRouter() As Boolean Implements IOspfInterface.IsDesignatedRouter
        ' True only when the base state is Dr; being the backup does not count.
        Return (State = eOspfInterfaceState.Dr)
    End Function

    Private Function IOspfInterface_ShowNeighbors(Optional ByVal pIndention As String = "", Optional ByVal pDetail As Boolean = False) As String Implements IOspfInterface.ShowNeighbors
        Return ShowNeighbors(pIndention, pDetail)
    End Function

    Private Sub IOspfInterface_InterfaceDown() Implements IOspfInterface.InterfaceDown
        InterfaceDown()
    End Sub

    Private Sub IOspfInterface_InterfaceUp(ByVal pAreaDatabaseProvider As IOspfAreaDBProvider, ByVal pProcessID As Double, _
        ByVal pRouterID As IPv4Address) Implements IOspfInterface.InterfaceUp

        Try
            ' Only a down interface starts up, so repeated InterfaceUp calls are ignored. The area
            ' provider, area, router ID and process are recorded before any Hello goes out,
            ' because SendHello and Hello processing read them.
            If (State = eOspfInterfaceState.emDown) Then
                If (mDebug.DebugAll Or mDebug.Events) _
                Then mOutputStream.OutputDebug(OspfDebugMessages.GetInterfaceUp(Name))
                AreaDatabaseProvider = pAreaDatabaseProvider
                AreaID = pAreaDatabaseProvider.AreaID
                RouterID = pRouterID
                ProcessID = pProcessID

                State = eOspfInterfaceState.emWaiting
                ' Stopping before changing the interval restarts the countdown; with the default
                ' dead interval of 40 the wait lasts 40 * 1000 = 40000 ms.
                mWaitTimer.Stop()
                mWaitTimer.Interval = RouterDeadInterval * 1000
                mWaitTimer.Enabled = True
                ' The first Hello is sent at once rather than one Hello interval later.
                StartHelloTimer()
                SendHello()
            End If
        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::IOspfInterface_InterfaceUp()", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the single router LSA link that describes this interface. If an exception occurs it
    ''' is logged and whatever list was built so far is returned.
    ''' </summary>
    Private Function IOspfInterface_GetRouterLinks() As UnorderedList Implements IOspfInterface.GetRouterLinks

        Try

            IOspfInterface_GetRouterLinks = New UnorderedList

            Dim lIDList As String
            Dim lAddress As IIPAddress
            Dim lLinkType As OspfRouterLsa.eOspfRouterLsaType

            If (NeighborCount = 0) Then
                ' This means we have no neighbors, so add a stub link to 
                ' show the network here.
                lLinkType = OspfRouterLsa.eOspfRouterLsaType.emStubNetwork
                Dim lMask As IIPSubnetMask = Mask
                lAddress = lMask.GetMaskedAddress((Address))
                lIDList = CStr(Mask.Slash)
            Else
                ' With any neighbor, elected or not, the link is a transit link to the current DR,
                ' carrying this interface's address text; if no DR has been elected it names
                ' 0.0.0.0.
                lLinkType = OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork
                lAddress = mDesignatedRouter
                lIDList = Address.ToString_Renamed
            End If

            Dim lLink As New OspfRouterLsaLink
            lLink.Initialize(lAddress, lIDList, lLinkType, Cost)
            IOspfInterface_GetRouterLinks.Add(lLink)

            Dim lNeighbor As OspfNeighbor
            Dim I As Integer
            ' A colon appears only when the ID list is an IPv6 address text, never the stub prefix
            ' length, so only then is the interface ID set: this interface's own when this router
            ' is the DR, otherwise the ID the DR neighbor last advertised.
            If lIDList.Contains(":") Then
                If mDesignatedRouter.ToString_Renamed = RouterID.ToString_Renamed Then
                    lLink.InterfaceID = InterfaceID
                Else
                    For I = 0 To Neighbors.Count - 1
                        lNeighbor = DirectCast(Neighbors.Item(I), OspfNeighbor)
                        ' Neighbors are matched by router ID text, and the loop does not stop at a
                        ' match, so the last matching neighbor wins; with no match the interface
                        ' ID is not assigned here.
                        If lNeighbor.NeighborID.ToString_Renamed = mDesignatedRouter.ToString_Renamed Then
                            lLink.InterfaceID = lNeighbor.NeighborInterfaceID
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::IOspfInterface_GetRouterLinks()", _
                           ex.ToString)
        End Try

    End Function

    Private Sub IOspfInterface_ConfigureAddress(ByVal pAddress As IIPAddress, ByVal pMask As IIPSubnetMask) _
        Implements IOspfInterface.ConfigureAddress

        Address = pAddress
        Mask = pMask

    End Sub

#End Region

    ''' <summary>
    ''' Packets built by the base class leave through the owner callback with this interface as the
    ''' sender.
    ''' </summary>
    Private Sub MyBase_SendPacket(ByVal pPacket As IOspfPacket) Handles MyBase.SendPacket
        If (mCallback Is Nothing = False) _
        Then mCallback.SendPacket(Me, pPacket)
    End Sub

    ''' <summary>
    ''' Each tick sends a fresh Hello, so changes to the DR, the BDR or the neighbor list reach the
    ''' segment within one Hello interval.
    ''' </summary>
    Private Sub MyBase_HelloTimerTick() Handles MyBase.HelloTimerTick
        SendHello()
    End Sub

    ''' <summary>
    ''' Neighbor changes reported by the base class take the same state-gated path as those found
    ''' during Hello processing.
    ''' </summary>
    Private Sub MyBase_NeighborChange() Handles MyBase.NeighborChange
        NeighborChange()
    End Sub

    Private Sub MyBase_AdjacencyChange(ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, _
        ByVal pReason As String) Handles MyBase.AdjacencyChange

        If (mCallback Is Nothing = False) _
        Then mCallback.AdjacencyChange(Me, pNeighbor, pFrom, pTo, pReason)

    End Sub

#End Region

#Region "Public functions"

    ''' <summary>
    ''' Finds the neighbor whose router ID and source address both match by text, so the same router
    ''' ID heard from a new address gets a separate entry. A missing neighbor is created, appended
    ''' to Neighbors and given this interface as its callback. Returns Nothing if an exception is
    ''' logged.
    ''' </summary>
    Private Function GetNeighbor(ByVal pRouterID As IPv4Address, ByVal pSourceAddress As IIPAddress) _
    As OspfNeighbor

        Try

            Dim lNeighbor As OspfNeighbor = Nothing
            Dim lItem As OspfNeighbor
            Dim I As Integer

            If (Neighbors Is Nothing = False) _
            Then
                For I = 0 To Neighbors.Count - 1
                    lItem = DirectCast(Neighbors.Item(I), OspfNeighbor)
                    If (lItem.NeighborID.ToString_Renamed = pRouterID.ToString_Renamed And _
                        lItem.NeighborIPAddress.ToString_Renamed = pSourceAddress.ToString_Renamed) _
                    Then
                        lNeighbor = lItem
                        Exit For
                    End If
                Next
            End If

            If lNeighbor Is Nothing = True Then
                lNeighbor = New OspfNeighbor
                lNeighbor.Initialize(pRouterID, pSourceAddress, Me, MyBase.Version)
                Neighbors.Add(lNeighbor)
                lNeighbor.Callback = Me
            End If

            GetNeighbor = lNeighbor

        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::GetNeighbor()", ex.ToString)
        End Try


    End Function

    Private Sub SendHello()

        Dim I As Integer
        Dim lDestinationAddress As New IPv4Address("224.0.0.5")

        ' Without an address nothing is sent. The Hello carries the current DR, BDR, timers and
        ' priority, which receivers check in FieldsMatch and use in their elections.
        If (Address Is Nothing = False) Then

            Dim lHello As New OspfHello
            lHello.Initialize()

            lHello.SourceAddress = Address
            lHello.DestinationAddress = lDestinationAddress
            lHello.BackDesignatedRouter = mBackupDesignatedRouter
            lHello.DesignatedRouter = mDesignatedRouter
            lHello.DeadInterval = RouterDeadInterval
            lHello.HelloInterval = HelloInterval
            lHello.Priority = RouterPriority
            lHello.InterfaceID = InterfaceID
            lHello.LinkLocal = LinkLocal

            ' Every known neighbor's ID is listed, whatever that neighbor's state.
            For I = 0 To Neighbors.Count - 1
                Dim lNeighbor As OspfNeighbor
                lNeighbor = DirectCast(Neighbors.Item(I), OspfNeighbor)
                lHello.Neighbors.Add(lNeighbor.NeighborID)
            Next

            ' Only version 2 Hellos carry the network mask, matching FieldsMatch, which checks the
            ' mask only under version 2.
            If (Version = OspfProtocol.eOspfVersion.Version2) _
            Then lHello.NetworkMask = DirectCast(Mask, IPv4Mask)

            If (mDebug.DebugAll Or mDebug.Hello Or mDebug.Events) Then _
                mOutputStream.OutputDebug(OspfDebugMessages.GetSentHello(AreaID, Name, Address.ToString_Renamed))

            If (mCallback Is Nothing = False) _
            Then mCallback.SendPacket(Me, lHello)

        End If

    End Sub

    ''' <summary>
    ''' The wait timer keeps firing every dead interval, because AutoReset defaults to True. The State
    ''' check limits the election to the first tick after InterfaceUp. The lock is Shared, so this
    ''' election is serialized across every broadcast interface instance.
    ''' </summary>
    Private Sub mWaitTimer_Tick() Handles mWaitTimer.Elapsed

        SyncLock mLockObject
            If State = eOspfInterfaceState.emWaiting Then
                If (mDebug.DebugAll Or mDebug.Adjacencies Or mDebug.Events) Then _
                    mOutputStream.OutputDebug(OspfDebugMessages.GetEndOfWait(Name))
                CalculateBdrAndDR()
            End If
        End SyncLock
      
    End Sub

    ''' <summary>
    ''' Ends the wait early: once a Hello shows that a backup already exists, the calculation runs
    ''' without waiting for the timer. Outside the waiting state it does nothing.
    ''' </summary>
    Private Sub BackupSeen()

        If State = eOspfInterfaceState.emWaiting Then

            If (mDebug.DebugAll Or mDebug.Hello) _
            Then mOutputStream.OutputDebug(OspfDebugMessages.GetBackupSeen(Name))
            CalculateBdrAndDR()
        End If

    End Sub

    ''' <summary>
    ''' Recalculates only after the interface has left waiting and holds a Dr, backup or DROther
    ''' role; while down or waiting, a neighbor change does nothing here.
    ''' </summary>
    Private Sub NeighborChange()

        If (State = eOspfInterfaceState.Dr) Or (State = eOspfInterfaceState.emBackup) _
            Or (State = eOspfInterfaceState.emDROther) Then
            If (mDebug.DebugAll Or mDebug.Events) _
            Then mOutputStream.OutputDebug(OspfDebugMessages.GetInterfaceNeighborChange(Name))
            CalculateBdrAndDR()
        End If

    End Sub

    ''' <summary>
    ''' Builds network LSA links with this router first and then one link per neighbor in list
    ''' order, all using this interface's cost. Neighbors are included whatever their adjacency
    ''' state.
    ''' </summary>
    Friend Function GetNetworkLinks() As Collection

        GetNetworkLinks = New Collection

        Dim lLink As New OspfNetworkLsaLink
        lLink.Initialize(RouterID, Address, Cost)
        GetNetworkLinks.Add(lLink)

        Dim I As Integer
        For I = 0 To Neighbors.Count - 1
            Dim lNeighbor As OspfNeighbor
            lNeighbor = DirectCast(Neighbors.Item(I), OspfNeighbor)
            lLink = New OspfNetworkLsaLink
            lLink.Initialize(lNeighbor.NeighborID, lNeighbor.NeighborIPAddress, Cost)
            GetNetworkLinks.Add(lLink)
        Next

    End Function

#End Region

#Region "Election implementations"

#Region "Private functions"

    ''' <summary>
    ''' Collects this router and its neighbors as election candidates, leaving out any with priority
    ''' 0. For self priority 1 and neighbors of priority 0 and 5, the result holds self and the
    ''' priority-5 neighbor. The VB Collection is 1-based, which is why the election loops run from
    ''' 1 to Count; on an exception the partial collection is returned.
    ''' </summary>
    Private Function GetCandidateList() As Collection

        Try

            Dim I As Integer

            GetCandidateList = New Collection

            If RouterPriority <> 0 Then GetCandidateList.Add(Me)
            For I = 0 To Neighbors.Count - 1
                Dim lCandidate As IElectionCandidate
                lCandidate = DirectCast(Neighbors.Item(I), IElectionCandidate)

                If (lCandidate.RouterPriority <> 0) Then _
                GetCandidateList.Add(lCandidate)
            Next I

        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::GetCandidateList()", ex.ToString)
        End Try

    End Function


    Private Function ElectBdr(ByVal pCandidates As Collection) As IIPAddress
        Try

            Dim I As Integer
            Dim lPreviousDr As IElectionCandidate
            Dim lPreviousBdr As IElectionCandidate

            For I = 1 To pCandidates.Count
                Dim lCandidate As IElectionCandidate
                lCandidate = DirectCast(pCandidates.Item(I), IElectionCandidate)

                If (Not lCandidate.HasDeclaredSelfDR) Then
                    If (lCandidate.HasDeclaredSelfBdr) Then
                        If (lPreviousBdr Is Nothing) _
                        Then
                            lPreviousBdr = lCandidate
                        Else
                            ' CompareTo ranks by priority and then router ID, and only a result of
                            ' 1 replaces the current best, so on a tie the earlier candidate
                            ' stays.
                            If lCandidate.CompareTo(lPreviousBdr) = 1 Then _
                                lPreviousBdr = lCandidate

                        End If
                    ElseIf (lPreviousBdr Is Nothing) Then
                        If (lPreviousDr Is Nothing) _
                        Then
                            lPreviousDr = lCandidate
                        Else
                            If (lCandidate.CompareTo(lPreviousDr) = 1) Then _
                                lPreviousDr = lCandidate
                        End If
                    End If
                End If
            Next I

            If lPreviousBdr Is Nothing = False Then
                Return lPreviousBdr.UniqueID
            ElseIf lPreviousDr Is Nothing = False Then
                Return lPreviousDr.UniqueID
            End If
            Return New IPv4Address("0.0.0.0")

        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::ElectBdr()", ex.ToString)
        End Try

    End Function

    Private Function ElectDR(ByVal pCandidates As Collection, ByVal pElectedBdr As IIPAddress) As IIPAddress
        Try

            Dim I As Integer
            Dim lPreviousDr As IElectionCandidate

            For I = 1 To pCandidates.Count
                Dim lCandidate As IElectionCandidate
                lCandidate = DirectCast(pCandidates.Item(I), IElectionCandidate)
                If (lCandidate.HasDeclaredSelfDR) Then
                    If (lPreviousDr Is Nothing) Then
                        lPreviousDr = lCandidate
                    Else
                        If (lCandidate.CompareTo(lPreviousDr) = 1) Then _
                             lPreviousDr = lCandidate
                    End If
                End If
            Next I

            If lPreviousDr Is Nothing = False Then
                Return lPreviousDr.UniqueID
            ElseIf pElectedBdr Is Nothing = False Then
                Return pElectedBdr
            Else
                Return New IPv4Address("0.0.0.0")
            End If

        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::ElectDR()", ex.ToString)
        End Try

    End Function

    Private Function ShouldFormAdjacency(ByVal pNeighbor As OspfNeighbor) As Boolean

        'This whole function screams "too many conditionals" but it's pretty easy 
        'to read and understand as the code stands.

        If (Version = OspfProtocol.eOspfVersion.Version3) Then
            If (mDesignatedRouter.CompareTo((RouterID)) = 0) Then _
            Return True
            If (mBackupDesignatedRouter.CompareTo((RouterID)) = 0) Then _
            Return True
            If (mDesignatedRouter.CompareTo(pNeighbor.NeighborID) = 0) Then _
            Return True
            If (mBackupDesignatedRouter.CompareTo(pNeighbor.NeighborID) = 0) Then _
            Return True
            Return False
        Else
            If (mDesignatedRouter.CompareTo((Address)) = 0) Then _
            Return True
            If (mBackupDesignatedRouter.CompareTo((Address)) = 0) Then _
            Return True
            If (mDesignatedRouter.CompareTo(pNeighbor.NeighborIPAddress) = 0) Then _
            Return True
            If (mBackupDesignatedRouter.CompareTo(pNeighbor.NeighborIPAddress) = 0) Then
                Return True
            End If
            Return False
        End If

    End Function

#End Region

#Region "Implementation"

    Private Function IAdjacencyDelegate_ShouldFormAdjacency(ByVal pNeighbor As OspfNeighbor) As Boolean _
            Implements IAdjacencyDelegate.ShouldFormAdjacency
        Return ShouldFormAdjacency(pNeighbor)
    End Function

    ''' <summary>
    ''' Orders candidates by priority and breaks ties with RouterID.CompareTo; priority 2 against
    ''' priority 1 returns 1 whatever the router IDs.
    ''' </summary>
    Private Function IElectionCandidate_CompareTo(ByVal pCandidate As IElectionCandidate) As Integer _
        Implements IElectionCandidate.CompareTo

        If (RouterPriority < pCandidate.RouterPriority) Then _
        Return -1
        If (RouterPriority > pCandidate.RouterPriority) Then _
        Return 1
        Return RouterID.CompareTo(pCandidate.RouterID)

    End Function

    Private ReadOnly Property IElectionCandidate_IPAddress() As IIPAddress Implements IElectionCandidate.IPAddress
        Get
            IElectionCandidate_IPAddress = Address
        End Get
    End Property

    Private ReadOnly Property IElectionCandidate_RouterID() As IPv4Address _
        Implements IElectionCandidate.RouterID
        Get
            IElectionCandidate_RouterID = RouterID
        End Get
    End Property

    Private ReadOnly Property IElectionCandidate_RouterPriority() As Integer Implements IElectionCandidate.RouterPriority
        Get
            IElectionCandidate_RouterPriority = RouterPriority
        End Get
    End Property

    ''' <summary>
    ''' Same choice as IOspfInterface_UniqueID, but typed as IIPAddress, so the version 2 address
    ''' needs no cast.
    ''' </summary>
    Private ReadOnly Property IElectionCandidate_UniqueID() As IIPAddress Implements IElectionCandidate.UniqueID
        Get
            Dim lAddress As IIPAddress
            If (Version = OspfProtocol.eOspfVersion.Version2) _
            Then lAddress = Address Else lAddress = RouterID
            IElectionCandidate_UniqueID = lAddress
        End Get
    End Property

#End Region

#End Region

#Region "Hello processing"

    ''' <summary>
    ''' Drops Hellos whose stub or NSSA flags differ from the area or whose timers or mask disagree,
    ''' before any neighbor state is touched. A Hello that lists this router drives TwoWayReceived
    ''' and the election triggers; any other Hello drives only OneWayReceived. Errors are logged and
    ''' end processing.
    ''' </summary>
    Private Sub ProcessHelloPacket(ByVal pHello As OspfHello, ByVal pNeighbor As OspfNeighbor)

        Try

            If (mDebug.DebugAll Or mDebug.Hello Or mDebug.Events) _
            Then mOutputStream.OutputDebug(OspfDebugMessages.GetReceivedHello(pHello.SourceAddress.ToString_Renamed, _
                pHello.OspfHeader.RouterID.ToString_Renamed, pHello.OspfHeader.AreaID, Name))

            ' Both flags must agree with the area; a mismatch on either one ends processing.
            If (AreaDatabaseProvider.IsStub = pHello.OspfHeader.StubBit) = False Or (AreaDatabaseProvider.IsNssa = pHello.OspfHeader.NssaBit) = False Then
                If (mDebug.DebugAll Or mDebug.Events) _
                Then mOutputStream.OutputDebug(OspfDebugMessages.GetStubTransitMismatch _
                 (pHello.OspfHeader.RouterID.ToString_Renamed))
                Exit Sub
            End If

            If Not FieldsMatch(pHello) Then
                If (mDebug.DebugAll Or mDebug.Hello Or mDebug.Events) Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetHelloMismatch(pHello, Me))
                End If
                Exit Sub
            End If

            ' The neighbor's priority, DR and BDR are captured before RecordRelevantFields
            ' overwrites them, because the change checks below compare old values with new ones; a
            ' missing DR or BDR becomes the text 0.0.0.0.
            Dim lPriority As Integer = pNeighbor.NeighborPriority
            Dim lDR As String

            If (pNeighbor.NeighborDR Is Nothing) _
            Then lDR = "0.0.0.0" Else lDR = pNeighbor.NeighborDR.ToString_Renamed

            Dim lBDR As String

            If (pNeighbor.NeighborBDR Is Nothing) _
            Then lBDR = "0.0.0.0" Else lBDR = pNeighbor.NeighborBDR.ToString_Renamed

            Dim lPreviousState As Integer = pNeighbor.State

            RecordRelevantFields(pHello, pNeighbor)

            pNeighbor.HelloReceived()

            If (IsInNeighborsList(pHello)) Then

                pNeighbor.TwoWayReceived()

                ' A priority change counts only when the neighbor's state before this Hello
                ' converts to True, meaning it is nonzero.
                If CBool(lPreviousState) And lPriority <> pNeighbor.NeighborPriority Then _
                NeighborChange()
                ' These checks are independent, so a single Hello may start the calculation more
                ' than once.
                If IsBackupSeen(pHello) Then BackupSeen()
                If IsDRChangeSeen(pHello, pNeighbor, lDR) Then NeighborChange()
                If IsBdrChangeSeen(pHello, pNeighbor, lBDR) Then NeighborChange()
                If (mDebug.DebugAll Or mDebug.Hello Or mDebug.Events) _
                Then mOutputStream.OutputDebug(OspfDebugMessages.GetHelloProcessingDone)

            Else
                pNeighbor.OneWayReceived()

                If (mDebug.DebugAll Or mDebug.Hello Or mDebug.Events) _
                Then mOutputStream.OutputDebug(OspfDebugMessages.GetHelloProcessingDone)

            End If

        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::ProcessHelloPacket()", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Hello and dead intervals must equal this interface's. Version 2 also needs both masks
    ''' present and equal by ToDecimal, while version 3 ignores masks. Example: a Hello with
    ''' intervals 10 and 30 against this interface's 10 and 40 fails.
    ''' </summary>
    Private Function FieldsMatch(ByVal pPacket As OspfHello) As Boolean


        If (pPacket.HelloInterval <> HelloInterval) Then
            Return False
        ElseIf pPacket.DeadInterval <> RouterDeadInterval Then
            Return False
        ElseIf (Version = OspfProtocol.eOspfVersion.Version2) Then
            If (pPacket.NetworkMask Is Nothing) Or (Mask Is Nothing) Then
                Return False
            Else
                If (pPacket.NetworkMask.ToDecimal <> Mask.ToDecimal) Then
                    Return False
                Else
                    Return True
                End If
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Stores clones of the DR and BDR, or Nothing when the Hello lacks them, and overwrites
    ''' priority, interface ID and link-local address every time.
    ''' </summary>
    Private Sub RecordRelevantFields(ByVal pPacket As OspfHello, ByVal pNeighbor As OspfNeighbor)

        If (pPacket.DesignatedRouter Is Nothing = False) _
        Then pNeighbor.NeighborDR = pPacket.DesignatedRouter.Clone Else pNeighbor.NeighborDR = Nothing

        If (pPacket.BackDesignatedRouter Is Nothing = False) _
        Then pNeighbor.NeighborBDR = pPacket.BackDesignatedRouter.Clone Else pNeighbor.NeighborBDR = Nothing

        pNeighbor.NeighborPriority = pPacket.Priority

        pNeighbor.NeighborInterfaceID = pPacket.InterfaceID
        pNeighbor.NeighborLinkLocal = pPacket.LinkLocal

    End Sub

    ''' <summary>
    ''' A sender declares itself DR when the Hello's DR field equals its own identity: the header
    ''' router ID for an IPv6 source, the source address otherwise. Returns False when the field is
    ''' missing or an exception is logged.
    ''' </summary>
    Private Function IsDeclaringSelfDR(ByVal pPacket As OspfHello) As Boolean

        Try

            If pPacket.DesignatedRouter Is Nothing Then Return False

            If TypeOf pPacket.SourceAddress Is IPv6Address Then
                Return (pPacket.DesignatedRouter.ToString_Renamed = pPacket.OspfHeader.RouterID.ToString_Renamed)
            Else
                Return (pPacket.DesignatedRouter.ToString_Renamed = pPacket.SourceAddress.ToString_Renamed)
            End If

        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::IsDeclaringSelfDR()", ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Same test as IsDeclaringSelfDR, applied to the Hello's BDR field.
    ''' </summary>
    Private Function IsDeclaringSelfBdr(ByVal pPacket As OspfHello) As Boolean

        Try

            If pPacket.BackDesignatedRouter Is Nothing Then Return False

            If TypeOf pPacket.SourceAddress Is IPv6Address Then
                Return (pPacket.BackDesignatedRouter.ToString_Renamed = pPacket.OspfHeader.RouterID.ToString_Renamed)
            Else
                Return (pPacket.BackDesignatedRouter.ToString_Renamed = pPacket.SourceAddress.ToString_Renamed)
            End If

        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::IsDeclaringSelfBdr()", ex.ToString)
        End Try


    End Function

    Private Function IsBackupSeen(ByVal pPacket As OspfHello) As Boolean

        Try

            If (State = eOspfInterfaceState.emWaiting) Then
                If IsDeclaringSelfDR(pPacket) AndAlso (pPacket.BackDesignatedRouter.ToString_Renamed = "0.0.0.0") Then _
                    Return True
                If (IsDeclaringSelfBdr(pPacket)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            NetSimLogError("OspfBroadcastInterface::IsBackupSeen()", ex.ToString)
        End Try

        Return False

    End Function

    Private Function IsDRChangeSeen(ByVal pHello As OspfHello, ByVal pNeighbor As OspfNeighbor, _
    ByVal currentDR As String) As Boolean

        Dim lOldDR As IPv4Address
        If (pNeighbor.NeighborDR Is Nothing) Then
            lOldDR = New IPv4Address("0.0.0.0")
        Else
            lOldDR = pNeighbor.NeighborDR
        End If

        If (TypeOf pNeighbor.NeighborIPAddress Is IPv6Address) Then
            If (currentDR <> lOldDR.ToString_Renamed) Then
                If (currentDR = pNeighbor.NeighborID.ToString_Renamed) _
                OrElse (pHello.DesignatedRouter.ToString_Renamed = pNeighbor.NeighborID.ToString_Renamed) Then

                    Return True
                End If
            End If
        Else

            If (currentDR <> lOldDR.ToString_Renamed) Then
                If (currentDR = pNeighbor.NeighborIPAddress.ToString_Renamed) _
                OrElse (pHello.DesignatedRouter.ToString_Renamed = pNeighbor.NeighborIPAddress.ToString_Renamed) Then
                    Return True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Mirrors IsDRChangeSeen for the BDR: the old value arrives in currentBDR, the new one is
    ''' already in NeighborBDR and the Hello, and a change counts only when the neighbor itself is
    ''' involved.
    ''' </summary>
    Private Function IsBdrChangeSeen(ByVal pHello As OspfHello, ByVal pNeighbor As OspfNeighbor, _
    ByVal currentBDR As String) As Boolean

        Dim lOldBdr As IPv4Address
        If (pNeighbor.NeighborBDR Is Nothing) Then
            lOldBdr = New IPv4Address("0.0.0.0")
        Else
            lOldBdr = pNeighbor.NeighborBDR
        End If

        If (TypeOf pNeighbor.NeighborIPAddress Is IPv6Address) Then
            If (currentBDR <> lOldBdr.ToString_Renamed) Then
                If (currentBDR = pNeighbor.NeighborID.ToString_Renamed) _
                OrElse (pHello.BackDesignatedRouter.ToString_Renamed = pNeighbor.NeighborID.ToString_Renamed) Then _
                    Return True
            End If
        Else

            If (currentBDR <> lOldBdr.ToString_Renamed) Then
                If _
            (currentBDR = pNeighbor.NeighborIPAddress.ToString_Renamed) _
            OrElse (pHello.BackDesignatedRouter.ToString_Renamed = pNeighbor.NeighborIPAddress.ToString_Renamed) Then _
                    Return True
            End If

        End If

    End Function

#End Region

#Region "IComparable"

    ''' <summary>
    ''' Orders interfaces by name without regard to case, so "Eth0" and "eth0" compare equal;
    ''' DirectCast throws if the argument does not implement IOspfInterface.
    ''' </summary>
    Private Function IComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo

        Dim lOther As IOspfInterface
        lOther = DirectCast(pObject, IOspfInterface)
        Return StrComp(Name, lOther.Name, CompareMethod.Text)

    End Function

#End Region


End Class
End Namespace
