Namespace nsEngine
''' <summary>
''' The DHCP server pools of the dispatcher: "ip dhcp pool" and the commands of the pool being
''' edited (DHCPmode). A pool with both a host address and a client identifier is a static
''' (manual) binding, kept in the binding table.
''' </summary>
Partial Module execute_cmd

    ''' <summary>
    ''' ip dhcp pool NAME: edits the IPv4 pool of that name, a new one leasing for one day. Refused
    ''' where the edition does not allow it (Is_Command_Allowed).
    ''' </summary>
    Private Sub Enter_DHCP_Pool(ByVal name As String)
        If Not Is_Command_Allowed(curr.cmds(1), curr.cmds(2), curr.cmds(3)) Then Exit Sub
        Dim i As Integer
        For i = 1 To temp_router.dhcp_number_of
            If temp_router.Dhcp_Pool(i).pool_name = name AndAlso Not temp_router.Dhcp_Pool(i).ipv6 Then Exit For
        Next
        If i > temp_router.dhcp_number_of Then
            If i > UBound(temp_router.Dhcp_Pool) Then Exit Sub
            temp_router.dhcp_number_of = i
            temp_router.Dhcp_Pool(i).Initialize()
            temp_router.Dhcp_Pool(i).pool_name = name
            temp_router.Dhcp_Pool(i).lease(0) = 1
        End If
        temp_router.dhcp_current_num = i
        Set_Mode(DHCPmode)
    End Sub

    ''' <summary>The commands of the pool being edited; "no" clears the setting.</summary>
    Private Function Exec_DHCP_Pool_Command() As Boolean
        Dim no As Boolean = curr.a_NO_command
        Dim index As Integer = temp_router.dhcp_current_num
        Select Case curr.foundcmds(1)
            Case "default-router"
                For i As Integer = 1 To 8
                    temp_router.Dhcp_Pool(index).default_routers(i) = If(no, "", curr.cmds(i + 1))
                Next
            Case "dns-server"
                temp_router.Dhcp_Pool(index).dns_server = If(no, "", Rest_Of_Line(2))
            Case "domain-name"
                temp_router.Dhcp_Pool(index).domain_name = If(no, "", curr.cmds_with_case(2))
            Case "netbios-name-server"
                temp_router.Dhcp_Pool(index).netbios_name_server = If(no, "", Rest_Of_Line(2))
            Case "import"
                temp_router.Dhcp_Pool(index).import_all = Not no
            Case "lease"
                Dim valid As Boolean, days, hours, minutes As Short
                If no Then
                    days = 1
                ElseIf curr.foundcmds(2) <> "infinite" Then
                    return_DHCP_Lease_Time(valid, days, hours, minutes, curr)
                    If Not valid Then
                        Invalid_Input()
                        Return True
                    End If
                End If
                temp_router.Dhcp_Pool(index).is_infinite = Not no AndAlso curr.foundcmds(2) = "infinite"
                temp_router.Dhcp_Pool(index).lease(0) = days
                temp_router.Dhcp_Pool(index).lease(1) = hours
                temp_router.Dhcp_Pool(index).lease(2) = minutes
            Case "host", "client-identifier"
                With temp_router.Dhcp_Pool(index)
                    If Not String.IsNullOrEmpty(.host_add) AndAlso Not String.IsNullOrEmpty(.client_identifier) Then Remove_Static_DHCP_Binding(temp_router, .host_add)
                    If curr.foundcmds(1) = "client-identifier" Then
                        .client_identifier = If(no, "", curr.cmds(2))
                    ElseIf no Then
                        .host_add = ""
                        .host_mask = ""
                    ElseIf Ip_Routines.Is_Ip_Valid(curr.cmds(2)) Then
                        .host_add = curr.cmds(2)
                        .host_mask = curr.cmds(3)
                    Else
                        Invalid_Input()
                    End If
                    If Not String.IsNullOrEmpty(.host_add) AndAlso Not String.IsNullOrEmpty(.client_identifier) Then Add_Static_DHCP_Binding(temp_router, .host_add, .client_identifier)
                End With
            Case Else
                Return False
        End Select
        Return True
    End Function

End Module
End Namespace
