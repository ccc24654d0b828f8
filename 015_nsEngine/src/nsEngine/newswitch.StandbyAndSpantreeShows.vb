' Builds the text for router and switch "show" commands covering HSRP standby groups, tracked
' objects, spanning-tree instances, root bridges and MST configuration. Every builder reads the
' shared temp_router, and most also read curr, whose foundcmds and cmds arrays hold the parsed
' command words. Each builder returns the finished text instead of printing it. Output columns are
' aligned by appending spaces and cutting the result with Left. Two builders change state as they
' run: Build_Show_Track stores a default last_change, and Build_2950_Show_MST_Configuration can
' set its ByRef argument.
Namespace nsEngine
Partial Module newswitch
    ''' <summary>
    ''' Uses an empty interface address, so "local" is shown only when the backup address equals the
    ''' active address.
    ''' </summary>
    Public Function GetHsrpVrrpStandbyRouterText(ByRef pHsrpInterface As hsrp_vrrp_int_type) As String
        Return GetHsrpVrrpStandbyRouterText(pHsrpInterface, String.Empty)

    End Function
    ''' <summary>
    ''' Picks the standby column text. An empty backup gives "unknown". A backup matching the active
    ''' address (when pInterfaceIp is empty) or matching pInterfaceIp gives "local". The value
    ''' "brief" returns the bare backup address with no line break. Any other case returns the
    ''' address, its priority and a random expiry between 1.100 and 9.999 seconds. Every result
    ''' except the brief one ends in vbCrLf.
    ''' </summary>
    Public Function GetHsrpVrrpStandbyRouterText(ByRef pHsrpInterface As hsrp_vrrp_int_type, ByVal pInterfaceIp As String) As String

        If IsStringEmpty(pHsrpInterface.backup) Then
            GetHsrpVrrpStandbyRouterText = "unknown" & vbCrLf
        ElseIf pHsrpInterface.backup = pHsrpInterface.activeip And pInterfaceIp = String.Empty Then
            GetHsrpVrrpStandbyRouterText = "local" & vbCrLf
        ElseIf Not (pInterfaceIp = String.Empty) And pHsrpInterface.backup = pInterfaceIp Then
            GetHsrpVrrpStandbyRouterText = "local" & vbCrLf
        ElseIf pInterfaceIp = "brief" Then
            GetHsrpVrrpStandbyRouterText = pHsrpInterface.backup
        Else    ' backupip <> vbNullstring And backupip <> activeip, show backup address and timer
            GetHsrpVrrpStandbyRouterText = pHsrpInterface.backup & ", priority " & pHsrpInterface.priority_backup & " (expires in " & Rand(1, 9) & "." & Rand(100, 999) & " sec)" & vbCrLf
        End If
    End Function
    ''' <summary>
    ''' Lists only HSRP groups, one line per group per interface, including created interfaces. VRRP
    ''' groups are skipped.
    ''' </summary>
    Public Function Build_Show_Standby_Brief() As String
        Dim temp$, z%, y%
        temp = ("" & vbCrLf & "Interface   Grp Prio P State    Active addr     Standby addr    Group addr" & vbCrLf)

        For z = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If temp_router.interface(z).hsrp_vrrp_groups_joined_num > 0 Then
                For y = 1 To temp_router.interface(z).hsrp_vrrp_groups_joined_num
                    If (temp_router.interface(z).hsrp_vrrp_group(y).Protocol = "HSRP") Then

                        ' Each column is padded with spaces and then cut with Left, so it has a
                        ' fixed width. Group 10 becomes "10" plus four spaces, cut to 4
                        ' characters: "10  ".
                        temp = temp & Left(getInterfaceNameShort2(temp_router.interface(z).interface_name_pretty, 2) & "            ", 12)


                        temp = temp & Left(temp_router.interface(z).hsrp_vrrp_group(y).groupnum & "    ", 4)

                        'prio
                        temp = temp & Left(Return_HSRP_VRRP_Priority(temp_router, z, y) & "       ", 5)
                        'preempt
                        If (temp_router.interface(z).hsrp_vrrp_group(y).preempt) Then
                            temp = temp & "P "
                        Else
                            temp = temp & "  "
                        End If

                        '   ACTIVE, LISTEN, STANDBY, INIT
                        If (temp_router.interface(z).hsrp_vrrp_group(y).State = "MASTER") Then
                            ' The group states MASTER, BACKUP and INIT map to Active, Standby and
                            ' Init. Any other state is shown as Listen.
                            temp = temp & "Active   "
                        ElseIf (temp_router.interface(z).hsrp_vrrp_group(y).State = "BACKUP") Then
                            temp = temp & "Standby  "
                        ElseIf (temp_router.interface(z).hsrp_vrrp_group(y).State = "INIT") Then
                            temp = temp & "Init     "
                        Else
                            temp = temp & "Listen   "
                        End If

                        'self
                        If (temp_router.interface(z).hsrp_vrrp_group(y).State = "MASTER") Then
                            'active address
                            temp = temp & "local           "

                            'standby address
                            temp = temp & Left(GetHsrpVrrpStandbyRouterText(temp_router.interface(z).hsrp_vrrp_group(y), "brief").Replace(vbCrLf, "") & "               ", 16)
                        ElseIf (temp_router.interface(z).hsrp_vrrp_group(y).State = "BACKUP") Then


                            temp = temp & Left(temp_router.interface(z).hsrp_vrrp_group(y).activeip & "               ", 16)

                            'standby address
                            temp = temp & "local           "

                        Else
                            'active address
                            temp = temp & Left(temp_router.interface(z).hsrp_vrrp_group(y).activeip & "               ", 16)

                            'standby address

                            temp = temp & Left(GetHsrpVrrpStandbyRouterText(temp_router.interface(z).hsrp_vrrp_group(y), "brief").Replace(vbCrLf, "") & "               ", 16)

                        End If
                        'now show virtual address
                        temp = temp & temp_router.interface(z).hsrp_vrrp_group(y).ip & vbCrLf
                    End If
                Next
            End If
        Next
        Build_Show_Standby_Brief = temp
    End Function
  ''' <summary>
  ''' Shows each track entry that has an associated interface or uses VRRP. temp starts as Nothing,
  ''' and &amp; treats it as an empty string.
  ''' </summary>
  Public Function Build_Show_Track() As String

        Dim z%, y%
        Dim temp As String, z5 As TimeSpan, bln_header_printed As Boolean, y5%, y2%
 
        For z = 1 To temp_router.track_vrrp_int_num_of
            If (temp_router.track_vrrp_int(z).associated_interface_number > 0) OrElse (temp_router.track_vrrp_int(z).fhrp_protocol = "vrrp") Then
                ' track_interface is the index into temp_router.interface whose line protocol this
                ' entry reports.
                y = temp_router.track_vrrp_int(z).track_interface
                
                temp = temp & vbCrLf &  "Track " & z & vbCrLf
                temp = temp & "  Interface " & temp_router.interface(y).interface_name_pretty & " line-protocol" & vbCrLf
                ' ToTitleCase turns a state such as "up" into "Up".
                temp = temp & "  Line protocol is " & System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(temp_router.interface(y).protocol_state) & vbCrLf

                ' & binds looser than +, so the count is computed first. A change_count of 2
                ' prints "3 changes", and 0 prints "1 change".
                temp = temp & "    " & temp_router.track_vrrp_int(z).change_count + 1 & " change"
                If (temp_router.track_vrrp_int(z).change_count > 0) Then
                    temp = temp & "s"       ' make changes plural if appropriate
                End If

                ' CDate cannot convert an empty string, so "0" is written back into the track
                ' entry. Later calls then see "0" as well.
                If (String.IsNullOrEmpty(temp_router.track_vrrp_int(z).last_change)) Then
                    temp_router.track_vrrp_int(z).last_change = "0"
                End If

                ' Only Hours, Minutes and Seconds are printed, so whole days drop out. 90061
                ' seconds prints as "01:01:01".
                z5 = TimeSpan.FromSeconds(DateDiff(DateInterval.Second, CDate(temp_router.track_vrrp_int(z).last_change), DateTime.Now))
                temp = temp & ", last change " & String.Format("{0:D2}:{1:D2}:{2:D2}", z5.Hours, z5.Minutes, z5.Seconds) & vbCrLf
                ' Reset for each track so the "Tracked by:" header appears at most once per entry.
                bln_header_printed = False
                If (temp_router.track_vrrp_int(z).fhrp_protocol = "vrrp") Then
                ' VRRP entries scan every interface's tracked objects for a matching track number.
                ' An entry with no match prints no header and no lines.
                For y5 = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                    For y2 = 1 To temp_router.interface(y5).vrrpIntTrackedObjCount
                        ' A VRRP tracked object is listed when its TrackNumberText equals this
                        ' track's vrrp_track_num.
                        If temp_router.interface(y5).vrrpIntTrackedObj(y2).TrackNumberText = temp_router.track_vrrp_int(z).vrrp_track_num Then
                            If bln_header_printed = False Then
                                ' print header for track by group if applicable
                                temp = temp & "  Tracked by:" & vbCrLf
                                bln_header_printed = True
                            End If
                            temp = temp & "    VRRP " & temp_router.interface(y5).interface_name_pretty & " " & temp_router.interface(y5).vrrpIntTrackedObj(y2).GroupNumber & vbCrLf
                        End If
                    Next
                Next
                else
                    ' HSRP entries reach this branch only through a positive
                    ' associated_interface_number. They print one line naming that interface and
                    ' group, without a "Tracked by:" header.
                    temp = temp & "    HSRP " & temp_router.interface(temp_router.track_vrrp_int(z).associated_interface_number).interface_name_pretty & " " & temp_router.track_vrrp_int(z).hsrp_group_num & vbCrLf
            End If
            End If
        Next
        Build_Show_Track = temp
    End Function
    ''' <summary>
    ''' VLAN 1 detail is always printed first, before the configured VLANs.
    ''' </summary>
    Public Function Build_2950_Show_Spantree_Detail() As String
        Dim temp$
        Dim z As Short
        temp = ""
        temp = temp & Build_2950_Show_Spantree_Specific_Detail(1)


        For z = 1 To temp_router.Switch.Vlan_number_of
            ' The switching-interface count does not depend on z. Either every configured VLAN's
            ' detail is appended or none is.
            If GetInterfacesSwitchingCount(temp_router) > 0 Then
                temp = temp & Build_2950_Show_Spantree_Specific_Detail(temp_router.Switch.vlans(z).vlan_number)
            End If
        Next
        Build_2950_Show_Spantree_Detail = temp
    End Function
    ''' <summary>
    ''' With a "vlan" or "mst" filter, only the first instance whose VLAN list matches cmds(4) is
    ''' shown. Without a filter, all instances from 0 upward are concatenated. The loop index is
    ''' passed as the instance name.
    ''' </summary>
    Public Function Build_2950_Show_Spantree() As String
        Dim temp$, z%, y$
        If curr.foundcmds(3) = "vlan" Or curr.foundcmds(3) = "mst" Then
            For z = 0 To temp_router.STP_Instance_Num_of
                If IS_Vlan_List_in_List(curr.cmds(4), temp_router.Switch.STP_MST_Inst(z).vlans) Then
                    temp = Build_2950_Show_Spantree_Specific(temp_router.Switch.STP_MST_Inst(z).vlans, CStr(z))
                    Exit For
                End If
            Next
        Else
            For z = 0 To temp_router.STP_Instance_Num_of
                temp = temp & Build_2950_Show_Spantree_Specific(temp_router.Switch.STP_MST_Inst(z).vlans, CStr(z))
            Next
        End If
        Build_2950_Show_Spantree = temp
    End Function
    Public Function Build_2950_Show_Spantree_Interface_Specific() As String
        Dim temp$, z%
        Dim int_number As Short, bln_is_root As Boolean

        ' cmds(4) and cmds(5) hold the interface type and number. A result of 0 means no matching
        ' interface, which reports invalid input and returns an empty string.
        int_number = Return_Routers_Interface_number(curr.cmds(4), curr.cmds(5))
        If int_number = 0 Then
            Invalid_Input()
            Build_2950_Show_Spantree_Interface_Specific = String.Empty
        Else

            If temp_router.interface(int_number).Switchport_Disabled = True Then
                ' The early exit returns only this message, without the table header.
                Build_2950_Show_Spantree_Interface_Specific = vbCrLf & "no spanning tree info available for " & temp_router.interface(int_number).interface_name_pretty
                Exit Function
            End If

            temp = temp & vbCrLf
            If temp_router.Switch.Running_PVST = True Then
                temp = temp & "PVST Instance       Role Sts Cost      Prio.Nbr Type" & vbCrLf
            Else
                temp = temp & "Mst Instance        Role Sts Cost      Prio.Nbr Type" & vbCrLf
            End If
            temp = temp & "------------------- ---- --- --------- -------- --------------------------------" & vbCrLf & vbCrLf
            Dim Mstname$
            For z = 0 To temp_router.STP_Instance_Num_of
                If Int_In_STP_Instance(temp_router, CShort(z), int_number) = True Then
                    bln_is_root = False
                    ' The bridge counts as root for an instance when its lowest MAC equals that
                    ' instance's designated root address.
                    If temp_router.my_Lowest_Mac = temp_router.stp_designated_root_add(z) Then bln_is_root = True
                    If temp_router.Switch.Running_PVST = True Then
                        ' Prefixing zeros and keeping four characters pads the VLAN list. "10"
                        ' becomes "0000010", then "0010", giving "VLAN0010". Instance 0 is always
                        ' labelled VLAN0001.
                        Mstname = "VLAN" & Right("00000" & temp_router.Switch.STP_MST_Inst(z).vlans, 4)
                        If z = 0 Then Mstname = "VLAN0001"
                    Else
                        Mstname = "MST" & z & "    "
                    End If

                    temp = temp & Mstname & "            "
                    ' A root port is shown as Desg when this bridge is itself the root.
                    If temp_router.interface(int_number).STP_Int(z).Is_Root_Port = True And (Not bln_is_root) Then
                        temp = temp & "Root "
                    Else
                        temp = temp & "Desg "
                    End If
                    ' Both timer tests assume recalculation is on. With STP_Delayed_Timer 100:
                    ' Krang_Time 80 gives LIS (85 > 80), Krang_Time 90 gives LRN (85 is not > 90,
                    ' but 100 > 90), and Krang_Time 100 falls through to BLK or FWD.
                    If temp_router.interface(int_number).STP_Int(z).STP_Recalculating = True And (temp_router.interface(int_number).STP_Int(z).STP_Delayed_Timer - 15) > Krang_Time Then
                        temp = temp & "LIS "
                    ElseIf temp_router.interface(int_number).STP_Int(z).STP_Recalculating = True And temp_router.interface(int_number).STP_Int(z).STP_Delayed_Timer > Krang_Time Then
                        temp = temp & "LRN " 'LISten and LeaRNing
                    ElseIf temp_router.interface(int_number).STP_Int(z).STP_Shutdown = True Then
                        temp = temp & "BLK " 'BLocKed
                    Else
                        temp = temp & "FWD "
                    End If
                    temp = temp & Precision(temp_router.interface(int_number).STP_Int(z).cost, 10, "Left", " ")
                    ' The port ID is the port priority followed by the interface index plus 1. The
                    ' link type is always P2p.
                    temp = temp & temp_router.interface(int_number).STP_Int(z).MyPortPriority & "." & int_number + 1 & "    P2p"
                    temp = temp & vbCrLf
                End If
            Next
            Build_2950_Show_Spantree_Interface_Specific = temp
        End If
    End Function

    ''' <summary>
    ''' Prints one root-bridge line or block per instance, depending on whether the address, cost,
    ''' port, priority or detail keyword appears at position 4 or position 6 of the parsed command.
    ''' An instance that matches none of the keywords adds nothing.
    ''' </summary>
    Public Function Build_Show_Spantree_Root() As String
        Dim temp$
        Dim z As Short
        Dim instanceName$, rootcost$, rootid$, rootaddr$, Prty$
        Dim p As Short, bln_valid_inst As Boolean
        temp = vbCrLf
        For z = 0 To temp_router.STP_Instance_Num_of
         ' Without a "vlan" filter every instance is valid. With the filter, only instances whose
         ' VLAN list contains cmds(4) are valid.
         If curr.foundcmds(3) = "vlan" Then
                If isVlanInList(curr.cmds(4), (temp_router.Switch.STP_MST_Inst(z).vlans)) Then
                    bln_valid_inst = True
                End If
            Else
                bln_valid_inst = True
            End If

            If bln_valid_inst = True Then
                If temp_router.Switch.Running_PVST = True Then
                    instanceName = "VLAN" & Right("0000" & (temp_router.Switch.STP_MST_Inst(z).vlans), 4)
                    If temp_router.Switch.STP_MST_Inst(z).instance_id = 0 Then
                        instanceName = "VLAN0001"
                    End If
                Else

                    instanceName = "MST" & temp_router.Switch.STP_MST_Inst(z).instance_id
                End If

                ' When this bridge is root, the cost is 0 and its own address and priority are
                ' shown. The rootid sentinel text is later used to choose the detail layout.
                If temp_router.stp_designated_root_add(z) = temp_router.my_Lowest_Mac Then
                    rootid = "This bridge is the root"
                    rootcost = 0
                    rootaddr = temp_router.my_Lowest_Mac
                    Prty = temp_router.stp_Priority(z)
                Else
                    rootid = String.Empty
                    ' Only physical interfaces are searched, not created ones. The last root port
                    ' found wins, and rootid stays empty if there is none.
                    For p = 1 To temp_router.number_of_interfaces
                        If temp_router.interface(p).STP_Int(z).Is_Root_Port Then
                            rootid = temp_router.interface(p).interface_name_pretty
                        End If
                    Next
                    rootcost = temp_router.stp_designated_root_cost(z)
                    rootaddr = temp_router.stp_designated_root_add(z)
                    Prty = temp_router.stp_designated_root_priority(z)
                End If

                If curr.foundcmds(4) = "address" Or curr.foundcmds(6) = "address" Then
                    temp = temp & instanceName & "         " & rootaddr & vbCrLf
                ElseIf curr.foundcmds(4) = "cost" Or curr.foundcmds(6) = "cost" Then
                    temp = temp & instanceName & "         " & rootcost & vbCrLf
                ElseIf curr.foundcmds(4) = "port" Or curr.foundcmds(6) = "port" Then
                    temp = temp & instanceName & "         " & rootid & vbCrLf
                ElseIf curr.foundcmds(4) = "priority" Or curr.foundcmds(6) = "priority" Then
                    temp = temp & instanceName & "         " & Prty & vbCrLf
                ElseIf curr.foundcmds(4) = "detail" Or curr.foundcmds(6) = "detail" Then
                    temp = temp & instanceName & vbCrLf
                    temp = temp & "  Root ID    Priority    " & Prty & vbCrLf
                    temp = temp & "             Address     " & rootaddr & vbCrLf
                    If rootid = "This bridge is the root" Then
                        temp = temp & "             This bridge is the root" & vbCrLf
                    Else
                        temp = temp & "             Cost        " & rootcost & vbCrLf
                        temp = temp & "             Port        " & rootid & vbCrLf
                    End If
                    ' The hello, max age and forward delay values are fixed text, not read from
                    ' the router.
                    temp = temp & "             Hello Time  2 sec  Max Age 20 sec  Forward Delay 15 sec" & vbCrLf
                End If
            End If
            ' Resetting here is required because the flag is only ever set to True. Without this
            ' line, one matching instance would make every later instance valid.
            bln_valid_inst = False
        Next
        temp = temp & vbCrLf
        Build_Show_Spantree_Root = temp
    End Function
    ''' <summary>
    ''' showbackup is ByRef and is forced to True under PVST, so the caller's variable changes. The
    ''' backup view prints nothing between the blank lines and the closing rule when no backup
    ''' instances exist.
    ''' </summary>
    Public Function Build_2950_Show_MST_Configuration(ByRef showbackup As Boolean) As String
        Dim temp$, z%
        temp = vbCrLf & vbCrLf
        If temp_router.Switch.Running_PVST = True Then showbackup = True
        If showbackup Then
            If temp_router.STP_Instance_Backup_Num_of > 0 Then
                temp = temp & "Name      [" & temp_router.Switch.STP_MST_Inst_name & "]" & vbCrLf
                ' The instance arrays start at index 0, so the count shown is the highest index
                ' plus 1.
                temp = temp & "Revision  " & temp_router.Switch.STP_MST_revision & "     Instances configured " & temp_router.STP_Instance_Backup_Num_of + 1 & vbCrLf
                temp = temp & "Instance  Vlans mapped" & vbCrLf
                temp = temp & "--------  ---------------------------------------------------------------------" & vbCrLf
                For z = 0 To temp_router.STP_Instance_Backup_Num_of
                    ' The instance ID is padded to 10 characters. "1" plus nine spaces gives an ID
                    ' column of width 10.
                    temp = temp & Left(temp_router.Switch.STP_STP_Backup_Inst(z).instance_id & "         ", 10) & temp_router.Switch.STP_STP_Backup_Inst(z).vlans & vbCrLf
                Next

            End If
        Else
            ' The word "pending" only adds a heading. The same current instance table follows
            ' either way.
            If curr.foundcmds(2) = "pending" Then
                temp = temp & "Pending MST Configuration" & vbCrLf
            End If
            temp = temp & "Name      [" & temp_router.Switch.STP_MST_Inst_name & "]" & vbCrLf
            temp = temp & "Revision  " & temp_router.Switch.STP_MST_revision & "     Instances configured " & temp_router.STP_Instance_Num_of + 1 & vbCrLf
            temp = temp & "Instance  Vlans mapped" & vbCrLf
            temp = temp & "--------  ---------------------------------------------------------------------" & vbCrLf
            For z = 0 To temp_router.STP_Instance_Num_of
                temp = temp & Left(temp_router.Switch.STP_MST_Inst(z).instance_id & "         ", 10) & temp_router.Switch.STP_MST_Inst(z).vlans & vbCrLf
            Next
        End If
        temp = temp & "-------------------------------------------------------------------------------" & vbCrLf
        Build_2950_Show_MST_Configuration = temp
    End Function
End Module
End Namespace
