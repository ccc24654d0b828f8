Imports Routing2

Namespace AccessLists
    Partial Friend MustInherit Class BgpPeer

        ''' <summary>
        ''' Raised when the best paths of the host process change, with the paths this peer is to
        ''' advertise and withdraw.
        ''' </summary>
        Public Event IncomingPacketDelayed As EventHandler(Of RouteTableChangedEventArgs)

        Friend Sub OnOutboundRoutesChanged(ByVal e As RouteTableChangedEventArgs)
            RaiseEvent IncomingPacketDelayed(Me, e)
        End Sub

        ''' <summary>
        ''' A peer's output comes from the process that owns it.
        ''' </summary>
        Private Function GetOutputBuilderFactory() As RouteLookup.IRouteLookup Implements Api.IPeerHost.GetOutputBuilderFactory
            Return _hostProtocol.GetOutputBuilderFactory()
        End Function

    End Class
End Namespace
