' Orders neighbor statistics by neighbor ID alone, using the ID type's own CompareTo.
Namespace Bgp
Friend Class NeighborIdComparer
    Implements IComparer(Of IBgpNeighborStatistics)

    Function Compare(ByVal x As IBgpNeighborStatistics, ByVal y As IBgpNeighborStatistics) As Integer Implements IComparer(Of IBgpNeighborStatistics).Compare
        Return x.NeighborID.CompareTo(y.NeighborID)
    End Function
End Class
End Namespace
