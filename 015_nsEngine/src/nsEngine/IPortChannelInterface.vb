Namespace nsEngine
''' <summary>
''' A port-channel (EtherChannel) bundle: its member ports, protocol and state.
''' </summary>
Public Interface IPortChannelInterface

    Enum ePortChannelProtocol
        None = 0
        pagp = 1
        lacp = 2
    End Enum

    ReadOnly Property Age As String
    Sub AddPort(ByVal interfaceIndex As Integer)
    Sub DeletePort(ByVal interfaceIndex As Integer)
    Property GroupCapabilities As String
    Property HotStandByPort As String
    Property LacpMaster As Boolean
    Property LacpPortPool As Integer()
    Property LastBundledInfo As PortChannelLastBundled
    Property LogicalSlotPort As String
    Property NumberOfLacpPorts As Integer
    Property NumberofPorts As Integer
    Property PortChannelNumber As Integer
    Property Ports As Integer()
    Property PortSecurity As Boolean
    ReadOnly Property ProtocolString() As String
    Property State() As String
    Property Protocol() As ePortChannelProtocol

End Interface
End Namespace
