Imports nsEngine

Namespace NhrpProtocol
    ''' <summary>
    ''' A multicast target is sent to at its NBMA address.
    ''' </summary>
    Partial Public Class MulticastTarget

        Private ReadOnly Property RouteAddress As IPv4Address Implements Nhrp.IRouteInfo.NBMAAddress
            Get
                Return Me.NbmaAddress
            End Get
        End Property

        Private Function GetMulticastAddress() As IPv4Address Implements Nhrp.IRouteInfo.GetMulticastAddress
            Return Me.NbmaAddress
        End Function

        Private Function GetGroupAddress() As IPv4Address Implements Nhrp.IRouteInfo.GetGroupAddress
            Return Me.NbmaAddress
        End Function

    End Class
End Namespace
