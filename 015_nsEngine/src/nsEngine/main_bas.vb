' Sets up the default router record and the mode tables that the command engine looks up by mode
' number. init_router returns a new router_type in user mode, with hostname "Router", the ">"
' prompt and pre-sized route and MAC arrays. init_variables fills the shared prompts and modename
' arrays, one index per CLI mode, and must run before either table is read. Return_Modename gives
' a mode's name from its own hard-coded list, so a new mode number needs entries in both places.
Option Strict Off
Option Explicit On

Namespace nsEngine
Module main_bas

#Region "Function Init_Router"

    Public Function init_router() As router_type

        Dim i As Integer

        Dim Router As New router_type

        Dim ans As router_type


        ' Initialize runs first; the assignments after it set the starting mode, hostname and
        ' prompt.
        Router.Initialize()

        Router.mode = UserMode
        Router.hostname = "Router"

        Router.mode = UserMode
        ' ">" is the same suffix that init_variables gives mode 2.
        Router.curr_prompt = ">"

        ' ReDim with an upper bound of 80 gives 81 slots, indices 0 to 80; mac_table likewise gets
        ' 21 slots, 0 to 20.
        ReDim Router.ip_routes_possible(80)
        ReDim Router.mac_table(20)


        'Now initialize all the redistribution into ..... (commands) 

        For i = 0 To 7
            ' Indices run from 0 to 7, so REDISTRIBUTION must hold at least eight entries; each
            ' one is initialized separately.
            Router.rtr.REDISTRIBUTION(i).Initialize()
        Next

        ans = Router

        init_router = ans


    End Function

#End Region


