Option Explicit On

Imports System.ComponentModel
Imports System.Math
Imports System.Threading
Imports System.Timers
Imports System.Collections.Specialized
Imports log4net
Imports NetSim.Common
Imports NetSim.Engine.Interop
Imports NetSim.LicenseServer.Shared
Imports NetSim.ParserService
Imports TabularShow.IpRoutes

Imports NetSim.Engine.ExtensionMethods
Imports NetSim.Engine.IpAddressing
Imports NetSim.Engine.ExpressionParser
Imports NetSim.Engine.Bgp.Messages
Imports NetSim.Engine.Firewall
Imports NetSim.Engine.RouteTableManager
Imports NetSim.Engine.Protocols.Ospf

Imports NetSim.Engine.Protocols
Imports System.CodeDom.Compiler
Imports NetSim.Engine.Cli
Imports NetSim.Engine.Hal
Imports NetSim.Engine.Readers

Imports NetSim.Engine.Wpf.ViewModels

Imports AccessLists
Imports Api
Imports Routing
Imports AddressPools
Imports Logging
Imports Notifications
Imports App.IpsecProfiles
Imports Forwarding
Imports BgpRib
Imports Routing2
Imports PrefixFilters
Imports BgpAttributes
Imports PppoeSessions
Imports Utilities

Namespace nsEngine
Partial Public Class clsDocument
    Implements DeviceBase, IPacketSink, IInterfaceEvents, OutputStream, IAddressPoolSource, IInterfaceEvents2, IOspfProtocolEventHandler, ILogEventHandler, IAccessListEvents, ICommandEvents, IAaaEvents, ISetupWizardEventHandler, ICommandHost, ICommandEventSource

#Region "Private Declarations"

#End Region

