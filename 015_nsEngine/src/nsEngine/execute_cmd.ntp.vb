Namespace nsEngine
''' <summary>The NTP settings of the device (ntp server, authentication, access groups, master).</summary>
Partial Module execute_cmd

    ''' <summary>
    ''' ntp server A [key N] [prefer], ntp authentication-key N md5 TEXT, ntp authenticate,
    ''' ntp trusted-key N, ntp master [stratum], ntp access-group peer|serve|serve-only|query-only N.
    ''' </summary>
    Private Function Exec_Ntp_Command() As Boolean
        Dim ntp As NtpClient.NtpConfig = temp_router.ntp
        Dim no As Boolean = curr.a_NO_command
        Dim number As Integer = CInt(Val(curr.cmds(3)))
        If ntp Is Nothing Then Return False
        Select Case curr.foundcmds(2)
            Case "server"
                If Not Ip_Routines.Is_Ip_Valid(curr.cmds(3)) Then Return False
                If no Then
                    ntp.RemoveServer(New IPv4Address(curr.cmds(3)))
                Else
                    Dim keyAt As Integer = Array.IndexOf(curr.foundcmds, "key")
                    ntp.AddServer(New IPv4Address(curr.cmds(3)), If(keyAt > 0, CInt(Val(curr.cmds(keyAt + 1))), 0), Array.IndexOf(curr.foundcmds, "prefer") > 0)
                End If
            Case "authentication-key"
                If no Then ntp.RemoveAuthenticationKey(number) Else ntp.SetAuthenticationKey(number, curr.cmds_with_case(5))
            Case "authenticate"
                ntp.IsAuthenticationEnabled = Not no
            Case "trusted-key"
                ntp.TrustedKeys.Remove(number)
                If Not no Then ntp.TrustedKeys.Add(number)
            Case "master"
                ntp.IsMaster = Not no
                ntp.Stratum = If(no, 16, If(number > 0, number, 8))
            Case "access-group"
                Ntp_Access_Group(ntp, CInt(Val(curr.cmds(4))))
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>The access list that the device (the packet sink) checks NTP packets against.</summary>
    Private Sub Ntp_Access_Group(ByVal ntp As NtpClient.NtpConfig, ByVal accessList As Integer)
        Dim group As New NtpClient.AccessGroupParameters(accessList, frmrouter(temp_router.my_router_number), curr.a_NO_command)
        Select Case curr.foundcmds(3)
            Case "peer"
                ntp.SetPeerAccessGroup(group)
            Case "serve"
                ntp.SetServeAccessGroup(group)
            Case "serve-only"
                ntp.SetServeOnlyAccessGroup(group)
            Case "query-only"
                ntp.SetQueryOnlyAccessGroup(group)
            Case Else
                Invalid_Input()
        End Select
    End Sub

End Module
End Namespace