#Region "Function initialize Modes"

    ''' <summary>
    ''' Indexes are the mode numbers also used by Return_Modename; for example, mode 6 gets prompt
    ''' "(config-if)#" and name "serimode". Numbers not set here, such as 23 to 25, 31 and 34 to 38,
    ''' keep the arrays' default value.
    ''' </summary>
    Public Sub init_variables()


        ' Mode 1 shows a press-Enter message rather than a prompt suffix.
        prompts(1) = "Press Enter"

        prompts(2) = ">"
        prompts(3) = "#"

        prompts(4) = "(config)#"

        ' Many interface-style modes share "(config-if)#", so the prompt alone does not identify
        ' the mode; modename does.
        prompts(5) = "(config-if)#"
        prompts(6) = "(config-if)#"
        prompts(7) = "(config-if)#"

        prompts(51) = "(config-if)#"
        prompts(60) = "(config-if)#"
        prompts(52) = "(config-if)#"

        prompts(53) = "(traffic-generator)#"
        prompts(54) = "(traffic-generator-policy)#"
        prompts(55) = "(traffic-generator-policy-class)#"

        prompts(8) = "(config-router)#"
        prompts(9) = "(config-router)#"
        prompts(10) = "(config-router)#"

        ' Modes 61 and 59 use "(config-rtr)#", while the other routing modes here use
        ' "(config-router)#".
        prompts(61) = "(config-rtr)#"
        prompts(11) = "(config-router)#"
        prompts(59) = "(config-rtr)#"

        prompts(12) = "(config-line)#"
        prompts(13) = "(config-line)#"
        prompts(14) = "(config-line)#"
        ' Mode 26 shows a full password request instead of a suffix.
        prompts(26) = "Enter password:"
        prompts(15) = "(config-router)#"
        prompts(16) = "(config-router)#"

        ' Modes 2 and 27 share ">", and modes 3 and 32 share "#"; mode 28 adds " (enable) " after
        ' ">".
        prompts(27) = ">"

        prompts(28) = "> (enable) "


        prompts(21) = "(config-if)#"
        prompts(22) = "(config-if)#"


        prompts(29) = "(config-subif)#"


        prompts(32) = "#"

        prompts(33) = "(vlan)#"

        prompts(39) = "(config-if)#"

        prompts(40) = "(config-controller)#"

        prompts(30) = "(config-if-range)#"

        prompts(41) = "(config-ext-nacl)#"
        prompts(71) = "(config-std-nacl)#"
        prompts(72) = "(config-ipv6-acl)#"

        prompts(42) = "(dhcp-config)#"

        prompts(17) = "(config-route-map)#"

        prompts(18) = "(config-crypto-map)#"
        prompts(62) = "(ipsec-profile)#"

        prompts(19) = "(config-isakmp)#"

        prompts(20) = "(config-cmap)#"

        prompts(43) = "(config-pmap)#"

        prompts(44) = "(config-pmap-c)#"

        prompts(45) = "(config-map-class)#"

        prompts(46) = "(config-access-map)#"

        prompts(47) = "(config-keychain)#"

        prompts(48) = "(config-keychain-key)#" 'this will be triggered DIFFERENTLY (different id to all others)

        prompts(50) = "(vpn-client)#"

        prompts(49) = "(config-if)#"

        prompts(56) = "(config-vlan)#"

        prompts(57) = "(config-ext-macl)#"

        prompts(58) = "(config-mst)#"

        prompts(63) = "(config-router)#"
        prompts(64) = "(config-router-af)#"

        prompts(65) = "(config-router-af-interface)#"

        prompts(66) = "(config-router-af-topology)#"

        prompts(67) = "(config-ip-sla)#"

        prompts(68) = "(config-ip-sla-echo)#"

        prompts(69) = "(config-dhcpv6)#"

        prompts(70) = "(config-track)#"

        prompts(73) = "(config-bba-group)#"

        prompts(74) = "(config-if)#"
        'Subinterfaces also available...


        modename(1) = "nologmode"
        modename(2) = "usermode"
        modename(3) = "privmode"
        modename(4) = "globmode"
        modename(5) = "ethemode"
        modename(6) = "serimode"
        modename(7) = "brimode"


        modename(51) = "tunnmode"
        modename(60) = "portchannelmode"
        modename(52) = "multilinkmode"

        modename(53) = "trafficgeneratormode"
        modename(54) = "trafficpolicymode"
        modename(55) = "trafficclassmode"

        modename(8) = "ripmode"
        modename(9) = "igrpmode"
        modename(10) = "eigrpmode"
        modename(61) = "eigrpipv6mode"

        modename(11) = "ospfmode"
        ' Modes 11 and 59 share the name "ospfmode", though their prompts differ.
        modename(59) = "ospfmode"

        modename(16) = "isismode"

        modename(12) = "consMode"
        modename(13) = "vtymode"

        modename(15) = "bgpmode"
        modename(14) = "auxmode"


        modename(26) = "passwordmode"

        modename(27) = "susermode"
        modename(28) = "switchmode"
        modename(29) = "subintmode"
        modename(32) = "telnetmode"
        modename(21) = "ethermode"
        modename(22) = "fastethermode"
        modename(30) = "rangemode"
        modename(33) = "vlanmode" 'this is for the switches.

        modename(39) = "dialermode"
        modename(40) = "controllermode"

        modename(41) = "aclmode"
        modename(71) = "stdnaclmode"
        modename(72) = "aclv6mode"

        modename(42) = "dhcpmode"

        modename(17) = "rmapmode"

        modename(18) = "cryptomapmode"
        modename(62) = "ipsecprofilemode"
        modename(19) = "isakmpmode"

        modename(20) = "cmapmode"

        modename(43) = "pmapmode"

        modename(44) = "pmapmodec"

        modename(45) = "mapclassmode"

        modename(46) = "accessmapmode"

        modename(47) = "keychainmode"

        modename(48) = "keychainkeymode"

        modename(49) = "vlanintmode"

        modename(50) = "vpnclientmode"

        modename(56) = "vlanconfigmode"

        modename(57) = "macaclmode"

        modename(58) = "mstmode"


        modename(63) = "eigrpnamedmode"
        modename(64) = "eigrpafmode"
        modename(65) = "eigrpafintmode"
        modename(66) = "eigrpaftopmode"
        modename(67) = "ipslamode"
        modename(68) = "ipslaechomode"
        modename(69) = "dhcpv6mode"
        modename(70) = "trackconfigmode"

        modename(73) = "bbagroupmode"
        modename(74) = "virtualtemplatemode"


    End Sub

#End Region

#Region "Function Return Modename"

    ''' <summary>
    ''' Maps a mode number to its name. For Device_Type "pc" there is a short list: modes 2 and 3
    ''' both give "usermode", and besides these only 4, 5, 50 and 53 to 55 are named. Any mode
    ''' without a match returns Nothing, which VB compares equal to "". Both parameters are ByRef
    ''' but only read.
    ''' </summary>
    Public Function Return_Modename(ByRef Device_Type As String, ByRef mode As Short) As String


        Dim ans As String

        If Device_Type = "pc" Then
            If mode = 2 Then

                ans = "usermode"
            ElseIf mode = 3 Then

                ans = "usermode"
            ElseIf mode = 4 Then

                ans = "globmode"
            ElseIf mode = 5 Then

                ans = "ethemode"
            ElseIf mode = 50 Then

                ans = "vpnclientmode"
            ElseIf mode = 53 Then

                ans = "trafficgeneratormode"
            ElseIf mode = 54 Then

                ans = "trafficpolicymode"
            ElseIf mode = 55 Then

                ans = "trafficclassmode"
            End If


        Else

            ' Select Case compares the Short mode with string literals such as "5". With Option
            ' Strict Off the literal is converted to a number, so these cases match in the same
            ' way as the bare numbers used from 61 onward.
            Select Case mode

                ' For non-pc devices the names follow the modename table, except that
                ' traffic-generator modes 53 to 55 have no case here and return Nothing.
                Case "1"

                    ans = "nologmode"

                Case "2"

                    ans = "usermode"

                Case "3"

                    ans = "privmode"

                Case "4"

                    ans = "globmode"

                Case "5"

                    ans = "ethemode"

                Case "6"

                    ans = "serimode"

                Case "7"

                    ans = "brimode"

                Case "8"

                    ans = "ripmode"

                Case "9"

                    ans = "igrpmode"

                Case "10"

                    ans = "eigrpmode"

                Case "11"

                    ans = "ospfmode"

                Case "12"

                    ans = "consmode"

                Case "13"

                    ans = "vtymode"

                Case "14"

                    ans = "auxmode"

                Case "15"

                    ans = "bgpmode"

                Case "16"

                    ans = "isismode"

                Case "17"

                    ans = "rmapmode"

                Case "18"

                    ans = "cryptomapmode"

                Case "19"

                    ans = "isakmpmode"

                Case "20"

                    ans = "cmapmode"

                Case "43"

                    ans = "pmapmode"

                Case "44"

                    ans = "pmapmodec"

                Case "45"

                    ans = "mapclassmode"

                Case "46"

                    ans = "accessmapmode"

                Case "47"

                    ans = "keychainmode"

                Case "48"

                    ans = "keychainkeymode"

                Case "49"

                    ans = "vlanintmode"

                Case "50"

                    ans = "vpnclientmode"

                Case "51"

                    ans = "tunnmode"

                Case "52"

                    ans = "multilinkmode"

                Case "21"

                    ans = "ethermode"

                Case "22"

                    ans = "fastethermode"

                Case "26"

                    ans = "passwordmode"

                Case "27"

                    ans = "susermode"

                Case "28"

                    ans = "switchmode"

                Case "29"

                    ans = "subintmode"

                Case "30"

                    ans = "rangemode"

                Case "32"

                    ans = "telnetmode"

                Case "33"

                    ans = "vlanmode"

                Case "39"

                    ans = "dialermode"

                Case "40"

                    ans = "controllermode"

                Case "41"

                    ans = "aclmode"

                Case 71

                    ans = "stdnaclmode"

                Case 72

                    ans = "aclv6mode"

                Case 73

                    ans = "bbagroupmode"

                Case 74

                    ans = "virtualtemplatemode"

                Case "42"

                    ans = "dhcpmode"

                Case "56"

                    ans = "vlanconfigmode"

                Case "57"

                    ans = "macaclmode"

                Case "58"

                    ans = "mstmode"

                Case "59"

                    ans = "ospfmode"

                Case "60"

                    ans = "portchannelmode"

                Case 61

                    ans = "eigrpipv6mode"

                Case 62

                    ans = "ipsecprofilemode"

                Case 63

                    ans = "eigrpnamedmode"

                Case 64

                    ans = "eigrpafmode"

                Case 65

                    ans = "eigrpafintmode"

                Case 66

                    ans = "eigrpaftopmode"

                Case 67

                    ans = "ipslamode"

                Case 68

                    ans = "ipslaechomode"

                Case 69

                    ans = "dhcpv6mode"

                Case 70

                    ans = "trackconfigmode"

            End Select


        End If


        ' ans is Nothing when no branch matched, and that is what the caller receives.
        Return_Modename = ans

    End Function


#End Region

End Module
End Namespace
