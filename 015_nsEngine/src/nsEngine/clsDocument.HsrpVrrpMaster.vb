' Decides, for every distinct pair of group number and virtual address joined on the router's
' interfaces, which entry becomes MASTER or BACKUP, which falls to INIT and which is cleared to an
' empty state. Candidates come from the router's own group entries and from its neighbour records,
' reduced to the two highest priorities and the two lowest master times. If no preempt flag is
' set, the lowest time wins; otherwise priority, address ownership and address order decide. Each
' transition is logged, and a move from BACKUP or a blank state to MASTER in a non-GLBP group
' broadcasts an ARP reply. GLBP groups in MASTER then have their forwarder member list created or
' updated.
Imports Api

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Works in three passes. The first collects the distinct group and virtual address pairs. The
    ''' second decides each pair's states. The third builds GLBP forwarder entries. Results are
    ''' written into the interface group records of pRouter, so later reads of State, activeip,
    ''' backup, priority_master and priority_backup see this call's outcome.
    ''' </summary>
    Friend Sub calculate_vrrp_hsrp_master(ByRef pRouter As router_type, ByVal preempt As Boolean)
        ' Filled afresh, after a call to Initialize, for each promotion that needs an announcement
        ' in this call.
        Dim arp_reply_packet As packet_type
        ' Slot 0 is never used. The arrays grow when more than ten distinct pairs of group and
        ' virtual address are recorded in one call.
        Dim masters(10) As String
        ' Parallel to masters: index k of both arrays together names one pair, so the two arrays
        ' are always grown and written together.
        Dim masters_ips(10) As String
        ' Records which transition the current entry made, including moves into MASTER or BACKUP
        ' as well as into INIT. The Select Case blocks use it to choose the log line and whether
        ' an ARP reply is sent. It is reset to None before each entry is examined.
        Dim last_state_before_init As StateKind = StateKind.None
        Dim already_recorded As Boolean
        ' In the time-based branch it marks an entry that the subnet test forced to INIT, and that
        ' entry is then kept out of the election for this pair.
        Dim send_gratuitous_arp As Boolean
        Dim group_num As String
        Dim group_virtual_ip As String
        ' Top two priorities for the current pair, gathered from own interfaces first and then
        ' from neighbour records. M_ip and B_ip hold the addresses that go with them.
        Dim highest_master_priority, highest_backup_priority As Short
        Dim local_preempt As Boolean
        ' Two smallest master_time values for the current pair; they alone decide the election
        ' when no preempt flag is set.
        Dim lowest_master_time, second_lowest_master_time As Short
        Dim neighbour_preempt, group_ip_on_device As Boolean
        ' M_ip and B_ip are compared with the string operators, so priority ties are broken by
        ' text order, not numeric order. An address ending in .9 ranks above one ending in .10
        ' when the rest is equal.
        Dim B_ip, M_ip, priority As String

        'We have a list of all the group id's on this device, in the masters/backups arrays.
        'Now, for every group, priority compare the router against itself, all neighbours and all other snmp id's on the router, that are different.
        Dim count_of_masters_backups As Int16 = 0
        ' Pass one walks physical and created interfaces together, from 1 to the sum of both
        ' counts, and records each pair once. Example: group 1 with one address joined on two
        ' interfaces, plus group 2 on a third, gives count_of_masters_backups = 2.
        For i = 1 To (pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces)
            If pRouter.interface(i).hsrp_vrrp_groups_joined_num > 0 Then
                For g = 1 To pRouter.interface(i).hsrp_vrrp_groups_joined_num
                    already_recorded = False
                    'Compare against all other entries.
                    For q = 1 To count_of_masters_backups
                        ' Both group number and virtual address must match, so the same group
                        ' number with two different addresses yields two separate pairs.
                        If masters(q) = pRouter.interface(i).hsrp_vrrp_group(g).groupnum AndAlso masters_ips(q) = pRouter.interface(i).hsrp_vrrp_group(g).ip Then
                            already_recorded = True
                        End If
                    Next
                    If already_recorded = False Then
                        count_of_masters_backups = count_of_masters_backups + 1
                        ' Growth is one slot at a time, and ReDim Preserve keeps the pairs already
                        ' stored. count_of_masters_backups is Int16, so more than 32767 pairs
                        ' would overflow it.
                        If count_of_masters_backups > UBound(masters) Then
                            ReDim Preserve masters(count_of_masters_backups)
                            ReDim Preserve masters_ips(count_of_masters_backups)
                        End If
                        ' The new pair goes into the slot just counted, which keeps index 1 to
                        ' count filled with no gaps.
                        masters(count_of_masters_backups) = pRouter.interface(i).hsrp_vrrp_group(g).groupnum
                        masters_ips(count_of_masters_backups) = pRouter.interface(i).hsrp_vrrp_group(g).ip
                    End If
                Next
            End If
        Next

        ' Pass two handles one pair per iteration. Every accumulator is reset first, so
        ' priorities, addresses, times and preempt flags from the previous pair never enter this
        ' pair's comparison.
        For n = 1 To count_of_masters_backups
            group_num = masters(n)
            group_virtual_ip = masters_ips(n)
            highest_master_priority = 0
            highest_backup_priority = 0
            local_preempt = False
            ' Start values that any real master_time below them replaces. If only one candidate is
            ' seen, the second value keeps this start value, so no entry can match it unless its
            ' time is equal to it.
            lowest_master_time = 32700
            second_lowest_master_time = 32700
            neighbour_preempt = False
            group_ip_on_device = False
            ' With empty start strings, any non-empty address sorts above "". Even with a zero
            ' priority, the first candidate still takes master through the tie test.
            B_ip = ""
            M_ip = ""
            priority = ""
            ' When Is_Ip_on_device returns True for the virtual address, the priority branch below
            ' makes a matching VRRP entry master outright, without comparing priorities.
            If Is_Ip_on_device(masters_ips(n)) Then
                group_ip_on_device = True
            End If

            'If me..
            'Check if somebody has a better priority. Get Highest priority neighbour and saves them to variables.
            For i = 1 To (pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces)
                For g = 1 To pRouter.interface(i).hsrp_vrrp_groups_joined_num
                    ' Only own entries of this exact pair with a non-empty address take part, and
                    ' only while calculate_master_hold_time is at most Krang_Time - 7. Example:
                    ' with Krang_Time 20, a hold value of 13 takes part and 14 does not.
                    If (pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso pRouter.interface(i).hsrp_vrrp_group(g).ip = group_virtual_ip AndAlso Not String.IsNullOrEmpty(pRouter.interface(i).hsrp_vrrp_group(g).ip) AndAlso pRouter.interface(i).calculate_master_hold_time <= Krang_Time - 7) Then
                        ' priority holds the result as a string. CDbl and CShort convert it below,
                        ' so a non-numeric value raises a conversion error and a value above 32767
                        ' overflows CShort.
                        priority = Return_HSRP_VRRP_Priority(Router, i, g)
                        ' A new highest pushes the old master down into the backup slot. Example:
                        ' priorities 100 then 120 give master 120 and backup 100, and the
                        ' addresses move the same way.
                        If CDbl(priority) > highest_master_priority Then
                            highest_backup_priority = highest_master_priority
                            B_ip = M_ip

                            highest_master_priority = CShort(priority)
                            M_ip = pRouter.interface(i).ip_Address
                        ElseIf CDbl(priority) = highest_master_priority Then
                            ' On equal priority, the higher address string takes master and the
                            ' old master becomes backup. In this own-interface loop, a lower
                            ' address on a tie leaves both slots unchanged.
                            If pRouter.interface(i).ip_Address > M_ip Then
                                highest_backup_priority = highest_master_priority
                                B_ip = M_ip

                                highest_master_priority = CShort(priority)
                                M_ip = pRouter.interface(i).ip_Address
                            End If
                        ElseIf CDbl(priority) > highest_backup_priority Then
                            ' A priority below the master but above the backup replaces only the
                            ' backup.
                            highest_backup_priority = CShort(priority)
                            B_ip = pRouter.interface(i).ip_Address
                        End If
                        ' Keeps the two lowest master_time values seen for this group, across own
                        ' interfaces and neighbours. Example: times 5, 3 and 8 in that order give
                        ' lowest_master_time 3 and second_lowest_master_time 5. With a single
                        ' entry, the second value stays at its start value of 32700.
                        If pRouter.interface(i).hsrp_vrrp_group(g).master_time < lowest_master_time Then
                            second_lowest_master_time = lowest_master_time
                            lowest_master_time = pRouter.interface(i).hsrp_vrrp_group(g).master_time
                        ElseIf pRouter.interface(i).hsrp_vrrp_group(g).master_time < second_lowest_master_time Then
                            second_lowest_master_time = pRouter.interface(i).hsrp_vrrp_group(g).master_time
                        End If
                        ' local_preempt takes the preempt flag of the last matching own entry
                        ' visited, not a combination of all of them.
                        local_preempt = pRouter.interface(i).hsrp_vrrp_group(g).preempt
                    End If
                Next
            Next
            'Compare against neighbours.

            For i = 1 To pRouter.hsrp_vrrp_nei_num
                ' Neighbour records match on group number and groupip and need a non-empty
                ' address. There is no hold-time filter here, unlike own entries.
                If pRouter.hsrp_vrrp_nei(i).groupnum = group_num AndAlso pRouter.hsrp_vrrp_nei(i).groupip = group_virtual_ip AndAlso Not String.IsNullOrEmpty(pRouter.hsrp_vrrp_nei(i).ip) Then
                    If CDbl(pRouter.hsrp_vrrp_nei(i).priority) > highest_master_priority Then
                        highest_backup_priority = highest_master_priority
                        B_ip = M_ip

                        highest_master_priority = CShort(pRouter.hsrp_vrrp_nei(i).priority)
                        M_ip = pRouter.hsrp_vrrp_nei(i).ip
                    ElseIf CDbl(pRouter.hsrp_vrrp_nei(i).priority) = highest_master_priority Then
                        ' On a tie with the master, a higher neighbour address takes master, and a
                        ' lower one can still take backup if it sorts above the current B_ip.
                        ' Example: master 100 at an address ending .5 and no backup yet; a
                        ' neighbour with 100 at .3 becomes backup with priority 100.
                        If pRouter.hsrp_vrrp_nei(i).ip > M_ip Then
                            highest_backup_priority = highest_master_priority
                            B_ip = M_ip

                            highest_master_priority = CShort(pRouter.hsrp_vrrp_nei(i).priority)
                            M_ip = pRouter.hsrp_vrrp_nei(i).ip
                        ElseIf pRouter.hsrp_vrrp_nei(i).ip < M_ip AndAlso pRouter.hsrp_vrrp_nei(i).ip > B_ip Then
                            highest_backup_priority = CShort(pRouter.hsrp_vrrp_nei(i).priority)
                            B_ip = pRouter.hsrp_vrrp_nei(i).ip
                        End If
                    ElseIf CDbl(pRouter.hsrp_vrrp_nei(i).priority) > highest_backup_priority Then
                        highest_backup_priority = CShort(pRouter.hsrp_vrrp_nei(i).priority)
                        B_ip = pRouter.hsrp_vrrp_nei(i).ip
                    ElseIf CDbl(pRouter.hsrp_vrrp_nei(i).priority) = highest_backup_priority Then
                        ' On a tie with the backup priority, the higher address string becomes
                        ' backup.
                        If B_ip < pRouter.hsrp_vrrp_nei(i).ip Then
                            highest_backup_priority = CShort(pRouter.hsrp_vrrp_nei(i).priority)
                            B_ip = pRouter.hsrp_vrrp_nei(i).ip
                        End If
                    End If
                    ' Neighbour times feed the same two-lowest tracking as own entries, so own and
                    ' neighbour times compete in one ranking.
                    If pRouter.hsrp_vrrp_nei(i).master_time < lowest_master_time Then
                        second_lowest_master_time = lowest_master_time
                        lowest_master_time = pRouter.hsrp_vrrp_nei(i).master_time
                    ElseIf pRouter.hsrp_vrrp_nei(i).master_time < second_lowest_master_time Then
                        second_lowest_master_time = pRouter.hsrp_vrrp_nei(i).master_time
                    End If
                    ' neighbour_preempt becomes true if any matching neighbour has preemption
                    ' enabled, and it stays true for the rest of this pair.
                    If pRouter.hsrp_vrrp_nei(i).preempt_enabled = True Then
                        neighbour_preempt = True
                    End If
                End If
            Next

            'They have a higher priority???
            'Am I master or backup???

            Dim actual_state As String = String.Empty
            ' The initializer resets it for each pair. It is filled only when an entry is in INIT.
            ' Both log cases that read it follow an assignment of INIT to that same entry, so the
            ' value read always belongs to the entry being logged.
            Dim GLBP_State As String = String.Empty
            ' When local_preempt and neighbour_preempt are both false, election goes by
            ' master_time: the lowest time becomes MASTER and the second lowest BACKUP. Otherwise
            ' the priority rules in the Else branch run.
            If local_preempt = False And neighbour_preempt = False Then
                'If someone else ain't the master... then...
                For i = 1 To (pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces)
                    For g = 1 To pRouter.interface(i).hsrp_vrrp_groups_joined_num
                        ' Both flags are reset for every entry, so a transition found for one
                        ' entry is never logged again for the next one.
                        last_state_before_init = StateKind.None
                        send_gratuitous_arp = False
                        ' An entry of this group number whose virtual address falls outside its
                        ' interface's subnet is forced to INIT. The test matches on group number
                        ' alone, so it also reaches entries with another virtual address, and it
                        ' runs before the empty-address and hold-time filters.
                        If pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso Is_IP_Covered_In_subnet(pRouter.interface(i).hsrp_vrrp_group(g).ip, pRouter.interface(i).ip_Address, pRouter.interface(i).subnet_mask) = False Then
                            If pRouter.interface(i).hsrp_vrrp_group(g).State <> "INIT" Then
                                'Invalid config..
                                If pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER" Then
                                    last_state_before_init = StateKind.MasterToInit
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" Then
                                    last_state_before_init = StateKind.BackupToInit
                                End If
                            End If
                            pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT"
                            send_gratuitous_arp = True
                        End If
                        ' Entries forced to INIT just above are kept out of the election. Continue
                        ' For moves to the next group entry and also skips that entry's logging.
                        If pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num And send_gratuitous_arp = False Then
                            ' These are the same address and hold-time filters used when gathering
                            ' candidates, so only entries that were counted can win here.
                            If String.IsNullOrEmpty(pRouter.interface(i).hsrp_vrrp_group(g).ip) OrElse pRouter.interface(i).calculate_master_hold_time > Krang_Time - 7 Then Continue For

                            If pRouter.interface(i).hsrp_vrrp_group(g).ip <> group_virtual_ip Then Continue For

                            actual_state = pRouter.interface(i).hsrp_vrrp_group(g).State

                            ' A non-"up" interface drops an entry that has any state to INIT, and
                            ' a GLBP entry on an interface with no address is dropped the same
                            ' way. An entry with an empty state on a down interface stays as it
                            ' is. Or is not short-circuit, so both sides are always evaluated.
                            If (pRouter.interface(i).protocol_state <> "up" AndAlso Not String.IsNullOrEmpty(pRouter.interface(i).hsrp_vrrp_group(g).State)) Or (pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" AndAlso String.IsNullOrEmpty(pRouter.interface(i).ip_Address)) Then
                                If pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER" Then
                                    last_state_before_init = StateKind.MasterToInit
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" Then
                                    last_state_before_init = StateKind.BackupToInit
                                End If
                                pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT"

                                'If I was a master or a backup, set me to INIT state.
                                'If I wasn't, don't do anything.
                            Else
                                ' The entry whose master_time equals the pair's lowest becomes
                                ' MASTER. Example: own time 5 and a neighbour's 3 give lowest 3
                                ' and second 5, so this entry becomes BACKUP. If several own
                                ' entries share the lowest time, each of them becomes MASTER.
                                If pRouter.interface(i).hsrp_vrrp_group(g).master_time = lowest_master_time Then          '<-- Could also be "Equal to highest master time" to cater for simultaneous adds.
                                    ' An empty state counts as BACKUP here, so a first election
                                    ' from a blank entry is logged as a Backup to Master move and
                                    ' triggers the ARP reply.
                                    If pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" OrElse pRouter.interface(i).hsrp_vrrp_group(g).State = "" Then
                                        last_state_before_init = StateKind.BackupToMaster
                                    ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                        last_state_before_init = StateKind.InitToMaster
                                    End If

                                    ' activeip takes this interface's address, but the neighbour
                                    ' loop below may replace it.
                                    pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER"
                                    pRouter.interface(i).hsrp_vrrp_group(g).activeip = pRouter.interface(i).ip_Address
                                    ' Here priority_master stores the entry's own priority field,
                                    ' while the BACKUP branch stores the value returned by
                                    ' Return_HSRP_VRRP_Priority.
                                    pRouter.interface(i).hsrp_vrrp_group(g).priority_master = pRouter.interface(i).hsrp_vrrp_group(g).priority
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).master_time = second_lowest_master_time Then
                                    If pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER" OrElse pRouter.interface(i).hsrp_vrrp_group(g).State = "" Then
                                        last_state_before_init = StateKind.MasterToBackup
                                    ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                        last_state_before_init = StateKind.InitToBackup
                                    End If
                                    pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP"
                                    pRouter.interface(i).hsrp_vrrp_group(g).backup = pRouter.interface(i).ip_Address
                                    pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = Return_HSRP_VRRP_Priority(Router, i, g)
                                Else
                                    ' An entry holding neither of the two lowest times is cleared
                                    ' to an empty state. No transition is recorded, so nothing is
                                    ' logged for it.
                                    pRouter.interface(i).hsrp_vrrp_group(g).State = ""
                                End If

                                ' Neighbour records then fill in who is master and who is backup.
                                ' They run after the entry's own values were written. If a
                                ' neighbour shares the lowest or second-lowest time, its address
                                ' and priority replace the ones just written, while State stays as
                                ' set.
                                For q = 1 To pRouter.hsrp_vrrp_nei_num
                                    If pRouter.hsrp_vrrp_nei(q).groupnum = group_num AndAlso pRouter.hsrp_vrrp_nei(q).groupip = group_virtual_ip Then
                                        If pRouter.hsrp_vrrp_nei(q).master_time = lowest_master_time Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).activeip = pRouter.hsrp_vrrp_nei(q).ip
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_master = pRouter.hsrp_vrrp_nei(q).priority
                                        ElseIf pRouter.hsrp_vrrp_nei(q).master_time = second_lowest_master_time Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).backup = pRouter.hsrp_vrrp_nei(q).ip
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = pRouter.hsrp_vrrp_nei(q).priority
                                        End If
                                    End If
                                Next

                            End If
                        End If
                        ' GLBP state text is fetched only for entries now in INIT.
                        ' GlbpReport.LogStateChange uses it below as the target state of a move
                        ' into INIT.
                        If pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                            GLBP_State = GlbpReport.GetGlbpGroupState(pRouter, i, g)
                        End If

                        ' Each transition is logged in its protocol's wording. VRRP uses Master
                        ' and Backup. GLBP goes through GlbpReport.LogStateChange for moves into
                        ' or out of INIT. The other protocols use Active, Speak, Standby and Init.
                        ' A transition of None logs nothing.
                        Select Case last_state_before_init
                            Case StateKind.MasterToBackup
                                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Master -> Backup", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                Else
                                    ' Non-VRRP entries log Active to Speak, and every protocol
                                    ' except GLBP adds a second line, Speak to Standby.
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Active -> Speak", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol <> "GLBP" Then
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Speak -> Standby", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    End If

                                End If
                            Case StateKind.BackupToMaster
                                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                    ' VRRP logs two steps, Init to Backup and then Backup to
                                    ' Master, even when the entry was already BACKUP.
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Backup", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Backup -> Master", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                Else
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Standby -> Active", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                End If
                                ' On a move from BACKUP or a blank state to MASTER, every protocol
                                ' except GLBP announces the virtual address. It sends a broadcast
                                ' ARP reply whose source address is the group's virtual address
                                ' and whose source MAC is the group's Mac. A move from INIT to
                                ' MASTER sends no reply.
                                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol <> "GLBP" Then
                                    'Generate Arp Reply.
                                    arp_reply_packet.Initialize()
                                    arp_reply_packet.layer4_protocol = "ARP-REPLY"
                                    arp_reply_packet.layer3_protocol = "IP"
                                    arp_reply_packet.ip_source_address = pRouter.interface(i).hsrp_vrrp_group(g).ip
                                    arp_reply_packet.layer2_address = pRouter.interface(i).hsrp_vrrp_group(g).Mac
                                    arp_reply_packet.source_mac = pRouter.interface(i).hsrp_vrrp_group(g).Mac
                                    arp_reply_packet.layer2_dest_mac = BroadcastMac
                                    arp_reply_packet.ip_dest_address = BroadcastAddress

                                    ' If IsDeviceSwitchingOnInterface reports switching on this
                                    ' interface, the reply is forwarded through the interface's
                                    ' VLAN; otherwise it is sent straight out the interface.
                                    If IsDeviceSwitchingOnInterface(Router, i) = True Then
                                        Forward_Packet_from_Vlan_Int(i, arp_reply_packet, pRouter.interface(i).vlan)
                                    Else
                                        Send_Packet_Out_Interface_To_Network(arp_reply_packet, i)
                                    End If

                                    Successfull_ARP = False
                                End If
                            Case StateKind.BackupToInit
                                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                    GlbpReport.LogStateChange(pRouter, i, g, "Standby", GLBP_State)
                                Else
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Standby -> Init", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                End If
                            Case StateKind.MasterToInit
                                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                    GlbpReport.LogStateChange(pRouter, i, g, "Active", GLBP_State)
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Master -> Init", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                Else
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Active -> Init", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                End If
                            Case StateKind.InitToMaster
                                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                    ' A GLBP move from INIT to MASTER logs fixed Speak and Active
                                    ' texts, while the moves into INIT use the fetched GLBP_State.
                                    GlbpReport.LogStateChange(pRouter, i, g, "Speak", "Active")
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Master", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                Else
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Active", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                End If
                            Case StateKind.InitToBackup
                                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                    ' A GLBP Init to Standby move is logged only when the entry's
                                    ' backup address is this interface's own. If a neighbour
                                    ' sharing the second-lowest time replaced backup above,
                                    ' nothing is logged.
                                    If pRouter.interface(i).ip_Address = pRouter.interface(i).hsrp_vrrp_group(g).backup Then
                                        GlbpReport.LogStateChange(pRouter, i, g, "Speak", "Standby")
                                    End If
                                Else
                                    Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Standby", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum})
                                End If
                        End Select

                    Next
                Next
            Else
                ' Priority election, used when any preempt flag is set. Every entry with an
                ' address that passes the hold-time filter is visited, including entries of other
                ' pairs. Every election branch below requires the current group number and virtual
                ' address, so other pairs are changed only by the subnet and interface-down tests.
                For i = 1 To (pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces)
                    For g = 1 To pRouter.interface(i).hsrp_vrrp_groups_joined_num
                        If Not String.IsNullOrEmpty(pRouter.interface(i).hsrp_vrrp_group(g).ip) AndAlso pRouter.interface(i).calculate_master_hold_time <= Krang_Time - 7 Then
                            actual_state = pRouter.interface(i).hsrp_vrrp_group(g).State

                            last_state_before_init = StateKind.None
                            send_gratuitous_arp = False
                            ' Same subnet test as the time-based branch. Here the entry still goes
                            ' on through the priority steps below afterwards.
                            If pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num Then
                                If Is_IP_Covered_In_subnet(pRouter.interface(i).hsrp_vrrp_group(g).ip, pRouter.interface(i).ip_Address, pRouter.interface(i).subnet_mask) = False Then
                                    If pRouter.interface(i).hsrp_vrrp_group(g).State <> "INIT" Then
                                        'Invalid config..
                                        If pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER" Then
                                            last_state_before_init = StateKind.MasterToInit
                                        ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" Then
                                            last_state_before_init = StateKind.BackupToInit
                                        End If
                                    End If
                                    pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT"
                                    send_gratuitous_arp = True
                                End If
                            End If

                            ' This entry's own priority, compared below with the pair's top two
                            ' values.
                            priority = Return_HSRP_VRRP_Priority(Router, i, g)
                            'If interface is down/not set up
                            'all vrrp groups should be init.
                            If (pRouter.interface(i).protocol_state <> "up" AndAlso Not String.IsNullOrEmpty(pRouter.interface(i).hsrp_vrrp_group(g).State)) Or (pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" AndAlso String.IsNullOrEmpty(pRouter.interface(i).ip_Address)) Then
                                If pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER" Then
                                    last_state_before_init = StateKind.MasterToInit
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" Then
                                    last_state_before_init = StateKind.BackupToInit
                                End If
                                pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT"
                            Else
                                ' Branch order sets precedence. First, a VRRP entry whose virtual
                                ' address is on this device becomes MASTER with no priority or
                                ' preempt check, and copies the pair's top-two results into its
                                ' peer fields.
                                If pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso pRouter.interface(i).hsrp_vrrp_group(g).ip = group_virtual_ip And group_ip_on_device And pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                    If pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" Or IsStringEmpty(pRouter.interface(i).hsrp_vrrp_group(g).State) Then
                                        last_state_before_init = StateKind.BackupToMaster
                                    ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                        last_state_before_init = StateKind.InitToMaster
                                    End If

                                    pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER"
                                    pRouter.interface(i).hsrp_vrrp_group(g).activeip = pRouter.interface(i).ip_Address
                                    ' priority_master gets the pair's highest priority, which in
                                    ' this branch need not equal this entry's own priority.
                                    pRouter.interface(i).hsrp_vrrp_group(g).priority_master = CStr(highest_master_priority)
                                    If B_ip <> "" Then
                                        pRouter.interface(i).hsrp_vrrp_group(g).backup = B_ip
                                    Else
                                        pRouter.interface(i).hsrp_vrrp_group(g).backup = ""
                                    End If

                                    ' A pair with no runner-up leaves highest_backup_priority at
                                    ' 0, which is stored as the string "0".
                                    If highest_backup_priority <> 0 Then
                                        pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(highest_backup_priority)
                                    Else
                                        pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(0)
                                    End If
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso pRouter.interface(i).hsrp_vrrp_group(g).ip = group_virtual_ip And CDbl(priority) = highest_master_priority And highest_master_priority = highest_backup_priority And Not group_ip_on_device And pRouter.interface(i).ip_Address = M_ip Then
                                    ' A change happens only when local_preempt is set or the entry
                                    ' is in INIT. Otherwise the entry keeps its current state and
                                    ' fields.
                                    If local_preempt Or pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                        If pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" Or IsStringEmpty(pRouter.interface(i).hsrp_vrrp_group(g).State) Then
                                            last_state_before_init = StateKind.BackupToMaster
                                        ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                            last_state_before_init = StateKind.InitToMaster
                                        End If
                                        pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER"
                                        pRouter.interface(i).hsrp_vrrp_group(g).activeip = pRouter.interface(i).ip_Address
                                        pRouter.interface(i).hsrp_vrrp_group(g).priority_master = CStr(highest_master_priority)
                                        If B_ip <> "" Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).backup = B_ip
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).backup = ""
                                        End If

                                        If highest_backup_priority <> 0 Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(highest_backup_priority)
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(0)
                                        End If
                                    End If
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso pRouter.interface(i).hsrp_vrrp_group(g).ip = group_virtual_ip And CDbl(priority) = highest_master_priority And highest_master_priority = highest_backup_priority And Not group_ip_on_device And Not (pRouter.interface(i).ip_Address = M_ip) Then
                                    If neighbour_preempt Or pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                        If pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER" Or IsStringEmpty(pRouter.interface(i).hsrp_vrrp_group(g).State) Then
                                            last_state_before_init = StateKind.MasterToBackup
                                        ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                            last_state_before_init = StateKind.InitToBackup
                                        End If
                                        pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP"
                                        pRouter.interface(i).hsrp_vrrp_group(g).backup = pRouter.interface(i).ip_Address
                                        ' In this tie branch, the stored backup priority equals
                                        ' the entry's own priority.
                                        pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(highest_backup_priority)
                                        If M_ip <> "" Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).activeip = M_ip
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).activeip = ""
                                        End If

                                        If highest_master_priority <> 0 Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_master = CStr(highest_master_priority)
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_master = CStr(0)
                                        End If
                                    End If
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso pRouter.interface(i).hsrp_vrrp_group(g).ip = group_virtual_ip And CDbl(priority) = highest_master_priority And Not group_ip_on_device Then
                                    If local_preempt Or pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                        If pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP" Or IsStringEmpty(pRouter.interface(i).hsrp_vrrp_group(g).State) Then
                                            last_state_before_init = StateKind.BackupToMaster
                                        ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                            last_state_before_init = StateKind.InitToMaster
                                        End If
                                        pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER"
                                        pRouter.interface(i).hsrp_vrrp_group(g).activeip = pRouter.interface(i).ip_Address
                                        pRouter.interface(i).hsrp_vrrp_group(g).priority_master = CStr(highest_master_priority)
                                        If B_ip <> "" Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).backup = B_ip
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).backup = ""
                                        End If
                                        If highest_backup_priority <> 0 Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(highest_backup_priority)
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(0)
                                        End If
                                    End If
                                ElseIf pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso pRouter.interface(i).hsrp_vrrp_group(g).ip = group_virtual_ip And CDbl(priority) = highest_backup_priority And highest_backup_priority > 0 Then
                                    If neighbour_preempt Or pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                        If pRouter.interface(i).hsrp_vrrp_group(g).State = "MASTER" Or IsStringEmpty(pRouter.interface(i).hsrp_vrrp_group(g).State) Then
                                            last_state_before_init = StateKind.MasterToBackup
                                        ElseIf pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                            last_state_before_init = StateKind.InitToBackup
                                        End If
                                        pRouter.interface(i).hsrp_vrrp_group(g).State = "BACKUP"
                                        ' backup receives B_ip, which equals this interface's
                                        ' address when this entry is itself the recorded
                                        ' runner-up.
                                        pRouter.interface(i).hsrp_vrrp_group(g).backup = IIf(B_ip = pRouter.interface(i).ip_Address, pRouter.interface(i).ip_Address, B_ip)
                                        pRouter.interface(i).hsrp_vrrp_group(g).priority_backup = CStr(highest_backup_priority)
                                        If M_ip <> "" Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).activeip = M_ip
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).activeip = ""
                                        End If

                                        If highest_master_priority <> 0 Then
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_master = CStr(highest_master_priority)
                                        Else
                                            pRouter.interface(i).hsrp_vrrp_group(g).priority_master = CStr(0)
                                        End If
                                    End If
                                ElseIf (pRouter.interface(i).hsrp_vrrp_group(g).groupnum = group_num AndAlso pRouter.interface(i).hsrp_vrrp_group(g).ip = group_virtual_ip) Then
                                    pRouter.interface(i).hsrp_vrrp_group(g).State = ""
                                End If
                            End If
                            If pRouter.interface(i).hsrp_vrrp_group(g).State = "INIT" Then
                                GLBP_State = GlbpReport.GetGlbpGroupState(pRouter, i, g)
                            End If


                            ' Same logging and ARP announcement rules as in the time-based branch,
                            ' applied to the transition recorded for this entry.
                            Select Case last_state_before_init
                                Case StateKind.MasterToBackup
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Master -> Backup", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    Else
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Active -> Speak", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                        If pRouter.interface(i).hsrp_vrrp_group(g).Protocol <> "GLBP" Then
                                            Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Speak -> Standby", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                        End If

                                    End If
                                Case StateKind.BackupToMaster
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Backup", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Backup -> Master", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    Else
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Standby -> Active", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    End If
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol <> "GLBP" Then
                                        'Generate Arp Reply.
                                        arp_reply_packet.Initialize()
                                        arp_reply_packet.layer4_protocol = "ARP-REPLY"
                                        arp_reply_packet.layer3_protocol = "IP"
                                        arp_reply_packet.ip_source_address = pRouter.interface(i).hsrp_vrrp_group(g).ip
                                        arp_reply_packet.layer2_address = pRouter.interface(i).hsrp_vrrp_group(g).Mac
                                        arp_reply_packet.source_mac = pRouter.interface(i).hsrp_vrrp_group(g).Mac
                                        arp_reply_packet.layer2_dest_mac = BroadcastMac
                                        arp_reply_packet.ip_dest_address = BroadcastAddress

                                        If IsDeviceSwitchingOnInterface(Router, i) = True Then
                                            Forward_Packet_from_Vlan_Int(i, arp_reply_packet, pRouter.interface(i).vlan)
                                        Else
                                            Send_Packet_Out_Interface_To_Network(arp_reply_packet, i)
                                        End If

                                        Successfull_ARP = False

                                    End If
                                Case StateKind.BackupToInit
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                        GlbpReport.LogStateChange(pRouter, i, g, "Standby", GLBP_State)
                                    Else
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Standby -> Init", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    End If
                                Case StateKind.MasterToInit
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                        GlbpReport.LogStateChange(pRouter, i, g, "Active", GLBP_State)
                                    Else
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Master -> Init", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    End If
                                Case StateKind.InitToMaster
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                        GlbpReport.LogStateChange(pRouter, i, g, "Speak", "Active")
                                    ElseIf pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "VRRP" Then
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Master", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    Else
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Active", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    End If
                                Case StateKind.InitToBackup
                                    If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                                        If pRouter.interface(i).ip_Address = pRouter.interface(i).hsrp_vrrp_group(g).backup Then
                                            GlbpReport.LogStateChange(pRouter, i, g, "Speak", "Standby")
                                        End If
                                    Else
                                        Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state Init -> Standby", New Object() {pRouter.interface(i).hsrp_vrrp_group(g).Protocol, pRouter.interface(i).interface_name_pretty, pRouter.interface(i).hsrp_vrrp_group(g).groupnum})
                                    End If
                            End Select
                        End If
                    Next
                Next


            End If

        Next

        '################################################################################################
        'Determine if the router is the AVG or AVF.
        '################################################################################################
        Dim AVG_on_interface_found As Boolean = False
        ' Pass three visits GLBP entries that pass the address and hold-time filters and are now
        ' MASTER on Router. For each one, it makes sure this router has a forwarder entry in the
        ' group's Members list.
        For i = 1 To (pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces)
            For g = 1 To pRouter.interface(i).hsrp_vrrp_groups_joined_num
                If pRouter.interface(i).hsrp_vrrp_group(g).Protocol = "GLBP" AndAlso Not String.IsNullOrEmpty(pRouter.interface(i).hsrp_vrrp_group(g).ip) AndAlso pRouter.interface(i).calculate_master_hold_time <= Krang_Time - 7 Then
                    'Am I the AVG???

                    If Router.interface(i).hsrp_vrrp_group(g).State = "MASTER" Then

                        ' Reset for each group. It becomes true when any neighbour record carries
                        ' the same group number, whatever that record's virtual address.
                        AVG_on_interface_found = False
                        Dim forwarder_exists As Boolean = False
                        For q = 1 To pRouter.hsrp_vrrp_nei_num
                            If pRouter.hsrp_vrrp_nei(q).groupnum = Router.interface(i).hsrp_vrrp_group(g).groupnum Then
                                AVG_on_interface_found = True
                                Exit For
                            End If
                        Next
                        ' With no such neighbour, a forwarder is created only when Members is
                        ' empty, and a non-empty list is left untouched.
                        If AVG_on_interface_found = False Then
                            If Router.interface(i).hsrp_vrrp_group(g).GLBP.Members.Count = 0 Then
                                Dim forwarder As ConfigEntry
                                ' The new entry belongs to this interface: its MAC and address
                                ' become OwnerMac and OwnerIp, which the member scan later uses to
                                ' recognise it.
                                forwarder.OwnerMac = Router.interface(i).mac_address
                                forwarder.forwarder_number = CreateNewGlbpForwarderNumber(g, i)
                                ' The virtual MAC is the fixed prefix followed by the group number
                                ' as two lower-case hex digits and then the forwarder number as
                                ' two decimal digits. Example: group "10" and forwarder 3 add "0a"
                                ' and then "03". CInt raises an error if groupnum is not numeric.
                                forwarder.forwarder_virtual_mac = "0007.b400." & String.Format("{0:x2}", CInt(Router.interface(i).hsrp_vrrp_group(g).groupnum)) & forwarder.forwarder_number.ToString("00")
                                forwarder.forwarder_state = ScopeKind.Active
                                forwarder.OwnerIp = Router.interface(i).ip_Address
                                Router.interface(i).hsrp_vrrp_group(g).GLBP.Members.Add(forwarder)
                                Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", New Object() {Router.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum, forwarder.forwarder_number}) 'GLBP
                            End If
                        Else
                            ' Zero-based walk over Members. Each entry is recognised as this
                            ' router's own, taken over, or left alone.
                            For weight_index = 0 To Router.interface(i).hsrp_vrrp_group(g).GLBP.Members.Count - 1
                                ' Both locals are read from the same index. Changes are made on
                                ' my_forwarder and stored back by assigning it to Members at that
                                ' index.
                                Dim my_forwarder As ConfigEntry = Router.interface(i).hsrp_vrrp_group(g).GLBP.Members(weight_index)
                                'Are we in the list?
                                Dim temp_forwarder As ConfigEntry = Router.interface(i).hsrp_vrrp_group(g).GLBP.Members(weight_index)
                                ' OwnerMac holds the owning interface's MAC. A match means this
                                ' router already has a forwarder in the list, and only its address
                                ' is refreshed.
                                If temp_forwarder.OwnerMac = Router.interface(i).mac_address Then
                                    ' Setting forwarder_exists also stops the append after the
                                    ' loop, so this router never gets a second entry in the same
                                    ' call.
                                    forwarder_exists = True
                                    my_forwarder.OwnerIp = Router.interface(i).ip_Address
                                    Router.interface(i).hsrp_vrrp_group(g).GLBP.Members(weight_index) = my_forwarder
                                Else
                                    'If not, then update the first valid secondary to primary if it is... (i.e. if the forwarding forwarder is dead)
                                    temp_forwarder = Router.interface(i).hsrp_vrrp_group(g).GLBP.Members(weight_index)
                                    ' Another forwarder's entry is taken over when it is active,
                                    ' this router's AVF is not primary, and its PreviousOwnerMac equals
                                    ' this interface's MAC. The entry then gets this router's MAC
                                    ' and address and is marked inactive.
                                    If temp_forwarder.forwarder_active AndAlso Not Router.interface(i).hsrp_vrrp_group(g).GLBP.AVG.AVF.forwarder_primary Then
                                        If Router.interface(i).hsrp_vrrp_group(g).GLBP.Members(weight_index).PreviousOwnerMac = Router.interface(i).mac_address Then
                                            forwarder_exists = True
                                            my_forwarder.OwnerIp = Router.interface(i).ip_Address
                                            my_forwarder.OwnerMac = Router.interface(i).mac_address
                                            my_forwarder.forwarder_active = False
                                            Router.interface(i).hsrp_vrrp_group(g).GLBP.Members(weight_index) = my_forwarder
                                            ' The takeover logs Listen to Active using the
                                            ' forwarder number already on the taken-over entry.
                                            Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", New Object() {Router.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum, my_forwarder.forwarder_number}) 'GLBP
                                        End If
                                    End If
                                End If
                            Next
                            ' If no entry was found or taken over and this router's AVF is not
                            ' primary, a new forwarder is appended, built the same way as for an
                            ' empty list.
                            If forwarder_exists = False AndAlso Not Router.interface(i).hsrp_vrrp_group(g).GLBP.AVG.AVF.forwarder_primary Then
                                Dim forwarder As ConfigEntry
                                forwarder.OwnerMac = Router.interface(i).mac_address
                                forwarder.forwarder_number = CreateNewGlbpForwarderNumber(g, i)
                                forwarder.forwarder_virtual_mac = "0007.b400." & String.Format("{0:x2}", CInt(Router.interface(i).hsrp_vrrp_group(g).groupnum)) & forwarder.forwarder_number.ToString("00")
                                forwarder.forwarder_state = ScopeKind.Active
                                forwarder.OwnerIp = Router.interface(i).ip_Address
                                Router.interface(i).hsrp_vrrp_group(g).GLBP.Members.Add(forwarder)
                                Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", New Object() {Router.interface(i).hsrp_vrrp_group(g).Protocol, Router.interface(i).interface_name_pretty, Router.interface(i).hsrp_vrrp_group(g).groupnum, forwarder.forwarder_number}) 'GLBP
                            End If

                        End If

                    End If
                End If
            Next
        Next


    End Sub
End Class
End Namespace
