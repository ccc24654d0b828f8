Namespace Routing2
    ''' <summary>
    ''' Kinds of route a route-map can match (match route-type) and a route reports.
    ''' </summary>
    Friend Enum RouteType2 As Integer
        Internal = 0
        External = 1
        Local = 2
        Aggregate = 3
        OE1 = 4
        OE2 = 5
    End Enum

    ''' <summary>
    ''' A route keyed by its destination.
    ''' </summary>
    Friend Interface IRoutePath(Of TAddressFamily)
        ReadOnly Property Destination As TAddressFamily
    End Interface

    ''' <summary>
    ''' Routes grouped by destination (RouteTable).
    ''' </summary>
    Friend Interface IRouteCollection(Of TAddressFamily, TRoute)
        Inherits ICollection(Of TRoute)
        Overloads Sub Add(ByVal items As IEnumerable(Of TRoute))
        Overloads Function Remove(ByVal items As IEnumerable(Of TRoute)) As Boolean
        Function GetRoutes(ByVal subnet As TAddressFamily) As IEnumerable(Of TRoute)
        Function GetSubnets() As IEnumerable(Of TAddressFamily)
    End Interface

    ''' <summary>
    ''' Raises RouteTableChanged when routes are added to or withdrawn from a table.
    ''' </summary>
    Friend Interface IRouteTableNotifier
        Event RouteTableChanged As EventHandler(Of RouteTableChangedEventArgs)
    End Interface

    ''' <summary>
    ''' A route filter an interface or protocol holds by name: policy routing of packets and
    ''' filtering of route updates (RouteFilters.RouteMap, RouteMapFilter).
    ''' </summary>
    Friend Interface IRouteFilter
        ReadOnly Property Name As String
        Function Route(ByRef packet As nsEngine.[global].packet_type) As Boolean
        Function ApplyToUpdate(ByVal update As RouteEntry) As Boolean
    End Interface
End Namespace
