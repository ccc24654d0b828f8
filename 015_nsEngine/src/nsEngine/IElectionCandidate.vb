Namespace nsEngine
    ''' <summary>
    ''' A router taking part in the DR/BDR election on a broadcast network: the interface itself
    ''' or one of its neighbors.
    ''' </summary>
    Friend Interface IElectionCandidate
        ReadOnly Property IPAddress() As IIPAddress
        ReadOnly Property RouterID() As IPv4Address
        ReadOnly Property RouterPriority() As Integer
        ReadOnly Property UniqueID() As IIPAddress
        Function CompareTo(ByVal pCandidate As IElectionCandidate) As Integer
        Function HasDeclaredSelfBdr() As Boolean
        Function HasDeclaredSelfDR() As Boolean
    End Interface

    ''' <summary>
    ''' Decides whether an adjacency is to be formed with a neighbor.
    ''' </summary>
    Friend Interface IAdjacencyDelegate
        Function ShouldFormAdjacency(ByVal pNeighbor As OspfNeighbor) As Boolean
    End Interface
End Namespace
