' Holds command helpers for the simulated device being configured: frame-relay map add and remove,
' TFTP config storage, device-name resolution and a gate that decides whether a command may run.
' The helpers work on the shared temp_router and on the parsed command words in curr.cmds, and
' report errors by filling temp_router.show_output and setting show_output_exist. add_frame_map
' asks Is_Command_Allowed before it changes anything, so in book mode a map is only added when its
' argument text is on the active whitelist. Is_Command_Allowed reads the global flags Book_Mode,
' DemoMode, Book_Publisher and useDemoCommandSet, so its answer depends on how those were set
' beforehand.
Option Strict Off
Option Explicit On
Imports log4net
Imports System.Reflection
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text.RegularExpressions
Imports nsParser
Imports nsLicenseServer

Namespace nsEngine
Partial Module Various_Functions

    Private Const PROCESS_VM_READ As Integer = 16

    ''' <summary>
    ''' Appends one named config to the router's 1-based tftp_configs table, using the slot after
    ''' tftp_configs_num_of and then advancing that count.
    ''' </summary>
    Public Sub AddConfigToTftpServer(ByRef pRouter As router_type, ByVal pContent As String)
        Dim indexFile As Integer
        Dim insertionIndex As Integer
        'string in tftp_config -  filename $ contents
        insertionIndex = pRouter.tftp_configs_num_of + 1

        ' pContent is expected to hold a "$"; the name is everything before it, and the contents
        ' start two characters after it, so one separator character is skipped. Example: "cfg$
        ' abc" (length 8) gives "$" at 4, name Left(3) = "cfg", contents Right(8-4-1 = 3) = "abc".
        indexFile = InStr(1, pContent, "$")

        'extract the filename portion
        pRouter.tftp_configs(insertionIndex).Filename = Left(pContent, indexFile - 1)

        'extract the contents of the config
        pRouter.tftp_configs(insertionIndex).Config = Right(pContent, Len(pContent) - indexFile - 1)

        'increase tftp config index
        pRouter.tftp_configs_num_of = insertionIndex
    End Sub

    ''' <summary>
    ''' Adds or rewrites a static frame-relay map on the current interface from curr.cmds(4) (IP
    ''' address), curr.cmds(5) (DLCI) and the optional words in curr.cmds(6) and curr.cmds(7).
    ''' </summary>
    Sub add_frame_map()
        Dim i, newm, j As Integer
        Dim interface_int As Integer
        Dim alreadyexists, new_exists As Boolean
        Dim nindex As Short
        alreadyexists = False
        new_exists = False
        If Is_Command_Allowed(curr.cmds(4), curr.cmds(5), "") = False Then Exit Sub
        ' Only a valid IP with a DLCI from 16 to 1027 is handled; any other input leaves the maps
        ' untouched and prints nothing.
        If ip_routines.Is_Ip_Valid(curr.cmds(4)) AndAlso (CShort(curr.cmds(5)) > 15 And CShort(curr.cmds(5)) < 1028) Then
            interface_int = temp_router.current_interface_number
            ' The first scan looks only at the current interface. A matching IP with the same DLCI
            ' marks the entry for rewriting in place, while the same IP with another DLCI is
            ' refused.
            For i = 1 To temp_router.interface(interface_int).framerelay_map_num_of
                If curr.cmds(4) = temp_router.interface(interface_int).framerelay_map(i).ip Then
                    If curr.cmds(5) <> temp_router.interface(interface_int).framerelay_map(i).DLCI Then
                        GoTo Address_Already_In_Map
                    Else
                        alreadyexists = True
                        newm = i
                    End If
                End If
            Next
            ' The second scan covers physical interfaces and then created sub-interfaces, in both
            ' the map tables and the plain DLCI lists. nindex keeps the last interface where the
            ' DLCI was seen.
            For j = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                For i = 1 To temp_router.interface(j).framerelay_map_num_of
                    If temp_router.interface(j).framerelay_map(i).DLCI = curr.cmds(5) Then
                        new_exists = True
                        nindex = CShort(j)
                    End If
                Next i
                For i = 1 To temp_router.interface(j).DLCI_Num_of
                    If temp_router.interface(j).DLCI(i) = curr.cmds(5) Then
                        new_exists = True
                        nindex = CShort(j)
                    End If
                Next i
            Next j
            ' A DLCI already in use is refused, except when the same IP/DLCI pair already sits on
            ' this interface and that interface is also the last place the DLCI was found.
            If new_exists AndAlso Not (alreadyexists AndAlso nindex = interface_int) Then
                temp_router.show_output = vbCrLf & "%PVC already assigned to "
                ' Created interfaces are numbered after the physical ones, so an index above
                ' number_of_interfaces is reported as a sub-interface.
                If nindex > temp_router.number_of_interfaces Then
                    temp_router.show_output = temp_router.show_output & "sub-interface "
                Else
                    temp_router.show_output = temp_router.show_output & "interface "
                End If
                temp_router.show_output = temp_router.show_output & temp_router.interface(nindex).interface_name_pretty
                temp_router.show_output_exist = True
                Exit Sub
            End If
            ' A new pair takes the next slot and raises the count first, so the writes below land
            ' inside the counted range.
            If Not alreadyexists Then
                newm = temp_router.interface(interface_int).framerelay_map_num_of + 1
                temp_router.interface(interface_int).framerelay_map_num_of = CShort(newm)
            End If
            temp_router.interface(interface_int).framerelay_map(newm).DLCI = CShort(curr.cmds(5))
            temp_router.interface(interface_int).framerelay_map(newm).ip = curr.cmds(4)
            temp_router.interface(interface_int).framerelay_map(newm).type = "static"
            ' Any word other than exactly "ietf" in the sixth position, including none, gives
            ' cisco encapsulation; rewriting an existing entry resets it the same way.
            If curr.cmds(6) = "ietf" Then
                temp_router.interface(interface_int).framerelay_map(newm).encapsulation = "ietf"
            Else
                temp_router.interface(interface_int).framerelay_map(newm).encapsulation = "cisco"
            End If
            ' "br" as part of either optional word, such as "broadcast" or "ietf broadcast", turns
            ' broadcasts on. This routine only ever sets the flag, so rewriting an entry without
            ' it leaves an earlier True in place.
            If InStr(1, curr.cmds(6), "br") <> 0 Or InStr(1, curr.cmds(7), "br") <> 0 Then
                temp_router.interface(interface_int).framerelay_map(newm).Allows_broadcasts = True
                Exit Sub
            End If

            ' Leaves before the label so that a successful add does not print the address-in-map
            ' error.
            Exit Sub
Address_Already_In_Map:
            temp_router.show_output = vbCrLf & "%Address already in map"
            temp_router.show_output_exist = True
        End If

    End Sub

    ''' <summary>
    ''' Removes the map matching curr.cmds(4) and curr.cmds(5) from interface number_int and, for a
    ''' sub-interface, also from its parent. Entries are closed up by shifting later ones down one
    ''' slot.
    ''' </summary>
    Sub Remove_Frame_Map(ByRef number_int)
        Dim i, j As Integer
        Dim delete_started As Boolean
        delete_started = False
        For i = 1 To temp_router.interface(number_int).framerelay_map_num_of
            ' After a match, each slot takes the value of the next one until the last counted slot
            ' is reached. Example: count 3 with the match at 2 copies slot 3 into 2, stops at i =
            ' 3, and the count drops to 2.
            If delete_started And i = temp_router.interface(number_int).framerelay_map_num_of Then Exit For
            ' The DLCI is compared numerically. A match on the last slot copies the slot after it
            ' into place, and the count decrement below then drops it.
            If CDbl(temp_router.interface(number_int).framerelay_map(i).DLCI) = CShort(curr.cmds(5)) AndAlso _
            temp_router.interface(number_int).framerelay_map(i).ip = curr.cmds(4) Then
                delete_started = True
            End If
            If delete_started Then temp_router.interface(number_int).framerelay_map(i) = temp_router.interface(number_int).framerelay_map(i + 1)
        Next i

        If delete_started Then temp_router.interface(number_int).framerelay_map_num_of = CShort(temp_router.interface(number_int).framerelay_map_num_of - 1)
        ' Cleared so that the parent search starts without carrying over the child's result.
        delete_started = False
        ' A sub-interface's maps are also held by its parent, so the first parent entry with the
        ' same IP and DLCI is removed too.
        If temp_router.interface(number_int).is_a_Child Then
            For i = 1 To temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map_num_of
                If temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map(i).DLCI = curr.cmds(5) AndAlso _
                temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map(i).ip = curr.cmds(4) Then GoTo Parent_Entry_Found
            Next i
            ' No parent entry was found, so delete_started stays False and the parent is left
            ' unchanged.
            GoTo next_step
Parent_Entry_Found:
            ' j keeps the index of the matching parent entry, where the shift starts.
            j = i
            delete_started = True
next_step:
            If delete_started Then
                ' Shifts the entries after j down one slot. If j is the last entry, the loop runs
                ' zero times and only the count decrement removes it.
                For i = j To temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map_num_of - 1
                    temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map(i) = _
                    temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map(i + 1)
                Next i
                temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map_num_of = CShort(temp_router.interface(temp_router.interface(number_int).Parent_int_number).framerelay_map_num_of - 1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns a user-given device name into the internal "Router&lt;n&gt;" slot name, which is also
    ''' written back through the ByRef argument. Slots are numbered routers first, then switches,
    ''' then PCs.
    ''' </summary>
    Function Return_Device_name(ByRef device_name As String) As String
        Dim device_int, i As Integer
        ' The word test ignores case, but Replace does not. Only a name that is left as a number
        ' once the exact "Router", "Switch" or "PC" is taken out is read as a slot; any other name
        ' (such as a hostname holding one of these words) is looked up as a hostname.
        If InStr(1, LCase(device_name), "router") AndAlso IsNumeric(Replace(device_name, "Router", "")) Then
            device_int = CInt(Replace(device_name, "Router", ""))
            ' A number above the device count sets device_int to 0, so the name is then tried as a
            ' hostname below.
            If device_int > Number_Of_Routers Then
                device_int = 0
            Else
                device_name = "Router" & device_int
            End If
        ElseIf InStr(1, LCase(device_name), "switch") AndAlso IsNumeric(Replace(device_name, "Switch", "")) Then
            device_int = CInt(Replace(device_name, "Switch", ""))
            If device_int > Number_Of_Switches Then
                device_int = 0
            Else
                ' Switches follow the routers. Example: with 2 routers, "Switch2" becomes slot 4,
                ' "Router4".
                device_int = Number_Of_Routers + device_int
                device_name = "Router" & device_int
            End If
        ElseIf InStr(1, LCase(device_name), "pc") AndAlso IsNumeric(Replace(device_name, "PC", "")) Then
            device_int = CInt(Replace(device_name, "PC", ""))
            If device_int > Number_OF_PCS Then
                device_int = 0
            Else
                ' PCs follow routers and switches. Example: with 2 routers and 3 switches, "PC1"
                ' becomes slot 6, "Router6".
                device_int = Number_Of_Routers + Number_Of_Switches + device_int
                device_name = "Router" & device_int
            End If
        Else
            ' Any other name is matched exactly, case included, against Device_Hostnames. A name
            ' that matches nothing is returned unchanged.
            For i = 1 To number_of_devices
                If device_name = Device_Hostnames(i) Then
                    device_name = "Router" & i
                    Exit For
                End If
            Next i
        End If
        ' device_int is never set in the hostname branch, so this second lookup also runs after
        ' that branch, now on the name that branch may already have rewritten.
        If device_int = 0 Then
            For i = 1 To number_of_devices
                If device_name = Device_Hostnames(i) Then
                    device_name = "Router" & i
                    Exit For
                End If
            Next i
        End If
        Return_Device_name = device_name
    End Function
    ''' <summary>
    ''' Returns whether the command words may run under the current mode flags. Outside book mode
    ''' the answer is simply Not DemoMode. In book mode with publisher 4 it defers to
    ''' IS_CCNP_Command_Denied, and with any other publisher it checks the joined words against a
    ''' fixed whitelist.
    ''' </summary>
    Function Is_Command_Allowed(ByRef cmd1 As String, ByRef cmd2 As String, ByRef cmd3 As String) As Boolean
        Dim mystr() As String
        Dim i As Integer
        Dim foundit As Boolean
        Dim Check_Result As Boolean
        Dim Switch_Router As Boolean

        Dim CombinedStr As String

        ' Whitelist slots are filled by index below; indexes that are never assigned stay Nothing.
        ReDim mystr(500)

        ' Book mode skips the three outside-book-mode tests, so Is_it_there is only reached with
        ' Book_Mode True.
        If Book_Mode = True Then
            Check_Result = True
            GoTo Is_it_there
        End If

        ' With Book_Mode False these tests cover both DemoMode values, so control always goes to
        ' Finished before the label.
        If DemoMode = False And Book_Publisher <> 4 Then
            Check_Result = True
            GoTo Finished
        End If
        If DemoMode = False And Book_Mode = False Then
            Check_Result = True
            GoTo Finished
        End If
        If DemoMode = True And Book_Mode = False Then
            Check_Result = False
            GoTo Finished
        End If
Is_it_there:
        ' Publisher 4 uses a deny check instead of a whitelist: a command is allowed unless
        ' IS_CCNP_Command_Denied reports it.
        If Book_Mode = True And Book_Publisher = 4 Then
            If IS_CCNP_Command_Denied(cmd1, cmd2, cmd3) Then
                Check_Result = False
            Else
                Check_Result = True
            End If
            GoTo Finished
        End If

        'combine a cmd string for checks in larger commands
        If cmd1 <> "" And cmd2 <> "" And cmd3 <> "" Then
            CombinedStr = cmd1 & " " & cmd2 & " " & cmd3
        End If

        If cmd1 <> "" And cmd2 <> "" And cmd3 = "" Then
            CombinedStr = cmd1 & " " & cmd2
        End If
        If cmd1 <> "" And cmd2 = "" And cmd3 = "" Then
            CombinedStr = cmd1
        End If

        ' Book_Publisher picks the list of accepted argument strings. Each branch sets i to the
        ' highest index to compare, and later assignments to an index replace earlier ones.
        Check_Result = True
        If Book_Publisher = 3 Then

            mystr(1) = "configure terminal"
            mystr(2) = "cisco"
            mystr(3) = "163.1.1.211"
            mystr(4) = "163.1.1.212"
            mystr(5) = "163.1.1.213 255.255.255.128"
            mystr(6) = "163.1.2.221"
            mystr(7) = "163.1.3.231"
            mystr(8) = "163.1.3.232"
            mystr(10) = "163.1.1.212 255.255.255.128"
            mystr(11) = "163.1.1.213"
            mystr(12) = "163.1.1.201 255.255.255.128"
            mystr(13) = "163.1.12.201 255.255.255.128"
            mystr(14) = "163.1.13.201 255.255.255.128"
            mystr(15) = "163.1.2.202 255.255.255.128"
            mystr(16) = "163.1.12.202 255.255.255.128"
            mystr(17) = "163.1.23.202 255.255.255.128"
            mystr(18) = "163.1.3.203 255.255.255.128"
            mystr(19) = "163.1.13.203 255.255.255.128"
            mystr(20) = "163.1.23.203 255.255.255.128"
            mystr(21) = "163.1.1.1"
            mystr(22) = "163.1.1.2"
            mystr(23) = "163.1.1.3"
            mystr(24) = "163.1.0.0"
            mystr(25) = "rip"
            mystr(26) = "ppp"
            mystr(27) = "cisco"
            mystr(28) = "0 15"
            mystr(29) = "83"
            mystr(30) = "163.1.3.0"
            mystr(31) = "any"
            mystr(32) = "10.1.1.1"
            mystr(33) = "default-gateway 163.1.1.201"
            mystr(34) = "163.1.13.203"
            mystr(48) = "16:52:30"
            mystr(49) = "16:52:30 31 dec"
            mystr(50) = "16:52:30 31 dec 2001"

            mystr(53) = "172.30.101.101 255.255.255.0"
            mystr(54) = "default-gateway 172.30.101.1"
            mystr(55) = "fred"
            mystr(35) = "5 $1$VOLh$pkIe0Xjx2sgigz/Y6Gtls"
            mystr(56) = "no"

            mystr(57) = "172.30.102.2 255.255.255.0"
            mystr(58) = "2"
            mystr(59) = "172.30.103.2 255.255.255.0"
            mystr(60) = "172.30.102.2"
            mystr(36) = "172.30.103.2"
            mystr(36) = "172.30.101.1 255.255.255.0"
            mystr(37) = "172.30.101.1"

            mystr(62) = "1"
            mystr(63) = "R2 172.30.102.2 172.30.103.2"

            mystr(65) = "168.11.11.101 255.255.255.192"
            mystr(66) = "168.11.12.102 255.255.255.192"
            mystr(67) = "168.11.13.103 255.255.255.192"
            mystr(68) = "168.11.123.201 255.255.255.192"
            mystr(69) = "168.11.123.202 255.255.255.192"
            mystr(70) = "168.11.123.203 255.255.255.192"
            mystr(71) = "frame-relay"
            mystr(72) = "502"
            mystr(73) = "503"
            mystr(74) = "igrp 1"
            mystr(243) = "304"
            mystr(244) = "170.1.9.4 255.255.254.0"
            mystr(242) = "igrp"
            mystr(241) = "igrp transactions"

            mystr(75) = "168.11.0.0"
            mystr(76) = "501"
            mystr(77) = "168.11.0.0"

            mystr(78) = "168.11.12.64 255.255.255.192 168.11.123.202"
            mystr(79) = "168.11.11.64 255.255.255.192 168.11.123.201"
            mystr(80) = "168.11.13.64 255.255.255.192 168.11.123.203"

            mystr(81) = "168.11.123.202 502"
            mystr(82) = "168.11.123.201 501"
            mystr(83) = "168.11.123.103 503"
            mystr(85) = "168.11.11.80"

            mystr(86) = "170.1.2.11"
            mystr(87) = "170.1.2.12"
            mystr(88) = "170.1.4.21"
            mystr(89) = "170.1.6.31"
            mystr(90) = "170.1.6.32"

            mystr(91) = "170.1.8.41"
            mystr(92) = "170.1.8.42"

            mystr(93) = "170.1.3.1 255.255.254.0"
            mystr(94) = "170.1.10.1 255.255.254.0"
            mystr(95) = "170.1.12.1 255.255.254.0"
            mystr(96) = "170.1.14.1 255.255.254.0"

            mystr(97) = "170.1.5.2 255.255.254.0"
            mystr(98) = "170.1.10.2 255.255.254.0"
            mystr(99) = "170.1.7.3 255.255.254.0"
            mystr(100) = "170.1.12.3 255.255.254.0"
            mystr(101) = "170.1.9.4"
            mystr(102) = "170.1.14.4 255.255.254.0"

            mystr(103) = "170.1.2.101"
            mystr(103) = "170.1.5.2"
            mystr(104) = "170.1.2.102"
            mystr(105) = "170.1.4.103"
            mystr(106) = "302"
            mystr(107) = "303"
            mystr(108) = "304 ietf"
            mystr(109) = "170.1.0.0"
            mystr(110) = "301"
            mystr(111) = "frame relay ietf"

            mystr(238) = "rip events"
            mystr(239) = "igrp events"
            mystr(115) = "41"
            mystr(117) = "42"
            mystr(119) = "43"
            mystr(123) = "40"
            mystr(148) = "10.1.1.1"

            mystr(155) = "10.0.0.0"

            mystr(168) = "multipoint"
            mystr(169) = "54"
            mystr(170) = "55"
            mystr(172) = "53"
            mystr(173) = "51"
            mystr(174) = "52"
            mystr(175) = "55"
            mystr(177) = "501"
            mystr(179) = "502"
            mystr(181) = "503"
            mystr(185) = "500"

            mystr(195) = "172.30.103.0"
            mystr(236) = "172.30.102.1 255.255.255.0"
            mystr(196) = "172.30.103.2 255.255.255.0"
            mystr(197) = "172.30.101.0 255.255.255.0 172.30.102.1"
            mystr(198) = "172.30.0.0"
            mystr(199) = "172.30.103.2 80"
            mystr(200) = "http server"
            mystr(201) = "frame-relay intf-type dce"

            mystr(202) = "frame-relay route 202 interface serial1 201"
            mystr(203) = "frame-relay route 201 interface serial0 202"

            mystr(204) = "172.30.104.2"
            mystr(205) = "172.30.104.1"
            mystr(206) = "inverse-arp"
            mystr(207) = "inarp"
            mystr(208) = "172.30.104.2 202"
            mystr(209) = "172.30.104.1 201"
            mystr(210) = "hdlc"
            mystr(244) = "202"
            mystr(245) = "201"

            mystr(211) = "frame-relay ietf"
            mystr(212) = "2 barney-2"
            mystr(213) = "3 wilma-3"
            mystr(214) = "172.16.3.0 255.255.255.0 172.16.2.1"
            mystr(215) = "dialer-group 1"
            mystr(216) = "dialer-group 2"

            mystr(217) = "dialer-list 1"
            mystr(218) = "dialer-list 2"
            mystr(219) = "172.16.3.0 255.255.255.0 172.16.2.1"
            mystr(220) = "dialer-list 2 protocol list 101"

            mystr(221) = "14045551234"
            mystr(222) = "172.16.3.0 255.255.255.0 172.16.2.1"
            mystr(223) = "172.16.4.0 255.255.255.0 172.16.2.3"
            mystr(240) = "172.16.2.2 255.255.255.0"

            mystr(224) = "LosAngeles Clark"
            mystr(225) = "GothamCity Bruce"
            mystr(226) = "dialer-list 2 protocol list 101"
            mystr(227) = "chap"
            mystr(228) = "igrp 6"
            mystr(229) = "172.16.0.0"
            mystr(230) = "idle-timeout 300"
            mystr(231) = "fast-idle 120"
            mystr(241) = "172.16.2.3"
            mystr(260) = "555555111101"
            mystr(231) = "555555222202"

            mystr(232) = "172.16.2.3 broadcast name GothamCity 19999999999"
            mystr(233) = "172.16.2.1 broadcast name LosAngeles 14045551234"
            mystr(234) = "basic-ni1"
            mystr(235) = "SanFrancisco Clark"

            mystr(250) = "304"
            mystr(251) = "170.1.9.4 255.255.255.254.0"
            mystr(252) = "igrp"
            mystr(253) = "igrp transactions"
            mystr(254) = "no debug all"
            mystr(255) = "access-group 101"
            mystr(256) = "access-group fred"

            mystr(257) = "10.1.1.1 255.255.255.0"
            mystr(258) = "access-list extended"
            mystr(259) = "172.30.104.1 255.255.255.0"
            mystr(261) = "172.30.104.2 255.255.255.0"
            mystr(262) = "172.30.102.2 255.255.255.0"
            mystr(263) = "172.30.101.1 255.255.255.0"
            mystr(264) = "172.30.101.101 255.255.255.0"

            mystr(265) = "180.1.1.1 255.255.255.0"
            mystr(266) = "180.1.2.1 255.255.255.0"
            mystr(267) = "180.1.3.1 255.255.255.0"
            mystr(268) = "180.1.10.1 255.255.255.0"
            mystr(269) = "180.1.0.0"

            mystr(271) = "180.1.1.2 255.255.255.0"
            mystr(272) = "180.1.11.2 255.255.255.0"

            mystr(274) = "180.1.2.3 255.255.255.0"
            mystr(273) = "180.1.12.3 255.255.255.0"

            mystr(275) = "180.1.3.4 255.255.255.0"
            mystr(276) = "180.1.13.4 255.255.255.0"

            mystr(277) = "barney-2"
            mystr(278) = "wilma-3"

            mystr(279) = "client"

            mystr(280) = "101 in"
            mystr(281) = "fred in"
            mystr(282) = "102 in"
            mystr(283) = "170.1.9.4 255.255.254.0"
            mystr(284) = "101"
            mystr(285) = "103 in"
            mystr(286) = "104 in"
            mystr(287) = "168.11.123.203 203"
            mystr(288) = "168.11.123.201 503"
            mystr(289) = "168.11.123.203 503"

            foundit = False
            ' All slots up to 289 are compared, so the later entries in the list are included.
            i = 289
        ElseIf Switch_Router Then
            mystr(1) = "configure terminal"
            mystr(2) = "Bob CCENT"
            mystr(3) = "192.168.1.1 255.255.255.0"
            mystr(4) = "Cisco"
            mystr(5) = "CCENT"
            mystr(6) = "172.16.0.1 255.255.0.0"
            mystr(7) = "192.168.2.1 255.255.255.0"
            mystr(8) = "172.16.0.254 255.255.0.0"
            mystr(9) = "rip"
            mystr(10) = "version"
            mystr(11) = "192.168.1.0"
            mystr(12) = "172.16.0.0"
            mystr(13) = "192.168.2.0"
            mystr(14) = "default-gateway 192.168.1.1"
            mystr(15) = "192.168.1.2 255.255.255.0"
            mystr(16) = "192.168.1.4 255.255.255.0"
            mystr(17) = "192.168.1.3 255.255.255.0"
            mystr(18) = "192.168.2.2 255.255.255.0"
            mystr(19) = "default-gateway 192.168.1.1"

            mystr(20) = ""
            mystr(21) = ""
            mystr(22) = ""
            mystr(23) = ""
            mystr(24) = ""
            mystr(25) = ""
            mystr(26) = ""
            mystr(27) = ""
            mystr(28) = ""
            mystr(29) = ""
            mystr(30) = ""
            i = 30
        ElseIf Book_Publisher = 1 Then
            mystr(1) = "configure terminal"
            mystr(2) = "cisco"
            mystr(3) = "2600-2"
            mystr(4) = "2950-1"
            mystr(5) = "192.168.1.2 255.255.255.0"
            mystr(6) = "default-gateway 192.168.1.1"
            mystr(7) = "192.168.1.3 255.255.255.0"
            mystr(8) = "default-gateway 192.168.1.1"
            mystr(9) = "192.168.3.2 255.255.255.0"
            mystr(10) = "default-gateway 192.168.3.1"
            mystr(11) = "192.168.1.1 255.255.255.0"
            mystr(12) = "192.168.2.1 255.255.255.0"
            mystr(13) = "192.168.3.1 255.255.255.0"
            mystr(14) = "192.168.2.2 255.255.255.0"
            mystr(15) = "different"
            mystr(16) = "192.168.3.1"
            mystr(17) = "192.168.1.0 255.255.255.0 192.168.2.1"
            mystr(18) = "192.168.3.0 255.255.255.0 192.168.2.2"
            mystr(19) = "192.168.2.2 255.255.255.0"

            mystr(20) = "192.168.3.0 255.255.255.0 192.168.2.2"
            mystr(21) = "rip"
            mystr(22) = "192.168.1.0"
            mystr(23) = "192.168.2.0"
            mystr(24) = "192.168.3.0"
            mystr(25) = "192.168.1.1 255.255.255.0"
            mystr(26) = "ospf 1"
            mystr(27) = "0.0.0.0"
            mystr(28) = "192.168.3.1 255.255.255.0"

            mystr(29) = "deny any"
            mystr(30) = "permit host 192.168.1.2"
            mystr(31) = "1 in"
            mystr(32) = "10.0.0.0 255.0.0.0 192.168.2.1"
            mystr(33) = "1 permit 192.168.1.0"
            mystr(34) = "ppp"
            mystr(35) = "frame-relay"
            mystr(36) = "192.168.10.1 255.255.255.0"
            mystr(37) = "192.168.10.2 255.255.255.0"
            mystr(38) = "192.168.3.0 255.255.255.0 192.168.10.2"
            mystr(39) = "192.168.1.0 255.255.255.0 192.168.10.1"
            mystr(40) = "192.168.10.1 255.255.255.0"
            mystr(41) = "100"
            mystr(42) = "nothing......"
            mystr(43) = "192.168.11.1 255.255.255.0"
            mystr(44) = "192.168.11.0"
            mystr(45) = "192.168.30.1 255.255.255.0"
            mystr(46) = "192.168.100.0"
            mystr(47) = "permit hostname 0.0.0.255"
            mystr(48) = "chap"
            i = 48
        ElseIf Book_Publisher = 2 Then
            mystr(1) = "configure terminal"
            mystr(2) = "192.168.1.1"
            mystr(3) = "192.168.1.1 255.255.255.192"
            mystr(4) = "192.168.1.2 255.255.255.192"
            mystr(5) = "192.168.1.66 255.255.255.192"
            mystr(6) = "192.168.1.65 255.255.255.192"
            mystr(7) = "192.168.1.129 255.255.255.192"
            mystr(8) = "192.168.1.130 255.255.255.192"
            mystr(9) = "192.168.1.131 255.255.255.192"
            mystr(10) = "192.168.1.132 255.255.255.192"
            mystr(11) = "192.168.1.65"
            mystr(12) = "default-gateway 192.168.1.129"
            mystr(13) = "192.168.1.129"
            mystr(14) = "192.168.1.130"
            mystr(15) = "192.168.1.131"
            mystr(16) = "192.168.1.2"
            mystr(17) = "192.168.1.0 255.255.255.192 192.168.1.66"
            mystr(18) = "192.168.1.128 255.255.255.192 192.168.1.66"
            mystr(19) = "192.168.1.66"
            ' Entries are only filled to 19, so slots 20 to 23 are still unassigned when compared.
            i = 23
        ElseIf Book_Publisher = 0 Then
            mystr(1) = "configure terminal"
            mystr(2) = "10.1.1.5 255.255.255.252"
            mystr(3) = "192.168.100.1 255.255.255.0"
            mystr(4) = "10.0.0.0"
            mystr(5) = "192.168.100.0"
            mystr(6) = "eigrp 100"
            mystr(7) = "10.1.1.6 255.255.255.252"
            mystr(8) = "192.168.200.1 255.255.255.0"
            mystr(9) = "192.168.200.0"
            mystr(10) = "192.168.100.2 255.255.255.0"
            mystr(11) = "192.168.100.1"
            mystr(12) = "192.168.100.2 255.255.255.0"
            mystr(13) = "192.168.200.2 255.255.255.0"
            mystr(14) = "192.168.200.1"
            mystr(15) = "192.168.200.3 255.255.255.0"
            mystr(16) = "192.168.200.1"
            mystr(17) = "192.168.100.3 255.255.255.0"
            mystr(18) = "10.1.1.6 255.255.255.252"
            mystr(19) = "192.168.200.1 255.255.255.0"
            mystr(20) = "192.168.100.2 255.255.255.0"
            mystr(21) = "0.0.0.0"
            mystr(22) = "192.168.100.3 255.255.255.0"
            mystr(23) = "192.168.200.2 255.255.255.0"
            mystr(24) = "192.168.200.3 255.255.255.0"
            mystr(25) = ""
            mystr(26) = ""
            mystr(27) = ""
            mystr(28) = ""
            mystr(29) = ""
            mystr(30) = ""
            mystr(31) = ""
            mystr(32) = ""
            mystr(33) = ""
            mystr(34) = ""
            mystr(35) = ""
            ' The blank entries from 25 onward lie past this bound and are never compared.
            i = 24
        End If
        ' The upper bound is read once when the loop starts, so the value set by the chosen branch
        ' fixes how many entries are checked. A publisher outside 0 to 3 leaves i at 0, nothing is
        ' compared, and the command is refused.
        For i = 1 To i
            ' Both sides are lowercased, so "Configure Terminal" matches "configure terminal".
            If LCase(CombinedStr) = LCase(mystr(i)) Then foundit = True
        Next
        If foundit = True Then
            Check_Result = True
        Else
            Check_Result = False
            ' Only this path prints a message for a refused command. Callers such as add_frame_map
            ' just stop on the False result.
            If Book_Mode = True Then

                Dim demoText As String
                ' The evaluation notice is only composed when useDemoCommandSet is set; otherwise
                ' show_output is still flagged as present but gets no notice text.
                If (useDemoCommandSet) Then
                    demoText = vbCrLf & "****************************"
                    demoText = demoText & vbCrLf & "Thank you for evaluating Selnero NetSim.  This evaluation version has a very limited command set"
                    demoText = demoText & vbCrLf & "included that will only allow you to complete the exact commands required by the demo lab."
                    demoText = demoText & vbCrLf & "Any variance outside of the lab will require you to purchase the full version."
                    demoText = demoText & vbCrLf & "****************************"
                End If
                temp_router.show_output = demoText
                temp_router.show_output_exist = True
            End If
        End If

' Every path ends here with Check_Result holding the decision.
Finished:
        Is_Command_Allowed = Check_Result
    End Function
End Module
End Namespace
