' Provides the traffic side of interface simulation: default bandwidth and delay chosen from the
' first letter of an interface's display name, header-compression accounting for class-based
' queuing, locked queuing of arriving packets, and tables linking baseline traffic categories to
' protocol names and DSCP values. Arrival and departure both run through
' ManageCompressedCBTraffic. That routine finds the interface's output policy and resolves each
' packet's traffic type to a class map, falling back to class-default, and then to that class's
' slot in the policy. Departing packets are shrunk by the compressed header size and counted in
' the interface's per-traffic-type stats, while arriving compressed packets get their bytes back.
' GetCompressionInformationForShow sums those stats for display.
Imports nsEngine
Imports log4net.Repository.Hierarchy

Namespace nsEngine
Module TrafficFunctions


    Private Const DebugTraffic As Boolean = False
    Private Const LogTraffic As Boolean = True
    Private Const KnownSeed As Boolean = False
    Public Const SecondsToFillQueue As Integer = 5
    Public Const TGenTime As Boolean = False

    ''' <summary>
    ''' Shared by every call of ManagePacketsArrivalToInterface so that additions to an interface's
    ''' packet list and statistics happen one caller at a time.
    ''' </summary>
    Private mArrivalLock As Object = New Object


    Public Function GetDefaultBandwidthByInterface(ByRef pRouter As router_type, ByVal pInterfaceID As Integer) As Double
        Try
            ' The upper-cased first letter of the display name picks the value: S 1544, E 10000, F
            ' 100000, G 1000000, L 10000000, V 1000000, anything else 10000; for example,
            ' "FastEthernet0/0" gives 100000.
            Select Case UCase(Left(pRouter.interface(pInterfaceID).interface_name_pretty, 1))
                Case "S"
                    Return IIf(pRouter.Model.ToLower.Contains("cisco"), 1544, 1544)
                Case "E"
                    Return IIf(pRouter.Model.ToLower.Contains("cisco"), 10000, 10000)
                Case "F"
                    Return IIf(pRouter.Model.ToLower.Contains("cisco"), 100000, 100000)
                Case "G"
                    Return IIf(pRouter.Model.ToLower.Contains("cisco"), 1000000, 1000000)
                Case "L"
                    Return IIf(pRouter.Model.ToLower.Contains("cisco"), 10000000, 10000000)
                Case "V"
                    Return 1000000
                Case Else
                    Return 10000
            End Select
        Catch ex As Exception
            ' On any exception, such as an interface index outside the array, the error is logged
            ' and the fallback below is used; since this file does not set Option Strict, the
            ' string "10000" is converted to the Double 10000.
            Common.NetSimLogError("TrafficFunctions::GetDefaultBandwidthByInterface()", ex.ToString)
        End Try
        GetDefaultBandwidthByInterface = "10000"
    End Function

    Public Function GetDefaultDelayByInterface(ByRef pRouter As router_type, ByVal pInterfaceID As Integer) As Integer

        Try
            ' Unlike the bandwidth lookup, the letter is not upper-cased, so a name starting with
            ' a lower-case letter reaches the Case Else value.
            Select Case Left(pRouter.interface(pInterfaceID).interface_name_pretty, 1)
                Case "E"
                    Return 1000
                Case "F"
                    Return 100
                Case "G"
                    Return 10
                Case "S"
                    Return 20000
                Case "B"
                    Return 20000
                Case "L"
                    Return 5000
                Case "V"
                    Return 1000
                Case "T" ' Tunnel
                    Return 500000
                Case Else
                    Return 2147483468
            End Select
        Catch ex As Exception
            ' After logging, control falls through to the same value that Case Else returns.
            Common.NetSimLogError("GetDefaultDelayByInterface(...)", ex.ToString)
        End Try

        GetDefaultDelayByInterface = 2147483468
    End Function


    Public Sub GetCompressionInformationForShow(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByRef totalSent As Integer, ByRef totalCompressed As Integer, ByRef bytesSaved As Integer)

        ' The ByRef totals are added to rather than reset, summing RTP and TCP figures over every
        ' traffic-type stat of the interface; totalSent is never touched.
        For index As Integer = 0 To theRouter.interface(InterfaceNumber).TrafficStats.StatsCollection.Count - 1

            bytesSaved = bytesSaved + theRouter.interface(InterfaceNumber).TrafficStats.StatsCollection(index).GetCompressionBytesSaved(eHeaderCompression.RTPHeaderCompression)
            bytesSaved = bytesSaved + theRouter.interface(InterfaceNumber).TrafficStats.StatsCollection(index).GetCompressionBytesSaved(eHeaderCompression.TCPHeaderCompression)
            totalCompressed = totalCompressed + theRouter.interface(InterfaceNumber).TrafficStats.StatsCollection(index).GetPacketsCompressed(eHeaderCompression.RTPHeaderCompression)
            totalCompressed = totalCompressed + theRouter.interface(InterfaceNumber).TrafficStats.StatsCollection(index).GetPacketsCompressed(eHeaderCompression.TCPHeaderCompression)

        Next
    End Sub

    Public Function GetRTPPacketHeaderSize() As Integer ' Integer
        Return 20
    End Function

    Public Function GetTCPPacketHeaderSize() As Integer
        ' TCP with compression: 20 bytes
        ' TCP with out compression: 40 bytes
        Return 40
    End Function

    ''' <summary>
    ''' Maps a compression type to the bytes it removes: RTP 20, TCP 40, anything else 0; without an
    ''' As clause the result comes back as Object.
    ''' </summary>
    Public Function GetHeaderSizeToReduceForCompression(ByVal packetHeaderType As eHeaderCompression)
        If (packetHeaderType = eHeaderCompression.RTPHeaderCompression) Then
            Return GetRTPPacketHeaderSize()
        ElseIf (packetHeaderType = eHeaderCompression.TCPHeaderCompression) Then
            Return GetTCPPacketHeaderSize()
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Passing False makes arriving packets that carry their class's compression type get their
    ''' header bytes restored, and removes other classified packets that are allowed to leave.
    ''' </summary>
    Public Sub ManageArrivalOfCompressedCBTraffic(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByRef thePackets As List(Of SimPacket))
        'Called when some packets arrives on the interface

        ManageCompressedCBTraffic(theRouter, InterfaceNumber, thePackets, False)
    End Sub

    ''' <summary>
    ''' Passing True makes every classified departing packet shrink and count as compressed.
    ''' </summary>
    Public Sub ManageDepartureOfCompressedCBTraffic(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByRef thePackets As List(Of SimPacket))
        'Called when some packets leave the interface

        ManageCompressedCBTraffic(theRouter, InterfaceNumber, thePackets, True)
    End Sub

    Private Sub ManageCompressedCBTraffic(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByRef thePackets As List(Of SimPacket), ByVal TrueReduceFalseAdd As Boolean)
        'COMPARE TO Session.Applications.Header_Compression(...)
        Dim indexClass As Integer
        Dim indexTrafficType As Integer
        Dim indexPolicyClass As Integer
        Dim indexPolicy As Integer
        Dim cursorPacket As Integer
        Dim removalList As IList(Of String)
        Dim classIDs As Hashtable
        Dim typeComp As eHeaderCompression

        'Reduce or Add the packet's size only if it is smaller and the what we want to reduce packet's header.
        'Make sure that packets don't change type and stay the same type as the one they arrived with.
        'For example, don't change easl-voice to easl-mgmt-critical during the departure phase.

        indexPolicy = cmds_queuing.GetPolicyMapIndex(theRouter.interface(InterfaceNumber).service_policy.output_policy, theRouter.Queuing.policy_maps, theRouter.Queuing.num_of_pmaps)
        ' Without a valid output policy on the interface, the packets are left unchanged.
        If (cmds_queuing.IsPolicyIDValid(theRouter, indexPolicy)) Then
            Dim match As Hashtable = GetClassMatchesHT(theRouter, InterfaceNumber, indexPolicy)
            classIDs = GetPolicyClassMapIDs(theRouter, InterfaceNumber, indexPolicy)
            removalList = New List(Of String)

            For cursorPacket = 0 To thePackets.Count - 1
                ' The packet's traffic type is looked up in the policy's class matches, falling
                ' back to class-default; a remaining -1 fails the class validity check, so the
                ' packet is left alone.
                indexClass = -1
                If (match.Contains(thePackets(cursorPacket).TrafficType) = True) Then
                    indexClass = CType(match.Item(thePackets(cursorPacket).TrafficType), Integer)
                ElseIf (match.Contains("class-default") = True) Then
                    indexClass = CType(match.Item("class-default"), Integer)
                End If

                If (cmds_queuing.IsClassMapIDValid(theRouter, indexClass)) Then
                    ' Converts the class map name into its 1-based slot inside the policy, using
                    ' the table built by GetPolicyClassMapIDs.
                    indexTrafficType = classIDs.Item(theRouter.Queuing.class_maps(indexClass).map_name)
                    If (cmds_queuing.IsPolicyClassIDValid(theRouter, indexPolicy, indexTrafficType)) Then

                        'Only compress fist traffic that doesn't get compressed
                        'Don't compress traffic that was already compressed

                        typeComp = GetHeaderCompressionType(theRouter, InterfaceNumber, indexTrafficType)
                        ' On departure every classified packet is compressed. On arrival, only
                        ' packets already carrying this class's compression type are restored, and
                        ' any others that may leave are queued for removal.
                        If (TrueReduceFalseAdd = True Or thePackets(cursorPacket).HeaderCompression = typeComp) Then

                            If (TrueReduceFalseAdd = True) Then

                                ' For example, a 200-byte packet in a class using TCP compression
                                ' leaves at 160 bytes, and 40 is added to its traffic type's
                                ' bytes-saved stat. The slot variable is then reused as the stats
                                ' index.
                                thePackets(cursorPacket).Size = thePackets(cursorPacket).Size - GetHeaderSizeToReduceForCompression(typeComp)
                                thePackets(cursorPacket).HeaderCompression = typeComp
                                indexTrafficType = theRouter.interface(InterfaceNumber).TrafficStats.SearchTrafficStatTypeByName(thePackets(cursorPacket).TrafficType)
                                If (indexTrafficType >= 0) Then
                                    theRouter.interface(InterfaceNumber).TrafficStats.StatsCollection(indexTrafficType).AddPacketsCompressed(typeComp, 1)
                                    theRouter.interface(InterfaceNumber).TrafficStats.StatsCollection(indexTrafficType).AddCompressionBytesSaved(typeComp, GetHeaderSizeToReduceForCompression(typeComp))
                                End If
                            Else
                                ' The restored size follows the compression the packet actually
                                ' carries; resetting it to None afterwards keeps a later arrival
                                ' from adding the bytes twice.
                                thePackets(cursorPacket).Size = thePackets(cursorPacket).Size + GetHeaderSizeToReduceForCompression(thePackets(cursorPacket).HeaderCompression)
                                thePackets(cursorPacket).HeaderCompression = eHeaderCompression.None

                            End If
                        ElseIf (thePackets(cursorPacket).PacketCanLeave = True) Then
                            removalList.Add(cursorPacket)
                        End If
                    End If
                End If
            Next

            ' Indices are stored as strings and converted back here. Removing from the end works
            ' because the forward loop adds them in ascending order, so earlier removals never
            ' shift positions still waiting to be removed.
            For cursorPacket = removalList.Count - 1 To 0 Step -1
                thePackets.RemoveAt(CType(removalList(cursorPacket), Integer))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps each class map name in the policy to its 1-based slot; for a repeated name the first
    ''' slot is kept, and an invalid policy gives an empty table.
    ''' </summary>
    Private Function GetPolicyClassMapIDs(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByVal policyID As Integer) As Hashtable
        Dim cursor As Integer
        Dim IDs As Hashtable

        IDs = New Hashtable
        If (cmds_queuing.IsPolicyIDValid(theRouter, policyID) = True) Then
            For cursor = 1 To theRouter.Queuing.policy_maps(policyID).num_of_class_maps
                If (IDs.Contains(theRouter.Queuing.policy_maps(policyID).class_maps(cursor).class_map_name) = False) Then
                    IDs.Add(theRouter.Queuing.policy_maps(policyID).class_maps(cursor).class_map_name, cursor)
                End If
            Next
        End If

        Return IDs
    End Function

    Public Sub ManagePacketsArrivalToInterface(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByRef thePacket As PacketTraffic, ByVal canPacketLeave As Boolean)
        ' Under the shared lock, a clone of each incoming packet is stamped with the current
        ' simulation time and the caller's leave permission, then appended to the interface's
        ' traffic list.
        SyncLock mArrivalLock
            Dim TheTraffic As PacketTraffic, theNewPacket As SimPacket, index As Integer

            TheTraffic = theRouter.interface(InterfaceNumber).Traffic
            For index = 0 To thePacket.NumberOfPackets - 1
                theNewPacket = thePacket.SimPackets(index).Clone
                theNewPacket.KrangArrivalTime = Krang_Time
                theNewPacket.PacketCanLeave = canPacketLeave
                If ((thePacket.GreEncapsulated = True) And Not (theRouter.interface(InterfaceNumber).interface_type = "TUNNEL")) Then
                Else
                End If
                TheTraffic.SimPackets.Add(theNewPacket)
            Next
            ' Once the batch is queued, the tracked traffic types are refreshed before the
            ' received totals are updated, so the stats cover the types configured right now.
            theRouter.interface(InterfaceNumber).TrafficStats.SetTrafficTypesToTrack(GetTrafficTypesToTrack(theRouter, InterfaceNumber))
            theRouter.interface(InterfaceNumber).TrafficStats.UpdateTotalTrafficReceived(thePacket)

        End SyncLock

    End Sub

    Public Function TransactionalProtocols() As String()
        ' Each list begins with a comma, so Split yields an empty first element; for example,
        ' VoiceProtocols returns two entries, "" and "rtp audio".
        Return Split(",citrix,finger,notes,novadigm,pcanywhere,secure-telnet,sqlnet,sqlserver,ssh,telnet,xwindows", ",")
    End Function
    Public Function SignalingProtocols() As String()
        Return Split(",h323,rtcp,sip,skinny", ",")
    End Function
    Public Function RoutingProtocols() As String()
        Return Split(",bgp,egp,eigrp,ospf,rip,rsvp", ",")
    End Function
    Public Function VoiceProtocols() As String()
        Return Split(",rtp audio", ",")
    End Function
    Public Function ManagementProtocols() As String()
        Return Split(",dhcp,dns,imap,kerberos,ldap,nfs,secure-imap,secure-ldap,snmp,socks,syslog", ",")
    End Function
    Public Function ScavengerProtocols() As String()
        Return Split(",bittorrent,edonkey,fasttrack,gnutella,kazaa2,napster,winmx", ",")
    End Function
    Public Function StreamingVideoProtocols() As String()
        Return Split(",cuseeme,netshow,streamwork,vdolive,real audio", ",")
    End Function
    Public Function BulkProtocols() As String()
        Return Split(",ftp,ftp-data,nntp,pop3,printer,secure-ftp,secure-nntp,secure-pop3,smtp", ",")
    End Function
    Public Function InteractiveVideoProtocols() As String()
        Return Split(",rtp video", ",")
    End Function
    Public Function BestEffortProtocols() As String()
        Return Split(",gopher,http,netbios,ntp,rcmd,secure-http,sunrpc", ",")
    End Function

    ''' <summary>
    ''' Hands back a clone of the category's protocol list; emMissionCritical has no list here and
    ''' falls to Case Else.
    ''' </summary>
    Public Function GetTrafficProtocols(ByVal pTheProtocol As eElevenBaseLineClasses) As String()
        Select Case pTheProtocol
            Case eElevenBaseLineClasses.emVoice : Return VoiceProtocols().Clone()
            Case eElevenBaseLineClasses.emInteractiveVideo : Return InteractiveVideoProtocols().Clone()
            Case eElevenBaseLineClasses.emSignaling : Return SignalingProtocols().Clone()
            Case eElevenBaseLineClasses.emStreamingVideo : Return StreamingVideoProtocols().Clone()
            Case eElevenBaseLineClasses.emTransactional : Return TransactionalProtocols().Clone()
            Case eElevenBaseLineClasses.emBulk : Return BulkProtocols().Clone()
            Case eElevenBaseLineClasses.emScavenger : Return ScavengerProtocols().Clone()
            Case eElevenBaseLineClasses.emManagement : Return ManagementProtocols().Clone()
            Case eElevenBaseLineClasses.emRouting : Return RoutingProtocols().Clone()
            Case eElevenBaseLineClasses.emBestEffort : Return BestEffortProtocols().Clone()
            Case Else : Return Split("", ",")
        End Select
    End Function
    ''' <summary>
    ''' Given the Traffic Baseline Category return the corresponding DSCP value.
    ''' </summary>
    ''' <param name="pBaselineClassName">Traffic Baseline Category</param>
    ''' <returns>DSCP value (string)</returns>
    ''' <remarks></remarks>
    Public Function GetDscpFromBaseline(ByVal pBaselineClassName) As String
        ' The comparison is exact and case-sensitive. Unknown names log an error and return
        ' Nothing.
        Select Case pBaselineClassName
            Case "Voice"
                Return "ef"
            Case "Scavenger"
                Return "cs1"
            Case "Bulk"
                Return "af11"
            Case "Management"
                Return "cs2"
            Case "Transactional"
                Return "af21"
            Case "Signaling"
                Return "cs3"
            Case "Routing"
                Return "cs6"
            Case "Streaming Video"
                Return "cs4"
            Case "Interactive Video"
                Return "af41"
            ' Mission Critical has a DSCP value here even though GetTrafficProtocols has no
            ' protocol list for it.
            Case "Mission Critical"
                Return "af31"
            Case "Best Effort"
                Return "default"
            Case Else
                Common.NetSimLogError("GetDscpFromBaseline(...)", "Invalid Baseline class name.")
        End Select
    End Function
#Region "Traffic Funtions"
    ''' <summary>
    ''' Eleven categories; the display names accepted by StringBaselineCategoryToEnum and
    ''' GetDscpFromBaseline correspond one to one with these members.
    ''' </summary>
    Public Enum eElevenBaseLineClasses
        emVoice
        emInteractiveVideo
        emSignaling
        emStreamingVideo
        emTransactional
        emBulk
        emScavenger
        emManagement
        emRouting
        emBestEffort
        emMissionCritical
    End Enum

    Public Function StringBaselineCategoryToEnum(ByVal pString As String) As eElevenBaseLineClasses
        ' Matching is exact and case-sensitive. An unknown name reaches End Function without a
        ' Return, so the result is the enum's default value 0, emVoice.
        Select Case pString
            Case "Voice" : Return eElevenBaseLineClasses.emVoice
            Case "Interactive Video" : Return eElevenBaseLineClasses.emInteractiveVideo
            Case "Signaling" : Return eElevenBaseLineClasses.emSignaling
            Case "Streaming Video" : Return eElevenBaseLineClasses.emStreamingVideo
            Case "Transactional" : Return eElevenBaseLineClasses.emTransactional
            Case "Bulk" : Return eElevenBaseLineClasses.emBulk
            Case "Scavenger" : Return eElevenBaseLineClasses.emScavenger
            Case "Management" : Return eElevenBaseLineClasses.emManagement
            Case "Routing" : Return eElevenBaseLineClasses.emRouting
            Case "Best Effort" : Return eElevenBaseLineClasses.emBestEffort
            Case "Mission Critical" : Return eElevenBaseLineClasses.emMissionCritical
        End Select
    End Function

#End Region

End Module
End Namespace
