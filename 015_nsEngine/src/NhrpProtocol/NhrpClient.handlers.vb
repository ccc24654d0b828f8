Imports nsEngine

Namespace NhrpProtocol
    Partial Public Class NhrpClient

        ''' <summary>
        ''' The interface the client runs on, for the peer list.
        ''' </summary>
        Private ReadOnly Property NotifierInterfaceName As String Implements Nhrp.INextHopNotifier.InterfaceName
            Get
                Return _NhrpInterface.InterfaceName
            End Get
        End Property

        ''' <summary>
        ''' As next hop server: a client registers its tunnel address with its NBMA address. The
        ''' registration goes into the cache (new entry, or the existing one refreshed) and is
        ''' answered with a registration reply that names this server, so the client can match it.
        ''' </summary>
        Private Sub HandleRegistrationRequest(ByVal e As ResolutionRequest)
            If CurrentTime <> 0 Then
                LearnRequester(e)
                If IsMulticastDynamic() AndAlso NbmaLookup.FindMulticastTarget(_MulticastTargets, e.SourceNbmaAddress) Is Nothing Then
                    _MulticastTargets.Add(New MulticastTarget(e.SourceNbmaAddress))
                End If
                SendReply(NhrpPacketType.RegistrationReply, e)
            End If
        End Sub

        ''' <summary>
        ''' As the resolved target: the requester's tunnel and NBMA addresses are learned, and the
        ''' reply carries this router's own, which the requester stores for a direct tunnel.
        ''' </summary>
        Private Sub HandleResolutionRequest(ByVal e As ResolutionRequest)
            If CurrentTime <> 0 Then
                LearnRequester(e)
                SendReply(NhrpPacketType.ResolutionReply, e)
            End If
        End Sub

        Private Sub LearnRequester(ByVal e As ResolutionRequest)
            Dim entry As CacheEntry = CacheEntryLookup.FindByNextHop(NextHopCache, e.Source)
            If entry Is Nothing Then
                entry = New CacheEntry(_NhrpInterface.InterfaceName, New IPv4Subnet(e.Source, New IPv4Mask(32)), e.Source, e.SourceNbmaAddress)
                entry.RefreshFromRequest(e, False)
                NextHopCache.AddNextHop(entry)
            Else
                entry.Refresh(e)
            End If
        End Sub

        Private Sub SendReply(ByVal type As NhrpPacketType, ByVal e As ResolutionRequest)
            Dim reply As New ResolutionRequest()
            reply.RequestType = type
            reply.HoldingTime = e.HoldingTime
            reply.RequestId = e.RequestId
            reply.Destination = e.Source
            reply.Source = _NhrpInterface.TunnelAddress
            reply.SourceNbmaAddress = _NhrpInterface.SourceNbmaAddress
            reply.ClientProtocolAddress = _NhrpInterface.TunnelAddress
            _NhrpInterface.ForwardOutbound(reply, e.Source)
        End Sub

    End Class
End Namespace
