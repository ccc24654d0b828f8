' Helpers that change or query the device held in the shared temp_router, driven by the parsed
' command in curr. They remove dialer-list, host and VLAN entries, set the device clock, find the
' lowest MAC, test numeric ranges, maintain the host table, order interfaces for display and apply
' standard ACL commands. Several routines take no device argument and act on temp_router and curr
' directly, so the caller must load both first. Dialer lists, VLANs and interfaces are 1-based
' arrays sized by their own counters. Host tables, access lists and ACL entries are 0-based
' collections.
Namespace nsEngine
Partial Module Various_Functions


    ''' <summary>
    ''' Deletes the first entry matching number, protocol and permit by shifting later entries down
    ''' one slot, then shrinking the count. For example, with [A,B,C] and count 3, removing B copies
    ''' C into slot 2, exits at slot 3 and leaves the count at 2. A match in the last slot reads
    ''' slot count+1, so the array needs a slot past the count. A non-numeric number makes CShort
    ''' throw.
    ''' </summary>
    Public Sub Remove_Dialer_List(ByRef number As String, ByRef Protocol As String, ByRef permit As String)
        Dim removed = False

        For counter = 1 To temp_router.dialer_list_number_of
            ' Once an entry is removed, the loop stops at the last slot so it never copies from
            ' beyond count+1.
            If removed Then
                If counter = temp_router.dialer_list_number_of Then Exit For
            End If
            If temp_router.dialer_list(counter).dialer_number = CShort(number) AndAlso temp_router.dialer_list(counter).Protocol = Protocol AndAlso temp_router.dialer_list(counter).permit_deny = permit Then
                removed = True
            End If
            If removed Then
                temp_router.dialer_list(counter) = temp_router.dialer_list(counter + 1)
            End If
        Next
        If removed Then
            temp_router.dialer_list_number_of -= CShort(1)

        End If
    End Sub

    Public Sub SetDeviceClock(ByRef pRouter As router_type, ByVal pTime As String, Optional ByVal pClockOffset As Integer = 0)
        ' pTime must hold six colon-separated fields in the order hour, minute, second, day,
        ' month, year. Fewer fields throw on indexing.
        Dim times = Split(pTime, ":")
        pRouter.clock.clock_hour = times(0)
        pRouter.clock.clock_minute = times(1)
        pRouter.clock.clock_second = times(2)
        pRouter.clock.clock_day = times(3)
        pRouter.clock.clock_month = times(4)
        pRouter.clock.clock_year = times(5)
        ' Records the reference time when the clock was set: Krang_Time by default, or the
        ' caller's offset when it is not zero.
        pRouter.clock.krang_time_at_setting = CShort(IIf(pClockOffset = 0, Krang_Time, pClockOffset))
        pRouter.clock.clock_is_set = True
    End Sub

    Public Function find_lowest_mac(Optional ByRef vlan As String = "") As String
        Dim lowest As String
        Dim x As Integer

        ' The sentinel is returned unchanged when no interface has a MAC. MACs are compared as
        ' strings, so dotted hex values of equal length order lexically.
        lowest = "9999.9999.9999"
        If vlan <> "" Then
            For x = 1 To temp_router.number_of_interfaces
                If temp_router.interface(x).mac_address <> "" AndAlso temp_router.interface(x).mac_address < lowest Then
                    lowest = temp_router.interface(x).mac_address

                End If
            Next
        Else
            For x = 1 To temp_router.number_of_interfaces
                If temp_router.interface(x).mac_address <> "" AndAlso temp_router.interface(x).mac_address < lowest Then
                    lowest = temp_router.interface(x).mac_address
                End If
            Next
        End If
        find_lowest_mac = lowest
    End Function

    ''' <summary>
    ''' True only when number lies within an inclusive "low-high" range, e.g. "5" with "1-10". It
    ''' returns False for empty input, a missing hyphen or a reversed range. Non-numeric parts throw
    ''' on CShort.
    ''' </summary>
    Public Function Number_in_The_Range(ByRef number As String, ByRef range As String) As Boolean
        Dim numb As Short
        Dim end_of_first As Short
        Dim start_of_last As Short

        Number_in_The_Range = False
        If number = "" Or range = "" Then Exit Function
        numb = CShort(number)
        ' start_of_last first holds the hyphen position and is then reused for the upper bound.
        start_of_last = CShort(InStr(1, range, "-"))
        If start_of_last = 0 Then
            Number_in_The_Range = False
            Exit Function
        End If
        end_of_first = CShort(Left(range, start_of_last - 1))
        start_of_last = CShort(Right(range, Len(range) - start_of_last))
        If numb >= end_of_first And numb <= start_of_last Then
            Number_in_The_Range = True
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Removes the first host entry whose hostname exactly matches the case-preserved third token.
    ''' It does nothing when no entry matches.
    ''' </summary>
    Public Sub Remove_IP_HOST()
        Dim z = 0
        Dim removed = False

        ' On a miss, z ends at Count and removed stays False, so the out-of-range index is never
        ' used.
        Do Until z > temp_router.host_table.Count - 1
            If temp_router.host_table(z).hostname = curr.cmds_with_case(3) Then GoTo 100
            z += 1
        Loop
        GoTo 200
