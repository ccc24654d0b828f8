' Renders an IBgpRouteTable as a 'show ip bgp' listing. WriteRoutes sorts the routes with
' RouteComparer and writes a fixed legend and column header. It then writes one row per route,
' taking the status column from GetStatusText and the path column from GetPathText. The sort
' places routes for the same network next to each other, and only the first of those rows shows
' the network.
Namespace Bgp
''' <summary>
''' Represents the cisco command 'show ip bgp'
''' </summary>
Friend Class BgpTableCommand
    Implements Api.CommandBase

    Private ReadOnly _topology As IBgpRouteTable

    Public Sub New(ByVal topology As IBgpRouteTable)
        _topology = topology
    End Sub

    Public Overridable Sub WriteRoutes(ByVal output As Api.CommandOutput) Implements Api.CommandBase.WriteRoutes
        ' SortedSet keeps only one of any routes that RouteComparer rates as equal (same address,
        ' mask, next hop and learned-from router ID), so only that one is listed.
        Dim routes As IEnumerable(Of IBgpRoute) = New SortedSet(Of IBgpRoute)(_topology.GetRoutes(), New RouteComparer())
        ' An empty table writes nothing, not even the legend or header.
        If routes.Count > 0 Then
            output.AppendLine().AppendFormat("BGP table version is {0}, local router ID is {1}", _topology.TableVersion, _topology.LocalRouterID)
            output.AppendLine().Append("Status codes: s suppressed, d damped, h history, * valid, > best, i - internal,")
            output.AppendLine().Append("              r RIB-failure, S Stale, m multipath, b backup-path, f RT-Filter,")
            output.AppendLine().Append("              x best-external, a additional-path, c RIB-compressed,")
            output.AppendLine().Append("Origin codes: i - IGP, e - EGP, ? - incomplete")
            output.AppendLine().Append("RPKI validation codes: V valid, I invalid, N Not found")
            output.AppendLine()
            output.AppendLine().AppendFormat("     {0,-17}{1,-20}{2,6}{3,7}{4,7} {5}", "Network", "Next Hop", "Metric", "LocPrf", "Weight", "Path")
            Dim previousNetwork As nsEngine.IPv4Subnet = Nothing
            For Each route As IBgpRoute In routes
                Dim networkText As String
                ' Networks are compared by their string form; a network that repeats the previous
                ' row's leaves the column blank.
                If previousNetwork IsNot Nothing AndAlso previousNetwork.ToString = route.Network.ToString Then
                    networkText = String.Empty
                Else
                    networkText = route.Network.ToString
                End If
                Dim statusText As String = GetStatusText(route.StatusCodes)
                Dim pathText As String = GetPathText(route.Path, route.Origin)
                Dim localPrefText As String
                If Not route.NextHop.ToString = "0.0.0.0" AndAlso route.StatusCodes.Contains(BgpAttributes.BgpStatusCode.Internal) Then
                    localPrefText = route.LocalPreference.ToString
                Else
                    localPrefText = String.Empty
                End If

                output.AppendLine().AppendFormat(" {0,-4}{1,-17}{2,-20}{3,6}{4,7}{5,7} {6}", statusText, networkText, route.NextHop, route.Metric, localPrefText, route.Weight, pathText)
                previousNetwork = route.Network
            Next

        End If
    End Sub

    ''' <summary>
    ''' Builds up to three characters: '*' if valid, then '&gt;' for best or a space, then 'i' if
    ''' internal, so valid, best and internal gives '*&gt;i' and valid alone gives '* '.
    ''' </summary>
    Private Function GetStatusText(ByVal statusCodes As IEnumerable(Of BgpAttributes.BgpStatusCode)) As String
        Dim text As String = String.Empty
        If statusCodes.Contains(BgpAttributes.BgpStatusCode.Valid) Then
            text = "*"
        End If
        If statusCodes.Contains(BgpAttributes.BgpStatusCode.Best) Then
            text += ">"
        Else
            text += " "
        End If
        If statusCodes.Contains(BgpAttributes.BgpStatusCode.Internal) Then
            text += "i"
        End If
        Return text
    End Function

    Private Function GetPathText(ByVal asPath As BgpAttributes.AsPath, ByVal origin As BgpAttributes.BgpOrigin) As String
        Dim parts As List(Of String) = New List(Of String)
        If origin = BgpAttributes.BgpOrigin.IGP Then
            parts.Add("i")
        ElseIf origin = BgpAttributes.BgpOrigin.EGP Then
            parts.Add("e")
        Else
            parts.Add("?")
        End If
        If asPath.AsNumbers.Count > 0 Then
            For Each asNumber As String In asPath.AsNumbers
                parts.Add(asNumber)
            Next

        End If
        ' The origin code was added first, so reversing moves it to the end and also reverses the
        ' AS numbers: 65001, 65002 with IGP origin give '65002 65001 i'.
        parts.Reverse()
        Return String.Join(" ", parts)
    End Function
End Class
End Namespace
