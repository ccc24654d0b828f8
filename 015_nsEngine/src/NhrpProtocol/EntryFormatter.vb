' Renders an INhrpEntry as the multi-line text that ConfigWriter gathers. FormatDetails combines
' the age, expiry, type and flags helpers into one block, and FormatDetailsWithRequests adds one
' line per pending requester below that block.
Imports System.Text
Imports nsEngine

Namespace NhrpProtocol

    Public Module EntryFormatter

#Region " Interface "

        Public Function FormatExpiry(ByVal this As INhrpEntry) As String
            ' A zero expiry time means the entry never expires. Otherwise the hh:mm:ss format
            ' shows only the hours component, so 90 minutes prints "expire 01:30:00" and any whole
            ' days are dropped.
            If this.ExpiryTime = TimeSpan.Zero Then Return "never expire"
            Return String.Concat("expire ",
                                 this.ExpiryTime.ToString("hh\:mm\:ss"))
        End Function

        Public Function FormatAge(ByVal this As INhrpEntry) As String
            Return this.Age.ToString("hh\:mm\:ss")
        End Function

        Public Function FormatFlags(ByVal this As INhrpEntry) As String
            Dim parameters As New List(Of String)
            If this.IsRouter Then parameters.Add("router")
            If this.IsImplicit Then parameters.Add("implicit")
            If this.IsAuthoritative Then parameters.Add("authoritative")
            If this.IsUnique Then parameters.Add("unique")
            If this.IsLocal Then parameters.Add("local")
            If this.IsNat Then parameters.Add("nat")
            If this.IsRegistered Then parameters.Add("registered")
            ' "used" is appended for every entry, between registered and negative.
            parameters.Add("used")
            If this.IsNegative Then parameters.Add("negative")
            If this.IsTemporary Then parameters.Add("temporary")

            If parameters.Count = 0 Then
                Return String.Empty
            Else
                Return Join(parameters.ToArray, " ")
            End If
        End Function

        Public Function FormatType(ByVal this As INhrpEntry) As String
            If this.Kind = EntryKind.Dynamic Then Return "dynamic"
            If this.Kind = EntryKind.Static Then Return "static"
            Return "incomplete"
        End Function

        ''' <summary>
        ''' Produces four lines: network via next hop; interface with age and expiry; type and
        ''' flags; and the NBMA address. The last line has no trailing newline, and no-socket
        ''' entries get a fifth line.
        ''' </summary>
        Public Function FormatDetails(ByVal this As INhrpEntry) As String
            Dim builder As New StringBuilder
            builder.AppendFormat("{0} via {1}", this.NetworkAddress.ToString, this.NextHopAddress.ToString).AppendLine()
            builder.AppendFormat("   {0} created {1}, {2}", this.InterfaceName, FormatAge(this), FormatExpiry(this)).AppendLine()
            builder.AppendFormat("   Type: {0}, Flags: {1}", FormatType(this), FormatFlags(this)).AppendLine()
            builder.AppendFormat("   NBMA address: {0}", this.NbmaAddress)
            If this.IsNoSocket Then
                builder.AppendLine().Append("    (no-socket)")
            End If
            Return builder.ToString
        End Function

        Public Function FormatDetailsWithRequests(ByVal this As INhrpEntry) As String
            Dim result As New StringBuilder()
            result.Append(FormatDetails(this)).AppendLine()
            ' The key is printed as the request ID and the value as the requester address.
            For Each kvp As KeyValuePair(Of UInteger, IPv4Address) In this.Requests
                result.AppendLine(String.Format("  Requester: {0} Request ID: {1}", kvp.Value.ToString, kvp.Key.ToString))
            Next
            Return result.ToString
        End Function


#End Region

    End Module

End Namespace
