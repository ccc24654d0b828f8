' Prints the RIP route database: WriteRoutes merges the router's four RIP route lists and sorts
' their distinct destinations. For each destination it gathers that destination's routes with
' io_get_routes and orders them with RouteComparer. The output layout is then picked from the
' exact runtime type of the first route.
Imports nsEngine

Namespace LinkModes
Friend Class RipRouteDisplay : Implements Api.CommandBase
#Region "  General  "

    Private router As [global].router_type

    Public Sub New(ByRef router As [global].router_type)
        Me.router = router
    End Sub

#End Region
#Region "  Router Commands  "


#Region "  Show  "

#Region "  Show ip  "

#Region "  Show ip rip  "

#Region "  Show ip rip database  "

    Public Sub WriteRoutes(ByVal io As Api.CommandOutput) Implements Api.CommandBase.WriteRoutes
        Dim unordered_routes As New Collections.Generic.List(Of RouteBase(Of IPv4Subnet))
        unordered_routes.AddRange(router.rtr.rip_ipv4_autosummary_routes)
        unordered_routes.AddRange(router.rtr.rip_ipv4_connected_routes)
        unordered_routes.AddRange(router.rtr.rip_ipv4_learned_routes)
        unordered_routes.AddRange(router.rtr.rip_ipv4_redistributed_routes)

        Dim destinations As New Collections.Generic.List(Of IPv4Subnet)(io_get_destinations(unordered_routes))
        destinations.Sort()

        Dim routes As Collections.Generic.List(Of RouteBase(Of IPv4Subnet))
        ' With no RIP routes at all nothing is written, not even the leading blank line.
        If Not unordered_routes.Count = 0 Then
            io.AppendLine()
            For Each destination As IPv4Subnet In destinations
                routes = New Collections.Generic.List(Of RouteBase(Of IPv4Subnet))(io_get_routes(unordered_routes, destination))
                ' When a group's routes tie on address and mask, RouteComparer's last rule moves
                ' learned routes to the front, so the LearnedRoute case is taken whenever the
                ' destination has one.
                routes.Sort(New RouteComparer)

                ' Select Case on GetType matches the exact type only, so a route whose type is a
                ' subclass of these four matches no case and its destination prints nothing.
                Select Case routes(0).GetType

                    ' Connected, auto-summary and redistributed groups print only routes(0); later
                    ' routes in the group are not shown.
                    Case GetType(ConnectedRoute(Of IPv4Subnet))
                        io.AppendFormat("{0}    directly connected, {1}", routes(0).NetworkAddress, DirectCast(routes(0), ConnectedRoute(Of IPv4Subnet)).ConnectedInterface).AppendLine()

                    Case GetType(AutoSummaryRoute(Of IPv4Subnet))
                        io.AppendFormat("{0}    auto-summary", routes(0).NetworkAddress).AppendLine()

                    Case GetType(LearnedRoute(Of IPv4Subnet))
                        io.Append(destination.ToString).AppendLine()
                        ' Lists every learned route for the destination plus one line per
                        ' auto-summary route in the group; connected and redistributed routes in
                        ' the same group are skipped.
                        For the_route_to_print As Integer = 0 To routes.Count - 1
                            If TypeOf routes(the_route_to_print) Is LearnedRoute(Of IPv4Subnet) Then
                                Dim learned_route As LearnedRoute(Of IPv4Subnet) = DirectCast(routes(the_route_to_print), LearnedRoute(Of IPv4Subnet))
                                ' Age is the current time minus LearnedOnTime in seconds,
                                ' formatted hh:mm:ss, which shows only the hours component: 3725
                                ' seconds prints 01:02:05, but 90000 seconds (25 hours) prints
                                ' 01:00:00 because the day part is dropped.
                                io.AppendFormat("    [{0}] via {1}, {2}, {3}", _
                                     learned_route.HopCount, _
                                     learned_route.LearnedFromAddress, _
                                     TimeSpan.FromSeconds([global].Krang_Time - learned_route.LearnedOnTime).ToString("hh\:mm\:ss"), _
                                     learned_route.LearnedOnInterface).AppendLine()

                            ElseIf TypeOf routes(the_route_to_print) Is AutoSummaryRoute(Of IPv4Subnet) Then
                                ' Uses routes(0)'s network address; every route in the group
                                ' shares the destination's text form.
                                io.AppendFormat("{0}    auto-summary", routes(0).NetworkAddress).AppendLine()
                            End If
                        Next

                    Case GetType(RedistributedRoute(Of IPv4Subnet))
                        io.AppendFormat("{0}    redistributed", routes(0).NetworkAddress).AppendLine()
                        io.AppendFormat("    [{0}] via {1}", DirectCast(routes(0), RedistributedRoute(Of IPv4Subnet)).HopCount, DirectCast(routes(0), RedistributedRoute(Of IPv4Subnet)).LearnedFromAddress).AppendLine()

                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns each distinct NetworkAddress in first-seen order, using the list's Contains, and so
    ''' IPv4Subnet equality, to skip repeats.
    ''' </summary>
    Private Function io_get_destinations(ByVal allRoutes As System.Collections.Generic.IEnumerable(Of RouteBase(Of IPv4Subnet))) As System.Collections.Generic.IEnumerable(Of IPv4Subnet)
        Dim destinations As New Collections.Generic.List(Of IPv4Subnet)
        For Each route As RouteBase(Of IPv4Subnet) In allRoutes
            If Not destinations.Contains(route.NetworkAddress) Then
                destinations.Add(route.NetworkAddress)
            End If
        Next
        io_get_destinations = destinations
    End Function

    ''' <summary>
    ''' Selects routes whose NetworkAddress has the same ToString text as destination, so grouping
    ''' depends on the text form rather than on object equality.
    ''' </summary>
    Private Function io_get_routes(ByVal allRoutes As System.Collections.Generic.IEnumerable(Of RouteBase(Of IPv4Subnet)), ByVal destination As IPv4Subnet) As System.Collections.Generic.IEnumerable(Of RouteBase(Of IPv4Subnet))
        Dim routes As New Collections.Generic.List(Of RouteBase(Of IPv4Subnet))
        For Each route As RouteBase(Of IPv4Subnet) In allRoutes
            If route.NetworkAddress.ToString = destination.ToString Then
                routes.Add(route)
            End If
        Next
        io_get_routes = routes
    End Function

    Friend Class RouteComparer
        Implements Collections.Generic.IComparer(Of RouteBase(Of IPv4Subnet))

        Public Function Compare(ByVal x As RouteBase(Of IPv4Subnet), ByVal y As RouteBase(Of IPv4Subnet)) As Integer Implements System.Collections.Generic.IComparer(Of RouteBase(Of IPv4Subnet)).Compare
            If x Is y Then
                Return 0
            End If
            ' Orders by network address, breaks ties by mask, then puts learned routes first.
            If x.NetworkAddress.Address.CompareTo(y.NetworkAddress.Address) = 0 Then
                If x.NetworkAddress.Mask.CompareTo(y.NetworkAddress.Mask) = 0 Then
                    ' Boolean CompareTo puts False before True, so swapping x and y here sends
                    ' learned routes first: x learned and y not gives False.CompareTo(True) = -1.
                    Return (TypeOf y Is LearnedRoute(Of IPv4Subnet)).CompareTo(TypeOf x Is LearnedRoute(Of IPv4Subnet))
                End If
                Return x.NetworkAddress.Mask.CompareTo(y.NetworkAddress.Mask)
            Else
                Return x.NetworkAddress.Address.CompareTo(y.NetworkAddress.Address)
            End If
        End Function
    End Class

#End Region

#End Region

#End Region

#End Region

#End Region

End Class
End Namespace
