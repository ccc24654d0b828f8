' Processes first-hop redundancy advertisements (HSRP, VRRP and GLBP) that the router receives.
' Each group in a packet is matched against the groups on the receiving interface, or on a created
' VLAN interface if the receiving interface has none. The group's authentication is checked, the
' local group's keepalive is stamped with Krang_Time, and the sender is recorded in the 1-based
' Router.hsrp_vrrp_nei table, whose count is Router.hsrp_vrrp_nei_num. New neighbours, priority or
' preempt changes, and neighbours that Timeout_HSRP_Neighbors removes all lead to
' calculate_vrrp_hsrp_master. CalculateGLBPVrfTable hands GLBP forwarder numbers to other members
' when their owners drop out. The remaining routines flood an MPLS table on EIGRP interfaces and
' answer or consume DNS packets.
Imports Microsoft.VisualBasic.ControlChars
Imports ErrorHandlerDLL
Imports ApplicationException
Imports System.Math
Imports Microsoft.Win32
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports BV.Common.Config
Imports NetSim.Common
Imports vpn = Netsim.Compatibility.VpnConfig
Imports BV.Common.Algorithms
Imports NetSim.Common.WiMAX
Imports NetSim.Common.Enums


Imports nsWiMAX
Imports BVNetwork
Imports ParserPacketEnums
Imports BV.Common.Mathematics.SubnetMath
Imports NetSim.Compatibility
Imports ParserVrstp
Imports ParserIgmp
Imports Dns

