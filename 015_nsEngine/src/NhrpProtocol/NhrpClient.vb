' Runs the client side of NHRP on one tunnel interface. Configuration messages keep static NBMA
' mappings and multicast targets, and each mapping also gets a /32 entry in NextHopCache. Incoming
' NHRP messages enter through Forward, which dispatches those addressed to the tunnel address and
' relays the rest. A data packet triggers a traffic indication back to its sender. A received
' indication adds a pending server, and that server's retries send resolution requests through the
' first configured server until a reply moves it to the resolved list. Sending is skipped while
' CurrentTime is 0.
Imports nsEngine
Imports Api
Imports Nhrp
Imports Forwarding

Namespace NhrpProtocol

    ''' <summary>
    ''' Implements a NHRP (Next Hop Resolution Protocol) client.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class NhrpClient
        Inherits NtpDeviceBase
        Implements IMessageHandler(Of InterfaceBinderBase), INextHopNotifier, INhrpDataSource

#Region "Data Members"

        ''' <summary>
        ''' The interface to which this client is attached.
        ''' </summary>
        ''' <remarks></remarks>
        Private _NhrpInterface As NhrpInterface2

        ''' <summary>
        ''' Contains the configured NBMA mappings.
        ''' </summary>
        ''' <remarks></remarks>
        Private _Mappings As List(Of NbmaMapping)

        ''' <summary>
        ''' Contains the configured multicast targets.
        ''' </summary>
        ''' <remarks></remarks>
        Private _MulticastTargets As List(Of MulticastTarget)

        ''' <summary>
        ''' Contains the servers that have not yet answered a resolution request.
        ''' </summary>
        ''' <remarks></remarks>
        Private _PendingServers As List(Of NhsAddressedServer)

        ''' <summary>
        ''' Contains the servers that have answered a resolution request.
        ''' </summary>
        ''' <remarks></remarks>
        Private _ResolvedServers As List(Of NhsAddressedServer)

#End Region

#Region "Constructors"

        Public Sub New(ByVal nhrpInterface As NhrpInterface2)
            MyBase.New(nhrpInterface)

            _Mappings = New List(Of NbmaMapping)

            _MulticastTargets = New List(Of MulticastTarget)

            _PendingServers = New List(Of NhsAddressedServer)

            _ResolvedServers = New List(Of NhsAddressedServer)

            _NhrpInterface = nhrpInterface

        End Sub

#End Region

