Imports AccessLists
Imports Api
Imports Bgp
Imports BgpAttributes
Imports BgpRib
Imports RouteLookup
Imports Routing2

Namespace Routing.Bgp
''' <summary>
''' The BGP process of one router ("router bgp AS"). It holds the network statements and the
''' neighbors, keeps every path they yield in one table ordered by the best-path rules, marks the
''' first path of each prefix best, and reports changes of the best paths to the device routing
''' table (LocalRouteTableChanged) and to every peer for advertisement (outbound table changes).
''' </summary>
Friend NotInheritable Class BgpInstance
    Inherits AccessLists.BgpProcess
    Implements IBgpProcess, IBgpInstance, IBgpRouteTable, BgpPathHost

    ''' <summary>Weight of a locally originated path.</summary>
    Private Const LocalWeight As Integer = 32768

    Private ReadOnly _paths As RouteMapFirstTable
    Private ReadOnly _bestPaths As New Dictionary(Of String, BgpPath)
    Private ReadOnly _injected As New List(Of BgpPath)
    Private ReadOnly _networks As New List(Of NetworkKey)
    Private _logNeighborChanges As AdminState = AdminState.Enabled
    Private _tableVersion As Integer = 1

    Public Sub New(ByVal autonomousSystem As String, ByVal device As DeviceBase)
        MyBase.New(autonomousSystem, device)
        _paths = New RouteMapFirstTable(New BgpPathComparer(Me))
    End Sub

    Public Overrides Function GetOutputBuilderFactory() As IRouteLookup
        Return New CommandFactory(Me)
    End Function

    Public ReadOnly Property Equipment() As DeviceBase
        Get
            Return _systemProvider
        End Get
    End Property

    Public ReadOnly Property LocalAS() As Integer Implements BgpPathHost.LocalAS
        Get
            Return CInt(Identifier)
        End Get
    End Property

    Public ReadOnly Property LocalRouterId() As nsEngine.IPv4Address Implements IBgpRouteTable.LocalRouterID, IBgpProcess.RouterID
        Get
            Return RouterId
        End Get
    End Property

    Private ReadOnly Property LocalRouterIdText() As String Implements IBgpInstance.LocalRouterID
        Get
            If RouterId Is Nothing Then Return "0.0.0.0"
            Return RouterId.ToString()
        End Get
    End Property

    Private ReadOnly Property IBgpInstance_LocalAS() As Integer Implements IBgpInstance.LocalAS
        Get
            Return LocalAS
        End Get
    End Property

    ''' <summary>Goes up by one with every change of the best paths.</summary>
    Public ReadOnly Property TableVersion() As Integer Implements IBgpInstance.TableVersion, IBgpRouteTable.TableVersion
        Get
            Return _tableVersion
        End Get
    End Property

    Public ReadOnly Property LogNeighborChanges() As AdminState Implements IBgpProcess.LogNeighborChanges
        Get
            Return _logNeighborChanges
        End Get
    End Property

    Public Sub SetLogNeighborChanges(ByVal value As AdminState)
        _logNeighborChanges = value
    End Sub

    Private ReadOnly Property ConfiguredDefaultLocalPreference() As Integer? Implements IBgpProcess.ConfiguredDefaultLocalPreference
        Get
            Return _defaultLocalPreference
        End Get
    End Property

    Private ReadOnly Property NeighborConfigs() As IEnumerable(Of INeighborConfig) Implements IBgpProcess.Peers
        Get
            Return _peers.OfType(Of INeighborConfig)()
        End Get
    End Property

    Private ReadOnly Property Networks() As IEnumerable(Of INetworkStatement) Implements IBgpProcess.Networks
        Get
            Return _networks.Cast(Of INetworkStatement)()
        End Get
    End Property

    Private ReadOnly Property Neighbors() As IEnumerable(Of IBgpNeighborStatistics) Implements IBgpInstance.Neighbors
        Get
            Return _peers.OfType(Of IBgpNeighborStatistics)()
        End Get
    End Property

    Public ReadOnly Property Sessions() As IEnumerable(Of IBgpSession)
        Get
            Return _peers.OfType(Of IBgpSession)()
        End Get
    End Property

    Public Function FindPeer(ByVal address As nsEngine.IPv4Address) As BgpPeer
        Return FindPeerByIdentifier(_peers, address.ToString())
    End Function

    ''' <summary>
    ''' "network A mask M": originates a local path for the prefix. A repeated statement does nothing.
    ''' </summary>
    Public Sub AddNetwork(ByVal address As nsEngine.IPv4Address, ByVal mask As nsEngine.IPv4Mask)
        Dim key As New NetworkKey(address, mask)
        If _networks.Contains(key) Then Return
        _networks.Add(key)
        Dim path As New BgpPath(address, mask)
        path.NextHop = New nsEngine.IPv4Address("0.0.0.0")
        path.Weight = LocalWeight
        path.LocalPreference = EffectiveLocalPreference
        path.Origin = BgpOrigin.Igp
        path.Age = DateTime.Now
        path.StatusCodes.Add(BgpStatusCode.Valid)
        _paths.Add(path)
        UpdateBestPaths()
    End Sub

    Public Sub RemoveNetwork(ByVal address As nsEngine.IPv4Address, ByVal mask As nsEngine.IPv4Mask)
        Dim key As New NetworkKey(address, mask)
        If Not _networks.Remove(key) Then Return
        Dim masked As String = mask.GetMaskedAddress(address).ToString()
        Dim local As List(Of BgpPath) = _paths.Where(Function(p) p.LearnedFromPeer Is Nothing AndAlso p.Destination.ToString() = masked AndAlso p.Mask.ToString() = mask.ToString()).ToList()
        _paths.Remove(local)
        UpdateBestPaths()
    End Sub

    ''' <summary>
    ''' Prefers the path whose next hop is this router or a directly connected neighbor.
    ''' </summary>
    Public Function FindIgpNeighborDistanceForRoute(ByVal path As BgpPath) As Integer Implements BgpPathHost.FindIgpNeighborDistanceForRoute
        If path.NextHop Is Nothing OrElse path.NextHop.ToString() = "0.0.0.0" Then Return 0
        If _systemProvider.IsPeerDirectlyConnected(path.NextHop) Then Return 0
        Return 1
    End Function

    ''' <summary>
    ''' The best paths that came from the neighbor at the address, in the order they were installed.
    ''' </summary>
    Public Function GetInjectedRoutesChronologically(ByVal neighbor As nsEngine.IPv4Address) As IEnumerable(Of IBgpRoute)
        Return _injected.Where(Function(p) p.LearnedFromPeer IsNot Nothing AndAlso p.LearnedFromPeer.Neighbor.ToString() = neighbor.ToString()).Cast(Of IBgpRoute)().ToList()
    End Function

    Private Function GetRoutes() As IEnumerable(Of IBgpRoute) Implements IBgpRouteTable.GetRoutes
        Return _paths.Cast(Of IBgpRoute)().ToList()
    End Function

    Private Function GetRoutesByAddress(ByVal address As nsEngine.IPv4Address) As IEnumerable(Of IBgpRoute) Implements IBgpRouteTable.GetRoutesByAddress
        Return _paths.Where(Function(p) p.Mask.GetMaskedAddress(address).ToString() = p.Destination.ToString()).Cast(Of IBgpRoute)().ToList()
    End Function

    Protected Overrides Sub OnPeerAdded(ByVal peer As AccessLists.BgpPeer)
        Dim neighbor As BgpPeer = TryCast(peer, BgpPeer)
        If neighbor IsNot Nothing Then
            AddHandler DirectCast(neighbor.InboundTable, IRouteTableNotifier).RouteTableChanged, AddressOf InboundTableChanged
            ' A new neighbor is offered every current best path.
            If _bestPaths.Count > 0 Then neighbor.OnOutboundRoutesChanged(New RouteTableChangedEventArgs With {.NewRoutes = _bestPaths.Values.ToList(), .WithdrawnRoutes = New List(Of BgpPath)})
        End If
        MyBase.OnPeerAdded(peer)
    End Sub

    Protected Overrides Sub OnPeerRemoved(ByVal peer As AccessLists.BgpPeer)
        Dim neighbor As BgpPeer = TryCast(peer, BgpPeer)
        If neighbor IsNot Nothing Then
            RemoveHandler DirectCast(neighbor.InboundTable, IRouteTableNotifier).RouteTableChanged, AddressOf InboundTableChanged
            _paths.Remove(_paths.Where(Function(p) p.LearnedFromPeer Is neighbor).ToList())
            UpdateBestPaths()
        End If
        MyBase.OnPeerRemoved(peer)
    End Sub

    Protected Overrides Sub OnDefaultLocalPreferenceChanged()
        For Each path As BgpPath In _paths.Where(Function(p) p.LearnedFromPeer Is Nothing)
            path.LocalPreference = EffectiveLocalPreference
        Next
        MyBase.OnDefaultLocalPreferenceChanged()
    End Sub

    ''' <summary>
    ''' A neighbor's accepted paths changed: the same paths join or leave the process table.
    ''' </summary>
    Private Sub InboundTableChanged(ByVal sender As Object, ByVal e As RouteTableChangedEventArgs)
        If e.WithdrawnRoutes IsNot Nothing AndAlso e.WithdrawnRoutes.Count > 0 Then
            Dim gone As New List(Of BgpPath)
            For Each withdrawn As BgpPath In e.WithdrawnRoutes
                gone.AddRange(_paths.Where(Function(p) p.Equals(withdrawn)))
            Next
            _paths.Remove(gone)
        End If
        If e.NewRoutes IsNot Nothing AndAlso e.NewRoutes.Count > 0 Then
            _paths.Add(e.NewRoutes.Cast(Of BgpPath)().ToList())
        End If
        UpdateBestPaths()
    End Sub

    ''' <summary>
    ''' Takes the first path of each prefix as best, marks it, and reports the best paths that
    ''' came and went to the device and the peers.
    ''' </summary>
    Private Sub UpdateBestPaths()
        Dim current As New Dictionary(Of String, BgpPath)
        For Each path As BgpPath In _paths
            Dim key As String = path.Destination.ToString() & "/" & path.Mask.ToString()
            If Not current.ContainsKey(key) Then current.Add(key, path)
        Next
        For Each path As BgpPath In _paths
            path.StatusCodes.Remove(BgpStatusCode.Best)
            If Not path.StatusCodes.Contains(BgpStatusCode.Valid) Then path.StatusCodes.Add(BgpStatusCode.Valid)
        Next
        For Each path As BgpPath In current.Values
            path.StatusCodes.Add(BgpStatusCode.Best)
        Next

        Dim withdrawn As New List(Of BgpPath)
        For Each pair In _bestPaths
            Dim now As BgpPath = Nothing
            If Not current.TryGetValue(pair.Key, now) OrElse now IsNot pair.Value Then withdrawn.Add(pair.Value)
        Next
        Dim added As New List(Of BgpPath)
        For Each pair In current
            Dim before As BgpPath = Nothing
            If Not _bestPaths.TryGetValue(pair.Key, before) OrElse before IsNot pair.Value Then added.Add(pair.Value)
        Next
        If withdrawn.Count = 0 AndAlso added.Count = 0 Then Return

        _bestPaths.Clear()
        For Each pair In current
            _bestPaths.Add(pair.Key, pair.Value)
        Next
        For Each path As BgpPath In withdrawn
            _injected.Remove(path)
        Next
        _injected.AddRange(added)
        _tableVersion += 1

        OnLocalRouteTableChanged(added, withdrawn)
        For Each peer As BgpPeer In _peers.OfType(Of BgpPeer)()
            ' A peer is not sent back the paths it advertised itself.
            Dim toPeer As List(Of BgpPath) = added.Where(Function(p) p.LearnedFromPeer IsNot peer).ToList()
            Dim fromPeer As List(Of BgpPath) = withdrawn.Where(Function(p) p.LearnedFromPeer IsNot peer).ToList()
            If toPeer.Count > 0 OrElse fromPeer.Count > 0 Then
                peer.OnOutboundRoutesChanged(New RouteTableChangedEventArgs With {.NewRoutes = toPeer, .WithdrawnRoutes = fromPeer})
            End If
        Next
    End Sub

End Class
End Namespace