100:    removed = True
200:    If removed Then
            temp_router.host_table.Remove(temp_router.host_table(z))
        End If
    End Sub

    ''All the code for the Remove Vlan Function below
    Public Sub Remove_VLANS()
        ' Deletes the VLAN whose number equals the second token by shifting later VLANs down and
        ' decrementing the count. Except in Transparent VTP mode, the VTP revision is bumped. For
        ' example, with three VLANs, removing the first copies slots 2 and 3 down and leaves two.
        Dim removed = False
        Dim loop_counter As Integer

        For loop_counter = 1 To temp_router.Switch.Vlan_number_of
            If temp_router.Switch.vlans(loop_counter).vlan_number = curr.cmds(2) Then GoTo 100
        Next
        GoTo 200
100:    removed = True
200:    If removed Then
            For counter = loop_counter To temp_router.Switch.Vlan_number_of
                If counter = temp_router.Switch.Vlan_number_of Then Exit For
                temp_router.Switch.vlans(counter) = temp_router.Switch.vlans(counter + 1)
            Next
            temp_router.Switch.Vlan_number_of = CShort(temp_router.Switch.Vlan_number_of - 1)
            If temp_router.Switch.vtp_mode <> "Transparent" Then
                temp_router.Switch.vtp_revision = CShort(temp_router.Switch.vtp_revision + 1)
            End If
        End If
    End Sub

