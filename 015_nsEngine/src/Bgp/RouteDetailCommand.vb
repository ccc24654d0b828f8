' Writes the detailed 'show ip bgp' output for one address. WriteRoutes fetches the table's routes
' for that address and groups them by network with GetDistinctNetworks and GetRoutesForNetwork.
' For each network it writes a header naming the best path found by GetBestRouteIndex. One block
' per route follows, with its description line built by GetRouteDescription. With no routes
' nothing is written.
Namespace Bgp
''' <summary>
''' Represents the cisco command 'show ip bgp' for a single address
''' </summary>
Friend Class RouteDetailCommand
    Implements Api.CommandBase

    Private ReadOnly _address As nsEngine.IPv4Address
    Private ReadOnly _topology As IBgpRouteTable

    Public Sub New(ByVal address As nsEngine.IPv4Address, ByVal topology As IBgpRouteTable)
        _address = address
        _topology = topology
    End Sub

    Public Sub WriteRoutes(ByVal output As Api.CommandOutput) Implements Api.CommandBase.WriteRoutes
        Dim bestNumber As Integer
        Dim routes As IEnumerable(Of IBgpRoute) = _topology.GetRoutesByAddress(_address)
        Dim networkRoutes As IEnumerable(Of IBgpRoute)
        Dim networks As IEnumerable(Of nsEngine.IPv4Subnet) = GetDistinctNetworks(routes)
        For Each network As nsEngine.IPv4Subnet In networks
            networkRoutes = GetRoutesForNetwork(network, routes)
            ' The index is zero-based, so the shown number is one higher: routes A, B (best), C
            ' give 'best #2'. If no route is marked best the index is 0, so the header still says
            ' 'best #1'.
            bestNumber = GetBestRouteIndex(networkRoutes) + 1
            output.AppendLine().AppendFormat("BGP routing table entry for {0}/{1}, version {2}", network.Address, network.Mask.Slash, _topology.TableVersion)
            output.AppendLine().AppendFormat("Paths: ({0} available, best #{1}, table default)", networkRoutes.Count, bestNumber)
            For Each route As IBgpRoute In networkRoutes
                output.AppendLine().AppendFormat("  Refresh Epoch 1")
                output.AppendLine().AppendFormat("  Local")
                If Not route.LearnedFromRouterID.ToString = "0.0.0.0" Then
                    output.AppendLine().AppendFormat("    {0} from {1} ({2})", route.NextHop, route.NextHop, route.LearnedFromRouterID)
                Else
                    output.AppendLine().AppendFormat("    {0} from {1} ({2})", route.NextHop, route.NextHop, _topology.LocalRouterID)
                End If
                output.AppendLine().AppendFormat("      {0}", GetRouteDescription(route))
                output.AppendLine().AppendFormat("      rx pathid: 0, tx pathid: 0")
            Next

        Next

    End Sub

    Private Function GetRouteDescription(ByVal route As IBgpRoute) As String
        Dim parts As IList(Of String) = New List(Of String)
        If route.Origin = BgpAttributes.BgpOrigin.IGP Then
            parts.Add("Origin IGP")
        End If
        parts.Add(String.Format("metric {0}", route.Metric))
        parts.Add(String.Format("localpref {0}", route.LocalPreference))
        If route.NextHop.ToString = "0.0.0.0" Then
            parts.Add(String.Format("weight {0}", route.Weight))
        End If
        parts.Add("valid")
        If route.NextHop.ToString = "0.0.0.0" Then
            parts.Add("sourced")
            parts.Add("local")
        Else
            parts.Add("internal")
        End If
        If route.StatusCodes.Contains(BgpAttributes.BgpStatusCode.Best) Then
            parts.Add("best")
        End If
        Return String.Join(", ", parts)
    End Function

    Private Function GetBestRouteIndex(ByVal routes As IEnumerable(Of IBgpRoute)) As Integer
        Dim index As Integer = 0
        For Each route As IBgpRoute In routes
            If route.StatusCodes.Contains(BgpAttributes.BgpStatusCode.Best) Then
                Return index
            Else
                index += 1
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Removes duplicate networks by their string form and keeps them in the order their first
    ''' routes appear.
    ''' </summary>
    Private Function GetDistinctNetworks(ByVal routes As IEnumerable(Of IBgpRoute)) As IEnumerable(Of nsEngine.IPv4Subnet)
        Dim networks As IList(Of nsEngine.IPv4Subnet) = New List(Of nsEngine.IPv4Subnet)
        Dim seen As IList(Of String) = New List(Of String)
        For Each route As IBgpRoute In routes
            If Not seen.Contains(route.Network.ToString) Then
                networks.Add(route.Network)
                seen.Add(route.Network.ToString)
            End If
        Next

        Return networks
    End Function

    ''' <summary>
    ''' Also matches by string form and keeps the input order, so the best index counted on this
    ''' list matches the order of the route blocks.
    ''' </summary>
    Private Function GetRoutesForNetwork(ByVal network As nsEngine.IPv4Subnet, ByVal routes As IEnumerable(Of IBgpRoute)) As IEnumerable(Of IBgpRoute)
        Dim matches As IList(Of IBgpRoute) = New List(Of IBgpRoute)
        For Each route As IBgpRoute In routes
            If route.Network.ToString = network.ToString Then
                matches.Add(route)
            End If
        Next

        Return matches
    End Function
End Class
End Namespace