#Region "Public Declarations"
    ''' <summary>
    ''' Reported to the setup wizard by IsFirstRun; no code here assigns it.
    ''' </summary>
    Public Is_FirstRun As Boolean

#End Region

    ''' <summary>
    ''' Builds the wizard's interface list: for devices whose Device_Type starts with s or S,
    ''' created interfaces whose pretty name starts with an uppercase V come first, then every
    ''' physical interface in index order. For example, a switch with 24 ports whose index 25 is
    ''' Vlan1 yields Vlan1 followed by ports 1 to 24; other created interfaces are not listed.
    ''' </summary>
    Public Function GetInterfaceNameList() As List(Of String) Implements ISetupWizardEventHandler.GetInterfaceNameList
        Dim returnList As New List(Of String)
        Dim counter As Int32
        ' in order to make device reconfigurable, the interfaces of parent device, should come at last.
        'if device is switch, then there may be VLans configured, that the interface names do not start with GigabitEthernet, as we have to show them also represent the in sequence of VLan, Trunk and access interfaces.
        'as the parent device, than interfaces are now created after the segmant
        If LCase(Left$(Router.Device_Type, 1)) = "s" Then
            ' Created interfaces occupy the indices just after the physical ones, so this walks
            ' only that tail.
            For counter = (Router.number_of_interfaces + 1) To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
                ' The test is case-sensitive and checks only the first character, so any created
                ' name starting with V passes.
                If Left$(Router.interface(counter).interface_name_pretty, 1) = "V" Then
                    returnList.Add(Router.interface(counter).interface_name_pretty)
                End If
            Next
        End If

        For counter = 1 To Router.number_of_interfaces
            returnList.Add(Router.interface(counter).interface_name_pretty)
        Next
        Return returnList
    End Function

    Public Function GetInterfaceSummary() As String Implements ISetupWizardEventHandler.GetInterfaceSummary
        Return build_show_ip_int_brief(Router)
    End Function

    Public ReadOnly Property Hostname As String Implements ISetupWizardEventHandler.Hostname
        Get
            Return Router.hostname
        End Get
    End Property

    Public Function IsFirstRun() As Boolean Implements ISetupWizardEventHandler.IsFirstRun
        Return Is_FirstRun
    End Function

    ''' <summary>
    ''' Matches case-insensitively against physical and created interfaces, stripping spaces from
    ''' the input only, so "gigabitethernet 0/1" matches GigabitEthernet0/1.
    ''' </summary>
    Public Function IsInterfaceNameValid(pName As String) As Boolean Implements ISetupWizardEventHandler.IsInterfaceNameValid
        Dim counter As Int32
        For counter = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If LCase(Router.interface(counter).interface_name_pretty) = LCase(pName.Replace(" ", "")) Then
                Return True
            End If
        Next
        Return False
    End Function
#Region "IPV4 Control Plane Properties"

    ''' <summary>
    ''' Compares each interface's stored address string with the text form of address, so the first
    ''' exact textual match wins and no match returns Nothing.
    ''' </summary>
    Private Function FindInterfaceByAddress(address As IPv4Address) As IInterfaceHandle Implements IAccessListEvents.FindInterfaceByAddress
        Dim counter As Int32
        'search interfaces for this address
        For counter = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(counter).ip_Address = address.ToString Then
                Exit For
            End If
        Next
        ' The loop only leaves early on a match; otherwise counter ends one past the last index,
        ' which marks not found.
        If counter > Router.number_of_interfaces + Router.number_of_Created_Interfaces Then
            Return Nothing
        End If

        'got interface id, so we can construct the return object, basically a new wrapper object based on this interface index
        Dim interface1 = New MultilinkEventSource(Router.interface(counter))
        AddHandler interface1.PacketReceived, AddressOf SendPacket
        Return interface1

    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on the pretty name, with the same not-found convention and
    ''' wrapper wiring as FindInterfaceByAddress.
    ''' </summary>
    Private Function FindInterfaceByName(name As String) As IInterfaceResult Implements ICommandEvents.FindInterfaceByName
        Dim counter As Int32
        'search interfaces for this address
        For counter = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(counter).interface_name_pretty = name Then Exit For
        Next
        If counter > Router.number_of_interfaces + Router.number_of_Created_Interfaces Then
            Return Nothing
        End If

        'got interface id, so we can construct the return object, basically a new wrapper object based on this interface index
        Dim interface1 = New MultilinkEventSource(Router.interface(counter))
        AddHandler interface1.PacketReceived, AddressOf SendPacket
        Return interface1
    End Function


#End Region
#Region "Packet Queue processing Functions - Created to resolve recurrsion Issues"
    ''' <summary>
    ''' Guards mPendingInputQueue between the interface event and the timer callback; the lock and
    ''' the queue are created together in InitializePacketQueueTimer.
    ''' </summary>
    Dim mPacketQueueLock As Object
    Dim mPacketQueueTimer As System.Timers.Timer
    ''' <summary>
    ''' Holds interfaces with packets waiting, not the packets themselves; each entry's packet_queue
    ''' is read when the timer fires.
    ''' </summary>
    Dim mPendingInputQueue As List(Of IItemSource)
    ''' <summary>
    ''' Drains every queued interface under the lock: each is resolved to its current index by
    ''' pretty name, every packet in its queue is forwarded through a binder made for that
    ''' interface, and the list is cleared at the end. An interface whose name no longer resolves
    ''' (index 0) is skipped, and an interface added twice before the timer fires has its
    ''' packet_queue walked once per entry.
    ''' </summary>
    Private Sub ProcessPacketQueue()
        SyncLock mPacketQueueLock
            For Each packetInQueue In mPendingInputQueue
                Dim interfaceIndex As Integer = FindInterfaceIndexByName(Router, packetInQueue.name_pretty)
                If interfaceIndex <> 0 Then
                    For Each queuedPacket In packetInQueue.packet_queue
                        ' The binder ties the packet to this router and its receiving interface
                        ' before forwarding.
                        Dim interfaceClass = queuedPacket.CreateBinder(Router, Router.interface(interfaceIndex))
                        interfaceClass.Forward(queuedPacket)
                    Next
                End If
            Next
            ' Clearing comes after forwarding; interfaces queued from another thread meanwhile
            ' block on the lock and are added after the clear, ready for the next run.
            mPendingInputQueue.Clear()
        End SyncLock
    End Sub
    ''' <summary>
    ''' Each piece is created only if missing, so repeated calls keep the existing timer, queue and
    ''' lock.
    ''' </summary>
    Private Sub InitializePacketQueueTimer()
        'setup packet queue timer
        If mPacketQueueTimer Is Nothing Then
            ' A 50 ms interval with AutoReset off makes the timer fire once per Start, batching
            ' packets that arrive in that window.
            mPacketQueueTimer = New System.Timers.Timer(50)
            mPacketQueueTimer.AutoReset = False
            AddHandler mPacketQueueTimer.Elapsed, AddressOf PacketQueueTimer_Elapsed
        End If
        If mPendingInputQueue Is Nothing Then
            mPendingInputQueue = New List(Of IItemSource)
            mPacketQueueLock = New Object
        End If
    End Sub
    Private Sub PacketQueueTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs)
        ProcessPacketQueue()
    End Sub
    ''' <summary>
    ''' Stops the timer and releases the queue and lock; queue events must not arrive again until
    ''' InitializePacketQueueTimer has run, because the handler locks mPacketQueueLock and starts
    ''' the timer.
    ''' </summary>
    Private Sub DisposePacketQueueTimer()
        If mPacketQueueTimer IsNot Nothing Then
            mPacketQueueTimer.Stop()
            RemoveHandler mPacketQueueTimer.Elapsed, AddressOf PacketQueueTimer_Elapsed
            mPacketQueueTimer = Nothing
        End If
        If mPendingInputQueue IsNot Nothing Then
            mPendingInputQueue.Clear()
            mPendingInputQueue = Nothing
            mPacketQueueLock = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Records the interface for deferred forwarding instead of forwarding at once, and counts the
    ''' packet under its name. The timer is started only when not already running, so a burst of
    ''' events within 50 ms is handled by one ProcessPacketQueue call.
    ''' </summary>
    Public Sub Interface_InputPacketsQueued(sender As Object, e As EventArgs)
        Dim iface As IItemSource = CType(sender, IItemSource)
        SyncLock mPacketQueueLock
            Increment_Packet_Count(iface.name_pretty)
            mPendingInputQueue.Add(iface)
        End SyncLock

        If mPacketQueueTimer.Enabled = False Then
            mPacketQueueTimer.Start()
        End If
    End Sub
