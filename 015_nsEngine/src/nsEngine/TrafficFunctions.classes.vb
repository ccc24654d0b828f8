Namespace nsEngine
Partial Module TrafficFunctions

    ''' <summary>
    ''' The traffic types the classes of a policy match, each mapped to the index of its class
    ''' map in theRouter.Queuing.class_maps. A type matched by two classes keeps the first.
    ''' </summary>
    Private Function GetClassMatchesHT(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByVal policyID As Integer) As Hashtable
        Dim matches As New Hashtable
        If cmds_queuing.IsPolicyIDValid(theRouter, policyID) Then
            For cursor As Integer = 1 To theRouter.Queuing.policy_maps(policyID).num_of_class_maps
                Dim className As String = theRouter.Queuing.policy_maps(policyID).class_maps(cursor).class_map_name
                Dim classID As Integer = cmds_queuing.GetClassMapIndex(className, theRouter.Queuing.class_maps, theRouter.Queuing.num_of_cmaps)
                If className = "class-default" Then
                    If Not matches.Contains(className) Then matches.Add(className, classID)
                ElseIf cmds_queuing.IsClassMapIDValid(theRouter, classID) Then
                    For m As Integer = 1 To theRouter.Queuing.class_maps(classID).num_of_matches
                        For Each trafficType As String In cmds_queuing.GetClassMapMatchTextShortList(theRouter.Queuing.class_maps(classID).Match(m))
                            If Not matches.Contains(trafficType) Then matches.Add(trafficType, classID)
                        Next
                    Next
                End If
            Next
        End If
        Return matches
    End Function

    ''' <summary>
    ''' The header compression a policy class applies: RTP before TCP, None when neither is set.
    ''' </summary>
    Private Function GetHeaderCompressionType(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByVal policyClassID As Integer) As eHeaderCompression
        Dim policyID As Integer = cmds_queuing.GetPolicyMapIndex(theRouter.interface(InterfaceNumber).service_policy.output_policy, theRouter.Queuing.policy_maps, theRouter.Queuing.num_of_pmaps)
        With theRouter.Queuing.policy_maps(policyID).class_maps(policyClassID)
            If .rtpIPHeaderCompression Then Return eHeaderCompression.RTPHeaderCompression
            If .tcpIPHeaderCompression Then Return eHeaderCompression.TCPHeaderCompression
        End With
        Return eHeaderCompression.None
    End Function

    ''' <summary>
    ''' The traffic types the output policy of the interface classifies; none without a policy.
    ''' </summary>
    Private Function GetTrafficTypesToTrack(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer) As IList(Of String)
        Dim policyID As Integer = cmds_queuing.GetPolicyMapIndex(theRouter.interface(InterfaceNumber).service_policy.output_policy, theRouter.Queuing.policy_maps, theRouter.Queuing.num_of_pmaps)
        Dim types As New List(Of String)
        For Each trafficType As String In GetClassMatchesHT(theRouter, InterfaceNumber, policyID).Keys
            types.Add(trafficType)
        Next
        Return types
    End Function

    ''' <summary>
    ''' One second of a generated traffic class as an IP packet from source to destination: its
    ''' Traffic holds PacketsPerSecond packets of the class's type, each of the average size give
    ''' or take the variance.
    ''' </summary>
    Public Function GetPacketFromTrafficClass(ByVal trafficClass As TrafficClass, ByVal destination As String, ByVal source As String) As packet_type
        Dim packet As New packet_type
        packet.Initialize()
        packet.ip_dest_address = destination
        packet.ip_source_address = source
        packet.layer3_protocol = "IP"
        packet.layer4_protocol = "TRAFFIC"
        packet.ttl = 255
        Dim simPacket As New SimPacket
        simPacket.TrafficType = trafficClass.MatchCriteria
        simPacket.Size = trafficClass.AverageBytesPerPacket + (Rnd() * 2 - 1) * trafficClass.VarianceBytesPerPacket
        simPacket.Packets = trafficClass.PacketsPerSecond
        simPacket.Destination = destination
        simPacket.source = source
        packet.Traffic.SimPackets.Add(simPacket)
        Return packet
    End Function

End Module
End Namespace
