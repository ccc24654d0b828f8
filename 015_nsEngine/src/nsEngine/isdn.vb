' Produces the simulated router's ISDN and dialer show text and records dialer-list entries, all
' through the shared temp_router object. Isdn_Show takes the keyword typed after the show command
' and, for "status", stores the text from build_ISDN_Status in temp_router.show_output. Both text
' builders walk temp_router.interface from 1 to number_of_interfaces and act only on entries whose
' pretty name starts with "Bri". Created interfaces are stored after the physical ones and are
' reached by offset. Build_Dialer_Config relies on each physical BRI entry coming before its
' colon-named channel entries. Add_Dialer_List updates temp_router.dialer_list in place from the
' parsed command tokens.
Option Strict Off
Option Explicit On
Namespace nsEngine
Module IsdnCommands


    Public Sub Isdn_Show(ByRef curr As curr_type)

        Dim showKeyword As String


        ' Token 3 is trimmed and lower-cased, so " STATUS" still matches. An empty keyword, or any
        ' keyword other than "status", leaves show_output as it was.
        showKeyword = Trim$(LCase(curr.foundcmds(3)))

        'If any text has been entered after the "isdn" command then act upon it.

        If showKeyword <> "" Then

            Select Case showKeyword

                Case "status"

                    temp_router.show_output = build_ISDN_Status()

            End Select

        End If




    End Sub

    ''' <summary>
    ''' Returns the text typed as Object, though the value is always the String built here. Only the
    ''' switch types, BRI numbering and the layer status lines vary with router state.
    ''' </summary>
    Function build_ISDN_Status() As Object

        ' i is set by the dialer scan below to the index of the last created interface named
        ' "Dia..." and stays 0 if there is none.
        Dim i, j As Integer
        Dim num_of_dy_ints As Integer
        ' Counts the BRI headers printed so far, so interfaces are numbered BRI0, BRI1 and so on
        ' in list order.
        Dim number_of_bris As Short
        Dim front As String


        front = vbCrLf

        number_of_bris = 0


        ' An empty global switch type counts as not set, here and in the fallbacks below.
        If temp_router.Isdn_Switch_type = "" Then

            front = front & " **** No Global ISDN Switchtype currently defined ****" & vbCrLf

        Else

            front = front & "Global ISDN Switchtype = " & temp_router.Isdn_Switch_type & vbCrLf

        End If

        For j = 1 To temp_router.number_of_interfaces

            'Now add the rest of the entry.

            If Left(temp_router.interface(j).interface_name_pretty, 3) = "Bri" Then


                ' While a PRI is in use, every Bri-named entry is reported under the same
                ' Serial0/0:23 heading and the BRI counter does not advance.
                If temp_router.Using_Pri_Interface Then

                    front = front & "ISDN Serial0/0:23 interface" & vbCrLf

                Else

                    front = front & "ISDN BRI" & Trim$(number_of_bris) & " interface" & vbCrLf
                    number_of_bris = number_of_bris + 1

                End If

                ' The switch type falls back from the interface's own value to the global one,
                ' then to "none".
                front = front & "        dsl 0, interface ISDN Switchtype = "

                If temp_router.interface(j).isdn.Switch_Type <> "" Then

                    front = front & temp_router.interface(j).isdn.Switch_Type & vbCrLf

                ElseIf temp_router.Isdn_Switch_type <> "" Then

                    front = front & temp_router.Isdn_Switch_type & vbCrLf

                Else

                    front = front & "none" & vbCrLf

                End If

                front = front & "    Layer 1 Status:" & vbCrLf

                ' Layer 1 up gives ACTIVE with an established layer 2. Layer 1 down with any
                ' switch type set gives TESTING. Layer 1 down with no switch type gives
                ' DEACTIVATED.
                If temp_router.interface(j).layer1_isdn_state_up Then

                    front = front & "        ACTIVE" & vbCrLf
                    front = front & "    Layer 2 Status:" & vbCrLf
                    front = front & "        TEI = 64, Ces = 1, SAPI = 0, State = MULTIPLE_FRAME_ESTABLISHED" & vbCrLf
                    front = front & "        TEI 64, ces = 1, state = 8(established)" & vbCrLf
                    front = front & "            spid1 configured, no LDN, spid1 sent, spid1 valid" & vbCrLf

                ElseIf (temp_router.Isdn_Switch_type <> "") Or (temp_router.interface(j).isdn.Switch_Type <> "") Then

                    ' Under TESTING, a configured SPID1 shows layer 2 in state 5(init); without
                    ' one, layer 2 is shown as not activated.
                    If temp_router.interface(j).isdn.SPID1 <> "" Then

                        front = front & "        TESTING" & vbCrLf
                        front = front & "    Layer 2 Status:" & vbCrLf
                        front = front & "        TEI = 64, Ces = 1, SAPI = 0, State = MULTIPLE_FRAME_ESTABLISHED" & vbCrLf
                        front = front & "        TEI 64, ces = 1, state = 5(init)" & vbCrLf
                        front = front & "            spid1 configured, no LDN, spid1 sent, spid1 valid" & vbCrLf

                    Else

                        front = front & "        TESTING" & vbCrLf
                        front = front & "    Layer 2 Status:" & vbCrLf
                        front = front & "        Layer 2 NOT Activated" & vbCrLf

                    End If


                Else

                    front = front & "        DEACTIVATED" & vbCrLf
                    front = front & "    Layer 2 Status:" & vbCrLf
                    front = front & "        Layer 2 NOT Activated" & vbCrLf

                End If


                front = front & "    Layer 3 Status:" & vbCrLf

                ' Created interfaces sit at indices number_of_interfaces+1 onward. For example,
                ' with 4 physical and 2 created, indices 5 and 6 are checked, and i ends at the
                ' higher of them whose name starts with "Dia".
                For num_of_dy_ints = 1 To temp_router.number_of_Created_Interfaces

                    If Left(temp_router.interface(temp_router.number_of_interfaces + num_of_dy_ints).interface_name_pretty, 3) = "Dia" Then

                        'Found a dialer!!

                        i = temp_router.number_of_interfaces + num_of_dy_ints

                    End If

                Next num_of_dy_ints

                ' One call is reported if either this BRI or the chosen dialer has layer 3 up, so
                ' a single up dialer makes every BRI show 1 call.
                If (temp_router.interface(j).layer3_isdn_state_up) Or (temp_router.interface(i).layer3_isdn_state_up) Then

                    front = front & "        1 Active Layer 3 Call(s)" & vbCrLf

                Else

                    front = front & "        0 Active Layer 3 Call(s)" & vbCrLf

                End If


                front = front & "    Active dsl 0 CCBs = 0" & vbCrLf
                front = front & "    The Free Channel Mask:  0x80000003" & vbCrLf
                front = front & "    Number of L2 Discards = 0, L2 Session ID = 100" & vbCrLf
                front = front & "    Total Allocated ISDN CCBs = 0" & vbCrLf

            End If

            ' For an entry typed "BRI", j is raised by 2 here and then by 1 more at Next, so the
            ' two entries after it are never examined. For example, a BRI at 3 is followed by
            ' entry 6. The loop limit is fixed when the For starts.
            If temp_router.interface(j).interface_type = "BRI" Then

                j = j + 2

            End If


        Next j

        build_ISDN_Status = front

    End Function

    ''' <summary>
    ''' Prints a block for each Bri-named physical entry. A name without a colon gets a dial-string
    ''' table. A colon-named channel gets its dialer state, dial reason and peer, all taken from the
    ''' physical entry passed most recently before it.
    ''' </summary>
    Public Function Build_Dialer_Config(ByRef curr As curr_type) As String

        Dim Front As String
        Dim i As Integer

        ' Index of the most recent physical BRI. Colon-named entries read its layer states, IP
        ' address and dialer map, so it is 0 until a physical BRI has been passed.
        Dim con_int As Short


        Front = vbCrLf

        For i = 1 To temp_router.number_of_interfaces

            If Left(temp_router.interface(i).interface_name_pretty, 3) = "Bri" Then

                With temp_router.interface(i)

                    Front = Front & UCase(.interface_name_pretty) & " - dialer type = ISDN" & vbCrLf & vbCrLf

                    If InStr(1, .interface_name_pretty, ":") = 0 Then

                        'This is a physical dialer.

                        con_int = i

                        Front = Front & "Dial String      Successes   Failures    Last DNIS   Last status" & vbCrLf

                        ' The table row is printed only when a dialer map is selected, that is,
                        ' when the index is above 0.
                        If .current_dialer_map > 0 Then

                            ' The number is padded to 20 characters so the Successes column lines
                            ' up; for example, a 7-character number gets 13 spaces.
                            Front = Front & .dialer_map(.current_dialer_map).number

                            'First Spaces - Dial String
                            Front = Front & Space(20 - Len(.dialer_map(.current_dialer_map).number))


                            Front = Front & .isdn.success_count

                            'First Spaces - Successes
                            Front = Front & Space(12)

                            ' Failures is always printed as 0.
                            Front = Front & "0"

                            ' The Last DNIS column is left blank. A nonzero success count shows a
                            ' time of "00:00:" followed by the value from Rand(59, 10) and
                            ' "successful"; otherwise the status is "never".
                            If .isdn.success_count > 0 Then

                                Front = Front & Space(7) & "00:00:" & Rand(59, 10) & Space(5) & "successful"

                            Else

                                Front = Front & Space(7) & "never"

                            End If

                            Front = Front & vbCrLf

                        End If

                        Front = Front & "0 incoming call(s) have been screened." & vbCrLf
                        Front = Front & "0 incoming call(s) have been rejected." & vbCrLf & vbCrLf

                    Else

                        'This is a virtual interface.


                        Front = Front & "Idle timer (120 secs), Fast idle timer (20 secs)" & vbCrLf
                        Front = Front & "Wait for carrier (30 secs), Re-enable (15 secs)" & vbCrLf

                        Front = Front & "Dialer state is "

                        ' A shutdown channel shows "shutdown" first of all. Otherwise, physical
                        ' layer 1 down gives "idle". Layer 1 up gives "multilink member" only when
                        ' multilink and layer 3 are both up, and "data link layer up" in every
                        ' other case.
                        If Not (.shutdown_state) Then

                            If temp_router.interface(con_int).layer1_isdn_state_up Then

                                If temp_router.interface(con_int).ppp_multilink And temp_router.interface(con_int).layer3_isdn_state_up Then

                                    Front = Front & "multilink member" & vbCrLf


                                Else

                                    Front = Front & "data link layer up" & vbCrLf

                                End If

                            Else

                                Front = Front & "idle" & vbCrLf

                            End If

                        Else

                            Front = Front & "shutdown" & vbCrLf

                        End If


                        ' Dial reason and peer appear only while the physical layer 3 is up.
                        ' Channel ":1" reports an ip reason with the physical address as source
                        ' and the current dialer map's IP as destination. Other channels report an
                        ' overload reason only when multilink is on. Every such channel shows the
                        ' current dialer map's number as the peer.
                        If (temp_router.interface(con_int).layer3_isdn_state_up) Then

                            'Uses a dialer number.

                            If Right(.interface_name_pretty, 2) = ":1" Then


                                Front = Front & "Dial reason: "
                                Front = Front & "ip (s=" & temp_router.interface(con_int).ip_Address & ", d=" & temp_router.interface(con_int).dialer_map(temp_router.interface(con_int).current_dialer_map).ip & ")" & vbCrLf

                            ElseIf temp_router.interface(con_int).ppp_multilink Then

                                Front = Front & "Dial reason: "
                                Front = Front & "Multilink bundle overloaded" & vbCrLf

                            End If


                            Front = Front & "Connected to " & temp_router.interface(con_int).dialer_map(temp_router.interface(con_int).current_dialer_map).number & vbCrLf

                        End If

                        Front = Front & vbCrLf

                    End If

                End With


            End If

        Next i

        Build_Dialer_Config = Front

    End Function

    ''' <summary>
    ''' Creates or overwrites the dialer_list entry whose number equals token 2. For example,
    ''' "dialer-list 1 protocol ip list 101" first sets deny, because "list" does not start with
    ''' "p". It then stores "101" as List and switches the entry to permit.
    ''' </summary>
    Public Sub Add_Dialer_List(ByRef curr As curr_type)


        Dim already_found As Boolean

        Dim num, a As Short


        ' A linear search by list number; a match reuses its slot, so repeating a command for the
        ' same number overwrites that entry rather than adding one.
        For a = 1 To temp_router.dialer_list_number_of

            If temp_router.dialer_list(a).dialer_number = curr.cmds(2) Then

                'found.
                already_found = True
                num = a
                Exit For

            End If

        Next a

        ' A new list goes at dialer_list_number_of + 1, so entries fill from index 1 upward with
        ' no gaps.
        If Not (already_found) Then

            temp_router.dialer_list_number_of = temp_router.dialer_list_number_of + 1
            num = temp_router.dialer_list_number_of

        End If

        temp_router.dialer_list(num).dialer_number = curr.cmds(2)
        ' The protocol comes from foundcmds, while the list number and the permit/deny word come
        ' from cmds.
        temp_router.dialer_list(num).Protocol = curr.foundcmds(4)

        ' Only the first letter is tested: any word starting with "p" gives permit, and every
        ' other word gives deny unless overridden below.
        If Left(curr.cmds(5), 1) = "p" Then

            temp_router.dialer_list(num).permit_deny = "permit"

        Else

            temp_router.dialer_list(num).permit_deny = "deny"

        End If

        ' With the list keyword, the entry always becomes permit and stores token 6 as the ACL.
        ' Other forms never clear List, so a reused entry keeps any earlier ACL.
        If curr.foundcmds(5) = "list" Then

            'We need to add the specific ACL to the dialer list.

            temp_router.dialer_list(num).List = curr.cmds(6)
            temp_router.dialer_list(num).permit_deny = "permit"

        End If

    End Sub


End Module
End Namespace
