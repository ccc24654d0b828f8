' Handles several interactive router console features: forward-deleting a character on the current
' line, building the NAT statistics and translation listings, applying NAT to outgoing packets,
' routing console text to telnet peers or the navigator window, a multi-step dialog that replaces
' RSA keys, and telnet session bookkeeping. State shared across calls lives in the private fields
' below. curr_backup is the cursor's offset from the end of the line, and the underscore fields
' carry the RSA dialog between keystrokes. Handle_Nat_Packet fills rlocal.NAT_Table, which
' Show_IP_NAt reads back, and most console output funnels through Update_Funky_Telnet.
Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Mirrors the edited line while Router.Function is "BANNER" and is trimmed in step with
    ''' curr.curr_line by Handle_Delete_Char.
    ''' </summary>
    Private Current_Line_For_Banner As String
    ''' <summary>
    ''' Count of characters the cursor sits back from the end of the current line; 0 means the
    ''' cursor is at the end. It is used both to splice out a character and to place the cursor.
    ''' </summary>
    Private curr_backup As Short
    ''' <summary>
    ''' Set after an invalid answer so that the re-entered RSA step does not reprint its explanatory
    ''' text.
    ''' </summary>
    Private _alreadyWarned As Boolean
    ''' <summary>
    ''' True while Continue_RSA_Key re-enters itself, which suppresses echoing the typed line a
    ''' second time.
    ''' </summary>
    Private _awaitingAnswer As Boolean
    ''' <summary>
    ''' Prompt kept at the front of txtin, so that typing and backspace can rebuild txtin as prompt
    ''' plus _inputBuffer.
    ''' </summary>
    Private _promptText As String
    Private _answer As String
    ''' <summary>
    ''' Gains the typed buffer and a comma on each "yes" answer; cleared when the dialog ends.
    ''' </summary>
    Private _keyNames As String
    ''' <summary>
    ''' RSA dialog step: 0 asks whether to replace the existing keys, 1 checks yes/no and asks for
    ''' the modulus, 2 checks the modulus; reaching 3 generates the keys.
    ''' </summary>
    Private _keyStep As Short
    ''' <summary>
    ''' Characters typed since the last Enter in the RSA dialog.
    ''' </summary>
    Private _inputBuffer As String
    Private _modulusBits As Short

    ''' <summary>
    ''' Forward delete: removes the character just after the cursor and keeps the cursor before the
    ''' same following text.
    ''' </summary>
    Sub Handle_Delete_Char()
        Dim n As Integer

        n = 0
        If Len(curr.curr_line(n)) > 0 Then
            Text1 = curr.curr_line(n)
            If curr_backup <> 0 Then
                ' Example: Text1 "abcde" with curr_backup 2 gives Left 3 "abc" plus Right 1 "e",
                ' so "d" is removed; curr_backup then drops to 1, leaving the cursor before "e".
                curr.curr_line(n) = Left(Text1, Len(Text1) - curr_backup) + Right(Text1, curr_backup - 1)
                Text1 = curr.curr_line(n)
                If Router.Function = "BANNER" Then
                    Current_Line_For_Banner = Left(Current_Line_For_Banner, Len(Current_Line_For_Banner) - curr_backup) + Right(Current_Line_For_Banner, curr_backup - 1)
                    Temp_Pass_Text = Left(Temp_Pass_Text, Len(Temp_Pass_Text) - curr_backup) + Right(Temp_Pass_Text, curr_backup - 1)
                End If
                curr_backup = curr_backup - 1
            End If
        End If

        ' Telnet peers get the whole rebuilt line, then ESC[nD moves their cursor left by
        ' curr_backup so it matches the local cursor.
        If Telnet_Session > 0 Or Router.Telnet_Source Then
            Update_Funky_Telnet(vbCrLf + Router.hostname & Router.curr_prompt & curr.curr_line(n), "LINE")
            If curr_backup > 0 Then
                Update_Funky_Telnet("" & Chr(27) + "[" & CStr(curr_backup) & "D", "LINE")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the text for "show ip nat" in either "statistics" or "translations" mode.
    ''' </summary>
    Function Show_IP_NAt(ByRef mode As String) As String
        Dim temp_in As String
        Dim temp_out As String
        Dim temp_string As String
        Dim Int_num As Integer
        Dim Int_num2 As Integer
        Dim int_num3 As Short
        Dim acl As Integer
        Dim port_text As String
        Dim inside_local_text As String
        Dim dyn_shown As Boolean

        ' Errors are swallowed; the loops over Router.nat rely on checking Err.Number 9 (subscript
        ' out of range) to stop.
        On Error Resume Next

        If mode = "statistics" Then
            ' Every NAT_Table entry is counted as both dynamic and extended, and none as static.
            temp_string = vbCrLf + "Total active translations: " + CStr(rlocal.NAT_Table_num_of) + " (0 static, " + CStr(rlocal.NAT_Table_num_of) + " dynamic; " + CStr(rlocal.NAT_Table_num_of) + " extended)" + vbCrLf
            ' If several interfaces carry the same NAT role, the last one in index order is the
            ' one reported.
            For Int_num = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Router.Interface(Int_num).nat = "INSIDE" Then
                    temp_in = Router.Interface(Int_num).interface_name_pretty
                End If
                If Router.Interface(Int_num).nat = "OUTSIDE" Then
                    temp_out = Router.Interface(Int_num).interface_name_pretty
                End If
            Next
            temp_string = temp_string + "Outside interfaces:  " + temp_out + vbCrLf
            temp_string = temp_string + "Inside interfaces:  " + temp_in + vbCrLf
            temp_string = temp_string + "Hits: 5  Misses: 5" + vbCrLf
            temp_string = temp_string + "Expired translations: 5" + vbCrLf
            temp_string = temp_string + "Dynamic mappings:" + vbCrLf
            temp_string = temp_string + "-- Inside Source" + vbCrLf
            For Int_num = 0 To UBound(Router.nat)
                If Err.Number = 9 Then
                    Exit For
                End If
                ' Only rules with a nonzero access-list number appear under the dynamic mappings.
                If Router.nat(Int_num).list_num Then
                    temp_string = temp_string + "Access list " + CStr(Router.nat(Int_num).list_num) + " interface " + Router.Interface(Router.nat(Int_num).interface_Num).interface_name_pretty + " refcount 0 " + vbCrLf
                End If
            Next

        ElseIf mode = "translations" Then
            temp_string = vbCrLf

            For Int_num = 0 To UBound(Router.nat)
                If Err.Number = "9" Then
                    Exit For
                End If
                ' The column header is added once for each Router.nat entry, not once per listing.
                temp_string = temp_string + "Pro  Inside global     Inside local      Outside local      Outside global" + vbCrLf
                If Router.nat(Int_num).Source = "STATIC" Then
                    temp_string = temp_string + "---  " + String.Format("{0,-17} ", Router.nat(Int_num).static_nat_ip) + String.Format("{0,-17} ", Router.nat(Int_num).static_ip) + "---                ---" + vbCrLf
                ElseIf Router.nat(Int_num).Source <> "" And Not dyn_shown Then
                    dyn_shown = True
                    For Int_num2 = 1 To rlocal.NAT_Table_num_of
                        ' An empty or icmp type gets five rows; any other type gets a single row
                        ' with an outside port of ":23".
                        If rlocal.NAT_Table(Int_num2).ip_type = "" Or rlocal.NAT_Table(Int_num2).ip_type = "icmp" Then
                            int_num3 = 5
                        Else
                            int_num3 = 1
                            port_text = ":23"
                        End If
                        For acl = 1 To int_num3
                            If rlocal.NAT_Table(Int_num2).ip_type = "" Then
                                ' An entry with an empty type is rewritten in the table as "icmp",
                                ' so later listings see that value.
                                rlocal.NAT_Table(Int_num2).ip_type = "icmp"
                            End If
                            ' For acl 1 to 5 the suffix runs ":9392" to ":9396". For icmp rows the
                            ' outside columns reuse the same suffix; for other types the single
                            ' row pairs ":9392" with ":23".
                            inside_local_text = ":939" + CStr(acl + 1)
                            If int_num3 = 5 Then
                                port_text = inside_local_text
                            End If
                            temp_string = temp_string + rlocal.NAT_Table(Int_num2).ip_type + String.Format(" {0,-17} ", rlocal.NAT_Table(Int_num2).inside_global + inside_local_text) + String.Format("{0,-17} ", rlocal.NAT_Table(Int_num2).inside_local + inside_local_text) + String.Format("{0,-18} ", rlocal.NAT_Table(Int_num2).outside_local + port_text) + String.Format("{0,-17} ", rlocal.NAT_Table(Int_num2).outside_global + port_text) + vbCrLf
                        Next
                        temp_string = temp_string + vbCrLf + vbCrLf

                    Next

                End If
            Next Int_num
        Else
            Throw New NotImplementedException("Unknown parameter 'mode'")
        End If
        Show_IP_NAt = temp_string
    End Function

    ''' <summary>
    ''' Translates pPacket's source address according to the first matching Router.nat rule and
    ''' records the flow in rlocal.NAT_Table. It returns True when translated, and because pPacket
    ''' is ByRef the caller sees the rewritten source address.
    ''' </summary>
    Friend Function Handle_Nat_Packet(ByRef pPacket As packet_type, ByRef int_num As Short) As Boolean
        Dim Nat_Num As Integer
        Dim Int_number As Integer
        Dim found As Boolean = False
        Dim nat_ip As String
        Dim dup As Boolean

        On Error Resume Next

        For Nat_Num = 0 To UBound(Router.nat)
            If Err.Number = 9 Then
                Exit For
            End If
            Handle_Nat_Packet = False
            ' Static rules match only on an exact source IP and take priority just by their
            ' position in Router.nat.
            If Router.nat(Nat_Num).Source = "STATIC" Then
                If pPacket.ip_source_address = Router.nat(Nat_Num).static_ip Then
                    nat_ip = Router.nat(Nat_Num).static_nat_ip
                    found = True
                    Exit For
                End If
            Else
                ' Dynamic rules first require the packet to pass the access list named by
                ' list_num.
                If Access_List_Allows_Packet_To_Be_Sent(pPacket, CStr(Router.nat(Nat_Num).list_num), AddressOf Various_Functions.Is_IP_Covered_In_Access_List) Then
                    If Router.nat(Nat_Num).Source = "LIST" Then
                        ' A LIST rule takes its address from the start_nat_ip of another rule with
                        ' the same pool_name. With several such rules the last one wins, and if
                        ' none exists the search still ends with found False.
                        For Int_number = 0 To UBound(Router.nat)
                            If Err.Number = "9" Then
                                Exit For
                            End If
                            If Router.nat(Nat_Num).List.pool_name = Router.nat(Int_number).List.pool_name And Nat_Num <> Int_number Then
                                nat_ip = Router.nat(Int_number).List.start_nat_ip
                                found = True
                            End If
                        Next
                        Exit For

                    ElseIf Router.nat(Nat_Num).Source = "INTERFACE" Then
                        ' An INTERFACE rule uses the address of interface int_num, the interface
                        ' the caller passes in.
                        nat_ip = Router.Interface(int_num).ip_Address
                        found = True
                        Exit For
                    End If
                End If

            End If
        Next
        If found = False Then
            Handle_Nat_Packet = False
            Exit Function
        End If


        ' An existing entry with the same global address, inside source and outside destination is
        ' reused; Exit For leaves Nat_Num at that slot.
        For Nat_Num = 1 To rlocal.NAT_Table_num_of
            If rlocal.NAT_Table(Nat_Num).inside_global = nat_ip Then
                If rlocal.NAT_Table(Nat_Num).inside_local = pPacket.ip_source_address And rlocal.NAT_Table(Nat_Num).outside_global = pPacket.ip_dest_address Then
                    dup = True
                    Exit For
                End If
            End If
        Next

        If dup = False And pPacket.ip_dest_address <> "224.0.0.5" And pPacket.ip_dest_address <> BroadcastAddress And pPacket.ip_dest_address <> "" Then
            ' The table holds at most 20 entries; when it is full, slot 1 is overwritten and the
            ' count stays at 20.
            If rlocal.NAT_Table_num_of = 20 Then
                Nat_Num = 1
            Else
                Nat_Num = rlocal.NAT_Table_num_of + 1
                rlocal.NAT_Table_num_of = CShort(Nat_Num)
            End If
        End If

        rlocal.NAT_Table(Nat_Num).inside_local = pPacket.ip_source_address
        rlocal.NAT_Table(Nat_Num).outside_global = pPacket.ip_dest_address
        rlocal.NAT_Table(Nat_Num).outside_local = pPacket.ip_dest_address
        If Left(pPacket.layer4_protocol, 4) = "PING" AndAlso Not pPacket.telnet.is_telnet Then
            rlocal.NAT_Table(Nat_Num).ip_type = "icmp"
        Else
            ' "tcp " keeps a trailing space so it is four characters wide like "icmp" in the
            ' Show_IP_NAt columns.
            rlocal.NAT_Table(Nat_Num).ip_type = "tcp "
        End If
        rlocal.NAT_Table(Nat_Num).inside_global = nat_ip
        pPacket.ip_source_address = nat_ip
        pPacket.nat_ip = nat_ip
        Handle_Nat_Packet = True
    End Function
    ''' <summary>
    ''' Logs a scripted sequence: a PRI is added, channels 0 to 22 go down, channel 23 comes up,
    ''' then line protocol on channels 0 to 22 goes down.
    ''' </summary>
    Sub Fake_PRI_Interface_UP()
        Dim Int_num As Integer
        Logger.LogNotice("%CSM-5-PRI:add ISDN at slot 0, unit 0, channel 23 with index 0")
        For Int_num = 0 To 22
            Logger.LogErrorFormat("%LINK-3-UPDOWN: Interface Serial0/0:{0}, changed state to down", Int_num)
        Next Int_num
        Logger.LogError("%LINK-3-UPDOWN: Interface Serial0/0:23, changed state to up")
        For Int_num = 0 To 22
            Logger.LogNoticeFormat("%LINEPROTO-5-UPDOWN: Line protocol on Interface Serial0/0:{0}, changed state to down", Int_num)
        Next Int_num
    End Sub
    ''' <summary>
    ''' Sends one piece of console text to where it must appear: the telnet source's input box, a
    ''' Winsock client or the navigator window. Session numbers above Num_Of_Telnet_Sessions are
    ''' ignored, and -1 selects the current Telnet_Session.
    ''' </summary>
    Sub Update_Funky_Telnet(ByRef Extra_Line As String, ByRef func As String, Optional ByRef pSessionNum As Integer = -1)
        Dim Int_Num As Integer
        Dim Temp_Line_To_Match As String
        Dim temp_in As String
        Dim session_num As Integer
        'i'm going to use this for a general function and not just for telnet!!
        If pSessionNum > Num_Of_Telnet_Sessions Then Exit Sub
        If pSessionNum <> -1 Then
            session_num = pSessionNum
        Else
            session_num = Telnet_Session
        End If
        ' When this router is the target of a telnet, the source router's input box mirrors the
        ' text with CR/LF and ESC bytes stripped.
        If Router.Telnet_Source Then
            temp_in = Replace(Extra_Line, vbCrLf, "")
            temp_in = Replace(temp_in, Chr(27), "")
            frmrouter(Router.Telnet_Source).Update_Txtin_for_TElnet(temp_in)
        End If

        If Pelranix_Telnet_Interface = True Then
            ' Text holding an escape sequence is sent raw, without the clear-line prefix.
            If InStr(1, Extra_Line, Chr(27)) Then
                frmMain2.Winsock1(session_num).SendData(Extra_Line)
                Exit Sub
            End If
            ' A socket in state 0 is closed, so nothing is sent.
            If frmMain2.Winsock1(session_num).State = 0 Then
                Exit Sub
            End If
            If Router.Telnet_Source Then

                If session_num > 0 Then
                    ' In advanced mode, ESC[2K clears the line and ESC[1A moves the cursor up
                    ' before the text is sent.
                    If Using_Advanced_Mode = True Then
                        frmMain2.Winsock1(session_num).SendData(Chr(27) + "[2K")
                        frmMain2.Winsock1(session_num).SendData(Chr(27) + "[1A")
                    End If
                    frmMain2.Winsock1(session_num).SendData(Extra_Line)
                    Exit Sub
                End If
            Else
                If session_num <= 0 Then Exit Sub
                If Using_Advanced_Mode = True Then
                    frmMain2.Winsock1(session_num).SendData(Chr(27) + "[2K")
                    frmMain2.Winsock1(session_num).SendData(Chr(27) + "[1A")
                End If
                frmMain2.Winsock1(session_num).SendData(Extra_Line)
                Exit Sub
            End If
            Exit Sub
        End If

        ' The navigator window shown is the telnet source router's when one exists, otherwise this
        ' router's own.
        If Router.Telnet_Source Then
            Int_Num = Router.Telnet_Source
        Else
            Int_Num = Router.my_router_number
        End If

        If InStr(1, Extra_Line, Chr(27)) Then
            frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(CShort(Int_Num), Extra_Line)
            Exit Sub
        End If


        If Using_Advanced_Mode = True Then
            ' Sends the same clear-line and cursor-up codes to the navigator, here without the ESC
            ' byte.
            frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(CShort(Int_Num), "[2K")
            frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(CShort(Int_Num), "[1A")
        End If

        Temp_Line_To_Match = Replace(Extra_Line, vbCrLf, "")
        ' Text equal to the current input box is tagged "PROMPT" (empty text is skipped); the
        ' setup wizard tags its lines "SETUPWIZ_CMDHIST".
        If Temp_Line_To_Match = txtin.Text Then
            If Temp_Line_To_Match <> "" Then
                frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(CShort(Int_Num), "PROMPT" + Extra_Line)
            End If
        Else
            If Router.Function = "SETUP-WIZARD" Then
                frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(CShort(Int_Num), "SETUPWIZ_CMDHIST" + Extra_Line)
            Else
                frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(CShort(Int_Num), Extra_Line)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Drives the RSA key replacement dialog one keystroke at a time. Enter (13) advances _keyStep,
    ''' and any other key edits _inputBuffer. Where a step re-enters itself, it does so with the
    ''' same key and then exits, so the shared tail below runs only once per Enter.
    ''' </summary>
    Sub Continue_RSA_Key(ByRef KeyAscii As Short)
        Dim Is_valid_int As Boolean

        If KeyAscii = 13 Then
            ' For telnet sessions the typed buffer is appended to the echoed prompt explicitly.
            If _awaitingAnswer = False Then
                If Telnet_Session > 0 Or Router.Telnet_Source Then
                    output_text(vbCrLf & txtin.Text & _inputBuffer)
                Else
                    output_text(vbCrLf & txtin.Text)
                End If
            End If

            Select Case _keyStep
                Case 0
                    ' With no keys defined, the yes/no question is skipped: answer "yes" and go
                    ' straight to step 1.
                    If Router.crypto.Key.rsa_key_count > 0 Then
                        _answer = ""
                        If _alreadyWarned = False Then
                            output_text(vbCrLf + "%You already have RSA keys defined named " + Router.crypto.Key.rsa_keys(1).key_name + ".")
                        End If
                        txtin.Text = "%Do you really want to replace them? [yes/no]: "
                        _promptText = txtin.Text
                    Else
                        _answer = "yes"
                        _keyStep = 1
                        _awaitingAnswer = True
                        Continue_RSA_Key(KeyAscii)
                        Exit Sub
                    End If
                Case 1
                    ' A preset _answer, such as "yes" from step 0 or step 2, takes priority over
                    ' what was typed.
                    If _answer = "" Then
                        _answer = Trim(LCase(_inputBuffer))
                    End If
                    ' Any other answer returns to step 0 with _alreadyWarned set, so only the
                    ' yes/no prompt is shown again, without the warning.
                    If _answer <> "yes" And _answer <> "no" Then
                        output_text(vbCrLf & "% Please answer 'yes' or 'no'.")
                        _keyStep = 0
                        _alreadyWarned = True
                        _awaitingAnswer = True
                        _answer = ""
                        Continue_RSA_Key(KeyAscii)
                        Exit Sub
                    End If
                    ' "no" abandons the dialog: clearing Router.Function and replaying Enter
                    ' through Parse_KeyStroke returns to the normal prompt.
                    If _answer = "no" Then
                        _keyNames = ""
                        _keyStep = 0
                        _inputBuffer = ""
                        Router.Function = ""
                        _answer = ""
                        Parse_KeyStroke(13)
                        Exit Sub


                    ElseIf _answer = "yes" Then
                        _keyNames = _keyNames + _inputBuffer + ","
                        If _alreadyWarned = False Then
                            output_text(vbCrLf & "The name for the keys will be: " & Router.hostname & "." & Router.ip_domain_name)
                            output_text(vbCrLf & "Choose the size of the key modulus in the range of 360 to 2048 for your")
                            output_text(vbCrLf & "  General Purpose Keys. Choosing a key modulus greater than 512 may take")
                            output_text(vbCrLf & "  a few minutes." + vbCrLf)
                        End If
                        txtin.Text = "How many bits in the modulus [512]: "
                        _promptText = txtin.Text
                    End If
                Case 2
                    ' An empty entry takes the default of 512.
                    If _inputBuffer = "" Then _inputBuffer = "512"
                    ' Entries are checked for magnitude below Short.MaxValue before CShort, so
                    ' "99999" fails here instead of overflowing; "4000" passes this check but
                    ' fails the 360 to 2048 range.
                    If IsNumeric(Trim(_inputBuffer)) AndAlso Math.Abs(CDbl(Trim(_inputBuffer))) < Short.MaxValue Then
                        _modulusBits = CShort(Trim(_inputBuffer))
                        If _modulusBits >= 360 And _modulusBits <= 2048 Then
                            Is_valid_int = True
                        End If
                    End If
                    ' An invalid modulus goes back to step 1 with "yes" preset; that step reprints
                    ' only the modulus prompt, and the tail then returns to step 2.
                    If Is_valid_int = False Then
                        output_text(vbCrLf & "% A decimal number between 360 and 2048.")
                        _keyStep = 1
                        _answer = "yes"
                        _alreadyWarned = True
                        _awaitingAnswer = True
                        Continue_RSA_Key(KeyAscii)
                        Exit Sub
                    End If

            End Select

            txtin.ScrollToEnd()
            _inputBuffer = ""
            ' Each accepted Enter moves to the next step and clears the per-step flags.
            _keyStep = _keyStep + 1
            _alreadyWarned = False
            _awaitingAnswer = False
            If Telnet_Session > 0 Or Router.Telnet_Source Then
                Update_Funky_Telnet("                                     " + vbCrLf, "LINE")
                Update_Funky_Telnet(txtin.Text + _inputBuffer, "LINE")
            End If
            ' After a valid modulus the old keys are discarded and two keys are generated: general
            ' purpose named hostname.domain, and encryption named with ".server" added.
            If _keyStep = 3 Then
                Router.crypto.Key.rsa_key_count = 0
                Router.crypto.Key.rsa_keys = Nothing
                cmds_crypto.Generate_RSA_Key(Router, _modulusBits, rsa_key_usage_enum.RSA_GENERAL_USE, Router.hostname & "." & Router.ip_domain_name)
                cmds_crypto.Generate_RSA_Key(Router, _modulusBits, rsa_key_usage_enum.RSA_ENCRYPTION, Router.hostname & "." & Router.ip_domain_name & ".server")
                Router.show_output = vbCrLf + "% Generating " + CStr(_modulusBits) + " bit RSA keys ...[OK]"
                Router.show_output_exist = True
                If Telnet_Session > 0 Or Router.Telnet_Source Then
                    Update_Funky_Telnet("", "LINE")
                End If
                _keyNames = ""
                _keyStep = 0
                _inputBuffer = ""
                _modulusBits = 0
                _answer = ""
                If Router.show_output_exist = True Then
                    Call output_text(Router.show_output)
                End If

                Router.Function = ""
                Parse_KeyStroke(13)

                ' The SSH notice is logged only when SSH version 2 was not already on.
                If Not Router.ip_ssh_version_2 Then
                    Logger.LogNoticeFormat("%SSH-5-Enabled: SSH 2.0 has been enabled")
                End If
                Router.ip_ssh_version_2 = True

            End If
            If Telnet_Session > 0 Or Router.Telnet_Source Then
                Update_Funky_Telnet(vbCrLf + txtin.Text, "LINE")
            End If

        Else
            If KeyAscii = 8 Then
                ' If the input box has been cut back to the prompt length or less, the prompt is
                ' restored and the buffer's last character dropped; otherwise only the buffer
                ' loses its last character.
                If Len(_promptText) >= Len(txtin.Text) Then
                    If Len(_inputBuffer) > 0 Then
                        _inputBuffer = _inputBuffer.Remove(_inputBuffer.Length - 1)
                    End If
                    txtin.Text = _promptText
                Else
                    _inputBuffer = Left(_inputBuffer, Len(_inputBuffer) - 1)
                End If


                txtin.Text = _promptText + _inputBuffer
            Else
                _inputBuffer = _inputBuffer + Chr(KeyAscii)
                txtin.Text = _promptText + _inputBuffer
            End If

            If Not (Telnet_Session > 0 Or Router.Telnet_Source <> 0) Then
                txtin.ScrollToEnd()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the 1-based interface index whose frame relay map lists dest_ip, or 0 when none
    ''' does. The search stops once a matching map entry has a non-empty DLCI.
    ''' </summary>
    Function Is_Ip_in_Frame_Map(ByRef dest_ip As String) As Short
        Dim Int_num As Integer
        Dim int_num2 As Integer

        Is_Ip_in_Frame_Map = 0
        For Int_num = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.Interface(Int_num).framerelay_map_num_of > 0 Then
                For int_num2 = 1 To Router.Interface(Int_num).framerelay_map_num_of
                    If dest_ip = Router.Interface(Int_num).framerelay_map(int_num2).ip Then
                        Is_Ip_in_Frame_Map = CShort(Int_num)
                        Exit For
                    End If
                Next
            End If
            ' After a match on this interface, int_num2 still indexes the matching map entry, so
            ' it is that entry's DLCI that is tested.
            If Is_Ip_in_Frame_Map And Router.Interface(Int_num).framerelay_map(int_num2).DLCI <> "" Then
                Exit Function
            End If
        Next
    End Function
    ''' <summary>
    ''' Makes this router the target of a telnet from router telnet_num; a mode of 0 starts in user
    ''' mode. Any pending password prompt or function is cleared before the exec banner is shown.
    ''' </summary>
    Sub Start_Telnet_Session(ByRef telnet_num As Short, Optional ByRef mode As Short = 0)
        Router.Telnet_Source = telnet_num
        If mode Then
            Router.mode = mode
            Router.curr_prompt = prompts(mode)
        Else
            Router.mode = UserMode
            Router.curr_prompt = prompts(UserMode)
        End If
        Router.getpass = GetPass_None
        Router.Function = ""
        If Not String.IsNullOrEmpty(Router.banner_exec) Then
            Call output_text(Router.banner_exec)
        End If

    End Sub
    Sub End_Telnet_Session(ByRef telnet_num As Short)
        Router.Telnet_Destination = 0
        Router.Telnet_Source = 0
    End Sub
    ''' <summary>
    ''' Places the caret curr_backup characters before the end, the same offset Handle_Delete_Char
    ''' keeps.
    ''' </summary>
    Sub Update_Txtin_for_TElnet(ByRef Caption As String)
        txtin.Text = Caption
        txtin.ScrollToEnd()

        txtin.SelectionStart = Len(Caption) - curr_backup

    End Sub
    ''' <summary>
    ''' Only lowers the count; the entry stays in the array, and the next Add_Telnet_Session writes
    ''' over that slot.
    ''' </summary>
    Sub Decrement_Telnet_Sessions()
        Router.Telnet_Sessions_Num_Of = Router.Telnet_Sessions_Num_Of - 1
    End Sub
    ''' <summary>
    ''' Adds the session at the next index; the count is raised first, so the array is used from
    ''' index 1 and each entry's number equals its index.
    ''' </summary>
    Sub Add_Telnet_Session(ByRef ipadd As String, ByRef hostname As String, ByRef sourceip As String, ByRef RouterNum As Short)
        Router.Telnet_Sessions_Num_Of = Router.Telnet_Sessions_Num_Of + 1
        Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).number = Router.Telnet_Sessions_Num_Of
        Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).ip = ipadd
        Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).hostname = hostname
        Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).source_ip = sourceip
        Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).router_num = RouterNum
    End Sub
    ''' <summary>
    ''' Returns the console to this router after a telnet ends, restoring the saved hostname, with
    ''' "Router" used when it is empty.
    ''' </summary>
    Sub Disconnect_TElnet_SEssion()
        Router.hostname = Router.hostname_good
        If Router.hostname = "" Then Router.hostname = "Router"
        ' The mode is set to privileged for every device, but pc devices show the user-mode
        ' prompt.
        Router.mode = PrivMode
        If Router.Device_Type <> "pc" Then
            Router.curr_prompt = prompts(PrivMode)
        Else
            Router.curr_prompt = prompts(UserMode)
        End If
        Router.Telnet_Source = 0
        Router.Telnet_Destination = 0
        Router.Function = ""
        txtin.Text = Router.hostname + Router.curr_prompt
        txtin.ScrollToEnd()
        Text1 = ""
        If Pelranix_Telnet_Interface = False Then
            frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(Router.my_router_number, "PROMPT" + vbCrLf + Router.hostname + Router.curr_prompt)
        End If


    End Sub
    ''' <summary>
    ''' Returns the IP of the last ARP entry on the given interface, or Nothing when no entry
    ''' matches.
    ''' </summary>
    Function Return_Arp_Entry(ByRef Int_number As Short) As String
        Dim Int_Num As Integer

        For Int_Num = 1 To rlocal.number_arp_entries
            If rlocal.arp_table(Int_Num).Interface = Int_number Then
                Return_Arp_Entry = rlocal.arp_table(Int_Num).ip_Address
            End If
        Next

    End Function


End Class
End Namespace
