Namespace EigrpRouting
    Friend Interface IRouterConfigurator
        Function GetConfigLine(ByRef router As nsEngine.router_type, ByVal index As Integer, Optional ByVal value As String = "") As String
        ReadOnly Property Number() As Integer
        ReadOnly Property Version() As nsEngine.Common.ChecksumMode
        ReadOnly Property ProtocolName() As String
        ReadOnly Property MulticastAddress() As String
        ReadOnly Property Activation() As ConfigResult
        Property Enabled() As Boolean
        ReadOnly Property SummaryComparer() As Generic.IComparer(Of nsEngine.EigrpInterfaceSummaryType)
        ReadOnly Property SummaryFormat() As String
        ' The same members under the names the EIGRP functions use: the AS number (ASNumber, AS_Number,
        ' as_num), the address family (ip_version, IpVersion, Type, mode, AddressFamily,
        ' AddressFamilyType), the multicast group (multicast_address, DestinationAddress), the
        ' enabled state, the summary order and cover test, and the interface route filter.
        ReadOnly Property ASNumber() As Integer
        ReadOnly Property AS_Number() As Integer
        ReadOnly Property as_num() As Integer
        ReadOnly Property ip_version() As nsEngine.Common.ChecksumMode
        ReadOnly Property IpVersion() As nsEngine.Common.ChecksumMode
        ReadOnly Property Type() As nsEngine.Common.ChecksumMode
        ReadOnly Property mode() As nsEngine.Common.ChecksumMode
        ReadOnly Property AddressFamily() As nsEngine.Common.ChecksumMode
        ReadOnly Property AddressFamilyType() As nsEngine.Common.ChecksumMode
        ReadOnly Property multicast_address() As String
        ReadOnly Property DestinationAddress() As String
        Property IsEnabled() As Boolean
        ReadOnly Property AddedSummarySort() As Generic.IComparer(Of nsEngine.EigrpInterfaceSummaryType)
        Function SummaryCoversRoute(ByVal summary As nsEngine.EigrpInterfaceSummaryType, ByVal route As nsEngine.EigrpIPRoute) As Boolean
        Function IsRouteAllowedOnInterface(ByRef target As nsEngine.int_type, ByVal address As String, ByVal mask As String) As Boolean
        Sub ApplyConfig(ByVal router As nsEngine.router_type, ByVal result As ConfigResult)
        Function ShouldSummarize(ByVal summary As nsEngine.EigrpInterfaceSummaryType, ByVal route As nsEngine.EigrpIPRoute) As Boolean
        Function IsValidNetwork(ByVal value As String) As Boolean
        Function IsValidHost(ByVal value As String) As Boolean
        Function IsValidAddress(ByVal value As String) As Boolean
        ''' <summary>
        ''' Same signature as WildcardMatchHandler, so AddressOf on an implementation can be passed
        ''' as that delegate.
        ''' </summary>
        Function MatchesWildcard(ByVal address As String, ByVal wildcardAddress As String, ByVal wildcard As String) As Boolean
        Function CountMatches(ByVal value As String) As Integer
        Function Normalize(ByVal value As String) As String
        Function TryAssignAddress(ByRef target As nsEngine.int_type, ByVal address As String, ByVal mask As String) As Boolean
    End Interface

    ''' <summary>
    ''' Success is 0, so an unassigned ConfigResult reads as Success.
    ''' As an address family's activation: Manual (0) takes the interfaces as configured, Automatic
    ''' enables EIGRP on every interface, Disable turns the family off.
    ''' </summary>
    Friend Enum ConfigResult As Integer
        Success = 0
        Failure = 1
        Manual = 0
        Automatic = 1
        Disable = 2
    End Enum
End Namespace
