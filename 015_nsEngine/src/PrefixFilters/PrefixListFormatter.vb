Namespace PrefixFilters
    ''' <summary>
    ''' Builds display text from IPrefixList objects with a StringBuilder. The styles are:
    ''' configuration lines, detail with counters, summary, and header only. Each overload for a
    ''' collection concatenates the single-list output.
    ''' </summary>
    Module PrefixListFormatter
        ''' <summary>
        ''' Every line ends with a line break, so a list with no description and no entries produces
        ''' an empty string.
        ''' </summary>
        Function FormatConfig(ByVal prefixList As IPrefixList) As String
            Dim sb As New System.Text.StringBuilder
            With sb
                ' The description line comes first and only when it is non-empty.
                If Not String.IsNullOrEmpty(prefixList.Description) Then
                    .AppendFormat("{0} prefix-list {1} description {2}", prefixList.AddressFamily, prefixList.Name, prefixList.Description).AppendLine()
                End If

                ' Entries appear in the enumeration order of Prefixes, and each key is printed as
                ' the sequence number.
                For Each kvp As KeyValuePair(Of Integer, IPrefixEntry) In prefixList.Prefixes
                    ' The sequence number is printed only when DisplaySequences is Enabled.
                    If prefixList.DisplaySequences = SequenceDisplayMode.Enabled Then
                        ' For key 10 this gives the address family, then "prefix-list", the name,
                        ' "seq 10", the action and the network, all separated by spaces.
                        .AppendFormat("{0} prefix-list {1} seq {2} {3} {4}", prefixList.AddressFamily, prefixList.Name, kvp.Key, kvp.Value.Action, kvp.Value.Network)
                    Else
                        .AppendFormat("{0} prefix-list {1} {2} {3}", prefixList.AddressFamily, prefixList.Name, kvp.Value.Action, kvp.Value.Network)
                    End If

                    ' ge always comes before le, and either can be absent. An entry with both 16
                    ' and 24 ends in " ge 16 le 24".
                    If kvp.Value.MinimumPrefix.HasValue Then
                        ' MinimumPrefix is nullable. HasValue has already been checked, so the
                        ' formatted text is the number itself rather than an empty string.
                        .AppendFormat(" ge {0}", kvp.Value.MinimumPrefix)
                        If kvp.Value.MaximumPrefix.HasValue Then
                            .AppendFormat(" le {0}", kvp.Value.MaximumPrefix)
                        End If
                    Else
                        If kvp.Value.MaximumPrefix.HasValue Then
                            .AppendFormat(" le {0}", kvp.Value.MaximumPrefix)
                        End If
                    End If
                    ' The ge/le suffix is written before this line break, so it stays on the same
                    ' line as its entry.
                    .AppendLine()
                Next
            End With
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Unlike FormatConfig, it always prints "seq" with the key, whatever DisplaySequences
        ''' says. Each entry also gets its hit count and reference count.
        ''' </summary>
        Function FormatDetail(ByVal prefixList As IPrefixList) As String
            Dim sb As New System.Text.StringBuilder
            With sb
                ' Show text starts each line with a line break, so the output begins with one and
                ' does not end with one. FormatConfig works the other way round.
                .AppendLine.AppendFormat("{0} prefix-list {1}:", prefixList.AddressFamily, prefixList.Name)

                If Not String.IsNullOrEmpty(prefixList.Description) Then
                    .AppendLine.AppendFormat("   Description: {0}", prefixList.Description)
                End If

                ' The sequence range is left out when the list has no entries.
                If prefixList.Count > 0 Then
                    ' Low and high sequence numbers are printed as "sequences: low - high". With
                    ' entries keyed 5 and 20 this would show "5 - 20", provided the list reports
                    ' those values.
                    .AppendLine.AppendFormat("   count: {0}, range entries: {1}, sequences: {2} - {3}, refcount: {4}", prefixList.Count, prefixList.RangeEntryCount, prefixList.LowSequenceNumber, prefixList.HighSequenceNumber, prefixList.ReferenceCount)
                Else
                    .AppendLine.AppendFormat("   count: {0}, range entries: {1}, refcount: {2}", prefixList.Count, prefixList.RangeEntryCount, prefixList.ReferenceCount)
                End If

                For Each kvp As KeyValuePair(Of Integer, IPrefixEntry) In prefixList.Prefixes
                    .AppendLine.AppendFormat("   seq {0} {1} {2}", kvp.Key, kvp.Value.Action, kvp.Value.Network)

                    If kvp.Value.MinimumPrefix.HasValue Then
                        .AppendFormat(" ge {0}", kvp.Value.MinimumPrefix)
                        If kvp.Value.MaximumPrefix.HasValue Then
                            .AppendFormat(" le {0}", kvp.Value.MaximumPrefix)
                        End If
                    Else
                        If kvp.Value.MaximumPrefix.HasValue Then
                            .AppendFormat(" le {0}", kvp.Value.MaximumPrefix)
                        End If
                    End If
                    ' The counters follow any ge/le suffix. An entry with ge 16 therefore ends in
                    ' " ge 16 (hit count: …, refcount: …)".
                    .AppendFormat(" (hit count: {0}, refcount: {1})", kvp.Value.HitCount, kvp.Value.ReferenceCount)

                Next
            End With
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' newestList.Name is read without a check, so NewestPrefixList must return a list here. A
        ''' Nothing result throws NullReferenceException before any output is built.
        ''' </summary>
        Function FormatDetail(ByVal prefixLists As IEnumerable(Of IPrefixList)) As String
            Dim newestList As IPrefixList
            Dim sb As New System.Text.StringBuilder
            ' The header names the list returned by NewestPrefixList, followed by each list's
            ' detail in enumeration order.
            newestList = PrefixListLookup.NewestPrefixList(prefixLists)
            With sb
                .AppendLine.AppendFormat("Prefix-list with the last deletion/insertion: {0}", newestList.Name)
                For Each prefixList As IPrefixList In prefixLists
                    ' Each single-list detail starts with its own line break, so the sections come
                    ' out on separate lines without extra separators.
                    .Append(FormatDetail(prefixList))
                Next
            End With
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Only the entry count goes in the header line. Description, range entries, sequence range
        ''' and reference counts are left out, and so are per-entry counters.
        ''' </summary>
        Function FormatSummary(ByVal prefixList As IPrefixList) As String
            Dim sb As New System.Text.StringBuilder
            With sb
                .AppendLine.AppendFormat("{0} prefix-list {1}: {2} entries", prefixList.AddressFamily, prefixList.Name, prefixList.Count)

                For Each kvp As KeyValuePair(Of Integer, IPrefixEntry) In prefixList.Prefixes
                    ' As in FormatDetail, the sequence number is always shown here.
                    .AppendLine.AppendFormat("   seq {0} {1} {2}", kvp.Key, kvp.Value.Action, kvp.Value.Network)

                    If kvp.Value.MinimumPrefix.HasValue Then
                        .AppendFormat(" ge {0}", kvp.Value.MinimumPrefix)
                        If kvp.Value.MaximumPrefix.HasValue Then
                            .AppendFormat(" le {0}", kvp.Value.MaximumPrefix)
                        End If
                    Else
                        If kvp.Value.MaximumPrefix.HasValue Then
                            .AppendFormat(" le {0}", kvp.Value.MaximumPrefix)
                        End If
                    End If
                Next
            End With
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' No header is added, so an empty input gives an empty string.
        ''' </summary>
        Function FormatSummary(ByVal prefixLists As IEnumerable(Of IPrefixList)) As String
            Dim sb As New System.Text.StringBuilder
            With sb
                For Each prefixList As IPrefixList In prefixLists
                    ' Each summary starts with a line break, so consecutive lists are separated by
                    ' that leading break alone.
                    .Append(FormatSummary(prefixList))
                Next
            End With
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Gives the same header lines as FormatDetail but lists no entries.
        ''' </summary>
        Function FormatHeader(ByVal prefixList As IPrefixList) As String
            Dim sb As New System.Text.StringBuilder
            With sb
                .AppendLine.AppendFormat("{0} prefix-list {1}:", prefixList.AddressFamily, prefixList.Name)

                If Not String.IsNullOrEmpty(prefixList.Description) Then
                    .AppendLine.AppendFormat("   Description: {0}", prefixList.Description)
                End If

                ' Unlike FormatDetail, the sequence range is printed even when Count is 0.
                .AppendLine.AppendFormat("   count: {0}, range entries: {1}, sequences: {2} - {3}, refcount: {4}", prefixList.Count, prefixList.RangeEntryCount, prefixList.LowSequenceNumber, prefixList.HighSequenceNumber, prefixList.ReferenceCount)
            End With
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Follows the same pattern as the collection overload of FormatDetail: a line naming the
        ''' newest list, then one header block per list. It has the same requirement that
        ''' NewestPrefixList return a list.
        ''' </summary>
        Function FormatHeader(ByVal prefixLists As IEnumerable(Of IPrefixList)) As String
            Dim newestList As IPrefixList
            Dim sb As New System.Text.StringBuilder
            newestList = PrefixListLookup.NewestPrefixList(prefixLists)
            With sb
                .AppendLine.AppendFormat("Prefix-list with the last deletion/insertion: {0}", newestList.Name)
                For Each prefixList As IPrefixList In prefixLists
                    .Append(FormatHeader(prefixList))
                Next
            End With
            Return sb.ToString()
        End Function
    End Module
End Namespace
