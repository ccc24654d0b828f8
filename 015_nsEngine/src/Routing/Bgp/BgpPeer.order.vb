Imports BgpRib

Namespace Routing.Bgp
Partial Friend NotInheritable Class BgpPeer
    Implements IComparer(Of BgpPath)

    ''' <summary>
    ''' The peer's inbound and outbound tables keep paths in the best-path order of its BGP
    ''' instance.
    ''' </summary>
    Private Function ComparePaths(ByVal x As BgpPath, ByVal y As BgpPath) As Integer Implements IComparer(Of BgpPath).Compare
        Return New BgpPathComparer(Me._instance).Compare(x, y)
    End Function

End Class
End Namespace
