' Turns NHRP data sources into text: a listing of every cache entry, the same listing with pending
' requesters, and the interface's NHRP settings as IOS-style command lines. The single-source
' overloads wrap the source in a one-item list and pass it to the list versions. Those walk each
' source's cache entries in order and join EntryFormatter's output.
Imports System.Text
Imports nsEngine

Namespace NhrpProtocol

    Public Module ConfigWriter

#Region " Client Interface "

        Public Function FormatCacheEntries(ByVal this As INhrpDataSource) As String
            Return FormatCacheEntries(New List(Of INhrpDataSource)({this}))
        End Function

        Public Function FormatCacheEntries(ByVal entities As IEnumerable(Of INhrpDataSource)) As String
            Dim result As New StringBuilder
            For Each entity As INhrpDataSource In entities
                ' Each entry's detail block ends without a newline, so AppendLine separates the
                ' entries here.
                For Each item As CacheEntry In entity.GetCacheEntries()
                    result.AppendLine(EntryFormatter.FormatDetails(item))
                Next item
            Next entity
            Return result.ToString
        End Function

#End Region

#Region " Client Request "

        Public Function FormatCacheEntriesWithRequests(ByVal this As INhrpDataSource) As String
            Return FormatCacheEntriesWithRequests(New List(Of INhrpDataSource)({this}))
        End Function

        Public Function FormatCacheEntriesWithRequests(ByVal entities As IEnumerable(Of INhrpDataSource)) As String
            Dim result As New StringBuilder
            For Each entity As INhrpDataSource In entities
                For Each item As CacheEntry In entity.GetCacheEntries()
                    ' Append is used rather than AppendLine because FormatDetailsWithRequests
                    ' already ends each block with a newline.
                    result.Append(EntryFormatter.FormatDetailsWithRequests(item))
                Next item
            Next entity
            Return result.ToString
        End Function

#End Region

#Region " Configure "

        'Note: dynamic is an IOS keyword
        'Note: there is no support for alias and nat-config
        Public Function FormatConfig(ByVal this As INhrpDataSource) As String
            ' Lines come out in a fixed order: multicast dynamic, multicast targets, static maps,
            ' network-id, servers, shortcut, redirect. Each is indented by one space as an
            ' interface sub-command. The network-id line is left out when the ID is 0, so an ID of
            ' 5 yields " ip nhrp network-id 5".
            Dim result As New StringBuilder
            If this.IsMulticastDynamic() Then result.AppendLine(" ip nhrp map multicast dynamic")
            For Each item In this.GetMulticastTargets()
                result.AppendLine(String.Format(" ip nhrp map multicast {0}", item.NbmaAddress.ToString))
            Next item
            For Each item In this.GetStaticMappings()
                result.AppendLine(String.Format(" ip nhrp map {0} {1}", item.DestinationAddress.ToString, item.NbmaAddress.ToString))
            Next item
            If this.GetNetworkId() <> 0 Then result.AppendLine(String.Format(" ip nhrp network-id {0}", this.GetNetworkId()))
            For Each item In this.GetServers()
                result.AppendLine(String.Format(" ip nhrp nhs {0}", item.ToString))
            Next item
            If this.IsShortcutEnabled() Then result.AppendLine(" ip nhrp shortcut")
            If this.IsRedirectEnabled() Then result.AppendLine(" ip nhrp redirect")
            Return result.ToString
        End Function

#End Region

    End Module

End Namespace
