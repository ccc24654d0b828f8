Namespace Api
    ''' <summary>
    ''' An interface that packets of type T can be sent out of.
    ''' </summary>
    Public Interface InterfaceHandle(Of T)
        Sub ForwardOutbound(ByVal packet As T)
    End Interface

    ''' <summary>
    ''' A component that sends packets of type T towards an address (a tunnel to a peer).
    ''' </summary>
    Public Interface PeerHandle(Of T)
        Sub ForwardOutbound(ByVal packet As T, ByVal address As nsEngine.IPv4Address)
    End Interface
End Namespace
