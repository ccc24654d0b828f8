' Gives GLBP behaviour and output for a simulated router by reading, and in one case changing, the
' router_type structures passed in. SelectMacAddressForArpReply rotates among a group's forwarders
' by bumping their Sequence counters in place, so consecutive calls spread ARP replies across
' virtual MACs. BuildGlbpSummary copies the router's interfaces into an order where VLAN
' interfaces sit by ascending vlan number, then prints a fixed-width table with one row per GLBP
' group and one per forwarder. The LogStateChange overloads and GetGlbpGroupState use the same
' up-with-address and virtual-IP tests as the table, so logged and displayed states agree.
Imports System.Globalization

Namespace Api
Module GlbpReport
    ''' <summary>
    ''' Picks the virtual MAC for an ARP reply and advances Sequence so the next call can pick a
    ''' different forwarder. With A (forwarder 1, Sequence 0) and B (forwarder 2, Sequence 1),
    ''' successive calls return A, A, B, A, B.
    ''' </summary>
    Public Function SelectMacAddressForArpReply(e As nsEngine.global.router_type, i As Integer, j As Integer) As String

        Dim strOutput As String = String.Empty

        Try
            ' An empty Members list makes Max throw, so the catch logs it and the caller gets
            ' String.Empty.
            Dim tmax As Integer = e.interface(i).hsrp_vrrp_group(j).GLBP.Members.Max(Function(x) x.forwarder_number)

            ' An entry qualifies only if its Sequence is strictly below this maximum. For example,
            ' with A and B both at Sequence 2, nmax is 2, nothing qualifies, and the fallback
            ' after the loops picks forwarder 1.
            Dim nmax = e.interface(i).hsrp_vrrp_group(j).GLBP.Members.Max(Function(x) x.Sequence)

            ' Lower forwarder numbers are tried first, and entries below forwarder 1 are never chosen
            ' here.
            For a As Integer = 1 To tmax
                For k = 0 To e.interface(i).hsrp_vrrp_group(j).GLBP.Members.Count - 1
                    If e.interface(i).hsrp_vrrp_group(j).GLBP.Members(k).forwarder_number = a And e.interface(i).hsrp_vrrp_group(j).GLBP.Members(k).Sequence < nmax And strOutput = String.Empty Then
                        strOutput = e.interface(i).hsrp_vrrp_group(j).GLBP.Members(k).forwarder_virtual_mac
                        'Increment the sequence, since we selected this mac for ARP reply
                        'Only increment it for forwarder_number = a
                        For p = 0 To e.interface(i).hsrp_vrrp_group(j).GLBP.Members.Count - 1
                            ' Every entry that shares the chosen forwarder number advances together, so
                            ' their Sequence values stay equal.
                            If e.interface(i).hsrp_vrrp_group(j).GLBP.Members(p).forwarder_number = e.interface(i).hsrp_vrrp_group(j).GLBP.Members(k).forwarder_number Then
                                ' The entry is read into temp, incremented and stored back at
                                ' index p, so the list at that index ends up holding the new
                                ' Sequence.
                                Dim temp As nsEngine.global.ConfigEntry = e.interface(i).hsrp_vrrp_group(j).GLBP.Members(p)
                                temp.Sequence += 1
                                e.interface(i).hsrp_vrrp_group(j).GLBP.Members(p) = temp
                            End If
                        Next
                    End If
                Next
            Next

            ' When no entry is behind the highest Sequence, the first entry of forwarder 1 is used
            ' and every entry of that forwarder advances.
            If (strOutput = String.Empty) Then
                strOutput = e.interface(i).hsrp_vrrp_group(j).GLBP.Members.Find(Function(x) x.forwarder_number = 1).forwarder_virtual_mac
                For p = 0 To e.interface(i).hsrp_vrrp_group(j).GLBP.Members.Count - 1
                    If (e.interface(i).hsrp_vrrp_group(j).GLBP.Members(p).forwarder_number = 1) Then
                        Dim temp As nsEngine.global.ConfigEntry = e.interface(i).hsrp_vrrp_group(j).GLBP.Members(p)
                        temp.Sequence += 1
                        e.interface(i).hsrp_vrrp_group(j).GLBP.Members(p) = temp
                    End If
                Next
            End If

        Catch ex As Exception
            ' Errors are logged rather than rethrown, so the caller receives whatever strOutput
            ' held when the failure happened, which is String.Empty when Max fails.
            nsEngine.global.LogError(ex.ToString, "GlbpSelectMacAddressForArpReply")
        End Try
        Return strOutput

    End Function

    ''' <summary>
    ''' Builds the table as one string: a header line, then for each GLBP group with configuration a
    ''' group row, followed by one row per entry in GLBP.Members.
    ''' </summary>
    Public Function BuildGlbpSummary(router As nsEngine.global.router_type) As String
        Dim str As String = String.Empty
        Dim int As Integer
        ' The array starts with only slot 0 and grows by one slot per router interface, so it
        ' stays 1-based like router.interface.
        Dim temp_interface(0) As nsEngine.global.int_type
        Try
            ' Interfaces are read from router starting at 1, so slot 0 of
            ' temp_interface is never filled.
            For int = 1 To router.number_of_interfaces +
            router.number_of_Created_Interfaces
                ' After ReDim Preserve the new last slot, index int, is empty. The current
                ' interface either lands there or is inserted earlier, with the later entries
                ' shifting into it.
                ReDim Preserve temp_interface(int)
                'Copy the interface with the data from a global array
                Dim index As Integer = temp_interface.Length - 1
                If router.interface(int).interface_name_pretty IsNot Nothing AndAlso
                router.interface(int).interface_name_pretty.ToLower.Contains("vlan") Then
                    ' Only slots already placed are scanned, and the empty last slot is excluded.
                    ' For example, with vlan 10 and vlan 30 in slots 1 and 2, vlan 20 arrives;
                    ' slot 2 holds the higher vlan, so index becomes 2, vlan 30 shifts to slot 3,
                    ' and the order is 10, 20, 30.
                    For int2 = 1 To temp_interface.Length - 2
                        If temp_interface(int2).interface_name_pretty IsNot Nothing AndAlso
                        temp_interface(int2).interface_name_pretty.ToLower.Contains("vlan") AndAlso
                        temp_interface(int2).vlan > router.interface(int).vlan Then
                            'We have found an interface with a higher vlan. We should put current at this position
                            index = int2
                            Exit For
                        End If
                    Next
                End If
                'Move the interfaces up in the array so that this interface can be placed here in the correct vlan position
                If index < temp_interface.Length - 1 Then
                    ' Array.Copy handles overlapping source and destination ranges within one
                    ' array. Copying (Length-1)-index elements moves everything from index up by
                    ' one and fills the empty last slot.
                    Array.Copy(temp_interface, index, temp_interface, index + 1, (temp_interface.Length - 1) - index)
                End If
                temp_interface(index) = router.interface(int)
            Next
        Catch ex As Exception
            ' Interfaces placed before the exception are still printed, because the table loop
            ' below runs outside this Try.
            nsEngine.global.LogError(ex.ToString, "BuildGlbpSummary")
        End Try
        ' The header labels are padded to the same widths FormatString uses for the rows: 12, 5,
        ' 4, 4, 9, 16 and 16 characters.
        str = str & "Interface" & Space(3) &
                       "Grp" & Space(2) & "Fwd" &
                       Space(1) & "Pri" & Space(1) & _
                       "State" & Space(4) & "Address" & Space(9) & "Active router" & Space(3) & "Standby router" & vbNewLine

        Dim current_state As String
        Dim active_router As String
        Dim standby_router As String
        For int = 1 To temp_interface.Length - 1
            ' Groups are 1-based up to hsrp_vrrp_groups_joined_num, and only those whose Protocol
            ' is exactly "GLBP" produce rows.
            If temp_interface(int).hsrp_vrrp_groups_joined_num > 0 Then
                For grp = 1 To temp_interface(int).hsrp_vrrp_groups_joined_num
                    If temp_interface(int).hsrp_vrrp_group(grp).Protocol = "GLBP" Then
                        current_state = String.Empty
                        active_router = String.Empty
                        standby_router = String.Empty
                        Dim skipState As Boolean = False
                        ' A group with configurationEmpty set produces no rows at all, neither the
                        ' group row nor any forwarder rows.
                        If temp_interface(int).hsrp_vrrp_group(grp).configurationEmpty = False Then
                            'Get the proper states
                            If temp_interface(int).protocol_state <> "up" OrElse String.IsNullOrEmpty(temp_interface(int).ip_Address) Then
                                skipState = True
                            End If

                            Dim disabled As Boolean = False
                            ' The disabled check is applied after the state branch below, so it
                            ' replaces Active, Standby or Listen with "disabled". It keeps an
                            ' active or standby address that is already known and fills in
                            ' "unknown" only where one is empty.
                            If temp_interface(int).hsrp_vrrp_group(grp).ip = String.Empty Then disabled = True

                            If skipState Then
                                current_state = "Init"
                                active_router = "unknown"
                                standby_router = "unknown"
                            ElseIf temp_interface(int).hsrp_vrrp_group(grp).State = "MASTER" Then
                                current_state = "Active"
                                active_router = "local"
                                standby_router = IIf(String.IsNullOrEmpty(temp_interface(int).hsrp_vrrp_group(grp).backup), "unknown", temp_interface(int).hsrp_vrrp_group(grp).backup)
                            ElseIf temp_interface(int).hsrp_vrrp_group(grp).State = "BACKUP" Then

                                ' BACKUP shows as Standby only when the recorded backup address is
                                ' this interface's own address; any other BACKUP router shows as
                                ' Listen.
                                current_state = IIf(temp_interface(int).hsrp_vrrp_group(grp).backup = temp_interface(int).ip_Address, "Standby", "Listen")

                                active_router = temp_interface(int).hsrp_vrrp_group(grp).activeip

                                standby_router = nsEngine.newswitch.GetHsrpVrrpStandbyRouterText(temp_interface(int).hsrp_vrrp_group(grp), temp_interface(int).ip_Address)
                            Else
                                current_state = "Listen"
                                active_router = IIf(String.IsNullOrEmpty(temp_interface(int).hsrp_vrrp_group(grp).activeip), "unknown", temp_interface(int).hsrp_vrrp_group(grp).activeip)
                                standby_router = IIf(String.IsNullOrEmpty(temp_interface(int).hsrp_vrrp_group(grp).backup), "unknown", temp_interface(int).hsrp_vrrp_group(grp).backup)
                            End If

                            If disabled Then
                                current_state = "disabled"
                                If String.IsNullOrEmpty(temp_interface(int).hsrp_vrrp_group(grp).activeip) Then
                                    active_router = "unknown"
                                End If
                                If String.IsNullOrEmpty(temp_interface(int).hsrp_vrrp_group(grp).backup) Then
                                    standby_router = "unknown"
                                End If
                            End If

                            ' The Fwd column of the group row is "-", and the standby text is
                            ' written unpadded as the last column, with CR and LF stripped so the
                            ' row stays on one line.
                            str = str & nsEngine.CommonString.FormatString(nsEngine.Various_Functions.getInterfaceNameShort2(temp_interface(int).interface_name_pretty, 2), 12, "Left", " ") &
                            nsEngine.CommonString.FormatString(temp_interface(int).hsrp_vrrp_group(grp).groupnum, 5, "Left", " ") &
                            nsEngine.CommonString.FormatString("-", 4, "Left", " ") &
                            nsEngine.CommonString.FormatString(temp_interface(int).hsrp_vrrp_group(grp).priority, 4, "Left", " ") &
                            nsEngine.CommonString.FormatString(current_state, 9, "Left", " ") &
                            nsEngine.CommonString.FormatString(IIf(String.IsNullOrEmpty(temp_interface(int).hsrp_vrrp_group(grp).ip), "unknown", temp_interface(int).hsrp_vrrp_group(grp).ip), 16, "Left", " ") &
                            nsEngine.CommonString.FormatString(active_router, 16, "Left", " ") &
                            standby_router.Replace(vbCr, "").Replace(vbLf, "") & vbNewLine

                            'Loop through all the AVG's
                            For Each avg As nsEngine.global.ConfigEntry In temp_interface(int).hsrp_vrrp_group(grp).GLBP.Members
                                ' Each forwarder row puts avg.forwarder_number under Fwd and "-"
                                ' under Pri. A forwarder is Active or local when its OwnerMac equals this
                                ' interface's MAC.
                                str = str & nsEngine.CommonString.FormatString(nsEngine.Various_Functions.getInterfaceNameShort2(temp_interface(int).interface_name_pretty, 2), 12, "Left", " ") &
                                nsEngine.CommonString.FormatString(temp_interface(int).hsrp_vrrp_group(grp).groupnum, 5, "Left", " ") &
                                nsEngine.CommonString.FormatString(CStr(avg.forwarder_number), 4, "Left", " ") &
                                nsEngine.CommonString.FormatString("-", 4, "Left", " ") &
                                IIf(skipState Or disabled, nsEngine.CommonString.FormatString("Init", 9, "Left", " "), nsEngine.CommonString.FormatString(IIf(avg.OwnerMac = temp_interface(int).mac_address, "Active", "Listen"), 9, "Left", " ")) &
                                nsEngine.CommonString.FormatString(avg.forwarder_virtual_mac, 16, "Left", " ") &
                                IIf(skipState, nsEngine.CommonString.FormatString("unknown", 16, "Left", " "), nsEngine.CommonString.FormatString(IIf(avg.OwnerMac = temp_interface(int).mac_address, "local", avg.OwnerIp), 16, "Left", " ")) &
                                "-" & vbNewLine
                            Next
                        End If
                    End If
                Next
            End If
        Next
        ' The header is returned even when no interface has a GLBP group.
        Return str
    End Function

    ''' <summary>
    ''' Logs only when the raw strings differ, and compares them before title-casing. For example,
    ''' "BACKUP" to "SPEAK" on a GLBP group logs "%GLBP-6-STATECHANGE: &lt;interface&gt; Grp
    ''' &lt;n&gt; state Backup -&gt; Speak".
    ''' </summary>
    Public Sub LogStateChange(router As nsEngine.global.router_type, interface_number As Integer, group_number As Integer, old_state As String, new_state As String)
        If new_state <> old_state Then
            ' The en-US culture with user overrides off gives the same casing whatever the
            ' machine's regional settings are.
            Dim ti As TextInfo = New CultureInfo("en-US", False).TextInfo
            new_state = ti.ToTitleCase(new_state.ToLower)
            old_state = ti.ToTitleCase(old_state.ToLower)
            nsEngine.global.frmrouter(router.my_router_number).Logger.LogInformationalFormat("%{0}-6-STATECHANGE: {1} Grp {2} state {3} -> {4}",
                             New Object() {router.interface(interface_number).hsrp_vrrp_group(group_number).Protocol,
                             router.interface(interface_number).interface_name_pretty,
                             router.interface(interface_number).hsrp_vrrp_group(group_number).groupnum,
                             old_state, new_state})
        End If
    End Sub

    ''' <summary>
    ''' Takes the old state from the group's stored State, so it must be called before State is
    ''' overwritten; afterwards old and new would match and nothing would be logged. BACKUP is
    ''' reported as LISTEN unless this interface is the recorded backup, the same rule the summary
    ''' uses for Standby and Listen.
    ''' </summary>
    Public Sub LogStateChange(router As nsEngine.global.router_type, interface_number As Integer, group_number As Integer, new_state As String)
        Dim old_state = router.interface(interface_number).hsrp_vrrp_group(group_number).State
        If router.interface(interface_number).hsrp_vrrp_group(group_number).backup <> router.interface(interface_number).ip_Address AndAlso
            old_state = "BACKUP" Then
            old_state = "LISTEN"
        End If
        LogStateChange(router, interface_number, group_number, old_state, new_state)
    End Sub
    ''' <summary>
    ''' An empty group virtual IP always gives Disabled, whatever the interface state. With a
    ''' virtual IP, the result is Speak if the interface is up with an address and Init otherwise,
    ''' matching the summary's disabled and Init cases.
    ''' </summary>
    Public Function GetGlbpGroupState(router As nsEngine.global.router_type, interface_number As Integer, group_number As Integer) As String
        'Disabled
        'Init
        'Speak
        Dim Up As Boolean = False
        Dim HasIP As Boolean = False
        ' Up requires protocol_state to equal "up" exactly, which is a case-sensitive match, and
        ' also requires a non-empty interface address.
        If router.interface(interface_number).protocol_state = "up" AndAlso Not String.IsNullOrEmpty(router.interface(interface_number).ip_Address) Then
            Up = True
        End If
        If Not String.IsNullOrEmpty(router.interface(interface_number).hsrp_vrrp_group(group_number).ip) Then
            HasIP = True
        End If

        'Figure out current state
        If Up And HasIP Then
            Return "Speak"
        ElseIf HasIP And Not Up Then
            Return "Init"
        Else
            Return "Disabled"
        End If

    End Function
End Module
End Namespace
