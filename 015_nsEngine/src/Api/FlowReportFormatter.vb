' Builds the text of three flow-monitoring show commands for a simulated router: the interfaces
' with ingress or egress flow enabled, the flow export summary, and the flow switching cache with
' its per-protocol table. Each public function takes the router by reference and reads either its
' interface list or its IPFlowExport settings. Each returns a string that starts with a line
' break. Most counters come from Rand, with bounds scaled by the natural logarithm of Krang_Time,
' so the figures grow slowly as simulated time rises. BuildFlowCacheReport calls the private
' BuildProtocolStatistics for the protocol rows, and this module keeps no state between calls.
Imports nsEngine
Imports System.Threading

Namespace Api
Module FlowReportFormatter

#Region "IpFlowExport-related Ipv6 Commands"


#Region "show ip flow interface"
    ''' <summary>
    ''' Lists only interfaces whose IpFlow object exists and has at least one direction on. Each
    ''' gets its pretty name, then one indented line per enabled direction, ingress before egress.
    ''' Interfaces are read at indexes 1 through number_of_interfaces. With no such interface, the
    ''' result is just the leading line break.
    ''' </summary>
    Function InterfaceFlowSummary(ByRef e As nsEngine.[global].router_type) As String
        Dim pi As String = String.Empty
        pi = pi & vbCrLf
        For j As Int32 = 1 To e.number_of_interfaces
            If e.[interface](j).IpFlow IsNot Nothing AndAlso
            (e.[interface](j).IpFlow.EgressEnabled Or
            e.[interface](j).IpFlow.IngressEnabled) Then
                pi &= e.[interface](j).interface_name_pretty & vbCrLf
                If e.[interface](j).IpFlow.IngressEnabled Then
                    pi &= "  ip flow ingress" & vbCrLf
                End If
                If e.[interface](j).IpFlow.EgressEnabled Then
                    pi &= "  ip flow egress" & vbCrLf
                End If
            End If
        Next
        InterfaceFlowSummary = pi
    End Function
#End Region

