' Writes the base BGP table output, followed by a blank line and the total number of routes in the
' table.
Namespace Bgp
Friend Class RouteSummaryWriter
    Inherits BgpTableCommand

    Private _Topology As IBgpRouteTable

    Public Sub New(ByVal topology As IBgpRouteTable)
        MyBase.New(topology)
        Me._Topology = topology
    End Sub

    Public Overrides Sub WriteRoutes(ByVal e As Api.CommandOutput)

        ' The routes are fetched before the base output is written. Count() enumerates them only
        ' afterwards, and a Nothing result would make Count() throw.
        Dim routes = Me._Topology.GetRoutes()

        MyBase.WriteRoutes(e)

        e.AppendLine().AppendLine()

        e.AppendFormat("Total number of prefixes {0}", routes.Count())

    End Sub


End Class


End Namespace
