' Keeps BGP paths in a route table and ranks competing paths for the same prefix. PathTableBase
' holds three optional IAccessList filters, and RouteMapFirstTable and PrefixFirstTable run every
' added or removed batch through those filters, in opposite orders, before handing the surviving
' paths to the inherited RouteTable. BgpPath carries a masked prefix plus BGP attributes and
' exposes them through the IBgpRoute and IRouteAttributes interfaces. BgpPathComparer orders paths
' by destination and mask first, then by a best-path sequence in which the preferred path sorts
' first. NetworkKey pairs an address and mask with string-based equality so it can serve as a hash
' key.
Imports nsEngine

Namespace BgpRib
    Friend Class PathTableBase
        Inherits Routing2.RouteTable(Of IPv4Address, BgpPath)

        Private _pathComparer As IComparer(Of BgpPath)

        Public Sub New(ByVal pathComparer As IComparer(Of BgpPath))
            MyBase.New(pathComparer)
            Me._pathComparer = pathComparer
        End Sub

        ''' <summary>
        ''' All three filters start as Nothing, and a filter left as Nothing lets every path through
        ''' in FilterPaths, so a table with no filters set behaves like the plain base table.
        ''' </summary>
        Private _FilterList As IAccessList
        Public Property FilterList() As IAccessList
            Get
                Return Me._FilterList
            End Get
            Set(ByVal value As IAccessList)
                Me._FilterList = value
            End Set
        End Property

        Private _PrefixList As IAccessList
        Public Property PrefixList() As IAccessList
            Get
                Return Me._PrefixList
            End Get
            Set(ByVal value As IAccessList)
                Me._PrefixList = value
            End Set
        End Property

        Private _RouteMap As IAccessList
        Public Property RouteMap() As IAccessList
            Get
                Return Me._RouteMap
            End Get
            Set(ByVal value As IAccessList)
                Me._RouteMap = value
            End Set
        End Property

        ''' <summary>
        ''' With no filter, the input enumerable is returned unchanged. Otherwise a new list is
        ''' built holding only the paths for which ApplyFilter returns True, in input order.
        ''' Example: three paths and a filter that accepts only the second give a one-element list,
        ''' and an empty input always gives an empty list.
        ''' </summary>
        Protected Function FilterPaths(ByVal filter As IAccessList, ByVal paths As IEnumerable(Of BgpPath)) As IEnumerable(Of BgpPath)
            Dim filtered_paths As IList(Of BgpPath) = New List(Of BgpPath)
            If filter IsNot Nothing Then
                For Each path In paths
                    If filter.ApplyFilter(path) Then
                        filtered_paths.Add(path)
                    End If
                Next
                Return filtered_paths
            Else
                Return paths
            End If
        End Function
    End Class

    ''' <summary>
    ''' Runs the route map, then the filter list, then the prefix list on every batch. Each stage
    ''' sees only the paths that passed the stage before, so a path must pass every filter that is
    ''' set to reach the base table.
    ''' </summary>
    Friend NotInheritable Class RouteMapFirstTable
        Inherits PathTableBase
        Public Sub New(ByVal pathComparer As IComparer(Of BgpPath))
            MyBase.New(pathComparer)
        End Sub

        Public Overrides Sub Add(ByVal items As IEnumerable(Of BgpPath))
            items = Me.FilterPaths(Me.RouteMap, items)
            items = Me.FilterPaths(Me.FilterList, items)
            items = Me.FilterPaths(Me.PrefixList, items)
            MyBase.Add(items)
        End Sub

        Public Overrides Sub Add(ByVal item As BgpPath)
            ' The single path is wrapped in a one-element list so it goes through the same filter
            ' chain as a batch instead of straight to the base table.
            Me.Add(New List(Of BgpPath)(New BgpPath() {item}))
        End Sub

        ''' <summary>
        ''' Removal is filtered the same way as adding: a path rejected by any filter is not passed
        ''' to the base Remove, and the result is whatever the base returns for the paths that
        ''' passed.
        ''' </summary>
        Public Overrides Function Remove(ByVal items As IEnumerable(Of BgpPath)) As Boolean
            items = Me.FilterPaths(Me.RouteMap, items)
            items = Me.FilterPaths(Me.FilterList, items)
            items = Me.FilterPaths(Me.PrefixList, items)
            Return MyBase.Remove(items)
        End Function

        Public Overrides Function Remove(ByVal item As BgpPath) As Boolean
            Return Me.Remove(New List(Of BgpPath)(New BgpPath() {item}))
        End Function
    End Class

    ''' <summary>
    ''' Address-and-mask pair whose fields are read-only and set only in the constructor, which
    ''' keeps the cached masked address and the hash code stable.
    ''' </summary>
    Friend NotInheritable Class NetworkKey
        Implements IEquatable(Of NetworkKey), Bgp.INetworkStatement

        Private ReadOnly _address As IPv4Address
        Private ReadOnly _mask As IPv4Mask

        Public Sub New(ByVal address As IPv4Address, ByVal mask As IPv4Mask)
            Me._address = address
            Me._mask = mask
        End Sub

        Public ReadOnly Property Address() As IPv4Address Implements Bgp.INetworkStatement.Address
            Get
                Return Me._address
            End Get
        End Property

        Public ReadOnly Property Mask() As IPv4Mask Implements Bgp.INetworkStatement.Mask
            Get
                Return Me._mask
            End Get
        End Property

        Private _maskedAddress As IPv4Address
        Public ReadOnly Property MaskedAddress() As IPv4Address
            Get
                ' Computed on first read and then cached. The cache cannot go stale because
                ' neither address nor mask can change after construction.
                If Me._maskedAddress Is Nothing Then
                    Me._maskedAddress = Me._mask.GetMaskedAddress(Me._address)
                End If
                Return Me._maskedAddress
            End Get
        End Property

        Public Overloads Function Equals(ByVal other As NetworkKey) As Boolean Implements IEquatable(Of NetworkKey).Equals
            Return String.Equals(Me._address.ToString(), other._address.ToString()) AndAlso _
                String.Equals(Me._mask.ToString(), other._mask.ToString())
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashes the same address and mask text that Equals compares, so keys that are equal
            ' also produce equal hash codes.
            Return String.Format("{0}:{1}", Me._address.ToString(), Me._mask.ToString()).GetHashCode()
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other_key As NetworkKey = TryCast(obj, NetworkKey)
            ' Any object that is not a NetworkKey, including Nothing, is unequal.
            If other_key Is Nothing Then Return False
            Return Me.Equals(other_key)
        End Function
    End Class

    ''' <summary>
    ''' Uses the same filter chain as RouteMapFirstTable but in reverse: the prefix list runs first
    ''' and the route map last. A path still has to pass every filter that is set.
    ''' </summary>
    Friend NotInheritable Class PrefixFirstTable
        Inherits PathTableBase

        Public Sub New(ByVal pathComparer As IComparer(Of BgpPath))
            MyBase.New(pathComparer)
        End Sub

        Public Overrides Sub Add(ByVal items As IEnumerable(Of BgpPath))
            items = Me.FilterPaths(Me.PrefixList, items)
            items = Me.FilterPaths(Me.FilterList, items)
            items = Me.FilterPaths(Me.RouteMap, items)
            MyBase.Add(items)
        End Sub

        Public Overrides Sub Add(ByVal item As BgpPath)
            ' Wraps the path in a one-element list so single adds are filtered exactly like
            ' batches.
            Me.Add(New List(Of BgpPath)(New BgpPath() {item}))
        End Sub

        Public Overrides Function Remove(ByVal items As IEnumerable(Of BgpPath)) As Boolean
            items = Me.FilterPaths(Me.PrefixList, items)
            items = Me.FilterPaths(Me.FilterList, items)
            items = Me.FilterPaths(Me.RouteMap, items)
            Return MyBase.Remove(items)
        End Function

        Public Overrides Function Remove(ByVal item As BgpPath) As Boolean
            Return Me.Remove(New List(Of BgpPath)(New BgpPath() {item}))
        End Function
    End Class

    ''' <summary>
    ''' One candidate path for a prefix. Destination and mask are fixed at construction, while next
    ''' hop, peer and the inherited attributes stay settable, so filters can rewrite them through
    ''' the IRouteAttributes setters.
    ''' </summary>
    <DebuggerDisplay("{Destination}/{Mask}")> _
    Friend Class BgpPath
        Inherits BgpAttributes.RouteItem
        Implements Routing2.IRoutePath(Of IPv4Address), IComparable(Of BgpPath), IEquatable(Of BgpPath), Bgp.IBgpRoute, RouteFilters.IRouteAttributes

        Private ReadOnly _destination As IPv4Address
        Private ReadOnly _mask As IPv4Mask

        Public ReadOnly Property Destination() As IPv4Address Implements Routing2.IRoutePath(Of IPv4Address).Destination
            Get
                Return Me._destination
            End Get
        End Property

        Public ReadOnly Property Mask() As IPv4Mask
            Get
                Return Me._mask
            End Get
        End Property

        Public Property NextHop() As IPv4Address
            Get
                Return Me._NextHop
            End Get
            Set(ByVal value As IPv4Address)
                Me._NextHop = value
            End Set
        End Property
        Private _NextHop As IPv4Address

        Public Property NextHopSelf() As AccessLists.AdminState
            Get
                Return Me._NextHopSelf
            End Get
            Set(ByVal Value As AccessLists.AdminState)
                Me._NextHopSelf = Value
            End Set
        End Property
        Private _NextHopSelf As AccessLists.AdminState

        Public Property LearnedFromPeer() As Routing.Bgp.BgpPeer
            Get
                Return Me._LearnedFromPeer
            End Get
            Set(ByVal Value As Routing.Bgp.BgpPeer)
                Me._LearnedFromPeer = Value
            End Set
        End Property
        Private _LearnedFromPeer As Routing.Bgp.BgpPeer

        Public Sub New(ByVal destination As IPv4Address, ByVal mask As IPv4Mask)
            ' The destination is stored already passed through mask.GetMaskedAddress. The copy
            ' constructor takes the source's destination as is, without masking again.
            Me._destination = mask.GetMaskedAddress(destination)
            Me._mask = mask
        End Sub

        ''' <summary>
        ''' Copies every attribute from path. The status codes go into a fresh List, so adding or
        ''' removing codes on the copy leaves the original's list untouched. The AS path is handed
        ''' to a new AsPath.
        ''' </summary>
        Public Sub New(ByVal path As BgpPath)
            Me._destination = path.Destination
            Me._mask = path.Mask
            Me.RoutePath = New BgpAttributes.AsPath(path.RoutePath)
            Me.StatusCodes = New List(Of BgpAttributes.BgpStatusCode)(path.StatusCodes)
            Me.LearnedFromPeer = path.LearnedFromPeer
            Me.Age = path.Age
            Me.LocalPreference = path.LocalPreference
            Me.Metric = path.Metric
            Me.NextHop = path.NextHop
            Me.Origin = path.Origin
            Me.Weight = path.Weight
            Me.Tag = path.Tag
            Me.NextHopSelf = path.NextHopSelf
        End Sub

        Private ReadOnly Property IBgpRoute_LocalPreference() As Integer Implements Bgp.IBgpRoute.LocalPreference
            Get
                Return Me.LocalPreference
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_Metric() As Integer Implements Bgp.IBgpRoute.Metric
            Get
                Return Me.Metric
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_Network() As IPv4Subnet Implements Bgp.IBgpRoute.Network
            Get
                Return New IPv4Subnet(Me.Destination, Me.Mask)
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_NextHop() As IPv4Address Implements Bgp.IBgpRoute.NextHop
            Get
                Return Me.NextHop
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_Origin() As BgpAttributes.BgpOrigin Implements Bgp.IBgpRoute.Origin
            Get
                Return Me.Origin
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_Path() As BgpAttributes.AsPath Implements Bgp.IBgpRoute.Path
            Get
                Return Me.RoutePath
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_StatusCodes() As IEnumerable(Of BgpAttributes.BgpStatusCode) Implements Bgp.IBgpRoute.StatusCodes
            Get
                Return Me.StatusCodes
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_Weight() As Integer Implements Bgp.IBgpRoute.Weight
            Get
                Return Me.Weight
            End Get
        End Property

        Private ReadOnly Property IBgpRoute_LearnedFromRouterID() As IPv4Address Implements Bgp.IBgpRoute.LearnedFromRouterID
            Get
                If Me.LearnedFromPeer Is Nothing Then
                    Return New IPv4Address("0.0.0.0")
                End If
                Return Me.LearnedFromPeer.RouterId
            End Get
        End Property

        Public Overloads Function CompareTo(ByVal other As BgpPath) As Integer Implements IComparable(Of BgpPath).CompareTo
            ' Orders by destination only; mask and attributes are ignored here, unlike in
            ' BgpPathComparer.
            Return Me.Destination.CompareTo(other.Destination)
        End Function

        Public Overloads Function Equals(ByVal other As BgpPath) As Boolean Implements IEquatable(Of BgpPath).Equals
            ' Two paths count as equal when destination text, metric and next-hop text match and
            ' both have the same peer identifier or both have no peer. Mask, weight, local
            ' preference and AS path are not compared. NextHop must be set on both paths because
            ' its ToString is called.
            If String.Equals(Me.Destination.ToString(), other.Destination.ToString()) AndAlso _
                Me.Metric = other.Metric AndAlso _
                String.Equals(Me.NextHop.ToString(), other.NextHop.ToString()) Then
                'This path is possibly a duplicate
                If Me.LearnedFromPeer Is Nothing And Not other.LearnedFromPeer Is Nothing Then
                    Return False
                ElseIf Not Me.LearnedFromPeer Is Nothing And other.LearnedFromPeer Is Nothing Then
                    Return False
                ElseIf Me.LearnedFromPeer Is Nothing AndAlso other.LearnedFromPeer Is Nothing Then
                    Return True
                Else
                    Return String.Equals(Me.LearnedFromPeer.Identifier.ToString(), other.LearnedFromPeer.Identifier.ToString())
                End If
            Else
                Return False
            End If
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            'If parameter cannot be cast to ThisType then obj
            ' will be set to nothing, otherwise, it will
            ' be cast to ThisType.
            Dim other_path As BgpPath = TryCast(obj, BgpPath)
            If other_path Is Nothing Then Return False
            Return Me.Equals(other_path)
        End Function

        ''' <summary>
        ''' Only destination, metric and next hop feed the hash; peer and mask do not affect it.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            'http://stackoverflow.com/a/263416
            Dim hash As Integer = 13
            hash = 91 + Me.Destination.GetHashCode()
            hash = hash * 7 + Me.Metric.GetHashCode()
            hash = hash * 7 + Me.NextHop.GetHashCode()
            Return (hash)
        End Function

        Private ReadOnly Property IRouteAttributes_ASPath() As BgpAttributes.AsPath Implements RouteFilters.IRouteAttributes.ASPath
            Get
                Return Me.RoutePath
            End Get
        End Property

        Private Property IRouteAttributes_LocalPreference() As Integer Implements RouteFilters.IRouteAttributes.LocalPreference
            Get
                Return Me.LocalPreference
            End Get
            Set(ByVal value As Integer)
                Me.LocalPreference = value
            End Set
        End Property

        ''' <summary>
        ''' The filter interface's MED maps onto Metric, which is also the value BgpPathComparer
        ''' compares in its MED step.
        ''' </summary>
        Private Property IRouteAttributes_MultiExitDiscriminator() As Integer Implements RouteFilters.IRouteAttributes.MultiExitDiscriminator
            Get
                Return Me.Metric
            End Get
            Set(ByVal value As Integer)
                Me.Metric = value
            End Set
        End Property

        Private ReadOnly Property IRouteAttributes_NetworkAddress() As IPv4Subnet Implements RouteFilters.IRouteAttributes.NetworkAddress
            Get
                Return New IPv4Subnet(Me._destination, Me._mask)
            End Get
        End Property

        Private Property IRouteAttributes_NextHopAddess() As IPv4Address Implements RouteFilters.IRouteAttributes.NextHopAddess
            Get
                Return Me.NextHop
            End Get
            Set(ByVal value As IPv4Address)
                Me.NextHop = value
            End Set
        End Property

        ''' <summary>
        ''' Origin is write-only through this interface, so filters can set it but cannot read it
        ''' here.
        ''' </summary>
        Private WriteOnly Property IRouteAttributes_Origin() As BgpAttributes.BgpOrigin Implements RouteFilters.IRouteAttributes.Origin
            Set(ByVal value As BgpAttributes.BgpOrigin)
                Me.Origin = value
            End Set
        End Property

        Private ReadOnly Property IRouteAttributes_RouteSourceAddress() As IPv4Address Implements RouteFilters.IRouteAttributes.RouteSourceAddress
            Get
                If Me.LearnedFromPeer Is Nothing Then
                    Return New IPv4Address("0.0.0.0")
                End If
                Return Me.LearnedFromPeer.Neighbor
            End Get
        End Property

        Private ReadOnly Property IRouteAttributes_RouteType() As Routing2.RouteType2 Implements RouteFilters.IRouteAttributes.RouteType
            Get
                If Me.NextHop.ToString() = "0.0.0.0" Then
                    Return Routing2.RouteType2.Local
                ElseIf Me.StatusCodes.Contains(BgpAttributes.BgpStatusCode.AtomicAggregate) Then
                    Return Routing2.RouteType2.Aggregate
                Else
                    Return Routing2.RouteType2.External
                End If
            End Get
        End Property

        Private ReadOnly Property IRouteAttributes_Tag() As Integer? Implements RouteFilters.IRouteAttributes.Tag
            Get
                Return Me.Tag
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Orders paths so that a negative result puts x ahead of y; for paths of the same prefix, the
    ''' preferred path sorts first. Each step returns at the first difference, so later steps only
    ''' break ties. The host supplies the local AS number and the IGP distances.
    ''' </summary>
    Friend Class BgpPathComparer
        Implements IComparer(Of BgpPath)

        Private ReadOnly _host As BgpPathHost
        Public Sub New(ByVal hostSelector As BgpPathHost)
            Me._host = hostSelector
        End Sub

        Public Function Compare(ByVal x As BgpPath, ByVal y As BgpPath) As Integer Implements IComparer(Of BgpPath).Compare
            ' The same instance compares as 0 without consulting the host.
            If x Is y Then
                Return 0
            End If

            'Destination
            Dim dest As Integer = x.Destination.CompareTo(y.Destination)
            If dest <> 0 Then
                Return dest
            End If

            'Mask
            Dim mask As Integer = x.Mask.CompareTo(y.Mask)
            If mask <> 0 Then
                Return mask
            End If

            '.1. Highest weight
            Dim weight As Integer = y.Weight.CompareTo(x.Weight)
            If weight <> 0 Then
                Return weight
            End If

            '.2. Highest local preference
            Dim local_preference As Integer = y.LocalPreference.CompareTo(x.LocalPreference)
            If local_preference <> 0 Then
                Return local_preference
            End If

            '.3. Locally originated
            If x.NextHop.ToString = "0.0.0.0" And Not y.NextHop.ToString = "0.0.0.0" Then
                Return -1
            ElseIf Not x.NextHop.ToString = "0.0.0.0" And y.NextHop.ToString = "0.0.0.0" Then
                Return 1
            End If

            '.4. Shortest AS path
            Dim as_path_length As Integer = x.RoutePath.AsNumbers.Count.CompareTo(y.RoutePath.AsNumbers.Count)
            If as_path_length <> 0 Then
                Return as_path_length
            End If

            '.5. Origin: IGP < EGP < incomplete
            Dim origin As Integer = CType(x.Origin, [Enum]).CompareTo(y.Origin)
            If origin <> 0 Then
                Return origin
            End If

            '.6. Lowest multi-exit discriminator (MED)
            Dim med As Integer = x.Metric.CompareTo(y.Metric)
            If med <> 0 Then
                Return med
            End If

            '.7. eBGP paths over iBGP paths
            Dim x_as As Integer
            ' A path with no peer takes the local AS number, so it counts as an internal path both
            ' here and in the route-age step.
            If x.LearnedFromPeer Is Nothing Then
                x_as = Me._host.LocalAS
            Else
                x_as = x.LearnedFromPeer.RemoteAS
            End If

            Dim y_as As Integer
            If y.LearnedFromPeer Is Nothing Then
                y_as = Me._host.LocalAS
            Else
                y_as = y.LearnedFromPeer.RemoteAS
            End If

            ' A path whose AS differs from the local AS is external, and when exactly one side is
            ' external it wins. Example: with local AS 65000, x from AS 65001 and y with no peer
            ' gives -1.
            If Me._host.LocalAS <> x_as AndAlso Me._host.LocalAS = y_as Then
                Return -1
            ElseIf Me._host.LocalAS = x_as AndAlso Me._host.LocalAS <> y_as Then
                Return 1
            End If

            '.8. Lowest IGP metric to next hop
            Dim igp As Integer = Me._host.FindIgpNeighborDistanceForRoute(x).CompareTo(Me._host.FindIgpNeighborDistanceForRoute(y))
            If igp <> 0 Then
                Return igp
            End If

            '.9. Lowest route age
            Dim route_age As Integer
            ' Age only counts when both paths are external. If either path is internal or has no
            ' peer, route_age stays 0 and the tie passes to router ID. The lower Age sorts first.
            If Me._host.LocalAS <> x_as _
               AndAlso Me._host.LocalAS <> y_as Then
                route_age = x.Age.CompareTo(y.Age)
            Else
                route_age = 0
            End If
            If route_age <> 0 Then
                Return route_age
            End If

            '.10. Lowest router ID of advertising BGP router
            Dim x_router_id As IPv4Address = If(x.LearnedFromPeer Is Nothing, New IPv4Address("0.0.0.0"), x.LearnedFromPeer.RouterId)
            Dim y_router_id As IPv4Address = If(y.LearnedFromPeer Is Nothing, New IPv4Address("0.0.0.0"), y.LearnedFromPeer.RouterId)
            Dim router_id As Integer = x_router_id.CompareTo(y_router_id)
            If router_id <> 0 Then
                Return router_id
            End If

            '.11. Lowest neighbor address of session
            Dim x_neighbor As IPv4Address = If(x.LearnedFromPeer Is Nothing, New IPv4Address("0.0.0.0"), x.LearnedFromPeer.Neighbor)
            Dim y_neighbor As IPv4Address = If(y.LearnedFromPeer Is Nothing, New IPv4Address("0.0.0.0"), y.LearnedFromPeer.Neighbor)
            Return x_neighbor.CompareTo(y_neighbor)
        End Function
    End Class
End Namespace
