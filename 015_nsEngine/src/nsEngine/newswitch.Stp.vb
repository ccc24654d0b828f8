Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Module newswitch

    ''' <summary>Cost of a port whose STP cost was never set (a 100 Mb/s link).</summary>
    Friend Const DefaultStpPortCost As Short = 19

    Private Function IsStpPortActive(ByRef pRouter As router_type, ByVal pPort As Integer, ByVal pInstance As Integer) As Boolean
        With pRouter.interface(pPort)
            If pPort > pRouter.number_of_interfaces AndAlso .interface_type <> "PORTCHANNEL" Then Return False
            If Not .Is_Connected OrElse .shutdown_state OrElse .STP_Int Is Nothing OrElse UBound(.STP_Int) < pInstance Then Return False
            Return Not .Switchport_Disabled
        End With
    End Function

    ''' <summary>
    ''' True when (priority, MAC) a is lower, i.e. better, than b: a bridge or root identifier, or
    ''' a port priority with the MAC of the port's bridge.
    ''' </summary>
    Private Function IsLowerBridgeId(ByVal aPriority As Integer, ByVal aMac As String, ByVal bPriority As Integer, ByVal bMac As String) As Boolean
        If aPriority <> bPriority Then Return aPriority < bPriority
        Return String.CompareOrdinal(UCase(aMac), UCase(bMac)) < 0
    End Function

    ''' <summary>
    ''' Works out the spanning-tree roles of an instance from what each port has learned: the root
    ''' is the lowest (priority, MAC) of this switch and all learned roots; the root port is the
    ''' port with the lowest cost to it through the port (then the lowest neighbour port priority
    ''' and bridge MAC, then the lowest port); any other port is designated when this switch offers
    ''' its segment a lower cost to the root than the neighbour does (or the same cost and a lower
    ''' port priority and MAC), or when it has heard no BPDU (no neighbour), and blocks otherwise.
    ''' The instance's root address, priority, cost and port are kept on the switch. int_num is
    ''' the port whose news started the calculation; all ports of the instance are decided.
    ''' </summary>
    Public Sub Find_STP_DP_RP(ByVal int_num As Integer, ByVal instance As Integer, ByRef pRouter As router_type)
        If instance < 0 OrElse pRouter.stp_Priority Is Nothing OrElse UBound(pRouter.stp_Priority) < instance Then Exit Sub
        Dim ownPriority As Integer = CInt(Val(pRouter.stp_Priority(instance)))
        Dim ownMac As String = pRouter.my_Lowest_Mac
        If String.IsNullOrEmpty(ownMac) Then ownMac = Return_lowest_mac(pRouter)

        Dim rootPriority As Integer = ownPriority
        Dim rootMac As String = ownMac
        Dim rootCost As Integer = 0
        Dim rootPort As Integer = 0
        For z As Integer = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If Not IsStpPortActive(pRouter, z, instance) Then Continue For
            With pRouter.interface(z).STP_Int(instance)
                If String.IsNullOrEmpty(.Best_Learned_mac) OrElse String.IsNullOrEmpty(.neighbor_mac) Then Continue For
                Dim cost As Integer = .Best_Learned_Cost
                Dim better As Boolean
                If .Best_Learned_Priority <> rootPriority OrElse Not String.Equals(.Best_Learned_mac, rootMac, StringComparison.OrdinalIgnoreCase) Then
                    better = IsLowerBridgeId(.Best_Learned_Priority, .Best_Learned_mac, rootPriority, rootMac)
                ElseIf rootPort = 0 Then
                    better = False
                ElseIf cost <> rootCost Then
                    better = cost < rootCost
                Else
                    Dim best = pRouter.interface(rootPort).STP_Int(instance)
                    better = IsLowerBridgeId(.neighbor_priority, .neighbor_mac, best.neighbor_priority, best.neighbor_mac)
                End If
                If better Then
                    rootPriority = .Best_Learned_Priority
                    rootMac = .Best_Learned_mac
                    rootCost = cost
                    rootPort = z
                End If
            End With
        Next

        For z As Integer = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If Not IsStpPortActive(pRouter, z, instance) Then Continue For
            With pRouter.interface(z).STP_Int(instance)
                .Is_Root_Port = (z = rootPort)
                Dim portCost As Integer = If(.cost > 0, .cost, DefaultStpPortCost)
                If z = rootPort Then
                    .is_Designated_port = False
                ElseIf String.IsNullOrEmpty(.Best_Learned_mac) OrElse String.IsNullOrEmpty(.neighbor_mac) OrElse rootCost + portCost < .Best_Learned_Cost Then
                    .is_Designated_port = True
                ElseIf rootCost + portCost = .Best_Learned_Cost Then
                    .is_Designated_port = IsLowerBridgeId(.MyPortPriority, ownMac, .neighbor_priority, .neighbor_mac)
                Else
                    .is_Designated_port = False
                End If
                .STP_Shutdown = Not (.Is_Root_Port OrElse .is_Designated_port)
            End With
        Next

        If pRouter.stp_designated_root_add IsNot Nothing AndAlso UBound(pRouter.stp_designated_root_add) >= instance Then pRouter.stp_designated_root_add(instance) = rootMac
        If pRouter.stp_designated_root_priority IsNot Nothing AndAlso UBound(pRouter.stp_designated_root_priority) >= instance Then pRouter.stp_designated_root_priority(instance) = rootPriority
        If pRouter.stp_designated_root_cost IsNot Nothing AndAlso UBound(pRouter.stp_designated_root_cost) >= instance Then pRouter.stp_designated_root_cost(instance) = CShort(rootCost)
        If pRouter.stp_designated_root_port IsNot Nothing AndAlso UBound(pRouter.stp_designated_root_port) >= instance Then
            pRouter.stp_designated_root_port(instance) = If(rootPort > 0, pRouter.interface(rootPort).interface_name_pretty, "")
        End If
    End Sub

    ''' <summary>
    ''' "show spanning-tree vlan" for one instance of the active switch: the instance is
    ''' pInstance when given, otherwise the one whose VLAN list holds pVlans. Root and bridge
    ''' identifiers, then a line per port with its role, state, cost and port number.
    ''' </summary>
    Public Function Build_2950_Show_Spantree_Specific(ByVal pVlans As String, ByVal pInstance As String) As String
        Dim instance As Integer = -1
        If IsNumeric(pInstance) Then
            instance = CInt(pInstance)
        Else
            For z As Integer = 0 To temp_router.STP_Instance_Num_of
                If temp_router.Switch.STP_MST_Inst IsNot Nothing AndAlso z <= UBound(temp_router.Switch.STP_MST_Inst) AndAlso isVlanInList(pVlans, temp_router.Switch.STP_MST_Inst(z).vlans) Then
                    instance = z
                    Exit For
                End If
            Next
            If instance < 0 AndAlso pVlans = "1" Then instance = 0
        End If
        If instance < 0 OrElse instance > temp_router.STP_Instance_Num_of Then Return vbCrLf & "Spanning tree instance(s) for vlan " & pVlans & " does not exist." & vbCrLf

        Dim name As String
        If temp_router.Switch.Running_PVST OrElse Not temp_router.Switch.Running_MST Then
            name = If(instance = 0, "VLAN0001", "VLAN" & Right("0000" & temp_router.Switch.STP_MST_Inst(instance).vlans, 4))
        Else
            name = "MST" & instance
        End If
        Dim ownPriority As String = temp_router.stp_Priority(instance)
        Dim ownMac As String = temp_router.my_Lowest_Mac
        Dim isRoot As Boolean = String.IsNullOrEmpty(temp_router.stp_designated_root_add(instance)) OrElse temp_router.stp_designated_root_add(instance) = ownMac
        Dim timers As String = "             Hello Time   2 sec  Max Age 20 sec  Forward Delay 15 sec" & vbCrLf

        Dim sb As New Text.StringBuilder
        sb.Append(vbCrLf & name & vbCrLf & "  Spanning tree enabled protocol ieee" & vbCrLf)
        If isRoot Then
            sb.Append("  Root ID    Priority    " & ownPriority & vbCrLf & "             Address     " & ownMac & vbCrLf & "             This bridge is the root" & vbCrLf)
        Else
            sb.Append("  Root ID    Priority    " & temp_router.stp_designated_root_priority(instance) & vbCrLf & "             Address     " & temp_router.stp_designated_root_add(instance) & vbCrLf)
            sb.Append("             Cost        " & temp_router.stp_designated_root_cost(instance) & vbCrLf)
            sb.Append("             Port        " & temp_router.stp_designated_root_port(instance) & vbCrLf)
        End If
        sb.Append(timers & vbCrLf)
        sb.Append("  Bridge ID  Priority    " & ownPriority & vbCrLf & "             Address     " & ownMac & vbCrLf & timers & "             Aging Time 300" & vbCrLf & vbCrLf)
        sb.Append("Interface        Role Sts Cost      Prio.Nbr Type" & vbCrLf)
        sb.Append("---------------- ---- --- --------- -------- --------------------------------" & vbCrLf)
        For z As Integer = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If Not IsStpPortActive(temp_router, z, instance) Then Continue For
            With temp_router.interface(z).STP_Int(instance)
                Dim role As String = If(.Is_Root_Port AndAlso Not isRoot, "Root", If(.is_Designated_port OrElse isRoot, "Desg", "Altn"))
                Dim state As String = If(.STP_Shutdown AndAlso Not isRoot, "BLK", "FWD")
                sb.Append(Precision(getInterfaceNameShort(temp_router.interface(z).interface_name_pretty, 2), 17, "Left", " "))
                sb.Append(role & " " & state & " " & Precision(CStr(If(.cost > 0, .cost, DefaultStpPortCost)), 10, "Left", " "))
                sb.Append(Precision(If(.MyPortPriority > 0, .MyPortPriority, 128) & "." & z, 9, "Left", " ") & "P2p" & vbCrLf)
            End With
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' "show spanning-tree vlan N detail": the instance of VLAN pVlan, then each port's role and
    ''' the designated root and bridge it has learned.
    ''' </summary>
    Public Function Build_2950_Show_Spantree_Specific_Detail(ByVal pVlan As Short) As String
        Dim summary As String = Build_2950_Show_Spantree_Specific(CStr(pVlan), "")
        Dim instance As Integer = -1
        For z As Integer = 0 To temp_router.STP_Instance_Num_of
            If temp_router.Switch.STP_MST_Inst IsNot Nothing AndAlso z <= UBound(temp_router.Switch.STP_MST_Inst) AndAlso isVlanInList(CStr(pVlan), temp_router.Switch.STP_MST_Inst(z).vlans) Then
                instance = z
                Exit For
            End If
        Next
        If instance < 0 AndAlso pVlan = 1 Then instance = 0
        If instance < 0 Then Return summary

        Dim sb As New Text.StringBuilder(summary)
        For z As Integer = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If Not IsStpPortActive(temp_router, z, instance) Then Continue For
            With temp_router.interface(z).STP_Int(instance)
                sb.Append(vbCrLf & " Port " & z & " (" & temp_router.interface(z).interface_name_pretty & ") of VLAN" & Right("0000" & pVlan, 4) & " is " & If(.STP_Shutdown, "blocking", "forwarding") & vbCrLf)
                sb.Append("   Port path cost " & If(.cost > 0, .cost, DefaultStpPortCost) & ", Port priority " & If(.MyPortPriority > 0, .MyPortPriority, 128) & ", Port Identifier " & If(.MyPortPriority > 0, .MyPortPriority, 128) & "." & z & "." & vbCrLf)
                If Not String.IsNullOrEmpty(.Best_Learned_mac) Then
                    sb.Append("   Designated root has priority " & .Best_Learned_Priority & ", address " & .Best_Learned_mac & vbCrLf)
                    sb.Append("   Designated bridge has priority " & .neighbor_priority & ", address " & .neighbor_mac & vbCrLf)
                End If
                sb.Append("   BPDU: sent " & .BPDU_Sent_Count & ", received " & .BPDU_Recieved_Count & vbCrLf)
            End With
        Next
        Return sb.ToString()
    End Function

End Module
End Namespace
