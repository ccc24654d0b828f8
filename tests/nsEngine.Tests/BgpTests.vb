Imports nsEngine
Imports AccessLists
Imports BgpAttributes
Imports BgpRib

Public Class BgpTests

    ''' <summary>
    ''' The speaker the comparison asks for its AS and IGP distances: AS 100, every next hop at
    ''' IGP distance 0.
    ''' </summary>
    Private Class Speaker
        Implements BgpPathHost
        Public ReadOnly Property LocalAS As Integer Implements BgpPathHost.LocalAS
            Get
                Return 100
            End Get
        End Property
        Public Function FindIgpNeighborDistanceForRoute(ByVal path As BgpPath) As Integer Implements BgpPathHost.FindIgpNeighborDistanceForRoute
            Return 0
        End Function
    End Class

    Private Shared Function PathTo(ByVal network As String, ByVal nextHop As String, ByVal ParamArray asNumbers() As Integer) As BgpPath
        Dim path As New BgpPath(New IPv4Address(network), New IPv4Mask(16))
        path.NextHop = New IPv4Address(nextHop)
        path.LocalPreference = 100
        path.RoutePath.AsNumbers.AddRange(asNumbers)
        Return path
    End Function

    <Fact>
    Public Sub BestPath_AppliesTheSelectionStepsInOrder()
        Dim comparer As New BgpPathComparer(New Speaker)

        ' Weight beats a shorter AS path.
        Dim heavy As BgpPath = PathTo("10.1.0.0", "192.168.0.2", 200, 300, 400)
        heavy.Weight = 100
        Dim shortPath As BgpPath = PathTo("10.1.0.0", "192.168.0.3", 200)
        Assert.True(comparer.Compare(heavy, shortPath) < 0)

        ' Higher local preference beats a shorter AS path.
        Dim preferred As BgpPath = PathTo("10.1.0.0", "192.168.0.2", 200, 300)
        preferred.LocalPreference = 200
        Assert.True(comparer.Compare(preferred, shortPath) < 0)

        ' A locally originated path (next hop 0.0.0.0) beats a learned one.
        Dim local As BgpPath = PathTo("10.1.0.0", "0.0.0.0")
        Assert.True(comparer.Compare(shortPath, local) > 0)
        ' Two locally originated paths (no peer) tie through every step.
        Assert.Equal(0, comparer.Compare(local, PathTo("10.1.0.0", "0.0.0.0")))

        ' Then the shorter AS path, then IGP origin over incomplete, then the lower MED.
        Assert.True(comparer.Compare(shortPath, PathTo("10.1.0.0", "192.168.0.2", 200, 300)) < 0)
        Dim incomplete As BgpPath = PathTo("10.1.0.0", "192.168.0.2", 300)
        incomplete.Origin = BgpOrigin.Incomplete
        Assert.True(comparer.Compare(shortPath, incomplete) < 0)
        Dim lowMed As BgpPath = PathTo("10.1.0.0", "192.168.0.2", 300)
        lowMed.Med = 10
        shortPath.Med = 50
        Assert.True(comparer.Compare(lowMed, shortPath) < 0)

        ' Different prefixes are ordered by destination before any of these steps.
        Assert.True(comparer.Compare(PathTo("10.0.0.0", "192.168.0.2"), heavy) < 0)
    End Sub

    <Fact>
    Public Sub AsPathList_FirstMatchingEntryDecidesAndNoMatchDenies()
        Dim filter As New AccessList(1)
        filter.Add(New AccessListEntry("^200", AccessListAction.Deny))
        filter.Add(New AccessListEntry("300", AccessListAction.Permit))

        Assert.False(filter.ApplyFilter(PathTo("10.1.0.0", "192.168.0.2", 200, 300)))
        Assert.True(filter.ApplyFilter(PathTo("10.1.0.0", "192.168.0.2", 100, 300)))
        Assert.False(filter.ApplyFilter(PathTo("10.1.0.0", "192.168.0.2", 100)))
        Assert.False(New AccessList(2).ApplyFilter(PathTo("10.1.0.0", "192.168.0.2", 100)))

        ' A copied path gets its own AS path, so prepending to the copy leaves the original.
        Dim original As BgpPath = PathTo("10.1.0.0", "192.168.0.2", 100)
        Dim copy As New BgpPath(original)
        copy.AsPath.Segments.Add(65000)
        Assert.Equal("100", original.RoutePath.ToString())
        Assert.Equal("100 65000", copy.RoutePath.ToString())
    End Sub

End Class
