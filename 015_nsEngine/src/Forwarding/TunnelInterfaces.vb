Namespace Forwarding
    ''' <summary>
    ''' Marks a component that forwards packets as a tunnel interface.
    ''' </summary>
    Public Interface ITunnelInterface
    End Interface

    ''' <summary>
    ''' A tunnel interface that takes the address configured on it.
    ''' </summary>
    Public Interface ITunnelAddressHandler
        Sub ApplyAddressEvent(ByVal pAddress As InterfaceAddress)
    End Interface
End Namespace
