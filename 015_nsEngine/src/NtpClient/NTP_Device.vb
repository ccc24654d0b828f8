Imports nsEngine

Namespace NtpClient
    ''' <summary>
    ''' Pairs a key id, fixed at construction, with a password that can be replaced.
    ''' SetAuthenticationKey changes the password of an existing id in place.
    ''' </summary>
    Class AuthenticationKey
        Public ReadOnly Property KeyId As Integer
            Get
                Return _KeyId
            End Get
        End Property
        Private _KeyId As Integer
        Public Property Password As String
            Get
                Return _Password
            End Get
            Set(ByVal value As String)
                _Password = value
            End Set
        End Property
        Private _Password As String
        Public Sub New(ByVal pKey As Integer, ByVal pPassword As String)
            _KeyId = pKey
            Password = pPassword
        End Sub
    End Class

    ''' <summary>
    ''' Holds one device's NTP settings and turns them into running-config and show text. Servers
    ''' are found by address text and keys by id. Stratum and ReferenceId change as server replies
    ''' are accepted or as servers go stale.
    ''' </summary>
    Class NtpConfig
        ''' <summary>
        ''' Access-group numbers. An Integer assigned Nothing becomes 0, so 0 means the group is
        ''' unset in every check below.
        ''' </summary>
        Private m_SimpleAccessGroup As Integer
        Private m_AccessGroupQueryOnly As Integer
        Private m_AccessGroupServe As Integer
        Private m_AccessGroupServeOnly As Integer
        ''' <summary>
        ''' Source for ACL lookups. Every non-negated access-group setter overwrites it, and every
        ''' ACL check calls FindAclByIdentity on it.
        ''' </summary>
        Private m_Parameters As Api.IPacketSink
        Public Property IsAuthenticationEnabled As Boolean
        Public Property AuthenticationKeys As List(Of AuthenticationKey)
        Public Property TrustedKeys As List(Of Integer)
        Public Property Servers As List(Of PeerAssociation)
        Public Property IsMaster As Boolean
        ''' <summary>
        ''' The stratum the device's clock runs at; 16 means unsynchronized.
        ''' </summary>
        Public Property Stratum As Integer = 16
        ''' <summary>
        ''' Reset and RemoveServer restore this same default. ProcessNtpResponse and Build_Ntp_Reply
        ''' replace it with a server's address.
        ''' </summary>
        Public Property ReferenceId As IIPAddress = New IPv4Address("127.127.1.1")
        ''' <summary>
        ''' Set from Krang_Time only on the first accepted server reply. It stays 0 until then.
        ''' </summary>
        Public Property Uptime As Integer
        Public Sub New()
            TrustedKeys = New List(Of Integer)
            AuthenticationKeys = New List(Of AuthenticationKey)
            Servers = New List(Of PeerAssociation)
        End Sub
        ''' <summary>
        ''' Restores the defaults that the constructor and property initializers give. The three
        ''' lists are cleared in place rather than replaced, so references held elsewhere see them
        ''' empty.
        ''' </summary>
        Public Sub Reset()
            m_SimpleAccessGroup = Nothing
            m_AccessGroupQueryOnly = Nothing
            m_AccessGroupServe = Nothing
            m_AccessGroupServeOnly = Nothing
            m_Parameters = Nothing
            IsAuthenticationEnabled = Nothing
            AuthenticationKeys.Clear()
            TrustedKeys.Clear()
            Servers.Clear()
            IsMaster = Nothing
            Stratum = 16
            ReferenceId = New IPv4Address("127.127.1.1")
            Uptime = Nothing
        End Sub
        ''' <summary>
        ''' Writes lines in a fixed order: authentication keys, the authenticate line, trusted keys,
        ''' the four access groups, servers, then master.
        ''' </summary>
        Public Function GetRunningConfig() As String
            Dim strOutputString As New System.Text.StringBuilder
            For Each akey As AuthenticationKey In AuthenticationKeys
                strOutputString.AppendFormat("ntp authentication-key {0} md5 {1}", akey.KeyId, akey.Password).AppendLine()
            Next
            If IsAuthenticationEnabled Then strOutputString.AppendLine("ntp authenticate")
            For Each tkey As Integer In TrustedKeys
                strOutputString.AppendFormat("ntp trusted-key {0}", tkey).AppendLine()
            Next
            ' Each access-group line appears only when its group number is nonzero.
            If m_AccessGroupQueryOnly <> Nothing Then
                strOutputString.AppendFormat("ntp access-group query-only {0}", m_AccessGroupQueryOnly).AppendLine()
            End If
            If m_SimpleAccessGroup <> Nothing Then
                strOutputString.AppendFormat("ntp access-group peer {0}", m_SimpleAccessGroup).AppendLine()
            End If
            If m_AccessGroupServe <> Nothing Then
                strOutputString.AppendFormat("ntp access-group serve {0}", m_AccessGroupServe).AppendLine()
            End If
            If m_AccessGroupServeOnly <> Nothing Then
                strOutputString.AppendFormat("ntp access-group serve-only {0}", m_AccessGroupServeOnly).AppendLine()
            End If
            If Servers.Count > 0 Then
                ' The clock-period line is written only when at least one server exists, just
                ' before the per-server lines.
                strOutputString.AppendLine("ntp clock-period 17179810")
                For Each tmpServer As PeerAssociation In Servers
                    strOutputString.Append(tmpServer.BuildServerConfig(""))
                Next
            End If
            If IsMaster Then
                ' A stratum of 8 is written as plain "ntp master". Any other value is appended;
                ' for example, 5 gives "ntp master 5".
                If Stratum = 8 Then
                    strOutputString.AppendLine("ntp master")
                Else
                    strOutputString.AppendFormat("ntp master {0}", Stratum).AppendLine()
                End If
            End If

            Return strOutputString.ToString

        End Function
        Public Function GetPeerStatus() As String
            Dim strOutputString As New System.Text.StringBuilder
            ' The blank lines, column header and legend appear only if the device is master or has
            ' at least one server. Otherwise the result is an empty string.
            If IsMaster OrElse Servers.Count > 0 Then
                strOutputString.AppendLine().AppendLine()
                strOutputString.AppendFormat("  address         ref clock       st  when  poll reach  delay  offset    disp").AppendLine()
            End If

            If IsMaster Then
                ' The master row shows Stratum - 1, right-aligned in two characters; for example,
                ' stratum 8 prints " 7".
                strOutputString.AppendFormat("*~127.127.1.1     .LOCL.          {0,2}    55    64  377     0.0    0.00     0.0", Stratum - 1).AppendLine()
            End If

            For Each tmpServer As PeerAssociation In Servers
                strOutputString.Append(tmpServer.BuildPeerSummary(""))
            Next

            If IsMaster OrElse Servers.Count > 0 Then
                strOutputString.AppendFormat(" * master (synced), # master (unsynced), + selected, - candidate, ~ configured").AppendLine()
            End If

            Return strOutputString.ToString()
        End Function
        Public Function GetPeerDetails(Optional indent As String = "") As String
            Dim strOutputString As String = ""
            ' Apart from the indent, the stratum and the build_show_clock text, the master block
            ' is fixed text. Each server then appends its own block from BuildPeerDetails.
            If Me.IsMaster Then
                strOutputString &= vbCrLf & indent & "127.127.1.1 configured, our_master, sane, valid, stratum " & Stratum - 1 & vbCrLf
                strOutputString &= indent & "ref ID .LOCL., time BF6C049F.55075C87 (" & nsEngine.cmds_show.build_show_clock & ")" & vbCrLf
                strOutputString &= indent & "our mode active, peer mode passive, our poll intvl 64, peer poll intvl 64" & vbCrLf
                strOutputString &= indent & "root delay 0.00 msec, root disp 0.00, reach 377, sync dist 0.015" & vbCrLf
                strOutputString &= indent & "delay 0.00 msec, offset 0.0000 msec, dispersion 0.02" & vbCrLf
                strOutputString &= indent & "precision 2**16, version 3" & vbCrLf
                strOutputString &= indent & "org time BF6C049F.55075C87 (" & nsEngine.cmds_show.build_show_clock & ")" & vbCrLf
                strOutputString &= indent & "rcv time BF6C049F.55075C87 (" & nsEngine.cmds_show.build_show_clock & ")" & vbCrLf
                strOutputString &= indent & "xmt time BF6C049F.5505F974 (" & nsEngine.cmds_show.build_show_clock & ")" & vbCrLf
                strOutputString &= indent & "filtdelay =     0.00    0.00    0.00    0.00    0.00    0.00    0.00    0.00" & vbCrLf
                strOutputString &= indent & "filtoffset =    0.00    0.00    0.00    0.00    0.00    0.00    0.00    0.00" & vbCrLf
                strOutputString &= indent & "filterror =     0.02    0.03    0.05    0.06    0.08    0.09    0.11    0.12" & vbCrLf
                strOutputString &= indent & "Reference clock status:  Running normally" & vbCrLf
                strOutputString &= indent & "Timecode:" & vbCrLf
            End If
            For Each tmpServer As PeerAssociation In Servers
                strOutputString &= tmpServer.BuildPeerDetails(indent)
            Next
            Return strOutputString
        End Function
        Public Function GetSystemInfo(Optional indent As String = "") As String
            Dim strOutputString As String = ""
            If Me.IsMaster Then
                strOutputString &= vbCrLf & indent & "Clock is synchronized, stratum " & Stratum & ", reference is 127.127.1.1" & vbCrLf
                strOutputString &= indent & "nominal freq is 250.0000 Hz, actual freq is 250.0000 Hz, precision is 2**16" & vbCrLf
                strOutputString &= indent & "reference time is BF6BF684.B859A771 (" & nsEngine.cmds_show.build_show_clock & ")" & vbCrLf
                ' The difference between Krang_Time and Uptime is multiplied by 100. For example,
                ' a difference of 30 prints 3000.
                strOutputString &= indent & String.Format("ntp uptime is {0} (1/100 of seconds), resolution is 4000", (nsEngine.Krang_Time - Uptime) * 100) & vbCrLf
                strOutputString &= indent & "clock offset is 0.0000 msec, root delay is 0.00 msec" & vbCrLf
                strOutputString &= indent & "root dispersion is 0.02 msec, peer dispersion is 0.02 msec" & vbCrLf
            Else
                ' Without master, there are three cases: servers with Stratum other than 16 report
                ' synchronized, servers at 16 report unsynchronized, and no servers gives the
                ' not-enabled message.
                If Servers.Count > 0 Then
                    If Stratum <> 16 Then
                        strOutputString &= vbCrLf & indent & "Clock is synchronized, stratum " & Stratum & ", reference is " & ReferenceId.ToString_Renamed & vbCrLf
                        strOutputString &= indent & "nominal freq is 250.0000 Hz, actual freq is 250.0000 Hz, precision is 2**16" & vbCrLf
                        strOutputString &= indent & "reference time is BF6BF651.8FE73277 (" & nsEngine.cmds_show.build_show_clock & ")" & vbCrLf
                        strOutputString &= indent & String.Format("ntp uptime is {0} (1/100 of seconds), resolution is 4000", (nsEngine.Krang_Time - Uptime) * 100) & vbCrLf
                        strOutputString &= indent & "clock offset is -0.0794 msec, root delay is 1.85 msec" & vbCrLf
                        strOutputString &= indent & "root dispersion is 0.15 msec, peer dispersion is 0.03 msec" & vbCrLf
                    Else
                        strOutputString &= vbCrLf & indent & "Clock is unsynchronized, stratum 16, no reference clock" & vbCrLf
                        strOutputString &= indent & "nominal freq is 250.0000 Hz, actual freq is 250.0000 Hz, precision is 2**16" & vbCrLf
                        strOutputString &= indent & "reference time is 00000000.00000000 (00:00:00.000 UTC Mon Jan 1 1900)" & vbCrLf
                        strOutputString &= indent & "clock offset is 0.0000 msec, root delay is 0.00 msec" & vbCrLf
                        strOutputString &= indent & "root dispersion is 0.00 msec, peer dispersion is 0.00 msec" & vbCrLf
                    End If
                Else
                    ' This assigns rather than appends, and it uses no indent.
                    strOutputString = vbCrLf & "%NTP is not enabled."
                End If
            End If

            Return strOutputString
        End Function
        Private Function GetAuthenticationenKeyByKey(ByVal key As Integer) As AuthenticationKey
            Dim reslt As AuthenticationKey = Nothing
            Try
                ' SingleOrDefault returns Nothing when no key matches and throws when more than
                ' one does. The throw is caught and logged here, so duplicate ids also yield
                ' Nothing.
                reslt = (From akey In Me.AuthenticationKeys Where akey.KeyId = key).SingleOrDefault
            Catch ex As Exception
                LogError("Could not retreive authentication key with key " & key, "Ntp.Device::GetAuthenticationByKey()")
            End Try
            Return reslt
        End Function
        Private Function GetServerByAddress(ByVal pAddress As IIPAddress) As PeerAssociation
            Dim res As PeerAssociation = Nothing
            Try
                ' Matches on the ToString_Renamed text, not on object identity, so two address
                ' objects with the same text select the same server.
                res = (From server In Servers Where server.Address.ToString_Renamed = pAddress.ToString_Renamed).SingleOrDefault
            Catch ex As Exception
                LogError("Could not retreive server with given address " & pAddress.ToString_Renamed, "Ntp.Device::GetServerByAddress()")
            End Try
            Return res
        End Function
        ''' <summary>
        ''' Adds a new key or replaces the password of the key that already has this id, so ids stay
        ''' unique through this method.
        ''' </summary>
        Public Sub SetAuthenticationKey(ByVal auth_key As Integer, ByVal pass As String)
            Dim list_item As AuthenticationKey = GetAuthenticationenKeyByKey(auth_key)
            If list_item Is Nothing Then
                Me.AuthenticationKeys.Add(New AuthenticationKey(auth_key, pass))
            Else
                list_item.Password = pass
            End If
        End Sub
        Public Sub RemoveAuthenticationKey(ByVal auth_key As Integer)
            Dim ListItem As AuthenticationKey = GetAuthenticationenKeyByKey(auth_key)
            If ListItem IsNot Nothing Then
                Me.AuthenticationKeys.Remove(ListItem)
            End If
        End Sub
        ''' <summary>
        ''' The first server added is marked preferred, as is any server added with prefer set. A
        ''' server that already exists keeps its preference flag but always takes the new key; for
        ''' example, AddServer(x) on a known x resets its Key to 0.
        ''' </summary>
        Public Sub AddServer(ByVal add As IIPAddress, Optional key As Integer = 0, Optional prefer As Boolean = False)
            Dim SerVer As PeerAssociation = GetServerByAddress(add)
            If SerVer Is Nothing Then
                SerVer = New PeerAssociation()
                SerVer.Address = add
                If Me.Servers.Count = 0 OrElse prefer Then
                    SerVer.IsPreferred = True
                End If
                Me.Servers.Add(SerVer)
            End If
            SerVer.Key = key
        End Sub
        Public Sub SetPeerAccessGroup(ByVal pParam As AccessGroupParameters)
            ' Negation clears only the group number. m_Parameters keeps whatever sink the last
            ' non-negated setter stored.
            If pParam.Negated Then
                Me.m_SimpleAccessGroup = Nothing
            Else
                Me.m_SimpleAccessGroup = pParam.AccessGroup
                m_Parameters = pParam.AccessGroupQueryable
            End If
        End Sub
        Public Sub SetServeAccessGroup(ByVal pParam As AccessGroupParameters)
            If pParam.Negated Then
                Me.m_AccessGroupServe = Nothing
            Else
                Me.m_AccessGroupServe = pParam.AccessGroup
                m_Parameters = pParam.AccessGroupQueryable
            End If
        End Sub
        Public Sub SetServeOnlyAccessGroup(ByVal pParam As AccessGroupParameters)
            If pParam.Negated Then
                Me.m_AccessGroupServeOnly = Nothing
            Else
                Me.m_AccessGroupServeOnly = pParam.AccessGroup
                m_Parameters = pParam.AccessGroupQueryable
            End If
        End Sub
        Public Sub SetQueryOnlyAccessGroup(ByVal pParam As AccessGroupParameters)
            If pParam.Negated Then
                Me.m_AccessGroupQueryOnly = Nothing
            Else
                Me.m_AccessGroupQueryOnly = pParam.AccessGroup
                m_Parameters = pParam.AccessGroupQueryable
            End If
        End Sub
        ''' <summary>
        ''' Removing the preferred server drops the device to stratum 16 with the default reference.
        ''' Afterwards the first remaining server is always marked preferred, whichever server was
        ''' removed.
        ''' </summary>
        Public Sub RemoveServer(ByVal del As IIPAddress)
            Dim item As PeerAssociation = GetServerByAddress(del)
            If item IsNot Nothing Then
                If item.IsPreferred Then
                    Stratum = 16
                    ReferenceId = New IPv4Address("127.127.1.1")
                End If
                Servers.Remove(item)
                If Servers.Count > 0 Then
                    Servers(0).IsPreferred = True
                End If
            End If
        End Sub
        Private Function contains_trusted_key(ByVal key_id As Integer) As Boolean
            contains_trusted_key = Me.TrustedKeys.Contains(key_id)
        End Function
        ''' <summary>
        ''' With a peer group set, a missing ACL grants access. Otherwise the first entry covering
        ''' the address decides, has its TimesLogged raised by one, and no matching entry denies.
        ''' Without a peer group, access is granted only when the serve, serve-only and query-only
        ''' groups are all 0.
        ''' </summary>
        Private Function Is_Access_Granted(ByVal ip_addr As IPv4Address) As Boolean
            If m_SimpleAccessGroup <> Nothing Then
                Dim AclRef As AccessList = m_Parameters.FindAclByIdentity(Me.m_SimpleAccessGroup.ToString)
                If AclRef Is Nothing Then Return True
                For aclentry As Integer = 0 To AclRef.Entries.Count - 1
                    If Is_IP_Covered_In_Access_List(ip_addr.ToString_Renamed, AclRef.Entries(aclentry).SourceIp, AclRef.Entries(aclentry).SourceWildcard) Then
                        AclRef.Entries(aclentry).TimesLogged = AclRef.Entries(aclentry).TimesLogged + 1
                        Return (AclRef.Entries(aclentry).PermitOrDeny = "PERMIT")
                    End If
                Next
                Is_Access_Granted = False
            Else
                If (m_AccessGroupServe = Nothing AndAlso m_AccessGroupServeOnly = Nothing AndAlso m_AccessGroupQueryOnly = Nothing) Then
                    Is_Access_Granted = True
                Else
                    Is_Access_Granted = False
                End If
            End If
        End Function
        ''' <summary>
        ''' A peer group overrides everything else. With neither serve nor serve-only set, the
        ''' address is allowed only if query-only is also 0. Otherwise the serve ACL is checked, or
        ''' the serve-only ACL when serve is 0.
        ''' </summary>
        Private Function IsIpAddressAllowed(ByVal ip_addr As IPv4Address) As Boolean

            Dim Is_Source_Address_OK As Boolean
            If m_SimpleAccessGroup <> Nothing Then
                Return Is_Access_Granted(ip_addr)
            End If

            If (m_AccessGroupServe = Nothing AndAlso m_AccessGroupServeOnly = Nothing) Then
                If (m_AccessGroupQueryOnly = Nothing) Then
                    Return True
                End If
                Return False
            End If

            Dim AclRef As AccessList
            If m_AccessGroupServe <> Nothing Then AclRef = m_Parameters.FindAclByIdentity(Me.m_AccessGroupServe.ToString) Else AclRef = m_Parameters.FindAclByIdentity(Me.m_AccessGroupServeOnly.ToString)
            ' A group whose ACL cannot be found allows every address. If no entry matches,
            ' Is_Source_Address_OK keeps its default False.
            If AclRef Is Nothing Then Return True
            For aclentry As Integer = 0 To AclRef.Entries.Count - 1
                If Is_IP_Covered_In_Access_List(ip_addr.ToString_Renamed, AclRef.Entries(aclentry).SourceIp, AclRef.Entries(aclentry).SourceWildcard) Then
                    AclRef.Entries(aclentry).TimesLogged = AclRef.Entries(aclentry).TimesLogged + 1
                    Is_Source_Address_OK = (AclRef.Entries(aclentry).PermitOrDeny = "PERMIT")
                    Exit For
                End If
            Next
            IsIpAddressAllowed = Is_Source_Address_OK

        End Function
        ''' <summary>
        ''' Sends one packet for each server that passes Is_Access_Granted. Any exception, including
        ''' a failed DirectCast when an address is not an IPv4Address, ends the whole pass and is
        ''' logged, so later servers are skipped.
        ''' </summary>
        Friend Sub SendNtpRequests(ByVal send_packet As clsDocument.PacketHandler)
            Try
                For Each Me_Server As PeerAssociation In Servers
                    If Is_Access_Granted(DirectCast(Me_Server.Address, IPv4Address)) Then
                        Dim tmpPack As New packet_type
                        tmpPack.Initialize()
                        tmpPack.ip_dest_address = Trim(Me_Server.Address.ToString_Renamed)
                        tmpPack.layer3_protocol = "IP"
                        tmpPack.layer4_protocol = "NTP"
                        tmpPack.ttl = 5
                        tmpPack.ntp = Build_Ntp_Reply(Me_Server)
                        send_packet.Invoke(tmpPack)
                    End If
                Next
            Catch ex As Exception
                LogError(String.Format("Error sending NTP packet requests: {0}", ex.ToString), "Ntp.Device::SendNtpRequests()")
            End Try
        End Sub
        ''' <summary>
        ''' Builds the outgoing payload for one server after aging it. If Krang_Time is more than 70
        ''' past the server's LastUpdateTime, the server drops to stratum 16.
        ''' </summary>
        Private Function Build_Ntp_Reply(ByVal server As PeerAssociation) As SystemState
            Dim temp_ntp_packet As New SystemState
            If Krang_Time > server.LastUpdateTime + 70 Then
                server.Stratum = 16
                ' A sole stale server takes the device to 16. A stale preferred server hands
                ' preference to the first other server in list order, and the device takes that
                ' server's stratum plus one, capped at 16; for example, 3 gives 4 and 16 stays 16.
                If Servers.Count = 1 Then
                    Stratum = 16
                ElseIf server.IsPreferred Then
                    For Each tserver As PeerAssociation In Servers
                        If tserver Is server Then Continue For

                        tserver.IsPreferred = True
                        Stratum = Math.Min(tserver.Stratum + 1, 16)
                        ReferenceId = tserver.Address
                        Exit For
                    Next
                    server.IsPreferred = False
                End If
            End If

            ' The payload asks for authentication only when authentication is on, the server has a
            ' key, that id is in TrustedKeys and a key with that id exists.
            If IsAuthenticationEnabled Then
                If server.HasKey Then
                    If contains_trusted_key(server.Key) Then
                        Dim key As AuthenticationKey = GetAuthenticationenKeyByKey(server.Key)
                        If key IsNot Nothing Then
                            temp_ntp_packet.IsPeerAuthRequested = True
                            temp_ntp_packet.PeerRequestingKey = key.KeyId
                        End If
                    End If
                End If
            End If

            ' Stratum is read after the aging step, so a stale preferred server is already
            ' reflected in this packet.
            temp_ntp_packet.PeerClockStratum = Stratum
            Build_Ntp_Reply = temp_ntp_packet
        End Function
        Friend Sub ProcessNtpReply(ByVal packet As packet_type, ByVal int As int_type, ByVal clock As clock_type, ByVal send_packet As clsDocument.PacketHandler)
            ' Requests are answered only while the device is synchronized, that is, Stratum is not
            ' 16.
            If Stratum = 16 Then
                Exit Sub
            End If

            ' The incoming packet object is reused for the answer: the source and destination
            ' addresses are swapped, the layer-2 fields come from the receiving interface, and the
            ' NTP payload is replaced.
            If IsIpAddressAllowed(New IPv4Address(packet.ip_source_address)) Then
                packet.layer2_protocol = int.layer2_protocol
                packet.layer2_address = int.mac_address
                packet.layer2_keepalive = False
                packet.ttl = 15
                packet.layer2_cdp.is_cdp_packet = False
                Dim temp_ip_address As String = packet.ip_source_address
                packet.ip_source_address = packet.ip_dest_address
                packet.ip_dest_address = temp_ip_address
                packet.next_hop_ip = String.Empty
                packet.layer3_protocol = "IP"
                packet.layer4_protocol = "NTP-REPLY"
                packet.source_interface = int.interface_name_pretty
                ' Joins six clock fields with colons, hour first and year last, with no zero
                ' padding; for example, hour 9 and minute 5 start the string as "9:5:".
                Dim ts As String = String.Format("{0}:{1}:{2}:{3}:{4}:{5}", clock.clock_hour, clock.clock_minute, clock.clock_second, clock.clock_day, clock.clock_month, clock.clock_year)
                packet.ntp = Build_Ntp_Reply(packet.ntp, ts, clock.krang_time_at_setting)
                send_packet.Invoke(packet)
            End If
        End Sub
        Private Function Build_Ntp_Reply(ByVal ntp_request As SystemState, ByVal ts As String, ByVal krt As Integer) As SystemState
            Build_Ntp_Reply = New SystemState
            ' Copies the id and password of the requested key into the reply only when the request
            ' asked for authentication and that id exists locally.
            If ntp_request.IsPeerAuthRequested Then
                Dim key As AuthenticationKey = GetAuthenticationenKeyByKey(ntp_request.PeerRequestingKey)
                If key IsNot Nothing Then
                    Build_Ntp_Reply.ServerAuthentication = New AuthenticationKey(key.KeyId, key.Password)
                End If
            End If
            Build_Ntp_Reply.TimeText = ts
            Build_Ntp_Reply.Offset = krt
            Build_Ntp_Reply.PeerClockStratum = Stratum
            Build_Ntp_Reply.ReferenceId = ReferenceId
        End Function
        ''' <summary>
        ''' Returns False for a sender that is not a configured server. With authentication on, the
        ''' reply must carry a key whose id and password both equal the server's trusted local key.
        ''' Any mismatch marks the server stratum 16 and rejects the reply.
        ''' </summary>
        Public Function ProcessNtpResponse(ByVal pNtpReply As SystemState, ByVal pSourceAddress As IIPAddress) As Boolean
            Dim tHisServer As PeerAssociation = GetServerByAddress(pSourceAddress)
            If tHisServer Is Nothing Then Return False
            If IsAuthenticationEnabled Then
                Dim key As AuthenticationKey = Nothing
                If tHisServer.HasKey AndAlso contains_trusted_key(tHisServer.Key) Then key = GetAuthenticationenKeyByKey(tHisServer.Key)
                If key Is Nothing OrElse pNtpReply.ServerAuthentication Is Nothing OrElse key.KeyId <> pNtpReply.ServerAuthentication.KeyId OrElse key.Password <> pNtpReply.ServerAuthentication.Password Then
                    tHisServer.Stratum = 16
                    Return False
                End If
            End If
            ' An accepted reply updates the server's reference and stratum and refreshes
            ' LastUpdateTime, which keeps the 70-unit aging in Build_Ntp_Reply from marking it
            ' stale.
            tHisServer.ReferenceId = pNtpReply.ReferenceId
            tHisServer.Stratum = pNtpReply.PeerClockStratum
            tHisServer.LastUpdateTime = Krang_Time
            If Uptime = Nothing Then Uptime = Krang_Time
            ' Only the preferred server moves the device clock; for example, a reply at stratum 2
            ' makes the device stratum 3, with the sender as its reference.
            If tHisServer.IsPreferred Then
                ReferenceId = pSourceAddress
                Stratum = pNtpReply.PeerClockStratum + 1
            End If
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Carries one access-group command: the group number, the sink used for ACL lookups, and
    ''' Negated for the negated form.
    ''' </summary>
    Class AccessGroupParameters
        Inherits Api.NegatableFlag
        Public Sub New(ByVal pAccessGroup As Integer, ByVal pAccessGroupQueryable As Api.IPacketSink, ByVal pNegated As Boolean)
            AccessGroup = pAccessGroup
            AccessGroupQueryable = pAccessGroupQueryable
            Negated = pNegated
        End Sub
        Public Property AccessGroup As Integer
        Public Property AccessGroupQueryable As Api.IPacketSink
    End Class
End Namespace
