Namespace nsEngine
Partial Module newswitch

    ''' <summary>
    ''' show standby: each HSRP group of temp_router with its state, virtual address and MAC,
    ''' preemption, the active and standby routers, the priority and the tracked interfaces.
    ''' </summary>
    Public Function Build_Show_Standby() As String
        Dim temp As String = ""
        Dim z, y, t As Integer
        Dim tracked As Integer

        For z = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            For y = 1 To temp_router.interface(z).hsrp_vrrp_groups_joined_num
                With temp_router.interface(z).hsrp_vrrp_group(y)
                    If .Protocol <> "HSRP" Then Continue For
                    temp = temp & vbCrLf & temp_router.interface(z).interface_name_pretty & " - Group " & .groupnum & vbCrLf
                    temp = temp & "  State is " & HsrpStateText(.State) & vbCrLf
                    temp = temp & "  Virtual IP address is " & IIf(String.IsNullOrEmpty(.ip), "unknown", .ip) & vbCrLf
                    temp = temp & "  Active virtual MAC address is " & .Mac & vbCrLf
                    temp = temp & "    Local virtual MAC address is " & .Mac & " (v1 default)" & vbCrLf
                    temp = temp & "  Hello time 3 sec, hold time 10 sec" & vbCrLf
                    temp = temp & "  Preemption " & IIf(.preempt, "enabled", "disabled") & vbCrLf
                    If .State = "MASTER" Then
                        temp = temp & "  Active router is local" & vbCrLf
                    Else
                        temp = temp & "  Active router is " & IIf(String.IsNullOrEmpty(.activeip), "unknown", .activeip) & vbCrLf
                    End If
                    temp = temp & "  Standby router is " & GetHsrpVrrpStandbyRouterText(temp_router.interface(z).hsrp_vrrp_group(y), temp_router.interface(z).ip_Address)
                    temp = temp & "  Priority " & Return_HSRP_VRRP_Priority(temp_router, z, y) & IIf(String.IsNullOrEmpty(.priority_configured), " (default 100)", " (configured " & .priority_configured & ")") & vbCrLf
                    For t = 1 To .track_int_num_of
                        tracked = CInt(.track_interface(t))
                        temp = temp & "    Track interface " & temp_router.interface(tracked).interface_name_pretty & " state " & IIf(temp_router.interface(tracked).protocol_state = "up", "Up", "Down") & " decrement " & .track_int_priority_decrement(t) & vbCrLf
                    Next
                End With
            Next
        Next
        Return temp
    End Function

    ''' <summary>
    ''' show vrrp: each VRRP group of temp_router with its state, virtual address and MAC,
    ''' preemption, its priority and the master router. The master down interval is three
    ''' advertisement intervals plus the skew time (256 - priority) / 256.
    ''' </summary>
    Public Function Build_Show_VRRP() As String
        Dim temp As String = ""
        Dim z, y As Integer
        Dim priority As Integer

        For z = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            For y = 1 To temp_router.interface(z).hsrp_vrrp_groups_joined_num
                With temp_router.interface(z).hsrp_vrrp_group(y)
                    If .Protocol <> "VRRP" Then Continue For
                    priority = Return_HSRP_VRRP_Priority(temp_router, z, y)
                    temp = temp & vbCrLf & temp_router.interface(z).interface_name_pretty & " - Group " & .groupnum & vbCrLf
                    If .State = "MASTER" Then
                        temp = temp & "  State is Master" & vbCrLf
                    ElseIf .State = "INIT" Then
                        temp = temp & "  State is Init" & vbCrLf
                    Else
                        temp = temp & "  State is Backup" & vbCrLf
                    End If
                    temp = temp & "  Virtual IP address is " & .ip & vbCrLf
                    temp = temp & "  Virtual MAC address is " & .Mac & vbCrLf
                    temp = temp & "  Advertisement interval is 1.000 sec" & vbCrLf
                    temp = temp & "  Preemption " & IIf(.preempt, "enabled", "disabled") & vbCrLf
                    temp = temp & "  Priority is " & priority & vbCrLf
                    If .State = "MASTER" Then
                        temp = temp & "  Master Router is " & temp_router.interface(z).ip_Address & " (local), priority is " & priority & vbCrLf
                    Else
                        temp = temp & "  Master Router is " & IIf(String.IsNullOrEmpty(.activeip), "unknown", .activeip) & ", priority is " & .priority_master & vbCrLf
                    End If
                    temp = temp & "  Master Advertisement interval is 1.000 sec" & vbCrLf
                    temp = temp & "  Master Down interval is " & Format(3 + (256 - priority) / 256, "0.000") & " sec" & vbCrLf
                End With
            Next
        Next
        Return temp
    End Function

    ''' <summary>
    ''' The HSRP name of a group state: MASTER is Active, BACKUP Standby, INIT Init, any other
    ''' Listen (as in show standby brief).
    ''' </summary>
    Private Function HsrpStateText(ByVal state As String) As String
        Select Case state
            Case "MASTER"
                Return "Active"
            Case "BACKUP"
                Return "Standby"
            Case "INIT"
                Return "Init"
        End Select
        Return "Listen"
    End Function

End Module
End Namespace
