Namespace nsEngine
''' <summary>
''' An OSPF statement that places interfaces in an area (OspfNetwork, OspfAreaMask).
''' </summary>
Friend Interface IInterfaceMask
    ReadOnly Property AreaID() As Integer
    Function Covers(ByVal pInterface As IOspfInterface) As Boolean
    Function IsProcessConfig() As Boolean
    Function Show(Optional ByVal pIndention As String = "") As String
    Function ShowRunningConfig(Optional ByVal pIndention As String = "") As String
End Interface
End Namespace
