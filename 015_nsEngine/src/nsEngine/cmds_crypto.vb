' Builds the text and table edits behind a simulated router's crypto (ISAKMP and IPsec) commands,
' plus the packet checks that decide whether traffic goes into a VPN. The show functions, the
' Clear/Add edits, Parse_Transforms and Build_Crypto_Config all work on the shared
' temp_router.crypto tables; the packet and key-generation routines take the router as a
' parameter. Every table is a 1-based array paired with a count field: additions grow the array
' with ReDim Preserve, and removals shift later entries down one slot, decrement the count, then
' shrink the array to match. The map edits act on maps(curr_map_index), so that index must be set
' before they are called.
Imports System.Text.RegularExpressions
Imports System.Math
Imports Utilities
Imports App.IpsecProfiles
Imports Forwarding
Imports Ipsec

Namespace nsEngine
Partial Module cmds_crypto

    ''' <summary>
    ''' Fills in authentication, DH group, hash and lifetime on the policy at curr_policy_index and
    ''' leaves encryption untouched; On Error Resume Next means an out-of-range index makes each
    ''' assignment fail silently instead of raising.
    ''' </summary>
    Function SetDefaultIsaKmpPolicies()
        'sets the default policies for isakmp
        On Error Resume Next
        temp_router.crypto.isakmp.policies(temp_router.crypto.isakmp.curr_policy_index).authentication = "pre-share" 'default used by cisco ios
        temp_router.crypto.isakmp.policies(temp_router.crypto.isakmp.curr_policy_index).group = 1 'default Diffe-Hellman (768) key group used by cisco ios
        temp_router.crypto.isakmp.policies(temp_router.crypto.isakmp.curr_policy_index).Hash = "md5" 'default policy for Hash algorithm used by cisco ios
        ' 86400 seconds is 24 hours; Build_Crypto_Config omits the lifetime line for this value
        ' and the group line for group 1, so these defaults never appear in the written config.
        temp_router.crypto.isakmp.policies(temp_router.crypto.isakmp.curr_policy_index).lifetime = 86400
    End Function

    ''' <summary>
    ''' Picks a show routine from tokens 3 and 4 (and 5 for the RSA key) of the parsed command; any
    ''' combination not listed leaves str empty, so an unknown subcommand prints nothing.
    ''' </summary>
    Function crypto_show(ByRef curr As curr_type) As String
        Dim str As String = String.Empty

        'crypto IPSEC sa
        'crypto IPSEC security-association lifetime
        'crypto IPSEC transform-set
        'crypto isakmp key
        'crypto isakmp policy
        'crypto isakmp sa
        'crypto key mypubkey rsa
        'crypto map " "
        Select Case curr.foundcmds(3)
            Case "ipsec"
                If curr.foundcmds(4) = "sa" Then
                    str = show_crypto_ipsec_sa()
                ElseIf curr.foundcmds(4) = "security-association-lifetime" Then
                    str = show_crypto_ipsec_sat()
                ElseIf curr.foundcmds(4) = "transform-set" Then
                    str = show_crypto_ipsec_ts()
                ElseIf curr.foundcmds(4) = "profile" Then
                    ' Only the profile branch passes the router explicitly and adds its own
                    ' leading line break; the other routines read temp_router directly and begin
                    ' their output with vbCrLf themselves.
                    str = vbCrLf + show_crypto_ipsec_profile(temp_router)
                End If
            Case "isakmp"
                If curr.foundcmds(4) = "key" Then
                    str = show_crypto_isakmp_key()
                ElseIf curr.foundcmds(4) = "policy" Then
                    str = show_crypto_isakmp_policy()
                ElseIf curr.foundcmds(4) = "sa" Then
                    str = show_crypto_isakmp_sa()
                End If
            Case "key"
                If curr.foundcmds(4) = "mypubkey" Then
                    If curr.foundcmds(5) = "rsa" Then
                        str = Show_RSA_Key()
                    End If
                End If
            ' Any token after "map" is ignored; every defined crypto map is listed.
            Case "map"
                str = show_crypto_map()
        End Select

        crypto_show = str
    End Function

    ''' <summary>
    ''' A zero lifetime field is treated as unset; defaults of 4608000 KB and 3600 s are written
    ''' back into the router, so running this show command changes stored state.
    ''' </summary>
    Function show_crypto_ipsec_sat() As String
        If temp_router.crypto.ipsec.sa_lifetime.kilobytes = Nothing Then
            temp_router.crypto.ipsec.sa_lifetime.kilobytes = 4608000
        End If
        If temp_router.crypto.ipsec.sa_lifetime.seconds = Nothing Then
            temp_router.crypto.ipsec.sa_lifetime.seconds = 3600
        End If
        ' Example: with both fields unset the line reads "Security association lifetime: 4608000
        ' kilobytes/3600 seconds".
        Dim outstr As String = vbCrLf + "Security association lifetime: "
        outstr = outstr & CStr(temp_router.crypto.ipsec.sa_lifetime.kilobytes) & " kilobytes/"
        outstr = outstr & CStr(temp_router.crypto.ipsec.sa_lifetime.seconds) & " seconds"
        show_crypto_ipsec_sat = outstr
    End Function

    ''' <summary>
    ''' Lists each transform set with its AH transform first, then the one or two ESP transforms,
    ''' each followed by a "will negotiate" line.
    ''' </summary>
    Function show_crypto_ipsec_ts() As String
        Dim i As Integer
        Dim str As String = String.Empty

        For i = 1 To temp_router.crypto.ipsec.num_of_tranform_sets
            str = str & vbCrLf & "Transform set " & temp_router.crypto.ipsec.transform_sets(i).Name & ": "
            If temp_router.crypto.ipsec.transform_sets(i).ah <> "" Then
                ' Parse_Transforms stores values such as "md5-hmac", which already end in "-hmac"
                ' and print as "{ ah-md5-hmac }"; a value without that suffix gets it appended so
                ' the output keeps the same shape.
                If temp_router.crypto.ipsec.transform_sets(i).ah.EndsWith("-hmac") Then
                    str = str & "{ ah-" & temp_router.crypto.ipsec.transform_sets(i).ah & " }"
                Else
                    str = str & "{ ah-" & temp_router.crypto.ipsec.transform_sets(i).ah & "-hmac }"
                End If
                ' The trailing three spaces indent an ESP block that follows on the same line;
                ' with no ESP, the entry ends with those spaces.
                str = str & vbCrLf & "   will negotiate = { Tunnel, }," & vbCrLf & "   "
            End If
            If temp_router.crypto.ipsec.transform_sets(i).esp(1) <> "" Then
                str = str & "{ esp-" & temp_router.crypto.ipsec.transform_sets(i).esp(1)
                If temp_router.crypto.ipsec.transform_sets(i).esp(2) <> "" Then str = str & " esp-" & temp_router.crypto.ipsec.transform_sets(i).esp(2)
                str = str & " }"
                str = str & vbCrLf & "   will negotiate = { Tunnel, }," & vbCrLf
            End If
        Next i
        show_crypto_ipsec_ts = str
    End Function

    Function show_crypto_isakmp_key() As String
        Dim i, j, k As Integer
        ' The header puts "Preshared Key" at column 22 (16 characters plus 6 spaces).
        Dim str As String = vbCrLf & "Hostname/Address      Preshared Key" & vbCrLf

        For i = 1 To temp_router.crypto.isakmp.num_of_keys
            str = str & temp_router.crypto.isakmp.Keys(i).Address & "     "
            j = 16 - Len(temp_router.crypto.isakmp.Keys(i).Address)
            For k = 0 To j
                str = str & " "
            Next k
            str = str & temp_router.crypto.isakmp.Keys(i).Key & vbCrLf
        Next i

        show_crypto_isakmp_key = str
    End Function

    Function show_crypto_isakmp_policy() As String
        Dim str As String
        Dim i As Integer

        ' Policies are listed only while ISAKMP is enabled.
        If temp_router.crypto.isakmp_enable = False Then
            show_crypto_isakmp_policy = vbCrLf & "ISAKMP is turned off"
            Exit Function
        End If

        str = vbCrLf & vbCrLf & "Global IKE Policy"
        ' With no configured policies only the built-in default suite is printed; otherwise every
        ' configured suite is printed first, followed by the same default suite.
        If temp_router.crypto.isakmp.num_of_policies = 0 Then
            str = str & vbCrLf & "Default Protection Suite"
            str = str & vbCrLf & "        encryption algorithm:   " & "DES - Data Encryption Standard (56 bit keys)."
            str = str & vbCrLf & "        hash algorithm:   " & "Secure Hash Standard"
            str = str & vbCrLf & "        authentication method:   " & "Rivest-Shamir-Adleman Signature"
            str = str & vbCrLf & "        Diffie-Hellman Group:   " & "#1 (768 bit)"
            str = str & vbCrLf & "        lifetime:   " & "86400 seconds, no volume limit"
        Else
            For i = 1 To temp_router.crypto.isakmp.num_of_policies
                str = str & vbCrLf & "Protection suite of priority " & CStr(temp_router.crypto.isakmp.policies(i).priority)
                str = str & vbCrLf & "        encryption algorithm:" & Space(4)
                ' Only "3des" and "des" are recognised; any other value leaves the encryption
                ' label with nothing after it.
                If temp_router.crypto.isakmp.policies(i).encryption = "3des" Then
                    str = str & "Three key triple DES"
                ElseIf temp_router.crypto.isakmp.policies(i).encryption = "des" Then
                    str = str & "DES - Data Encryption Standard (56 bit keys)."
                End If
                str = str & vbCrLf & "        hash algorithm:" & Space(10)
                ' Any hash other than "md5" prints as SHA.
                If temp_router.crypto.isakmp.policies(i).Hash = "md5" Then
                    str = str & "Message Digest 5"
                Else
                    str = str & "Secure Hash Standard"
                End If

                str = str & vbCrLf & "        authentication method:" & Space(3)
                ' The authentication line is fixed text and does not read the policy's
                ' authentication field.
                str = str & "Pre-Shared Key"
                str = str & vbCrLf & "        Diffie-Hellman Group:" & Space(4)
                ' Group 1 prints as 768-bit; every other group value prints as the 1024-bit group
                ' 2.
                If temp_router.crypto.isakmp.policies(i).group = 1 Then
                    str = str & "#1 (768 bit)"
                Else
                    str = str & "#2 (1024 bit)"
                End If
                str = str & vbCrLf & "        lifetime:" & Space(16)
                str = str & CStr(temp_router.crypto.isakmp.policies(i).lifetime) & " seconds, no volume limit"
            Next i

            'this is default
            str = str & vbCrLf & "Default Protection Suite"
            ' The Space() counts pad each label so that every value starts at the same column as
            ' in the configured suites above.
            str = str & vbCrLf & "        encryption algorithm:" & Space(4) & "DES - Data Encryption Standard (56 bit keys)."
            str = str & vbCrLf & "        hash algorithm:" & Space(10) & "Secure Hash Standard"
            str = str & vbCrLf & "        authentication method:" & Space(3) & "Rivest-Shamir-Adleman Signature"
            str = str & vbCrLf & "        Diffie-Hellman Group:" & Space(4) & "#1 (768 bit)"
            str = str & vbCrLf & "        lifetime:" & Space(16) & "86400 seconds, no volume limit"
        End If

        show_crypto_isakmp_policy = str
    End Function

    Function show_crypto_isakmp_sa() As String
        Dim i As Integer
        Dim str As String

        ' SAs are listed only while ISAKMP is enabled, even when num_of_sa is non-zero.
        If temp_router.crypto.isakmp_enable = False Then
            show_crypto_isakmp_sa = vbCrLf & "ISAKMP is turned off"
            Exit Function
        End If

        str = vbCrLf & "IPv4 Crypto ISAKMP SA" & vbCrLf
        str = str & "dst             src             state           conn-id status" & vbCrLf
        
        ' Each SA gives two rows, one per direction, with the endpoints swapped; the {n,-15}
        ' fields are left-aligned to 15 characters and conn-id is right-aligned to 7.
        For i = 1 To temp_router.crypto.num_of_sa
            'dst            src             state          conn-id status
            '10.10.10.2     10.10.10.1      QM_IDLE           1000 ACTIVE

            str = str & String.Format("{0,-15} {1,-15} {2,-15} {3,7} ACTIVE", temp_router.crypto.sa(i).remote_ident, temp_router.crypto.sa(i).local_ident, "QM_IDLE", 1000 + (i - 1) * 2) & vbCrLf

            ' Conn-ids are made up from the SA position: SA i gets 1000 + 2(i - 1) and 1001 + 2(i
            ' - 1), so the second SA shows 1002 and 1003.
            str = str & String.Format("{0,-15} {1,-15} {2,-15} {3,7} ACTIVE", temp_router.crypto.sa(i).local_ident, temp_router.crypto.sa(i).remote_ident, "QM_IDLE", 1001 + (i - 1) * 2) & vbCrLf
        Next i


        show_crypto_isakmp_sa = str
    End Function

    ''' <summary>
    ''' On Error Resume Next means an error (for example a peer or ACL index out of range) skips
    ''' only the failing statement, and the report keeps building from the next line.
    ''' </summary>
    Function show_crypto_map() As String

        On Error Resume Next
        Dim i, j, k2 As Integer
        Dim k As Short
        Dim acl_index As Short
        Dim current_peer_error As Boolean
        Dim missing_access_list As Boolean
        Dim outstr As String = String.Empty

        For k = 1 To temp_router.crypto.num_of_maps
            current_peer_error = False
            missing_access_list = False

            ' Unlike show_crypto_ipsec_sat, defaults are written only when both lifetime fields
            ' are zero; a single zero field is printed as 0.
            If temp_router.crypto.ipsec.sa_lifetime.kilobytes = Nothing And temp_router.crypto.ipsec.sa_lifetime.seconds = Nothing Then
                temp_router.crypto.ipsec.sa_lifetime.kilobytes = 4608000
                temp_router.crypto.ipsec.sa_lifetime.seconds = 3600
            End If

            outstr = outstr & vbCrLf

            'for string printout
            outstr = outstr & "Crypto Map " & Chr(34) & temp_router.crypto.maps(k).Tag & Chr(34) & " " & CStr(temp_router.crypto.maps(k).sequence_number) & " ipsec-isakmp"
            outstr = outstr & vbCrLf
            ' A blank entry at current_peer_index marks the map as having no usable peer.
            If temp_router.crypto.maps(k).peer(temp_router.crypto.maps(k).current_peer_index) = "" Then
                current_peer_error = True
            End If
            If temp_router.crypto.maps(k).match_address = "" Then
                missing_access_list = True
            End If
            ' A match_address that names no entry in access_lists counts as missing, just like an
            ' empty one.
            If EntryQueries.FindIndexByName(temp_router.access_lists, temp_router.crypto.maps(k).match_address) = -1 Then
                missing_access_list = True
            End If
            If current_peer_error Or missing_access_list Then
                outstr = outstr & "       " & "WARNING: This crypto map is in an incomplete state! " & vbCrLf
                outstr = outstr & "               " & "(missing peer or access-list definitions)" & vbCrLf
            End If

            If missing_access_list Then
                outstr = outstr & "       " & "No matching address list set."
                outstr = outstr & vbCrLf
            End If
            'Show peer only if its different from 0.0.0.0
            If current_peer_error Then
                ' With a current-peer error the peer list is left out entirely, even when other
                ' peers exist.
                outstr = outstr
            Else
                For j = 1 To temp_router.crypto.maps(k).num_of_peers
                    outstr = outstr & "       "
                    outstr = outstr & "Peer = " & temp_router.crypto.maps(k).peer(j)
                    outstr = outstr & vbCrLf
                Next j
            End If

            'for string printout
            If missing_access_list = False Then
                ' The lookup runs again here even though missing_access_list being False already
                ' proves it succeeded, so the -1 check below never fails on this path.
                acl_index = EntryQueries.FindIndexByName(temp_router.access_lists, temp_router.crypto.maps(k).match_address)
                outstr = outstr & "       "
                outstr = outstr & "Extended IP access list " & temp_router.crypto.maps(k).match_address
                If acl_index <> -1 Then
                    For j = 0 To temp_router.access_lists(acl_index).Entries.Count - 1
                        ' Only entries 0 to 8, the first nine, are printed, and entries whose text
                        ' is blank are skipped.
                        If j <= 8 Then
                            If Trim$(temp_router.access_lists(acl_index).Entries(j).FullList) <> "" Then
                                outstr = outstr & vbCrLf
                                outstr = outstr & "       "
                                outstr = outstr & "    access-list " & temp_router.access_lists(acl_index).AclName & " " & temp_router.access_lists(acl_index).Entries(j).FullList
                            End If
                        End If
                    Next j
                    outstr = outstr & vbCrLf
                End If
            End If

            outstr = outstr & "       "

            'for string printout
            If temp_router.crypto.maps(k).peer(temp_router.crypto.maps(k).current_peer_index) = "" Then
                outstr = outstr & "Current peer = 0.0.0.0"
            Else
                outstr = outstr & "Current peer = " & temp_router.crypto.maps(k).peer(temp_router.crypto.maps(k).current_peer_index)
            End If
            outstr = outstr & vbCrLf

            'for string printout
            outstr = outstr & "       "
            outstr = outstr & "Security association lifetime: " & CStr(temp_router.crypto.ipsec.sa_lifetime.kilobytes) & " kilobytes/"
            ' These values are set to their defaults at the top of the loop if both were zero.
            outstr = outstr & CStr(temp_router.crypto.ipsec.sa_lifetime.seconds) + " seconds"
            outstr = outstr & vbCrLf

            'for string printout
            outstr = outstr & "       "
            ' PFS is always reported as N; no map field is read for it.
            outstr = outstr & "PFS (Y / N): N"
            outstr = outstr & vbCrLf

            'for string printout
            outstr = outstr & "       "
            outstr = outstr & "Transform sets={ " & temp_router.crypto.maps(k).transform_set.Name
            ' The comma is added only after a non-empty name, so a map without a transform set
            ' prints "{  }".
            If Not String.IsNullOrEmpty(temp_router.crypto.maps(k).transform_set.Name) Then
                outstr = outstr & ","
            End If
            outstr = outstr & " }"
            outstr = outstr & vbCrLf

            'for string printout
            outstr = outstr & "       "
            ' Walks every interface's list of crypto map names and prints the interface when that
            ' name equals this map's Tag.
            outstr = outstr & "Interfaces using crypto map " & temp_router.crypto.maps(k).Tag & ":"
            outstr = outstr & vbCrLf
            For i = 1 To temp_router.number_of_interfaces
                For j = 1 To temp_router.interface(i).num_of_crypto_maps
                    For k2 = 1 To temp_router.crypto.num_of_maps
                        ' The k2 = k test limits the check to the map being printed, so the inner
                        ' loop only confirms that its tag matches; two map entries sharing a tag
                        ' each list the same interfaces.
                        If k2 = k AndAlso temp_router.crypto.maps(k2).Tag = temp_router.interface(i).crypto_map(j) Then
                            outstr = outstr & "       "
                            outstr = outstr & "    " & temp_router.interface(i).interface_name_pretty & vbCrLf
                        End If
                    Next k2
                Next j
            Next i
        Next k

        show_crypto_map = outstr

    End Function

    ''' <summary>
    ''' The name is compared with the case-preserved token cmds_with_case(4), so the match is
    ''' case-sensitive, while the error message echoes cmds(4).
    ''' </summary>
    Sub Clear_Transform_Set(ByRef curr As curr_type)
        'This procedure removes a crypto transform set
        '   by shifting the array by 1

        Dim i As Integer
        Dim j As Integer
        Dim found As Boolean
        Dim index As Short
        ' The loop does not stop at a match, so if two sets share a name the last one is removed.
        For i = 1 To temp_router.crypto.ipsec.num_of_tranform_sets
            If curr.cmds_with_case(4) = temp_router.crypto.ipsec.transform_sets(i).Name Then
                found = True
                index = i
            End If
        Next i
        If found = False Then
            temp_router.show_output = vbCrLf & "Could not find crypto transform set " & curr.cmds(4)
            temp_router.show_output_exist = True
        Else
            'generate event that transform set is deleted
            '   remove transform set from interfaces
            frmrouter(temp_router.my_router_number).OnTransformSetRemoved(New TransformSetEventArgs(temp_router.crypto.ipsec.transform_sets(index)))

            'shift the transform set back
            For j = index To temp_router.crypto.ipsec.num_of_tranform_sets - 1
                ' Shifting overwrites slot index with its successor; the old last slot is dropped
                ' by the ReDim below, keeping the array's upper bound equal to the count.
                temp_router.crypto.ipsec.transform_sets(j) = temp_router.crypto.ipsec.transform_sets(j + 1)
            Next j

            'decrement the number of transform sets by 1
            temp_router.crypto.ipsec.num_of_tranform_sets = temp_router.crypto.ipsec.num_of_tranform_sets - 1
            ' ReDim Preserve sets the upper bound to the new count, so slot 0 stays unused and
            ' slots 1 to count hold data; with a count of 0 only slot 0 remains.
            ReDim Preserve temp_router.crypto.ipsec.transform_sets(temp_router.crypto.ipsec.num_of_tranform_sets)
        End If
    End Sub

    Sub Clear_Isakmp_Key(ByRef curr As curr_type)
        'This procedure removes a key from the table
        '   by shifting the array by 1
        'crypto isakmp key <string> address <address> <mask>
        Dim i As Integer
        Dim j As Integer
        Dim found As Boolean
        Dim index As Short
        For i = 1 To temp_router.crypto.isakmp.num_of_keys
            ' An empty seventh token matches any mask, so giving only the address removes a key
            ' whatever its mask.
            If curr.cmds(6) = temp_router.crypto.isakmp.Keys(i).Address And (curr.cmds(7) = temp_router.crypto.isakmp.Keys(i).Mask Or curr.cmds(7) = "") Then
                found = True
                index = i
            End If
        Next i
        If found = False Then
            ' The message echoes token 6, the address that was searched for.
            temp_router.show_output = vbCrLf & "ISAKMP: no key for address " & curr.cmds(6)
            temp_router.show_output_exist = True
        Else
            'shift the keys back
            For j = index To temp_router.crypto.isakmp.num_of_keys - 1
                ' Same shift-and-shrink scheme as Clear_Transform_Set; a match in the last slot
                ' needs no shift.
                temp_router.crypto.isakmp.Keys(j) = temp_router.crypto.isakmp.Keys(j + 1)
            Next j

            'decrement the number of keys by 1
            temp_router.crypto.isakmp.num_of_keys = temp_router.crypto.isakmp.num_of_keys - 1
            ReDim Preserve temp_router.crypto.isakmp.Keys(temp_router.crypto.isakmp.num_of_keys)
        End If
    End Sub

    ''' <summary>
    ''' Removes the peer named in token 3 from the current map; the GoTo leaves the search at the
    ''' first match, so only one copy of a duplicated peer is removed.
    ''' </summary>
    Sub Clear_Crypto_Map_Peer(ByRef curr As curr_type)
        With temp_router.crypto.maps(temp_router.crypto.curr_map_index)
            Dim found As Boolean
            Dim index As Short
            Dim i, j As Integer
            For i = 1 To .num_of_peers
                If curr.cmds(3) = .peer(i) Then
                    found = True
                    index = i
                    GoTo not_found
                End If
            Next i
not_found:
            If found = False Then
                ' On a failed search the message is set but show_output_exist is left as it was.
                temp_router.show_output = "No such peer " & Chr(34) & curr.cmds(3) & Chr(34) & " to remove."
                GoTo abort_peer_remove
            End If
            For j = index To .num_of_peers - 1
                ' Example: peers [A, B, C] with B removed become [A, C] with num_of_peers 2.
                .peer(j) = .peer(j + 1)
            Next j

            .num_of_peers = .num_of_peers - 1
            ReDim Preserve .peer(.num_of_peers)
abort_peer_remove:
        End With
    End Sub

    ''' <summary>
    ''' Blanks the map's transform-set fields one by one; the global transform_sets table is not
    ''' changed.
    ''' </summary>
    Sub Clear_Crypto_Map_TS()
        'clears the transform set,
        With temp_router.crypto.maps(temp_router.crypto.curr_map_index)
            .transform_set.Name = ""
            .transform_set.ah = ""
            .transform_set.esp(1) = ""
            .transform_set.esp(2) = ""
        End With
    End Sub

    ''' <summary>
    ''' Adds the peer in token 3 to the current map unless it is already listed, in which case the
    ''' existing slot is rewritten with the same value.
    ''' </summary>
    Sub Add_Crypto_Map_Peer(ByRef curr As curr_type)
        With temp_router.crypto.maps(temp_router.crypto.curr_map_index)
            Dim found As Boolean
            Dim index As Short
            Dim i As Integer
            For i = 1 To .num_of_peers
                If curr.cmds(3) = .peer(i) Then
                    found = True
                    index = i
                    GoTo not_found
                End If
            Next i
not_found:
            If found = False Then
                .num_of_peers = .num_of_peers + 1
                ' The array grows to the new count so that the new peer lands in the last slot,
                ' num_of_peers.
                ReDim Preserve .peer(.num_of_peers)
                index = .num_of_peers
            End If
            .peer(index) = curr.cmds(3)
            ' Every call resets the current peer to the first in the list, so adding B to [A]
            ' gives [A, B] with A still current.
            .current_peer_index = 1
        End With
    End Sub

    ''' <summary>
    ''' Finds the named transform set (case-sensitive, first match) and stores it in the current
    ''' map's transform_set field; if none is found the map is left unchanged and an error is shown.
    ''' </summary>
    Sub Add_Crypto_Map_TS(ByRef curr As curr_type)
        With temp_router.crypto.maps(temp_router.crypto.curr_map_index)
            Dim found As Boolean
            Dim index As Short
            Dim i As Integer
            For i = 1 To temp_router.crypto.ipsec.num_of_tranform_sets
                If curr.cmds_with_case(3) = temp_router.crypto.ipsec.transform_sets(i).Name Then
                    found = True
                    index = i
                    GoTo not_found
                End If
            Next i
not_found:
            If found = True Then
                .transform_set = temp_router.crypto.ipsec.transform_sets(index)
            Else
                temp_router.show_output = vbCrLf & "Error: transform set with tag " & Chr(34) & curr.cmds_with_case(3) & Chr(34) & " does not exist."
                temp_router.show_output_exist = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the packet should be encrypted: either its addresses match an entry of the
    ''' ACL named by a crypto map on the arriving interface, or it is a GRE packet for a tunnel
    ''' interface that has an ISAKMP profile. Any exception is logged and the function returns
    ''' False.
    ''' </summary>
    Function Packet_Start_VPN(ByRef router As router_type, ByRef packet As packet_type, ByRef current_interface As Short) As Boolean
        Try
            'CHECK IF CRYPTO APPLICABLE TO THIS PACKET
            'check if any points match any acl with a crypto map applied
            Dim list_matches_packet As Boolean = False
            Dim matching_acl As AccessList
            Dim crypto_map_found As Boolean = False
            Dim crypto_index As Short = Nothing

            Dim j As Integer
            Dim i As Integer
            Dim l As Integer
            For j = 0 To router.access_lists.Count - 1
                ' crypto_map_found is reset to False for each map that does not match and Exit For
                ' leaves only the l loop, so after all interface entries the flag reflects only
                ' the last crypto map name on the interface; crypto_index keeps the last map that
                ' did match.
                For i = 1 To router.interface(current_interface).num_of_crypto_maps
                    For l = 1 To router.crypto.num_of_maps
                        If router.interface(current_interface).crypto_map(i) = router.crypto.maps(l).Tag Then
                            'This interface is assigned to a cryptomap, the acl assigned to the crypto map is checked against the packet
                            crypto_map_found = True
                            crypto_index = l
                            Exit For
                        End If
                        crypto_map_found = False
                    Next l
                Next i
                'if we find that there is a crypto map agains this interface
                'check to see if the assigned acl is the same as the matching acl on the crypto map
                '       crypto_index was set above
                If crypto_map_found = True Then
                    ' The outer loop runs over every ACL and the later match overwrites
                    ' matching_acl, so if two ACLs share the map's ACL name the last one is used.
                    If router.access_lists(j).AclName = router.crypto.maps(crypto_index).match_address Then
                        'if the two match, we find that the router should inspect this packet
                        matching_acl = router.access_lists(j)
                        list_matches_packet = True
                    End If
                End If
            Next j

            If list_matches_packet Then
                For l = 0 To matching_acl.Entries.Count - 1
                    ' Both the source and destination must fall inside one ACL entry under its
                    ' wildcard; the entry's permit or deny action is not consulted.
                    If Is_IP_Covered_In_Access_List(packet.ip_source_address, matching_acl.Entries(l).SourceIp, matching_acl.Entries(l).SourceWildcard) AndAlso Is_IP_Covered_In_Access_List(packet.ip_dest_address, matching_acl.Entries(l).DestIp, matching_acl.Entries(l).DestWildcard) Then
                        Packet_Start_VPN = True
                        Exit For
                    End If
                Next l
            End If

            'if packet is a GRE packet, check the tunnel interface to see if traffic needs to be encrypted
            If (Not Packet_Start_VPN) AndAlso (packet.layer4_protocol = "GRE") Then
                ' For GRE the inner GRE header key and the outer source address pick the tunnel
                ' interface; a tunnel without an ISAKMP profile leaves the result False.
                Dim greIPPacket As DataPacket = CType(packet.protocolPacket, DataPacket)
                Dim greHead As TunnelPacket = CType(greIPPacket.Data, TunnelPacket)
                Dim intf As IpsecTunnel = Various_Functions.FindTunnelInterfaceByKeyAndAddress(router.interface, CInt(greHead.Key), greIPPacket.Source.ToString)
                Packet_Start_VPN = intf IsNot Nothing AndAlso intf.IsakmpProfile IsNot Nothing
            End If
        Catch ex As Exception
            NetSimLogError("cmds_crypto::Packet_Start_VPN()", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns the position l within the interface's crypto_map name list, not an index into
    ''' router.crypto.maps; it stays 0 when nothing matches.
    ''' </summary>
    Function Find_Matching_Crypto_Map(ByRef router As router_type, ByRef packet As packet_type, ByRef interface_Num As Short) As Short
        Dim i, l, j As Integer
        Dim k As Short

        For i = 0 To router.access_lists.Count - 1
            For l = 1 To router.interface(interface_Num).num_of_crypto_maps
                'check each crypto map applied to the interface with the matching access list
                For j = 1 To router.crypto.num_of_maps
                    If router.interface(interface_Num).crypto_map(l) = router.crypto.maps(j).Tag Then
                        ' If no map tag matches, k keeps its value from the previous pass (0 on
                        ' the first), so the comparison below uses that map.
                        k = j
                        Exit For
                    End If
                Next j

                ' Exit For leaves only the l loop, so later ACLs can overwrite the result and the
                ' last matching ACL decides the returned position.
                If router.access_lists(i).AclName = router.crypto.maps(k).match_address Then
                    Find_Matching_Crypto_Map = l
                    Exit For
                End If
            Next l
        Next i

    End Function

    ''' <summary>
    ''' Returns the number of the first local interface whose IP equals any peer of the packet's
    ''' crypto map, trying peers in order, or -1 if none does.
    ''' </summary>
    Function Verify_VPN_Peer(ByRef router As router_type, ByRef packet As packet_type) As Short
        Dim i, j As Integer
        For i = 1 To packet.crypto.map.num_of_peers
            For j = 1 To router.number_of_interfaces
                If router.interface(j).ip_Address = packet.crypto.map.peer(i) Then
                    'keep in mind that this function returns the interface number, not the peer's index
                    GoTo found_vpn_interface
                End If
            Next j
        Next i

        Verify_VPN_Peer = -1
        Exit Function
found_vpn_interface:
        ' The GoTo leaves both loops with j still pointing at the matching interface.
        Verify_VPN_Peer = j
    End Function

    ''' <summary>
    ''' Writes the crypto section of the running config in a fixed order (ISAKMP state, policies,
    ''' keys, SA lifetime, transform sets, profiles, maps), separating blocks with "!" and leaving
    ''' out values equal to their defaults; on an exception the error is logged and the text built
    ''' so far is returned.
    ''' </summary>
    Function Build_Crypto_Config(ByRef router As router_type) As String
        Dim str As String = Nothing
        Dim i, j As Integer

        Try
            str = "!" & vbCrLf

            If router.crypto.isakmp_enable = False Then
                ' Only the disabled state is written; an enabled ISAKMP produces no line.
                str = str & "no crypto isakmp enable" & vbCrLf
                str = str & "!" & vbCrLf
            End If

            'isakmp policy
            For i = 1 To router.crypto.isakmp.num_of_policies
                str = str & "crypto isakmp policy " & CStr(router.crypto.isakmp.policies(i).priority) & vbCrLf
                If router.crypto.isakmp.policies(i).encryption <> "" Then
                    str = str & " encryption " & router.crypto.isakmp.policies(i).encryption & vbCrLf
                End If

                If router.crypto.isakmp.policies(i).authentication <> "" Then
                    str = str & " authentication " & router.crypto.isakmp.policies(i).authentication & vbCrLf
                End If

                If router.crypto.isakmp.policies(i).Hash <> "" Then
                    str = str & " hash " & router.crypto.isakmp.policies(i).Hash & vbCrLf
                End If

                ' Group 1 and a lifetime of 86400 match SetDefaultIsaKmpPolicies, so they are left
                ' out.
                If router.crypto.isakmp.policies(i).group <> 1 Then
                    str = str & " group " & CStr(router.crypto.isakmp.policies(i).group) & vbCrLf
                End If

                If router.crypto.isakmp.policies(i).lifetime <> 86400 Then
                    str = str & " lifetime " & CStr(router.crypto.isakmp.policies(i).lifetime) & vbCrLf
                End If

                str = str & "!" & vbCrLf
            Next i

            'isakmp key
            For i = 1 To router.crypto.isakmp.num_of_keys
                str = str & "crypto isakmp key " & router.crypto.isakmp.Keys(i).Key & " address " & router.crypto.isakmp.Keys(i).Address
                If router.crypto.isakmp.Keys(i).Mask <> "255.255.255.255" Then
                    str = str & " " & router.crypto.isakmp.Keys(i).Mask
                End If
                str = str & vbCrLf
                str = str & "!" & vbCrLf
            Next i

            'ipsec (0 is unset, as in show_crypto_ipsec_sat, and means the default)
            If router.crypto.ipsec.sa_lifetime.kilobytes <> 4608000 AndAlso router.crypto.ipsec.sa_lifetime.kilobytes <> 0 Then
                ' The two lifetime lines are independent; a lifetime at its default prints
                ' nothing, yet the "!" below is always written.
                str = str & "crypto ipsec security-association lifetime kilobytes " & CStr(router.crypto.ipsec.sa_lifetime.kilobytes) & vbCrLf
            End If
            If router.crypto.ipsec.sa_lifetime.seconds <> 3600 AndAlso router.crypto.ipsec.sa_lifetime.seconds <> 0 Then
                str = str & "crypto ipsec security-association lifetime seconds " & CStr(router.crypto.ipsec.sa_lifetime.seconds) & vbCrLf
            End If
            str = str & "!" & vbCrLf

            'transform sets
            For i = 1 To router.crypto.ipsec.num_of_tranform_sets
                ' The "ah-" and "esp-" prefixes are added back to the stored algorithm names, so
                ' "md5-hmac" becomes "ah-md5-hmac" as typed in the command.
                str = str & "crypto ipsec transform-set " & router.crypto.ipsec.transform_sets(i).Name
                If router.crypto.ipsec.transform_sets(i).ah <> "" Then str = str & " ah-" & router.crypto.ipsec.transform_sets(i).ah
                If router.crypto.ipsec.transform_sets(i).esp(1) <> "" Then str = str & " esp-" & router.crypto.ipsec.transform_sets(i).esp(1)
                If router.crypto.ipsec.transform_sets(i).esp(2) <> "" Then str = str & " esp-" & router.crypto.ipsec.transform_sets(i).esp(2)
                str = str & vbCrLf
                str = str & "!" & vbCrLf
            Next i

            'ipsec profiles
            If router.crypto.ipsec.profiles IsNot Nothing Then
                For Each profile As IpsecProfile In router.crypto.ipsec.profiles
                    ' Profile text comes from IpsecConfigWriter.BuildConfig; a Nothing profiles
                    ' list simply skips this block.
                    str = str & IpsecConfigWriter.BuildConfig(profile)
                    str = str & "!" & vbCrLf
                Next
            End If

            'crypto map
            For i = 1 To router.crypto.num_of_maps
                ' Each map's heading carries its tag and sequence number; description, transform
                ' set and match address are written only when non-empty, while every peer gets its
                ' own "set peer" line.
                str = str & "crypto map " & router.crypto.maps(i).Tag & " " & CStr(router.crypto.maps(i).sequence_number) & " ipsec-isakmp" & vbCrLf
                With router.crypto.maps(i)
                    If .Description <> "" Then
                        str = str & " description " & .Description & vbCrLf
                    End If
                    For j = 1 To .num_of_peers
                        str = str & " set peer " & .peer(j) & vbCrLf
                    Next j

                    If .transform_set.Name <> "" Then
                        str = str & " set transform-set " & .transform_set.Name & vbCrLf
                    End If
                    If .match_address <> "" Then
                        str = str & " match address " & .match_address & vbCrLf
                    End If
                    str = str & "!" & vbCrLf
                End With
            Next i

            Build_Crypto_Config = str
        Catch ex As Exception
            NetSimLogError("cmds_crypto::Build_Crypto_Config()", ex.ToString)
            Build_Crypto_Config = str
        End Try
    End Function

    ''' <summary>
    ''' Reads tokens 5 to 7 of the current command into transform(1..3), rejects an ESP proposal
    ''' that has only an HMAC and no cipher by returning -1, and otherwise rewrites the ah and esp
    ''' fields of transform_sets(transform_index), which must already exist; on success the return
    ''' value is left at 0.
    ''' </summary>
    Function Parse_Transforms(ByRef transform_index As Short) As Short
        'To add a cipher algorithm:
        '       crypto ipsec transform-set <string> ah-[md5-hmac | sha-hmac] esp-[3des | des] esp-[md5-hmac | sha-hmac]
        Dim transform(3) As transform_type
        Dim i As Integer
        Dim found_first_esp As Boolean

        For i = 5 To 7
            If Left(curr.foundcmds(i), 3) = "esp" Then
                ' Token i goes into transform(i - 4), so tokens 5, 6 and 7 fill slots 1, 2 and 3;
                ' slot 0 is unused.
                transform(i - 4).Protocol = "esp"
                ' "3des" is tested before "des" because "des" is a substring of "3des"; "esp-3des"
                ' would otherwise be read as des.
                If InStr(1, curr.foundcmds(i), "3des", CompareMethod.Text) Then
                    transform(i - 4).algorithm = "3des"
                ElseIf InStr(1, curr.foundcmds(i), "des", CompareMethod.Text) Then
                    transform(i - 4).algorithm = "des"
                ElseIf InStr(1, curr.foundcmds(i), "md5-hmac", CompareMethod.Text) Then
                    transform(i - 4).algorithm = "md5-hmac"
                ElseIf InStr(1, curr.foundcmds(i), "sha-hmac", CompareMethod.Text) Then
                    transform(i - 4).algorithm = "sha-hmac"
                End If
            ElseIf Left(curr.foundcmds(i), 2) = "ah" Then
                transform(i - 4).Protocol = "ah"
                If InStr(1, curr.foundcmds(i), "md5-hmac", CompareMethod.Text) Then
                    transform(i - 4).algorithm = "md5-hmac"
                ElseIf InStr(1, curr.foundcmds(i), "sha-hmac", CompareMethod.Text) Then
                    transform(i - 4).algorithm = "sha-hmac"
                End If
            End If
        Next i

        'error check - to see whether the esp has a cipher
        'first check if there are any esp's that are missing the cipher.
        If transform(1).Protocol = "esp" Then
            ' The ElseIf chain examines only the first slot that holds ESP: if that slot is an
            ' HMAC and neither other slot is ESP, there is no cipher. "esp-md5-hmac" alone fails,
            ' while "esp-des esp-md5-hmac" passes.
            If (transform(1).algorithm = "md5-hmac" Or transform(1).algorithm = "sha-hmac") Then
                If (transform(2).Protocol <> "esp") And (transform(3).Protocol <> "esp") Then
                    temp_router.show_output = vbCrLf & "Proposal with ESP is missing cipher"
                    temp_router.show_output_exist = True
                    Parse_Transforms = -1
                    Exit Function
                End If
            End If
        ElseIf transform(2).Protocol = "esp" Then
            If (transform(2).algorithm = "md5-hmac" Or transform(2).algorithm = "sha-hmac") Then
                If (transform(1).Protocol <> "esp") And (transform(3).Protocol <> "esp") Then
                    temp_router.show_output = vbCrLf & "Proposal with ESP is missing cipher"
                    temp_router.show_output_exist = True
                    Parse_Transforms = -1
                    Exit Function
                End If
            End If
        ElseIf transform(3).Protocol = "esp" Then
            If (transform(3).algorithm = "md5-hmac" Or transform(3).algorithm = "sha-hmac") Then
                If (transform(1).Protocol <> "esp") And (transform(2).Protocol <> "esp") Then
                    temp_router.show_output = vbCrLf & "Proposal with ESP is missing cipher"
                    temp_router.show_output_exist = True
                    Parse_Transforms = -1
                    Exit Function
                End If
            End If
        End If

        'Set transform sets with transforms
        temp_router.crypto.ipsec.transform_sets(transform_index).esp(1) = ""
        ' All three fields are cleared first so that nothing from the previous definition of this
        ' set survives.
        temp_router.crypto.ipsec.transform_sets(transform_index).esp(2) = ""
        temp_router.crypto.ipsec.transform_sets(transform_index).ah = ""
        For i = 1 To 3
            If transform(i).Protocol = "esp" Then
                If found_first_esp = False Then
                    ' The first ESP found goes to esp(1) and any later one to esp(2), so "esp-des
                    ' esp-sha-hmac" gives esp(1) = "des", esp(2) = "sha-hmac"; a third ESP would
                    ' overwrite esp(2), and the last AH token wins.
                    temp_router.crypto.ipsec.transform_sets(transform_index).esp(1) = transform(i).algorithm
                    found_first_esp = True
                Else
                    temp_router.crypto.ipsec.transform_sets(transform_index).esp(2) = transform(i).algorithm
                End If
            ElseIf transform(i).Protocol = "ah" Then
                temp_router.crypto.ipsec.transform_sets(transform_index).ah = transform(i).algorithm
            End If
        Next i
    End Function

    Sub Generate_RSA_Key(ByRef router As router_type, ByRef Key_Size As Short, ByRef key_usage As rsa_key_usage_enum, ByRef key_name As String)
        'key size can be 512, 768, 1024, 1536, and 2048.

        Dim num_of_keys_to_generate As Short
        ' Encryption keys get 31 data groups and all other usages 23, so Show_RSA_Key prints them
        ' as 4 and 3 lines respectively.
        If key_usage = rsa_key_usage_enum.RSA_ENCRYPTION Then
            num_of_keys_to_generate = 31
        Else
            num_of_keys_to_generate = 23
        End If

        router.crypto.Key.rsa_key_count = router.crypto.Key.rsa_key_count + 1
        ' Appends a new 1-based slot at the new count and fills in usage, name and size before
        ' building the data.
        ReDim Preserve router.crypto.Key.rsa_keys(router.crypto.Key.rsa_key_count)
        router.crypto.Key.rsa_keys(router.crypto.Key.rsa_key_count).rsa_key_usage = key_usage
        router.crypto.Key.rsa_keys(router.crypto.Key.rsa_key_count).key_name = key_name
        router.crypto.Key.rsa_keys(router.crypto.Key.rsa_key_count).key_size = Key_Size
        With router.crypto.Key.rsa_keys(router.crypto.Key.rsa_key_count)
            ' The escaped \U\T\C prints the letters UTC literally after a 12-hour local time; the
            ' value is stored as display text, not as a date.
            .time_generated = Date.Now.ToString("hh:mm:ss \U\T\C MMM dd yyyy")

            Dim i As Integer
            For i = 1 To num_of_keys_to_generate
                ' Each group is two Hex strings of CInt(Rand(63333, 5000)) followed by a space,
                ' which is the separator Show_RSA_Key splits on.
                .key_data = .key_data & Hex(CInt(Rand(63333, 5000))) & Hex(CInt(Rand(63333, 5000))) & " "
            Next i

            ' The final "0001" has no trailing space, so splitting yields exactly
            ' num_of_keys_to_generate + 1 sections.
            .key_data = .key_data & "0001"
        End With
    End Sub

    ''' <summary>
    ''' Prints every stored RSA key with its timestamp, name, usage and data; with no keys the
    ''' result is an empty string.
    ''' </summary>
    Function Show_RSA_Key() As String
        Dim num_of_lines As Short
        Dim i, j As Integer
        Dim key_sections() As String
        Dim output As String
        output = String.Empty

        For i = 1 To temp_router.crypto.Key.rsa_key_count
            output = output & vbCrLf & "% Key pair was generated at " & temp_router.crypto.Key.rsa_keys(i).time_generated & vbCrLf
            output = output & "Key name: " & temp_router.crypto.Key.rsa_keys(i).key_name & vbCrLf
            output = output & " Usage: "

            ' A usage value outside the three cases prints nothing after "Usage:", not even the
            ' line break.
            If temp_router.crypto.Key.rsa_keys(i).rsa_key_usage = rsa_key_usage_enum.RSA_GENERAL_USE Then
                output = output & "General Purpose Key" & vbCrLf
            ElseIf temp_router.crypto.Key.rsa_keys(i).rsa_key_usage = rsa_key_usage_enum.RSA_ENCRYPTION Then
                output = output & "Encryption Key" & vbCrLf
            ElseIf temp_router.crypto.Key.rsa_keys(i).rsa_key_usage = rsa_key_usage_enum.RSA_SIGNATURE Then
                output = output & "Signaure Key" & vbCrLf
            End If

            output = output & " Key is not exportable." & vbCrLf
            output = output & " Key Data:" & vbCrLf
            key_sections = Split(temp_router.crypto.Key.rsa_keys(i).key_data, " ")
            output = output & "  "
            num_of_lines = 1
            For j = 0 To UBound(key_sections)
                ' num_of_lines starts at 1 and counts sections already placed, so a break comes
                ' after every eight; 32 sections (31 groups plus "0001") print as 4 lines and 24
                ' as 3.
                If num_of_lines > 8 Then
                    output = output & vbCrLf & "  "
                    num_of_lines = 1
                End If
                output = output & key_sections(j) & " "
                num_of_lines = num_of_lines + 1
            Next j
        Next i
        Show_RSA_Key = output
    End Function

End Module
End Namespace