#Region "Methods"

        Public Sub EnsureNextHop(ByVal address As IPv4Address)

            Dim entry As CacheEntry = CacheEntryLookup.FindByNextHop(NextHopCache, address)

            If entry IsNot Nothing Then
                entry.StartKeepAlive()
            Else
                Dim interfaceName As String = _NhrpInterface.InterfaceName
                entry = New CacheEntry(interfaceName, _
                   New IPv4Subnet(address, New IPv4Mask(32)), address, New IPv4Address("0.0.0.0"))

                NextHopCache.AddNextHop(entry)
            End If

        End Sub

        Protected Overrides Sub OnStarted(ByVal e As System.EventArgs)
            MyBase.OnStarted(e)
        End Sub

        Protected Overrides Sub OnStopped(ByVal e As System.EventArgs)
            MyBase.OnStopped(e)
        End Sub

        ''' <summary>
        ''' Ignores other message types. Mapping must be set, because its DestinationAddress is read
        ''' before Negated. The cases are: negated and known deletes; new and unknown adds; new and
        ''' known replaces the stored NBMA address; negated and unknown does nothing.
        ''' </summary>
        Public Overrides Sub ProcessConfigChange(ByVal e As NegatableFlag)

            If e IsNot Nothing Then
                Dim message As CacheEntryMessage = TryCast(e, CacheEntryMessage)

                If message IsNot Nothing Then
                    Dim mapping As NbmaMapping = NbmaLookup.FindMappingByDestination(_Mappings, message.Mapping.DestinationAddress)

                    If message.Negated AndAlso mapping IsNot Nothing Then
                        DeleteMapping(mapping)
                    ElseIf Not message.Negated AndAlso mapping Is Nothing Then
                        AddMapping(message.Mapping)
                    ElseIf Not message.Negated Then
                        ' Only the stored mapping object changes here; no cache entry is rebuilt.
                        mapping.NbmaAddress = message.Mapping.NbmaAddress
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' The cache entry maps the destination, as a /32 subnet, to the mapping's NBMA address;
        ''' adding it raises the table's NextHopAdded.
        ''' </summary>
        Private Sub AddMapping(ByVal mapping As NbmaMapping)
            _Mappings.Add(mapping)

            Dim interfaceName As String = _NhrpInterface.InterfaceName
            Dim entry As CacheEntry
            entry = New CacheEntry(interfaceName, _
               New IPv4Subnet(mapping.DestinationAddress, New IPv4Mask(32)), mapping.DestinationAddress, mapping.NbmaAddress)

            NextHopCache.AddNextHop(entry)
        End Sub

        ''' <summary>
        ''' When a matching cache entry exists, removing it raises NextHopRemoved; otherwise only
        ''' the mapping is dropped.
        ''' </summary>
        Private Sub DeleteMapping(ByVal mapping As NbmaMapping)
            _Mappings.Remove(mapping)

            Dim entry As CacheEntry = CacheEntryLookup.FindByNextHop(NextHopCache, mapping.DestinationAddress)

            If entry IsNot Nothing Then
                NextHopCache.RemoveNextHop(entry)
            End If
        End Sub

        ''' <summary>
        ''' Targets are matched by NBMA address. A non-negated message for a known target, or a
        ''' negated one for an unknown target, leaves the list unchanged.
        ''' </summary>
        Public Overrides Sub ProcessStateChange(ByVal e As NegatableFlag)

            If e IsNot Nothing Then
                Dim message As RouteEntryMessage = TryCast(e, RouteEntryMessage)

                If message IsNot Nothing Then
                    Dim target As MulticastTarget = NbmaLookup.FindMulticastTarget(_MulticastTargets, message.Mapping.NbmaAddress)

                    If message.Negated AndAlso target IsNot Nothing Then
                        _MulticastTargets.Remove(target)
                    ElseIf Not message.Negated AndAlso target Is Nothing Then
                        _MulticastTargets.Add(message.Mapping)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Ignores input that is not an NhsServerMessage. A negated message is rebuilt around the
        ''' registered server with the same address, so the base class receives that instance rather
        ''' than the incoming one. A non-negated message for an address already registered is
        ''' dropped, which prevents a duplicate.
        ''' </summary>
        Public Overrides Sub UpdateNextHop(ByVal e As NegatableFlag)

            Dim message As NhsServerMessage
            Dim serverMessage As NhsServerMessage = TryCast(e, NhsServerMessage)
            If serverMessage Is Nothing Then
                Return
            End If
            Dim server As NhsAddressedServer = DirectCast(serverMessage.Server, NhsAddressedServer)

            If serverMessage IsNot Nothing AndAlso serverMessage.Negated Then
                server = NhsServerLookup.FindServer(NextHopServers, server.Address)
                message = New NhsServerMessage(server)
                message.Negated = True
            Else
                server = NhsServerLookup.FindServer(NextHopServers, server.Address)
                If server IsNot Nothing Then
                    Return
                End If
                message = DirectCast(e, NhsServerMessage)
            End If

            MyBase.UpdateNextHop(message)

        End Sub

        ''' <summary>
        ''' When a static mapping exists for the server's address, this registers with that server.
        ''' It then starts the server's retry cycle even if no mapping was found.
        ''' </summary>
        Protected Overrides Sub ProcessNextHop(ByVal e As NhsServer)

            Dim server As NhsAddressedServer = DirectCast(e, NhsAddressedServer)

            If CurrentTime <> 0 Then
                Dim mapping As NbmaMapping = NbmaLookup.FindMappingByDestination(_Mappings, server.Address)

                If mapping IsNot Nothing Then
                    Dim request As New ResolutionRequest()
                    request.RequestType = NhrpPacketType.RegistrationRequest
                    request.HoldingTime = HoldTime
                    request.Destination = server.Address
                    request.Source = _NhrpInterface.TunnelAddress
                    request.SourceNbmaAddress = _NhrpInterface.SourceNbmaAddress

                    ' Sent straight to the server's own address, unlike resolution requests, which
                    ' travel through the first configured server.
                    _NhrpInterface.ForwardOutbound(request, server.Address)
                End If

                e.Start()
            End If

        End Sub

        ''' <summary>
        ''' Servers are matched on the reply's ClientProtocolAddress. A cache entry for that address
        ''' is refreshed when there is one.
        ''' </summary>
        Private Sub HandleRegistrationReply(ByVal e As ResolutionRequest)

            If CurrentTime <> 0 Then
                Dim entry As CacheEntry
                Dim server As NhsAddressedServer = NhsServerLookup.FindServer(NextHopServers, e.ClientProtocolAddress)

                If server IsNot Nothing Then
                    ' Acknowledge ends this server's retries; the server stays in NextHopServers.
                    server.Acknowledge()

                    entry = CacheEntryLookup.FindByNextHop(NextHopCache, e.ClientProtocolAddress)
                    If entry IsNot Nothing Then
                        entry.MarkRefreshed()
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Fires on the retry timer's thread for each attempt. The resend leaves the retry schedule
        ''' alone, because Start does nothing while the server is active.
        ''' </summary>
        Private Sub Server_AttemptMade(ByVal sender As Object, ByVal e As RetryEventArgs)

            Dim server As NhsServer = TryCast(sender, NhsServer)

            If server IsNot Nothing Then
                SendResolutionRequest(DirectCast(server, NhsAddressedServer))
            End If

        End Sub

        Private Sub SendResolutionRequest(ByVal server As NhsAddressedServer)

            If CurrentTime <> 0 Then
                Dim nextHopAddress As IPv4Address = GetFirstServerAddress(server.Address)
                Dim mapping As NbmaMapping = NbmaLookup.FindMappingByDestination(_Mappings, nextHopAddress)

                If mapping IsNot Nothing Then
                    Dim request As New ResolutionRequest()
                    request.RequestType = NhrpPacketType.ResolutionRequest
                    request.HoldingTime = HoldTime
                    request.Destination = server.Address
                    request.Source = _NhrpInterface.TunnelAddress
                    request.SourceNbmaAddress = _NhrpInterface.SourceNbmaAddress

                    _NhrpInterface.ForwardOutbound(request, nextHopAddress)
                End If

                ' On the first call this arms the retries; when called from AttemptMade it has no
                ' effect.
                server.Start()
            End If

        End Sub

        ''' <summary>
        ''' Only servers that are still pending are matched, so a repeated reply for an already
        ''' resolved address changes nothing.
        ''' </summary>
        Private Sub HandleResolutionReply(ByVal e As ResolutionRequest)

            If CurrentTime <> 0 Then
                Dim entry As CacheEntry
                Dim server As NhsAddressedServer = NhsServerLookup.FindServer(_PendingServers, e.ClientProtocolAddress)

                If server IsNot Nothing Then
                    server.Acknowledge()

                    entry = CacheEntryLookup.FindByNextHop(NextHopCache, e.ClientProtocolAddress)
                    If entry IsNot Nothing Then
                        entry.RefreshFromRequest(e, False)
                    End If

                    _PendingServers.Remove(server)
                    ' Moving the server to the resolved list makes GetCacheEntries report it and
                    ' lets HandleTrafficIndication recognise the address.
                    _ResolvedServers.Add(server)
                End If
            End If

        End Sub

        Protected Overrides Sub HandlePacket(ByVal e As InterfaceBinderBase)
            ' Anything other than a NetworkPacket throws InvalidCastException here.
            Dim packet As NetworkPacket = DirectCast(e, NetworkPacket)
            HandlePacket(packet)
        End Sub

        Private Overloads Sub HandlePacket(ByVal e As NetworkPacket)

            If CurrentTime <> 0 Then
                Dim request As New ResolutionRequest()
                request.RequestType = NhrpPacketType.TrafficIndication
                request.HoldingTime = HoldTime
                request.Destination = e.Source
                request.Source = _NhrpInterface.TunnelAddress
                request.SourceNbmaAddress = _NhrpInterface.SourceNbmaAddress
                request.ClientProtocolAddress = e.Destination

                _NhrpInterface.ForwardOutbound(request, e.Source)
            End If

        End Sub

        ''' <summary>
        ''' Gated on IsReady, not CurrentTime. Both the pending and resolved lists are checked for a
        ''' duplicate address; a resolved server whose cache entry is gone (expired, or cleared when
        ''' the interface went down) is dropped and resolved again.
        ''' </summary>
        Private Sub HandleTrafficIndication(ByVal e As ResolutionRequest)

            If IsReady Then
                Dim server As NhsAddressedServer = NhsServerLookup.FindServer(_PendingServers, e.ClientProtocolAddress)

                If server Is Nothing Then
                    server = NhsServerLookup.FindServer(_ResolvedServers, e.ClientProtocolAddress)
                    If server IsNot Nothing AndAlso CacheEntryLookup.FindByNextHop(NextHopCache, e.ClientProtocolAddress) Is Nothing Then
                        _ResolvedServers.Remove(server)
                        server = Nothing
                    End If
                End If

                If server Is Nothing Then
                    ' AddServer creates the cache entry and the pending server, then sends the
                    ' first request.
                    AddServer(e.ClientProtocolAddress)
                End If
            End If

        End Sub

#End Region

#Region "INhrpDataSource Implementation"

        ''' <summary>
        ''' Returns the live list, not a copy, so callers see later additions and removals.
        ''' </summary>
        Private Function GetMulticastTargets() As IEnumerable(Of MulticastTarget) Implements INhrpDataSource.GetMulticastTargets
            Return _MulticastTargets
        End Function

        ''' <summary>
        ''' Built fresh on each call from a snapshot of the cache, with each hop cast to CacheEntry.
        ''' When any server is resolved, it also adds an activated entry for the client's own tunnel
        ''' address that lists every resolved server address. That entry is never added to the
        ''' cache.
        ''' </summary>
        Private Function GetCacheEntries() As IEnumerable(Of CacheEntry) Implements INhrpDataSource.GetCacheEntries

            Dim entry As CacheEntry
            Dim entries As New List(Of CacheEntry)

            For Each hop As NextHop In NextHopCache
                entries.Add(DirectCast(hop, CacheEntry))
            Next

            If _ResolvedServers.Count > 0 Then
                Dim interfaceName As String = _NhrpInterface.InterfaceName
                entry = New CacheEntry(interfaceName, _
                   New IPv4Subnet(_NhrpInterface.TunnelAddress, New IPv4Mask(32)), _NhrpInterface.TunnelAddress, _NhrpInterface.SourceNbmaAddress)
                entry.Activate()

                For Each server As NhsAddressedServer In _ResolvedServers
                    entry.AddPendingRequest(server.Address)
                Next

                entries.Add(entry)
            End If

            Return entries

        End Function

        Private Function GetServerAddresses() As IEnumerable(Of IPv4Address) Implements INhrpDataSource.GetServers

            Dim addresses As New List(Of IPv4Address)

            For Each server As NhsAddressedServer In NextHopServers
                addresses.Add(server.Address)
            Next

            Return addresses

        End Function

        Private Function GetMappings() As IEnumerable(Of NbmaMapping) Implements INhrpDataSource.GetStaticMappings
            Return _Mappings
        End Function

#End Region

#Region "IMessageHandler Implementation"

        Public Sub Forward(ByVal e As InterfaceBinderBase) Implements IMessageHandler(Of InterfaceBinderBase).Forward

            Dim request As ResolutionRequest = DirectCast(e, ResolutionRequest)

            ' Addresses are compared by their string form. A request for the tunnel address with
            ' an unlisted type is dropped, and requests for any other address are relayed toward
            ' their Destination.
            If request.Destination.ToString() = _NhrpInterface.TunnelAddress.ToString() Then
                Select Case request.RequestType
                    Case NhrpPacketType.RegistrationRequest
                        HandleRegistrationRequest(DirectCast(e, ResolutionRequest))
                    Case NhrpPacketType.RegistrationReply
                        HandleRegistrationReply(DirectCast(e, ResolutionRequest))
                    Case NhrpPacketType.ResolutionRequest
                        HandleResolutionRequest(DirectCast(e, ResolutionRequest))
                    Case NhrpPacketType.ResolutionReply
                        HandleResolutionReply(DirectCast(e, ResolutionRequest))
                    Case NhrpPacketType.TrafficIndication
                        HandleTrafficIndication(DirectCast(e, ResolutionRequest))
                End Select
            Else
                _NhrpInterface.ForwardOutbound(e, request.Destination)
            End If

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Provides the name of the interface to which this client is attached.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetInterfaceName() As String
            Return _NhrpInterface.InterfaceName
        End Function

#End Region

#Region "INextHopNotifier Implementation"

        ''' <summary>
        ''' Each event backs two interface events, so subscribers to either name receive the same
        ''' notifications.
        ''' </summary>
        Private Event NextHopAdded As EventHandler(Of PeerEventArgs) Implements INextHopNotifier.NextHopAdded, INextHopNotifier.PeerAdded
        Private Event NextHopRemoved As EventHandler(Of PeerEventArgs) Implements INextHopNotifier.NextHopRemoved, INextHopNotifier.PeerRemoved

        Protected Overrides Sub OnCacheItemAdded(ByVal sender As Object, ByVal e As NextHopEventArgs)
            Dim args As New PeerEventArgs()
            ' The cast requires every hop in the cache to be a CacheEntry.
            args.Peer = DirectCast(e.NextHop, CacheEntry)

            RaiseEvent NextHopAdded(Me, args)
        End Sub

        Protected Overrides Sub OnCacheItemRemoved(ByVal sender As Object, ByVal e As NextHopEventArgs)
            Dim args As New PeerEventArgs()
            args.Peer = DirectCast(e.NextHop, CacheEntry)

            RaiseEvent NextHopRemoved(Me, args)
        End Sub

        Public ReadOnly Property Routes() As IEnumerable(Of IRouteInfo) Implements INextHopNotifier.Routes
            Get
                ' Returns the live multicast target list, typed as route information.
                Return _MulticastTargets
            End Get
        End Property

        ''' <summary>
        ''' Builds the NBMA address from the mapping of the first configured server; nothing is
        ''' added unless such a server and its mapping exist. The entry is marked Complete
        ''' before any reply arrives.
        ''' </summary>
        Public Sub AddServer(ByVal address As IPv4Address) Implements INextHopNotifier.AddServer

            Dim interfaceName As String = _NhrpInterface.InterfaceName
            Dim entry As CacheEntry
            Dim server As NhsAddressedServer

            Dim firstServerAddress As IPv4Address = GetFirstServerAddress(address)
            If firstServerAddress Is Nothing Then
                Return
            End If
            Dim mapping As NbmaMapping = NbmaLookup.FindMappingByDestination(_Mappings, firstServerAddress)
            If mapping Is Nothing Then
                Return
            End If

            entry = New CacheEntry(interfaceName, _
               New IPv4Subnet(address, New IPv4Mask(32)), address, _
               mapping.NbmaAddress)
            entry.SetEntryKind(EntryKind.Complete)

            ' The entry is added before the server is queued, so NextHopAdded subscribers see the
            ' address before any request leaves.
            NextHopCache.AddNextHop(entry)

            server = New NhsAddressedServer()
            server.Address = address
            AddHandler server.AttemptMade, AddressOf Server_AttemptMade

            ' This list is not locked; HandleTrafficIndication and HandleResolutionReply also
            ' change it.
            _PendingServers.Add(server)

            ' Sends the first request at once and arms the one-second retry timer.
            SendResolutionRequest(server)

        End Sub

        Public Function GetFirstServerAddress(ByVal address As IPv4Address) As IPv4Address Implements INextHopNotifier.GetFirstServerAddress

            Dim result As IPv4Address

            ' Count and First enumerate NextHopServers, which must hold NhsAddressedServer
            ' instances for the cast below.
            If NextHopServers.Count() > 0 Then
                Dim server As NhsAddressedServer = DirectCast(NextHopServers.First(), NhsAddressedServer)
                result = server.Address
            Else
                result = Nothing
            End If

            Return result

        End Function

#End Region

    End Class

End Namespace
