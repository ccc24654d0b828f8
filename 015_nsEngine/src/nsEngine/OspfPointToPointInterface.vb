' Runs an OSPF interface on a point-to-point link: it exposes the base interface's settings
' through IOspfInterface, sends hellos, and sorts incoming packets to the right handler. Control
' begins at InterfaceUp, which records the area, router ID and process, moves straight to the
' point-to-point state, starts the hello timer and sends a first hello; after that each base
' HelloTimerTick sends another. ProcessPacket filters out packets with a wrong area, failed
' authentication or this router's own ID. It then finds or creates the sending neighbor and hands
' the packet to the base handler for its type. Outgoing packets and adjacency, cost and bandwidth
' changes go to the handler set through Callback, which also keeps the area-wide duplicate router
' ID throttle. GetRouterLinks builds the stub link, plus a point-to-point link once a neighbor is
' full, for the router LSA.
Imports nsEngine

Namespace nsEngine
    <System.Runtime.InteropServices.ProgId("OspfPointToPointInterface_NET.OspfPointToPointInterface")> Friend Class OspfPointToPointInterface
        Inherits OspfBaseInterface
        Implements System.IComparable
        Implements IAdjacencyDelegate
        Implements IOspfInterface

        ''' <summary>
        ''' Handler that receives outgoing packets and change notices. It is set through Callback
        ''' and cleared by Terminate, so several uses check it for Nothing before calling.
        ''' </summary>
        Private mCallback As IOspfInterfaceEventHandler
        ''' <summary>
        ''' Debug flags that decide which OspfDebugMessages reach mOutputStream; the packet and
        ''' hello paths read them without a Nothing check.
        ''' </summary>
        Private mDebug As OspfDebug
        Private mOutputStream As Routing.OutputStream
        ''' <summary>
        ''' Krang_Time of the last duplicate router ID warning for this interface. Zero means none
        ''' has been sent; otherwise the next warning waits until Krang_Time passes this value plus
        ''' 60.
        ''' </summary>
        Private mLastDupeMsg As Integer
        ''' <summary>
        ''' Krang_Time of the last area mismatch throttle reset, tested the same way as
        ''' mLastDupeMsg: zero or more than 60 units ago allows a new warning.
        ''' </summary>
        Private mLastAreaMismatchMsg As Integer

        ''' <summary>
        ''' Goes through the interface Terminate so this class drops its own references before the
        ''' base Terminate runs.
        ''' </summary>
        Private Sub Class_Terminate_Renamed()
            '*** NOTE: Calls IOspfInterface_Terminate (i.e. not the base class)
            '**
            IOspfInterface_Terminate()
        End Sub

        ''' <summary>
        ''' Clears this class's references first, so any later notice that checks mCallback is
        ''' skipped instead of reaching a released handler.
        ''' </summary>
        Private Overloads Sub IOspfInterface_Terminate() Implements IOspfInterface.Terminate
            mDebug = Nothing
            mOutputStream = Nothing
            mCallback = Nothing
            Terminate()
        End Sub

        ''' <summary>
        ''' Initialize runs first because it sets defaults; the hello, dead and priority values set
        ''' after it replace those defaults for point-to-point links.
        ''' </summary>
        Public Sub New(ByVal pName As String, ByVal pVersion As OspfProtocol.eOspfVersion, ByVal pDebugSettings As OspfDebug, ByVal pOutputStream As Routing.OutputStream)
            'Base.Initialize sets many variables to default values.
            '
            Initialize(pName, pVersion, pDebugSettings, pOutputStream)

            ' A dead interval of four hellos. FieldsMatch rejects any peer hello whose intervals
            ' differ from these values.
            HelloInterval = 10
            RouterDeadInterval = 40
            DefaultPriority = 1

            mDebug = pDebugSettings
            mOutputStream = pOutputStream
        End Sub

#Region " Interface Functions "
        ''' <summary>
        ''' These interface properties only pass the base class's values through, apart from the
        ''' setters below that convert or notify.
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
            Set(ByVal pValue As OspfAuthentication)
                Authentication = pValue
            End Set
        End Property

        Private Property IOspfInterface_Bandwidth() As Integer Implements IOspfInterface.Bandwidth
            Get
                ' The base bandwidth is converted with CInt, so the interface always returns a
                ' whole number.
                IOspfInterface_Bandwidth = CInt(InterfaceBandwidth)
            End Get
            Set(ByVal pValue As Integer)
                ' BandwidthChanged is raised only when the value really changes; setting the same
                ' bandwidth twice notifies once.
                If InterfaceBandwidth <> pValue Then
                    InterfaceBandwidth = pValue
                    If mCallback IsNot Nothing Then mCallback.BandwidthChanged(Me)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Write-only. The hello path in ProcessPacket reads the handler without a Nothing check,
        ''' so it must be set before packets arrive.
        ''' </summary>
        Private WriteOnly Property IOspfInterface_Callback() As IOspfInterfaceEventHandler Implements IOspfInterface.Callback
            Set(ByVal pValue As IOspfInterfaceEventHandler)
                mCallback = pValue
            End Set
        End Property

        Private Property IOspfInterface_HelloInterval() As Integer Implements IOspfInterface.HelloInterval
            Get
                IOspfInterface_HelloInterval = HelloInterval
            End Get
            Set(ByVal pValue As Integer)
                HelloInterval = pValue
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
            Set(ByVal pValue As Integer)
                ' -1 is turned into 0 before the compare. For example, setting -1 while
                ' ConfiguredCost is already 0 raises no CostChanged.
                If pValue = -1 Then pValue = 0

                If ConfiguredCost <> pValue Then
                    ConfiguredCost = pValue
                    If mCallback IsNot Nothing Then mCallback.CostChanged(Me)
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
                ' ProcessID is held as a Double (ConfigureAreaMask and InterfaceUp assign Double
                ' values); CInt rounds it for the interface.
                IOspfInterface_ProcessID = CInt(ProcessID)
            End Get
        End Property

        Private Property IOspfInterface_RouterDeadInterval() As Integer Implements IOspfInterface.RouterDeadInterval
            Get
                IOspfInterface_RouterDeadInterval = RouterDeadInterval
            End Get
            Set(ByVal pValue As Integer)
                RouterDeadInterval = pValue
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
            Set(ByVal pValue As Integer)
                ' -1 becomes 0 here too, but a priority change sends no notice to the callback.
                If pValue = -1 Then pValue = 0

                RouterPriority = pValue
            End Set
        End Property

        Private ReadOnly Property IOspfInterface_State() As eOspfInterfaceState Implements IOspfInterface.State
            Get
                IOspfInterface_State = State
            End Get
        End Property

        Private Property IOspfInterface_IsPassive() As Boolean Implements IOspfInterface.IsPassive
            Get
                IOspfInterface_IsPassive = IsPassive
            End Get
            Set(ByVal pValue As Boolean)
                IsPassive = pValue
            End Set
        End Property

        Private Property IOspfInterface_LinkLocal() As String Implements IOspfInterface.LinkLocal
            Get
                IOspfInterface_LinkLocal = LinkLocal
            End Get

            Set(ByVal pValue As String)
                LinkLocal = pValue
            End Set
        End Property

        Private Property IOspfInterface_InterfaceID() As Integer Implements IOspfInterface.InterfaceID
            Get
                IOspfInterface_InterfaceID = InterfaceID
            End Get
            Set(ByVal pValue As Integer)
                InterfaceID = pValue
            End Set
        End Property

        Private ReadOnly Property IOspfInterface_UniqueID() As IPv4Address Implements IOspfInterface.UniqueID
            Get
                'The concept of a UniqueID arises from the fact that
                'OSPFv2 interfaces are identified by their unique Interface IP Address, while
                'OSPFv3 interfaces are identified by the Interface RouterID.
                '
                If Version = OspfProtocol.eOspfVersion.Version2 Then
                    ' For OSPFv2 the address must be an IPv4Address; any other address type would
                    ' make this cast throw.
                    IOspfInterface_UniqueID = CType(Address, IPv4Address)
                Else
                    IOspfInterface_UniqueID = RouterID
                End If
            End Get
        End Property

        ''' <summary>
        ''' The area-mask flag is set on every call, but the process and area are taken only while
        ''' ProcessID is still 0. For example, calls with (1, 0) and then (2, 5) leave ProcessID 1
        ''' and AreaID 0, with the flag from the second call.
        ''' </summary>
        Private Sub IOspfInterface_ConfigureAreaMask(ByVal pProcessID As Double, ByVal pAreaID As Double, ByVal pValue As Boolean) Implements IOspfInterface.ConfigureAreaMask
            IsAreaMaskConfigured = pValue

            If ProcessID = 0 Then
                ProcessID = pProcessID
                AreaID = pAreaID
            End If
        End Sub

        ''' <summary>
        ''' Network type string that the base class reports for this interface.
        ''' </summary>
        Protected Overrides ReadOnly Property ConfiguredNetworkType() As String
            Get
                ConfiguredNetworkType = "point-to-point"
            End Get
        End Property

        Private Function IOspfInterface_FullNeighborsExist() As Boolean Implements IOspfInterface.FullNeighborsExist
            IOspfInterface_FullNeighborsExist = FullNeighborsExist()
        End Function

        Private Sub IOspfInterface_ResetInterface() Implements IOspfInterface.ResetInterface
            ResetInterface()
        End Sub

        Private Function IOspfInterface_IsDesignatedRouter() As Boolean Implements IOspfInterface.IsDesignatedRouter
            ' Point-to-point links elect no designated router, so this is always False.
            IOspfInterface_IsDesignatedRouter = False
        End Function

        ''' <summary>
        ''' Builds router-style show text. The full form lists state, timers, adjacent neighbors and
        ''' authentication; the brief form is one column-aligned summary row. Many fields (transmit
        ''' delay, retransmit 5, flood queue, LLS) are fixed text and are not read from state.
        ''' </summary>
        Private Function IOspfInterface_ShowInterface(ByVal pProcessID As Double, Optional ByVal pIndention As String = "", Optional ByVal pBrief As Boolean = False) As String Implements IOspfInterface.ShowInterface
            Dim lDetail As String
            Dim lNeighbor As OspfNeighbor
            ' Adjacent neighbors are fetched once and used both for the count and for the list of
            ' adjacent neighbors.
            Dim lAdjacentNeighbors As UnorderedList = GetAdjacentNeighbors()
            Dim lIndex As Integer

            If pBrief = False Then
                lDetail = Name & " is up, line protocol is up" & vbNewLine
                ' OSPFv3 shows the link-local address and interface ID; OSPFv2 shows the address
                ' with prefix length.
                If Version = OspfProtocol.eOspfVersion.Version3 Then
                    lDetail = lDetail & "  Link Local Address " & LinkLocal & ", Interface ID " & CStr(InterfaceID) & vbNewLine
                    lDetail = lDetail & "  Area " & CStr(AreaID) & ", Process " & CStr(pProcessID) & ", Instance ID 0, Router ID " & RouterID.ToString_Renamed & vbNewLine
                    lDetail = lDetail & "  Network Type POINT_TO_POINT, Cost: " & CStr(Cost) & vbNewLine
                Else
                    lDetail = lDetail & "  Internet Address " & Address.ToString_Renamed & "/" & CStr(Mask.Slash) & ", Area " & CStr(AreaID) & vbNewLine
                    lDetail = lDetail & "  Process ID " & CStr(pProcessID) & ", Router ID " & RouterID.ToString_Renamed & ", Network Type POINT_TO_POINT, Cost: " & CStr(Cost) & vbNewLine
                End If

                If IsAreaMaskConfigured Then lDetail = lDetail & "  Enabled by interface config" & vbNewLine

                lDetail = lDetail & "  Transmit Delay is 1 sec, State " & StateToString(False) & vbNewLine
                ' The Wait value shown is the dead interval.
                lDetail = lDetail & "  Timer intervals configured, Hello " & CStr(HelloInterval) & ", Dead " & CStr(RouterDeadInterval) & ", Wait " & CStr(RouterDeadInterval) & ", Retransmit 5" & vbNewLine

                lDetail = lDetail & "    oob-resync timeout 40" & vbNewLine

                If IsPassive Then
                    lDetail = lDetail & "    No Hellos (Passive interface)" & vbNewLine
                Else
                    ' Seconds left until mNextHelloDue, floored at zero, shown as hh:mm:ss. For
                    ' example, due 105 at time 100 gives 00:00:05; an overdue hello shows
                    ' 00:00:00.
                    lDetail = lDetail & "    Hello due in " & System.TimeSpan.FromSeconds(Math.Max(mNextHelloDue - Krang_Time, 0)).ToString("hh\:mm\:ss") & vbNewLine
                End If

                lDetail = lDetail & "  Supports Link-local Signaling (LLS)" & vbNewLine
                lDetail = lDetail & "  Index 1/1, flood queue length 0" & vbNewLine
                lDetail = lDetail & "  Next 0x0(0)/0x0(0)" & vbNewLine
                lDetail = lDetail & "  Last flood scan length is 0, maximum is 0" & vbNewLine
                lDetail = lDetail & "  Last flood scan time is 0 msec, maximum is 0 msec" & vbNewLine

                lDetail = lDetail & "  Neighbor Count is " & CStr(Neighbors.Count) & ", Adjacent neighbor count is " & CStr(lAdjacentNeighbors.Count) & vbNewLine
                For lIndex = 0 To lAdjacentNeighbors.Count - 1
                    lNeighbor = CType(lAdjacentNeighbors.Item(lIndex), OspfNeighbor)
                    lDetail = lDetail & "    Adjacent with neighbor " & lNeighbor.NeighborID.ToString_Renamed & vbNewLine
                Next lIndex

                lDetail = lDetail & "  Suppress hello for 0 neighbor(s)" & vbNewLine

                ' The authentication section is added with a two-space indent to match the lines
                ' above.
                lDetail = lDetail & Authentication.ShowInterfaceToString("  ")
            Else 'Short summary of all interfaces
                ' A colon in the address text picks the IPv6 layout, which puts InterfaceID in an
                ' 11-wide column where IPv4 has address/prefix in a 19-wide one. Both rows end
                ' with neighbor count/adjacent count, for example 2/1.
                If Address.ToString().Contains(":") Then
                    lDetail = pIndention & CommonString.FormatString(CommonString.InterfaceNameToShort(Name), 13, "Left", " ") & CommonString.FormatString(CStr(pProcessID), 6, "Left", " ") & CommonString.FormatString(CStr(AreaID), 16, "Left", " ") & CommonString.FormatString(CStr(InterfaceID), 11, "Left", " ") & CommonString.FormatString(CStr(Cost), 6, "Left", " ") & CommonString.FormatString("P2P", 6, "Left", " ") & CStr(NeighborCount) & "/" & CStr(lAdjacentNeighbors.Count) & vbNewLine
                Else
                    lDetail = pIndention & CommonString.FormatString(CommonString.InterfaceNameToShort(Name), 13, "Left", " ") & CommonString.FormatString(CStr(pProcessID), 6, "Left", " ") & CommonString.FormatString(CStr(AreaID), 16, "Left", " ") & CommonString.FormatString(Address.ToString_Renamed & "/" & CStr(Mask.Slash), 19, "Left", " ") & CommonString.FormatString(CStr(Cost), 6, "Left", " ") & CommonString.FormatString("P2P", 6, "Left", " ") & CStr(NeighborCount) & "/" & CStr(lAdjacentNeighbors.Count) & vbNewLine
                End If

            End If

            IOspfInterface_ShowInterface = lDetail

        End Function

        Private Function IOspfInterface_ShowNeighbors(Optional ByVal pIndention As String = "", Optional ByVal pDetail As Boolean = False) As String Implements IOspfInterface.ShowNeighbors
            IOspfInterface_ShowNeighbors = ShowNeighbors(pIndention, pDetail)
        End Function

        Private Function IOspfInterface_ShowRunningConfig(Optional ByVal pIndention As String = "") As String Implements IOspfInterface.ShowRunningConfig
            IOspfInterface_ShowRunningConfig = ShowRunningConfig(pIndention)
        End Function

        ''' <summary>
        ''' Each packet takes exactly one branch of the chain: down state, area mismatch,
        ''' authentication failure, own router ID, or normal dispatch. Only the last branch touches
        ''' neighbor state.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811")>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
        Private Sub IOspfInterface_ProcessPacket(ByVal pPacket As IOspfPacket) Implements IOspfInterface.ProcessPacket

            If State = eOspfInterfaceState.emDown Then Exit Sub 'The interface is down.  Do not process the packet.

            ' The debug line is written on every mismatch when enabled. The warning is throttled
            ' and written only for version 3 headers.
            If pPacket.OspfHeader.AreaID <> AreaID Then
                If mDebug.DebugAll Or mDebug.Events Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetReceivedAreaMismatch(pPacket.OspfHeader.RouterID, Name, pPacket.OspfHeader.AreaID, CInt(AreaID)))
                End If

                ' The throttle resets for every mismatch version, even when no warning is written.
                ' For example, last reset at 100: a mismatch at 150 is quiet and one at 161 is
                ' reported.
                If mLastAreaMismatchMsg = 0 OrElse Krang_Time > mLastAreaMismatchMsg + 60 Then
                    'For RFC 5340
                    '
                    If pPacket.OspfHeader.Version = 3 Then
                        mOutputStream.OutputWarning(OspfDebugMessages.GetReceivedAreaMismatchV3(pPacket.IPSourceAddress, Name, pPacket.OspfHeader.AreaID, CInt(AreaID)))
                    End If

                    mLastAreaMismatchMsg = Krang_Time
                End If

            ElseIf Not Authentication.IsAuthenticated(pPacket.OspfHeader.Authentication) Then
                If mDebug.DebugAll Or mDebug.Events Then mOutputStream.OutputDebug(OspfDebugMessages.GetAuthenticationMismatch(pPacket.OspfHeader.RouterID, Name, pPacket.OspfHeader.Authentication.AuthType, Authentication.AuthType))

            ElseIf RouterID.ToString_Renamed = pPacket.OspfHeader.RouterID.ToString_Renamed Then 'Dumping own packet loopbacks
                If pPacket.PacketType = 1 Then 'Duplicate Router ID
                    If mLastDupeMsg = 0 OrElse Krang_Time > mLastDupeMsg + 60 Then
                        mOutputStream.OutputWarning(OspfDebugMessages.GetReceivedDuplicateRouterID(pPacket.IPSourceAddress, pPacket.OspfHeader.RouterID, Name))
                        mLastDupeMsg = Krang_Time
                    End If

                End If

            Else

                ' Hellos are first offered to the callback's duplicate-in-area check. That
                ' throttle time lives on the callback, so interfaces sharing the handler share one
                ' 60-unit window, and it moves only when a duplicate is reported. The hello is
                ' still processed afterward.
                If pPacket.PacketType = 1 Then
                    If mCallback.LastDupeRouterIDInAreaMsg = 0 OrElse Krang_Time > mCallback.LastDupeRouterIDInAreaMsg + 60 Then
                        If mCallback.DuplicateRouterIDDetected(CType(pPacket, OspfHello), Me) Then
                            mOutputStream.OutputWarning(OspfDebugMessages.GetReceivedDuplicateRouterIDInArea(pPacket.OspfHeader.RouterID, CInt(AreaID), CInt(Version)))
                            mCallback.LastDupeRouterIDInAreaMsg = Krang_Time
                        End If
                    End If
                End If

                ' Types 1 to 4 are hello, database description, LS request and LS update. Any
                ' other type raises error 5.
                Select Case pPacket.PacketType
                    Case 1
                        ' GetNeighbor creates a missing neighbor for any packet type, so a first
                        ' packet of any type from an unknown router adds it to Neighbors.
                        ProcessHelloPacket(CType(pPacket, OspfHello), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))

                    Case 2
                        ProcessDbdPacket(CType(pPacket, OspfDBDescriptor), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))

                    Case 3
                        ProcessLSRequestPacket(CType(pPacket, OspfLSRequest), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))

                    Case 4
                        ProcessLSUpdatePacket(CType(pPacket, OspfLSUpdate), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))

                    Case Else
                        Err.Raise(5, "Parameter pOspfPacket not recognized.")
                End Select
            End If

        End Sub

        Private Sub IOspfInterface_InterfaceDown() Implements IOspfInterface.InterfaceDown
            ' The base InterfaceDown does the work; this class adds nothing.
            InterfaceDown()
        End Sub

        Private Sub IOspfInterface_InterfaceUp(ByVal pAreaDatabaseProvider As IOspfAreaDBProvider, ByVal pProcessID As Double, ByVal pRouterID As IPv4Address) Implements IOspfInterface.InterfaceUp
            ' Only a down interface can come up, so repeated calls do not restart the hello timer
            ' or send extra hellos.
            If State <> eOspfInterfaceState.emDown Then Exit Sub

            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetInterfaceUp(Name))
            End If

            ' The provider, area, router ID and process are stored before the state change and
            ' first hello, because packet handling and hello building read them.
            AreaDatabaseProvider = pAreaDatabaseProvider
            AreaID = pAreaDatabaseProvider.AreaID
            RouterID = pRouterID
            ProcessID = pProcessID

            ' Point-to-point links go straight to this state with no waiting or DR election.
            State = eOspfInterfaceState.emPointToPoint
            StartHelloTimer()
            SendHello()

        End Sub

        Private Function IOspfInterface_GetRouterLinks() As UnorderedList Implements IOspfInterface.GetRouterLinks
            'Return a list of OspfRouterLsaLinks 'Stub networks'
            '
            Dim lLinkList As New UnorderedList
            Dim lNeighbor As OspfNeighbor
            Dim lRouterLink As OspfRouterLsaLink
            Dim lMaskedAddress As IIPAddress
            Dim lCost As Integer
            Dim lSlash As String

            ' The stub link and the point-to-point link both use the interface's current Cost.
            lCost = Cost

            lMaskedAddress = Mask.GetMaskedAddress(Address)
            lSlash = CStr(Mask.Slash)

            lRouterLink = New OspfRouterLsaLink
            lRouterLink.Initialize(lMaskedAddress, lSlash, OspfRouterLsa.eOspfRouterLsaType.emStubNetwork, lCost)
            lLinkList.Add(lRouterLink)
            ' A colon in the address text marks IPv6; only then does the link carry InterfaceID.
            If Address.ToString().Contains(":") Then 'IPv6 interface
                lRouterLink.InterfaceID = InterfaceID
            End If

            'Also need to add a PointToPoint link to the neighbor.
            '
            If FullNeighborsExist() Then
                ' Only the first full neighbor is used. Its router ID becomes the link ID and
                ' its interface address becomes the link data.
                For lIndex As Integer = 0 To Neighbors.Count - 1
                    lNeighbor = CType(Neighbors.Item(lIndex), OspfNeighbor)
                    If lNeighbor.State = OspfNeighbor.eOspfNeighborState.emFull Then Exit For
                Next
                ' The variables are reused: lSlash now holds the neighbor's IP text as link data,
                ' and lMaskedAddress holds the neighbor's router ID.
                lSlash = lNeighbor.NeighborIPAddress.ToString_Renamed
                lMaskedAddress = lNeighbor.NeighborID

                lRouterLink = New OspfRouterLsaLink
                lRouterLink.Initialize(lMaskedAddress, lSlash, OspfRouterLsa.eOspfRouterLsaType.emPointToPoint, lCost)
                lLinkList.Add(lRouterLink)
                ' IPv6 is judged from the neighbor's address text here, not the interface's own
                ' address.
                If lSlash.Contains(":") Then 'IPv6 interface
                    lRouterLink.InterfaceID = InterfaceID
                End If
            End If

            Return lLinkList

        End Function

        Private Sub IOspfInterface_ConfigureAddress(ByVal pAddress As IIPAddress, ByVal pMask As IIPSubnetMask) Implements IOspfInterface.ConfigureAddress
            ' The address and mask are stored without any callback notice or state change; hellos
            ' and router links read them later.
            Address = pAddress
            Mask = pMask
        End Sub


        Private Sub MyBase_SendPacket(ByVal pPacket As nsEngine.IOspfPacket) Handles MyBase.SendPacket
            ' Packets the base class sends go to the callback with this interface as sender; with
            ' no callback they are dropped.
            If mCallback IsNot Nothing Then mCallback.SendPacket(Me, pPacket)
        End Sub

        Private Sub MyBase_HelloTimerTick() Handles MyBase.HelloTimerTick
            ' Every base hello tick sends a hello; the timer is started by InterfaceUp.
            SendHello()
        End Sub

        Private Sub MyBase_NeighborChange() Handles MyBase.NeighborChange
            'Nothing to do here
        End Sub

        Private Sub MyBase_AdjacencyChange(ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String) Handles MyBase.AdjacencyChange
            ' Base adjacency changes are passed on with this interface added, so the handler knows
            ' which link changed.
            If mCallback IsNot Nothing Then mCallback.AdjacencyChange(Me, pNeighbor, pFrom, pTo, pReason)
        End Sub

        ''' <summary>
        ''' Finds a neighbor by the text form of its router ID. The source address is used only when
        ''' a new neighbor is created, so a known neighbor keeps its first address.
        ''' </summary>
        Private Function GetNeighbor(ByVal pRouterID As IPv4Address, ByVal pSourceAddress As IIPAddress) As OspfNeighbor
            Dim lIndex As Integer
            Dim lNeighbor As OspfNeighbor = Nothing
            Dim lOspfNeighbor As OspfNeighbor

            If Neighbors IsNot Nothing Then
                For lIndex = 0 To Neighbors.Count - 1
                    lOspfNeighbor = CType(Neighbors.Item(lIndex), OspfNeighbor)
                    If lOspfNeighbor.NeighborID.ToString_Renamed = pRouterID.ToString_Renamed Then
                        lNeighbor = lOspfNeighbor
                        Exit For
                    End If
                Next lIndex
            End If

            If lNeighbor Is Nothing Then
                lNeighbor = New OspfNeighbor
                lNeighbor.Initialize(pRouterID, pSourceAddress, Me, Version)
                ' A new neighbor is added to Neighbors and gets this interface as its callback, so
                ' its events and adjacency questions come back here.
                Neighbors.Add(lNeighbor)
                lNeighbor.Callback = Me
            End If

            GetNeighbor = lNeighbor

        End Function

        Private Sub SendHello()
            Dim lIndex As Integer
            Dim pDestinationAddress As New IPv4Address("224.0.0.5")
            Dim lHello As New OspfHello
            Dim lNeighbor As OspfNeighbor

            lHello.Initialize()
            lHello.SourceAddress = Address
            lHello.DestinationAddress = pDestinationAddress
            ' No DR or BDR is advertised on a point-to-point link.
            lHello.BackDesignatedRouter = Nothing
            lHello.DesignatedRouter = Nothing
            lHello.DeadInterval = RouterDeadInterval
            lHello.HelloInterval = HelloInterval
            lHello.Priority = RouterPriority
            lHello.InterfaceID = InterfaceID
            lHello.LinkLocal = LinkLocal
            ' Every known neighbor's ID is listed, whatever its state, so a peer can see itself in
            ' the hello and move to two-way.
            For lIndex = 0 To Neighbors.Count - 1
                lNeighbor = CType(Neighbors.Item(lIndex), OspfNeighbor)
                lHello.Neighbors.Add(lNeighbor.NeighborID)
            Next

            ' Only OSPFv2 hellos carry the network mask; FieldsMatch likewise compares masks only
            ' for version 2.
            If Version = OspfProtocol.eOspfVersion.Version2 Then
                lHello.NetworkMask = Mask
            End If

            If mDebug.DebugAll Or mDebug.Hello Or mDebug.Events Then mOutputStream.OutputDebug(OspfDebugMessages.GetSentHello(AreaID, Name, Address.ToString_Renamed))

            ' With no callback the built hello is discarded, although the debug line above is
            ' still written.
            If mCallback IsNot Nothing Then mCallback.SendPacket(Me, lHello)
        End Sub

        Private Function ShouldFormAdjacency(ByVal pNeighbor As OspfNeighbor) As Boolean Implements IAdjacencyDelegate.ShouldFormAdjacency
            'Point-to-point networks form adjacencies.  Period.
            ShouldFormAdjacency = True
        End Function

        ''' <summary>
        ''' A hello changes the neighbor only if the stub and NSSA bits agree with the area and
        ''' FieldsMatch passes; otherwise only debug text is written.
        ''' </summary>
        Private Sub ProcessHelloPacket(ByVal pHello As OspfHello, ByVal pNeighbor As OspfNeighbor)
            If mDebug.DebugAll Or mDebug.Hello Or mDebug.Events Then mOutputStream.OutputDebug(OspfDebugMessages.GetReceivedHello(pHello.SourceAddress.ToString_Renamed, pHello.OspfHeader.RouterID.ToString_Renamed, pHello.OspfHeader.AreaID, Name))

            If AreaDatabaseProvider.IsStub <> pHello.OspfHeader.StubBit Or AreaDatabaseProvider.IsNssa <> pHello.OspfHeader.NssaBit Then
                If mDebug.DebugAll Or mDebug.Events Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetStubTransitMismatch(pHello.OspfHeader.RouterID.ToString_Renamed))
                End If

            ElseIf Not FieldsMatch(pHello) Then
                If mDebug.DebugAll Or mDebug.Hello Or mDebug.Events Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetHelloMismatch(pHello, Me))
                End If
            Else
                ' Priority is forced to 0 because no DR is elected on this link type, whatever the
                ' peer advertised.
                pNeighbor.NeighborPriority = 0
                pNeighbor.NeighborInterfaceID = pHello.InterfaceID
                pNeighbor.NeighborLinkLocal = pHello.LinkLocal

                ' HelloReceived runs first; IsInNeighborsList then chooses the two-way or one-way
                ' neighbor event.
                pNeighbor.HelloReceived()

                If IsInNeighborsList(pHello) Then
                    pNeighbor.TwoWayReceived()
                    If mDebug.DebugAll Or mDebug.Hello Or mDebug.Events Then
                        mOutputStream.OutputDebug(OspfDebugMessages.GetHelloProcessingDone)
                    End If
                Else
                    pNeighbor.OneWayReceived()
                    If mDebug.DebugAll Or mDebug.Hello Or mDebug.Events Then
                        mOutputStream.OutputDebug(OspfDebugMessages.GetHelloProcessingDone)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns True only when the hello and dead intervals match and, for OSPFv2, both masks
        ''' exist with equal ToDecimal values. For example, 10/40 with a /24 against a local /30
        ''' fails; OSPFv3 skips the mask check.
        ''' </summary>
        Private Function FieldsMatch(ByVal pPacket As OspfHello) As Boolean
            If pPacket.HelloInterval <> HelloInterval Then
                FieldsMatch = False
            ElseIf pPacket.DeadInterval <> RouterDeadInterval Then
                FieldsMatch = False
            ElseIf Version = OspfProtocol.eOspfVersion.Version2 Then 'Only check network mask on OSPFv2
                If pPacket.NetworkMask Is Nothing Or Mask Is Nothing Then
                    FieldsMatch = False
                ElseIf pPacket.NetworkMask.ToDecimal <> Mask.ToDecimal Then
                    FieldsMatch = False
                Else
                    FieldsMatch = True
                End If
            Else
                FieldsMatch = True
            End If
        End Function

        ''' <summary>
        ''' Interfaces sort by name, ignoring case through StrComp text compare, so "serial0/0" and
        ''' "Serial0/0" compare as 0. An object that is not an IOspfInterface makes the cast throw.
        ''' </summary>
        Private Function CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
            Dim lInterface As IOspfInterface = CType(pObject, IOspfInterface)
            CompareTo = StrComp(Name, lInterface.Name, CompareMethod.Text)
        End Function

#End Region

    End Class
End Namespace