#End Region
#Region "IPSEC Profile and Transform Set Controller"

    ''' <summary>
    ''' Searches the 1-based transform-set array up to num_of_tranform_sets with a case-sensitive
    ''' name match.
    ''' </summary>
    Private Function TransformSetExists(ByVal name As String) As Boolean Implements ICommandHost.TransformSetExists
        'iterate through transform sets, if namne is found then return true
        Dim counter As Int32
        For counter = 1 To Router.crypto.ipsec.num_of_tranform_sets
            If Router.crypto.ipsec.transform_sets(counter).Name = name Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Sub OnTransformSetRemoved(e As TransformSetEventArgs)
        RaiseEvent TransformSetRemoved(Me, e)
    End Sub
    Friend Event TransformSetRemoved As EventHandler(Of TransformSetEventArgs)

    Private Function FindProfileByName(name As String) As IpsecProfile Implements ICommandEventSource.FindProfileByName

        Return CryptoProfileLookup.FindByName(Router.crypto.ipsec.profiles, name)
    End Function

    Friend Event CryptoProfileRemoved As EventHandler(Of ProfileEventArgs)

#End Region

#Region "Firewall and Access Lists Controller"
    ''' <summary>
    ''' EntryQueries.FindIndexByName signals a missing name with -1, which maps to Nothing here.
    ''' </summary>
    Friend Function FindAclByIdentity(identity As String) As AccessList Implements IPacketSink.FindAclByIdentity
        Dim index = EntryQueries.FindIndexByName(Router.access_lists, identity)
        If index <> -1 Then
            Return Router.access_lists(index)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks the zero-based list for the first exact, case-sensitive name match; when none matches,
    ''' the loop leaves index equal to Count, which the bounds check turns into Nothing. An empty
    ''' list returns Nothing straight away.
    ''' </summary>
    Friend Function FindPrefixListByName(name As String) As IPv4PrefixList Implements IInterfaceEvents2.FindPrefixListByName
        Dim index As Integer
        For index = 0 To Router.IPv4PrefixLists.Count - 1
            If Me.Router.IPv4PrefixLists(index).Name = name Then
                Exit For
            End If
        Next
        If index <= Me.Router.IPv4PrefixLists.Count - 1 Then
            Return Me.Router.IPv4PrefixLists(index)
        Else
            Return Nothing
        End If
    End Function