#Region "show ip flow export"
    ''' <summary>
    ''' Returns only a line break when IPFlowExport is Nothing. Otherwise it numbers each endpoint
    ''' from 1 and then prints the UDP and SCTP flow counters. Both counter lines are always
    ''' written, and a protocol with no endpoint reports 0 flows.
    ''' </summary>
    Function BuildFlowExportReport(ByRef e As nsEngine.[global].router_type) As String
        Dim pi As String = String.Empty
        Dim scp_flows As Int32
        Dim udp_flows As Int32
        Dim flows_time As Int32
        Dim scp_time As Int32
        ' Math.Log is the natural logarithm, and the Double result is rounded when stored in
        ' Int32. Krang_Time = 1000 gives Log 6.91, so flows_time = 7, and Log(500) = 6.21, so
        ' scp_time = 6.
        flows_time = Math.Log(nsEngine.[global].Krang_Time)
        scp_time = Math.Log(nsEngine.[global].Krang_Time / 2)

        pi = pi & vbCrLf
        If e.IPFlowExport IsNot Nothing Then
            pi &= "Flow export v" + e.IPFlowExport.Version + " is enabled for main cache" & vbCrLf

            pi &= "  Export source and destination details :" & vbCrLf
            pi &= "  VRF ID : Default" & vbCrLf

            Dim Counter As Int32
            Dim sctpUsed As Boolean
            Dim udpUsed As Boolean

            For Each this_dst As Endpoint In e.IPFlowExport.Endpoints
                Counter = Counter + 1
                pi &= "    Destination(" & Counter & ")  " & this_dst.IpAddress & " (" & this_dst.PortNumber & ")"
                ' Any transport value other than "udp" counts as SCTP and is shown uppercased
                ' after the port, so an endpoint with "sctp" prints " via SCTP".
                If this_dst.TransportProtocol <> "udp" Then
                    sctpUsed = True
                    pi &= " via " & this_dst.TransportProtocol.ToUpper()
                Else
                    udpUsed = True
                End If
                pi &= vbCrLf

            Next

            pi &= "  Version " & e.IPFlowExport.Version & " flow records" & vbCrLf

            If udpUsed Then
                Dim maxFlows As Int32 = flows_time * 100
                Dim minFlows As Int32 = scp_time * 100
                ' Log is increasing, so maxFlows is never below minFlows. With Krang_Time = 1000 this is
                ' Rand(700, 600).
                udp_flows = Rand(maxFlows, minFlows)

            End If
            ' Uses the same bounds as the UDP branch, but the count is drawn separately.
            If sctpUsed Then
                Dim maxFlows As Int32 = flows_time * 100
                Dim minFlows As Int32 = (scp_time * 100)

                scp_flows = Rand(maxFlows, minFlows)
            End If

            ' Packet counts are fixed multiples of the flow counts, rounded by CInt: 650 UDP flows
            ' give 7020 datagrams, and 650 SCTP flows give 3705 messages.
            pi &= "  " & udp_flows & " flows exported in " & CInt(udp_flows * 10.8) & " udp datagrams" & vbCrLf

            pi &= "  " + scp_flows.ToString() + " exported in " & CInt(scp_flows * 5.7) & " sctp messages" & vbCrLf

            ' The failure and drop counters are constant zeros.
            pi &= "  0 flows failed due to lack of export packet" & vbCrLf

            pi &= "  0 export packets were sent up to process level" & vbCrLf
            pi &= "  0 export packets were dropped due to no fib" & vbCrLf
            pi &= "  0 export packets were dropped due to adjacency issues" & vbCrLf
            pi &= "  0 export packets were dropped due to fragmentation failures" & vbCrLf
            pi &= "  0 export packets were dropped due to encapsulation fixup failures" & vbCrLf
        End If
        BuildFlowExportReport = pi
    End Function
#End Region


#Region "show ip fs cache and flows"
    ''' <summary>
    ''' The packet-size shares are computed before the IPFlowExport check, but the report is printed
    ''' only when export is configured; otherwise only a line break is returned. Magnitudes come
    ''' from Rand with lowLog and highLog times a power of ten as bounds, so with Krang_Time = 1000
    ''' the total packet count is drawn with bounds 700000 and 500000.
    ''' </summary>
    Function BuildFlowCacheReport(ByRef e As nsEngine.[global].router_type) As String
        Dim pi As String = String.Empty
        Dim rand1536 As Int32
        Dim rand1 As Int32
        Dim rand1kb As Int32
        Dim rand1kb1024 As Double
        Dim randPacket128 As Int32

        Dim rand02 As Double

        Dim highLog As Int32 = Math.Log(nsEngine.[global].Krang_Time)
        ' The lower bound uses 20 percent of Krang_Time. For Krang_Time = 1000, Log(200) gives
        ' 5.30, so lowLog is 5 while highLog is 7.
        Dim lowLog As Int32 = Math.Log(nsEngine.[global].Krang_Time - (nsEngine.[global].Krang_Time * 0.8))
        Dim t As Double = 1000
        ' The four size-bucket shares are per mille and always sum to 1000. For example, Rand(800,
        ' 700) = 750 gives 250. Rand(200, 100) = 150 gives rand1kb = 600. Rand(50, 10) = 30 gives
        ' rand1 = 120 and rand1536 = 30.
        randPacket128 = t - Rand(800, 700)

        rand02 = (1000) - randPacket128
        rand1kb = rand02 - Rand(200, 100)
        rand1kb1024 = (1000) - randPacket128 - rand1kb

        rand1 = rand1kb1024 - Rand(50, 10)
        ' rand1536 equals the last Rand(50, 10) value, because the other three shares cancel out.
        rand1536 = (1000) - randPacket128 - rand1kb - rand1

        pi = pi & vbCrLf
        If e.IPFlowExport IsNot Nothing Then
            pi &= "IP packet size distribution (" & Rand(highLog * 100000, lowLog * 100000) & ") total packets:" & vbCrLf
            pi &= "   1-32   64   96  128  160  192  224  256  288  320  352  384  416  448  480" & vbCrLf
            ' The size row must hold 15 values to match the 15 headers: two shares and 13 zero
            ' placeholders. Each share is printed as a dot followed by its per-mille integer, so
            ' 250 appears as .250.
            pi &= "   ." + randPacket128.ToString() & " ." + rand1kb.ToString()
            For i As Int32 = 1 To 13
                pi &= " ." & "000"
            Next
            pi &= vbCrLf
            pi &= "   512  544  576 1024 1536 2048 2560 3072 3584 4096 4608" & vbCrLf
            ' This is 11 columns: rand1 falls under 576 and rand1536 under 1536.
            pi &= "   .000 .000 ." + rand1.ToString() & " .000 ." & rand1536 & " .000 .000 .000 .000 .000 .000" & vbCrLf
            ' With highLog 7 and lowLog 5, the cache size is drawn with bounds 70000 and 50000.
            ' The active, inactive, added and ager poll counts use factors 10, 1000, 100 and
            ' 1000000 in the same way.
            pi &= "IP Flow Switching Cache, " & Rand(highLog * 10000, lowLog * 10000) & " bytes" & vbCrLf
            pi &= "  " & Rand(highLog * 10, lowLog * 10) & " active, " & Rand(highLog * 1000, lowLog * 1000) & " inactive, " & Rand(highLog * 100, lowLog * 100) & " added" & vbCrLf
            pi &= "  " & Rand(highLog * 1000000, lowLog * 1000000) & " ager polls, 0 flow alloc failures" & vbCrLf
            ' The timeouts and the sub flow cache counters, apart from its byte size, are fixed
            ' text.
            pi &= "  Active flows timeout in 30 minutes" & vbCrLf
            pi &= "  Inactive flows timeout in 15 seconds" & vbCrLf
            pi &= "IP Sub Flow Cache, " & Rand(highLog * 5000, lowLog * 5000) & " bytes" & vbCrLf
            pi &= "  0 active, 1024 inactive, 0 added, 0 added to flow" & vbCrLf
            pi &= "  0 alloc failures, 0 force free" & vbCrLf
            pi &= "  1 chunk, 1 chunk added" & vbCrLf
            pi &= "  last clearing of statistics never" & vbCrLf
            pi &= "Protocol Total    Flows   Packets Bytes  Packets Active(Sec)  Idle(Sec)" & vbCrLf
            pi &= "-------- Flows     /Sec     /Flow  /Pkt     /Sec     /Flow      /Flow" & vbCrLf
            pi &= BuildProtocolStatistics()

            ' Three fixed sample flows follow. Only the packet column varies, right-aligned to
            ' width 4 by CommonString.FormatString.
            pi &= "SrcIf         SrcIPaddress    DstIf         DstIPaddress    Pr SrcP DstP  Pkts" & vbCrLf
            pi &= "Fa0/0         10.10.10.2      Fa0/1         172.16.10.4     01 0000 0C01  " & CommonString.FormatString(Rand(highLog * 10, lowLog * 10).ToString(), 4, "Right", " ") & vbCrLf
            pi &= "Fa0/0         10.10.10.3      Fa0/1         172.16.10.6     11 0043 0043  " & CommonString.FormatString(Rand(highLog * 10, lowLog * 10).ToString(), 4, "Right", " ") & vbCrLf
            pi &= "Fa0/0         10.10.10.5      Fa0/1         172.16.10.7     11 0045 0045  " & CommonString.FormatString(Rand(highLog * 10, lowLog * 10).ToString(), 4, "Right", " ") & vbCrLf
        End If

        BuildFlowCacheReport = pi
    End Function

    ''' <summary>
    ''' Fills six rows, one per LineItem name, column by column, keeping a running sum of each
    ''' column, and then appends a Total row. Arrays declared with (6) have indexes 0 to 6, but the
    ''' loops use 1 to 6 and leave index 0 unused. That is why LineItem, a zero-based literal, is
    ''' read at i - 1.
    ''' </summary>
    Private Function BuildProtocolStatistics() As String
        Dim introw As String
        Dim LineItem() As String = {"TCP-WWW", "TCP-NTP", "TCP-other", "UDP-TFTP", "UDP-other", "ICMP"}
        Dim highLog As Int32 = Math.Log(nsEngine.[global].Krang_Time)
        Dim lowLog As Int32 = Math.Log(nsEngine.[global].Krang_Time - (nsEngine.[global].Krang_Time * 0.8))
        Dim totalPackets, totalBytes, totalPacketsPerFlow As Int32
        Dim totalRate, totalActive, totalIdle As Decimal
        Dim pktValues(6) As Int32
        Dim byteValues(6) As Int32
        Dim flowValues(6) As Int32
        Dim rateValues(6) As Decimal
        Dim activeValues(6) As Decimal
        Dim idleValues(6) As Decimal
        introw = String.Empty
        For i As Int32 = 1 To 6 'Calculate Total Pkts
            pktValues(i) = Rand(highLog * 10, lowLog * 10)
            totalPackets = totalPackets + pktValues(i)
        Next
        For i As Int32 = 1 To 6  'Calculate Total byets
            byteValues(i) = Rand(highLog * 100, lowLog * 100)
            totalBytes = totalBytes + byteValues(i)
        Next
        For i As Int32 = 1 To 6  'Calculate Total packets/Flow
            flowValues(i) = Rand(highLog * 10, lowLog * 10)
            totalPacketsPerFlow = totalPacketsPerFlow + flowValues(i)
        Next
        For i As Int32 = 1 To 6
            ' Dividing Rand(10, 1) by 10 turns an integer into tenths, so a draw of 7 gives a rate
            ' of 0.7.
            rateValues(i) = (Rand(10, 1) / 10)
            totalRate = totalRate + rateValues(i)
        Next
        For i As Int32 = 1 To 6
            ' Adds a fraction in tenths to a whole number of seconds: 1200 plus 3 / 10 gives
            ' 1200.3.
            activeValues(i) = (Rand(1250, 1170) + (Rand(10, 1) / 10))
            totalActive = totalActive + activeValues(i)
        Next

        For i As Int32 = 1 To 6
            ' The idle value is also in tenths, with bounds 10 and 6 passed, so the tenths bounds
            ' are 1.0 and 0.6.
            idleValues(i) = (Rand(10, 6) / 10)
            totalIdle = totalIdle + idleValues(i)
        Next
        ' Every row uses the same widths and spacing as the Total row so the columns line up; the
        ' fixed widths and spaces add up to 67 characters. The second numeric column is always the
        ' literal 0.0.
        For i As Int32 = 1 To 6
            introw &= CommonString.FormatString(LineItem(i - 1), 9, "Left", " ")
            introw &= CommonString.FormatString(pktValues(i).ToString(), 4, "Right", " ")
            introw &= Space(6)
            introw &= "0.0"
            introw &= Space(4)
            introw &= CommonString.FormatString(byteValues(i).ToString(), 6, "Right", " ")
            introw &= Space(2)
            introw &= CommonString.FormatString(flowValues(i).ToString(), 4, "Right", " ")
            introw &= Space(4)
            introw &= CommonString.FormatString(rateValues(i).ToString(), 5, "Right", " ")
            introw &= Space(2)
            introw &= CommonString.FormatString(activeValues(i).ToString(), 8, "Right", " ")
            introw &= Space(4)
            introw &= CommonString.FormatString(idleValues(i).ToString(), 6, "Right", " ")
            introw &= vbCrLf
        Next

        ' Only the first column total is a sum; the others divide the sum by 6, giving the mean of
        ' the rows. The / operator divides as floating point, so the means of integer columns can
        ' have a fractional part: 3601 / 6 gives 600.1666…
        introw &= CommonString.FormatString("Total:", 9, "Left", " ")
        introw &= CommonString.FormatString(totalPackets.ToString(), 4, "Right", " ")
        introw &= Space(6)
        introw &= "0.0"
        introw &= Space(4)
        introw &= CommonString.FormatString((totalBytes / 6).ToString(), 6, "Right", " ")
        introw &= Space(2)
        introw &= CommonString.FormatString((totalPacketsPerFlow / 6).ToString(), 4, "Right", " ")
        introw &= Space(4)
        introw &= CommonString.FormatString((totalRate / 6).ToString(), 5, "Right", " ")
        introw &= Space(2)
        introw &= CommonString.FormatString((totalActive / 6).ToString(), 8, "Right", " ")
        introw &= Space(4)
        introw &= CommonString.FormatString((totalIdle / 6).ToString(), 6, "Right", " ")
        introw &= vbCrLf
        BuildProtocolStatistics = introw
    End Function

#End Region


#End Region

End Module
End Namespace
