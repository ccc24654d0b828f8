' Returns the first entry whose next-hop address text equals the sought one, or Nothing. Each item
' is cast to CacheEntry, so the list must hold only CacheEntry objects.
Imports nsEngine

Namespace NhrpProtocol

    Public Module CacheEntryLookup

#Region " Entire Module "

        'LookupInterface - first match
        Public Function FindByNextHop(ByVal interfaces As IEnumerable(Of NextHop), ByVal find As IPv4Address) As CacheEntry
            For Each item As CacheEntry In interfaces
                If item.NextHopAddress.ToString = find.ToString Then Return item
            Next
            Return Nothing
        End Function

#End Region

    End Module

End Namespace