#End Region
#Region "Logging"
    ''' <summary>
    ''' Passes the message as the argument of a {0} format so braces in its text are not read as
    ''' format items, and swallows any exception so a failing logger cannot break the caller.
    ''' </summary>
    Private Sub IMessageOutputter_OutputMessage(ByVal sender As Object, e As ChangeEventArgs)
        Try
            Me.Logger.LogNoticeFormat("{0}", e.Message)
        Catch
            'logging should never be allowed to crash the engine
        End Try
    End Sub

    ''' <summary>
    ''' Each call adds another subscription; registering the same outputter twice logs its messages
    ''' twice until UnregisterOutputter is called once per registration.
    ''' </summary>
    Friend Sub RegisterOutputter(outputter As IMessageOutputter)
        AddHandler outputter.OutputMessage, AddressOf Me.IMessageOutputter_OutputMessage
    End Sub

    Friend Sub UnregisterOutputter(outputter As IMessageOutputter)
        RemoveHandler outputter.OutputMessage, AddressOf Me.IMessageOutputter_OutputMessage
    End Sub


#Region "Log/Debug Formatting"
    Public Function GetDebugFormat() As ILogPrefix Implements ILogEventHandler.GetDebugFormat
        Return Router.ServiceDebugFormat
    End Function

    Public Function GetLogFormat() As ILogPrefix Implements ILogEventHandler.GetLogFormat
        Return Router.ServiceLogFormat
    End Function
#End Region
#End Region


#Region "BGP Controller"


    'This Event is raised by the BGP implementation to let the static table know that certain routes are no longer reachable
    'Expected to remove all the routes that have next hop as BGP rib incoming or outgoing peer.
    Friend Sub BgpProtocol_RouteTableChanged(sender As Object, e As RouteTableChangedEventArgs)

        ' Applies a BGP change in two passes: withdrawn paths are removed from the candidate list
        ' ip_routes_possible, then new paths are handed to update_routes. Any exception ends the
        ' remaining work silently, so a failure midway leaves the earlier changes in place.
        Try
            If e.WithdrawnRoutes.Count > 0 Then

                'If a bgp.router send the Event to inform that atleast one of its bgp peer is no longer reachable 'and its route has to be removed from the static ip routing table
                For Each r1 As BgpPath In e.WithdrawnRoutes
                    Dim index As Integer
                    ' Linear search for the entry a withdrawn path installed: protocol B with
                    ' matching destination text, prefix length and next hop. Only the first match
                    ' is removed per withdrawn path.
                    For index = 1 To Router.ip_routes_possible_number_of
                        If (Router.ip_routes_possible(index).Protocol = "B") _
                            And (Router.ip_routes_possible(index).route = r1.Destination.ToString) _
                                  And (Router.ip_routes_possible(index).Mask = r1.Mask.Slash) _
                                  And (Router.ip_routes_possible(index).next_hop = r1.NextHop.ToString) Then
                            Exit For
                        End If
                    Next

                    ' A withdrawn path with no matching entry is ignored.
                    If (index > Router.ip_routes_possible_number_of) Then Continue For

                    'Route Found to remove.
                    For i As Integer = index To (Router.ip_routes_possible_number_of - 1)
                        Router.ip_routes_possible(i) = Router.ip_routes_possible(i + 1)
                    Next
                    Router.ip_routes_possible_number_of -= 1
                Next
                ' Shrinks the array once after all withdrawals, keeping index 0 plus the remaining
                ' 1-based entries.
                ReDim Preserve Router.ip_routes_possible(Router.ip_routes_possible_number_of)


            End If
            ' Finished Removing the Route
            'Added Routes to the list sent by Bgp
            If e.NewRoutes.Count > 0 Then
                For Each r1 As BgpPath In e.NewRoutes
                    If r1.NextHop.ToString = "0.0.0.0" Then Continue For
                    'Determine AD, eBGP or iBGP
                    Dim AD As Integer
                    ' Administrative distance is 200 when the path's local-preference data carries
                    ' the iBGP status code and 20 otherwise.
                    If r1.RouteLocalPreference.Contains(BgpStatusCode.iBGP) Then
                        AD = 200
                    Else
                        AD = 20
                    End If
                    ' update_routes receives the destination, next hop, decimal form of the
                    ' destination, prefix length, distance and protocol code B; the remaining
                    ' arguments are passed as empty strings or zero.
                    update_routes(r1.Destination.ToString, String.Empty, r1.NextHop.ToString, r1.Destination.ToDecimal, r1.Mask.Slash, AD, "B", 0, String.Empty, 0, "", 0, 0, String.Empty, 0)
                Next
            End If
        Catch
        End Try

    End Sub


