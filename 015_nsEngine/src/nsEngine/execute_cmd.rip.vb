Namespace nsEngine
''' <summary>RIP and IGRP: "router rip", "router igrp" and the commands of their modes.</summary>
Partial Module execute_cmd

    ''' <summary>
    ''' router rip / router igrp &lt;as&gt;: starts the process (RIP with auto-summary on) and edits it;
    ''' the "no" form stops it and forgets its networks.
    ''' </summary>
    Private Sub Router_Rip_Igrp()
        With temp_router.rtr
            If curr.foundcmds(2) = "rip" Then
                If curr.a_NO_command Then
                    .rip_enabled = False
                    .rip_v2_enabled = False
                    .rip_number_of_networks = 0
                Else
                    If Not .rip_enabled Then .rip_auto_summary = True
                    .rip_enabled = True
                    Set_Mode(RipMode)
                End If
            ElseIf IsNumeric(curr.cmds(3)) Then
                If curr.a_NO_command Then
                    .igrp_enabled = False
                    .igrp_number_of_routes = 0
                Else
                    .igrp_enabled = True
                    .igrp_as_number(1) = CShort(curr.cmds(3))
                    Set_Mode(IgrpMode)
                End If
            End If
        End With
        Set_Rip_Igrp_Interfaces()
    End Sub

    ''' <summary>
    ''' The commands of router rip / router igrp: network (classful), and for RIP version,
    ''' auto-summary and passive-interface.
    ''' </summary>
    Private Function Exec_Rip_Igrp_Command() As Boolean
        Dim rip As Boolean = temp_router.mode = RipMode
        Select Case curr.foundcmds(1)
            Case "network"
                If Not Ip_Routines.Is_Ip_Valid(curr.cmds(2)) Then
                    Invalid_Input()
                ElseIf rip And curr.a_NO_command Then
                    remove_Rip_Network(curr.cmds(2))
                ElseIf curr.a_NO_command Then
                    remove_igrp_network(curr.cmds(2))
                ElseIf rip Then
                    Add_Protocol_Network(temp_router.rtr.rip_networks, temp_router.rtr.rip_number_of_networks, curr.cmds(2))
                    Sort_Protocol_Networks(temp_router.rtr.rip_networks, temp_router.rtr.rip_number_of_networks)
                Else
                    Add_Protocol_Network(temp_router.rtr.igrp_networks, temp_router.rtr.igrp_number_of_routes, curr.cmds(2))
                End If
                Set_Rip_Igrp_Interfaces()
            Case "version"
                If Not rip Then Return False
                temp_router.rtr.rip_v2_enabled = Not curr.a_NO_command And curr.cmds(2) = "2"
            Case "auto-summary"
                If Not rip Then Return False
                temp_router.rtr.rip_auto_summary = Not curr.a_NO_command
                If curr.a_NO_command Then Remove_Auto_Summaries(temp_router, "rip")
            Case "passive-interface"
                If Not rip Then Return False
                ' Under "passive-interface default" the list holds the interfaces left active.
                Dim passiveDefault As Boolean = temp_router.rtr.rip_passive_interface_default = Api.PassiveDefault.Passive
                If curr.foundcmds(2) = "default" Then
                    temp_router.rtr.rip_passive_interface_default = If(curr.a_NO_command, Api.PassiveDefault.None, Api.PassiveDefault.Passive)
                    temp_router.rtr.rip_Passive_Interfaces.Clear()
                    Return True
                End If
                Dim number As Short = Return_Routers_Interface_number(curr.cmds(2), curr.cmds(3))
                If number = 0 Then Return True
                Dim name As String = temp_router.interface(number).interface_name_pretty
                temp_router.rtr.rip_Passive_Interfaces.Remove(name)
                If curr.a_NO_command = passiveDefault Then temp_router.rtr.rip_Passive_Interfaces.Add(name)
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>Adds the classful network of the address once; a full list takes no more.</summary>
    Private Sub Add_Protocol_Network(ByRef networks() As String, ByRef count As Short, ByVal address As String)
        Dim network As String = get_classful_network(address)
        For i As Integer = 1 To count
            If networks(i) = network Then Exit Sub
        Next
        If count + 1 >= UBound(networks) Then Exit Sub
        count += 1S
        networks(count) = network
    End Sub

    ''' <summary>
    ''' An interface with an address in a network of a running RIP or IGRP process runs that
    ''' protocol (sends and takes its updates).
    ''' </summary>
    Private Sub Set_Rip_Igrp_Interfaces()
        For i As Integer = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            With temp_router.interface(i)
                If String.IsNullOrEmpty(.ip_Address) OrElse .ip_Address.Contains(":") Then Continue For
                Dim network As String = get_classful_network(.ip_Address)
                .rip_enabled = temp_router.rtr.rip_enabled AndAlso Array.IndexOf(temp_router.rtr.rip_networks, network, 1, temp_router.rtr.rip_number_of_networks) > 0
                .igrp_enabled = temp_router.rtr.igrp_enabled AndAlso Array.IndexOf(temp_router.rtr.igrp_networks, network, 1, temp_router.rtr.igrp_number_of_routes) > 0
            End With
        Next
    End Sub

End Module
End Namespace
