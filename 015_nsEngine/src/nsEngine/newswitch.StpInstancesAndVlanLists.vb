' Builds the text of the port-security display and keeps the device's spanning-tree instance
' state, its per-instance arrays and its comma-and-range VLAN lists in step. Create_MST_Instance
' appends an instance through Redim_for_new_STP_Instance, then strips the new VLANs from older
' instances using Is_Vlan_List_in_List and Remove_List_FRom_List. That removal is built on
' Remove_Int_From_List and Is_Vlan_in_List. Every per-instance array, on the router and on each
' interface's STP_Int, is indexed 0 to STP_Instance_Num_of, so the counter must be raised before
' the arrays are redimensioned. Forwarding checks such as Switch_Interface_Up_And_Allowing_Packets
' read the flags and timers set by Initialize_STP_Interfaces_To_Defaults and
' Reset_STP_on_Single_Interface.
Namespace nsEngine
Partial Module newswitch


    ''' <summary>
    ''' Reads the shared temp_router, not a parameter, and returns the header even when no port has
    ''' security enabled; the separator and totals footer are added only if at least one port is
    ''' enabled.
    ''' </summary>
    Function Build_Show_Port_Security() As String
        Dim port_sec_output As String
        Dim Show_Port_Security As Boolean
        Dim i As Integer

        port_sec_output = vbCrLf
        port_sec_output = port_sec_output & "Secure Port  MaxSecureAddr  CurrentAddr  SecurityViolation  Security Action" & vbCrLf
        port_sec_output = port_sec_output & "                (Count)       (Count)          (Count)" & vbCrLf
        port_sec_output = port_sec_output & "---------------------------------------------------------------------------" & vbCrLf

        Dim count_secured_addresses As Integer

        ' Only interfaces 1 to number_of_interfaces are listed, so created interfaces never appear
        ' in the table.
        For i = 1 To temp_router.number_of_interfaces
            If temp_router.interface(i).port_security_enabled = True Then
                Show_Port_Security = True
                port_sec_output = port_sec_output & Precision(getInterfaceNameShort(temp_router.interface(i).interface_name_pretty, 2), 11, "Right", " ")

                ' Max Secure Address Count
                If temp_router.interface(i).port_secure_mac_add_count > temp_router.interface(i).port_secure_max_mac_count Then
                    port_sec_output = port_sec_output & Precision(CStr(temp_router.interface(i).port_secure_mac_add_count), 15, "Right", " ")
                Else
                    port_sec_output = port_sec_output & Precision(CStr(temp_router.interface(i).port_secure_max_mac_count), 15, "Right", " ")
                End If

                ' Current Address Count
                ' Check to see if we should add 1 to this count because of an extra dynamic ethernet
                ' added yet to the list & not yet used to populate the table.  This happens when violation
                ' mode is set to restrict but no packet has as yet arrived.  At this time, I need to add
                ' this in to the count for being shown if any count                
                Dim add_one_for_dynamic_ethernet_test As Integer = 0
                If Not String.IsNullOrEmpty(temp_router.interface(i).port_secure_dynamic_mac) Then
                    add_one_for_dynamic_ethernet_test = 1
                End If
                port_sec_output = port_sec_output & Precision(CStr(temp_router.interface(i).port_secure_mac_add_count + add_one_for_dynamic_ethernet_test), 13, "Right", " ")

                ' Security Violation Count
                port_sec_output = port_sec_output & Precision(CStr(IIf(temp_router.interface(i).port_security_shutdown, "1", "0")), 19, "Right", " ")

                ' Security Action
                port_sec_output = port_sec_output & Precision(temp_router.interface(i).port_security_violation_mode.ToString, 17, "Right", " ") & vbCrLf

                ' Each port adds its addresses minus one, plus the pending dynamic address, e.g. 3
                ' learned and a pending dynamic MAC add 3 to the total. A port with no learned
                ' addresses adds nothing, even if a dynamic MAC is pending.
                If temp_router.interface(i).port_secure_mac_add_count > 0 Then
                    count_secured_addresses = count_secured_addresses + (temp_router.interface(i).port_secure_mac_add_count - 1 + add_one_for_dynamic_ethernet_test)
                End If
            End If
        Next

        If Show_Port_Security Then
            port_sec_output = port_sec_output & "---------------------------------------------------------------------------" & vbCrLf
            port_sec_output = port_sec_output & "Total Addresses in System (excluding one mac per port)     : " & count_secured_addresses & vbCrLf
            ' The limit line is a fixed text, not computed from any interface.
            port_sec_output = port_sec_output & "Max Addresses limit in System (excluding one mac per port) : 6144" & vbCrLf & vbCrLf
        End If
        Return port_sec_output
    End Function

    ''' <summary>
    ''' Returns True only when the interface is neither switching nor switchport-disabled, the
    ''' device type starts with "Switch", and every instance 0 to STP_Instance_Num_of has
    ''' STP_Shutdown set.
    ''' </summary>
    Function IsStpShuttingDownInterface(ByRef pRouter As router_type, pInterfaceID As Integer) As Boolean
        Dim instance As Integer

        IsStpShuttingDownInterface = False


        ' Interfaces that are not switching are never reported as shut down by STP, and neither
        ' are switching ones: spanning tree blocks a port through STP_Shutdown and leaves
        ' shutdown_state, which the callers test first, to the shutdown command.
        If IsDeviceSwitchingOnInterface(pRouter, pInterfaceID) OrElse pRouter.interface(pInterfaceID).Switchport_Disabled Then Return False


        If Left(pRouter.Device_Type, 6) = "Switch" Then

            Dim AllInstancesShutdown As Boolean = False

            ' The flag is set True after each shut-down instance and cleared with an early exit at
            ' the first one still running, so it ends True only if the loop ran and found no
            ' running instance.
            For instance = 0 To pRouter.STP_Instance_Num_of
                If Not (pRouter.interface(pInterfaceID).STP_Int(instance).STP_Shutdown) Then AllInstancesShutdown = False : Exit For
                AllInstancesShutdown = True
            Next

            If AllInstancesShutdown Then IsStpShuttingDownInterface = True

        End If

    End Function

    ''' <summary>
    ''' With active False the port is fully reset: recalculation is requested, the port is blocked
    ''' and its cost returns to the default. With active True only the learned root data is cleared,
    ''' and the cost and block state are kept.
    ''' </summary>
    Sub Reset_STP_on_Single_Interface(ByRef pRouter As router_type, pInterfaceID As Integer, Pinstance As Integer, Optional ByRef active As Boolean = False)

        If Not (active) Then Set_STP_Recalculation(pRouter, CShort(Pinstance), CShort(pInterfaceID), False)

        pRouter.interface(pInterfaceID).STP_Int(Pinstance).STP_Recalculating = True
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).Best_Learned_mac = pRouter.my_Lowest_Mac
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).Age_Time = 0
        If Not active Then
            pRouter.interface(pInterfaceID).STP_Int(Pinstance).STP_Shutdown = True
            pRouter.interface(pInterfaceID).STP_Int(Pinstance).cost = Return_Int_STP_Default_Cost(pRouter, CShort(pInterfaceID))
            pRouter.interface(pInterfaceID).STP_Int(Pinstance).MyPortPriority = 128
        End If
        ' Copied after the cost may have been reset, so the learned cost starts from this port's
        ' own cost, e.g. its default cost when active is False.
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).Best_Learned_Cost = pRouter.interface(pInterfaceID).STP_Int(Pinstance).cost
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).Best_Learned_Priority = "32768"
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).is_Designated_port = False
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).MyPortPriority = "128"
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).Is_Root_Port = False
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).neighbor_mac = ""
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).neighbor_priority = 0
        pRouter.interface(pInterfaceID).STP_Int(Pinstance).is_Designated_port = False



    End Sub


    ''' <summary>
    ''' Two paths. If the parsed command is "instance" and the switch runs PVST, the entry goes to
    ''' the backup instance list. Otherwise it goes to the live MST instance list. Exits at once on
    ''' non-switch devices.
    ''' </summary>
    Sub Create_MST_Instance(ByRef pRouter As router_type, ByRef instanceid As String, ByRef vlans As String)

        Dim instance As Short
        Dim instance_exists As Boolean
        Dim i As Integer
        If Not Left(pRouter.Device_Type, 6) = "Switch" Then Exit Sub

        ' vlans is ByRef, so the caller's string also loses its spaces.
        vlans = Replace(vlans, " ", "")
        If curr.foundcmds(1) = "instance" And pRouter.Switch.Running_PVST = True Then
            ' backup instance code here

            Dim pnt As Short
            ' The first backup entry creates slot 0 as instance "0" covering "1-4094". The entry
            ' being added then lands in slot 1.
            If pRouter.STP_Instance_Backup_Num_of = 0 Then
                ReDim Preserve pRouter.Switch.STP_STP_Backup_Inst(0 To 0)
                pRouter.Switch.STP_STP_Backup_Inst(0).instance_id = "0"
                pRouter.Switch.STP_STP_Backup_Inst(0).vlans = "1-4094"
            Else
                For i = 1 To pRouter.STP_Instance_Backup_Num_of
                    ' Skips an exact duplicate, meaning the same id from the parsed command and
                    ' the same VLAN string. A matching id with a different list is appended again.
                    If pRouter.Switch.STP_STP_Backup_Inst(i).instance_id = curr.cmds(2) And pRouter.Switch.STP_STP_Backup_Inst(i).vlans = vlans Then Exit Sub
                Next

            End If

            pRouter.STP_Instance_Backup_Num_of = pRouter.STP_Instance_Backup_Num_of + 1
            pnt = pRouter.STP_Instance_Backup_Num_of

            ReDim Preserve pRouter.Switch.STP_STP_Backup_Inst(0 To pnt)
            ' The id comes from the parsed command, curr.cmds(2), not from the instanceid
            ' argument.
            pRouter.Switch.STP_STP_Backup_Inst(pnt).instance_id = CShort(curr.cmds(2))
            pRouter.Switch.STP_STP_Backup_Inst(pnt).vlans = vlans


            ' Runs over every entry before the new one, so slot 0's "1-4094" also loses the VLANs
            ' just assigned elsewhere.
            For i = 0 To pRouter.STP_Instance_Backup_Num_of - 1

                If Is_Vlan_List_in_List(vlans, pRouter.Switch.STP_STP_Backup_Inst(i).vlans) = True Then
                    pRouter.Switch.STP_STP_Backup_Inst(i).vlans = Remove_List_FRom_List(pRouter, vlans, pRouter.Switch.STP_STP_Backup_Inst(i).vlans)

                End If
            Next

        Else


            ' does this instance already exist with the same vlan list?
            instance_exists = False
            ' Matches on the VLAN string alone, so any instance already holding the identical list
            ' blocks creation regardless of id. Instance "0" is also never created here.
            For i = 0 To pRouter.STP_Instance_Num_of
                If pRouter.Switch.STP_MST_Inst(i).vlans = vlans Then
                    instance_exists = True
                End If
            Next
            If instanceid = "0" Then instance_exists = True
            If Not instance_exists Then
                If IsNumeric(instanceid) = True Then

                    ' The count is raised first because Redim_for_new_STP_Instance sizes every
                    ' array to this new top index.
                    pRouter.STP_Instance_Num_of = pRouter.STP_Instance_Num_of + 1
                    instance = pRouter.STP_Instance_Num_of


                    ' A single numeric VLAN such as "10" is passed through so PVST priority can be
                    ' offset by it. A list or range gets no offset.
                    If IsNumeric(vlans) = True Then
                        Redim_for_new_STP_Instance(pRouter, instance, CInt(vlans))
                    Else
                        Redim_for_new_STP_Instance(pRouter, instance)
                    End If

                    pRouter.Switch.STP_MST_Inst(instance).instance_id = CShort(instanceid)
                    pRouter.Switch.STP_MST_Inst(instance).vlans = vlans



                    ' need to check for alignment of existing instance list to make sure it doesn't
                    ' contain any of this new vlan list.  If so, remove it from existing instance
                    For i = 0 To pRouter.STP_Instance_Num_of - 1
                        If Is_Vlan_List_in_List(vlans, pRouter.Switch.STP_MST_Inst(i).vlans) = True Then
                            pRouter.Switch.STP_MST_Inst(i).vlans = Remove_List_FRom_List(pRouter, vlans, pRouter.Switch.STP_MST_Inst(i).vlans)

                        End If
                    Next
                End If
            End If

            ' instance keeps its default 0 when nothing was added, so the recalculation then
            ' targets instance 0 rather than an existing match. The interface argument -1 is
            ' passed as given.
            Set_STP_Recalculation(pRouter, instance, -1, False)

            If pRouter.Switch.Running_PVST Then Sort_MST_Instances(pRouter)


        End If
    End Sub

    ''' <summary>
    ''' Grows every per-instance array to 0 to num with Preserve, keeping the existing instances.
    ''' Only slot num is filled with defaults.
    ''' </summary>
    Sub Redim_for_new_STP_Instance(ByRef pRouter As router_type, ByRef num As Short, Optional ByVal vlanId As Integer = 0)

        ReDim Preserve pRouter.Switch.STP_MST_Inst(0 To num)

        ReDim Preserve pRouter.stp_designated_root_add(0 To num)
        ReDim Preserve pRouter.stp_designated_root_cost(0 To num)
        ReDim Preserve pRouter.stp_designated_root_port(0 To num)
        ReDim Preserve pRouter.stp_designated_root_priority(0 To num)
        ReDim Preserve pRouter.stp_is_root_bridge(0 To num)
        ReDim Preserve pRouter.stp_Priority(0 To num)
        ReDim Preserve pRouter.stp_priority_configured(0 To num)
        ReDim Preserve pRouter.Switch.STP_MST_Inst(0 To num)

        Dim j As Integer
        Dim start_priority As Integer = 32768
        ' Under PVST the bridge priority carries the VLAN number, e.g. VLAN 10 gives 32768 + 10 =
        ' 32778. Otherwise it stays 32768.
        If pRouter.Switch.Running_PVST Then
            start_priority = start_priority + vlanId
        End If

        ' Covers created interfaces too, so every interface has an STP_Int entry for the new
        ' instance.
        For j = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            ReDim Preserve pRouter.interface(j).STP_Int(0 To num)

            pRouter.interface(j).STP_Int(num).Best_Learned_Cost = 0
            pRouter.interface(j).STP_Int(num).Best_Learned_mac = pRouter.my_Lowest_Mac
            pRouter.interface(j).STP_Int(num).Best_Learned_Priority = start_priority
            pRouter.interface(j).STP_Int(num).MyPortPriority = "128"
            pRouter.interface(j).STP_Int(num).cost = Return_Int_STP_Default_Cost(pRouter, CShort(j))
        Next

        pRouter.stp_designated_root_add(num) = pRouter.my_Lowest_Mac
        pRouter.stp_designated_root_priority(num) = start_priority
        pRouter.stp_designated_root_port(num) = "0"
        pRouter.stp_Priority(num) = CStr(start_priority)

    End Sub
    ''' <summary>
    ''' True when the two lists share any VLAN, and also when trunkedvlans is empty, so an empty
    ''' list counts as all VLANs. Example: "5,10-12" against "11" walks 10, 11, 12 and returns True
    ''' at 11.
    ''' </summary>
    Function IS_Vlan_List_in_List(ByRef trunkedvlans As String, ByRef instancevlans As String) As Boolean
        Dim i As Integer
        Dim var() As String
        Dim var2() As String
        Dim j As Integer
        IS_Vlan_List_in_List = False
        If trunkedvlans = "" Then
            IS_Vlan_List_in_List = True
            Exit Function
        Else
            IS_Vlan_List_in_List = False
            If trunkedvlans = instancevlans Then
                IS_Vlan_List_in_List = True
                Exit Function
            Else
                var = Split(trunkedvlans, ",")
                For i = 0 To UBound(var)
                    If var(i) = instancevlans Then
                        IS_Vlan_List_in_List = True
                        Exit Function
                    ElseIf InStr(1, var(i), "-") Then

                        var2 = Split(var(i), "-")
                        ' Each VLAN in a range is tested one at a time, so a wide range such as
                        ' "1-4094" can mean thousands of calls to Is_Vlan_in_List.
                        For j = CInt(var2(0)) To CInt(var2(1))
                            If Is_Vlan_in_List(CStr(j), instancevlans) Then
                                IS_Vlan_List_in_List = True
                                Exit Function
                            End If
                        Next

                    ElseIf Is_Vlan_in_List(var(i), instancevlans) Then
                        IS_Vlan_List_in_List = True
                        Exit Function
                    End If
                Next

            End If

        End If

    End Function

    ''' <summary>
    ''' Returns vlanlist with every VLAN in vlans removed. The result of each item is kept in var
    ''' and fed to the next item, so removals build on one another.
    ''' </summary>
    Function Remove_List_FRom_List(ByRef pRouter As router_type, ByRef vlans As String, ByRef vlanlist As String) As String
        Dim var As String
        Dim i As Short
        Dim x As Integer
        Dim remove_from_this As String
        Try
            remove_from_this = vlanlist
            ' vlans is ByRef, so a trailing comma is trimmed from the caller's string as well.
            If Microsoft.VisualBasic.Right(vlans, 1) = "," Then vlans = Microsoft.VisualBasic.Left(vlans, Len(vlans) - 1)
            Dim split_vlan_list() As String = Split(vlans, ",")
            For i = 0 To split_vlan_list.GetUpperBound(0)

                ' Compared with the original vlanlist, not the running result: an item equal to
                ' the whole list empties that item.
                If split_vlan_list(i) = vlanlist Then
                    split_vlan_list(i) = ""
                ElseIf InStr(1, split_vlan_list(i), "-") Then
                    Dim var3() As String = Split(split_vlan_list(i), "-")

                    For x = CInt(var3(0)) To CInt(var3(1))

                        ' x is numeric and var3(0) is text, so this relies on VB's implicit
                        ' conversion. The first VLAN of a range is removed from the running
                        ' result, or from vlanlist for item 0. Later VLANs are removed from what
                        ' that step returned.
                        If x = var3(0) Then
                            If i > 0 Then
                                split_vlan_list(i) = Remove_Int_From_List(CStr(x), var)
                            Else
                                split_vlan_list(i) = Remove_Int_From_List(CStr(x), vlanlist)
                            End If
                        Else
                            split_vlan_list(i) = Remove_Int_From_List(CStr(x), split_vlan_list(i))
                        End If
                    Next
                Else
                    If i > 0 Then
                        split_vlan_list(i) = Remove_Int_From_List(split_vlan_list(i), var)
                    Else
                        split_vlan_list(i) = Remove_Int_From_List(split_vlan_list(i), vlanlist)
                    End If
                End If
                var = split_vlan_list(i)
            Next
            ' cleanup leading commas if necessary
            If Microsoft.VisualBasic.Left(var, 1) = "," Then var = Microsoft.VisualBasic.Right(var, Len(var) - 1)

            'now clean up list to make sure there no things like just a "," or ",,,,,"
            var = Create_Pretty_Vlan_List(var)
            remove_from_this = var
        Catch ex As Exception
            LogError(ex.ToString, "Remove_list_From_List")
        End Try
        Return remove_from_this


    End Function


    ''' <summary>
    ''' Expands List through Create_Long_List, then removes Value in the middle, at the start and at
    ''' the end. Example: "2,3,4" with Value "3" gives "2,4", and "3,4" gives "4".
    ''' </summary>
    Function Remove_Int_From_List(ByRef Value As String, ByRef List As String) As String
        'remove this int from this comma seperated list
        Dim var As String
        var = Create_Long_List(List)
        ' The commas on both sides stop a partial match, so removing "1" does not alter "10" or
        ' "11".
        var = Replace(var, "," & Value & ",", ",")
        If Microsoft.VisualBasic.Left(var, Len(Value) + 1) = Value & "," Then
            var = Microsoft.VisualBasic.Right(var, Len(var) - Len(Value) - 1)
        End If
        If Microsoft.VisualBasic.Right(var, Len(Value) + 1) = "," & Value Then
            var = Microsoft.VisualBasic.Left(var, Len(var) - Len(Value) - 1)
        End If

        Remove_Int_From_List = var

    End Function

    ''' <summary>
    ''' Checks one VLAN against a list of single values and ranges. The range test converts the
    ''' bounds to Short, so "15" is found in "10-20".
    ''' </summary>
    Function Is_Vlan_in_List(ByRef vlan As String, ByRef vlanlist As String) As Boolean
        Dim var() As String
        Dim var2() As String
        Dim i As Integer

        Is_Vlan_in_List = False
        var = Split(vlanlist, ",")
        For i = 0 To UBound(var)
            If var(i) = vlan Then
                Is_Vlan_in_List = True
                Exit Function
            ElseIf InStr(1, var(i), "-") Then

                var2 = Split(var(i), "-")
                If vlan >= CShort(var2(0)) And vlan <= CShort(var2(1)) Then
                    Is_Vlan_in_List = True
                    Exit Function

                End If

            End If

        Next

    End Function

    ''' <summary>
    ''' Decides whether an interface carries traffic for an STP instance. It is False for index 0,
    ''' an instance above STP_Instance_Num_of, a device with no interfaces, a shut or protocol-down
    ''' port, or a bundled port.
    ''' </summary>
    Function Int_In_STP_Instance(ByRef pRouter As router_type, ByRef instance As Short, ByRef intnum As Short) As Boolean
        Dim vlan_exists_in_list As Boolean
        Int_In_STP_Instance = False
        If intnum = 0 Then Exit Function
        ' is this instance number legal for this router
        If instance > pRouter.STP_Instance_Num_of Then Exit Function
        ' is the interface number legal for this device
        If pRouter.number_of_interfaces = 0 Then Exit Function
        ' If interface is shutdown, then we don't have to do anything
        ' if the interface up?
        If pRouter.interface(intnum).shutdown_state = True Then Exit Function
        If pRouter.interface(intnum).protocol_state = "down" Then Exit Function
        ' Next, if the interface is up, is it up & running trunking
        If PortChannelExists(pRouter, pRouter.interface(intnum).Etherchannel.channel_group_number) > 0 Then
            If pRouter.interface(intnum).Etherchannel.successful_negotiation = True Then
                Int_In_STP_Instance = False
                Exit Function
            End If
        End If

        ' A trunk is checked through its allowed list, so an empty Trunked_Vlans puts it in every
        ' instance. An access port is checked by its VLAN, and a port with neither is in every
        ' instance.
        If pRouter.interface(intnum).trunk = "on" Then
            vlan_exists_in_list = IS_Vlan_List_in_List(pRouter.interface(intnum).Trunked_Vlans, pRouter.Switch.STP_MST_Inst(instance).vlans)
            If vlan_exists_in_list = True Then
                Int_In_STP_Instance = True
            End If
        ElseIf pRouter.interface(intnum).vlan <> "" Then
            vlan_exists_in_list = IS_Vlan_List_in_List(pRouter.interface(intnum).vlan, pRouter.Switch.STP_MST_Inst(instance).vlans)
            If vlan_exists_in_list = True Then
                Int_In_STP_Instance = True
            End If
        Else
            Int_In_STP_Instance = True
        End If
    End Function

    ''' <summary>
    ''' Decides whether a port forwards frames for a VLAN: it must be connected, not shut down, and
    ''' have line and protocol up. After that, a non-switching port always passes, and a switching
    ''' port passes only if its STP instance is unblocked.
    ''' </summary>
    Function Switch_Interface_Up_And_Allowing_Packets(ByRef pRouter As router_type, ByRef int_num As Short, ByRef vlan As String) As Boolean
        Dim instance As Short

        Switch_Interface_Up_And_Allowing_Packets = False

        ' vlan is ByRef, so an empty value becomes "1" for the caller too.
        If vlan = "" Then vlan = "1"

        If pRouter.interface(int_num).Is_Connected = False Then Exit Function
        If pRouter.interface(int_num).shutdown_state = True Then Exit Function
        If pRouter.interface(int_num).line_state = "down" Or pRouter.interface(int_num).protocol_state = "down" Then Exit Function

        If Not (IsDeviceSwitchingOnInterface(pRouter, int_num)) And pRouter.interface(int_num).shutdown_state = False Then Switch_Interface_Up_And_Allowing_Packets = True : Exit Function

        instance = Return_STP_Instance(pRouter, int_num, vlan)

        ' Return_STP_Instance gives 99 when no instance is found, and such a port does not
        ' forward.
        If instance = 99 Then
            Switch_Interface_Up_And_Allowing_Packets = False
            Exit Function
        End If

        ' While recalculating, the port is held until its delay timer is no later than Krang_Time.
        If pRouter.interface(int_num).STP_Int(instance).STP_Recalculating = True And pRouter.interface(int_num).STP_Int(instance).STP_Delayed_Timer > Krang_Time Then Exit Function

        If pRouter.interface(int_num).STP_Int(instance).STP_Shutdown = False Then Switch_Interface_Up_And_Allowing_Packets = True : Exit Function

    End Function

    ''' <summary>
    ''' Resets one instance's root data to this bridge, recomputing its lowest MAC first. It then
    ''' restarts each physical interface's delay timer and resets that interface's instance state.
    ''' With active True the configured priority is kept.
    ''' </summary>
    Public Sub Initialize_STP_Interfaces_To_Defaults(ByRef pRouter As router_type, ByRef instance As Short, ByRef active As Boolean)

        Dim int As Integer
        pRouter.my_Lowest_Mac = Return_lowest_mac(pRouter)
        pRouter.stp_designated_root_add(instance) = pRouter.my_Lowest_Mac
        pRouter.stp_designated_root_priority(instance) = 32768
        pRouter.stp_is_root_bridge(instance) = False
        pRouter.stp_designated_root_port(instance) = "0"
        If Not active Then pRouter.stp_Priority(instance) = "32768"

        For int = 1 To pRouter.number_of_interfaces
            ' The timer is an absolute time, the current Krang_Time plus the port's delay, which
            ' the forwarding check compares against.
            pRouter.interface(int).STP_Int(instance).STP_Delayed_Timer = Krang_Time + Return_STP_Delay_Time(pRouter, int)
            ' Both branches reset the given instance; a value not above 0 is passed as 0.
            If instance > 0 Then
                Reset_STP_on_Single_Interface(pRouter, int, instance, active)
            Else
                Reset_STP_on_Single_Interface(pRouter, int, 0, active)
            End If
        Next int

    End Sub
    ''' <summary>
    ''' Only on Switch2900 devices. When the given interface is a Vlan interface with an IP address,
    ''' every other created Vlan interface that has an address is shut down.
    ''' </summary>
    Sub SetNewManagementVlan(ByRef pRouter As router_type, InterfaceNumber As Short)
        Try
            Dim InterfaceCheck As Short = InterfaceNumber
            If pRouter.Device_Type = "Switch2900" Then
                If Left(pRouter.interface(InterfaceCheck).interface_name_pretty, 4) = "Vlan" Then
                    If pRouter.interface(InterfaceCheck).ip_Address <> "" Then
                        For i = pRouter.number_of_interfaces + 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                            If i = InterfaceCheck Then Continue For

                            If Left(pRouter.interface(i).interface_name_pretty, 4) = "Vlan" Then
                                If pRouter.interface(i).ip_Address <> "" Then
                                    pRouter.interface(i).shutdown_state = True
                                    ' The management VLAN changes only inside this loop, so it
                                    ' stays as it was if no other addressed Vlan interface exists.
                                    pRouter.Switch.management_vlan = CShort(pRouter.interface(InterfaceCheck).vlan)


                                End If
                            End If
                        Next

                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex.ToString, "SetNewManagementVlan()")

        End Try


    End Sub

    ''' <summary>
    ''' A stack's master MAC is used when any stack is defined. Otherwise the smallest non-empty
    ''' physical-interface MAC by string comparison is chosen, and "9999.9999.9999" is returned when
    ''' none has one.
    ''' </summary>
    Function Return_lowest_mac(ByRef pRouter As router_type, Optional ByRef vlan As String = "", Optional ByRef instance As Short = 0) As String
        Dim int As Short
        Dim lowest_mac As String

        lowest_mac = "9999.9999.9999"
        If pRouter.Switch.SwitchStacksNumOf > 0 Then
            lowest_mac = pRouter.Switch.switchstacks(pRouter.Switch.switchstack_master_device_number).mac_address
        Else

            For int = 1 To pRouter.number_of_interfaces
                If pRouter.interface(int).mac_address = "" Then Continue For
                If pRouter.interface(int).mac_address < lowest_mac Then
                    lowest_mac = pRouter.interface(int).mac_address
                End If
            Next
        End If

        Return_lowest_mac = lowest_mac

    End Function


End Module
End Namespace
