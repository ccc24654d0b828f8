Namespace nsEngine
    ''' <summary>
    ''' An OSPF-enabled router interface (broadcast, point-to-point or loopback) as its area sees it.
    ''' </summary>
    Friend Interface IOspfInterface
        ReadOnly Property Address() As IIPAddress
        ReadOnly Property AreaID() As Double
        Property Authentication() As OspfAuthentication
        Property Bandwidth() As Integer
        WriteOnly Property Callback() As IOspfInterfaceEventHandler
        Property ConfiguredCost() As Integer
        ReadOnly Property Cost() As Integer
        Property HelloInterval() As Integer
        Property InterfaceID() As Integer
        Property IsPassive() As Boolean
        Property LinkLocal() As String
        ReadOnly Property Mask() As IIPSubnetMask
        ReadOnly Property Name() As String
        ReadOnly Property NeighborCount() As Integer
        ReadOnly Property Neighbors() As UnorderedList
        ReadOnly Property ProcessID() As Integer
        Property RouterDeadInterval() As Integer
        ReadOnly Property RouterID() As IPv4Address
        Property RouterPriority() As Integer
        ReadOnly Property State() As OspfBaseInterface.eOspfInterfaceState
        ReadOnly Property UniqueID() As IPv4Address
        Sub ConfigureAddress(ByVal pAddress As IIPAddress, ByVal pMask As IIPSubnetMask)
        Sub ConfigureAreaMask(ByVal pProcessID As Double, ByVal pAreaID As Double, ByVal pValue As Boolean)
        Function FullNeighborsExist() As Boolean
        Function GetRouterLinks() As UnorderedList
        Sub InterfaceDown()
        Sub InterfaceUp(ByVal pAreaDatabaseProvider As IOspfAreaDBProvider, ByVal pProcessID As Double, ByVal pRouterID As IPv4Address)
        Function IsDesignatedRouter() As Boolean
        Sub ProcessPacket(ByVal pPacket As IOspfPacket)
        Sub ResetInterface()
        Function ShowInterface(ByVal pProcessID As Double, Optional ByVal pIndention As String = "", Optional ByVal pBrief As Boolean = False) As String
        Function ShowNeighbors(Optional ByVal pIndention As String = "", Optional ByVal pDetail As Boolean = False) As String
        Function ShowRunningConfig(Optional ByVal pIndention As String = "") As String
        Sub Terminate()
    End Interface
End Namespace
