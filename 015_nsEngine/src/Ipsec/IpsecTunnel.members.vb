Namespace Ipsec
Partial Public Class IpsecTunnel

    ''' <summary>
    ''' The interface entry the tunnel runs over (the one holding its source address), as the VPN
    ''' check reads it.
    ''' </summary>
    Friend Function Source_Interface_Pointer(ByVal pEntries As nsEngine.[global].int_type()) As nsEngine.[global].int_type
        Return FindMatchingEntry(pEntries)
    End Function

    ''' <summary>
    ''' The interface entry the tunnel's traffic leaves by, matched when an interface changes state.
    ''' </summary>
    Friend Function Dest_Interface_Pointer(ByVal pEntries As nsEngine.[global].int_type()) As nsEngine.[global].int_type
        Return FindMatchingEntry(pEntries)
    End Function

    ''' <summary>
    ''' The interface under the tunnel changed state: the tunnel checks its availability again.
    ''' </summary>
    Friend Sub Attempt_TunnelConfig()
        QueueUpdate()
    End Sub

    ''' <summary>
    ''' Sends a routed packet into the tunnel towards the address.
    ''' </summary>
    Friend Sub SendPacket(ByVal pPacket As Api.InterfaceBinderBase, ByVal pAddress As nsEngine.IPv4Address)
        ForwardOutbound(pPacket, pAddress)
    End Sub

    ''' <summary>
    ''' NHRP packets arriving on the tunnel go to its NHRP client.
    ''' </summary>
    Friend ReadOnly Property AddressResolution() As Api.IMessageHandler(Of Api.InterfaceBinderBase)
        Get
            Return _nhrpClient
        End Get
    End Property

    ''' <summary>
    ''' The tunnel's source address (of its source interface), Nothing while none is configured.
    ''' </summary>
    Friend ReadOnly Property Source() As nsEngine.IPv4Address
        Get
            If _sourceLocator Is Nothing Then Return Nothing
            Return _sourceLocator.Address
        End Get
    End Property

    ''' <summary>
    ''' The configured tunnel destination, Nothing while none is configured.
    ''' </summary>
    Friend ReadOnly Property Destination() As nsEngine.IPv4Address
        Get
            If String.IsNullOrEmpty(_destination) Then Return Nothing
            Return New nsEngine.IPv4Address(_destination)
        End Get
    End Property

    ''' <summary>
    ''' True when the configured destination is the tunnel's own source address, so a
    ''' point-to-point tunnel has no far end.
    ''' </summary>
    Private Function DestinationIsSource() As Boolean
        If _sourceLocator Is Nothing OrElse _sourceLocator.Address Is Nothing Then Return False
        Return _destination = _sourceLocator.Address.ToString()
    End Function

End Class
End Namespace