#End Region

#Region "ARP"


    Public Function IsPeerDirectlyConnected(peer As IPv4Address) As Boolean Implements DeviceBase.IsPeerDirectlyConnected
        For i As Integer = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If (Not String.IsNullOrEmpty(Router.interface(i).ip_Address)) AndAlso
                (IPv4Address.IsValidAddress(Router.interface(i).ip_Address)) Then
                Dim interfaceNetwork As New IPv4Subnet(Router.interface(i).ip_Address, CInt(Router.interface(i).ip_address_slash))
                Dim packetNetwork As New IPv4Subnet(peer, CInt(Router.interface(i).ip_address_slash))
                If (packetNetwork.ToString = interfaceNetwork.ToString) Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function
#End Region

#Region "IPv4 General Network Stack Processing"


    ''' <summary>
    ''' Turns a protocol DataPacket into the engine's packet_type labelled as IP carrying BGP,
    ''' copying destination, TTL and, when present, source, and keeps the original in protocolPacket
    ''' before routing it. This is the handler wired to every wrapper returned by the interface
    ''' lookups.
    ''' </summary>
    Private Sub SendPacket(ByVal packet As DataPacket) Implements DeviceBase.SendPacket
        Dim packetIp As New packet_type
        packetIp.Initialize()

        packetIp.layer3_protocol = "IP"
        packetIp.layer4_protocol = "BGP"
        packetIp.ip_dest_address = packet.Destination.ToString
        packetIp.ttl = CShort(packet.TimeToLive)
        packetIp.protocolPacket = packet
        If packet.Source IsNot Nothing Then
            packetIp.ip_source_address = packet.Source.ToString
        End If
        ip_route_packet(packetIp)
    End Sub

    ''' <summary>
    ''' Returns Nothing both when no interface has this exact pretty name and when the named
    ''' interface has an empty or invalid address.
    ''' </summary>
    Private Function GetIPv4SourceAddress(ByVal interfaceName As String) As IPv4Address Implements DeviceBase.GetIPv4SourceAddress
        Dim i As Integer
        For i = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If Router.interface(i).interface_name_pretty = interfaceName Then Exit For
        Next
        If (i > (Router.number_of_interfaces + Router.number_of_Created_Interfaces)) Then Return Nothing
        If (Not String.IsNullOrEmpty(Router.interface(i).ip_Address)) AndAlso
            (IPv4Address.IsValidAddress(Router.interface(i).ip_Address)) Then
            Return New IPv4Address(Router.interface(i).ip_Address)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Chooses the lowest address, by IPv4Address ordering, among up loopbacks, falling back to the
    ''' lowest among up interfaces that are neither loopback nor IPV6, and returns Nothing when
    ''' neither set has a candidate. line_state is compared case-insensitively and protocol_state is
    ''' not consulted.
    ''' </summary>
    Public Function GetRouterID() As IPv4Address Implements DeviceBase.GetRouterID
        'Loopback address in up/up state
        Dim loopbackAddresses As New List(Of IPv4Address)
        ' This pass starts at index number_of_interfaces, the last physical slot, and runs through
        ' all created interfaces.
        For counter As Integer = Router.number_of_interfaces To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If Router.interface(counter).interface_type = "LOOPBACK" Then
                If Not String.IsNullOrEmpty(Router.interface(counter).ip_Address) AndAlso
                   UCase(Router.interface(counter).line_state) = "UP" Then
                    loopbackAddresses.Add(New IPv4Address(Router.interface(counter).ip_Address))
                End If
            End If
        Next
        Dim selectedAddress As IPv4Address = Nothing
        If loopbackAddresses.Count > 0 Then
            loopbackAddresses.Sort()
            selectedAddress = loopbackAddresses.Item(0)
        End If

        'Any other address in up/up state.

        If selectedAddress Is Nothing Then
            ' The same list is reused to gather the fallback candidates.
            loopbackAddresses.Clear()
            For counter As Integer = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
                ' This pass covers every interface index from 1.
                If (Router.interface(counter).interface_type = "LOOPBACK") OrElse (Router.interface(counter).interface_type = "IPV6") Then Continue For
                If Not String.IsNullOrEmpty(Router.interface(counter).ip_Address) AndAlso
                   UCase(Router.interface(counter).line_state) = "UP" Then
                    loopbackAddresses.Add(New IPv4Address(Router.interface(counter).ip_Address))
                End If
            Next
            If loopbackAddresses.Count > 0 Then
                loopbackAddresses.Sort()
                selectedAddress = loopbackAddresses.Item(0)
            End If
        End If


        ' Return the choice
        Return selectedAddress

    End Function

