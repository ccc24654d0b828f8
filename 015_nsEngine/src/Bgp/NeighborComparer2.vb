' Orders BGP sessions by their neighbor addresses, using the CompareTo method of each session's
' Neighbor value.
Namespace Bgp
Friend Class NeighborComparer2
    Implements Collections.Generic.IComparer(Of IBgpSession)

    Public Function Compare(ByVal x As IBgpSession, ByVal y As IBgpSession) As Integer Implements System.Collections.Generic.IComparer(Of IBgpSession).Compare
        Return x.Neighbor.CompareTo(y.Neighbor)
    End Function
End Class
End Namespace
