Namespace EigrpRouting
    Friend Interface IRouterConfigurator
        Function GetConfigLine(ByRef router As nsEngine.router_type, ByVal index As Integer, Optional ByVal value As String = "") As String
        Sub ApplyConfig(ByVal router As nsEngine.router_type, ByVal result As ConfigResult)
        Function ShouldSummarize(ByVal summary As nsEngine.EigrpInterfaceSummaryType, ByVal route As nsEngine.EigrpIPRoute) As Boolean
        Function IsValidNetwork(ByVal value As String) As Boolean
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
    ''' </summary>
    Friend Enum ConfigResult As Integer
        Success = 0
        Failure = 1
    End Enum
End Namespace
