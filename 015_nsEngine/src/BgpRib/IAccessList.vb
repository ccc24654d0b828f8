Namespace BgpRib
    ''' <summary>
    ''' A filter (AS-path access list, prefix list, route map) that a path table applies to paths.
    ''' </summary>
    Friend Interface IAccessList
        ReadOnly Property Identifier() As String
        Function ApplyFilter(ByVal path As BgpPath) As Boolean
    End Interface

    ''' <summary>
    ''' What the best-path comparison needs from the BGP speaker that owns the paths.
    ''' </summary>
    Friend Interface BgpPathHost
        ReadOnly Property LocalAS() As Integer
        Function FindIgpNeighborDistanceForRoute(ByVal path As BgpPath) As Integer
    End Interface
End Namespace
