Namespace nsEngine
Partial Module show_ipv6_module

    ''' <summary>
    ''' The route codes "show ipv6 route &lt;protocol&gt;" shows; an empty list (no or an unknown
    ''' protocol word) shows every route.
    ''' </summary>
    Private Function GetAllowedProtocols(ByVal protocolWord As String) As IList(Of String)
        Select Case LCase(protocolWord)
            Case "connected"
                Return New List(Of String) From {"C"}
            Case "local"
                Return New List(Of String) From {"L"}
            Case "static"
                Return New List(Of String) From {"S", "U"}
            Case "rip"
                Return New List(Of String) From {"R"}
            Case "bgp"
                Return New List(Of String) From {"B"}
            Case "ospf"
                Return New List(Of String) From {"O", "OI", "OE1", "OE2", "ON1", "ON2"}
            Case "eigrp"
                Return New List(Of String) From {"D", "EX"}
            Case "isis"
                Return New List(Of String) From {"I1", "I2", "IA", "IS"}
        End Select
        Return New List(Of String)
    End Function

End Module
End Namespace