#End Region

#Region "Interfaces"
    Private Event InterfaceLineProtocolChanged As EventHandler(Of InterfaceProtocolStateEventArgs) Implements IInterfaceStateNotifier.InterfaceProtocolStateChanged
    Friend Event InterfaceAddressChanged As EventHandler(Of InterfaceAddressEventArgs) Implements DeviceBase.InterfaceAddressChanged
    Private Sub OnInterfaceLineProtocolChanged(interfaceName As String, oldState As InterfaceProtocolState, newState As InterfaceProtocolState)
        RaiseEvent InterfaceLineProtocolChanged(Me, New InterfaceProtocolStateEventArgs With {.InterfaceName = interfaceName, .OldState = oldState, .NewState = newState})
    End Sub
    Private Sub OnInterfaceAddressChanged(interfaceName As String, oldAddress As IPv4Address, newAddress As IPv4Address)
        RaiseEvent InterfaceAddressChanged(Me, New InterfaceAddressEventArgs With {.InterfaceName = interfaceName, .OldAddress = oldAddress, .NewAddress = newAddress})
    End Sub


    ''' <summary>
    ''' The name must match and the address must be non-empty on the same interface, so a named
    ''' interface without an address returns Nothing.
    ''' </summary>
    Friend Function GetInterfaceAddress(interfaceName As String) As IPv4Address Implements IInterfaceInfoProvider.GetInterfaceAddress
        Dim i As Integer
        For i = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If Router.interface(i).interface_name_pretty = interfaceName AndAlso Not String.IsNullOrEmpty(Router.interface(i).ip_Address) Then Exit For
        Next
        If (i > (Router.number_of_interfaces + Router.number_of_Created_Interfaces)) Then
            Return Nothing
        End If
        Return New IPv4Address(Router.interface(i).ip_Address)
    End Function

    ''' <summary>
    ''' Same search rule as GetInterfaceAddress, applied to subnet_mask.
    ''' </summary>
    Friend Function GetInterfaceMask(interfaceName As String) As IPv4Mask Implements IInterfaceInfoProvider.GetInterfaceMask
        Dim i As Integer
        For i = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If Router.interface(i).interface_name_pretty = interfaceName AndAlso Not String.IsNullOrEmpty(Router.interface(i).subnet_mask) Then Exit For
        Next
        If (i > (Router.number_of_interfaces + Router.number_of_Created_Interfaces)) Then
            Return Nothing
        End If
        Return New IPv4Mask(Router.interface(i).subnet_mask)
    End Function

    ''' <summary>
    ''' protocol_state is compared case-insensitively with up, and names come back in index order.
    ''' </summary>
    Friend Function GetProtocolUpInterfaces() As IEnumerable(Of String) Implements IInterfaceInfoProvider.GetProtocolUpInterfaces
        Dim interfacesListOfName As New List(Of String)
        For counter As Integer = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If LCase(Router.interface(counter).protocol_state) = "up" Then
                interfacesListOfName.Add(Router.interface(counter).interface_name_pretty)
            End If
        Next
        Return interfacesListOfName
    End Function

    ''' <summary>
    ''' Any protocol_state other than up, in any letter case, reports Down.
    ''' </summary>
    Friend Function GetInterfaceProtocolState(interfaceName As String) As InterfaceProtocolState Implements IInterfaceInfoProvider.GetInterfaceProtocolState
        Dim i As Integer
        For i = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If Router.interface(i).interface_name_pretty = interfaceName Then Exit For
        Next
        If (i > (Router.number_of_interfaces + Router.number_of_Created_Interfaces)) Then
            Return Nothing
        End If
        If LCase(Router.interface(i).protocol_state) = "up" Then
            Return InterfaceProtocolState.Up
        Else
            Return InterfaceProtocolState.Down
        End If
    End Function
#End Region

#Region "Routing Related"

    ''' <summary>
    ''' Returns the address on the interface that route is learnt via
    ''' </summary>
    ''' <param name="address"></param>
    ''' <returns></returns>
    Public Function GetLocalSourceAddressForDestinationAddress(address As IPv4Address) As IPv4Address Implements DeviceBase.GetLocalSourceAddressForDestinationAddress
        Dim recursiveLookupResult As routing_table_mail_type?
        Dim outgoingInterface As Integer
        recursiveLookupResult = RecursiveRouteLookup(address.ToString)
        If recursiveLookupResult.HasValue Then
            outgoingInterface = recursiveLookupResult.Value.outgoing_interface_number
            Return New IPv4Address(Router.interface(outgoingInterface).ip_Address)
        Else
            'no route found, i.e. packet is likely going to be dropped at this point by the stack
            Return New IPv4Address("0.0.0.0")
        End If
    End Function

    ''' <summary>
    ''' Stamps the packet's source with the current Krang_Time, adding it if new, then removes every
    ''' source whose stamp plus 240 is less than Krang_Time. For example, a source last seen at 100
    ''' is dropped on the first call after Krang_Time passes 340.
    ''' </summary>
    Private Sub UpdateRipRouterInformationSources(ByRef targetRouter As router_type, packet As packet_type)
        If Not String.IsNullOrEmpty(packet.ip_source_address) Then
            If (targetRouter.rtr.rip_router_information_sources.ContainsKey(packet.ip_source_address)) Then
                targetRouter.rtr.rip_router_information_sources(packet.ip_source_address) = CInt(Krang_Time)
            Else
                targetRouter.rtr.rip_router_information_sources.Add(packet.ip_source_address, CInt(Krang_Time))
            End If
        End If

        If targetRouter.rtr.rip_router_information_sources.Count > 0 Then
            ' Keys are copied first because removing entries while enumerating the dictionary's
            ' own key collection would throw.
            Dim list As IEnumerable(Of String) = New List(Of String)(targetRouter.rtr.rip_router_information_sources.Keys)
            For Each key In list
                If targetRouter.rtr.rip_router_information_sources(key) + 240 < Krang_Time Then
                    targetRouter.rtr.rip_router_information_sources.Remove(key)
                End If
            Next
        End If
    End Sub

    'Expose reachable networks
    Public Function GetReachableNetworks() As IEnumerable(Of IPv4Subnet)
        ' Lists the installed routes in ip_routes, not the candidates in ip_routes_possible,
        ' converting each stored Mask to a prefix length through Return_Subnet_Slash.
        Dim value As New List(Of IPv4Subnet)
        For counter As Integer = 1 To Router.ip_routes_number_of
            value.Add(New IPv4Subnet(Router.ip_routes(counter).route, ip_routines.Return_Subnet_Slash(Router.ip_routes(counter).Mask)))
        Next
        Return value

    End Function


    Friend Event RouteTableChanged As EventHandler(Of RouteTableChangedEventArgs)
    ''' <summary>
    ''' oldRoutes is published as WithdrawnRoutes and newRoutes as NewRoutes.
    ''' </summary>
    Friend Sub OnRouteTableChanged(newRoutes As System.Collections.IList, oldRoutes As System.Collections.IList)
        RaiseEvent RouteTableChanged(Me, New RouteTableChangedEventArgs With {.NewRoutes = newRoutes, .WithdrawnRoutes = oldRoutes})
    End Sub

