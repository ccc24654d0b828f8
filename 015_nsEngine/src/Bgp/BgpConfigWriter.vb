' Writes one BGP process's "router bgp" configuration block to the output: a header with the
' process identifier, the log-neighbor-changes setting, an optional default local preference, then
' one line group per network statement and per peer. Networks and peers are not formatted here;
' the factory builds a command for each, and that command appends its own lines to the same
' output.
Namespace Bgp
    ''' <summary>
    ''' Writes the "router bgp" configuration block of a BGP process
    ''' </summary>
    Friend Class BgpConfigWriter
        Implements Api.CommandBase

        Protected ReadOnly _protocol As IBgpProcess
        Protected ReadOnly _factory As CommandFactory

        Public Sub New(ByVal protocol As IBgpProcess, ByVal factory As CommandFactory)
            Me._protocol = protocol
            Me._factory = factory
        End Sub

        Public Overridable Sub WriteRoutes(ByVal e As Api.CommandOutput) Implements Api.CommandBase.WriteRoutes
            Dim network As INetworkStatement
            Dim peer As INeighborConfig

            e.AppendLine().AppendFormat("router bgp {0}", Me._protocol.Identifier)

            ' Any state other than Enabled prints the "no" form, so a log-neighbor-changes line is
            ' written in every case.
            If Me._protocol.LogNeighborChanges = AccessLists.AdminState.Enabled Then
                e.AppendLine().AppendFormat(" bgp log-neighbor-changes")
            Else
                e.AppendLine().AppendFormat(" no bgp log-neighbor-changes")
            End If

            ' The local-preference line is written only when a value was explicitly configured; an
            ' empty nullable writes nothing.
            If Me._protocol.ConfiguredDefaultLocalPreference.HasValue Then
                e.AppendLine().AppendFormat(" bgp default local-preference {0}", Me._protocol.ConfiguredDefaultLocalPreference.Value)
            End If

            ' All network statements are written before any neighbor, each in the order its
            ' collection yields.
            For Each network In Me._protocol.Networks
                Me._factory.CreateNetworkCommand(network).WriteRoutes(e)
            Next

            For Each peer In Me._protocol.Peers
                Me._factory.CreateNeighborCommand(peer).WriteRoutes(e)
            Next
        End Sub

    End Class
End Namespace