Namespace nsEngine
    Partial Public Class clsDocument

        ''' <summary>
        ''' int_num is ByRef and may be redirected to a created VLAN interface while a group is
        ''' handled, so the caller's variable can come back holding that index. make_change is never
        ''' reset between groups, so any one group that sets it forces the recalculation at the end.
        ''' found_hsrp_vrrp_neighbor is reset for every group, so only the last group processed
        ''' decides the argument passed to calculate_vrrp_hsrp_master.
        ''' </summary>
        Friend Sub process_hsrp_vrrp_updates(ByRef pPacket As packet_type, ByRef int_num As Short)
            Dim make_change As Boolean
            Dim found_hsrp_vrrp_neighbor As Boolean
            Dim k As Integer
            Dim found_match As Boolean
            Dim state As String
            Dim p As Integer
            Dim j As Integer
            Dim local_packet As packet_type

            local_packet = pPacket
            ' Keeps the receiving interface so that every group starts its lookup from it, even
            ' after an earlier group redirected int_num to a VLAN interface.
            Dim recv_int_num As Short = int_num

            found_hsrp_vrrp_neighbor = False
            state = ""

            For k = 1 To local_packet.hsrp_vrrp_groups_joined_num
                found_hsrp_vrrp_neighbor = False
                found_match = False
                int_num = recv_int_num

                ' A GLBP group that arrives with no virtual IP is skipped entirely: it gets no
                ' match, no neighbour entry and no keepalive.
                If String.IsNullOrEmpty(local_packet.hsrp_vrrp_group(k).ip) AndAlso local_packet.hsrp_vrrp_group(k).Protocol = "GLBP" Then Continue For

                ' Groups configured directly on the receiving interface take priority. Only an
                ' interface with no groups at all falls back to the created VLAN interface for the
                ' packet's vlan.
                If Router.interface(int_num).hsrp_vrrp_groups_joined_num > 0 Then
                    For p = 1 To Router.interface(int_num).hsrp_vrrp_groups_joined_num
                        If Router.interface(int_num).hsrp_vrrp_group(p).groupnum = local_packet.hsrp_vrrp_group(k).groupnum Then
                            ' A local group with no virtual IP only counts if it is VRRP. A GLBP
                            ' group is ignored while its interface has no IP address.
                            If String.IsNullOrEmpty(Router.interface(int_num).hsrp_vrrp_group(p).ip) And _
                                Router.interface(int_num).hsrp_vrrp_group(p).Protocol <> "VRRP" Then Continue For
                            If String.IsNullOrEmpty(Router.interface(int_num).ip_Address) And _
                                Router.interface(int_num).hsrp_vrrp_group(p).Protocol = "GLBP" Then Continue For
                            ' Authentication passes when neither side has it enabled. If either
                            ' side has it enabled, both auth_password and auth_md5 must be equal.
                            ' For example, a packet with authentication on and a local group with
                            ' it off still matches if both fields happen to be equal.
                            If Not local_packet.hsrp_vrrp_group(k).authentication_enabled And _
                                Not Router.interface(int_num).hsrp_vrrp_group(p).authentication_enabled Then
                                found_match = True
                            Else
                                If local_packet.hsrp_vrrp_group(k).auth_password = Router.interface(int_num).hsrp_vrrp_group(p).auth_password And _
                                    local_packet.hsrp_vrrp_group(k).auth_md5 = Router.interface(int_num).hsrp_vrrp_group(p).auth_md5 Then
                                    found_match = True
                                Else
                                    ' state describes the sender's role and is only used in the
                                    ' HSRP-style log text below.
                                    If local_packet.hsrp_vrrp_group(k).active = True Then state = "Active" Else state = "Standby"

                                    ' On this path, VRRP and the other protocols log only on ticks
                                    ' where Krang_Time is a multiple of 5, for example 10 but not
                                    ' 11. GLBP logs whenever the packet carries glbpShowAuthDebug.
                                    If local_packet.hsrp_vrrp_group(k).Protocol = "VRRP" Then
                                        If Krang_Time Mod 5 = 0 Then
                                            Logger.LogWarningFormat("%{0}-4-BADAUTH: Bad authentication from {1}, group {2}, type 0, expected 1", local_packet.hsrp_vrrp_group(k).Protocol, local_packet.ip_source_address, local_packet.hsrp_vrrp_group(k).groupnum)
                                        End If

                                    ElseIf local_packet.hsrp_vrrp_group(k).Protocol = "GLBP" Then
                                        If local_packet.glbpShowAuthDebug = True Then
                                            Logger.LogWarningFormat("%{0}-4-BADAUTH: Bad authentication received from {1}, group {2}", local_packet.hsrp_vrrp_group(k).Protocol, local_packet.ip_source_address, local_packet.hsrp_vrrp_group(k).groupnum)
                                        End If

                                    Else
                                        If Krang_Time Mod 5 = 0 Then
                                            Logger.LogWarningFormat("%{0}-4-BADAUTH: Bad authentication from {1}, group {2}, remote state {3}", local_packet.hsrp_vrrp_group(k).Protocol, local_packet.ip_source_address, local_packet.hsrp_vrrp_group(k).groupnum, state)
                                        End If
                                    End If
                                    ' Only this local group entry is skipped and its keepalive is
                                    ' not refreshed. Another local entry with the same group
                                    ' number can still set found_match.
                                    Continue For
                                End If
                            End If

                            ' Stamping the local group proves the group is still being heard from
                            ' this sender.
                            Router.interface(int_num).hsrp_vrrp_group(p).keepalive = Krang_Time
                            found_match = True
                        End If
                    Next
                Else
                    ' If no created interface has the vlan, the lookup returns 0 and interface 0
                    ' is the one examined.
                    If Router.interface(Return_vlan_int_num_that_matches_int_num(int_num, local_packet.hsrp_vrrp_group(k).vlan)).hsrp_vrrp_groups_joined_num > 0 Then
                        int_num = Return_vlan_int_num_that_matches_int_num(int_num, local_packet.hsrp_vrrp_group(k).vlan)

                        For p = 1 To Router.interface(int_num).hsrp_vrrp_groups_joined_num

                            If Router.interface(int_num).hsrp_vrrp_group(p).groupnum = local_packet.hsrp_vrrp_group(k).groupnum Then
                                If String.IsNullOrEmpty(Router.interface(int_num).hsrp_vrrp_group(p).ip) And _
                                    Router.interface(int_num).hsrp_vrrp_group(p).Protocol <> "VRRP" Then Continue For
                                If String.IsNullOrEmpty(Router.interface(int_num).ip_Address) And _
                                    Router.interface(int_num).hsrp_vrrp_group(p).Protocol = "GLBP" Then Continue For
                                If Not local_packet.hsrp_vrrp_group(k).authentication_enabled And Not Router.interface(int_num).hsrp_vrrp_group(p).authentication_enabled Then
                                Else
                                    If local_packet.hsrp_vrrp_group(k).auth_password = Router.interface(int_num).hsrp_vrrp_group(p).auth_password And _
                                       local_packet.hsrp_vrrp_group(k).auth_md5 = Router.interface(int_num).hsrp_vrrp_group(p).auth_md5 Then
                                        found_match = True
                                    Else
                                        If local_packet.hsrp_vrrp_group(k).active = True Then state = "Active" Else state = "Standby"

                                        If local_packet.hsrp_vrrp_group(k).Protocol = "VRRP" Then
                                            ' The VLAN path rate-limits differently: VRRP logs
                                            ' every 15 ticks, GLBP every 5, and the other
                                            ' protocols on every bad packet.
                                            If Krang_Time Mod 15 = 0 Then
                                                Logger.LogWarningFormat("%{0}-4-BADAUTH: Bad authentication from {1}, group {2}, type 0, expected 1", local_packet.hsrp_vrrp_group(k).Protocol, local_packet.ip_source_address, local_packet.hsrp_vrrp_group(k).groupnum)
                                            End If

                                        ElseIf local_packet.hsrp_vrrp_group(k).Protocol = "GLBP" Then
                                            If Krang_Time Mod 5 = 0 Then
                                                Logger.LogWarningFormat("%{0}-4-BADAUTH: Bad authentication received from {1}, group {2}", local_packet.hsrp_vrrp_group(k).Protocol, local_packet.ip_source_address, local_packet.hsrp_vrrp_group(k).groupnum)
                                            End If

                                        Else
                                            Logger.LogWarningFormat("%{0}-4-BADAUTH: Bad authentication from {1}, group {2}, remote state {3}", local_packet.hsrp_vrrp_group(k).Protocol, local_packet.ip_source_address, local_packet.hsrp_vrrp_group(k).groupnum, state)
                                        End If
                                        Continue For
                                    End If
                                End If

                                found_match = True
                                Router.interface(int_num).hsrp_vrrp_group(p).keepalive = Krang_Time
                                int_num = Return_vlan_int_num_that_matches_int_num(int_num, local_packet.hsrp_vrrp_group(k).vlan)
                            End If
                        Next
                    Else
                        ' Leaves the whole routine, so any remaining groups in the packet are not
                        ' processed and the master recalculation is not reached.
                        Exit Sub
                    End If
                End If

                ' A neighbour is identified by sender IP, out_int, group number and group virtual
                ' IP together. out_int may be the VLAN interface rather than the receiving one.
                ' Every entry is scanned; the loop does not stop at the first hit.
                If found_match = True Then
                    For j = 1 To Router.hsrp_vrrp_nei_num
                        If Router.hsrp_vrrp_nei(j).ip = local_packet.ip_source_address _
                         And Router.hsrp_vrrp_nei(j).out_int = int_num _
                         And local_packet.hsrp_vrrp_group(k).groupnum = Router.hsrp_vrrp_nei(j).groupnum _
                         And local_packet.hsrp_vrrp_group(k).ip = Router.hsrp_vrrp_nei(j).groupip Then
                            found_hsrp_vrrp_neighbor = True

                            ' A changed priority or preempt flag is only significant if some local
                            ' group with the same number preempts together with the sender, or if
                            ' the sender preempts with a higher priority. For example, a sender
                            ' advertising 120 with preempt against a local priority of 100 sets
                            ' make_change.
                            If local_packet.hsrp_vrrp_group(k).priority <> Router.hsrp_vrrp_nei(j).priority _
                             Or local_packet.hsrp_vrrp_group(k).preempt <> Router.hsrp_vrrp_nei(j).preempt_enabled Then 'change

                                For p = 1 To Router.interface(int_num).hsrp_vrrp_groups_joined_num
                                    If Router.interface(int_num).hsrp_vrrp_group(p).groupnum = local_packet.hsrp_vrrp_group(k).groupnum Then
                                        If Router.interface(int_num).hsrp_vrrp_group(p).preempt = True And local_packet.hsrp_vrrp_group(k).preempt = True Then
                                            make_change = True
                                        ElseIf local_packet.hsrp_vrrp_group(k).preempt = True _
                                         And CDbl(local_packet.hsrp_vrrp_group(k).priority) > Return_HSRP_VRRP_Priority(Router, int_num, p) Then
                                            make_change = True
                                        End If
                                    End If
                                Next

                                ' The neighbour's stored values are overwritten whether or not
                                ' make_change was set, so the next advertisement is compared with
                                ' these.
                                Router.hsrp_vrrp_nei(j).priority = local_packet.hsrp_vrrp_group(k).priority
                                Router.hsrp_vrrp_nei(j).preempt_enabled = local_packet.hsrp_vrrp_group(k).preempt
                                Router.hsrp_vrrp_nei(j).keepalive = Krang_Time
                                Router.hsrp_vrrp_nei(j).mac = local_packet.layer2_address
                            Else 'no change
                                ' With nothing changed, a recalculation is still requested
                                ' whenever either side of a matching group preempts.
                                For p = 1 To Router.interface(int_num).hsrp_vrrp_groups_joined_num
                                    If Router.interface(int_num).hsrp_vrrp_group(p).groupnum = local_packet.hsrp_vrrp_group(k).groupnum _
                                     AndAlso (Router.interface(int_num).hsrp_vrrp_group(p).preempt Or local_packet.hsrp_vrrp_group(k).preempt) Then
                                        make_change = True
                                    End If
                                Next

                                Router.hsrp_vrrp_nei(j).keepalive = Krang_Time
                            End If
                        End If
                    Next

                    ' The array is grown one slot at a time and slot 0 stays unused. master_time
                    ' is captured only when the neighbour is created; later advertisements never
                    ' update it.
                    If found_hsrp_vrrp_neighbor = False Then
                        Router.hsrp_vrrp_nei_num = Router.hsrp_vrrp_nei_num + 1

                        ReDim Preserve Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num)

                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).groupnum = local_packet.hsrp_vrrp_group(k).groupnum
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).groupip = local_packet.hsrp_vrrp_group(k).ip
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).ip = local_packet.ip_source_address
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).out_int = int_num
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).master_time = local_packet.hsrp_vrrp_group(k).master_time
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).preempt_enabled = local_packet.hsrp_vrrp_group(k).preempt
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).priority = local_packet.hsrp_vrrp_group(k).priority
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).mac = local_packet.layer2_address
                        Router.hsrp_vrrp_nei(Router.hsrp_vrrp_nei_num).keepalive = Krang_Time
                    End If
                End If
            Next


            ' The True call also runs when the packet has no groups, or when none of its groups
            ' matched, because the neighbour flag is then still False.
            If make_change = True _
              Or found_hsrp_vrrp_neighbor = False Then
                If found_hsrp_vrrp_neighbor = False Then
                    calculate_vrrp_hsrp_master(True)
                Else
                    calculate_vrrp_hsrp_master(False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each call removes at most one stale neighbour by shifting every later entry down one
        ''' slot and lowering the count. If A and B are both stale in [A, B, C], one call leaves [B,
        ''' C] and B goes on a later call.
        ''' </summary>
        Public Sub Timeout_HSRP_Neighbors()
            Dim i As Integer
            Dim remove_removable_neighbor As Boolean

            For i = 1 To Router.hsrp_vrrp_nei_num
                ' After a removal the last slot only duplicates the previous one, so the loop
                ' stops before reading past the count.
                If remove_removable_neighbor = True And i = Router.hsrp_vrrp_nei_num Then Exit For

                ' Stale means the keepalive is more than 10 ticks old. With Krang_Time 50, a
                ' keepalive of 39 is dropped and 40 is kept.
                If Router.hsrp_vrrp_nei(i).keepalive < Krang_Time - 10 Then
                    remove_removable_neighbor = True
                    If i = Router.hsrp_vrrp_nei_num Then Exit For
                    Router.hsrp_vrrp_nei(i) = Router.hsrp_vrrp_nei(i + 1)

                ElseIf remove_removable_neighbor = True Then
                    Router.hsrp_vrrp_nei(i) = Router.hsrp_vrrp_nei(i + 1)
                End If
            Next

            If remove_removable_neighbor = True Then
                Router.hsrp_vrrp_nei_num = Router.hsrp_vrrp_nei_num - 1
                ' Any removal reruns the master election with True.
                calculate_vrrp_hsrp_master(True)
            End If
        End Sub

#Region "Created Devices"

        ''' <summary>
        ''' instance is the 1-based slot of the group on the interface. The routine does nothing
        ''' unless that slot holds a GLBP group. It first collects forwarder numbers to give up,
        ''' then reassigns each of them to the highest-priority member whose own number is kept.
        ''' </summary>
        Private Sub CalculateGLBPVrfTable(intNum As Short, instance As Short)

            Dim intIndex As Integer = intNum
            Dim instanceIndex As Integer = instance
            Dim removedList As New List(Of Int32)

            'List of the removed gateway entry based on Forwarder state

            If (Router.interface(intIndex).hsrp_vrrp_groups_joined_num <= 0) Then
                Return
            End If

            If (Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).Protocol <> "GLBP") Then
                Return
            End If

            For Each glbpgrAVF As ConfigEntry In Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members
                Dim valid As Boolean = False

                ' OwnerIp holds the owner's IP. An entry stays valid while that owner is this
                ' interface or a known neighbour with the same group number, seen on any
                ' interface.
                If (glbpgrAVF.OwnerIp = Router.interface(intIndex).ip_Address) Then
                    valid = True
                Else

                    For x As Int32 = 1 To Router.hsrp_vrrp_nei_num
                        If (Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).groupnum = Router.hsrp_vrrp_nei(x).groupnum) Then
                            If (glbpgrAVF.OwnerIp = Router.hsrp_vrrp_nei(x).ip) Then
                                valid = True
                                Exit For
                            End If
                        End If
                    Next
                End If

                'Forwarder state is listening and the forwarder mac is of own interface, then remove
                If (glbpgrAVF.OwnerMac.ToLower() = Router.interface(intIndex).mac_address.ToLower()) Then
                    If (Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.AVG.localAvg.isListening) Then
                        valid = False
                    End If
                End If

                ' A forwarder number is also removed when its entry is itself listening. Contains
                ' keeps each number in removedList only once, even if several members share it.
                If ((Not valid) OrElse glbpgrAVF.forwarder_state.isListening) AndAlso Not removedList.Contains(glbpgrAVF.forwarder_number) Then
                    removedList.Add(glbpgrAVF.forwarder_number)
                End If
            Next

            Dim targetForwarder As ConfigEntry = Nothing

            ' Candidate marking only happens while the local AVG is listening. Each entry is
            ' written back into Members by index after it is changed.
            If (Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.AVG.localAvg.isListening) Then
                For y As Int32 = 0 To Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.Count - 1
                    targetForwarder = Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members(y)
                    If (targetForwarder.OwnerMac.ToLower() = Router.interface(intIndex).mac_address.ToLower()) Then
                        Dim candidate As ConfigEntry = Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members(y)
                        candidate.isAVFCandidate = True
                        Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members(y) = candidate
                    End If
                Next
            End If

            'Get the next higher forwarder
            Dim highestForwarder As Int32 = Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.Max(Function(x) x.forwarder_number)
            ' Candidates are taken by priority, highest first; ties go to the higher OwnerMac (owner
            ' MAC) string.
            Dim sortedFwd As List(Of ConfigEntry) = Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.OrderByDescending(Function(x) x.prio).ThenByDescending(Function(y) y.OwnerMac).ToList()



            For Each removedForwarder As Int32 In removedList
                ' Every member carrying the removed number is rewritten, not just the first one.
                Dim CurrentAVFList As List(Of ConfigEntry) = Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.Where(Function(x) x.forwarder_number = removedForwarder).ToList
                Dim found As Boolean = False
                Dim nextForwarder As ConfigEntry

                ' found stops later candidates from being used, so only the first non-removed
                ' member in priority order takes over. For example, if forwarders have priority
                ' 100 (number 1, removed), 120 (number 2) and 110 (number 3), number 1 takes
                ' number 2's owner.
                For Each candidate As ConfigEntry In sortedFwd
                    If Not removedList.Contains(candidate.forwarder_number) And Not found Then
                        nextForwarder = candidate
                        found = True

                        For j As Int32 = 0 To CurrentAVFList.Count - 1
                            Dim glbpAVFx As ConfigEntry = CurrentAVFList(j)
                            ' PreviousOwnerMac keeps the previous owner's MAC, OwnerMac and OwnerIp
                            ' take the new owner's MAC and IP, and the forwarder state is copied
                            ' from it.
                            glbpAVFx.OwnerIp = nextForwarder.OwnerIp
                            glbpAVFx.PreviousOwnerMac = glbpAVFx.OwnerMac
                            glbpAVFx.OwnerMac = nextForwarder.OwnerMac
                            glbpAVFx.forwarder_state = nextForwarder.forwarder_state
                            Logger.LogInformationalFormat("%AVF TAKOVER newip={0} newownerid={1} previousownerid={2}", glbpAVFx.OwnerIp, glbpAVFx.OwnerMac, glbpAVFx.PreviousOwnerMac)

                            ' If the new forwarder is owned by the current device
                            If (glbpAVFx.OwnerMac = Router.interface(intIndex).mac_address) Then
                                Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).Protocol, Router.interface(intIndex).interface_name_pretty, Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).groupnum, glbpAVFx.forwarder_number)
                            End If

                            'If the previous forwarder was owned by the current device
                            targetForwarder = CurrentAVFList(j)
                            If (targetForwarder.OwnerMac = Router.interface(intIndex).mac_address) AndAlso (Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.AVG.localAvg.isListening) Then
                                Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Active -> Listen", Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).Protocol, Router.interface(intIndex).interface_name_pretty, Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).groupnum, CurrentAVFList(j).forwarder_number)
                            End If

                            ' Writes the updated entry back over every Members slot with the same
                            ' forwarder number, so Members reflects the takeover.
                            For i As Int32 = 0 To Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.Count - 1
                                If (Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members(i).forwarder_number = glbpAVFx.forwarder_number) Then
                                    Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members(i) = glbpAVFx
                                End If
                            Next
                        Next
                    End If
                Next

                If (Not found) Then
                    For fwd As Int32 = removedForwarder + 1 To highestForwarder

                        If (removedList.Contains(fwd)) OrElse Not Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.Exists(Function(x) x.forwarder_number = fwd) Then
                            Continue For
                        End If

                        Dim higherForwarder As ConfigEntry = Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.Find(Function(x) x.forwarder_number = fwd)
                        found = True

                        For j As Int32 = 0 To CurrentAVFList.Count - 1
                            Dim glbpAVFx As ConfigEntry = CurrentAVFList(j)
                            glbpAVFx.OwnerIp = higherForwarder.OwnerIp
                            glbpAVFx.PreviousOwnerMac = glbpAVFx.OwnerMac
                            glbpAVFx.OwnerMac = higherForwarder.OwnerMac

                            If (glbpAVFx.OwnerMac = Router.interface(intIndex).mac_address) Then
                                Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).Protocol, Router.interface(intIndex).interface_name_pretty, Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).groupnum, glbpAVFx.forwarder_number)
                            End If

                            For i As Int32 = 0 To Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members.Count - 1
                                If (Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members(i).forwarder_number = glbpAVFx.forwarder_number) Then
                                    Router.interface(intIndex).hsrp_vrrp_group(instanceIndex).GLBP.Members(i) = glbpAVFx
                                End If
                            Next
                        Next
                        Exit For
                    Next
                End If

            Next

        End Sub

        ''' <summary>
        ''' Created interfaces sit after the physical ones, at indices number_of_interfaces+1
        ''' through number_of_interfaces+number_of_Created_Interfaces. The first one whose vlan text
        ''' equals the target is returned. For example, with 4 physical interfaces and vlan "10" on
        ''' the second created interface, the result is 6. The result is 0 when nothing matches.
        ''' int_num is never assigned here.
        ''' </summary>
        Public Function Return_vlan_int_num_that_matches_int_num(ByRef int_num As Short, ByVal vlan As String) As Short

            Dim i As Short
            Dim v As String

            ' A positive vlan from the caller wins; otherwise the interface's own vlan is used.
            ' CDbl throws on text that is not numeric.
            If CDbl(vlan) > 0 Then
                v = vlan
            Else
                v = Router.interface(int_num).vlan
            End If

            For i = 1 To Router.number_of_Created_Interfaces
                If Router.interface(Router.number_of_interfaces + i).vlan = v Then
                    Return (Router.number_of_interfaces + i)
                End If
            Next

            Return 0

        End Function

#End Region
        ''' <summary>
        ''' Works in two passes. The first adds an MPLS entry for the subnet of each interface where
        ''' MPLS is enabled both globally and on the interface and EIGRP runs for some AS, then
        ''' snapshots Router.mpls_table into a single packet. The second sends that packet out of
        ''' every interface that runs EIGRP, once for each AS index it runs.
        ''' </summary>
        Public Sub SendMplsPackets()
            Dim i As Integer
            Dim j As Integer
            Dim local_packet(0) As packet_type

            local_packet(0).Initialize()

            ' Without any EIGRP AS configured, no entries are added and nothing is sent.
            If Router.rtr.eigrp_AS Is Nothing = True Then Exit Sub 'No EIGRP At All On Device

            For i = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                For j = 0 To Router.rtr.eigrp_AS.Count - 1
                    If Router.mpls_enabled = True _
                     AndAlso Router.interface(i).mpls_enabled = True _
                     AndAlso Router.interface(i).eigrp_running(j) = True Then
                        Add_MPLS_Entry(Return_IP_Subnet(Router.interface(i).ip_Address, Router.interface(i).subnet_mask), Return_MPLS_Router_ID, "0", Return_MPLS_Router_ID)

                        ReDim Preserve local_packet(0).mpls_table(Router.mpls_table_num_entries)
                        ' The table is cloned, so entries added later to Router.mpls_table are not
                        ' added to the packet's copy.
                        local_packet(0).mpls_table = CType(Router.mpls_table.Clone(), MPLS_TAble_Type())
                        local_packet(0).mpls_table_num_of_entries = Router.mpls_table_num_entries
                    End If
                Next
            Next

            For i = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                For j = 0 To Router.rtr.eigrp_AS.Count - 1
                    ' Nothing is sent unless the first pass produced at least one entry.
                    ' Interfaces are not checked for MPLS here, only for running EIGRP.
                    If local_packet(0).mpls_table_num_of_entries > 0 Then
                        If Router.interface(i).eigrp_running(j) = True Then
                            local_packet(0).layer2_protocol = Router.interface(i).layer2_protocol
                            local_packet(0).layer2_address = Router.interface(i).mac_address
                            local_packet(0).layer2_keepalive = False
                            local_packet(0).layer2_cdp.is_cdp_packet = False
                            local_packet(0).ip_dest_address = BroadcastAddress
                            local_packet(0).ip_source_address = Router.interface(i).ip_Address
                            local_packet(0).MPLS_Router_ID = Return_MPLS_Router_ID
                            local_packet(0).layer3_protocol = "IP"
                            local_packet(0).layer4_protocol = "MPLS"
                            local_packet(0).source_interface = Router.interface(i).interface_name_pretty

                            SendPacketOutOfDevice(Router, i, local_packet(0))
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Requests are answered only by a router acting as DNS server, and replies are used only
        ''' while a name is waiting to be resolved.
        ''' </summary>
        Friend Sub ProcessDnsPacket(pPacket As packet_type, _
                                    pCurrentInterface As Int32)
            Select Case pPacket.Dns.Kind

                Case DnsMessage.MessageType.Request

                    If Not Router.is_dns_server Then
                        Return
                    End If

                    ' The request packet itself is turned into the reply. Each question is
                    ' answered from the host table, and names for which Return_Host_Table_IP gives
                    ' "none" are left without an answer.
                    pPacket.Dns.Kind = DnsMessage.MessageType.Reply
                    Dim ipAddress As String
                    For Each host As DnsMessage.DnsQuestion In pPacket.Dns.Questions
                        ipAddress = Various_Functions.Return_Host_Table_IP(Router, host.Name)
                        If ipAddress <> "none" Then
                            pPacket.Dns.Answers.Add(New DnsMessage.DnsAnswer(host.Name, _
                                                                             OspfUtilities.FactoryGetIPAddress(ipAddress)))
                        End If
                    Next
                    ' The layer-2 fields are taken from the receiving interface, so the reply is
                    ' sent as coming from that interface's MAC.
                    pPacket.layer2_protocol = Router.interface(pCurrentInterface).layer2_protocol
                    pPacket.layer2_address = Router.interface(pCurrentInterface).mac_address
                    pPacket.layer2_keepalive = False
                    pPacket.layer2_cdp.is_cdp_packet = False
                    ' Source and destination IPs are swapped so the reply is routed back to the
                    ' requester.
                    ipAddress = pPacket.ip_source_address
                    pPacket.ip_source_address = pPacket.ip_dest_address
                    pPacket.ip_dest_address = ipAddress
                    pPacket.layer3_protocol = "IP"
                    pPacket.layer4_protocol = "DNS"
                    pPacket.source_interface = Router.interface(pCurrentInterface).interface_name_pretty
                    ip_route_packet(pPacket)

                Case DnsMessage.MessageType.Reply

                    ' Replies that arrive while no lookup is pending are ignored.
                    If String.IsNullOrEmpty(Router.NameToResolve) Then
                        Return
                    End If

                    ' If the reply holds no address for the pending name, NameIsResolved is left
                    ' unchanged.
                    Dim ip = pPacket.Dns.FindAddress(Router.NameToResolve)
                    If ip Is Nothing Then
                        Return
                    End If

                    Dim ping_s As String = ip.ToString_Renamed
                    Dim ping_n As String = ""
                    ' Starts a ping to the resolved address. Router.do_ping_packet is then copied
                    ' from temp_router before the name is marked resolved.
                    IP_Functions.do_ping(ping_s, ping_n, TftpPacketEnum.None)

                    Router.do_ping_packet = temp_router.do_ping_packet
                    Router.NameIsResolved = True

            End Select
        End Sub

    End Class
End Namespace
