' Linear first-match searches over static NBMA mappings and multicast targets, comparing addresses
' by their ToDecimal values; each returns Nothing when no item matches.
Imports nsEngine
Imports System.Collections.Generic

Namespace NhrpProtocol

    Public Module NbmaLookup


        'LookupStaticMapping - first match
        Public Function FindMappingByDestination(ByVal static_addres_mappings As IEnumerable(Of NbmaMapping), ByVal find As IPv4Address) As NbmaMapping
            For Each item As NbmaMapping In static_addres_mappings
                ' Matches on the destination address, not the NBMA address, so the result supplies
                ' the NBMA endpoint for a given protocol address.
                If item.DestinationAddress.ToDecimal = find.ToDecimal Then Return item
            Next
            Return Nothing
        End Function

        'LookupMulticastMapping - first match
        Public Function FindMulticastTarget(ByVal static_multicast_mappings As IEnumerable(Of MulticastTarget), ByVal find As IPv4Address) As MulticastTarget
            For Each item As MulticastTarget In static_multicast_mappings
                If item.NbmaAddress.ToDecimal = find.ToDecimal Then Return item
            Next
            Return Nothing
        End Function

    End Module


End Namespace
