Namespace RouteFilters
    ''' <summary>
    ''' Permit or deny of a route-map entry; None (not given) is taken as permit.
    ''' </summary>
    Friend Enum RouteAction As Integer
        None = 0
        Permit = 1
        Deny = 2
    End Enum

    ''' <summary>
    ''' The OSPF external metric type a route-map sets (set metric-type type-1 / type-2).
    ''' </summary>
    Friend Enum MetricKind As Integer
        None = 0
        Type1 = 1
        Type2 = 2
    End Enum

    ''' <summary>
    ''' What a route-map entry holds, read by the config and show formatters.
    ''' </summary>
    Friend Interface IRouteOptions
        ReadOnly Property MatchCount As Integer
        ReadOnly Property MatchScore As Integer
        ReadOnly Property ActionText As String
        ReadOnly Property InterfaceName As String
        ReadOnly Property Description As String
        ReadOnly Property InterfaceMetrics As EigrpRouting.InterfaceMetrics
        ReadOnly Property InterfaceNames As IEnumerable(Of String)
        ReadOnly Property DefaultInterfaceName As String
        ReadOnly Property AddressAclNames As IEnumerable(Of String)
        ReadOnly Property AddressPrefixListNames As IEnumerable(Of String)
        ReadOnly Property ConfiguredAddress As nsEngine.IPv4Address
        ReadOnly Property NextHopAddress As nsEngine.IPv4Address
        ReadOnly Property VerifyAvailability As Boolean
        ReadOnly Property RouteMapName As String
        ReadOnly Property TrackerKind As Monitoring.InterfaceKind
        ReadOnly Property TrackerSequenceNumber As String
        ReadOnly Property NextHopPrefixListNames As IEnumerable(Of String)
        ReadOnly Property NextHopAclNames As IEnumerable(Of String)
        ReadOnly Property SourceAclNames As IEnumerable(Of String)
        ReadOnly Property SourcePrefixListNames As IEnumerable(Of String)
        ReadOnly Property Metrics As IEnumerable(Of RouteMetric)
        ReadOnly Property Metric As Integer?
        ReadOnly Property MetricType As MetricKind
        ReadOnly Property RouteName As String
        ReadOnly Property RouteTypes As IEnumerable(Of Routing2.RouteType2)
        ReadOnly Property SequenceNumber As Integer
        ReadOnly Property Tags As IEnumerable(Of Integer)
        ReadOnly Property Tag As Integer?
        ReadOnly Property LocalPreferences As IEnumerable(Of Integer)
        ReadOnly Property AsPathListNumbers As IEnumerable(Of Integer)
        ReadOnly Property LocalPreference As Integer?
        ReadOnly Property Weight As Integer?
        ReadOnly Property SetLevel As BgpAttributes.BgpOrigin?
        ReadOnly Property AsPathPrepend As Integer?
    End Interface

    ''' <summary>
    ''' The match and set clauses a route-map entry takes from the command line; each returns
    ''' False when the value is refused.
    ''' </summary>
    Friend Interface IRouteFilter
        Function ConfigureInterface(ByVal value As InterfaceBinding) As Boolean
        Function ConfigureDescription(ByVal value As PolicyDescription) As Boolean
        Function ConfigureInterfaceMetrics(ByVal value As EigrpRouting.InterfaceMetrics) As Boolean
        Function ConfigureMatchInterfaces(ByVal value As InterfacePolicy) As Boolean
        Function ConfigureDefaultInterface(ByVal value As InterfaceBinding) As Boolean
        Function ConfigureMatchMetrics(ByVal value As MetricPolicy) As Boolean
        Function ConfigureMetric(ByVal value As MetricSetting) As Boolean
        Function ConfigureMetricType(ByVal value As MetricTypePolicy) As Boolean
        Function ConfigureMatchRouteTypes(ByVal value As RouteTypePolicy) As Boolean
        Function ConfigureMatchTags(ByVal value As TagPolicy) As Boolean
        Function ConfigureTag(ByVal value As TagSetting) As Boolean
        Function ConfigureAddress(ByVal value As TrackedAddress) As Boolean
        Function ConfigureAddressAcls(ByVal value As AclPolicy) As Boolean
        Function ConfigureAddressPrefixLists(ByVal value As PrefixListPolicy) As Boolean
        Function ConfigureNextHopAcls(ByVal value As AclPolicy) As Boolean
        Function ConfigureNextHop(ByVal value As TrackedAddress) As Boolean
        Function ConfigureNextHopPrefixLists(ByVal value As PrefixListPolicy) As Boolean
        Function ConfigureSourceAcls(ByVal value As AclPolicy) As Boolean
        Function ConfigureSourcePrefixLists(ByVal value As PrefixListPolicy) As Boolean
    End Interface

    ''' <summary>
    ''' The BGP match and set clauses of a route-map entry.
    ''' </summary>
    Friend Interface IRouteActionSource
        Sub AddAsPathLists(ByVal listNumbers As IList(Of Integer))
        Sub RemoveAsPathLists(ByVal listNumbers As IList(Of Integer))
        Sub AddLocalPreferences(ByVal values As IList(Of Integer))
        Sub RemoveLocalPreferences(ByVal values As IList(Of Integer))
        Sub SetWeight(ByVal val As Integer)
        Sub ClearWeight()
        Sub SetLocalPreference(ByVal val As Integer)
        Sub ClearLocalPreference()
        Sub SetAsPathPrepend(ByVal val As Integer)
        Sub ClearAsPathPrepend()
        Sub SetOrigin(ByVal val As BgpAttributes.BgpOrigin)
        Sub ClearOrigin()
    End Interface

    ''' <summary>
    ''' The attributes of a route that a route-map reads and sets (BgpPath).
    ''' </summary>
    Friend Interface IRouteAttributes
        ReadOnly Property ASPath As BgpAttributes.AsPath
        Property LocalPreference As Integer
        Property MultiExitDiscriminator As Integer
        ReadOnly Property NetworkAddress As nsEngine.IPv4Subnet
        Property NextHopAddess As nsEngine.IPv4Address
        WriteOnly Property Origin As BgpAttributes.BgpOrigin
        ReadOnly Property RouteSourceAddress As nsEngine.IPv4Address
        ReadOnly Property RouteType As Routing2.RouteType2
        ReadOnly Property Tag As Integer?
    End Interface
End Namespace
