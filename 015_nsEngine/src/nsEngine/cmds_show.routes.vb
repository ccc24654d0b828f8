Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Friend Module cmds_show

    ''' <summary>
    ''' "show ip route": the codes, the gateway of last resort, then the IPv4 routes in use
    ''' (ip_routes, ordered by destination) grouped under their classful major networks
    ''' (show_ip_routes_heirarchy). A major network whose only route is the network itself is one
    ''' line with its prefix length. Otherwise a header line tells whether it is subnetted with one
    ''' mask (shown in the header) or variably subnetted (each route then shows its own length),
    ''' and its routes follow, indented. A route shorter than its class (the default route, a
    ''' supernet) stands on its own line; the default route is the candidate default (*).
    ''' </summary>
    Public Function build_show_ip_route(ByRef pRouter As router_type) As String
        Dim nets(0) As show_ip_routes_heirarchy
        Dim num_of_nets As Integer = 0
        Dim gateway As String = "Gateway of last resort is not set"
        Dim i, n, k As Integer

        For i = 1 To pRouter.ip_routes_number_of
            Dim route As routing_table_mail_type = pRouter.ip_routes(i)
            If String.IsNullOrEmpty(route.route) OrElse route.route.Contains(":") Then Continue For
            Dim length As Integer = RouteTable.MaskLength(route.Mask)
            If length = 0 AndAlso gateway.EndsWith("not set") Then
                gateway = "Gateway of last resort is " & If(String.IsNullOrEmpty(route.next_hop), "0.0.0.0", route.next_hop) & " to network 0.0.0.0"
            End If
            ' A route shorter than its class is a major network of its own.
            Dim classLength As Integer = Return_Class_Mask(route.route)
            Dim major As String = If(length < classLength, route.route & "/" & length, get_classful_network(route.route) & "/" & classLength)
            For n = 1 To num_of_nets
                If nets(n).major_net = major Then Exit For
            Next
            If n > num_of_nets Then
                num_of_nets = n
                ReDim Preserve nets(n)
                nets(n).Initialize()
                nets(n).major_net = major
                nets(n).Mask = CShort(Math.Min(length, classLength))
            End If
            With nets(n)
                .num_of_child_routes += 1
                If .num_of_child_routes > UBound(.child_routes) Then ReDim Preserve .child_routes(.num_of_child_routes)
                .child_routes(.num_of_child_routes) = route
                ' Equal-cost paths to one subnet share its line; a new subnet may bring a new mask.
                If .num_of_child_routes = 1 OrElse .child_routes(.num_of_child_routes - 1).route <> route.route OrElse .child_routes(.num_of_child_routes - 1).Mask <> route.Mask Then
                    .num_of_subnets += 1
                    Dim newMask As Boolean = True
                    For k = 1 To .num_of_child_routes - 1
                        If .child_routes(k).Mask = route.Mask Then newMask = False
                    Next
                    If newMask Then .num_of_masks += 1
                End If
            End With
        Next

        Dim sb As New Text.StringBuilder
        sb.Append(vbCrLf & "Codes: C - connected, S - static, R - RIP, M - mobile, B - BGP" & vbCrLf)
        sb.Append("       D - EIGRP, EX - EIGRP external, O - OSPF, IA - OSPF inter area" & vbCrLf)
        sb.Append("       N1 - OSPF NSSA external type 1, N2 - OSPF NSSA external type 2" & vbCrLf)
        sb.Append("       E1 - OSPF external type 1, E2 - OSPF external type 2" & vbCrLf)
        sb.Append("       i - IS-IS, su - IS-IS summary, L1 - IS-IS level-1, L2 - IS-IS level-2" & vbCrLf)
        sb.Append("       ia - IS-IS inter area, * - candidate default, U - per-user static route" & vbCrLf)
        sb.Append("       o - ODR, P - periodic downloaded static route" & vbCrLf & vbCrLf)
        sb.Append(gateway & vbCrLf & vbCrLf)

        For n = 1 To num_of_nets
            With nets(n)
                .variably_subnetted = .num_of_masks > 1
                Dim childLength As Integer = RouteTable.MaskLength(.child_routes(1).Mask)
                ' The network alone (or a route shorter than its class) needs no header.
                .show_major_net = .variably_subnetted OrElse childLength > .Mask
                If .show_major_net Then
                    If .variably_subnetted Then
                        sb.Append("     " & .major_net & " is variably subnetted, " & .num_of_subnets & " subnets, " & .num_of_masks & " masks" & vbCrLf)
                    Else
                        sb.Append("     " & Split(.major_net, "/")(0) & "/" & childLength & " is subnetted, " & .num_of_subnets & " subnets" & vbCrLf)
                    End If
                End If
                For k = 1 To .num_of_child_routes
                    sb.Append(Show_Ip_Route_Line(.child_routes(k), .show_major_net, Not .show_major_net OrElse .variably_subnetted,
                                                 k > 1 AndAlso .child_routes(k - 1).route = .child_routes(k).route AndAlso .child_routes(k - 1).Mask = .child_routes(k).Mask))
                Next
            End With
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' One route of "show ip route": its code (with * for the default route), destination (with
    ''' its prefix length when pWithLength), then "is directly connected, &lt;interface&gt;" or
    ''' "[distance/metric] via &lt;next hop&gt;", learned routes adding their age and interface. A
    ''' further equal-cost path (pMorePath) repeats only the part from "[".
    ''' </summary>
    Private Function Show_Ip_Route_Line(ByRef pRoute As routing_table_mail_type, ByVal pIndented As Boolean, ByVal pWithLength As Boolean, ByVal pMorePath As Boolean) As String
        Dim length As Integer = RouteTable.MaskLength(pRoute.Mask)
        Dim code As String = pRoute.Protocol & If(length = 0, "*", "")
        Dim head As String = Left(code & Space(8), If(pIndented, 8, 5)) & pRoute.route & If(pWithLength, "/" & length, "")
        Dim through As String = Replace(pRoute.outgoing_interface, " ", "")
        If pRoute.Protocol = "C" OrElse String.IsNullOrEmpty(pRoute.next_hop) Then Return head & " is directly connected, " & through & vbCrLf
        Dim path As String = " [" & pRoute.admin_distance & "/" & pRoute.metric1 & "] via " & pRoute.next_hop
        If pRoute.Protocol <> "S" Then
            path &= ", " & TimeSpan.FromSeconds(Math.Max(0, Krang_Time - pRoute.time_added)).ToString("hh\:mm\:ss")
            If through <> "" Then path &= ", " & through
        End If
        If pMorePath Then head = Space(Len(head))
        Return head & path & vbCrLf
    End Function

End Module
End Namespace
