' Handles one keystroke typed at a simulated device console. It edits the command line held in
' Text1, runs finished lines, and redraws the prompt in txtin and the output in txtout. Control
' first checks the telnet escape and forwards keys to a telnet destination. Modal states (paused
' output, password entry, waiting for Return, RSA key) may then consume the key. Otherwise the
' line is edited by key code, and Enter hands the line to Prepare_to_Parse, cparse and
' execute_cmd. Router.Function is a shared string that carries multi-step states between
' keystrokes and also names follow-up actions that run after the key is handled; curr_backup holds
' the cursor's distance from the end of Text1, and curr is per-session parse state saved back into
' tmp_curr at the end.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace nsEngine
Partial Public Class clsDocument
    Implements AddressPools.IAddressPoolSource

    ''' <summary>
    ''' KeyAscii is ByRef and is rewritten here. It becomes a space after the telnet escape, 0 where
    ''' a modal state or the banner consumes the key, and 0 at the end of a full pass, so a caller
    ''' that reads it back sees the value left by this method.
    ''' </summary>
    Public Sub Parse_KeyStroke(ByRef KeyAscii As Short)
        Dim ambiguous As Boolean
        Dim isauthorizationlocal As Boolean
        Dim handled As Boolean
        Dim loginisgood As Boolean
        Dim myPrivilege_level As Short

        ' With On Error Resume Next a runtime error in any statement below is skipped and
        ' execution goes on with the next statement, so a failing call can leave state partly
        ' updated instead of aborting the keystroke.
        On Error Resume Next
        Dim prefix_length As Integer
        Dim i As Integer
        Dim s As String
        Dim execute_end_time As Double
        Dim parse_end_time As Double
        Dim prompt_length As Integer
        Dim commands_header As String
        Dim temps As String
        Dim old_mode As Integer
        Dim parse_start_time As Double
        Dim saved_text As String
        Dim stripped_text As String
        Dim ok As Boolean

        ' Key code 30 arms the escape flag. When the very next key is X or x (120 or 88) the
        ' telnet session is torn down; any other key disarms the flag in the Else branch, so the
        ' two keys must arrive back to back.
        If KeyAscii = 30 Then
            pause_telnet_ctrl_shift_6 = True
        ElseIf pause_telnet_ctrl_shift_6 And (KeyAscii = 120 Or KeyAscii = 88) Then  'X
            ' Without an active telnet destination the escape does nothing and the method returns
            ' before the X is handled any further.
            If Router.Telnet_Destination = 0 Then Return
            ' hostname_good holds the local hostname saved when a telnet login succeeded;
            ' restoring it, with Router as the fallback when it is empty, puts the local prompt
            ' back in privileged mode.
            Router.hostname = Router.hostname_good

            If Router.hostname = "" Then Router.hostname = "Router"

            Router.mode = PrivMode
            Router.curr_prompt = prompts(PrivMode)
            frmrouter(Router.Telnet_Destination).End_Telnet_Session(0)
            Router.Telnet_Source = 0
            Router.Telnet_Destination = 0
            Router.Function = ""
            ' The local prompt is redrawn and the typed line emptied. Replacing the key with a
            ' space keeps the X out of the line, and because the destination is now 0 that space
            ' then runs through the normal key handling below.
            UpdateInText(Router.hostname & Router.curr_prompt, True)
            Text1 = ""
            'clear the current line being typed in
            KeyAscii = Asc(" ")
            pause_telnet_ctrl_shift_6 = False
            'resumes a temporarily stopped screen
            Router.Paused_Text = False
        Else
            pause_telnet_ctrl_shift_6 = False
        End If
        ' While a telnet destination is set, every keystroke goes to that document's
        ' Parse_KeyStroke and nothing local happens. If the nested call ends the session and
        ' zeroes the destination, the local caret is put back curr_backup characters from the end
        ' of txtin.
        If Router.Telnet_Destination <> 0 Then
            Call frmrouter(Router.Telnet_Destination).Parse_KeyStroke(KeyAscii)
            If Router.Telnet_Destination = 0 Then txtin.SelectionStart = Len(txtin.Text) - curr_backup
            Exit Sub
        End If
        'this is used when a user is parsing commands from a different telnet
        'session than the current one the CLI is pointed towards

        If Num_Of_Telnet_Sessions > 0 Then If Loading_Router_config = False Then curr = tmp_curr(Telnet_Session)
        ' A yes/no prompt gets the key first but processing then continues, whereas an RSA key
        ' dialogue consumes the key and leaves.
        If Router.Function = "YES-NO" Then Handle_Yes_No_Prompts(KeyAscii)
        If Router.Function = "RSA-KEY" Then
            Continue_RSA_Key(KeyAscii)
            Exit Sub
        End If
        curr_keyascii = KeyAscii

        ' commands_header is printed in front of the help list only on Switch5000 devices, in the
        ' question-mark case.
        commands_header = vbCrLf & "Commands: " & vbCrLf & _
        "----------------------------------------------------------------------" & vbCrLf

        curr.router = Router.my_router_number
        'if loading config then display it on the screen
        If Loading_config = True Then Text1 = curr.curr_line(0)
        ' While output is paused, continue_pause consumes the key and the key is zeroed. The input
        ' line is rebuilt only once the pause has ended, with the wizard prompt during
        ' SETUP-WIZARD and the hostname prompt otherwise.
        If Router.Paused_Text = True Then
            continue_pause(KeyAscii)
            KeyAscii = 0
            If Router.Paused_Text = False Then
                'update the prompt on the screen
                If Router.Function = "SETUP-WIZARD" Then
                    txtin.Text = ConfigurationWizard.CurrentPrompt
                    txtout.ScrollToEnd()
                    'put the cursor back where it belongs.
                    txtin.SelectionStart = Len(txtin.Text) - curr_backup
                Else
                    txtin.Text = Router.hostname & Router.curr_prompt
                    txtout.ScrollToEnd()
                    'put the cursor back where it belongs.
                    txtin.SelectionStart = Len(txtin.Text) - curr_backup
                End If
            End If
            Exit Sub
        End If
        ' A non-zero getpass means a Username: or Password: prompt is active. password_handle
        ' takes the key, the key is zeroed so nothing reaches Text1, and the input line is
        ' mirrored to telnet before leaving.
        If (Router.getpass > 0) Then
            password_handle(KeyAscii)
            KeyAscii = 0
            Update_Funky_Telnet(vbCrLf & txtin.Text, "LINE", -1)
            Exit Sub
        End If

        ' WAITING-FOR-A-RETURN is the idle console before login: only Enter starts a session, and
        ' any other key is discarded in the Else branch below.
        If Router.Function = "WAITING-FOR-A-RETURN" Then
            If KeyAscii = 13 Then

                ' Router.banner is printed on Enter when it is set. In advanced mode it is printed
                ' only when Telnet_Session is non-zero or a telnet source is set.
                If Not Various_Functions.IsStringEmpty(Router.banner) Then
                    If Using_Advanced_Mode Then
                        If Telnet_Session > 0 Or Router.Telnet_Source <> 0 Then
                            output_text(vbCrLf & Router.banner)
                        End If
                    Else
                        output_text(vbCrLf & Router.banner)
                    End If
                End If

                ' Without aaa new-model, login local asks for a username (GetPass_Username). A console
                ' password with login asks for a password (GetPass_Console). Otherwise only the exec
                ' banner is shown.
                If Router.aaa.new_model = False Then
                    If Router.login_local = True Then
                        If Using_Advanced_Mode = False Then output_text(vbCrLf & Router.banner_login)

                        If Telnet_Session > 0 Or Router.Telnet_Source <> 0 Then

                            If Using_Advanced_Mode Then output_text(vbCrLf & Router.banner_login)

                        End If
                        Router.curr_prompt = "Username:"
                        Router.getpass = GetPass_Username
                    Else
                        If Router.console_password <> "" AndAlso Router.console_login = True Then

                            If Not String.IsNullOrEmpty(Router.banner_login) = True Then
                                If Using_Advanced_Mode Then
                                    Update_Funky_Telnet(vbCrLf & Router.banner_login, "OUTPUT", -1)
                                Else
                                    output_text(vbCrLf & Router.banner_login)
                                End If
                            End If
                            Router.curr_prompt = "Password:"
                            Router.getpass = GetPass_Console
                            Router.Function = "Enable-Password"
                        Else
                            If Not String.IsNullOrEmpty(Router.banner_exec) Then
                                output_text(Router.banner_exec)
                            End If

                        End If
                    End If

                Else

                    ' With aaa new-model the login method comes from the console's authentication
                    ' list, falling back to the list named default when none is configured.
                    If Router.console_authentication_list = "" Then
                        s = "default"
                    Else
                        s = Router.console_authentication_list
                    End If

                    ' Entries 1 to 6 are scanned for a login entry with that list name. Method 1
                    ' of enable gives a Password: prompt and local gives a Username: prompt. The
                    ' loop does not stop at a match, so a later matching entry overrides an
                    ' earlier one.
                    For i = 1 To 6
                        If Router.aaa.authentication(i).auth_mode = "login" Then
                            If Router.aaa.authentication(i).auth_list = s Then
                                If Router.aaa.authentication(i).login_method(1) = "enable" Then
                                    Router.aaa.current_authentication = Router.aaa.authentication(i)
                                    Router.curr_prompt = "Password:"
                                    Router.getpass = GetPass_Console
                                    Router.Function = "Enable-Password"
                                ElseIf Router.aaa.authentication(i).login_method(1) = "local" Then
                                    Router.aaa.current_authentication = Router.aaa.authentication(i)
                                    Router.curr_prompt = "Username:"
                                    Router.getpass = GetPass_Username
                                    Router.login_local = True

                                ElseIf Router.aaa.authentication(i).login_method(1) = "tacacs+" Then
                                End If

                            End If
                        End If

                    Next i
                End If

                ' Function is cleared after the login prompt is chosen. KeyAscii is still 13, so
                ' this Enter also runs through the Enter case of the Select below.
                Router.Function = ""
                ' With no Username: or Password: prompt the new exec starts in user mode.
                If Router.getpass = GetPass_None Then
                    Router.mode = UserMode
                    Router.curr_prompt = prompts(UserMode)
                End If

            Else
                ' Any key other than Enter redraws an empty input line, empties Text1 and is
                ' zeroed before leaving, so nothing can be typed while waiting.
                UpdateInText("", False)
                Text1 = ""
                'prevents entry of invalid characters!
                KeyAscii = 0
                Exit Sub
            End If
        End If

        ' temps is the prompt echoed in front of the line in history and output. On a Password:
        ' prompt the hostname is left out, so the echo shows only Password:.
        temps = Router.hostname & Router.curr_prompt
        If Router.curr_prompt = "Password:" Then temps = "Password:"

        ' In the cases below, curr_backup counts how many characters the cursor sits left of the
        ' end of Text1, so 0 means the cursor is at the end. In telnet sessions the remote cursor
        ' is moved with the ANSI sequences ESC [ n D (left) and ESC [ n C (right).
        Select Case KeyAscii


            ' Ctrl-A moves to the start by setting curr_backup to the line length and moving the
            ' telnet cursor left by the gap. For example, Text1 show ip (7 characters) with
            ' curr_backup 2 sends ESC[5D and leaves curr_backup at 7.
            Case 1 'ctrl-a

                i = curr_backup
                curr_backup = Len(Text1)

                If Telnet_Session > 0 Then
                    i = Len(Text1) - i
                    Update_Funky_Telnet(Chr(27) & "[" & i & "D", "LINE", -1)

                End If


            ' Ctrl-E moves the telnet cursor right by curr_backup and then sets curr_backup to 0,
            ' which is the end of the line.
            Case 5 'ctrl-e

                If Telnet_Session > 0 Then
                    Update_Funky_Telnet(Chr(27) & "[" & curr_backup & "C", "LINE", -1)

                End If
                curr_backup = 0
            ' Ctrl-B raises curr_backup by one but never past Len(Text1). ok marks that the cursor
            ' was already at the start, and in that case no escape is sent to telnet.
            Case 2 ' ctrl-b 'move backward one char


                i = curr_backup
                i = i + 1
                If i > Len(Text1) Then
                    i = Len(Text1)
                    ok = True
                Else
                    ok = False
                End If

                curr_backup = i
                If Telnet_Session > 0 And ok = False Then Update_Funky_Telnet(Chr(27) & "[1D", "LINE", -1)

            ' Ctrl-F lowers curr_backup by one but not below 0. At the end of the line ok is set
            ' and no escape is sent.
            Case 6 'ctrl-f' move forward on char

                i = curr_backup
                i = i - 1
                If i < 0 Then
                    i = 0
                    ok = True
                Else
                    ok = False
                End If

                curr_backup = i
                If Telnet_Session > 0 And ok = False Then Update_Funky_Telnet(Chr(27) & "[1C", "LINE", -1)


            ' Ctrl-N steps temp_pointer toward newer entries, down to -1, where the text saved in
            ' temp_text is restored. Config history is used above PrivMode and exec history
            ' otherwise.
            Case 14 'control_N

                Router.history.temp_pointer = Router.history.temp_pointer - 1
                If Router.history.temp_pointer < -1 Then Router.history.temp_pointer = -1

                If Router.mode > PrivMode Then
                    i = System.Math.Abs(Router.history.config_pointer - Router.history.temp_pointer) + 1
                    Text1 = Router.history.config_mode(i)
                Else
                    i = System.Math.Abs(Router.history.exec_pointer - Router.history.temp_pointer) + 1
                    Text1 = Router.history.exec_mode(i)
                End If
                If Router.history.temp_pointer = -1 Then Text1 = Router.history.temp_text

            ' Ctrl-P steps temp_pointer back in history, capped at 9 and at the number of stored
            ' commands. The entry index is the absolute value of pointer minus temp_pointer, plus
            ' 1. With exec_pointer 3, a temp_pointer of 1 gives entry 3 (the latest command) and a
            ' temp_pointer of 2 gives entry 2.
            Case 16 'control_p
                Router.history.temp_pointer = Router.history.temp_pointer + 1

                If Router.history.temp_pointer > 9 Then Router.history.temp_pointer = 9
                If Router.mode > PrivMode Then
                    If Router.history.temp_pointer > Router.history.config_pointer Then Router.history.temp_pointer = Router.history.config_pointer
                    i = System.Math.Abs(Router.history.config_pointer - Router.history.temp_pointer) + 1
                    Text1 = Router.history.config_mode(i)
                Else
                    If Router.history.temp_pointer > Router.history.exec_pointer Then Router.history.temp_pointer = Router.history.exec_pointer
                    i = System.Math.Abs(Router.history.exec_pointer - Router.history.temp_pointer) + 1
                    Text1 = Router.history.exec_mode(i)
                End If


            ' Ctrl-Z returns a 5000-series device to SUserMode and leaves VLAN mode with an APPLY
            ' message. From any config mode it drops to PrivMode, echoes the line with ^Z and logs
            ' a console configuration message.
            Case 26 'control_Z
                If Router.Series = "5000" Then
                    Router.mode = SUserMode
                    Router.curr_prompt = prompts(SUserMode)
                ElseIf Router.mode = VlanMode Then
                    output_text(vbCrLf & "APPLY completed." & vbCrLf & "Exiting....")
                    Router.mode = PrivMode
                    Router.curr_prompt = prompts(PrivMode)
                ElseIf Router.mode > PrivMode Then
                    Router.mode = PrivMode
                    Router.curr_prompt = prompts(PrivMode)
                    output_text(vbCrLf & txtin.Text & "^Z")
                    Logger.AddToLogBuffer("%SYS-5-CONFIG_I: Configured from console by console")
                    Router.mode = PrivMode
                    Router.curr_prompt = prompts(PrivMode)
                    ' The abandoned line is appended to curr.old_text(0) with its prompt, and both
                    ' the stored line and the typed line are cleared.
                    curr.old_text(0) = curr.old_text(0) & temps & Text1 & vbCrLf
                    curr.curr_line(0) = ""
                    Text1 = ""
                End If

            ' Ctrl-C acts like Ctrl-Z for 5000-series devices and config modes. It also cancels
            ' the setup wizard by echoing the wizard prompt and clearing Function on both Router
            ' and temp_router.
            Case 3 'ctrl c  
                If Router.Series = "5000" Then
                    Router.mode = SUserMode
                    Router.curr_prompt = prompts(SUserMode)
                ElseIf Router.Function = "SETUP-WIZARD" Then
                    output_text(vbCrLf & ConfigurationWizard.CurrentPrompt & Text1)
                    Router.Function = ""
                    temp_router.Function = ""
                ElseIf Router.mode > PrivMode Then
                    Router.mode = PrivMode
                    Router.curr_prompt = prompts(PrivMode)
                    output_text(vbCrLf & txtin.Text & "^Z")
                    Logger.AddToLogBuffer("%SYS-5-CONFIG_I: Configured from console by console")
                    Router.mode = PrivMode
                    Router.curr_prompt = prompts(PrivMode)
                    curr.old_text(0) = curr.old_text(0) & temps & Text1 & vbCrLf
                    curr.curr_line(0) = ""
                    Text1 = ""
                End If
            Case 9 'tab


                ' Tab sets parsemode to tab and asks Prepare_to_Parse for a completion. A
                ' non-empty, non-ambiguous Tabbed_Reply replaces the line with the completed word
                ' plus a space. Line commands go to Return_Special_Tab, and anything else is
                ' echoed unchanged.
                Router.parsemode = "tab"
                ' A line whose first two letters are no is completed without them and with the
                ' negation flag. For example, no sh is parsed as sh and, if the reply is shutdown,
                ' becomes no shutdown with a trailing space. Lines of three characters or fewer
                ' are left alone.
                If VB.Left(VB.LCase(Text1), 2) = "no" Then

                    If Len(Text1) > 3 Then
                        Text1 = VB.Trim(VB.Right(Text1, Len(Text1) - 2))
                        Call Prepare_to_Parse(Text1, True)
                        If cparse.Tabbed_Reply <> "" And cparse.Ambiguous = False Then
                            Text1 = "no " & cparse.Tabbed_Reply & " "
                        Else
                            If cparse.Is_Line_Commmand Then
                                Various_Functions.Return_Special_Tab(Text1)
                            Else
                                output_text(vbCrLf & txtin.Text)
                            End If
                        End If
                    End If
                Else
                    ' A blank line has nothing to complete, so it is only echoed.
                    If VB.Trim(Text1) <> "" Then
                        Call Prepare_to_Parse(Text1, False)
                        If cparse.Tabbed_Reply <> "" And cparse.Ambiguous = False Then
                            Text1 = cparse.Tabbed_Reply & " "
                        Else
                            If cparse.Is_Line_Commmand Then
                                Various_Functions.Return_Special_Tab(Text1)
                            Else
                                output_text(vbCrLf & txtin.Text)
                            End If
                        End If
                    Else
                        output_text(vbCrLf & txtin.Text)
                    End If
                End If

            ' At the end of the line, Backspace removes the last character and, while a banner is
            ' being typed, also trims the banner buffers. With the cursor inside the line, the
            ' character left of it is removed. For example, show with curr_backup 1 gives i = 4 -
            ' 1 - 1 = 2 and Text1 = sh + w = shw.
            Case 8     'backspace
                If Len(Text1) > 0 Then
                    If curr_backup = 0 Then
                        Text1 = VB.Left(Text1, Len(Text1) - 1)
                        'make sure the banner is accurate
                        If Router.Function = "BANNER" Then
                            Current_Line_For_Banner = VB.Left(Current_Line_For_Banner, Len(Current_Line_For_Banner) - 1)
                            Temp_Pass_Text = VB.Left(Temp_Pass_Text, Len(Temp_Pass_Text) - 1)
                        End If
                    Else
                        i = Len(Text1) - curr_backup - 1
                        If i < 1 Then i = 0
                        Text1 = VB.Left(Text1, i) & VB.Right(Text1, curr_backup)
                    End If
                End If

            ' Delete removes the character right of the cursor and shrinks curr_backup so the
            ' cursor keeps its place. For example, show with curr_backup 2 gives i = 2,
            ' curr_backup 1 and shw. With curr_backup 0 (end of line) it does nothing.
            Case 127    'delete

                If Len(Text1) > 0 Then
                    If curr_backup <> 0 Then
                        i = Len(Text1) - curr_backup
                        If i < 1 Then i = 0
                        curr_backup = curr_backup - 1
                        Text1 = VB.Left(Text1, i) & VB.Right(Text1, curr_backup)
                    End If
                End If

            Case 13 'enter


                ' During a reload Enter is ignored, except while the initial setup wizard is
                ' running.
                If reloading = True AndAlso Router.Function <> "INIT-SETUP-WIZARD" Then
                    Exit Sub
                End If
                ' first_command records whether the input box was empty before Enter; it decides
                ' below whether the line is echoed into txtout. txtin is then cleared for the next
                ' prompt.
                If txtin.Text = "" Then
                    first_command = True

                Else
                    first_command = False
                End If
                txtin.Text = ""

                ' On Switch5000 devices ? is typed into the line. A line ending in ? therefore
                ' loses it and jumps to the help code in the question-mark case instead of being
                ' run.
                If Router.Device_Type = "Switch5000" And VB.Right(Text1, 1) = "?" Then
                    Text1 = VB.Left(Text1, Len(Text1) - 1)
                    GoTo question_mark_pressed_on_5000
                End If

                ' Non-blank typed lines go into history: exec history below GlobMode and config
                ' history otherwise. A line equal to the latest entry is skipped, and nothing is
                ' recorded while a config is loading.
                If VB.Trim(Text1) <> "" Then
                    If Loading_config = False Then
                        If Router.mode < GlobMode Then
                            If Router.history.exec_pointer > 0 Then
                                If Router.history.exec_mode(Router.history.exec_pointer) = Text1 Then
                                    handled = True
                                End If
                            End If
                            If handled = False Then
                                ' Lines typed while Function is TELNET-PASSWORD are kept out of
                                ' exec history.
                                If Router.Function <> "TELNET-PASSWORD" Then
                                    Router.history.exec_pointer = Router.history.exec_pointer + 1
                                    Router.history.exec_mode(Router.history.exec_pointer) = Text1
                                    If Router.history.exec_pointer = 0 Then
                                        Router.history.exec_pointer_overflow = True
                                        Router.history.exec_pointer = 0
                                    End If
                                End If
                            End If

                            handled = False

                        Else
                            If Router.history.config_pointer > 1 Then
                                If Router.history.config_mode(Router.history.config_pointer) = Text1 Then
                                    handled = True
                                End If
                            End If

                            If handled = False Then
                                Router.history.config_pointer = Router.history.config_pointer + 1
                                Router.history.config_mode(Router.history.config_pointer) = Text1
                                If Router.history.config_pointer = 0 Then
                                    Router.history.config_pointer_overflow = True
                                    Router.history.config_pointer = 0
                                End If
                            End If
                            handled = False

                        End If
                    End If
                End If

                ' While a banner is being entered, each Enter adds a newline to Temp_Pass_Text and
                ' passes the collected text to Do_Banner. Typed characters were already added key
                ' by key in the default case; during config loading the whole line is added here
                ' instead. The method exits, so the prompt redraw and telnet echo below are
                ' skipped.
                If Router.Function = "BANNER" Then
                    'build banner parses code

                    If Loading_config = True Then
                        Current_Line_For_Banner = Current_Line_For_Banner & Text1
                        Temp_Pass_Text = Temp_Pass_Text & Text1
                    End If
                    output_text(Text1 & vbCrLf)
                    Temp_Pass_Text = Temp_Pass_Text & vbCrLf
                    KeyAscii = 0
                    Text1 = ""
                    Do_Banner(Current_Line_For_Banner)
                    Exit Sub
                ElseIf Router.Function = "SSH-PASSWORD" Then
                    If Router.telnet_login_state = "username" Then
                        telnet_username = Text1
                        Router.telnet_login_state = "password"
                        output_text(vbCrLf & "login as: " & Text1 & vbCrLf & Router.telnet.banner)
                        txtin.Text = Text1 & "@" & Router.telnet.remote_address & "'s password: "
                    ElseIf Router.telnet_login_state = "password" Then

                        ' The user name is matched case-insensitively and the password exactly
                        ' against temp_telnet's tacacs_db entries 1 to tacacs_db_count.
                        For i = 1 To temp_telnet.tacacs_db_count
                            If VB.LCase(temp_telnet.tacacs_db(i).user) = VB.LCase(telnet_username) Then
                                If temp_telnet.tacacs_db(i).Password = Text1 Then
                                    loginisgood = True
                                    frmrouter(MyRouterNum).current_user = temp_telnet.tacacs_db(i).user
                                End If
                            End If
                        Next
                        ' A failed SSH login clears Function, ends the session, zeroes the
                        ' destination, restores the local prompt and prints % Login invalid.
                        If loginisgood = False Then
                            Router.Function = ""
                            frmrouter(Router.Telnet_Destination).End_Telnet_Session(0)
                            Router.Telnet_Destination = 0
                            txtin.Text = temps
                            output_text(vbCrLf & "% Login invalid")
                        End If
                        ' A good SSH login enters privileged mode under the remote hostname. The
                        ' local name is kept in hostname_good so Ctrl-Shift-6 X can restore it,
                        ' and the destination set here makes later keystrokes go to that router.
                        If loginisgood = True Then
                            txtin.Text = Router.telnet.hostname & "#"
                            Router.hostname_good = Router.hostname
                            Router.hostname = Router.telnet.hostname
                            Router.mode = PrivMode
                            Router.curr_prompt = prompts(PrivMode)
                            frmrouter(MyRouterNum).Start_Telnet_Session(Router.my_router_number, Router.mode)
                            'updates the Telnet Destination 
                            Router.Telnet_Destination = MyRouterNum
                            loginisgood = False
                        End If
                    End If
                ElseIf Router.Function = "TELNET-PASSWORD" Then

                    ' With tacacs_telnet the telnet login is a username step followed by a
                    ' password step. The state moves to password at the end of this branch, after
                    ' the first Enter.
                    If tacacs_telnet Then
                        If Router.telnet_login_state = "username" Then
                            telnet_username = Text1
                            txtout.Text = txtout.Text & vbCrLf & "Username: " & Text1
                            txtin.Text = "Password:"

                        ElseIf Router.telnet_login_state = "password" Then
                            For i = 1 To temp_telnet.tacacs_db_count
                                If VB.LCase(temp_telnet.tacacs_db(i).user) = VB.LCase(telnet_username) Then
                                    If temp_telnet.tacacs_db(i).Password = Text1 Then
                                        loginisgood = True
                                        frmrouter(MyRouterNum).current_user = temp_telnet.tacacs_db(i).user
                                    End If
                                End If
                            Next
                            ' If no tacacs entry matched, the local user list is tried. Only this
                            ' path sets myPrivilege_level, taken from the matching user's
                            ' privilege_level.
                            If loginisgood = False Then
                                'check here for a local user
                                If telnet_local_user_count > 0 Then
                                    For i = 1 To telnet_local_user_count
                                        If VB.LCase(telnet_local_user_db(i).userName) = VB.LCase(telnet_username) Then
                                            If telnet_local_user_db(i).Password = Text1 Then
                                                loginisgood = True
                                                myPrivilege_level = CShort(telnet_local_user_db(i).privilege_level)

                                                frmrouter(MyRouterNum).current_user = telnet_local_user_db(i).userName
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If

                            End If
                            txtout.Text = txtout.Text & vbCrLf & "Password:"
                            ' The tacacs database copy is emptied after each password attempt,
                            ' whether or not the attempt succeeded.
                            temp_telnet.tacacs_db_count = 0
                            temp_telnet.tacacs_db = Nothing
                        End If
                    ElseIf Text1 = Router.telnet.Password OrElse Router.telnet.Password = "NOPASSREQUIRED" Then
                        loginisgood = True
                    End If
                    If loginisgood = True Then
                        ' Exec authorization counts as local when the authorization list is set,
                        ' its mode is exec, and method 1 or 2 is local.
                        If temp_telnet.aaa_authorization.auth_list <> "" Then
                            If temp_telnet.aaa_authorization.auth_mode = "exec" Then
                                If temp_telnet.aaa_authorization.auth_method(1) = "local" Or temp_telnet.aaa_authorization.auth_method(2) = "local" Then
                                    isauthorizationlocal = True
                                End If
                            End If
                        End If
                        ' Privileged mode needs both local exec authorization and a local user of
                        ' privilege 15. Tacacs and plain-password logins leave myPrivilege_level
                        ' at 0 and land in user mode with the > prompt.
                        If isauthorizationlocal = True And myPrivilege_level = 15 Then
                            txtin.Text = Router.telnet.hostname & "#"
                            Router.hostname_good = Router.hostname
                            Router.hostname = Router.telnet.hostname
                            'new stuff for privilege levels
                            Router.mode = PrivMode
                            Router.curr_prompt = prompts(PrivMode)
                        Else
                            txtin.Text = Router.telnet.hostname & ">"
                            Router.hostname_good = Router.hostname
                            Router.hostname = Router.telnet.hostname
                            Router.mode = UserMode
                            Router.curr_prompt = prompts(UserMode)
                        End If

                        frmrouter(MyRouterNum).Start_Telnet_Session(Router.my_router_number, Router.mode)
                        'updates the Telnet Destination 
                        Router.Telnet_Destination = MyRouterNum
                        ' When the login came through a nested telnet session (Telnet_Session
                        ' non-zero), a notice is stored in temp_router.show_output and
                        ' show_output_exist is set.
                        If Telnet_Session = 0 Then

                        Else
                            temp_router.show_output = "You have successfully established a telnet " & _
                            "session.We have chosen not to support telnet configuration in this " & _
                            "simulation.  You can now type control-shift-6-x to go back to the " & _
                            "router that you originated the session from.  There you can" & _
                            "do a show sessions to view your active telnet sessions."
                            temp_router.show_output_exist = True
                        End If
                        loginisgood = False
                    Else

                        ' loginisgood is still False after the username step. The failure handling
                        ' is therefore limited to the password step, where it ends the session and
                        ' reports % Login invalid.
                        If Router.telnet_login_state <> "username" Then
                            Router.Function = ""
                            frmrouter(Router.Telnet_Destination).End_Telnet_Session(0)
                            Router.Telnet_Destination = 0
                            txtin.Text = temps
                            output_text(vbCrLf & "% Login invalid")
                        End If
                    End If
                    ' Every Enter in this function leaves the state at password, so the step after
                    ' a username is the password check.
                    Router.telnet_login_state = "password"
                ElseIf Router.Function = "EXTENDED-PING" OrElse Router.Function = "EXTENDED-TRACEROUTE" OrElse Router.Function = "COPY-TFTP" _
                    OrElse Router.Function = "SETUP-WIZARD" OrElse Router.Function = "CONFIRM-CLEAR-OSPF" _
                    OrElse Router.Function = "UPGRADE-EIGRP" Then
                    ' Wizard-style functions hand the trimmed line to
                    ' ConfigurationWizard.ExecuteInput instead of the command parser. In advanced
                    ' mode an empty LINE update is sent to telnet first.
                    If Using_Advanced_Mode Then
                        Update_Funky_Telnet("", "LINE", -1)
                    End If

                    ConfigurationWizard.ExecuteInput(VB.Trim(Text1))
                ElseIf VB.Left(VB.Trim(Text1), 1) = "!" Then
                    txtout.Text = txtout.Text & vbCrLf & temps & Text1
                ElseIf VB.Left(Router.Function, 11) <> "SKIP-PROMPT" Then
                    If Router.Telnet_Source <> 0 Then
                        output_text(vbCrLf & temps & Text1)
                    End If
                    ' The echo to txtout is skipped when the input box was empty before Enter
                    ' (first_command). A telnet source gets its own echo through output_text.
                    If Not first_command Then
                        txtout.Text = txtout.Text & vbCrLf & temps & Text1
                    End If
                    Router.show_output_exist = False
                    Router.show_output = ""
                    curr.curr_line(0) = ""
                    ' parse_start_time starts the clock whose spans are added to TotalTimeParsing
                    ' and TotalTimeExecuting after execution.
                    parse_start_time = Various_Functions.UnixTimeStampMilliSecond()
                    ' A leading no plus a space is stripped and a_NO_command is set, so no
                    ' shutdown is parsed as shutdown with the negation flag. a_NO_command is reset
                    ' at the end of the Enter case.
                    If VB.LCase(VB.Left(VB.Trim(Text1), 3)) = "no " Then
                        Text1 = VB.Right(VB.Trim(Text1), Len(VB.Trim(Text1)) - 3)
                        curr.a_NO_command = True
                        Call Prepare_to_Parse(Text1, True)
                    Else
                        Call Prepare_to_Parse(Text1, False)
                    End If
                    ' A do command is re-parsed in PrivMode without its first three characters,
                    ' with the old mode saved in TempMode. For example, do show run from config
                    ' mode parses show run as an exec command. The mode is restored afterwards
                    ' unless the command found was logout.
                    If curr.cmds(1) = "do" Then
                        curr.TempMode = Router.mode
                        curr.IsDoCommand = True
                        Router.mode = PrivMode
                        Call Prepare_to_Parse(VB.Right(Text1, Len(Text1) - 3), False)
                    End If
                    ' The line runs when the parser marks it executable or as a line command and
                    ' it is not ambiguous.
                    If (cparse.Should_Execute Or cparse.Is_Line_Commmand) And Not cparse.Ambiguous Then
                        Carrot_Count = cparse.Carrot_Count
                        curr.whole_line = Text1
                        ' exec_cmd works through temp_router and temp_rlocal. They are set from
                        ' Router and rlocal just before the call and assigned back after it, which
                        ' is how its changes reach Router and rlocal. BGP mode instead calls
                        ' ExecuteBgpCommand with Router itself.
                        temp_router = Router
                        temp_rlocal = rlocal
                        curr.DeviceType = Router.Device_Type
                        parse_end_time = Various_Functions.UnixTimeStampMilliSecond()
                        If Router.mode = BgpMode Then
                            execute_cmd.ExecuteBgpCommand(Router, curr)
                        Else
                            execute_cmd.exec_cmd()
                            Router = temp_router
                            rlocal = temp_rlocal
                        End If
                        execute_end_time = Various_Functions.UnixTimeStampMilliSecond()
                        ' Parsing time runs from parse_start_time to parse_end_time, and execution
                        ' time from parse_end_time to execute_end_time.
                        TotalTimeParsing = TotalTimeParsing + parse_end_time - parse_start_time
                        TotalTimeExecuting = TotalTimeExecuting + execute_end_time - parse_end_time
                        If curr.IsDoCommand Then
                            curr.IsDoCommand = False
                            If curr.foundcmds(1) <> "logout" Then
                                Router.mode = curr.TempMode
                            End If
                        End If
                    Else
                        If curr.IsDoCommand Then
                            curr.IsDoCommand = False
                            Router.mode = curr.TempMode
                        End If
                        ' old_mode lets a failed retry in global config restore the mode and
                        ' prompt.
                        old_mode = Router.mode
                        If cparse.Ambiguous Then
                            ambiguous = True
                        Else
                            ' A Carrot_Count of 0 selects the incomplete-command message below. It
                            ' is forced to 0 when the parser found matching commands and a
                            ' next-word list.
                            If cparse.Return_Command_Count > 0 And cparse.Space_Question_Reply <> "" Then
                                Carrot_Count = 0
                            Else
                                Carrot_Count = cparse.Carrot_Count
                            End If
                            ' In a sub-config mode (above GlobMode), an unmatched line is retried
                            ' in global config unless Function is TELNET. If the retry runs, the
                            ' device stays in global config; if not, the old mode and prompt come
                            ' back. SearchAgainInGlobal rises with each retry.
                            If Router.mode > GlobMode And Router.Function <> "TELNET" Then
                                Router.mode = GlobMode
                                Router.curr_prompt = prompts(GlobMode)
                                SearchAgainInGlobal = SearchAgainInGlobal + 1
                                Call Prepare_to_Parse(Text1, False)
                                If (cparse.Should_Execute Or cparse.Is_Line_Commmand) And Not cparse.Ambiguous Then
                                    temp_router = Router
                                    curr.DeviceType = Router.Device_Type
                                    parse_end_time = Various_Functions.UnixTimeStampMilliSecond()
                                    If Router.mode = BgpMode Then
                                        execute_cmd.ExecuteBgpCommand(Router, curr)
                                    Else
                                        execute_cmd.exec_cmd()
                                        Router = temp_router
                                    End If
                                    handled = True
                                    execute_end_time = Various_Functions.UnixTimeStampMilliSecond()
                                    TotalTimeParsing = TotalTimeParsing + parse_end_time - parse_start_time
                                    TotalTimeExecuting = TotalTimeExecuting + execute_end_time - parse_end_time
                                Else
                                    Router.mode = old_mode
                                    Router.curr_prompt = prompts(old_mode)
                                    handled = False
                                End If
                            End If
                            ' A blank line counts as handled, so Enter on an empty prompt prints
                            ' no error.
                            If VB.Trim(Text1) = "" Then
                                handled = True
                            End If
                        End If
                        If Not handled Then
                            If cparse.Ambiguous Or ambiguous Then
                                output_text(vbCrLf & "% Ambiguous command:  """ & Text1 & """")
                            ElseIf Carrot_Count = 0 Then
                                output_text(vbCrLf & "%Incomplete command. " & vbCrLf)
                            Else
                                ' The caret column is shifted by removing a prefix of device type
                                ' plus mode name plus 2 and adding the displayed prompt length,
                                ' and it is floored at the prompt length. For example, with a
                                ' 6-character device type, a 4-character mode name, hostname R1
                                ' and a 1-character prompt, a column of 20 becomes 20 - 12 + 3 =
                                ' 11.
                                prefix_length = Len(Router.Device_Type) + Len(main_bas.Return_Modename(Router.Device_Type, Router.mode)) + 2
                                prompt_length = Len(Router.hostname) + Len(prompts(Router.mode))
                                Carrot_Count = Carrot_Count - prefix_length + prompt_length
                                If Carrot_Count < prompt_length Then
                                    Carrot_Count = prompt_length
                                End If
                                output_text(vbCrLf & Space(Carrot_Count) & "^" & vbCrLf & "% Invalid input detected at '^' marker." & vbCrLf)
                            End If
                            output_text("")
                        End If
                    End If
                    ' Command output collected in show_output is printed after execution. When the
                    ' full command contains a pipe, it is first filtered by FilterShowOutput.
                    If Router.show_output_exist Then
                        If curr.full_cmd.Contains("|") Then
                            FilterShowOutput(Router.show_output, curr)
                        End If
                        output_text(Router.show_output)
                    End If
                End If

                ' After Enter the cursor returns to the end, the no flag and the line are cleared,
                ' and history browsing restarts at temp_pointer 0.
                curr_backup = 0
                curr.a_NO_command = False
                Text1 = ""
                Router.history.temp_pointer = 0


            Case 63  '?
                ' On Switch5000 devices ? is just another character: it is added to the line, the
                ' line is redrawn, and help is produced only when the line is entered.
                If Router.Device_Type = "Switch5000" Then
                    Text1 = Text1 & Chr(KeyAscii)
                    curr.curr_line(0) = Text1
                    KeyAscii = 0
                    temps = Router.hostname & Router.curr_prompt
                    txtin.Text = temps & Text1
                    txtin.ScrollToEnd()
                    Exit Sub
                End If
' Enter on a Switch5000 line ending in ? jumps here with the ? already removed, so both paths show
' help for Text1.
question_mark_pressed_on_5000:
                txtin.Text = txtin.Text & "?"
                txtin.ScrollToEnd()
                ' For an empty line, or just no, the parser is run on an empty line with the
                ' negation flag to list all commands, and the saved text is put back in front
                ' afterwards. Switch5000 shows Question_Reply under commands_header; other devices
                ' show Space_Question_Reply.
                If Len(VB.Trim(Text1)) = 0 Or Text1 = "no" Or Text1 = "no " Then
                    saved_text = Text1
                    Text1 = ""
                    Call Prepare_to_Parse(Text1, True)
                    Text1 = saved_text & Text1
                    If Router.Device_Type = "Switch5000" Then
                        output_text(vbCrLf & txtin.Text)
                        output_text(commands_header & cparse.Question_Reply)
                    Else
                        output_text(vbCrLf & txtin.Text)
                        If Len(VB.Trim("")) = 0 Then
                            output_text(cparse.Space_Question_Reply)
                        Else
                            output_text(cparse.Question_Reply)
                        End If
                    End If
                ElseIf VB.Right(Text1, 1) = " " Then
                    If Router.Telnet_Source <> 0 Then
                        Update_Funky_Telnet(txtin.Text, "LINE", -1)
                    End If
                    If InStr(1, Text1, "no ") <> 0 Then
                        stripped_text = Replace(Text1, "no ", "")
                        Call Prepare_to_Parse(stripped_text, True)
                    Else
                        Call Prepare_to_Parse(Text1, False)
                    End If
                    output_text(vbCrLf & txtin.Text)
                    If cparse.Ambiguous Or ambiguous Then
                        output_text(vbCrLf & "% Ambiguous command:  """ & Text1 & """")
                    Else
                        If Not cparse.Is_Line_Commmand Then
                            output_text(cparse.Space_Question_Reply)
                        End If
                    End If
                    Text1 = Text1 & " "
                Else
                    ' A partial word asks for the keywords that complete it: parsemode is set to
                    ' questionmark, and Question_Reply is printed for non-line commands.
                    Router.parsemode = "questionmark"
                    Call Prepare_to_Parse(Text1, False)
                    If Router.Device_Type = "Switch5000" Then
                        output_text(Text1 & commands_header & cparse.Question_Reply)
                    ElseIf Not cparse.Is_Line_Commmand Then
                        output_text(vbCrLf & txtin.Text & vbCrLf & cparse.Question_Reply & vbCrLf)
                    End If
                End If

            Case Else

                If KeyAscii <> 0 Then


                    ' A printable key is inserted at the cursor. For example, shw with curr_backup
                    ' 1 and the key o gives sh + o + w = show. At the end of the line, null and
                    ' the escape key 30 are not added.
                    If curr_backup <> 0 Then
                        Text1 = VB.Left(Text1, Len(Text1) - curr_backup) & Chr(KeyAscii) & VB.Right(Text1, curr_backup)
                    Else

                        If KeyAscii <> Asc(vbNullChar) And KeyAscii <> 30 Then
                            Text1 = Text1 & Chr(KeyAscii)
                        End If
                    End If
                    ' Banner text is also collected key by key, so Do_Banner receives it on Enter.
                    If Router.Function = "BANNER" Then
                        Current_Line_For_Banner = Current_Line_For_Banner & Chr(KeyAscii)
                        Temp_Pass_Text = Temp_Pass_Text & Chr(KeyAscii)
                    End If

                End If

        End Select

        temps = Router.hostname & Router.curr_prompt
        ' At a username or password prompt only the prompt word is shown, so typed characters stay
        ' hidden. Switch5000 devices use Enter password: instead.
        If Router.getpass > 0 And KeyAscii <> 8 Then
            If Router.Device_Type <> "Switch5000" Then
                If Router.getpass = GetPass_Username Or Router.getpass = GetPass_Enable_Username Then
                    txtin.Text = "Username:"
                Else
                    txtin.Text = "Password:"
                End If
            Else
                txtin.Text = "Enter password:"
            End If
        ElseIf Router.Function = "Switch-Password" Or Router.Function = "Switch-Enable-Password" Then
            txtin.Text = "Enter old password:"
        ElseIf Loading_config Then
            txtin.Text = ""
        Else
            ' During telnet or SSH login the user name is echoed as it is typed after its prompt.
            ' In the password step the line is left unchanged.
            If Router.Function = "TELNET-PASSWORD" Then
                If Router.telnet_login_state = "username" Then
                    txtin.Text = "Username: " & Text1
                End If
            ElseIf Router.Function = "SSH-PASSWORD" Then
                If Router.telnet_login_state = "username" Then
                    txtin.Text = "login as: " & Text1
                End If
            Else
                ' Wizard functions show the wizard's current prompt and other states the hostname
                ' prompt; paused output shows --MORE-- instead.
                If Router.Paused_Text = False Then
                    If Router.Function = "EXTENDED-PING" OrElse Router.Function = "EXTENDED-TRACEROUTE" _
                        OrElse Router.Function = "COPY-TFTP" OrElse Router.Function = "SETUP-WIZARD" OrElse _
                        Router.Function = "CONFIRM-CLEAR-OSPF" OrElse Router.Function = "UPGRADE-EIGRP" Then
                        txtin.Text = ConfigurationWizard.CurrentPrompt & Text1
                    Else
                        txtin.Text = temps & Text1
                    End If
                Else
                    txtin.Text = "--MORE--"
                End If


            End If

        End If

        'CLI-based IP Event Dampening
        If Router.InterfaceAddressChangedEvents.Count > 0 Then
            ' Interface address and line-protocol changes queued while the key was handled are
            ' raised through OnInterfaceAddressChanged and OnInterfaceLineProtocolChanged. The
            ' queues are then cleared, so each queued change is raised once.
            For Each tempClass As AccessLists.InterfaceAddressEventArgs In Router.InterfaceAddressChangedEvents
                Me.OnInterfaceAddressChanged(tempClass.InterfaceName, tempClass.OldAddress,
                                             tempClass.NewAddress)
            Next
            Router.InterfaceAddressChangedEvents.Clear()
        End If

        If Router.InterfaceProtocolChangedEvents.Count > 0 Then
            For Each tempClass As AccessLists.InterfaceProtocolStateEventArgs In Router.InterfaceProtocolChangedEvents
                Me.OnInterfaceLineProtocolChanged(tempClass.InterfaceName, tempClass.OldState,
                                                  tempClass.NewState)
            Next
            Router.InterfaceProtocolChangedEvents.Clear()
        End If

        Dim my_gateway As String = String.Empty
        Dim my_network As String = String.Empty
        Dim my_mask As String = String.Empty
        Dim my_admin_distance As String = String.Empty

        ' Function also names follow-up work requested during command execution, and at most one
        ' branch of this chain runs per keystroke. Some branches clear Function afterwards; others
        ' leave it set.
        If Router.Function = "BANNER" Then
            temps = ""
            txtin.Text = Text1

        ElseIf Router.Function = "RELOAD" Then
            Do_Reload()
        ElseIf Router.Function = "IPROUTE" Then
            ' ParseIPRouteCommand re-parses curr into gateway, network, mask and administrative
            ' distance, and set_ip_route installs the route; a failed parse prints an
            ' invalid-input message. Function is cleared either way.
            If execute_cmd.ParseIPRouteCommand(Router, curr, my_gateway, my_network, my_mask, my_admin_distance) Then
                set_ip_route(my_gateway, my_network, my_mask, my_admin_distance, False, False)
            Else
                output_text(vbCrLf & "% Invalid input detected." & vbCrLf)
            End If
            Router.Function = ""
        ElseIf Router.Function = "HSRPVRRPMASTER0" Then
            calculate_vrrp_hsrp_master(False)
            Router.Function = ""
        ElseIf Router.Function = "HSRPVRRPMASTER1" Then
            calculate_vrrp_hsrp_master(True)
            Router.Function = ""

        ElseIf Router.Function = "IPV6ROUTE" Then
            If execute_cmd.ParseIPRouteCommand(Router, curr, my_gateway, my_network, my_mask, my_admin_distance) Then
                'this is designed to allow a case-insensitive next-hop, but I cannot prove the need to add
                'the code
                If my_mask.Contains(":") Then my_mask = my_mask.ToUpper()
                set_ip_route(my_gateway, my_network, my_mask, my_admin_distance, False, False)
            Else
                output_text(vbCrLf & "% Invalid input detected." & vbCrLf)
            End If
            Router.Function = ""
        ElseIf Router.Function = "CLEARARP" Then
            ' Clear_Arp_Table runs once per queued interface number and then the list is emptied,
            ' or it runs once with interface 0 when none were queued.
            If Router.clear_arp_for_interfaces.Count > 0 Then
                For Each InterfaceNumber As Short In Router.clear_arp_for_interfaces
                    Clear_Arp_Table(False, InterfaceNumber)
                Next
                Router.clear_arp_for_interfaces.Clear()
            Else
                Clear_Arp_Table(False, 0)
            End If
        ElseIf Router.Function = "CLEARIPROUTE" Then
            ' Held-down OSPF routes are re-examined through MaintainRoutes(True), then each static
            ' route from 1 to static_routes_number_of is re-applied with set_ip_route.
            Router.rtr.OspfV2.MaintainRoutes(True) 'Utilize the clear various ability to re-examine those routes which are held down
            For i = 1 To Router.static_routes_number_of
                set_ip_route(Router.static_routes(i).network, Router.static_routes(i).Subnet, _
                Router.static_routes(i).next_hop, Router.static_routes(i).admin_distance, True, True)
            Next
        ElseIf Router.Function = "CLEARIPBGP" Then
            execute_cmd.ExecuteBgpCommand(Router, curr)
            Router.Function = ""
        ElseIf Router.Function = "RENEW_STATIC" Then
            RenewStaticRoutes()
        ElseIf Router.Function = "MAC-PERMANENT" Then
            Add_Permanent_MAC()
            If Router.show_output_exist = True Then

                output_text(Router.show_output)
                Router.show_output_exist = False
            End If
        ElseIf Router.Function = "MAC-RESTRICTED" Then
            Add_Restricted_MAC()
        ElseIf Router.Function = "SENDVTP" Then

            If Router.Switch.vtp_mode = "Server" Then
            End If
            Send_VTP_Packet()
            Router.Function = ""

        ElseIf Router.Function = "RESUME-TELNET" Then
            Return_To_Telnet_Session(curr.cmds(2))
        ElseIf Router.Function = "DHCP_REQUEST" Then
            Send_DHCP_REQUEST(BroadcastAddress)
        ElseIf Router.Function = "DHCPV6_REQUEST" Then
            Send_DHCPv6_REQUEST()
        ElseIf Router.Function = "LOADING-CONFIG" Then
            Router.Function = ""
            LoadRouterConfigFromFile(Temp_Storage, True, False, False)
            Loading_config = False
            output_text(vbCrLf & "445 bytes copied in 0.644 secs (111 bytes/sec)")
            txtin.Text = Router.hostname & Router.curr_prompt
            txtin.ScrollToEnd()
        ElseIf Router.Function = "YES-NO" Then
            If VB.Len(Temp_Storage) < 150 Then
                txtin.Text = Temp_Storage
            Else


                output_text(Temp_Storage)
                txtin.Text = ""
            End If
        ElseIf Router.Function = "WAITING-FOR-A-RETURN" Then
            txtin.Text = ""
            Text1 = ""
            curr.curr_line(0) = ""
        ElseIf Router.Function = "PINGING" Or Router.Function = "TRACEROUTE" Then
            ' For a ping or traceroute to a host name, a DNS query is sent and the reply is
            ' awaited before pinging. A failed lookup prints the unrecognized-host message, clears
            ' Function and the name, and leaves without pinging.
            If Router.IsNameResolveRequired Then
                Router.IsNameResolveRequired = False
                Dim DnsServerNameList As String = Router.ip_domain_server(0).ToString_Renamed
                For i = 1 To Router.ip_domain_server.Count() - 1
                    DnsServerNameList = DnsServerNameList & ") (" & Router.ip_domain_server(i).ToString_Renamed()
                Next
                ' The server list is joined with ) (, so with two servers A and B the message
                ' reads domain server (A) (B).
                Dim LineToShow = vbCrLf & vbCrLf & String.Format("Translating ""{0}""... domain server ({1})",
                                                                 Router.NameToResolve, DnsServerNameList)
                SendDnsQuery(Router.NameToResolve)
                'We expect a response in under half a second
                For i = 0 To 5
                    System.Threading.Thread.Sleep(100)
                Next
                If Not Router.NameIsResolved Then
                    output_text(LineToShow & vbCrLf & "% Unrecognized host or address, or protocol not running." & vbCrLf)
                    Router.Function = ""
                    Router.NameToResolve = ""
                    Exit Sub
                Else
                    output_text(LineToShow & " [OK]")
                End If
            End If
            ' Device types whose first six letters are SWITCH use switch_ip_ping_execute. A
            ' Switch3550 or Switch3700 uses ip_ping_execute like a router when it has an IPv6
            ' destination with IPv6 unicast routing, has IP routing enabled, or has a current
            ' interface with switchport disabled.
            If (UCase(VB.Left(Router.Device_Type, 6)) = "SWITCH") Then
                If ((Router.Device_Type = "Switch3550" Or Router.Device_Type = "Switch3700") And (
                        (Router.do_ping_packet.ip_dest_address.Contains(":") AndAlso Router.ipv6_unicast_routing_enabled) _
                        Or (Router.Switch.ip_Routing_Enabled) Or (Router.Interface(Router.current_interface_number).Switchport_Disabled))) Then
                    ip_ping_execute(Router.do_ping_packet)
                Else
                    switch_ip_ping_execute(Router.do_ping_packet)
                End If
            Else
                ip_ping_execute(Router.do_ping_packet)
            End If

            ' Ping output gathered in show_output is printed and the flag is reset; the resolved
            ' name is cleared afterwards.
            If Router.show_output_exist = True Then
                output_text(Router.show_output)
                Router.show_output_exist = False
            End If
            Router.NameToResolve = ""
        ElseIf Router.Function = "DELETE-NVRAM" Then
            Delete_NVRAM()
        ElseIf Router.Function = "IPXPINGING" Then
            ' The IPX ping takes its packet from temp_router rather than from Router.
            ipx_ping_execute(temp_router.do_ping_packet)
            If Router.show_output_exist = True Then

                output_text(Router.show_output)
                Router.show_output_exist = False
            End If
        ElseIf Router.Function = "SHOWARP" Then
            Build_Show_Arp()
        ElseIf Router.Function = "MAC-TABLE" Then
            build_mac_table()
        ElseIf Router.Function = "DISABLE_1_SEC_TIMER" Then
            Timer1sec.Enabled = False
            Router.Function = ""
        ElseIf Router.Function = "VRRPENABLE_1_SEC_TIMER" Then

            calculate_vrrp_hsrp_master(True)
            Timer1sec.Enabled = True
            Router.Function = ""
        ElseIf Router.Function = "ENABLE_1_SEC_TIMER" Then
            Timer1sec.Enabled = True
            Router.Function = ""

        ElseIf Router.Function = "HSRP_UPDATED_PRIOROTY" Then

            calculate_vrrp_hsrp_master(False)

            Router.Function = ""

        ElseIf Not String.IsNullOrEmpty(Router.Switch.Send_STP_TCN) Then
            ' A pending STP topology change is sent only when Function matched none of the
            ' branches above, and the request is cleared after sending. Because this branch comes
            ' first, the INIT- wizard starts below run only when no change is pending.
            Send_STP_BPDU_Topology_Change_Packets(Router.Switch.Send_STP_TCN, False, 0, Nothing)
            Router.Switch.Send_STP_TCN = ""


            'extended commands
        ElseIf Router.Function = "INIT-EXTENDED-PING" Then
            ' Each INIT- function starts the matching wizard. Lines typed while Function is
            ' EXTENDED-PING, EXTENDED-TRACEROUTE, COPY-TFTP, SETUP-WIZARD, CONFIRM-CLEAR-OSPF or
            ' UPGRADE-EIGRP go to ConfigurationWizard.ExecuteInput.
            InitializeExtendedPingWizard()
        ElseIf Router.Function = "INIT-EXTENDED-TRACEROUTE" Then
            InitializeExtendedTracerouteWizard()

        ElseIf Router.Function = "INIT-COPY-TFTP" Then
            InitializeCopyTftpWizard()
        ElseIf Router.Function = "INIT-CONFIRM-CLEAR-OSPF" Then
            InitializeConfirmClearWizard()
        ElseIf Router.Function = "INIT-SETUP-WIZARD" Then
            InitializeSetupWizard()
        ElseIf Router.Function = "INIT-EIGRP-UPGRADE" Then
            InitializeEigrpConversionWizard()
        ElseIf Router.Function = "RSA-KEY" Then

            Continue_RSA_Key(KeyAscii)
        End If
        txtout.ScrollToEnd()

        ' The caret is placed curr_backup characters before the end of txtin, so it matches the
        ' cursor tracked in Text1. This is skipped while a config is loading.
        If Loading_config = False Then
            'put the cursor back where it belongs.
            txtin.SelectionStart = Len(txtin.Text) - curr_backup
        End If


        ' For telnet sessions the redrawn line is mirrored: Enter is sent as a CR update, and
        ' other keys as a LINE update unless Suppress_Navigator_Responses is set.
        If Telnet_Session > 0 Or Router.Telnet_Source <> 0 Then
            ' Lines longer than 60 characters are cut at the first space found from position 30,
            ' or from 70 when the line is longer than 93, and shown as prompt, $, then the rest.
            ' For example, a 65-character line whose first space from 30 is at 34 shows its last
            ' 31 characters. With no such space, InStr gives 0 and the whole line is kept.
            If Len(Text1) > 60 Then
                If Len(Text1) > 93 Then
                    i = InStr(70, Text1, " ")
                Else
                    i = InStr(30, Text1, " ")
                End If
                If Router.Function <> "SETUP-WIZARD" And Router.Function <> "EXTENDED-PING" _
                    And Router.Function <> "EXTENDED-TRACEROUTE" And Router.Function <> "COPY-TFTP" Then
                    s = vbCrLf & Router.hostname & Router.curr_prompt & "$ " & VB.Right(Text1, Len(Text1) - i)
                Else
                    s = vbCrLf & ConfigurationWizard.CurrentPrompt & "$ " & VB.Right(Text1, Len(Text1) - i)

                End If
                ' The shortened $ form is sent only when Pelranix_Telnet_Interface and advanced
                ' mode are both on; without advanced mode the full input line is sent instead.
                If Pelranix_Telnet_Interface Then
                    If Not Using_Advanced_Mode Then
                        s = txtin.Text
                        Update_Funky_Telnet(s, "LINE", -1)

                    Else

                        Update_Funky_Telnet(s, "LINE", -1)
                    End If
                Else

                    If KeyAscii = 13 Then
                        Update_Funky_Telnet(vbCrLf & txtin.Text, "CR", -1)
                    Else
                        If Not Suppress_Navigator_Responses Then
                            Update_Funky_Telnet(vbCrLf & txtin.Text, "LINE", -1)
                        End If

                    End If

                End If

            Else
                If KeyAscii = 13 Then
                    Update_Funky_Telnet(vbCrLf & txtin.Text, "CR", -1)
                Else
                    If Not Suppress_Navigator_Responses Then

                        Update_Funky_Telnet(vbCrLf & txtin.Text, "LINE", -1)

                    End If
                    If Using_Advanced_Mode Then


                        ' In advanced mode the remote cursor is then moved left once per unit of
                        ' curr_backup, so it matches the local caret.
                        If curr_backup Then
                            For i = 1 To curr_backup
                                Update_Funky_Telnet(Chr(27) & "[1D", "LINE", -1)

                            Next

                        End If
                    End If

                End If
            End If
        End If

        ' The finished line is stored as the session's current line and the key is zeroed. When
        ' telnet sessions exist, curr is then written back into tmp_curr for the session that
        ' typed.
        curr.curr_line(0) = Text1
        KeyAscii = 0
        'updates the line in the telnet_session
        If Num_Of_Telnet_Sessions > 0 Then tmp_curr(Telnet_Session) = curr


    End Sub
End Class
End Namespace
