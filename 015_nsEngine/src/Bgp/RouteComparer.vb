' Compares BGP routes field by field: address, then mask, then next hop, then learned-from router
' ID, returning the first non-zero result. Zero comes back only when all four match, and that is
' what makes the SortedSet in BgpTableCommand treat two routes as one entry.
Namespace Bgp
''' <summary>
''' Orders BGP routes by network address, mask, next hop and the router they were learned from
''' </summary>
Friend Class RouteComparer
    Implements IComparer(Of IBgpRoute)

    Function Compare(ByVal x As IBgpRoute, ByVal y As IBgpRoute) As Integer Implements IComparer(Of IBgpRoute).Compare
        Dim result As Integer
        Dim addressResult As Integer = x.Network.Address.CompareTo(y.Network.Address)
        If addressResult = 0 Then
            Dim maskResult As Integer = x.Network.Mask.CompareTo(y.Network.Mask)
            If maskResult = 0 Then
                Dim nextHopResult As Integer = x.NextHop.CompareTo(y.NextHop)
                If nextHopResult = 0 Then
                    result = x.LearnedFromRouterID.CompareTo(y.LearnedFromRouterID)
                Else
                    result = nextHopResult
                End If
            Else
                result = maskResult
            End If
        Else
            result = addressResult
        End If
        Return result
    End Function
End Class
End Namespace
