Imports nsEngine
Imports NhrpProtocol

Public Class NhrpTunnelTests

    <Fact>
    Public Sub CacheEntry_ResolvesOnRegistrationAndGoesDownWhenDeactivated()
        Dim peer As New IPv4Address("172.16.0.2")
        Dim entry As New CacheEntry("Tunnel0", New IPv4Subnet(peer, New IPv4Mask(32)), peer, New IPv4Address("0.0.0.0"))

        ' An entry without an NBMA address is incomplete and still being resolved.
        Assert.Equal(EntryKind.Incomplete, DirectCast(entry, INhrpEntry).Kind)
        Assert.Equal(Nhrp.EntryState.NHRP, DirectCast(entry, Nhrp.IEntryState).State)
        Assert.Equal("incomplete", EntryFormatter.FormatType(entry))
        Assert.Equal("never expire", EntryFormatter.FormatExpiry(entry))

        ' A registration gives it the sender's NBMA address and the holding time.
        Dim registration As New ResolutionRequest()
        registration.RequestType = NhrpPacketType.RegistrationRequest
        registration.HoldingTime = 300
        registration.SourceNbmaAddress = New IPv4Address("192.0.2.2")
        entry.RefreshFromRequest(registration, False)

        Assert.Equal("dynamic", EntryFormatter.FormatType(entry))
        Assert.Equal("192.0.2.2", DirectCast(entry, Nhrp.IEntryState).NBMAAddress.ToString())
        Assert.Equal(Nhrp.EntryState.Up, DirectCast(entry, Nhrp.IEntryState).State)
        Dim remaining As TimeSpan = DirectCast(entry, INhrpEntry).ExpiryTime
        Assert.InRange(remaining.TotalSeconds, 290.0, 300.0)
        Assert.Contains(Nhrp.PeerFlag.Dynamic, DirectCast(entry, Nhrp.IEntryTimer).Attributes)

        ' The tunnel going down deactivates the entry.
        DirectCast(entry, Nhrp.IEntryState).Deactivate()
        Assert.Equal(Nhrp.EntryState.Down, DirectCast(entry, Nhrp.IEntryState).State)
    End Sub

    <Fact>
    Public Sub Encapsulator_StampsTheTunnelKeyAndRejectsAnotherKey()
        Dim tunnel As New Ipsec.IpsecTunnel("Tunnel0")
        tunnel.ApplyLifetimeEvent(New Ipsec.KeyOption With {.Key = 1234UI})
        Dim encapsulator As New Ipsec.Encapsulator(tunnel)
        Dim inner As New ResolutionRequest()

        Dim outer As Ipsec.TunnelPacket = Nothing
        Assert.True(encapsulator.Encapsulate(inner, outer).Success)
        Assert.Equal(1234UI, outer.Key)

        Dim unwrapped As Api.InterfaceBinderBase = Nothing
        Assert.True(encapsulator.Decapsulate(outer, unwrapped).Success)
        Assert.Same(inner, unwrapped)

        ' After the key changes, a packet wrapped with the old key is refused.
        tunnel.ApplyLifetimeEvent(New Ipsec.KeyOption With {.Key = 99UI})
        unwrapped = Nothing
        Dim result As Ipsec.EncapsulationResult = encapsulator.Decapsulate(outer, unwrapped)
        Assert.False(result.Success)
        Assert.Equal("Tunnel key mismatch; expected 99 and received 1234.", result.Message)
        Assert.Null(unwrapped)
    End Sub

    <Fact>
    Public Sub Tunnel_WithAStaticMappingAndNoServer_ResolvesAnUnknownAddressToNoPeer()
        Dim tunnel As New Ipsec.IpsecTunnel("Tunnel0")
        tunnel.NhrpClient.ProcessConfigChange(New CacheEntryMessage With {.Mapping = New NbmaMapping(New IPv4Address("10.0.0.1"), New IPv4Address("192.0.2.1"))})
        Assert.Empty(tunnel.TunnelEntries.ResolveRoutes(New IPv4Address("10.0.0.3")))
    End Sub

    <Fact>
    Public Sub RegistrationReply_FromAListedServerWithoutACacheEntry_IsTaken()
        Dim tunnel As New Ipsec.IpsecTunnel("Tunnel0")
        tunnel.ApplyAddressEvent(New Forwarding.InterfaceAddress With {.Address = New IPv4Address("10.0.0.2"), .Mask = New IPv4Mask(24)})
        tunnel.NhrpClient.UpdateCurrentTime(New NetworkIdMessage With {.NetworkId = 1})
        tunnel.NhrpClient.UpdateNextHop(New NhsServerMessage(New NhsAddressedServer With {.Address = New IPv4Address("10.0.0.1")}))
        tunnel.NhrpClient.Forward(New ResolutionRequest With {.RequestType = NhrpPacketType.RegistrationReply,
            .Destination = New IPv4Address("10.0.0.2"), .ClientProtocolAddress = New IPv4Address("10.0.0.1")})
    End Sub

End Class
