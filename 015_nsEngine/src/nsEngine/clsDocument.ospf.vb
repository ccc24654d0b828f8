Namespace nsEngine
Partial Public Class clsDocument

#Region "OSPF output"

    ''' <summary>
    ''' OSPF debug lines go to the log at debugging level, adjacency changes at notice level and
    ''' warnings at warning level; configuration feedback is written straight to the console.
    ''' </summary>
    Private Sub OspfOutputDebug(ByVal pMessage As String) Implements Routing.OutputStream.OutputDebug
        Logger.LogDebugging(pMessage)
    End Sub

    Private Sub OspfOutputDebugLines(ByVal pMessages() As String) Implements Routing.OutputStream.OutputDebug
        For Each lMessage As String In pMessages
            Logger.LogDebugging(lMessage)
        Next
    End Sub

    Private Sub OspfOutputInformation(ByVal pMessage As String) Implements Routing.OutputStream.OutputInformation
        output_text(vbCrLf & pMessage)
    End Sub

    Private Sub OspfOutputNotification(ByVal pMessage As String) Implements Routing.OutputStream.OutputNotification
        Logger.LogNotice(pMessage)
    End Sub

    Private Sub OspfOutputWarning(ByVal pMessage As String) Implements Routing.OutputStream.OutputWarning
        Logger.LogWarningFormat("{0}", pMessage)
    End Sub

#End Region

#Region "OSPF device services"

    ''' <summary>
    ''' The router ID an OSPF process takes: the highest address of a loopback that is up, else
    ''' the highest IPv4 address of any other interface that is up, leaving out IDs that another
    ''' process already uses.
    ''' </summary>
    Private Function GetAvailableOspfRouterID(ByVal pProtocol As OspfProtocol) As IPv4Address Implements IOspfProtocolEventHandler.GetAvailableRouterID
        Dim lLoopbacks As New OrderedList
        Dim lOthers As New OrderedList
        For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(i).interface_type = "IPV6" Then Continue For
            If Not IPv4Address.IsValidAddress(Router.interface(i).ip_Address) Then Continue For
            If LCase(Router.interface(i).protocol_state) <> "up" Then Continue For
            Dim lAddress As IPv4Address = New IPv4Address(Router.interface(i).ip_Address)
            If Router.interface(i).interface_type = "LOOPBACK" Then lLoopbacks.Add(lAddress) Else lOthers.Add(lAddress)
        Next
        Dim lRouterID As IPv4Address = pProtocol.GetBestUnusedRouterID(lLoopbacks)
        If lRouterID Is Nothing Then lRouterID = pProtocol.GetBestUnusedRouterID(lOthers)
        Return lRouterID
    End Function

    ''' <summary>
    ''' True when the routing table holds a default route (0.0.0.0/0) not learned from OSPF.
    ''' </summary>
    Private Function OspfDefaultRouteExists() As Boolean Implements IOspfProtocolEventHandler.DefaultRouteExists
        For i As Integer = 1 To Router.ip_routes_possible_number_of
            If Router.ip_routes_possible(i).route = "0.0.0.0" AndAlso Router.ip_routes_possible(i).Mask = "0" _
                AndAlso Not Left(Router.ip_routes_possible(i).Protocol, 1) = "O" Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Installs an OSPF route in the routing table, or removes the entries of a route marked for
    ''' removal (same code, prefix, length, next hop and interface).
    ''' </summary>
    Private Sub OspfRouteUpdate(ByVal pProtocol As OspfProtocol, ByVal pRoute As IRoute) Implements IOspfProtocolEventHandler.RouteUpdate
        Dim lNetwork As String = pRoute.NetworkAddress.Address.ToString_Renamed()
        Dim lSlash As Integer = pRoute.NetworkAddress.PrefixLength
        Dim lNextHop As String = String.Empty
        If pRoute.NextHopAddress IsNot Nothing Then lNextHop = pRoute.NextHopAddress.ToString_Renamed()

        If pRoute.IsMarkedForRemoval Then
            RouteTable.WithdrawCandidateRoutes(Router, lNetwork, CStr(lSlash), lNextHop, 0, pRoute.OutgoingInterface, pRoute.RouteType)
        Else
            Dim lIndex As Integer = FindInterfaceIndexByName(Router, pRoute.OutgoingInterface)
            If lIndex = 0 Then Exit Sub
            Dim lDistance As Integer = 110
            Dim lOspfRoute As OspfRoute = TryCast(pRoute, OspfRoute)
            If lOspfRoute IsNot Nothing AndAlso lOspfRoute.AdministrativeDistance > 0 Then lDistance = lOspfRoute.AdministrativeDistance
            update_routes(lNetwork, pRoute.OutgoingInterface, lNextHop, pRoute.NetworkAddress.Address.ToDecimal(), CShort(lSlash), CShort(lDistance),
                          pRoute.RouteType, pRoute.Metric, Router.interface(lIndex).ip_Address, CShort(lIndex), "", Router.my_router_number, 0, "", pRoute.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Sends an OSPF packet out of the named interface, with a time to live of 1.
    ''' </summary>
    Private Sub SendOspfPacket(ByVal pProtocol As OspfProtocol, ByVal pPacket As IOspfPacket, ByVal pInterfaceName As String) Implements IOspfProtocolEventHandler.SendPacket
        Dim lIndex As Integer = FindInterfaceIndexByName(Router, pInterfaceName)
        If lIndex = 0 Then Exit Sub
        Dim lPacket As packet_type
        lPacket.Initialize()
        If pProtocol.OspfVersion = OspfProtocol.eOspfVersion.Version3 Then lPacket.layer3_protocol = "IPV6" Else lPacket.layer3_protocol = "IP"
        lPacket.layer4_protocol = "OSPF"
        lPacket.ttl = 1
        If pPacket.IPSourceAddress IsNot Nothing Then lPacket.ip_source_address = pPacket.IPSourceAddress.ToString_Renamed()
        If pPacket.IPDestinationAddress IsNot Nothing Then lPacket.ip_dest_address = pPacket.IPDestinationAddress.ToString_Renamed()
        lPacket.Ospf = pPacket
        Send_Packet_Out_Interface_To_Network(lPacket, CShort(lIndex))
    End Sub

    ''' <summary>
    ''' Hands a received OSPF packet to the OSPF interface of the interface it arrived on (for
    ''' version 3, the IPv6 entry under it).
    ''' </summary>
    Friend Sub ProcessOspfPacket(ByVal pInterfaceIndex As Integer, ByRef pPacket As packet_type)
        If pPacket.Ospf Is Nothing Then Exit Sub
        Dim lTarget As IOspfInterface = Router.interface(pInterfaceIndex).OspfInterface
        If pPacket.layer3_protocol = "IPV6" Then
            lTarget = Nothing
            For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Router.interface(i).interface_type = "IPV6" AndAlso CInt(Router.interface(i).Parent_int_number) = pInterfaceIndex Then
                    lTarget = Router.interface(i).OspfInterface
                    Exit For
                End If
            Next
        End If
        If lTarget IsNot Nothing Then lTarget.ProcessPacket(pPacket.Ospf)
    End Sub

#End Region

End Class
End Namespace
