Imports nsEngine

Namespace AccessLists
    ''' <summary>
    ''' The device a BGP process and its peers run on: router ID, addresses, packet output, log.
    ''' </summary>
    Friend Interface DeviceBase
        Inherits IInterfaceStateNotifier, IInterfaceInfoProvider
        Event InterfaceAddressChanged As EventHandler(Of InterfaceAddressEventArgs)
        ReadOnly Property Logger() As Logging.ILogger
        Function GetRouterID() As IPv4Address
        Function GetIPv4SourceAddress(ByVal interfaceName As String) As IPv4Address
        Function GetLocalSourceAddressForDestinationAddress(ByVal address As IPv4Address) As IPv4Address
        Function IsPeerDirectlyConnected(ByVal peer As IPv4Address) As Boolean
        Sub SendPacket(ByVal packet As Forwarding.DataPacket)
    End Interface

    ''' <summary>
    ''' Raises an event when the line protocol of an interface goes up or down.
    ''' </summary>
    Friend Interface IInterfaceStateNotifier
        Event InterfaceProtocolStateChanged As EventHandler(Of InterfaceProtocolStateEventArgs)
    End Interface

    ''' <summary>
    ''' Reads the address, mask and protocol state of the device's interfaces by name.
    ''' </summary>
    Friend Interface IInterfaceInfoProvider
        Function GetInterfaceAddress(ByVal interfaceName As String) As IPv4Address
        Function GetInterfaceMask(ByVal interfaceName As String) As IPv4Mask
        Function GetInterfaceProtocolState(ByVal interfaceName As String) As InterfaceProtocolState
        Function GetProtocolUpInterfaces() As IEnumerable(Of String)
    End Interface
End Namespace
