Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Runtime.ExceptionServices
Imports Microsoft.Win32
Imports com.selnero.CytaFen

Namespace nsEngine
Partial Module Various_Functions

    ''' <summary>
    ''' Format_Time handles any value other than these three, such as 0, in its final branch. That
    ''' branch spells out days, hours, minutes and seconds and leaves out the parts that are zero.
    ''' </summary>
    Enum SelectionOption
        [long] = 1
        shortterm = 2
        decim = 3
        Verbose = [long]
        tgSEC = decim
        Detailed = 4
    End Enum

    ' Determine if a command is a CCNP command
    Public Function IS_CCNP_Command_Denied(ByRef cmd1 As String, ByRef cmd2 As String, ByRef cmd3 As String) As Boolean
        Dim temp_cmd As String
        Dim i As Integer
        Dim Dissallowed(30) As String

        ' Words are joined only while the earlier ones are present. If cmd1 is empty, temp_cmd
        ' stays unset, CStr turns it into an empty string, and nothing is denied.
        If cmd1 <> "" And cmd2 <> "" And cmd3 <> "" Then
            temp_cmd = cmd1 & " " & cmd2 & " " & cmd3
        ElseIf cmd1 <> "" And cmd2 <> "" And cmd3 = "" Then
            temp_cmd = cmd1 & " " & cmd2
        ElseIf cmd1 <> "" And cmd2 = "" And cmd3 = "" Then
            temp_cmd = cmd1
        End If

        ' Only slots 1 and 2 are read, so a new entry also needs the loop bound below raised.
        Dissallowed(1) = "bgp"
        Dissallowed(2) = "ip dhcp"

        Dim not_Allowed As Boolean
        For i = 1 To 2
            ' Text comparison makes this a case-insensitive substring test anywhere in the line,
            ' so "router bgp 100" and "IP DHCP pool x" are both denied.
            If InStr(1, temp_cmd, Dissallowed(i), VB.CompareMethod.Text) Then
                not_Allowed = True
            End If
        Next

        If not_Allowed Then
            IS_CCNP_Command_Denied = True
            ' The message is left in show_output with show_output_exist set; nothing is printed
            ' here.
            temp_router.show_output = vbCrLf & "This command is available in the Selnero NetSim for CCNP.  As a user of the Cisco CCNA Network Simualtor, you are entitled to 50% off the retail price of the Selnero NetSim for CCNP." & vbCrLf
            temp_router.show_output_exist = True
        Else
            IS_CCNP_Command_Denied = False
        End If

    End Function

    ' This routine adds a DLCI to a main interface or sub-interface.
    Public Sub Add_DLCI()
        Dim sub_int_num As Short
        Dim found_pvc_on_main As Boolean
        ' found PCV in map_list of interface
        Dim found_pvc As Boolean
        Dim found_at_int As Short
        Dim ccounter As Integer

        Dim phrase_1 As String = ""
        Dim phrase_2 As String = ""

        If Is_Command_Allowed(curr.cmds(3), phrase_1, phrase_2) = False Then
            Exit Sub
        End If

        ' Add the DLCI to main interface or created sub-interfaces
        ' update the DLCI pointer if current interface. (if dlci alreayd exist)

        ' First check to make sure interface is not already configured
        With temp_router.[interface](temp_router.current_interface_number)
            ' sub_int_num ends as the slot of the last match. It is used below to change the
            ' encapsulation of a DLCI that already exists.
            For i As Integer = 1 To .DLCI_Num_of
                If .DLCI(i) = curr.cmds(3) Then
                    found_pvc_on_main = True
                    sub_int_num = i
                End If
            Next i
        End With

        ' Created sub-interfaces sit after the physical interfaces in the same array, so both
        ' counts are added to scan every interface.
        For cc As Integer = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces

            ' A DLCI counts as taken if it appears in a Frame Relay map or in the plain DLCI list.
            ' found_at_int keeps the last interface that has it.
            For ccounter = 1 To temp_router.[interface](cc).framerelay_map_num_of
                If temp_router.[interface](cc).framerelay_map(ccounter).DLCI = curr.cmds(3) Then
                    found_pvc = True
                    found_at_int = cc
                End If
            Next ccounter

            'this is for the base interface
            For i As Integer = 1 To temp_router.[interface](cc).DLCI_Num_of
                If temp_router.[interface](cc).DLCI(i) = curr.cmds(3) Then
                    found_pvc = True
                    found_at_int = cc
                End If
            Next i
        Next cc

        If found_pvc = True Then
            ' A DLCI already on the current interface is not an error. It falls through so the
            ' IETF option can still be applied.
            If found_at_int <> temp_router.current_interface_number Then
                ' found the PVC, redefine the counter....
                temp_router.show_output = vbCrLf & "%PVC already assigned to "
                ' Indices above number_of_interfaces belong to created sub-interfaces, which
                ' decides the wording of the message.
                If found_at_int > temp_router.number_of_interfaces Then
                    temp_router.show_output = temp_router.show_output & "sub-interface "
                Else
                    temp_router.show_output = temp_router.show_output & "interface "
                End If

                temp_router.show_output = temp_router.show_output & temp_router.[interface](found_at_int).interface_name_pretty
                temp_router.show_output_exist = True
                Exit Sub
            End If
        End If


        'add the DLCI if it does not already exist



        ' if creating a DLCI on a Point-to-point Sub-interface, the
        ' sub-interface keeps only this one DLCI.

        If temp_router.[interface](temp_router.current_interface_number).point_to_point And temp_router.[interface](temp_router.current_interface_number).is_a_Child Then
            ' Slot 1 is overwritten and the count forced to 1, so a DLCI the point-to-point
            ' sub-interface had before is replaced, not added to.
            temp_router.[interface](temp_router.current_interface_number).DLCI(1) = curr.cmds(3)
            ' make point to point
            temp_router.[interface](temp_router.current_interface_number).DLCI_Num_of = 1
            found_pvc_on_main = True
            ' A fourth word of "ietf" sets IETF for this DLCI and for the interface; nothing here
            ' sets it back.
            If curr.cmds(4) = "ietf" Then
                temp_router.[interface](temp_router.current_interface_number).dlci_Encap(temp_router.[interface](temp_router.current_interface_number).DLCI_Num_of) = "IETF"
                temp_router.[interface](temp_router.current_interface_number).layer2_protocol = "IETF"
            End If


        ElseIf found_pvc_on_main = False Then
            ' The count goes up first because the list is 1-based; with 2 DLCIs the new one lands
            ' in slot 3.
            temp_router.[interface](temp_router.current_interface_number).DLCI_Num_of = temp_router.[interface](temp_router.current_interface_number).DLCI_Num_of + 1
            temp_router.[interface](temp_router.current_interface_number).DLCI(temp_router.[interface](temp_router.current_interface_number).DLCI_Num_of) = curr.cmds(3)
            If curr.cmds(4) = "ietf" Then
                temp_router.[interface](temp_router.current_interface_number).dlci_Encap(temp_router.[interface](temp_router.current_interface_number).DLCI_Num_of) = "IETF"
                temp_router.[interface](temp_router.current_interface_number).layer2_protocol = "IETF"
            End If
        ElseIf curr.cmds(4) = "ietf" Then
            ' update the ENCAP line for the PVC
            temp_router.[interface](temp_router.current_interface_number).dlci_Encap(sub_int_num) = "IETF"
        End If
    End Sub

    'This routine removes the DLCI from an interface.
    Public Sub Remove_DlCI(ByRef DLCI As String)
        Dim remove_array As Boolean = False


        With temp_router.[interface](temp_router.current_interface_number)

            ' From the first match on, each slot takes the value of the next one, and the loop
            ' stops before copying into the last slot. Example: removing 200 from 100, 200, 300
            ' gives 100, 300 and a count of 2, while the slot past the count still holds 300.
            For i As Integer = 1 To .DLCI_Num_of
                If remove_array Then
                    If i = .DLCI_Num_of Then
                        Exit For
                    End If
                End If
                If .DLCI(i) = DLCI Then
                    remove_array = True
                End If

                If remove_array = True Then
                    .DLCI(i) = .DLCI(i + 1)
                End If
            Next i

            ' An unknown DLCI leaves both the list and the count unchanged.
            If remove_array Then
                .DLCI_Num_of = .DLCI_Num_of - 1
            End If
        End With
    End Sub


    ' Produce debugging output for PPP authentication
    Friend Sub debug_PPP_Authentication(ByRef router As router_type, ByRef interface_Num As Short)
        ' Removing "rial" shortens the name in the trace, so "Serial0" shows as "Se0".
        Dim int_name As String = Replace(temp_router.[interface](interface_Num).interface_name_pretty, "rial", "")

        ' Apart from the interface name, the local address and the route target, every line is
        ' fixed text, so the trace is the same on each call.
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} PPP: Treating connection as a dedicated line", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} PPP: Phase is ESTABLISHING, Active Open [0 sess, 1 load]", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP: O CONFREQ [Closed] id 15 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP:    MagicNumber 0x00118F3A (0x050600118F3A)", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP: I CONFREQ [REQsent] id 2 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP:    MagicNumber 0x0227C7F9 (0x05060227C7F9)", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP: O CONFACK [REQsent] id 2 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP:    MagicNumber 0x0227C7F9 (0x05060227C7F9)", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP: I CONFACK [ACKsent] id 15 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP:    MagicNumber 0x00118F3A (0x050600118F3A)", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} LCP: State is Open", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} PPP: Phase is UP [0 sess, 1 load]", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP: O CONFREQ [Closed] id 2 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP:    Address 172.30.102.1 (0x0306AC1E6601)", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} CDPCP: O CONFREQ [Closed] id 2 len 4", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP: I CONFREQ [REQsent] id 2 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP:    Address 172.30.102.2 (0x0306AC1E6602)", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP: O CONFACK [REQsent] id 2 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP:    Address 172.30.102.2 (0x0306AC1E6602)", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} CDPCP: I CONFREQ [REQsent] id 2 len 4", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} CDPCP: O CONFACK [REQsent] id 2 len 4", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP: I CONFACK [ACKsent] id 2 len 10", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP:    Address {1} (0x0306AC1E6601)", int_name, temp_router.[interface](interface_Num).ip_Address)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP: State is Open", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} CDPCP: I CONFACK [ACKsent] id 2 len 4", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} CDPCP: State is Open", int_name)
        frmrouter(temp_router.my_router_number).Logger.LogDebuggingFormat("{0} IPCP: Install route to {1}", int_name, frmrouter(temp_router.my_router_number).Return_Arp_Entry(interface_Num))

    End Sub


    'Before the scheduler starts, a call to this subroutine is made.
    'This subroutine determines where the telnet application is
    '_______________________________________________
    '
    'The subroutine check to see if the user has specified a
    'location of telnet.exe in the Selnero Network Designer.  If so,
    ' the subroutine assigns the Telnet_App_Loc global variable
    'to that location.  If the string "", the user has not specified
    ' a location, and the subroutine will attempt to find it on the
    'machine itself.  The subroutine has three possible phases
    'as follows:
    '
    '   1) the subroutine searches for the telnet.exe
    '      the location of the executable specified in the registry.
    '
    '   2) the subroutine looks in the "System32" folder on the
    '      machine under various operating systems.
    '
    '   3) The subroutine will also look in the "Windows" folder
    '      on the machine.
    '
    '_______________________________________________
    Public Sub Find_Telnet_exe()
        Dim registry_app_location As String
        Dim path As String


        'use the program location, if the user has telnet location specified
        registry_app_location = GetSetting("selnero", "Settings", "telnethome", "")
        ' A stored location is used as it is; the file is not checked again.
        If registry_app_location <> "" Then
            ' if the registry_app_location is already specified, then
            Telnet_App_Loc = registry_app_location
            Exit Sub
        End If

        'I doubt this is really nessicary, but keep as a seperate phase.
        ' use the default directory C:/Windows
        path = NewDir("C:\Windows\telnet.exe", FileAttribute.Normal)
        ' Folders are tried in a fixed order and the first non-empty NewDir result wins. Each hit
        ' is saved with SaveSetting, so later runs take the stored location above and skip the
        ' search.
        If path <> "" Then
            SaveSetting("selnero", "Settings", "telnethome", "C:\Windows\telnet.exe")
            Telnet_App_Loc = "C:\Windows\telnet.exe"
            Exit Sub
        End If


        'I doubt this is really nessicary, but keep as a seperate phase.
        ' use the default directory C:/WINDOWS
        path = NewDir("C:\WINDOWS\telnet.exe", FileAttribute.Normal)
        If path <> "" Then
            Telnet_App_Loc = "C:\WINDOWS\telnet.exe"
            SaveSetting("selnero", "Settings", "telnethome", "C:\WINDOWS\telnet.exe")
            Exit Sub
        End If

        ' use the default directory C:\winnt
        path = NewDir("C:\WINNT\System32\telnet.exe", FileAttribute.Normal)
        If path <> "" Then
            Telnet_App_Loc = "C:\WINNT\System32\telnet.exe"
            SaveSetting("selnero", "Settings", "telnethome", "C:\WINNT\System32\telnet.exe")
            Exit Sub
        End If

        'make sure that for win2000 in Windows system32 dir
        path = NewDir("C:\WINDOWS\System32\telnet.exe", FileAttribute.Normal)
        If path <> "" Then
            Telnet_App_Loc = "C:\Windows\system32\telnet.exe"
            SaveSetting("selnero", "Settings", "telnethome", "C:\WINDOWS\system32\telnet.exe")
            Exit Sub
        End If


        'Check Other as last option.
        ' MUST be last option because of WOW64
        ' C:\Windows\sysnative\telnet.exe
        ' Should not be able to read from this directory from 32 bit applications
        path = NewDir("C:\Windows\sysnative\telnet.exe", FileAttribute.Normal)
        If path <> "" Then
            Telnet_App_Loc = "C:\Windows\sysnative\telnet.exe"
            SaveSetting("selnero", "Settings", "telnethome", "C:\WINDOWS\sysnative\telnet.exe")
            Exit Sub
        End If
        path = ""


        ' if the subroutine has not exited by this point,
        ' the subroutine was unable to find the telnet application
        ' on the computer.
        Telnet_App_Loc = ""
    End Sub

    'This function returns an abbrieviated interface name.  If user
    'enters 'ethernet 0' in the command line, the function will return
    '0.
    Public Function strip_int_name(ByRef interface_Renamed As String) As String
        Dim i As Integer


        Dim new_interface As String
        Dim interface_char As String
        Dim base_interface_char As String
        Dim base_interface As String
        Dim interface_Number As String

        ' Only the first letter picks the full type name, so "f", "fa" and "fastethernet" are all
        ' compared against FASTETHERNET.
        new_interface = UCase(Left(interface_Renamed, 1))
        If new_interface = "E" Then
            base_interface = "ETHERNET" 'typing of only E puts interface in ethernet 0
        ElseIf new_interface = "B" Then
            base_interface = "BRI"
        ElseIf new_interface = "S" Then
            base_interface = "SERIAL"
        ElseIf new_interface = "F" Then
            base_interface = "FASTETHERNET"
        ElseIf new_interface = "V" Then
            base_interface = "VLAN"
        End If

        ' interface_Renamed is ByRef, so the caller's string also loses its spaces.
        interface_Renamed = Replace(interface_Renamed, " ", "")


        ' For all characters in the string...
        For i = 1 To Len(interface_Renamed)
            interface_char = UCase(Mid(interface_Renamed, i, 1))
            base_interface_char = Mid(base_interface, i, 1)

            If interface_char <> base_interface_char Then
                Exit For
            End If

        Next i
        ' If every character matched, as with "ethernet" alone, i is one past the length and an
        ' empty string is returned.
        interface_Number = Right(interface_Renamed, Len(interface_Renamed) - i + 1)


        strip_int_name = interface_Number

    End Function


    'Will be made to return the tab opperant to put on an interface command
    Public Function Return_Special_Tab(ByRef line_cmd As String) As String
        Dim int_type As String
        Return_Special_Tab = ""
        If curr.foundcmds(1) = "interface" Then
            int_type = LCase(Left(curr.cmds(2), 1))
            If int_type = "e" Then
                Return_Special_Tab = "Ethernet "
            ElseIf int_type = "f" Then
                Return_Special_Tab = "FastEthernet "
            ElseIf int_type = "s" Then
                Return_Special_Tab = "Serial "
            ElseIf int_type = "v" Then
                Return_Special_Tab = "Vlan "
            ElseIf int_type = "l" Then
                Return_Special_Tab = "Loopback "
            End If
        End If
    End Function


    'function takes a time in seconds, and changes
    ' it into day, hours, min, and seconds, as requested.
    Public Function Format_Time(ByRef time As Integer, ByVal format As SelectionOption) As String

        ' Worked example: 93784 seconds is 1 day (86400), 2 hours (7200), 3 minutes (180) and 4
        ' seconds.
        Dim second As Short
        Dim min As Short
        Dim hour As Short
        Dim day As Short
        Dim temp_time As Integer
        Dim holder As String = String.Empty
        Dim formatted_time As String

        'This section gets the days, hours and minutes in seconds.

        If time >= 86400 Then
            'gets the number of days
            If time < 90000 Then
                day = 1
                holder = "1 day, "
            Else
                temp_time = time \ 86400
                day = temp_time
                holder = Str(Int(temp_time)) & " days, "
            End If
        End If


        ' time is ByRef, so the caller's variable ends up holding only the seconds part; 93784
        ' becomes 4.
        time = time Mod 86400
        If time > 3599 Then
            If time < 7200 Then
                holder = "1 hour, "
                hour = 1
            Else
                'gets the number of hours
                temp_time = time \ 3600
                hour = temp_time
                holder = holder & Str(Int(temp_time)) & " hours, "
            End If
        End If


        time = time Mod 3600
        If time > 119 Then
            ' more than two minutes
            temp_time = time \ 60
            min = temp_time
            holder = holder & Str(Int(temp_time)) & " minutes"
        ElseIf time > 59 And time < 120 Then
            ' less than two minutes
            holder = holder & "1 minute"
            min = 1
        Else
            ' less than one minute
            holder = holder & "0 minutes"
        End If
        time = time Mod 60

        second = time

        ' The long form always shows days, hours and minutes, even when zero, and never seconds.
        ' For example, 93784 gives "1 day, 2 hours, 3 minutes".
        If format = SelectionOption.long Then
            If day <> 1 Then
                formatted_time = day & " days, "
            Else
                formatted_time = "1 day, "
            End If
            If hour <> 1 Then
                formatted_time = formatted_time & hour & " hours, "
            Else
                formatted_time = formatted_time & "1 hour, "
            End If
            If min <> 1 Then
                formatted_time = formatted_time & min & " minutes"
            Else
                formatted_time = formatted_time & "1 minute"
            End If
        ElseIf format = SelectionOption.shortterm Then
            ' When there are days, the short form drops minutes and seconds, so 93784 gives
            ' "1d2h". Without days, 3725 gives "01:02:05".
            If day > 0 Then
                formatted_time = day & "d" & hour & "h"
            Else
                If hour > 9 Then
                    formatted_time = hour & ":"
                Else
                    formatted_time = "0" & hour & ":"
                End If
                If min > 9 Then
                    formatted_time = formatted_time & min & ":"
                Else
                    formatted_time = formatted_time & "0" & min & ":"
                End If
                If second > 9 Then
                    formatted_time = formatted_time & second
                Else
                    formatted_time = formatted_time & "0" & second
                End If
            End If
        ElseIf format = SelectionOption.decim Then
            ' This form uses hours, minutes and seconds only, so whole days are dropped from the
            ' output.
            formatted_time = Precision(hour, 2, "Right", "0") & ":"
            formatted_time = formatted_time & Precision(min, 2, "Right", "0") & ":"
            formatted_time = formatted_time & Precision(second, 2, "Right", "0")
        Else
            formatted_time = ""
            If day > 0 Then
                If day = 1 Then
                    formatted_time = "1 day, "
                Else
                    formatted_time = day & " days, "
                End If
            End If
            If hour > 0 Then
                If hour = 1 Then
                    formatted_time = formatted_time & "1 hour, "
                Else
                    formatted_time = formatted_time & hour & " hours, "
                End If
            End If
            If min > 0 Then
                If min = 1 Then
                    formatted_time = formatted_time & "1 minute, "
                Else
                    formatted_time = formatted_time & min & " minutes, "
                End If
            End If
            If second > 0 Then
                If second = 1 Then
                    formatted_time = formatted_time & "1 second, "
                Else
                    formatted_time = formatted_time & second & " seconds, "
                End If
            End If

            ' This removes the trailing ", ". When every part is zero, nothing was added and the
            ' result stays empty.
            If Len(formatted_time) >= 2 Then
                formatted_time = Left(formatted_time, Len(formatted_time) - 2)
            End If
        End If

        Return formatted_time
    End Function

    Public Sub Dialer_Map_Commands()
        'dialer map command format
        ' dialer map [protocol] [next-hop-address][name [hostname]][broadcast][class [dialer-class]]
        ' [dial-string[:isdn-subaddress]]

        Dim found As Boolean
        Dim temp_dialer_map As dialer_map_type
        Dim i As Integer
        Dim PhoneNumber As String
        Dim index As Integer

        ' Any runtime error below moves on to the next statement, so a bad token leaves fields
        ' unset instead of stopping the command.
        On Error Resume Next
        'dialer map (protocol) ip/mac (number) broadcast name (rtr_name) speed 56/64
        ' protocol is not been worried about right now...

        If Not Is_Ip_Valid(curr.cmds(4)) Then
            Invalid_Input()
            Exit Sub
        End If
        temp_dialer_map.ip = curr.cmds(4)

        ' Words 5 to 10 are scanned in any order, and "name" and "speed" take the word after them.
        For i = 5 To 10
            Select Case curr.foundcmds(i)
                Case "broadcast"
                    temp_dialer_map.Allows_broadcasts = True
                Case "name"
                    temp_dialer_map.RouterName = curr.cmds(i + 1)
                Case "speed"
                    temp_dialer_map.Speed = curr.foundcmds(i + 1)
                Case Else
                    ' Only a numeric word of exactly 7 characters is taken as the number, and a
                    ' later one replaces an earlier one.
                    If IsNumeric(curr.cmds(i)) And Len(curr.cmds(i)) = 7 Then
                        PhoneNumber = curr.cmds(i)
                        temp_dialer_map.number = PhoneNumber
                    End If
            End Select
        Next i

        temp_dialer_map.line = curr.full_cmd

        ' Check to see if dialer already exists...
        With temp_router.[interface](temp_router.current_interface_number)
            For i = 1 To .dialer_map_number_of
                ' A map counts as the same only when both the IP and the number match. The same IP
                ' with another number makes a new entry.
                If temp_dialer_map.ip = .dialer_map(i).ip And temp_dialer_map.number = .dialer_map(i).number Then
                    found = True
                    Exit For
                End If
            Next i

            ' Exit For leaves i on the match, so an update overwrites that entry in place.
            If found Then
                index = i
            Else
                index = .dialer_map_number_of + 1
                .dialer_map_number_of = index
            End If

            If curr.a_NO_command = False Then
                .dialer_map(index) = temp_dialer_map
            Else
                ' If a no command
                For i = index To .dialer_map_number_of
                    .dialer_map(i) = .dialer_map(i + 1)
                Next i

                .dialer_map_number_of = .dialer_map_number_of - 1
            End If

        End With
    End Sub

    ' This function returns the next IP Address.
    ' (ie: 172.16.5.6 returns 172.16.5.7)
    Public Function Find_Next_IP_Add(ByRef ipadd As String, ByRef submask As String)
        Dim octet() As String
        ' ipadd must have four dot-separated numeric parts. Fewer parts, or a part that is not a
        ' number, make the indexing or CShort below throw.
        octet = Split(ipadd, ".")


        ' just increase the final part by 1
        octet(4 - 1) = CShort(octet(4 - 1)) + 1

        If octet(4 - 1) > 254 Then
            octet(4 - 1) = "1" '0 not allowed!

            ' if the number is 256... back to zero!
            octet(3 - 1) = CShort(octet(3 - 1)) + 1
            If octet(3 - 1) > 254 Then
                octet(3 - 1) = "0"
                octet(2 - 1) = CShort(octet(2 - 1)) + 1
                If octet(2 - 1) > 254 Then
                    octet(2 - 1) = "0"
                    octet(1 - 1) = CShort(octet(1 - 1)) + 1
                End If
            End If
        End If
        Find_Next_IP_Add = octet(1 - 1) & "." & octet(2 - 1) & "." & octet(3 - 1) & "." & octet(4 - 1)
    End Function

End Module
End Namespace
