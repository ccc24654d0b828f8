Namespace Routing2
    ''' <summary>
    ''' Holds only the route-map name. Route returns False for every packet, whatever the packet
    ''' contains, and ApplyToUpdate for every update.
    ''' </summary>
    Friend Class RouteMapFilter
        Implements IRouteFilter

        Private ReadOnly _routeMapName As String

        Public ReadOnly Property Name As String Implements IRouteFilter.Name
            Get
                Return _routeMapName
            End Get
        End Property

        Public Sub New(ByVal routeMapName As String)
            _routeMapName = routeMapName
        End Sub

        Public Function Route(ByRef packet As nsEngine.[global].packet_type) As Boolean Implements IRouteFilter.Route
            Return False
        End Function

        Public Function ApplyToUpdate(ByVal update As RouteEntry) As Boolean Implements IRouteFilter.ApplyToUpdate
            Return False
        End Function


    End Class
End Namespace