#Region "Host Table"

    ''' <summary>
    ''' Overwrites the IP of every entry whose name matches exactly. Only when none matches is a new
    ''' entry added.
    ''' </summary>
    Public Sub Add_Ip_Host_Entry(ByRef pRouter As router_type, ByVal Name As String, ByVal ip As String)
        Dim z As Integer
        Dim changed As Boolean = False
        For z = 0 To pRouter.host_table.Count - 1
            If pRouter.host_table.ElementAt(z).hostname = Name Then
                pRouter.host_table.ElementAt(z).ip = ip
                changed = True
            End If
        Next z
        If Not changed Then
            Dim temp_name As String = Replace(Name, ".", "")
            If IsNumeric(temp_name) Then
                pRouter.show_output = vbNewLine & "%IP: Bad hostname format"
                pRouter.show_output_exist = True
            Else
                pRouter.host_table.Add(New ip_host_type With {.hostname = Name, .ip = ip})
            End If

        End If
    End Sub

    ''' <summary>
    ''' Looks up the name case-insensitively and returns the literal "none" when it is absent.
    ''' </summary>
    Public Function Return_Host_Table_IP(ByVal pRouter As router_type, ByVal Name As String) As String
        Dim x As Integer
        Dim found = False

        For x = 0 To pRouter.host_table.Count - 1
            If LCase(pRouter.host_table.ElementAt(x).hostname) = LCase(Name) Then
                found = True
                Exit For
            End If
        Next x
        If found = False Then
            Return_Host_Table_IP = "none"
            Exit Function
        End If
        Return_Host_Table_IP = pRouter.host_table.ElementAt(x).ip
    End Function

#End Region


    ''' <summary>
    ''' Returns interface indexes in display order. Physical interfaces occupy
    ''' 1..number_of_interfaces, and created interfaces follow them in the same array.
    ''' </summary>
    Public Function ReturnSortedInterfaces(ByRef router As router_type) As IEnumerable(Of Integer)
        Dim ints As New List(Of Integer)
        Dim x As Integer
        Dim y As Integer

        ' Switches list VLAN interfaces first, then every other interface, and return here without
        ' the name-based passes below.
        If Left(router.Device_Type, 6) = "Switch" Then
            For x = 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
                If router.interface(x).interface_type = "VLAN" Then ints.Add(x)
            Next
            For x = 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
                If router.interface(x).interface_type <> "VLAN" Then ints.Add(x)
            Next
            Return ints

        Else
            ' Each non-VLAN physical interface is followed straight away by the created interfaces
            ' whose parent is that interface.
            For x = 1 To router.number_of_interfaces
                If router.interface(x).interface_type <> "VLAN" Then
                    ints.Add(x)
                    For y = 1 To router.number_of_Created_Interfaces
                        If router.interface(router.number_of_interfaces + y).Parent_int_number = x Then
                            ints.Add(router.number_of_interfaces + y)
                        End If
                    Next
                End If
            Next

        End If

        ' On routers, logical interfaces are then appended by name prefix in a fixed order: Dialer, Mu, Lo,
        ' Tu, Virtual-A, Virtual-T.
        For x = router.number_of_interfaces To router.number_of_interfaces + router.number_of_Created_Interfaces
            ' These scans start at number_of_interfaces, so the last physical interface is also
            ' tested against each prefix.
            If Left(router.interface(x).interface_name_pretty, 6) = "Dialer" Then ints.Add(x)
        Next
        For x = router.number_of_interfaces To router.number_of_Created_Interfaces + router.number_of_interfaces
            If Left(router.interface(x).interface_name_pretty, 2) = "Mu" Then ints.Add(x)
        Next
        For x = router.number_of_interfaces To router.number_of_Created_Interfaces + router.number_of_interfaces
            If Left(router.interface(x).interface_name_pretty, 2) = "Lo" Then ints.Add(x)
        Next
        For x = router.number_of_interfaces To router.number_of_Created_Interfaces + router.number_of_interfaces
            If Left(router.interface(x).interface_name_pretty, 2) = "Tu" Then ints.Add(x)
        Next
        For x = router.number_of_interfaces To router.number_of_interfaces + router.number_of_Created_Interfaces
            If Left(router.interface(x).interface_name_pretty, 9) = "Virtual-A" Then ints.Add(x)
        Next
        For x = router.number_of_interfaces To router.number_of_interfaces + router.number_of_Created_Interfaces
            If Left(router.interface(x).interface_name_pretty, 9) = "Virtual-T" Then ints.Add(x)
        Next
        Return ints
    End Function

#Region "ACL Functions"

    ''' <summary>
    ''' Applies one standard ACL line, given either in global form ("access-list NAME ...") or in
    ''' ACL configuration mode, where the current ACL is already selected.
    ''' </summary>
    Public Sub Parse_Standard_Access_List(ByRef curr As curr_type)
        Dim pAcl As AccessList = Nothing

        'Standard IP Access List Commands:

        Dim Remove = False
        Dim ltemp(10) As String
        Dim cs As String = String.Empty
        Dim ws As String = String.Empty
        Dim sequenceNumber As Integer

        ' Exits at once under a demo book-mode publisher condition.
        If DemoMode And Book_Mode And Book_Publisher = SelneroPublisher.SelneroARP Then Exit Sub

        ' Global form selects the ACL by name, or clears CurrentAcl when the name is new.
        ' Configuration mode reuses CurrentAcl.
        If curr.foundcmds(1) = "access-list" Then
            Dim foundACL As Integer = Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, curr.cmds_with_case(2))
            If foundACL = -1 Then
                temp_router.CurrentAcl = Nothing
            Else
                pAcl = temp_router.access_lists(foundACL)
                temp_router.CurrentAcl = pAcl
            End If
        Else
            pAcl = temp_router.CurrentAcl
        End If


        ' A leading number in configuration mode is an explicit sequence number. It either deletes
        ' that entry under "no" or is rejected as a duplicate if it already exists. A "no" for an
        ' unknown sequence exits silently.
        If IsNumeric(curr.cmds(1)) Then

            sequenceNumber = CInt(curr.cmds(1))
            'Sequence number Supplied: Check to see if it already exists in pAcl. If so, delete if NO command. Otherwise give error 
            If AclSequenceExists(pAcl, sequenceNumber) Then
                If curr.a_NO_command Then
                    Dim i As Integer
                    For i = 0 To pAcl.Entries.Count - 1

                        If pAcl.Entries.ElementAt(i).SequenceNumber = sequenceNumber Then
                            pAcl.Entries.Remove(pAcl.Entries.ElementAt(i))
                            Exit Sub
                        End If

                    Next
                Else
                    temp_router.show_output = vbNewLine & "% Duplicate sequence number"
                    temp_router.show_output_exist = True
                    Exit Sub
                End If

            Else
                If curr.a_NO_command Then Exit Sub
            End If

            'Remaining Cleanup
            For counter = 1 To 12
                curr.cmds(counter) = curr.cmds(counter + 1)
                curr.foundcmds(counter) = curr.foundcmds(counter + 1)
            Next
        Else
            ' A Nothing or empty ACL yields 0, so the first entry gets 10.
            sequenceNumber = GetHighestAclSequence(pAcl) + 10
        End If

        ' Find_Network_And_Wildcard works on this copy of the first eight tokens.
        For counter = 1 To 8
            ltemp(counter) = curr.cmds(counter)
        Next


        If curr.foundcmds(1) = "exit" Then
            temp_router.mode = GlobMode
            temp_router.curr_prompt = prompts(GlobMode)
            Exit Sub
        ElseIf curr.foundcmds(1) = "end" Then
            temp_router.mode = PrivMode
            temp_router.curr_prompt = prompts(PrivMode)
            Exit Sub
        End If

        If curr.a_NO_command Then
            ' "no access-list NAME" with nothing after the name deletes the whole list.
            If curr.cmds(3) = "" And curr.cmds(4) = "" Then
                Dim foundACL As Integer = Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, curr.cmds_with_case(2))
                If foundACL <> -1 Then
                    temp_router.access_lists.RemoveAt(foundACL)
                End If
            Else
                ' Otherwise the command, with "no " stripped and all spaces removed, is compared
                ' against each entry's FullList. The first equal entry is removed.
                Dim x As Integer
                If temp_router.CurrentAcl IsNot Nothing Then
                    For x = 0 To temp_router.CurrentAcl.Entries.Count - 1
                        curr.full_cmd = Replace(curr.full_cmd, "no ", "")
                        If Replace(curr.full_cmd, " ", "") = Replace(temp_router.CurrentAcl.Entries(x).FullList, " ", "") Then
                            GoTo found_entry
                        End If
                    Next
                End If
                GoTo end_of_sub
found_entry:    Remove = True
                If Remove Then
                    temp_router.CurrentAcl.Entries.Remove(temp_router.CurrentAcl.Entries(x))
                    GoTo end_of_sub
                End If
            End If
        End If

        Dim pSearchOffset As Short
        Dim pCmdOffset As Short

        Dim Test As Short
        ' Global form puts the action at token 3 and the source from token 4 onward. Configuration
        ' mode puts them at tokens 1 and 2.
        If curr.foundcmds(1) = "access-list" Then
            pSearchOffset = 4
            pCmdOffset = 3
        Else
            pSearchOffset = 2
            pCmdOffset = 1
        End If

        'Extract Network/Wildcard from ACL
        If Not Find_Network_And_Wildcard(ltemp, cs, ws, pSearchOffset) Then
            execute_cmd.Invalid_Input()
            Exit Sub
        End If
        ' An empty network result adds nothing.
        If cs = "" Then GoTo end_of_sub

        'Access-list does not exist
        If temp_router.CurrentAcl Is Nothing Then
            ' A new list is created with remark "STANDARD" and the case-preserved name, and
            ' becomes CurrentAcl.
            Test = CShort(Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, curr.cmds_with_case(2)))
            If Test = -1 Then
                Test = CShort(temp_router.access_lists.Count)
                temp_router.access_lists.Add(New AccessList)
                temp_router.access_lists(Test).AclRemark = "STANDARD"
                temp_router.access_lists(Test).AclName = curr.cmds_with_case(2)
                temp_router.CurrentAcl = temp_router.access_lists(temp_router.access_lists.Count - 1)
            End If
        Else
            Test = CShort(temp_router.access_lists.IndexOf(temp_router.CurrentAcl))
        End If

        pAcl = temp_router.CurrentAcl

        ' Without a supplied sequence number, the new entry gets the current last sequence plus 10, e.g. last entry 30 gives
        ' 40; an empty list starts at 10.
        If sequenceNumber = 0 Then sequenceNumber = GetHighestAclSequence(pAcl) + 10
        Dim newEntry As AccessListEntry = New AccessListEntry

        ' PermitOrDeny tests "p" case-insensitively, while the text form below tests a lowercase
        ' "d".
        If LCase(Left(curr.cmds(pCmdOffset), 1)) = "p" Then
            newEntry.PermitOrDeny = "PERMIT"
        Else
            newEntry.PermitOrDeny = "DENY"
        End If
        newEntry.SequenceNumber = sequenceNumber
        newEntry.SourceIp = cs
        newEntry.SourceWildcard = ws

        Dim v As String
        If Left(curr.cmds(pCmdOffset), 1) = "d" Then
            ' Three trailing spaces make "deny" as wide as "permit " in the stored text.
            v = "deny   "
        Else
            v = "permit "
        End If

        If curr.foundcmds(pCmdOffset + 1) = "any" Then
            v &= "any "
            v &= curr.cmds(pCmdOffset + 2)
        ElseIf curr.foundcmds(pCmdOffset + 1) = "host" Then
            v &= "host "
            v &= curr.cmds(pCmdOffset + 2) & " "
            v &= curr.cmds(pCmdOffset + 3)
        Else
            If curr.cmds(pCmdOffset + 2) = "0.0.0.0" Then
                v &= String.Format("host {0} {1}", curr.cmds(pCmdOffset + 1), curr.cmds(pCmdOffset + 3))
            Else
                v &= curr.cmds(pCmdOffset + 1) & " "
                v &= curr.cmds(pCmdOffset + 2) & " "
                v &= curr.cmds(pCmdOffset + 3)
            End If
        End If
        v = Trim(v)
        newEntry.FullList = v

        ' Any "log" substring in the full command, in any case, turns logging on.
        If InStr(1, LCase(curr.full_cmd), "log") Then newEntry.Logging = True

        ' The entry is appended to the end. The list of ACLs is then re-sorted, and Test is not
        ' used again after the sort.
        temp_router.access_lists(Test).Entries.Add(newEntry)
        temp_router.access_lists.Sort()
        Exit Sub

end_of_sub:
    End Sub

    ''' <summary>
    ''' Returns the sequence number of the last entry rather than scanning all entries, or 0 for a
    ''' Nothing or empty ACL.
    ''' </summary>
    Public Function GetHighestAclSequence(ByVal pAcl As AccessList) As Integer
        Dim pSeq As Integer = 0
        If pAcl IsNot Nothing AndAlso pAcl.Entries IsNot Nothing AndAlso pAcl.Entries.Count > 0 Then
            pSeq = pAcl.Entries.ElementAt(pAcl.Entries.Count - 1).SequenceNumber
        End If

        Return pSeq
    End Function
    ''' <summary>
    ''' A linear scan for an exact sequence match. Entries of Nothing count as not found, but pAcl
    ''' itself must not be Nothing.
    ''' </summary>
    Private Function AclSequenceExists(ByVal pAcl As AccessList, ByVal pSequenceNumber As Integer) As Boolean
        If pAcl.Entries IsNot Nothing Then
            For i As Integer = 0 To pAcl.Entries.Count - 1
                If pAcl.Entries.ElementAt(i).SequenceNumber = pSequenceNumber Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
#End Region


End Module
End Namespace
