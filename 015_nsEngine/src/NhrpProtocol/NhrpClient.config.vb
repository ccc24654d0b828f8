Namespace NhrpProtocol
    Partial Public Class NhrpClient

        ''' <summary>
        ''' "ip nhrp network-id": the value the client keeps as its current time (0 when negated).
        ''' </summary>
        Private Function GetNetworkId() As UInt32 Implements INhrpDataSource.GetNetworkId
            Return DirectCast(Me, IClockState).GetCurrentTime()
        End Function

        ''' <summary>
        ''' "ip nhrp map multicast dynamic": the client takes the packets of the interface.
        ''' </summary>
        Private Function IsMulticastDynamic() As Boolean Implements INhrpDataSource.IsMulticastDynamic
            Return DirectCast(Me, IClockState).GetIsSubscribed()
        End Function

        Private Function IsShortcutEnabled() As Boolean Implements INhrpDataSource.IsShortcutEnabled
            Return DirectCast(Me, IClockState).GetIsEnabled()
        End Function

        Private Function IsRedirectEnabled() As Boolean Implements INhrpDataSource.IsRedirectEnabled
            Return DirectCast(Me, IClockState).GetIsReady()
        End Function

    End Class
End Namespace