#End Region

#Region "BBA Groups"
    Private Event IPv4AddressPools_CollectionChanged As EventHandler(Of NotifyCollectionChangedEventArgs) Implements INotifyAddressPools.CollectionChanged

    Friend ReadOnly Property AddressPools As IEnumerable(Of IPv4AddressPool) Implements IAddressPoolSource.AddressPools
        Get
            Return Router.IPv4LocalPools
        End Get
    End Property

    Private Event VirtualTemplates_CollectionChanged1 As EventHandler(Of NotifyCollectionChangedEventArgs) Implements Ui.INotifyChanges.CollectionChanged
    Friend ReadOnly Property VirtualTemplates As IEnumerable(Of int_type) Implements IAaaEvents.VirtualTemplates
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Acts only on an existing, non-terminated session. A server-side session still in NoSession
    ''' moves to PadSent and gets a virtual-access subinterface on the first BBA interface, numbered
    ''' with the first free subinterface id, brought up/up and given the virtual template's address
    ''' and mask. For example, va_number 1 and free id 3 create Virtual-Access1.3.
    ''' </summary>
    Private Sub ProcessPadhPacket(interfaceIndex As Integer, ByRef padhPacket As packet_type)
        Dim session As PppoeSession = RouterInterfaceQueries.FindSessionById(Me.Router.BbaSessions, padhPacket.pppoe_session_id)
        If session Is Nothing Then Exit Sub
        If session.State = PppoeSession.SessionState.Terminated Then Exit Sub

        'PADH Processing should only be triggered on these packets if we do not have a PPP session yet.
        'i.e. if we do not have a session, and the session state is null (no PADI sent)
        If (session.State = PppoeSession.SessionState.NoSession) AndAlso (session.Role = PppoeSession.SessionRole.Server) Then
            ' The state changes before the interface is built, so the PadSent check below also
            ' runs on this call.
            session.State = PppoeSession.SessionState.PadSent
            Dim hostInterface As Integer = RouterInterfaceQueries.FindFirstBbaInterface(Me.Router)


            Dim id As Integer = RouterInterfaceQueries.FindFreeSubinterfaceNumber(Me.Router, hostInterface)
            create_virtual_access_interface(Me.Router, String.Format("{0}.{1}", Router.interface(hostInterface).va_number, id))

            ' The new interface is found again by its full name to get its index in
            ' Router.interface.
            Dim vInterfaceIndex = FindInterfaceIndexByName(Me.Router, String.Format("Virtual-Access{0}.{1}", Router.interface(hostInterface).va_number, id))
            session.LocalVirtualAccess = Router.interface(vInterfaceIndex)
            Router.interface(vInterfaceIndex).protocol_state = "up"
            Router.interface(vInterfaceIndex).line_state = "up"
            ip_address_set_interface(Router, vInterfaceIndex, session.LocalVirtualTemplate.ip_Address, session.LocalVirtualTemplate.subnet_mask)
        End If
        ' Any PadSent session, new or existing, records the current Krang_Time as its last hello.
        If session.State = PppoeSession.SessionState.PadSent Then
            session.LastHelloReceived = Krang_Time
        End If
    End Sub
#End Region

End Class
End Namespace
