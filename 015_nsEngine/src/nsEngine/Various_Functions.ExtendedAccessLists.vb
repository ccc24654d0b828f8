' Parses extended IP and MAC access-list command lines for the simulated device and stores each
' accepted line as an AccessListEntry on temp_router. Parse_Extended_Access_List accepts both the
' global form (access-list NAME permit|deny ...) and the list sub-mode form (permit|deny ...). It
' handles an optional leading sequence number, "no" forms, exit/end and protocol and port
' keywords, then rebuilds a normalised display line before adding the entry.
' Parse_MAC_Extended_Access_List does the same for the switch's MAC lists but accepts only
' any/host source and destination pairs. Both read tokens from curr and depend on the current-list
' pointer left on temp_router by earlier commands, and both blank curr.cmds(1..12) after a
' successful add.
Imports System.Linq
Imports System.Collections.Generic
Namespace nsEngine
    Partial Module Various_Functions
        ''' <summary>
        ''' Turns one extended IP ACL command into an entry, or deletes an entry or list for "no"
        ''' forms. Token positions depend on the form: index 3 or 1 holds permit/deny, followed by
        ''' the protocol, the source and then the destination.
        ''' </summary>
        Public Sub Parse_Extended_Access_List(ByRef curr As curr_type)

            Dim A_List As AccessList
            Dim Code As String
            Dim Code_Text As String
            Dim a_port_set As Boolean

            Dim ec_Found As Boolean

            Dim item As Integer
            Dim Add_Source_Wildcard As Boolean
            Dim ICMP_Port_Counter As Integer

            Dim orig_seq As Integer

            Dim Port_Start As Integer
            Dim Port_Stop As Integer

            ' Slots 1 to 12 mirror curr.cmds after any sequence-number shift, so both arrays use
            ' the same indices. Slot 0 is never filled.
            Dim acl_txt() As String = New String(12) {}

            Dim acl_num As Int16

            Dim New_Line As AccessListEntry

            Dim i As Integer
            Dim Line As String
            Dim X As Integer

            Dim add_wildcard As Boolean
            Dim source_address As String = String.Empty
            Dim source_wildcard As String = String.Empty
            Dim dest_address As String = String.Empty
            Dim dest_wildcard As String = String.Empty

            ' source_offset points at the permit/deny token and dest_offset at the token two
            ' places later. The global form carries two extra leading tokens (access-list NAME).
            Dim source_offset As Int16
            Dim dest_offset As Int16

            If DemoMode And Book_Mode And Book_Publisher = 2 Then Exit Sub

            ' In the global form the list is looked up by its case-preserved name and becomes the
            ' current list, or Nothing if the name is new. In sub-mode the list selected earlier
            ' is used.
            If curr.foundcmds(1) = "access-list" Then
                i = Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, curr.cmds_with_case(2))
                If i = -1 Then
                    temp_router.CurrentAcl = Nothing
                Else
                    A_List = temp_router.access_lists(i)
                    temp_router.CurrentAcl = A_List
                End If
            Else
                A_List = temp_router.CurrentAcl
            End If

            ' A numeric first token is an explicit sequence number. With "no", a matching sequence
            ' deletes that one entry. Without "no", a matching sequence reports a duplicate. An
            ' unknown sequence with "no" does nothing.
            If IsNumeric(curr.cmds(1)) Then
                orig_seq = CInt(curr.cmds(1))
                If AclSequenceExists(A_List, orig_seq) Then
                    If curr.a_NO_command Then
                        For i = 0 To A_List.Entries.Count - 1
                            If A_List.Entries(i).SequenceNumber = orig_seq Then
                                A_List.Entries.Remove(A_List.Entries(i))
                                Exit Sub
                            End If
                        Next
                    Else
                        temp_router.show_output = vbCrLf & "% Duplicate sequence number"
                        temp_router.show_output_exist = True
                        Exit Sub
                    End If
                Else
                    If curr.a_NO_command = True Then
                        Exit Sub
                    End If
                End If

                ' Shifts tokens left by one so the later code sees the same positions as a line
                ' typed without a sequence number. The loop reads index 13 of both arrays.
                For i = 1 To 12
                    curr.cmds(i) = curr.cmds(i + 1)
                    curr.foundcmds(i) = curr.foundcmds(i + 1)
                Next i
            Else
                ' With no explicit number the entry goes after the current highest one. For
                ' example, if the highest sequence is 30, the new line gets 40.
                orig_seq = GetHighestAclSequence(A_List) + 10
            End If

            ' Snapshot of the tokens taken after the shift. Later code reads port and protocol
            ' keywords from it.
            For i = 1 To 12
                acl_txt(i) = curr.cmds(i)
            Next i

            If curr.foundcmds(1) = "exit" Then
                temp_router.mode = GlobMode
                temp_router.curr_prompt = prompts(GlobMode)
                Exit Sub
            ElseIf curr.foundcmds(1) = "end" Then
                temp_router.mode = PrivMode
                temp_router.curr_prompt = prompts(PrivMode)
                Exit Sub
            Else
                Dim CWA_Index As Integer
                If curr.a_NO_command Then
                    ' When tokens 3 and 4 are both empty, the command names only a list, so the
                    ' whole list named by token 2 is removed.
                    If curr.cmds(3) = "" And curr.cmds(4) = "" Then
                        CWA_Index = Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, curr.cmds_with_case(2))
                        If CWA_Index <> -1 Then
                            temp_router.access_lists.RemoveAt(CWA_Index)
                        End If
                    Else
                        'No sequence number given
                        If Not temp_router.CurrentAcl Is Nothing Then

                            ' now loop through all acl entries, when we find a match, delete it and exit this function
                            For i = 0 To temp_router.CurrentAcl.Entries.Count - 1
                                ' Removes every "no " occurrence so the text can be compared with
                                ' stored lines. Repeating it on each pass changes nothing after
                                ' the first.
                                curr.full_cmd = Replace(curr.full_cmd, "no ", "")
                                ' Spaces are ignored on both sides, so the typed text matches the
                                ' stored FullList whatever its column padding.
                                If Replace(curr.full_cmd, " ", "") = Replace(temp_router.CurrentAcl.Entries(i).FullList, " ", "") Then
                                    ec_Found = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' i still holds the index of the match because the loop left through Exit
                        ' For. Only the first matching entry is removed.
                        If ec_Found Then
                            ' If the sequence number is not provided, then just remove the first entry found
                            temp_router.CurrentAcl.Entries.Remove(temp_router.CurrentAcl.Entries(i))
                        End If
                        Exit Sub
                    End If
                End If

                ' For example, "access-list X permit tcp ..." has permit at 3 and tcp at 4. The
                ' sub-mode line "permit tcp ..." has permit at 1 and tcp at 2.
                If (curr.foundcmds(1) = "access-list") Then
                    source_offset = 3
                    dest_offset = 5
                Else
                    source_offset = 1
                    dest_offset = 3
                End If

                ' A False result from the address lookup rejects the whole line as invalid input
                ' before anything is changed.
                If Find_Network_And_Wildcard(acl_txt, source_address, source_wildcard, dest_offset) = False Then
                    execute_cmd.Invalid_Input()
                    Exit Sub
                End If

                Find_Network_And_Wildcard(acl_txt, dest_address, dest_wildcard, dest_offset)

                ' An empty destination triggers a second lookup further along the tokens, after
                ' the protocol switch.
                If dest_address = "" Then
                    add_wildcard = True
                End If
                If source_address = "" Then
                    Add_Source_Wildcard = True
                End If

                ' Code_Text receives the upper-case protocol label. Code receives a named service
                ' only when one is recognised and otherwise stays Nothing, as it does for ip,
                ' ipv6, plain tcp/udp and unmapped ports.
                Dim protocol As String = curr.cmds(source_offset + 1)
                Select Case protocol
                    Case "eigrp"
                        Code_Text = "EIGRP"
                        Code = "EIGRP"
                    Case "igrp"
                        Code_Text = "IGRP"
                        Code = "IGRP"
                    Case "icmp"
                        Code_Text = "ICMP"
                        ' Only the echo and echo-reply ICMP types map to a service code. Other
                        ' ICMP types leave Code unset.
                        Select Case acl_txt(dest_offset)
                            Case "echo"
                                Code = "PING"
                            Case "echo-reply"
                                Code = "PING-REPLY"
                        End Select
                    Case "ip"
                        Code_Text = "IP"
                    Case "ipv6"
                        Code_Text = "IPV6"
                    Case "gre"
                        Code_Text = "GRE"
                        Code = "GRE"
                    Case "ospf"
                        Code_Text = "OSPF"
                        Code = "OSPF"
                    Case "tcp"
                        Code_Text = "TCP"
                        Select Case acl_txt(dest_offset)
                            Case "eq"
                                ' Select Case True takes the first matching case, and a service
                                ' name or its port number is accepted. For example, "eq 80" and
                                ' "eq www" both yield WWW, while ports not listed leave Code
                                ' empty.
                                Select Case True
                                    Case acl_txt(dest_offset + 1) = "telnet" Or acl_txt(dest_offset + 1) = "23"
                                        Code = "TELNET"
                                    Case acl_txt(dest_offset + 1) = "ftp" Or acl_txt(dest_offset + 1) = "21"
                                        Code = "FTP"
                                    Case acl_txt(dest_offset + 1) = "www" Or acl_txt(dest_offset + 1) = "80"
                                        Code = "WWW"
                                    Case acl_txt(dest_offset + 1) = "bgp" Or acl_txt(dest_offset + 1) = "179"
                                        Code = "BGP"
                                    Case acl_txt(dest_offset + 1) = "tacacs" Or acl_txt(dest_offset + 1) = "49"
                                        Code = "TACACS"
                                    Case acl_txt(dest_offset + 1) = "echo" Or acl_txt(dest_offset + 1) = "7"
                                        Code = "ECHO"
                                End Select
                            Case "range"
                                ' A range needs both bounds numeric. Otherwise the error is logged
                                ' and the line is dropped without showing the invalid-input
                                ' message.
                                If IsNumeric(acl_txt(dest_offset + 1)) And IsNumeric(acl_txt(dest_offset + 2)) Then
                                    a_port_set = True
                                    Port_Start = CInt(acl_txt(dest_offset + 1))
                                    Port_Stop = CInt(acl_txt(dest_offset + 2))
                                Else
                                    NetSimLogError("Parse_Extended_Access_List(...)", "Supplied port ranges were not numeric types.")
                                    Exit Sub
                                End If
                        End Select
                    Case "udp"
                        Code_Text = "UDP"
                        Select Case acl_txt(dest_offset)
                            ' A trailing log keyword at this position sets no service code.
                            ' Logging is detected later from the full command text.
                            Case "log"
                                ' do nothing
                            Case "eq"
                                Select Case True
                                    Case acl_txt(dest_offset + 1) = "ntp" Or acl_txt(dest_offset + 1) = "123"
                                        Code = "NTP"
                                    Case acl_txt(dest_offset + 1) = "rip" Or acl_txt(dest_offset + 1) = "520"
                                        Code = "RIP"
                                    Case acl_txt(dest_offset + 1) = "tftp" Or acl_txt(dest_offset + 1) = "69"
                                        Code = "TFTP"
                                    Case acl_txt(dest_offset + 1) = "echo" Or acl_txt(dest_offset + 1) = "7"
                                        Code = "ECHO"
                                End Select
                            Case "range"
                                If IsNumeric(acl_txt(dest_offset + 1)) And IsNumeric(acl_txt(dest_offset + 2)) Then
                                    a_port_set = True
                                    Port_Start = CInt(acl_txt(dest_offset + 1))
                                    Port_Stop = CInt(acl_txt(dest_offset + 2))
                                Else
                                    NetSimLogError("Parse_Extended_Access_List(...)", "Supplied port ranges were not numeric types.")
                                    Exit Sub
                                End If
                        End Select
                    Case Else
                        ' A protocol token that is neither one of the names above nor numeric sets
                        ' the source flag, which later rejects the line as invalid input.
                        If Not IsNumeric(curr.cmds(source_offset + 1)) OrElse (CShort(curr.cmds(source_offset + 1)) > 0 And CShort(curr.cmds(source_offset + 1))) = 0 Then
                            Add_Source_Wildcard = True
                        End If
                End Select
                ' Retries the destination lookup one token later, then two tokens later, for lines
                ' where the first attempt found no address.
                If add_wildcard Then
                    Dim ICMP_cmd_offset As Int16 = dest_offset + 1
                    Find_Network_And_Wildcard(acl_txt, dest_address, dest_wildcard, ICMP_cmd_offset)
                    If dest_address = "" Then
                        ICMP_cmd_offset = dest_offset + 2
                        Find_Network_And_Wildcard(acl_txt, dest_address, dest_wildcard, ICMP_cmd_offset)
                    End If
                End If

                If Add_Source_Wildcard Then
                    execute_cmd.Invalid_Input()
                    Exit Sub
                End If

                ' No list is current, so the list is found by name or created. A new list is
                ' appended, marked EXTENDED and made current so A_List refers to it for the
                ' duplicate check below.
                If temp_router.CurrentAcl Is Nothing Then
                    acl_num = Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, curr.cmds_with_case(2))
                    If acl_num = -1 Then
                        acl_num = temp_router.access_lists.Count
                        temp_router.access_lists.Add(New AccessList)
                        temp_router.access_lists(acl_num).AclRemark = "EXTENDED"
                        temp_router.CurrentAcl = temp_router.access_lists(temp_router.access_lists.Count - 1)
                        A_List = temp_router.CurrentAcl
                    End If
                    temp_router.access_lists(acl_num).AclName = curr.cmds_with_case(2)
                Else
                    acl_num = temp_router.access_lists.IndexOf(temp_router.CurrentAcl)
                    temp_router.access_lists(acl_num).AclRemark = "EXTENDED"
                End If
                New_Line = New AccessListEntry
                ' This permit test is case-insensitive on the first letter. The display text below
                ' checks for a lower-case "d" instead.
                If LCase(Left(curr.cmds(source_offset), 1)) = "p" Then
                    New_Line.PermitOrDeny = "PERMIT"
                Else
                    New_Line.PermitOrDeny = "DENY"
                End If

                New_Line.SequenceNumber = orig_seq
                New_Line.SourceIp = source_address
                New_Line.SourceWildcard = source_wildcard
                New_Line.DestIp = dest_address
                New_Line.DestWildcard = dest_wildcard
                If Left(curr.cmds(source_offset), 1) = "d" Then
                    ' The padding lines the protocol up in the same column: "deny" plus three
                    ' spaces and "permit" plus one space are both seven characters.
                    Line = " deny   " + curr.cmds(source_offset + 1)
                Else
                    Line = " permit " + curr.cmds(source_offset + 1)
                End If

                Dim source_add, source_wild, dest_add, dest_wild As Integer

                ' The source occupies two tokens after the protocol, "host ADDR" or "ADDR
                ' WILDCARD", or just one token for "any".
                source_add = source_offset + 2
                source_wild = source_offset + 3
                If curr.foundcmds(source_add) = "host" Then
                    Line = Line + " host " + UCase(curr.cmds(source_wild))
                ElseIf curr.foundcmds(source_add) = "any" Then
                    Line = Line + " any"
                ElseIf curr.cmds(source_wild) = "255.255.255.255" Then
                    Line = Line + " any"
                ElseIf curr.cmds(source_wild) = "0.0.0.0" Then
                    Line = Line + " host " + UCase(curr.cmds(source_add))
                Else
                    Line = Line & " " & UCase(curr.cmds(source_add)) & " " & UCase(curr.cmds(source_wild))
                End If

                If curr.foundcmds(source_add) = "any" Then
                    dest_add = source_offset + 3
                    dest_wild = source_offset + 4
                Else
                    dest_add = source_offset + 4
                    dest_wild = source_offset + 5
                End If

                If curr.foundcmds(dest_add) = "host" Then
                    Line = Line + " host " + curr.cmds(dest_wild)
                ElseIf curr.foundcmds(dest_add) = "any" Then
                    Line = Line + " any"
                ElseIf curr.cmds(dest_wild) = "255.255.255.255" Then
                    Line = Line + " any"
                ElseIf curr.cmds(dest_wild) = "0.0.0.0" Then
                    Line = Line + " host " + curr.cmds(dest_add)
                Else
                    Line = Line & " " & curr.cmds(dest_add) & " " & curr.cmds(dest_wild)
                End If

                ' Trailing options such as "eq www" or "log" begin right after the destination.
                ' Continuing that example, the counter becomes 6.
                If curr.foundcmds(dest_add) = "any" Then
                    ICMP_Port_Counter = dest_wild
                Else
                    ICMP_Port_Counter = dest_wild + 1
                End If

                ' For TCP/UDP, the recognised service name is written back into cmds(dest_offset +
                ' 1), the slot the eq value was read from, so "eq 80" is stored as "eq www".
                If Not String.IsNullOrEmpty(Code) Then
                    If Code_Text = "TCP" OrElse Code_Text = "UDP" Then
                        curr.cmds(dest_offset + 1) = LCase(Code)
                    End If
                End If

                ' Appends at most five trailing tokens and skips empty ones.
                For item = ICMP_Port_Counter To ICMP_Port_Counter + 4
                    If Not String.IsNullOrEmpty(curr.cmds(item)) Then
                        Line = Line + " " + curr.cmds(item)
                    End If
                Next

                New_Line.FullList = Trim(Line)
                ' Range entries record only their bounds. Protocol and EqProtocol are set only for
                ' non-range lines.
                If a_port_set Then
                    New_Line.IsPortRange = True
                    New_Line.RangeBeginProtocol = Port_Start
                    New_Line.RangeEndProtocol = Port_Stop
                Else
                    New_Line.EqProtocol = Code
                    New_Line.Protocol = Code_Text
                End If
                ' Logging is on whenever "log" appears anywhere in the command text, in any letter
                ' case.
                If InStr(1, LCase(curr.full_cmd), "log") Then
                    New_Line.Logging = True
                End If
                ' A line whose rebuilt text equals an existing entry is silently ignored.
                If A_List.Entries IsNot Nothing Then
                    For X = 0 To A_List.Entries.Count - 1
                        If New_Line.FullList = A_List.Entries(X).FullList Then Exit Sub
                    Next
                End If
                temp_router.access_lists(acl_num).Entries.Add(New_Line)
                ' The router's lists are re-sorted after every add, so acl_num is not valid for
                ' use after this point.
                temp_router.access_lists.Sort()

                ' Clears the consumed tokens so later handlers see an empty command.
                For X = 1 To 12
                    curr.cmds(X) = ""
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds a permit/deny line to the switch's current MAC access list, or removes an entry or
        ''' list for "no" forms. It accepts only "any" or "host MAC" for both source and
        ''' destination, and the entry is always appended with a sequence number 10 above the
        ''' highest.
        ''' </summary>
        Public Sub Parse_MAC_Extended_Access_List(ByRef curr As curr_type)

            Dim X As Integer
            Dim Added_Line As AccessListEntry

            Dim test_command As String

            Dim acl_txt() As String = New String(12) {}

            Dim acl_num As Int16

            Dim add_wildcard As Boolean
            Dim source_mac As String
            Dim dest_mac As String

            If DemoMode And Book_Mode And Book_Publisher = 2 Then Exit Sub

            For X = 1 To 12
                acl_txt(X) = curr.cmds(X)
            Next

            If curr.foundcmds(1) = "exit" Then
                temp_router.mode = GlobMode
                temp_router.curr_prompt = prompts(GlobMode)
                Exit Sub
            ElseIf curr.foundcmds(1) = "end" Then
                temp_router.mode = PrivMode
                temp_router.curr_prompt = prompts(PrivMode)
                Exit Sub
            Else
                If curr.a_NO_command Then
                    ' When tokens 3 and 4 are both empty, the named MAC list is deleted outright.
                    If curr.cmds(3) = "" And curr.cmds(4) = "" Then
                        X = Utilities.EntryQueries.FindIndexByName(temp_router.Switch.mac_access_lists, curr.cmds_with_case(2))
                        If X <> -1 Then
                            temp_router.Switch.mac_access_lists.RemoveAt(X)
                        End If
                    Else
                        'No sequence number given
                        If temp_router.Switch.Current_Mac_AcL_Number <> 0 Then
                            ' now loop through all acl entries, when we find a match, delete it and exit this function
                            For X = 0 To temp_router.Switch.mac_access_lists(temp_router.Switch.Current_Mac_AcL_Number).Entries.Count - 1
                                ' Strips "no " so the command compares against stored lines.
                                ' Repeating this on each pass has no further effect.
                                curr.full_cmd = Replace(curr.full_cmd, "no ", "")
                                ' The comparison ignores spaces. add_wildcard is reused here as
                                ' the "match found" flag, and X keeps the matching index.
                                If Replace(curr.full_cmd, " ", "") = Replace(temp_router.Switch.mac_access_lists(temp_router.Switch.Current_Mac_AcL_Number).Entries(X).FullList, " ", "") Then
                                    add_wildcard = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' Removes only the first matching entry, located by the index X left by
                        ' Exit For.
                        If add_wildcard Then
                            ' If the sequence number is not provided, then just remove the first entry found
                            temp_router.Switch.mac_access_lists(temp_router.Switch.Current_Mac_AcL_Number).Entries.Remove(temp_router.Switch.mac_access_lists(temp_router.Switch.Current_Mac_AcL_Number).Entries(X))
                        End If
                        Exit Sub

                    End If
                End If

                ' The flag starts True, meaning "reject". Only a fully recognised
                ' source/destination pair clears it.
                Dim Add_Destination_Wildcard As Boolean
                Add_Destination_Wildcard = True

                ' Accepted shapes are "any any", "any host M", "host M any" and "host M host N".
                ' test_command rebuilds each shape from the full keyword so the stored text is
                ' normalised.
                If curr.foundcmds(2) = "any" Then
                    source_mac = "any"
                    If curr.foundcmds(3) = "any" Then
                        dest_mac = "any"
                        Add_Destination_Wildcard = False
                        test_command = curr.foundcmds(1) & " any any"
                    ElseIf curr.foundcmds(3) = "host" Then
                        ' An invalid MAC address leaves the reject flag set, so the line ends as
                        ' invalid input.
                        If ip_routines.Is_Mac_Address_Valid(curr.cmds(4)) Then
                            dest_mac = curr.cmds(4)
                            test_command = curr.foundcmds(1) & " any host " & curr.cmds(4)
                            Add_Destination_Wildcard = False
                        End If
                    End If
                Else
                    If curr.foundcmds(2) = "host" Then
                        If ip_routines.Is_Mac_Address_Valid(curr.cmds(3)) Then
                            source_mac = curr.cmds(3)
                            If curr.foundcmds(4) = "any" Then
                                dest_mac = "any"
                                test_command = curr.foundcmds(1) & " host " & curr.cmds(3) & " any"
                                Add_Destination_Wildcard = False
                            ElseIf curr.foundcmds(4) = "host" Then
                                If ip_routines.Is_Mac_Address_Valid(curr.cmds(5)) Then
                                    dest_mac = curr.cmds(5)
                                    test_command = curr.foundcmds(1) & " host " & curr.cmds(3) & " host " & curr.cmds(5)
                                    Add_Destination_Wildcard = False
                                End If
                            End If
                        End If
                    End If
                End If

                If Add_Destination_Wildcard Then
                    execute_cmd.Invalid_Input()
                    Exit Sub
                Else
                    ' The target list is the one indexed by Current_Mac_AcL_Number, which must
                    ' already point at an existing MAC list.
                    acl_num = temp_router.Switch.Current_Mac_AcL_Number
                    temp_router.Switch.mac_access_lists(acl_num).AclRemark = "EXTENDED"

                    Added_Line = New AccessListEntry
                    ' Only the exact keyword "permit" gives PERMIT. Every other first token is
                    ' stored as DENY.
                    If curr.foundcmds(1) = "permit" Then
                        Added_Line.PermitOrDeny = "PERMIT"
                    Else
                        Added_Line.PermitOrDeny = "DENY"
                    End If

                    Added_Line.FullList = Trim(test_command)
                    Added_Line.DestIp = dest_mac
                    Added_Line.SourceIp = source_mac
                    temp_router.Switch.mac_access_lists(acl_num).AclRemark = "EXTENDED"
                    ' For example, if the highest existing sequence is 20, the new entry gets 30.
                    Added_Line.SequenceNumber = GetHighestAclSequence(temp_router.Switch.mac_access_lists(acl_num)) + 10
                    ' Entries are appended without a duplicate-text check and without re-sorting
                    ' the lists.
                    temp_router.Switch.mac_access_lists(acl_num).Entries.Add(Added_Line)
                    ' Clears the consumed tokens once the entry has been added.
                    For X = 1 To 12
                        curr.cmds(X) = ""
                    Next

                End If
            End If

        End Sub

    End Module
End Namespace
