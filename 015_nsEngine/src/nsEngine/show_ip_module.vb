Namespace nsEngine
''' <summary>
''' Sections of "show ip protocols" / "show ipv6 protocols" built from a router's processes.
''' </summary>
Module show_ip_module

    ''' <summary>
    ''' The EIGRP section for every enabled EIGRP process of the given address family: its AS,
    ''' router ID and the interfaces it runs on.
    ''' </summary>
    Public Function GetShowIPProtocolsEigrp(ByRef router As router_type, ByVal family As Common.ChecksumMode) As String
        Dim s As New System.Text.StringBuilder
        If router.rtr.eigrp_AS Is Nothing Then Return String.Empty
        Dim ipv6 As Boolean = (family = Common.ChecksumMode.eigrp_ipv6)
        For asIndex As Integer = 0 To router.rtr.eigrp_AS.Count - 1
            Dim process = router.rtr.eigrp_AS(asIndex)
            If process Is Nothing OrElse Not process.IsEnabled OrElse (process.AddressFamily = Common.ChecksumMode.IPv6) <> ipv6 Then Continue For
            s.Append(If(ipv6, "IPv6 Routing Protocol is ""eigrp ", "Routing Protocol is ""eigrp ") & process.Number & """" & vbCrLf)
            s.Append("EIGRP-" & If(ipv6, "IPv6", "IPv4") & " Protocol for AS(" & process.Number & ")" & vbCrLf)
            s.Append("  Metric weight K1=1, K2=0, K3=1, K4=0, K5=0" & vbCrLf)
            s.Append("  Router-ID: " & If(router.rtr.eigrp_running_router_id Is Nothing OrElse asIndex > UBound(router.rtr.eigrp_running_router_id) OrElse router.rtr.eigrp_running_router_id(asIndex) Is Nothing, "0.0.0.0", router.rtr.eigrp_running_router_id(asIndex).ToString()) & vbCrLf)
            s.Append("    Distance: internal 90 external 170" & vbCrLf)
            s.Append("    Maximum path: 4" & vbCrLf)
            s.Append("    Maximum hopcount 100" & vbCrLf)
            s.Append("    Maximum metric variance 1" & vbCrLf)
            s.Append(vbCrLf & "  Interfaces:" & vbCrLf)
            Dim anyInterface As Boolean = False
            For i As Integer = 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
                If router.interface(i).eigrp_running IsNot Nothing AndAlso asIndex <= UBound(router.interface(i).eigrp_running) AndAlso router.interface(i).eigrp_running(asIndex) Then
                    s.Append("    " & router.interface(i).interface_name_pretty & vbCrLf)
                    anyInterface = True
                End If
            Next
            If Not anyInterface Then s.Append("    None" & vbCrLf)
        Next
        Return s.ToString()
    End Function

End Module
End Namespace
