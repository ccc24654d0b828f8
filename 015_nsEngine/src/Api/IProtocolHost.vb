Namespace Api
    ''' <summary>
    ''' A protocol instance on a device (BGP process, tunnel) that takes the payloads addressed to it.
    ''' </summary>
    Public Interface IProtocolHost(Of T)
        Sub Process(ByVal data As T)
    End Interface
End Namespace
