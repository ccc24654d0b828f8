' Produces the console text for several switch show commands and keeps the VLAN access-map and
' VLAN-filter tables that the packet path reads. Most routines work on the module-level
' temp_router and on the parsed command tokens in curr.cmds and curr.foundcmds, so curr must hold
' the current command before they run. Config_Vlan_Access_Map adds entries to access_maps and
' keeps each name's entries in ascending sequence order. Apply_Vlan_Filter binds a map name to a
' sorted VLAN list and stamps that name on matching VLANs. Filter_Packet_Vlan_ACL then walks both
' tables to decide "forward" or "drop". All tables are 1-based arrays sized by a separate num_of
' counter, and index 0 is unused.
Option Strict Off
Option Explicit On

Imports Common
Imports NetSim.Common

Namespace nsEngine
Partial Module newswitch

        ''' <summary>
        ''' Builds the port status table one interface per line. Each column is cut or padded to a
        ''' fixed width, either with Left on a space-padded string or through the width and side
        ''' passed to Precision, so the columns stay aligned under the header.
        ''' </summary>
        Function Build_Show_Interface_Status() As String
            Dim temp As String = vbCrLf
            temp = temp + "Port    Name               Status       Vlan       Duplex  Speed Type" + vbCrLf
            Dim counter As Short
            ' Created interfaces are stored directly after the physical ones, so the loop covers
            ' both ranges with one index.
            For counter = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                ' Physical interfaces always get a line, while created interfaces get one only
                ' when their type is PORTCHANNEL.
                If counter <= temp_router.number_of_interfaces Or temp_router.interface(counter).interface_type = "PORTCHANNEL" Then
                    ' Appending spaces and taking Left(…, 8) pads short names and cuts long ones,
                    ' so the field is always exactly 8 characters wide.
                    temp = temp + Left(getInterfaceNameShort(temp_router.interface(counter).interface_name_pretty, 2) + "           ", 8)
                    ' The description is cut or padded to 18 characters, and a single space
                    ' follows as the column separator.
                    temp = temp + Left(temp_router.interface(counter).Description + "                       ", 18) + " "
                    ' A connected port shows its switchport role and a-prefixed negotiated
                    ' defaults. An unconnected port shows its raw VLAN and "auto" instead.
                    If temp_router.interface(counter).Is_Connected = True Then
                        temp = temp + Precision(GetInterfaceHardwareStatus(temp_router, counter), 12, "Left", " ")
                        ' Routed ports take priority over trunk mode; only a plain access port
                        ' shows its VLAN number.
                        If temp_router.interface(counter).Switchport_Disabled = True Then
                            temp = temp + " " + Precision("routed", 10, "Left", " ")
                        ElseIf temp_router.interface(counter).trunk = "on" Then
                            temp = temp + " " + Precision("trunk", 10, "Left", " ")
                        Else
                            temp = temp + " " + Precision(temp_router.interface(counter).vlan, 10, "Left", " ")
                        End If
                        ' An empty or "auto" duplex setting is displayed as the negotiated value
                        ' "a-full".
                        If temp_router.interface(counter).Duplex = "" Or temp_router.interface(counter).Duplex = "auto" Then
                            temp = temp + " " + Precision("a-full", 6, "Right", " ")
                        Else
                            temp = temp + " " + Precision(temp_router.interface(counter).Duplex, 6, "Right", " ")
                        End If
                        ' With no speed configured the line ends with the default "a-100".
                        ' Otherwise the configured speed is right-aligned in 5 characters.
                        If temp_router.interface(counter).Speed = "" Then
                            temp = temp + "  a-100 10/100BaseTX" + vbCrLf
                        Else
                            temp = temp + "  " + Precision(temp_router.interface(counter).Speed, 5, "Right", " ") + " 10/100BaseTX" + vbCrLf
                        End If
                    Else
                        ' On this branch the VLAN field is 11 wide and has no leading space before
                        ' duplex, so the columns line up with the connected-port layout.
                        temp = temp + Precision(GetInterfaceHardwareStatus(temp_router, counter), 12, "Left", " ")
                        temp = temp + " " + Precision(temp_router.interface(counter).vlan, 11, "Left", " ")
                        If temp_router.interface(counter).Duplex = "" Or temp_router.interface(counter).Duplex = "auto" Then
                            temp = temp + Precision("auto", 6, "Right", " ")
                        Else
                            temp = temp + Precision(temp_router.interface(counter).Duplex, 6, "Right", " ")
                        End If
                        If temp_router.interface(counter).Speed = "" Then
                            temp = temp + "   auto 10/100BaseTX" + vbCrLf
                        Else
                            temp = temp + "  " + Precision(temp_router.interface(counter).Speed, 5, "Right", " ") + " 10/100BaseTX" + vbCrLf
                        End If
                    End If
                End If
            Next
            Build_Show_Interface_Status = temp
        End Function

        ''' <summary>
        ''' Enters or deletes an access-map entry identified by the name in cmds(3) and the sequence
        ''' number in cmds(4). An entry is uniquely keyed by the pair of name and sequence, so the
        ''' same name can hold several entries.
        ''' </summary>
        Sub Config_Vlan_Access_Map(Optional ByRef Remove As Boolean = False)
            Dim match As Boolean
            Dim match_number As Short
            Dim counter As Integer
            Dim j As Integer
            Dim seq_number As Short
            ' When no sequence number is typed, 10 is used. For example, "vlan access-map X"
            ' enters or creates X 10.
            If curr.cmds(4) <> "" Then
                seq_number = CShort(curr.cmds(4))
            Else
                seq_number = 10
            End If
            ' Looks for an existing entry with exactly this name and sequence. On exit,
            ' match_number holds its index, or stays 0 when none is found.
            For counter = 1 To temp_router.access_maps_num_of
                If curr.cmds(3) = temp_router.access_maps(counter).map_name Then
                    If temp_router.access_maps(counter).sequence_number = seq_number Then
                        match = True
                        match_number = counter
                        Exit For
                    End If
                End If
            Next
            ' Removal closes the gap by shifting later entries down one slot. It then shrinks the
            ' array, so index access_maps_num_of stays the last used entry. A missing entry is
            ' silently ignored.
            If Remove = True Then
                If match = True Then
                    For counter = match_number To temp_router.access_maps_num_of - 1
                        temp_router.access_maps(counter) = temp_router.access_maps(counter + 1)
                    Next
                    temp_router.access_maps_num_of = temp_router.access_maps_num_of - 1
                    ReDim Preserve temp_router.access_maps(temp_router.access_maps_num_of)
                End If
            Else
                ' A new entry is first added as a fresh slot at the end. The loop below may then
                ' move it to keep the same name's entries sorted by sequence.
                If match = False Then
                    temp_router.access_maps_num_of = temp_router.access_maps_num_of + 1
                    ReDim Preserve temp_router.access_maps(temp_router.access_maps_num_of)
                    temp_router.access_maps(temp_router.access_maps_num_of).Initialize()
                    match_number = temp_router.access_maps_num_of
                    ' Finds the first entry of the same name with a higher sequence and shifts
                    ' everything from there up one place. For example, if map A holds 10 and 30
                    ' and 20 is added, slot 3 is appended, 30 is found at slot 2 and moved to slot
                    ' 3, and slot 2 is reset for 20.
                    For counter = 1 To temp_router.access_maps_num_of
                        If curr.cmds(3) = temp_router.access_maps(counter).map_name Then
                            If seq_number < temp_router.access_maps(counter).sequence_number Then
                                For j = temp_router.access_maps_num_of To counter + 1 Step -1
                                    temp_router.access_maps(j) = temp_router.access_maps(j - 1)
                                Next
                                ' The vacated slot still holds the shifted entry's data, so it is
                                ' reinitialised before reuse.
                                temp_router.access_maps(counter).Initialize()
                                match_number = counter
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' These assignments also run for an existing entry, so re-entering a map resets
                ' its action to "forward".
                temp_router.access_maps(match_number).map_name = curr.cmds(3)
                temp_router.access_maps(match_number).sequence_number = seq_number
                temp_router.access_maps(match_number).Action = "forward"
                ' Records which entry is being edited and switches to access-map mode. Later
                ' sub-commands in that mode then apply to this entry.
                temp_router.access_map_current_index = match_number
                temp_router.mode = AccessMapMode
                temp_router.curr_prompt = prompts(AccessMapMode)
            End If
        End Sub

        ''' <summary>
        ''' Binds the access map named in cmds(3) to a VLAN list, or unbinds it. Each map name has
        ''' at most one filter entry, and the entry keeps both the sorted VLAN numbers and their
        ''' count.
        ''' </summary>
        Sub Apply_Vlan_Filter(Optional ByRef Remove As Boolean = False)
            Dim match As Boolean
            Dim match_number As Short
            Dim counter As Integer
            Dim j As Integer
            ' Looks up an existing filter for this map name. match_number stays 0 if none is
            ' found.
            For counter = 1 To temp_router.Switch.vlan_filter_num_of
                If temp_router.Switch.vlan_filters(counter).access_map = curr.cmds(3) Then
                    match = True
                    match_number = counter
                    Exit For
                End If
            Next
            If Remove = True Then
                If match = True Then
                    ' Every VLAN that points at this map is cleared before the filter entry itself
                    ' is dropped.
                    For j = 1 To temp_router.Switch.Vlan_number_of
                        If temp_router.Switch.vlans(j).vlan_access_map = curr.cmds(3) Then
                            temp_router.Switch.vlans(j).vlan_access_map = ""
                        End If
                    Next
                    ' When the last entry is removed only the array shrinks. Otherwise the later
                    ' entries move down one place first.
                    If match_number = temp_router.Switch.vlan_filter_num_of Then
                        temp_router.Switch.vlan_filter_num_of = temp_router.Switch.vlan_filter_num_of - 1
                        ReDim Preserve temp_router.Switch.vlan_filters(temp_router.Switch.vlan_filter_num_of)
                    Else
                        temp_router.Switch.vlan_filter_num_of = temp_router.Switch.vlan_filter_num_of - 1
                        For counter = match_number To temp_router.Switch.vlan_filter_num_of
                            temp_router.Switch.vlan_filters(counter) = temp_router.Switch.vlan_filters(counter + 1)
                        Next
                        ReDim Preserve temp_router.Switch.vlan_filters(temp_router.Switch.vlan_filter_num_of)
                    End If
                End If
            Else
                ' A first application creates the filter entry. Applying again reuses it, and its
                ' VLAN list is replaced below rather than merged.
                If match = False Then
                    temp_router.Switch.vlan_filter_num_of = temp_router.Switch.vlan_filter_num_of + 1
                    ReDim Preserve temp_router.Switch.vlan_filters(temp_router.Switch.vlan_filter_num_of)
                    match_number = temp_router.Switch.vlan_filter_num_of
                    temp_router.Switch.vlan_filters(temp_router.Switch.vlan_filter_num_of).access_map = curr.cmds(3)
                End If
                ' "all" is rewritten into the same tokens as a typed range 1-4094, so the range
                ' parser below handles it with no special case.
                If curr.foundcmds(5) = "all" Then
                    curr.cmds(5) = 1
                    curr.foundcmds(6) = "-"
                    curr.cmds(7) = "4094"
                End If
                Dim temp_list() As Short
                Dim temp_list_index As Short
                ' Numbers sit at odd token positions and separators in foundcmds between them.
                ' With that layout, "10,20-22" adds 10 when it is read. It skips 20 because a "-"
                ' follows it. When 22 is read after the "-", it adds 20, 21 and 22.
                For counter = 5 To 14
                    If IsNumeric(curr.cmds(counter)) = True Then
                        ' A number preceded by "-" closes a range. Its start is the number two
                        ' tokens back.
                        If curr.foundcmds(counter - 1) = "-" Then
                            Dim start_vlan As Short = CShort(curr.cmds(counter - 2))
                            Dim end_vlan As Short = CShort(curr.cmds(counter))
                            ' A reversed range such as 30-20 sets the error text for the console
                            ' and leaves before any VLAN is changed.
                            If start_vlan > end_vlan Then
                                temp_router.show_output = vbCrLf + "% Invalid range " + CStr(start_vlan) + "-" + CStr(end_vlan)
                                temp_router.show_output_exist = True
                                Exit Sub
                            End If
                            For j = start_vlan To end_vlan
                                temp_list_index = temp_list_index + 1
                                ReDim Preserve temp_list(temp_list_index)
                                temp_list(temp_list_index) = j
                            Next
                        ElseIf curr.foundcmds(counter - 1) = "," Then
                            ' A number after a comma that is followed by "-" starts a range. It is
                            ' added later, when the range end is read.
                            If curr.foundcmds(counter + 1) = "-" Then
                            Else
                                temp_list_index = temp_list_index + 1
                                ReDim Preserve temp_list(temp_list_index)
                                temp_list(temp_list_index) = CShort(curr.cmds(counter))
                            End If
                        ElseIf curr.foundcmds(counter + 1) = "-" Then
                        Else
                            temp_list_index = temp_list_index + 1
                            ReDim Preserve temp_list(temp_list_index)
                            temp_list(temp_list_index) = CShort(curr.cmds(counter))
                        End If
                    End If
                Next
                ' Sorting puts the list in ascending order, which Print_Vlan_Filter_List needs to
                ' merge runs into ranges. Overlapping ranges can leave duplicate numbers in the
                ' list.
                BubbleSort(temp_list, 1, temp_list_index)
                For counter = 1 To temp_list_index
                    ' Only VLANs that already exist get the map name. Numbers with no matching
                    ' VLAN stay in the filter list only.
                    For j = 1 To temp_router.Switch.Vlan_number_of
                        If temp_list(counter) = temp_router.Switch.vlans(j).vlan_number Then
                            If Remove = False Then
                                temp_router.Switch.vlans(j).vlan_access_map = curr.cmds(3)
                            Else
                                temp_router.Switch.vlans(j).vlan_access_map = ""
                            End If
                        End If
                    Next
                Next
                ' The filter receives a clone of the parsed list, so it holds its own array apart
                ' from temp_list.
                temp_router.Switch.vlan_filters(match_number).Vlan_List = Nothing
                temp_router.Switch.vlan_filters(match_number).vlan_count = temp_list_index
                ReDim temp_router.Switch.vlan_filters(match_number).Vlan_List(temp_list_index)
                temp_router.Switch.vlan_filters(match_number).Vlan_List = DirectCast(temp_list.Clone, Short())
            End If
        End Sub

        ''' <summary>
        ''' With a name in cmds(4) only entries of that map are listed; otherwise every entry is
        ''' listed in stored order. Each block shows the name, the sequence, the non-empty ones of
        ''' the four match slots, and the action. If nothing is written, the result is Nothing
        ''' rather than an empty string.
        ''' </summary>
        Function Build_Show_Vlan_Access_Map() As String
            Dim res As String
            If curr.cmds(4) <> "" Then
                Dim counter, j As Integer
                For counter = 1 To temp_router.access_maps_num_of
                    If temp_router.access_maps(counter).map_name = curr.cmds(4) Then
                        res += vbCrLf + "Vlan access-map " + Chr(34) + temp_router.access_maps(counter).map_name + Chr(34) + " " + CStr(temp_router.access_maps(counter).sequence_number)
                        res += vbCrLf + "  match clauses:"
                        For j = 1 To 4
                            If temp_router.access_maps(counter).ip_acl_matches(j) <> "" Then
                                res += vbCrLf + "  IP address: " + temp_router.access_maps(counter).ip_acl_matches(j)
                            End If
                        Next
                        res += vbCrLf + "Action:"
                        res += vbCrLf + "    " + temp_router.access_maps(counter).Action
                    End If
                Next
            Else
                Dim counter, j As Integer
                For counter = 1 To temp_router.access_maps_num_of
                    res += vbCrLf + "Vlan access-map " + Chr(34) + temp_router.access_maps(counter).map_name + Chr(34) + " " + CStr(temp_router.access_maps(counter).sequence_number)
                    res += vbCrLf + "  match clauses:"
                    For j = 1 To 4
                        If temp_router.access_maps(counter).ip_acl_matches(j) <> "" Then
                            res += vbCrLf + "  IP address: " + temp_router.access_maps(counter).ip_acl_matches(j)
                        End If
                    Next
                    res += vbCrLf + "Action:"
                    res += vbCrLf + "    " + temp_router.access_maps(counter).Action
                Next
            End If
            Return res
        End Function

        ''' <summary>
        ''' Prints one block per VLAN filter: a header with the map name, then its VLAN list in
        ''' compressed form. With no filters the result is Nothing.
        ''' </summary>
        Function Build_Show_Vlan_Filter() As String
            Dim res As String
            Dim counter As Short

            For counter = 1 To temp_router.Switch.vlan_filter_num_of
                res += vbCrLf
                res += "VLAN Map " + temp_router.Switch.vlan_filters(counter).access_map + " is filtering VLANs:" + vbCrLf
                res += Print_Vlan_Filter_List(counter)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Turns a filter's sorted VLAN list into text such as "10 , 20 - 22". Consecutive numbers,
        ''' and repeated equal numbers, are merged into a "start - end" range. Isolated numbers are
        ''' printed alone, with " , " between items.
        ''' </summary>
        Function Print_Vlan_Filter_List(ByVal filter_index As Short) As String
            ' On each pass the code compares an element with the one after it. On the last pass
            ' that read falls one element past the list, and On Error Resume Next keeps the error
            ' from ending the function.
            On Error Resume Next
            Dim start_vlan As Short
            Dim i As Integer
            Dim temp As String = ""
            Dim counter_continue As Boolean = True
            Dim start_vlan_number As Short
            ' A single VLAN is printed directly. An empty list gives an empty string.
            If temp_router.Switch.vlan_filters(filter_index).vlan_count > 1 Then
                For i = 1 To temp_router.Switch.vlan_filters(filter_index).vlan_count
                    ' The condition is true when the next element neither repeats this one nor
                    ' follows it. That means any open run, or this lone number, ends here.
                    If (temp_router.Switch.vlan_filters(filter_index).Vlan_List(i) <> temp_router.Switch.vlan_filters(filter_index).Vlan_List(i + 1)) And (temp_router.Switch.vlan_filters(filter_index).Vlan_List(i) + 1 <> temp_router.Switch.vlan_filters(filter_index).Vlan_List(i + 1)) Then
                        ' A run is open while start_vlan_number is nonzero. The comma is left out
                        ' only when the run began at the first list element, which was not printed
                        ' before it.
                        If start_vlan_number > 0 Then
                            If start_vlan_number <> temp_router.Switch.vlan_filters(filter_index).Vlan_List(1) Then
                                temp = temp + " , "
                            End If
                            temp = temp + CStr(start_vlan_number) + " - " + CStr(start_vlan)
                        End If
                        ' When a run was just printed, its last number equals start_vlan, so the
                        ' check keeps that number from appearing a second time.
                        If temp_router.Switch.vlan_filters(filter_index).Vlan_List(i) <> start_vlan Then
                            If i > 1 Then
                                temp = temp + " , "
                            End If
                            temp = temp + CStr(temp_router.Switch.vlan_filters(filter_index).Vlan_List(i))
                        End If
                        ' Resets the run tracking so the next adjacent pair can start a new run.
                        counter_continue = True
                        start_vlan_number = 0
                        start_vlan = 0
                    Else
                        ' Only the first pair of a run records its start. Later pairs just move
                        ' the end forward. For 10,20,21,22, pass two sets start 20 and end 21, and
                        ' pass three moves the end to 22.
                        If counter_continue = True Then
                            start_vlan_number = temp_router.Switch.vlan_filters(filter_index).Vlan_List(i)
                        End If
                        start_vlan = temp_router.Switch.vlan_filters(filter_index).Vlan_List(i + 1)
                        counter_continue = False
                    End If
                Next
            Else
                If temp_router.Switch.vlan_filters(filter_index).vlan_count > 0 Then
                    temp = temp + CStr(temp_router.Switch.vlan_filters(filter_index).Vlan_List(1))
                End If
            End If
            Return temp
        End Function

        ''' <summary>
        ''' Decides whether a packet in current_vlan is forwarded or dropped by VLAN access maps.
        ''' The first map entry whose access list matches returns that entry's action. If no filter
        ''' covers the VLAN, or no list matches, the result is "forward".
        ''' </summary>
        Function Filter_Packet_Vlan_ACL(ByRef router As router_type, ByRef packet As packet_type, ByRef current_vlan As String) As String
            Dim vlan_match As Boolean
            Dim counter As Integer
            Dim j As Integer
            Dim k As Integer
            Dim vlan_count As Short
            Dim ip_acl_match, mac_acl_match As Boolean
            Dim mac_ir As Integer
            Dim Filtermatch_Map As String
            Dim Mapmatch_Index As Short
            Dim Action As String
            ' current_vlan is converted to Short for each comparison, so it must be numeric text
            ' whenever any filter holds VLANs.
            For counter = 1 To router.Switch.vlan_filter_num_of
                vlan_count = router.Switch.vlan_filters(counter).vlan_count
                For j = 1 To vlan_count
                    vlan_match = False
                    If router.Switch.vlan_filters(counter).Vlan_List(j) = CShort(current_vlan) Then
                        vlan_match = True
                        Filtermatch_Map = router.Switch.vlan_filters(counter).access_map
                        Exit For
                    End If
                Next
                ' Entries of the matching map are checked in array order. Config_Vlan_Access_Map
                ' keeps that order ascending by sequence number.
                If vlan_match = True Then
                    'One filter match, now must see if match with the filtering filter has ip or mac access list and does it permit the packet

                    For j = 1 To router.access_maps_num_of
                        If router.access_maps(j).map_name = Filtermatch_Map Then
                            Action = router.access_maps(j).Action
                            For k = 1 To 4
                                ip_acl_match = False
                                mac_acl_match = False
                                ' Each match slot's name is looked up first among IP access lists
                                ' and then among MAC access lists. The lookup returns -1 when the
                                ' name is not found.
                                Mapmatch_Index = CShort(Utilities.EntryQueries.FindIndexByName(router.access_lists, router.access_maps(j).ip_acl_matches(k)))
                                If Mapmatch_Index <> -1 Then
                                    ip_acl_match = True
                                Else
                                    mac_ir = Utilities.EntryQueries.FindIndexByName(router.Switch.mac_access_lists, router.access_maps(j).ip_acl_matches(k))
                                    If (mac_ir <> -1) Then
                                        mac_acl_match = True
                                    End If
                                End If
                                If ip_acl_match Then
                                    ' Only a "permit" result from the IP list decides the outcome.
                                    ' Any other result moves on to the next match slot.
                                    If Check_Access_Lists(router, packet, Mapmatch_Index, AddressOf Is_IP_Covered_In_Access_List) = "permit" Then
                                        If Action = "drop" Then
                                            Return "drop"
                                        End If
                                        Return "forward"
                                    End If
                                ElseIf mac_acl_match Then
                                    ' For MAC lists, any result other than "not_found" counts as a
                                    ' hit. The entry's action is then returned.
                                    If Check_MAC_Access_Lists(router, packet, CShort(mac_ir)) <> "not_found" Then
                                        If Action = "drop" Then
                                            Return "drop"
                                        Else
                                            Return "forward"
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next

                End If
            Next
            ' Falls through to "forward" when no filter covers the VLAN or no match slot matched.
            Return "forward"

        End Function


        ''' <summary>
        ''' Shortens an interface's display name to its first two letters followed by the part from
        ''' one character before the "/". For example, "FastEthernet0/1" gives "Fa" plus Right(…, 15
        ''' - 14 + 2) = "0/1", which makes "Fa0/1".
        ''' </summary>
        Function Return_Short_Int_Name(ByRef number As Short) As String
            Dim temp As String
            temp = Left(temp_router.interface(number).interface_name_pretty, 2)
            ' Names without "/" use the first space as the anchor instead. The character before
            ' that space is kept as well.
            Dim pos As Short = InStr(1, temp_router.interface(number).interface_name_pretty, "/")
            If pos = 0 Then
                pos = InStr(1, temp_router.interface(number).interface_name_pretty, " ")
            End If
            temp = temp + Right(temp_router.interface(number).interface_name_pretty, Len(temp_router.interface(number).interface_name_pretty) - pos + 2)
            Return temp
        End Function

        ''' <summary>
        ''' Applies the same shortening rule to a name passed in directly. With no declared return
        ''' type, the result is returned as Object.
        ''' </summary>
        Function Return_Short_Int_Name_2(ByRef interface_name_pretty As String)
            Dim temp As String = Left(interface_name_pretty, 2)
            Dim pos As Short = InStr(1, interface_name_pretty, "/")
            If pos = 0 Then
                pos = InStr(1, interface_name_pretty, " ")
            End If
            temp = temp + Right(interface_name_pretty, Len(interface_name_pretty) - pos + 2)
            Return temp
        End Function

        ''' <summary>
        ''' A named interface gives a single line, and the leading blank line is replaced rather
        ''' than added to. Otherwise created interfaces are listed first, then physical ones.
        ''' Created interfaces are stored after the physical ones in the same array.
        ''' </summary>
        Function build_Show_Int_Description() As String
            Dim temp As String
            Dim counter As Integer
            temp = vbCrLf
            If curr.cmds(4) <> "" Then
                temp = vbCrLf + Build_Show_Int_Description_Specific(Return_Interface_number(curr.cmds(4), curr.cmds(5)))
            Else

                For counter = 1 To temp_router.number_of_Created_Interfaces
                    temp = temp + Build_Show_Int_Description_Specific(CShort(temp_router.number_of_interfaces + counter))
                Next
                For counter = 1 To temp_router.number_of_interfaces
                    temp = temp + Build_Show_Int_Description_Specific(CShort(counter))
                Next
            End If
            Return temp
        End Function


        ''' <summary>
        ''' Formats one line: the short name padded or cut to 31 characters, then the status and
        ''' protocol columns, then the description.
        ''' </summary>
        Function Build_Show_Int_Description_Specific(ByRef intnumber As Short) As String
            Dim temp As String
            temp = Left(Return_Short_Int_Name(intnumber) + "                               ", 31)
            ' Administrative shutdown overrides the protocol state. Otherwise both columns follow
            ' protocol_state, with any value other than "up" shown as down.
            If temp_router.interface(intnumber).shutdown_state = True Then
                temp = temp + "admin down     down     "
            Else
                If temp_router.interface(intnumber).protocol_state = "up" Then
                    temp = temp + "up             up       "
                Else
                    temp = temp + "down           down     "
                End If
            End If
            temp = temp + temp_router.interface(intnumber).Description + vbNewLine
            Return temp
        End Function

        ''' <summary>
        ''' Renders the port-security summary for one interface. Every line starts with pIndention,
        ''' so callers can nest it in other output. Any exception is logged and an empty string is
        ''' returned.
        ''' </summary>
        Public Function Build_Show_Port_Security_Interface(ByRef pRouter As router_type, pInterfaceIndex As Integer, Optional pIndention As String = "") As String
            Try

                Dim l_PortSecurityTotalAddressCount As Integer
                Dim l_ConfiguredAddressCount As Integer = pRouter.interface(pInterfaceIndex).port_secure_mac_add_count
                Dim l_MaxAddressCount As Integer = pRouter.interface(pInterfaceIndex).port_secure_max_mac_count
                Dim l_StickyAddressCount As Integer = 0

                ' At most one sticky address is counted: one when sticky learning is on and a
                ' dynamic MAC has been stored, zero otherwise.
                If pRouter.interface(pInterfaceIndex).port_secure_mac_add_sticky = True Then
                    Dim l_StickyAddressFound = Not String.IsNullOrEmpty(pRouter.interface(pInterfaceIndex).port_secure_dynamic_mac)
                    If l_StickyAddressFound Then
                        l_StickyAddressCount = 1
                    End If
                End If

                ' The total is the sticky count plus the configured count. For example, 2
                ' configured addresses and a learned sticky MAC give a total of 3.
                l_PortSecurityTotalAddressCount = l_StickyAddressCount + l_ConfiguredAddressCount

                Dim l_Buff As String
                If pRouter.interface(pInterfaceIndex).port_security_enabled = True Then
                    l_Buff = pIndention + "Port Security              : Enabled" + vbCrLf
                Else
                    l_Buff = pIndention + "Port Security              : Disabled" + vbCrLf
                End If

                ' A security shutdown takes precedence over the protocol state when choosing the
                ' status text.
                If pRouter.interface(pInterfaceIndex).port_security_shutdown = True Then
                    l_Buff += pIndention + "Port Status                : Secure-shutdown" + vbCrLf
                Else
                    If pRouter.interface(pInterfaceIndex).protocol_state = "down" Then
                        l_Buff += pIndention + "Port Status                : Secure-down" + vbCrLf
                    Else
                        l_Buff += pIndention + "Port Status                : Secure-up" + vbCrLf
                    End If
                End If
                ' The violation mode is printed with its ToString name.
                l_Buff += pIndention + "Violation mode             : " + pRouter.interface(pInterfaceIndex).port_security_violation_mode.ToString + vbCrLf
                ' The aging lines are fixed text and do not depend on any interface setting.
                l_Buff += pIndention + "Aging Time                 : 0 mins" + vbCrLf
                l_Buff += pIndention + "Aging Type                 : Absolute" + vbCrLf
                l_Buff += pIndention + "SecureStatic Address Aging : Disabled" + vbCrLf
                l_Buff += pIndention + "Maximum MAC Addresses      : " + CStr(l_MaxAddressCount) + vbCrLf
                l_Buff += pIndention + "Total MAC Addresses        : " + CStr(l_PortSecurityTotalAddressCount) + vbCrLf
                l_Buff += pIndention + "Configured MAC Addresses   : " + CStr(l_ConfiguredAddressCount) + vbCrLf
                l_Buff += pIndention + "Sticky MAC Addresses       : " + CStr(l_StickyAddressCount) + vbCrLf
                ' The triggering MAC and VLAN are shown only after a security shutdown. Otherwise
                ' an all-zero placeholder is printed.
                If pRouter.interface(pInterfaceIndex).port_security_shutdown = True Then
                    l_Buff += pIndention + "Last Source Address:Vlan  : "

                    l_Buff += pRouter.interface(pInterfaceIndex).port_security_trigger_mac + ":"
                    l_Buff += pRouter.interface(pInterfaceIndex).port_security_Trigger_vlan + vbCrLf
                Else
                    l_Buff += pIndention + "Last Source Address:Vlan   : 0000.0000.0000:0" + vbCrLf
                End If

                ' No violation counter is kept, so the count is 1 while the port is
                ' security-shutdown and 0 otherwise.
                If pRouter.interface(pInterfaceIndex).port_security_shutdown = True Then
                    l_Buff += pIndention + "Security Violation Count   : 1"
                Else
                    l_Buff += pIndention + "Security Violation Count   : 0"
                End If

                ' The last line has no trailing line break, so the caller decides what follows.
                Return l_Buff
            Catch ex As Exception
                Common.NetSimLogError("newswitch::Build_Show_Port_Security_Interface()", ex.ToString)
            End Try
            Return String.Empty
        End Function
End Module
End Namespace
