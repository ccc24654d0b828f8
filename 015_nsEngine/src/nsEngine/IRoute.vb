Namespace nsEngine
    ''' <summary>
    ''' A route computed by a routing protocol and handed to the routing table.
    ''' </summary>
    Public Interface IRoute
        ReadOnly Property IsMarkedForRemoval() As Boolean
        ReadOnly Property Metric() As Integer
        ReadOnly Property NetworkAddress() As IIPSubnet
        ReadOnly Property NextHopAddress() As IIPAddress
        ReadOnly Property OutgoingInterface() As String
        ReadOnly Property RouteType() As String
        ReadOnly Property Tag() As Integer
    End Interface
End Namespace
