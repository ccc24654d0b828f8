Option Strict Off
Option Explicit On
Namespace nsEngine
''' <summary>
''' Builds the console debug text. Each function only formats its arguments and changes no state.
''' </summary>
Module OspfDebugMessages

    Public Function GetSentHello(ByVal pAreaID As Double, ByVal pInterfaceName As String, ByVal pAddress As String) As String
        'ospf: send hello to 224.0.0.5 area 50 on GigabitEthernet0/0 from 10.1.1.1
        GetSentHello = "OSPF: Send hello to 224.0.0.5 area " & pAreaID & " on " & pInterfaceName & " from " & pAddress
    End Function

    ''' <summary>
    ''' Watch the argument order. pFromID prints right after "from", and pFromIP comes last, after
    ''' the interface name.
    ''' </summary>
    Public Function GetReceivedHello(ByVal pFromIP As String, ByVal pFromID As String, ByVal pAreaID As Double, ByVal pInterfaceName As String) As String
        'Ospf: Rcv hello from 12.0.12.1 area 50 from Serial2 12.0.12.1
        GetReceivedHello = "OSPF: Rcv hello from " & pFromID & " area " & pAreaID & " from " & pInterfaceName & " " & _
            pFromIP
    End Function

    Public Function GetHelloProcessingDone() As String
        GetHelloProcessingDone = "OSPF: End of hello processing"
    End Function

    Public Function GetInterfaceUp(ByVal pInterfaceName As String) As String
        ' OSPF: Interface SERIAL0 going Up
        GetInterfaceUp = "OSPF: Interface " & pInterfaceName & " going Up"
    End Function

    Public Function GetInterfaceDown(ByVal pInterfaceName As String) As String
        'OSPF: Interface SERIAL0 going Down
        GetInterfaceDown = "OSPF: Interface " & pInterfaceName & " going Down"
    End Function

    Public Function GetInterfaceElection(ByVal pInterfaceName As String) As String
        'OSPF: DR/BDR election on SERIAL0
        GetInterfaceElection = "OSPF: DR/BDR election on " & pInterfaceName
    End Function

    Public Function GetElectDR(ByVal pAddress As String) As String
        'OSPF: Elect DR 50.0.0.2
        GetElectDR = "OSPF: Elect DR " & pAddress
    End Function

    Public Function GetElectBdr(ByVal pAddress As String) As String
        'OSPF: Elect BDR 50.0.0.1
        GetElectBdr = "OSPF: Elect BDR " & pAddress
    End Function

    Public Function GetInterfaceNeighborChange(ByVal pInterfaceName As String) As String
        'OSPF: Neighbor change Event on interface Serial0
        GetInterfaceNeighborChange = "OSPF: Neighbor change Event on interface " & pInterfaceName
    End Function

    Public Function GetElectionResults(ByVal pDRAddress As String, ByVal pBdrAddress As String) As String
        'DR: 50.0.0.2 (Id)   BDR: 50.0.0.1 (Id)
        Dim ReturnString As String

        If pDRAddress = "0.0.0.0" Then
            ReturnString = "       DR: " & FormatString("none", 19, "Left", " ") & " BDR: "
        Else
            ReturnString = "       DR: " & FormatString(pDRAddress & " (Id)", 19, "Left", " ") & " BDR: "
        End If

        ' The BDR is last on the line, so it is not padded.
        If pBdrAddress = "0.0.0.0" Then
            ReturnString = ReturnString & "none"
        Else
            ReturnString = ReturnString & pBdrAddress & " (Id)"
        End If

        GetElectionResults = ReturnString
    End Function

    ''' <summary>
    ''' Returns two lines: the sender, then received (R, from the hello) against configured (C, from
    ''' the interface) dead interval, hello interval and mask.
    ''' </summary>
    Public Function GetHelloMismatch(ByVal pHello As nsEngine.OspfHello, ByVal pInterface As IOspfInterface) As String()
        'OSPF: Mismatched hello parameters from 192.168.0.3
        'OSPF: Dead R 40 C 30, Hello R 10 C 15  Mask R 255.255.255.252 C 255.255.255.0

        Dim ReturnArray As New List(Of String)
        ' pHello.SourceAddress must be set, or this line throws.
        ReturnArray.Add("OSPF: Mismatched hello parameters from " & pHello.SourceAddress.ToString_Renamed())
        With ReturnArray
            .Add("OSPF: Dead R " & pHello.DeadInterval & " C " & pInterface.RouterDeadInterval & ", " & _
                 "Hello R " & pHello.HelloInterval & " C " & pInterface.HelloInterval & "  " & _
                 "Mask R " & pHello.NetworkMask.ToString_Renamed() & " C " & pInterface.Mask.ToString_Renamed())
        End With

        GetHelloMismatch = ReturnArray.ToArray
    End Function


    Public Function GetTwoWayCommunication(ByVal pSource As String, ByVal pInterfaceName As String) As String
        'OSPF: 2 Way Communication to 11.0.0.3 on Serial0, state 2WAY
        GetTwoWayCommunication = "OSPF: 2 Way Communication to " & pSource & " on " & pInterfaceName & ", state 2WAY"
    End Function

    Public Function GetBackupSeen(ByVal pInterfaceName As String) As String
        'OSPF: Backup seen Event before WAIT timer on Serial0
        GetBackupSeen = "OSPF: Backup seen Event before WAIT timer on " & pInterfaceName
    End Function

    Public Function GetEndOfWait(ByVal pInterfaceName As String) As String
        'OSPF: end of Wait on interface Serial0
        GetEndOfWait = "OSPF: end of Wait on interface " & pInterfaceName
    End Function

    ''' <summary>
    ''' pReason is appended as given, so the caller supplies its full text, e.g. "Neighbor Down:
    ''' Dead timer expired". This line starts with "%" rather than "OSPF:".
    ''' </summary>
    Public Function GetAdjacencyChanged(ByVal pProcessID As Double, ByVal pNeighbor As String, ByVal pInterfaceName As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String) As String
        '*OSPF-5-ADJCHG: Process 1, Nbr 11.0.0.3 on Serial0 from FULL to DOWN, Neighbor Down: Dead timer expired
        GetAdjacencyChanged = "%OSPF-5-ADJCHG: Process " & pProcessID & ", Nbr " & pNeighbor & " on " & pInterfaceName & " from " & pFrom & " to " & _
            pTo & ", " & pReason
    End Function

    ''' <summary>
    ''' The two lines come back as one string joined by vbCrLf, not as an array.
    ''' </summary>
    Public Function GetNoRouterID(ByVal pProcessID As Double) As String
        '%OSPF-4-NORTRID: OSPF process 1 cannot pick a router-id.
        ' Please configure manually or bring up an interface with an ip address.
        GetNoRouterID = "%OSPF-4-NORTRID: OSPF process " & pProcessID & " cannot pick a router-id." & vbCrLf & _
            "  Please configure manually or bring up an interface with an ip address."
    End Function

    Public Function GetNeighborDead(ByVal pNeighborID As String, ByVal pNeighborIP As String, ByVal pInterface As String) As String
        'OSPF: 2.2.2.2 address 10.1.1.2 on Serial1 is dead
        GetNeighborDead = "OSPF: " & pNeighborID & " address " & pNeighborIP & " on " & pInterface & " is dead"
    End Function

    Public Function GetExchangeDone(ByVal pWith As String, ByVal pInterfaceName As String) As String
        'OSPF: Exchange Done with 3.3.3.3 on FastEthernet0/0
        GetExchangeDone = "OSPF: Exchange Done with " & pWith & " on " & pInterfaceName
    End Function

    Public Function GetSynchronized(ByVal pWith As String, ByVal pInterfaceName As String) As String
        'OSPF: Synchronized with 3.3.3.3 on FastEthernet0/0
        GetSynchronized = "OSPF: Synchronized with " & pWith & " on " & pInterfaceName & ", state FULL"
    End Function

    Public Function GetFlushLinkStates(ByVal pAreaID As Integer) As String
        'OSPF: Flushing Link states in area 1
        GetFlushLinkStates = "OSPF: Flushing Link states in area " & pAreaID
    End Function

    Public Function GetFlushingExternalLinks() As String
        'OSPF: Flushing External Links
        GetFlushingExternalLinks = "OSPF: Flushing External Links"
    End Function

    Public Function GetFlushingOpaqueLinks() As String
        'OSPF: Flushing Opaque AS Links
        GetFlushingOpaqueLinks = "OSPF: Flushing Opaque AS Links"
    End Function

    Public Function GetAuthenticationMismatch(ByVal pFromAddress As IIPAddress, ByVal pFromName As String, ByVal pPacketAuthType As String, ByVal pOurAuthType As String) As String
        'OSPF: Rcv pkt from 12.0.0.2, Serial0 : Mismatch Authentication type. Input packet specified type 0, we use type 1
        GetAuthenticationMismatch = "OSPF: Rcv pkt from " & pFromAddress.ToString_Renamed() & ", " & pFromName & _
            " : Mismatch Authentication type. Input packet specified type " & pPacketAuthType & ", we use type " & pOurAuthType
    End Function

    ''' <summary>
    ''' The local area is printed after the interface name, and the header's area goes on a second
    ''' indented line. pFromArea comes before pLocalArea in the parameters.
    ''' </summary>
    Public Function GetReceivedAreaMismatch(ByVal pFromAddress As IIPAddress, ByVal pFromName As String, ByVal pFromArea As Integer, ByVal pLocalArea As Integer) As String
        'OSPF: Rcv pkt from 1.2.3.4, Ethernet0/1, area 0\n     mismatch area 0 in the header
        GetReceivedAreaMismatch = "OSPF: Rcv pkt from " & pFromAddress.ToString_Renamed() & ", " & pFromName & ", area " & pLocalArea & _
            vbCrLf & "      mismatch area " & pFromArea & " in the header"
    End Function

    Public Function GetReceivedAreaMismatchV3(ByVal pFromAddress As IIPAddress, ByVal pFromName As String, ByVal pFromArea As Integer, ByVal pLocalArea As Integer) As String
        ' {2} takes the local area and {3} the packet's area, the reverse of the parameter order.
        Const Template As String = "%OSPFv3-4-AREA_MISMATCH: Received packet with incorrect area from {0}, {1}, area {2}, packet area {3}"
        GetReceivedAreaMismatchV3 = String.Format(Template, pFromAddress.ToString_Renamed(), pFromName, pLocalArea, pFromArea)
    End Function

    Public Function GetReceivedDuplicateRouterID(ByVal pFromAddress As IIPAddress, ByVal pRouterID As IPv4Address, ByVal pFromInterface As String) As String
        'OSPF: OSPF detected duplicate router-id 1.1.1.1 from 2.2.2.2 on interface Serial1
        'or
        '%OSPFv3-4-DUP_RTRID_NBR: OSPF detected duplicate router-id 1.1.1.1 from FE08::2 on interface Ethernet1
        Dim ReturnString As String

        ' The sender's address type picks the format: an IPv6 sender gets the OSPFv3 text.
        If TypeOf pFromAddress Is IPv6Address Then
            ReturnString = String.Format("%OSPFv3-4-DUP_RTRID_NBR: OSPF detected duplicate router-id {0} from {1} on interface {2}", _
                                 pRouterID.ToString_Renamed(), pFromAddress.ToString_Renamed(), pFromInterface)
        Else
            ReturnString = String.Format("OSPF: OSPF detected duplicate router-id {0} from {1} on interface {2}", _
                                 pRouterID.ToString_Renamed(), pFromAddress.ToString_Renamed(), pFromInterface)
        End If
        Return ReturnString
    End Function

    Public Function GetReceivedDuplicateRouterIDInArea(ByVal pRouterID As IPv4Address, ByVal pAreaID As Integer, ByVal pVersion As Integer) As String
        'OSPF: Detected router with duplicate router ID 1.1.1.1 in area 50
        '%OSPFv3-4-DUP_RTRID_AREA: Detected router with duplicate router ID 2.2.2.2 in area 0.
        If pVersion = 3 Then
            GetReceivedDuplicateRouterIDInArea = String.Format("%OSPFv3-4-DUP_RTRID_AREA: Detected router with duplicate router ID {0} in area {1}", _
                pRouterID.ToString_Renamed(), pAreaID)
        Else
            GetReceivedDuplicateRouterIDInArea = String.Format("OSPF: Detected router with duplicate router ID {0} in area {1}", _
                pRouterID.ToString_Renamed(), pAreaID)
        End If
    End Function

    Public Function GetStubTransitMismatch(ByVal pFrom As String) As String
        ' OSPF: Hello from 10.0.0.2 with mismatched Stub/Transit area option bit
        GetStubTransitMismatch = "OSPF: Hello from " & pFrom & " with mismatched Stub/Transit area option bit"
    End Function

    ''' <summary>
    ''' Only the sequence and flags come from the packet; "opt 0x52" and "len 32" are fixed text. A
    ''' packet with sequence 10965 and all flags set prints "seq 0x2AD5 ... flag 0x7".
    ''' </summary>
    Public Function GetSendDBD(ByVal pTo As String, ByVal pOnInterfaceName As String, ByVal pPacket As OspfDBDescriptor) As String
        'OSPF: Send DBD to 11.0.0.3 on Serial0 seq 0x2AD5 opt 0x52 flag 0x7 len 32
        GetSendDBD = "OSPF: Send DBD to " & pTo & " on " & pOnInterfaceName & " seq 0x" & pPacket.SequenceNumberToString() & " opt 0x52 flag 0x" & pPacket.FlagsToString() & " len 32"
    End Function

    Public Function GetWeAreSlave() As String
        'OSPF: NBR Negotiation Done. We are the SLAVE
        GetWeAreSlave = "OSPF: NBR Negotiation Done. We are the SLAVE"
    End Function

    Public Function GetWeAreNotSlave() As String
        'OSPF: First DBD and we are not SLAVE
        GetWeAreNotSlave = "OSPF: First DBD and we are not SLAVE"
    End Function

    Public Function GetWeAreMaster() As String
        'OSPF: NBR Negotiation Done. We are the MASTER
        GetWeAreMaster = "OSPF: NBR Negotiation Done. We are the MASTER"
    End Function

    ''' <summary>
    ''' Unlike the send line, this adds the packet's MTU and the neighbor state. The label prints as
    ''' "MTU" in capitals.
    ''' </summary>
    Public Function GetReceivedDbd(ByVal pFrom As String, ByVal pOnInterfaceName As String, ByVal pState As String, ByVal pPacket As OspfDBDescriptor) As String
        'OSPF: Rcv DBD from 11.0.0.3 on Serial0 seq 0x2AD5 opt 0x52 flag 0x7 len 32 mtu 1500 state INIT
        GetReceivedDbd = "OSPF: Rcv DBD from " & pFrom & " on " & pOnInterfaceName & " seq 0x" & pPacket.SequenceNumberToString() & " opt 0x52 " & _
            "flag 0x" & pPacket.FlagsToString() & " len 32 MTU " & pPacket.InterfaceMtu & " state " & pState
    End Function

    Public Function GetNbrStateIs2Way() As String
        'OSPF: Nbr state is 2WAY
        GetNbrStateIs2Way = "OSPF: Nbr state is 2WAY"
    End Function

    Public Function GetRetransmittingDbd(ByVal pTo As String, ByVal pOnInterfaceName As String, ByVal pAttemptNumber As Integer) As String
        'OSPF: Retransmitting DBD to 11.0.0.3 on Serial0 [1]
        GetRetransmittingDbd = "OSPF: Retransmitting DBD to " & pTo & " on " & pOnInterfaceName & " [" & pAttemptNumber & "]"
    End Function

    Public Function GetLSRequestSent(ByVal pTo As String, ByVal pPacket As OspfLSRequest) As String()
        'OSPF: Database request to 11.0.0.3
        'OSPF: sent LS REQ packet to 11.0.0.3, length 24
        Dim ReturnArray As New List(Of String)

        ReturnArray.Add("OSPF: Database request to " & pTo)
        ' Length counts 12 per requested LSA with no header added, so two requests print "length
        ' 24".
        ReturnArray.Add("OSPF: sent LS REQ packet to " & pTo & ", length " & pPacket.LsaList.Count * 12)
        GetLSRequestSent = ReturnArray.ToArray
    End Function

    Public Function GetSendingLSUpdate(ByVal pInterfaceName As String, ByVal pUpdate As OspfLSUpdate, ByVal pAreaID As String) As String()
        'OSPF: Sending update on Ethernet2  to 224.0.0.5 Area 1
        '*OSPF: Send Type 5, LSID 2.0.0.0, Adv rtr 10.0.1.1, age 1, seq 0x80000001
        Dim ReturnArray As New List(Of String)
        Dim I As Integer
        Dim LSA As IOspfLsa

        With ReturnArray
            ' The destination comes from the update packet, so it must be set before this is
            ' called.
            .Add("OSPF: Sending update on " & pInterfaceName & " to " & pUpdate.DestinationAddress.ToString_Renamed() & " Area " & pAreaID)
            ' LsaList is indexed from 1. An empty list yields only the header line.
            For I = 1 To pUpdate.LsaList.Count
                LSA = pUpdate.LsaList(I)
                .Add("OSPF: Send Type " & LSA.OspfLsaHeader.LSType & ", LSID " & LSA.OspfLsaHeader.LSID.ToString_Renamed() & ", Adv rtr " & LSA.OspfLsaHeader.AdvertisingRouter.ToString_Renamed() & ", age " & LSA.OspfLsaHeader.LSAge & ", seq " & _
                    LSA.OspfLsaHeader.SequenceNumberToString())
            Next
        End With
        GetSendingLSUpdate = ReturnArray.ToArray
    End Function

    Public Function GetReceivedLSUpdate(ByVal pInterfaceName As String, ByVal pUpdate As OspfLSUpdate) As String()
        'OSPF: received update from 10.0.0.1, Ethernet2
        '*OSPF: Rcv Update Type 5, LSID 1.0.0.0, Adv rtr 10.0.0.1, age 1, seq 0x80000001
        Dim ReturnArray As New List(Of String)
        Dim LSA As IOspfLsa
        Dim i As Integer

        ' The source address comes from the update and must be set, or this throws.
        ReturnArray.Add("OSPF: received update from " & pUpdate.SourceAddress.ToString_Renamed() & ", " & pInterfaceName)
        For i = 1 To pUpdate.LsaList.Count
            LSA = pUpdate.LsaList(i)
            With ReturnArray
                .Add("OSPF: Rcv Update Type " & LSA.OspfLsaHeader.LSType & _
                    ", LSID " & LSA.OspfLsaHeader.LSID.ToString_Renamed() & _
                    ", Adv rtr " & LSA.OspfLsaHeader.AdvertisingRouter.ToString_Renamed() & _
                    ", age " & LSA.OspfLsaHeader.LSAge & _
                    ", seq " & LSA.OspfLsaHeader.SequenceNumberToString())
            End With
        Next i

        GetReceivedLSUpdate = ReturnArray.ToArray
    End Function

    Public Function GetNoFullNbrs(ByVal pInterfaceName As String) As String
        'OSPF: No full nbrs to build Net Lsa for interface Ethernet2
        GetNoFullNbrs = "OSPF: No full nbrs to build Net Lsa for interface " & pInterfaceName
    End Function

    ''' <summary>
    ''' The sequence arrives already formatted, so the caller supplies any "0x" prefix.
    ''' </summary>
    Public Function GetBuildRouterLsa(ByVal pAreaID As Double, ByVal pRouterID As String, ByVal pSequence As String) As String
        'OSPF: Build router LSA for area 1, router ID 6.0.0.1, seq 0x80000011
        GetBuildRouterLsa = "OSPF: Build router LSA for area " & pAreaID & ", router ID " & pRouterID & ", seq " & pSequence
    End Function

    Public Function GetBuildNetworkLsa(ByVal pInterfaceName As String, ByVal pRouterID As String) As String
        'OSPF: Build network LSA for Ethernet2, router ID 10.0.0.1
        GetBuildNetworkLsa = "OSPF: Build network LSA for " & pInterfaceName & ", router ID " & pRouterID
    End Function

End Module
End Namespace
