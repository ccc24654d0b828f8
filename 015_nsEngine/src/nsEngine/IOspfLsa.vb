Namespace nsEngine
    ''' <summary>
    ''' A link-state advertisement of any type held in an area or external database.
    ''' </summary>
    Friend Interface IOspfLsa
        ReadOnly Property Length() As Integer
        ReadOnly Property LinkCount() As Integer
        ReadOnly Property Links() As Collection
        Property OspfLsaHeader() As OspfLsaHeader
        Function Clone() As IOspfLsa
        Function CompareTo(ByVal pLsa As IOspfLsa) As Integer
        Function ShowDetail(Optional ByVal pIndention As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String
        Function ShowSummary(Optional ByVal pIndention As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String
        Function ToString_Renamed() As String
    End Interface

    ''' <summary>
    ''' One link listed in a router or network LSA.
    ''' </summary>
    Public Interface IOspfLsaLink
        ReadOnly Property ID() As IIPAddress
        ReadOnly Property Metric() As Integer
    End Interface

    ''' <summary>
    ''' An LSA that yields routes once the shortest-path tree reaches it.
    ''' </summary>
    Public Interface IOspfRouteProvider
        Function GetRoutes(ByVal pCostToNode As Integer, ByVal pNextHopAddress As IIPAddress, ByVal pOutInterface As String) As UnorderedList
    End Interface
End Namespace
