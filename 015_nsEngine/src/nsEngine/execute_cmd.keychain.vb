Namespace nsEngine
''' <summary>
''' Key chains (key chain, key, key-string, accept-lifetime, send-lifetime) and the EIGRP
''' authentication of an interface that uses them.
''' </summary>
Partial Module execute_cmd

    ''' <summary>key chain NAME (global) and key N (in the chain): edit them, "no" removes them.</summary>
    Private Function Exec_Key_Command() As Boolean
        If curr.foundcmds(2) = "chain" Then
            If curr.a_NO_command Then
                Remove_Keychain(temp_router, curr.cmds_with_case(3))
            Else
                Add_Keychain(temp_router, curr.cmds_with_case(3))
                Set_Mode(KeychainMode)
            End If
        ElseIf (temp_router.mode = KeychainMode Or temp_router.mode = KeychainKeyMode) AndAlso IsNumeric(curr.cmds(2)) Then
            If curr.a_NO_command Then
                Remove_Keychain_Key(temp_router, curr.cmds(2))
            Else
                Add_Keychain_Key(temp_router, curr.cmds(2))
                Set_Mode(KeychainKeyMode)
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The key being edited: key-string TEXT, and accept-lifetime / send-lifetime
    ''' hh:mm:ss day month year followed by an end time, "duration" seconds or "infinite".
    ''' </summary>
    Private Function Exec_Keychain_Key_Command() As Boolean
        Dim accept As Boolean = curr.foundcmds(1) = "accept-lifetime"
        With temp_router.key_chains(temp_router.current_keychain_index)
            Select Case curr.foundcmds(1)
                Case "key-string"
                    .Keys(.currentKeyIndex).keyString = If(curr.a_NO_command, "", Rest_Of_Line(2))
                Case "accept-lifetime", "send-lifetime"
                    If curr.a_NO_command Then
                        If accept Then .Keys(.currentKeyIndex).acceptLifetimeDuration = -2 Else .Keys(.currentKeyIndex).sendLifetimeDuration = -2
                        Return True
                    End If
                    If Not (IsDate(curr.cmds(2) & " " & curr.cmds(3) & " " & curr.cmds(4) & " " & curr.cmds(5))) Then
                        Invalid_Input()
                        Return True
                    End If
                    If accept Then
                        Add_Keychain_Key_Accept_Start_Time(temp_router, curr.cmds(2), curr.cmds(3), curr.cmds(4), curr.cmds(5))
                    Else
                        Add_Keychain_Key_Send_Start_Time(temp_router, curr.cmds(2), curr.cmds(3), curr.cmds(4), curr.cmds(5))
                    End If
                    If curr.foundcmds(6) = "duration" AndAlso IsNumeric(curr.cmds(7)) Then
                        If accept Then Add_Keychain_Key_Accept_Duration(temp_router, CInt(curr.cmds(7))) Else Add_Keychain_Key_Send_Duration(CInt(curr.cmds(7)))
                    ElseIf curr.foundcmds(6) = "infinite" Then
                        If accept Then Add_Keychain_Key_Accept_Duration(temp_router, -2) Else Add_Keychain_Key_Send_Duration(-2)
                    ElseIf IsDate(curr.cmds(6) & " " & curr.cmds(7) & " " & curr.cmds(8) & " " & curr.cmds(9)) Then
                        If accept Then
                            Add_Keychain_Key_Accept_End_Time(temp_router, curr.cmds(6), curr.cmds(7), curr.cmds(8), curr.cmds(9))
                        Else
                            Add_Keychain_Key_Send_End_Time(temp_router, curr.cmds(6), curr.cmds(7), curr.cmds(8), curr.cmds(9))
                        End If
                    Else
                        Invalid_Input()
                    End If
                Case Else
                    Return False
            End Select
        End With
        Return True
    End Function

    ''' <summary>
    ''' ip authentication mode eigrp &lt;as&gt; md5 / ip authentication key-chain eigrp &lt;as&gt; NAME,
    ''' on the interfaces being configured, for the IPv4 EIGRP process of that AS.
    ''' </summary>
    Private Function Ip_Authentication_Eigrp() As Boolean
        If curr.foundcmds(4) <> "eigrp" Or Not IsNumeric(curr.cmds(5)) Or temp_router.current_interface_number = 0 Then Return False
        Dim asIndex As Integer = Eigrp_AS_Index(CInt(curr.cmds(5)))
        If asIndex < 0 Then Return True
        For Each n As Integer In temp_router.CurrentInterfaceToConfigure
            If curr.foundcmds(3) = "mode" Then
                EigrpRouting.ConfigureAuthenticationMode(temp_router, n, asIndex, New EigrpRouting.AuthenticationParams(curr.a_NO_command, curr.cmds(6)))
            ElseIf curr.foundcmds(3) = "key-chain" Then
                EigrpRouting.ConfigureKeyChain(temp_router, n, asIndex, New EigrpRouting.KeyChainCondition(curr.a_NO_command, curr.cmds_with_case(6)))
            Else
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' ip summary-address eigrp &lt;as&gt; A.B.C.D M [distance] on the interfaces being configured.
    ''' </summary>
    Private Function Ip_Summary_Address_Eigrp() As Boolean
        If curr.foundcmds(3) <> "eigrp" Or Not IsNumeric(curr.cmds(4)) Or temp_router.current_interface_number = 0 Then Return False
        Dim asIndex As Integer = Eigrp_AS_Index(CInt(curr.cmds(4)))
        If asIndex < 0 Then Return True
        For Each n As Integer In temp_router.CurrentInterfaceToConfigure
            If curr.a_NO_command Then
                EigrpRouting.RemoveManualSummary(temp_router, n, asIndex, curr.cmds(5), curr.cmds(6))
            ElseIf IsNumeric(curr.cmds(7)) Then
                EigrpRouting.AddManualSummary(temp_router, n, asIndex, curr.cmds(5), curr.cmds(6), CInt(curr.cmds(7)))
            Else
                EigrpRouting.AddManualSummary(temp_router, n, asIndex, curr.cmds(5), curr.cmds(6))
            End If
        Next
        Return True
    End Function

    ''' <summary>The index in eigrp_AS of the IPv4 EIGRP process of that AS, -1 when none runs.</summary>
    Private Function Eigrp_AS_Index(ByVal asNumber As Integer) As Integer
        For Each process As EigrpRouting.IRouterConfigurator In temp_router.rtr.eigrp_AS
            If process.Number = asNumber AndAlso process.Version = Common.ChecksumMode.IPv4 Then Return temp_router.rtr.eigrp_AS.IndexOf(process)
        Next
        Return -1
    End Function

End Module
End Namespace
