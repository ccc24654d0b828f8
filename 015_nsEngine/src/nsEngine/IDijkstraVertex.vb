Namespace nsEngine
    ''' <summary>
    ''' A node of the shortest-path tree: a router or network LSA.
    ''' </summary>
    Public Interface IDijkstraVertex
        ReadOnly Property Edges() As IDijkstraEdge()
        ReadOnly Property ID() As String
        ReadOnly Property IsRouter() As Boolean
    End Interface

    ''' <summary>
    ''' A link from one vertex to another with its cost.
    ''' </summary>
    Public Interface IDijkstraEdge
        ReadOnly Property Cost() As Integer
        ReadOnly Property ID() As String
        ReadOnly Property NextHopAddress() As IIPAddress
    End Interface
End Namespace
