Imports nsEngine
Imports nsEngine.[global]

Namespace Api
    ''' <summary>
    ''' Line and protocol state of an interface or tunnel. Unknown is 0, the value of an unset
    ''' state; the component, multilink and tunnel names of up and down are the same states.
    ''' </summary>
    Public Enum AvailabilityState As Integer
        Unknown = 0
        Up = 1
        Down = 2
        Connected = Up
        Available = Up
        Disconnected = Down
        Unavailable = Down
    End Enum

    ''' <summary>
    ''' Whether a component is engaged; Disconnected is 0, the value of an unset mode.
    ''' </summary>
    Public Enum ModeState As Integer
        Disconnected = 0
        Connected = 1
        Active = Connected
        ListFilled = 2
    End Enum

    ''' <summary>
    ''' The passive-interface default of a routing process: Enabled makes every interface passive
    ''' unless named. Disabled is 0, the value of an unset default.
    ''' </summary>
    Public Enum PassiveDefault As Integer
        Disabled = 0
        Enabled = 1
        None = Disabled
        Passive = Enabled
        PassiveActual = Enabled
        emEnabled = Enabled
    End Enum

    ''' <summary>
    ''' Receives a message and hands it on (forwarders, tunnels, NHRP).
    ''' </summary>
    Public Interface IMessageHandler(Of T)
        Sub Forward(ByVal message As T)
    End Interface

    ''' <summary>
    ''' An interface that queues received packets and tells when it has new ones
    ''' (StatefulComponent): packet_queue hands over the queued packets.
    ''' </summary>
    Public Interface IItemSource
        Event Notified As EventHandler(Of EventArgs)
        Function packet_queue() As IEnumerable(Of InterfaceBinderBase)
        ReadOnly Property name_pretty As String
    End Interface

    ''' <summary>
    ''' Base of the parsers that read interface names from the command line.
    ''' </summary>
    Public MustInherit Class InterfaceParserBase
    End Class

    ''' <summary>
    ''' An interface that packets can be handed to.
    ''' </summary>
    Public Interface IInterfaceHandle
        Inherits InterfaceHandle(Of Forwarding.DataPacket)
        ReadOnly Property InterfaceName As String
        Sub NotifyPacket(ByVal packet As Forwarding.DataPacket)
    End Interface

    ''' <summary>
    ''' The address, mask and state of an interface found by name or address.
    ''' </summary>
    Public Interface IInterfaceResult
        ReadOnly Property InterfaceIPv4Address As IPv4Address
        ReadOnly Property InterfaceIPv4Mask As IPv4Mask
        ReadOnly Property InterfaceState As AvailabilityState
    End Interface

    ''' <summary>
    ''' The device's access lists by name or number (clsDocument).
    ''' </summary>
    Friend Interface IPacketSink
        Function FindAclByIdentity(ByVal identity As String) As AccessList
    End Interface

    ''' <summary>
    ''' The device's prefix lists by name (clsDocument).
    ''' </summary>
    Friend Interface IInterfaceEvents2
        Function FindPrefixListByName(ByVal name As String) As PrefixFilters.IPv4PrefixList
    End Interface

    ''' <summary>
    ''' The device's interfaces by name (clsDocument).
    ''' </summary>
    Public Interface ICommandEvents
        Function FindInterfaceByName(ByVal name As String) As IInterfaceResult
    End Interface

    ''' <summary>
    ''' The device's interfaces by address (clsDocument).
    ''' </summary>
    Public Interface IAccessListEvents
        Function FindInterfaceByAddress(ByVal address As IPv4Address) As IInterfaceHandle
    End Interface

    ''' <summary>
    ''' Line and protocol changes of an interface, handled by the device.
    ''' </summary>
    Friend Interface IInterfaceEvents
        Sub ProtocolUp(ByVal sender As Object, ByVal e As AvailabilityEventArgs)
        Sub ProtocolDown(ByVal sender As Object, ByVal e As AvailabilityEventArgs)
        Sub LineUp(ByVal sender As Object, ByVal e As ModeEventArgs)
        Sub LineDown(ByVal sender As Object, ByVal e As ModeEventArgs)
        Sub LineAdminDown(ByVal sender As Object, ByVal e As ModeIdleEventArgs)
    End Interface
End Namespace
