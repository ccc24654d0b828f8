' Builds the command objects that render BGP configuration and status output for one BGP instance.
' CommandFactory implements the route-lookup interface by wrapping the instance, or a subset of
' its sessions, in writer objects. NeighborCommand writes one neighbor's settings as a run of "
' neighbor <address> ..." lines. Each writer starts a new line before appending its text, so the
' output of several writers joins into separate, indented lines. The factory passes itself to
' writers that take it, so they can ask it for further commands.
Imports nsEngine
Imports Api
Imports RouteLookup
Imports Routing.Bgp
Imports AccessLists

Namespace Bgp

#Region "Bgp Basic Setting"

#Region "global bgp process - AS"

    Friend Class CommandFactory
        Implements IRouteLookup

        ''' <summary>
        ''' The single BGP instance that every command returned by this factory is built around.
        ''' </summary>
        Private ReadOnly _protocol As BgpInstance

        Public Sub New(ByVal protocol As BgpInstance)
            _protocol = protocol
        End Sub

        ''' <summary>
        ''' The factory hands itself to the configuration writer together with the instance.
        ''' </summary>
        Public Function GetDefaultRoute() As CommandBase Implements IRouteLookup.GetDefaultRoute
            Return New BgpConfigWriter(_protocol, Me)
        End Function

        ''' <summary>
        ''' Neighbor commands receive the factory, while network commands get only their statement.
        ''' </summary>
        Public Function CreateNeighborCommand(ByVal neighbor As INeighborConfig) As CommandBase
            Return New NeighborCommand(neighbor, Me)
        End Function

        Public Function CreateNetworkCommand(ByVal network As INetworkStatement) As CommandBase
            Return New NetworkCommand(network)
        End Function

        Public Function GetRoutes() As CommandBase Implements IRouteLookup.GetRoutes
            Return New NeighborDetailsWriter(_protocol.Sessions)
        End Function

        Public Function GetRoutesFor(ByVal address As IPv4Address) As CommandBase Implements IRouteLookup.GetRoutesFor
            Dim sessions As New List(Of IBgpSession)(_protocol.Sessions)

            ' The loop walks backwards so each RemoveAt shifts only entries that have already been
            ' visited, and no session is skipped.
            For index As Integer = sessions.Count - 1 To 0 Step -1
                If sessions(index).Neighbor <> address.ToString() Then
                    sessions.RemoveAt(index)
                End If
            Next

            Return New NeighborDetailsWriter(sessions)
        End Function

        Public Function GetAllRoutes() As CommandBase Implements IRouteLookup.GetAllRoutes
            Return New NeighborSummaryCommand(_protocol)
        End Function

        Public Function GetBgpTable() As CommandBase Implements IRouteLookup.GetBgpTable
            Return New BgpTableCommand(_protocol)
        End Function

        Public Function GetRouteDetail(ByVal address As IPv4Address) As CommandBase Implements IRouteLookup.GetRouteDetail
            Return New RouteDetailCommand(address, _protocol)
        End Function

        Public Function GetRouteTo(ByVal address As IPv4Address) As CommandBase Implements IRouteLookup.GetRouteTo
            Return New RouteSummaryWriter(New NeighborRouteTable(_protocol, address))
        End Function

    End Class

#End Region

#Region "bgp neighbor setting"

    ''' <summary>
    ''' Writes one neighbor's configuration. The remote-as line is written every time, and each
    ''' other line only when its setting is present.
    ''' </summary>
    Friend Class NeighborCommand
        Implements CommandBase

        Protected ReadOnly _neighbor As INeighborConfig
        Protected ReadOnly _factory As CommandFactory

        Public Sub New(ByVal peer As INeighborConfig, ByVal factory As CommandFactory)

            _neighbor = peer
            _factory = factory

        End Sub

        ''' <summary>
        ''' The order is fixed: remote-as, ebgp-multihop, password, disable-connected-check,
        ''' update-source, timers, next-hop-self, weight, then prefix-list, route-map and
        ''' filter-list, each with inbound before outbound.
        ''' </summary>
        Public Overridable Sub WriteRoutes(ByVal builder As CommandOutput) Implements CommandBase.WriteRoutes

            builder.AppendLine().AppendFormat(" neighbor {0} remote-as {1}", _neighbor.Neighbor.ToString(), _neighbor.RemoteAS.ToString())

            If (_neighbor.EbgpMultihop IsNot Nothing) Then
                builder.AppendLine().AppendFormat(" neighbor {0} ebgp-multihop {1}", _neighbor.Neighbor.ToString(), _neighbor.EbgpMultihop.ToString())
            End If

            If (Not String.IsNullOrEmpty(_neighbor.Password)) Then
                builder.AppendLine().AppendFormat(" neighbor {0} password {1}", _neighbor.Neighbor.ToString(), _neighbor.Password)
            End If

            ' Only an explicit Disabled produces the line; Nothing and Enabled both write nothing.
            If (Not _neighbor.ConnectedCheck Is Nothing AndAlso _neighbor.ConnectedCheck = AdminState.Disabled) Then

                builder.AppendLine().AppendFormat(" neighbor {0} disable-connected-check", _neighbor.Neighbor.ToString())
            End If

            If _neighbor.UpdateSource IsNot Nothing Then
                builder.AppendLine().AppendFormat(" neighbor {0} update-source {1}", _neighbor.Neighbor.ToString(), _neighbor.UpdateSource.ToString())
            End If

            ' One timers line holds keepalive then holdtime, and it is written when both are
            ' set.
            If (_neighbor.Keepalive IsNot Nothing AndAlso _neighbor.Holdtime IsNot Nothing) Then
                builder.AppendLine().AppendFormat(" neighbor {0} timers {1} {2}", _neighbor.Neighbor.ToString(), _neighbor.Keepalive.ToString(), _neighbor.Holdtime.ToString())
            End If

            If _neighbor.NextHopSelf = AdminState.Enabled Then

                builder.AppendLine().AppendFormat(" neighbor {0} next-hop-self", _neighbor.Neighbor.ToString())
            End If

            If (Not _neighbor.Weight Is Nothing) Then

                builder.AppendLine().AppendFormat(" neighbor {0} weight {1}", _neighbor.Neighbor.ToString(), _neighbor.Weight.ToString())
            End If

            ' Prefix lists, route maps and filter lists are written by their Identifier only, not
            ' by their contents.
            If (_neighbor.InboundPrefixList IsNot Nothing) Then

                builder.AppendLine().AppendFormat(" neighbor {0} prefix-list {1} in", _neighbor.Neighbor.ToString(), _neighbor.InboundPrefixList.Identifier)
            End If

            If (_neighbor.OutboundPrefixList IsNot Nothing) Then

                builder.AppendLine().AppendFormat(" neighbor {0} prefix-list {1} out", _neighbor.Neighbor.ToString(), _neighbor.OutboundPrefixList.Identifier)
            End If

            If (_neighbor.InboundRouteMap IsNot Nothing) Then

                builder.AppendLine().AppendFormat(" neighbor {0} route-map {1} in", _neighbor.Neighbor.ToString(), _neighbor.InboundRouteMap.Identifier)
            End If

            If (_neighbor.OutboundRouteMap IsNot Nothing) Then

                builder.AppendLine().AppendFormat(" neighbor {0} route-map {1} out", _neighbor.Neighbor.ToString(), _neighbor.OutboundRouteMap.Identifier)
            End If

            If (_neighbor.InboundFilterList IsNot Nothing) Then

                builder.AppendLine().AppendFormat(" neighbor {0} filter-list {1} in", _neighbor.Neighbor.ToString(), _neighbor.InboundFilterList.Identifier)
            End If

            If (_neighbor.OutboundFilterList IsNot Nothing) Then

                builder.AppendLine().AppendFormat(" neighbor {0} filter-list {1} out", _neighbor.Neighbor.ToString(), _neighbor.OutboundFilterList.Identifier)
            End If

        End Sub

    End Class

#End Region

#End Region

End Namespace
