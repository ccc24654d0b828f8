' Every query returns an Api.CommandBase rather than route data, so lookups of the default route,
' a single address, the BGP table or all routes share one result type.
Namespace RouteLookup
    Friend Interface IRouteLookup
        Function GetDefaultRoute() As Api.CommandBase
        Function GetRoutes() As Api.CommandBase
        Function GetRoutesFor(ByVal address As nsEngine.IPv4Address) As Api.CommandBase
        Function GetRouteTo(ByVal address As nsEngine.IPv4Address) As Api.CommandBase
        Function GetBgpTable() As Api.CommandBase
        Function GetAllRoutes() As Api.CommandBase
        Function GetRouteDetail(ByVal address As nsEngine.IPv4Address) As Api.CommandBase
    End Interface
End Namespace
