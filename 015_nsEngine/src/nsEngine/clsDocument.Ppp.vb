' Handles the client side of PPPoE discovery and PPP authentication for the simulated router held
' in Router. SendPadiPacket finds or creates an Idle client session for each port in a dialer's
' pool and broadcasts PADI with that session's id. A PADO reply goes to ProcessPadoPacket, which
' addresses the dialer, creates a Virtual-Access interface, marks the session established and
' calls SendPadhPacket. ProcessPPPAuthentication compares this router's credentials for an
' interface with those carried in a packet, sets the failure flags, and, when debugging is on,
' writes throttled debug lines through the Debug helpers. After a success it logs duplicate
' addresses and installs a host route to the peer.
Option Explicit On

Imports AccessLists
Imports Api
Imports Routing
Imports AddressPools
Imports Logging
Imports Notifications
Imports App.IpsecProfiles
Imports PppoeSessions

Namespace nsEngine
Partial Public Class clsDocument
    Implements IPacketSink,
        IInterfaceEvents,
        OutputStream,
        IAddressPoolSource,
        IInterfaceEvents2,
        IOspfProtocolEventHandler,
        ILogEventHandler,
        IAccessListEvents,
        ICommandEvents,
        IAaaEvents,
        ISetupWizardEventHandler,
        ICommandHost,
        ICommandEventSource

    ''' <summary>
    ''' Completes discovery for a client session matched by the PADO's session id. A session not
    ''' found, or not Idle, is left unchanged, so a repeated PADO for an established session does
    ''' not create a second Virtual-Access.
    ''' </summary>
    Private Sub ProcessPadoPacket(ByVal interfaceIndex As Integer, ByRef padoPacket As packet_type)
        ' Might want to do something with AC_NAME?
        Dim session = RouterInterfaceQueries.FindSessionById(Router.BbaSessions, padoPacket.pppoe_session_id)
        If session Is Nothing Then Exit Sub

        ' If the session is already established then the VA might already be created and we should never go into this block.
        If session.State = PppoeSession.SessionState.Idle AndAlso
           Router.[interface](interfaceIndex).pppoe_client_dialer_pool_number Then
            ' The pool number on the receiving interface picks the dialer named "Dialer" plus that
            ' number. A pool number of 0 is False in the test above, so ports without a client
            ' dialer pool are ignored. An index of 0 is treated as "not found" below.
            Dim dialerIndex = Various_Functions.FindInterfaceIndexByName(Router, "Dialer" & Router.[interface](interfaceIndex).pppoe_client_dialer_pool_number)
            If dialerIndex Then
                ' Only proceeds when the dialer found is the one the session was created for in
                ' SendPadiPacket, compared by pretty name.
                If Router.[interface](dialerIndex).interface_name_pretty = session.LocalVirtualTemplate.interface_name_pretty Then

                    ' Open the VA.
                    IP_Functions.ip_address_set_interface(Router, dialerIndex, padoPacket.pppoe_address.ToString(), padoPacket.pppoe_mask.ToString_Renamed())
                    ' New numbers go one above the highest in use. For example, if Virtual-Access1
                    ' and Virtual-Access2 exist, this creates Virtual-Access3.
                    Dim newVaNumber = RouterInterfaceQueries.GetHighestVirtualAccessNumber(Router) + 1
                    execute_cmd.create_virtual_access_interface(Router, newVaNumber)
                    Dim ndx = Various_Functions.FindInterfaceIndexByName(Router, "Virtual-Access" & newVaNumber)
                    ' Both states are forced up at once, so the interface needs no further
                    ' negotiation before the log lines below report it as up.
                    Router.[interface](ndx).protocol_state = "up"
                    Router.[interface](ndx).line_state = "up"
                    Logger.LogInformationalFormat("%DIALER-6-BIND: Interface {0} bound to profile {1}",
                                CommonString.InterfaceNameToShort(Router.[interface](ndx).interface_name_pretty),
                                CommonString.InterfaceNameToShort(Router.[interface](dialerIndex).interface_name_pretty))
                    Logger.LogNoticeFormat("%LINEPROTO-5-UPDOWN: Line protocol on Interface {0}, changed state to up",
                                CommonString.InterfaceNameToShort(Router.[interface](ndx).interface_name_pretty))
                    Logger.LogErrorFormat("%LINL-3-UPDOWN: Interface {0}, changed state to up",
                                CommonString.InterfaceNameToShort(Router.[interface](ndx).interface_name_pretty))

                    ' The PADO's source MAC becomes the unicast destination that SendPadhPacket
                    ' uses.
                    session.RemoteMac = padoPacket.layer2_address
                    session.LocalVirtualAccess = Router.[interface](ndx)

                    ' Send PADH packet.
                    session.State = PppoeSession.SessionState.Session_Established
                    ' The state must be Session_Established before this call, because
                    ' SendPadhPacket sends nothing in any other state.
                    SendPadhPacket(session)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts discovery for a dialer interface. The dialer's isdn.dialer_pool text is converted to
    ''' an integer pool number, so it must hold numeric text. An empty pool value, or a pool with no
    ''' member ports, sends nothing.
    ''' </summary>
    Private Sub SendPadiPacket(ByVal dialerInterface As Integer)
        If String.IsNullOrEmpty(Router.[interface](dialerInterface).isdn.dialer_pool) = False Then
            Dim dialerPoolInterfaces = RouterInterfaceQueries.GetInterfaceNumbersInPool(Router, CType(Router.[interface](dialerInterface).isdn.dialer_pool, Integer))
            If dialerPoolInterfaces.Count > 0 Then

                ' Each physical port in the pool gets its own session and its own PADI.
                For Each dialerPoolInterface In dialerPoolInterfaces
                    ' Get the existing PPPoE session or create it.
                    Dim session = RouterInterfaceQueries.FindSessionByPortAndTemplate(Router.BbaSessions,
                                                                                      Router.[interface](dialerPoolInterface).interface_name_pretty,
                                                                                      Router.[interface](dialerInterface).interface_name_pretty)
                    ' Sessions are keyed by the pair of port name and dialer name. Calling this
                    ' again reuses the stored session instead of adding a duplicate to
                    ' Router.BbaSessions.
                    If session Is Nothing Then
                        session = New PppoeSession With {
                            .Role = PppoeSession.SessionRole.Client
                        }
                        session.LocalMac = Router.[interface](dialerPoolInterface).mac_address
                        session.LocalPort = Router.[interface](dialerPoolInterface)
                        session.LocalVirtualTemplate = Router.[interface](dialerInterface)
                        session.State = PppoeSession.SessionState.Idle
                        ' The new session starts Idle, which is the only state ProcessPadoPacket
                        ' accepts.
                        Router.BbaSessions.Add(session)
                    End If

                    ' Send the PADI packet if we are not already connected.
                    ' This will prevent from spamming the PADI packet out the interface every second.
                    If session.State <> PppoeSession.SessionState.Session_Established Then
                        Dim padiPacket As New packet_type
                        padiPacket.Initialize()
                        padiPacket.layer2_address = Router.[interface](dialerPoolInterface).mac_address
                        ' PADI is broadcast because the server's MAC is not yet known.
                        ' ProcessPadoPacket later records it from the reply.
                        padiPacket.layer2_dest_mac = BroadcastMac
                        padiPacket.layer2_protocol = "PADI"
                        ' The session id goes out in the PADI so the PADO can be matched back to
                        ' this session.
                        padiPacket.pppoe_session_id = session.SessionId
                        Various_Functions.SendPacketOutOfDevice(Router, dialerPoolInterface, padiPacket)

                    End If
                Next dialerPoolInterface
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends PADH as a unicast from the session's port MAC to the recorded server MAC. The port is
    ''' looked up again by name to get its current index, and nothing is sent if that index is 0 or
    ''' the session is not established.
    ''' </summary>
    Private Sub SendPadhPacket(ByVal session As PppoeSession)
        Dim interfaceIndex = Various_Functions.FindInterfaceIndexByName(Router, session.LocalPort.interface_name_pretty)
        If session.State = PppoeSession.SessionState.Session_Established AndAlso interfaceIndex Then
            Dim padhPacket As New packet_type
            padhPacket.Initialize()
            padhPacket.layer2_address = session.LocalPort.mac_address
            padhPacket.layer2_dest_mac = session.RemoteMac
            padhPacket.layer2_protocol = "PADH"
            padhPacket.pppoe_session_id = session.SessionId
            Various_Functions.SendPacketOutOfDevice(Router, interfaceIndex, padhPacket)
        End If
    End Sub


#Region "PPP Authentication"

    ''' <summary>
    ''' Evaluates PPP authentication in both directions for one interface. The variable local holds
    ''' the credentials carried in the packet and remote holds those loaded from routerData for the
    ''' interface, despite their names. Failure flags are stored on the interface, debug output is
    ''' written when enabled, and on success the duplicate-address and route steps run.
    ''' </summary>
    Friend Sub ProcessPPPAuthentication(ByRef routerData As router_type, interfaceIndex As Integer, packet As packet_type)

        Dim local As PppCredentials = packet.ppp_authentication
        Dim remote As PppCredentials
        remote.LoadFrom(routerData, interfaceIndex)

        ' The argument order decides whose user table is checked. result asks whether this
        ' router's users accept the packet's sender, and resultForPeer asks whether the sender's
        ' users accept this router.
        Dim result = EvaluateAuthentication(remote, local)
        Dim resultForPeer = EvaluateAuthentication(local, remote)

        ' Any authentication packet counts as keepalive traffic, so the counter restarts from
        ' zero.
        routerData.[interface](interfaceIndex).keep_alive_count = 0

        ' Failure is judged against the methods each side has configured; see ProcessPPPResults.
        routerData.[interface](interfaceIndex).ppp_authentication_failed = ProcessPPPResults(remote, result)
        routerData.[interface](interfaceIndex).ppp_authentication_failed_for_peer = ProcessPPPResults(local, resultForPeer)
        ' Setting the time to -999 makes the 60-second throttle below pass on this call, so a
        ' failure is reported right away.
        If routerData.[interface](interfaceIndex).ppp_authentication_failed Then routerData.[interface](interfaceIndex).ppp_last_message_time = -999



        ' Debug and send messages
        If routerData.debug_PPP_Authentication AndAlso
            routerData.[interface](interfaceIndex).ppp_last_message_time + 60 < Krang_Time Then
            ' Debug output is limited to once per 60 units of Krang_Time per interface, and only
            ' when PPP authentication debugging is on.
            Dim interfaceName = routerData.[interface](interfaceIndex).interface_name_pretty
            ' The timestamp is only refreshed when the failure flag read here is False, so failed
            ' exchanges keep passing the throttle on each call.
            If Me.Router.[interface](interfaceIndex).ppp_authentication_failed = False Then
                routerData.[interface](interfaceIndex).ppp_last_message_time = Krang_Time
            End If
            DebugOutboundInitialization(interfaceName, 4400015, 1)
            ' 1. Find out if keypair requires authentication
            If remote.PppAuthentication.Count = 0 Then
                ' Reported when this router has no authentication methods configured for the
                ' interface.
                DebugNoAuthorizationRequired(interfaceName)
            End If
            ' 2. Find out if they will send the type of authentication that we have configured, if not then send ours
            If local.PppAuthentication.IsPrimary(AuthMethod.PAP) AndAlso Not String.IsNullOrEmpty(remote.PapHostname) Then
                DebugOutboundPapRequest(interfaceName, remote.HostName)
            End If

            ' Chooses which challenge to report from this router's configured order. CHAP as
            ' primary, or as secondary after a PAP failure or with no PAP in use, produces an
            ' outbound challenge.
            If remote.PppAuthentication.IsPrimary(AuthMethod.CHAP) Then
                DebugOutboundChapChallenge(interfaceName, remote.HostName)
            ElseIf remote.PppAuthentication.IsPrimary(AuthMethod.PAP) AndAlso Not String.IsNullOrEmpty(local.PapHostname) Then
                If result.Success_PAP Then
                    DebugInboundPapRequestPass(interfaceName, local.HostName, remote.HostName)
                Else
                    DebugInboundPapRequestFail(interfaceName, local.HostName, remote.HostName)
                    If remote.PppAuthentication.IsSecondary(AuthMethod.CHAP) Then
                        DebugOutboundChapChallenge(interfaceName, remote.HostName)
                    End If
                End If
            ElseIf remote.PppAuthentication.IsSecondary(AuthMethod.CHAP) Then
                DebugOutboundChapChallenge(interfaceName, remote.HostName)
            End If

            ' AndAlso binds tighter than OrElse, so this reads as CHAP primary, or CHAP secondary
            ' with no PAP hostname configured here.
            If local.PppAuthentication.IsPrimary(AuthMethod.CHAP) OrElse local.PppAuthentication.IsSecondary(AuthMethod.CHAP) AndAlso String.IsNullOrEmpty(remote.PapHostname) Then
                If result.Success_CHAP_QUESTION Then
                    DebugInboundChapChallengePassed(interfaceName, local.HostName, remote.HostName)
                Else
                    DebugInboundChapChallengeFailed(interfaceName, local.HostName)
                End If
            End If
            ' 3. Respond to the request because we either passed or failed
            If remote.PppAuthentication.IsPrimary(AuthMethod.CHAP) AndAlso resultForPeer.Success_CHAP_QUESTION OrElse remote.PppAuthentication.IsSecondary(AuthMethod.CHAP) AndAlso String.IsNullOrEmpty(local.PapHostname) Then
                ' A failed response is only reported when the challenge itself succeeded. When
                ' neither succeeded, nothing is logged here.
                If result.Success_CHAP_RESPONSE Then
                    DebugInboundChapResponsePassed(interfaceName, local.HostName)
                ElseIf result.Success_CHAP_QUESTION Then
                    DebugInboundChapResponseFailed(interfaceName, local.HostName)
                End If
            End If

            ' Reports the sender's verdict on this router: PAP ACK or NAK when PAP leads,
            ' otherwise CHAP SUCCESS only when both CHAP checks passed.
            If local.PppAuthentication.IsPrimary(AuthMethod.PAP) AndAlso Not String.IsNullOrEmpty(remote.PapHostname) Then
                If resultForPeer.Success_PAP Then
                    DebugInboundPapAck(interfaceName)
                Else
                    DebugInboundPapNak(interfaceName)
                End If
            ElseIf local.PppAuthentication.IsPrimary(AuthMethod.CHAP) OrElse local.PppAuthentication.IsSecondary(AuthMethod.CHAP) AndAlso String.IsNullOrEmpty(remote.PapHostname) Then

                If resultForPeer.Success_CHAP_QUESTION AndAlso resultForPeer.Success_CHAP_RESPONSE Then
                    DebugInboundChapSuccess(interfaceName)
                End If
            End If
        End If

        ' The follow-up steps run only when this router accepted the peer.
        If routerData.[interface](interfaceIndex).ppp_authentication_failed = False Then
            ' The packet may name an address it is probing. If that address equals this
            ' interface's IP, a duplicate is reported. The warning is throttled to once per 60
            ' units of Krang_Time across the whole router through last_dupe_ip_error_message.
            If Not String.IsNullOrEmpty(packet.layer2_dupe_address_check) AndAlso
                packet.layer2_dupe_address_check = routerData.[interface](interfaceIndex).ip_Address Then
                If routerData.last_dupe_ip_error_message + 60 < Krang_Time Then
                    routerData.last_dupe_ip_error_message = Krang_Time
                    Logger.LogWarningFormat("%IP-4-DUPADDR: Duplicate address {0} on {1}, sourced by {2}",
                                packet.layer2_dupe_address_check, routerData.[interface](interfaceIndex).interface_name_pretty,
                                packet.layer2_address)
                End If
            End If

            ' When the peer sends its subnet, a prefix-length-32 host route with code "C" to the
            ' peer's address is added through this interface, using the interface IP as the next
            ' field.
            If packet.ppp_authentication.PeerSubnet IsNot Nothing Then
                Me.update_routes(packet.ppp_authentication.PeerSubnet.Address.ToString_Renamed,
                                 routerData.[interface](interfaceIndex).interface_name_pretty,
                                 packet.ppp_authentication.PeerSubnet.Address.ToString_Renamed,
                                 packet.ppp_authentication.PeerSubnet.Address.ToDecimal,
                                 32, 0, "C", 1, routerData.[interface](interfaceIndex).ip_Address, interfaceIndex, "",
                                 routerData.my_router_number, 0, "", 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when authentication failed. With no methods configured it never fails.
    ''' Otherwise any one configured method that passed is enough; for example, with PAP and CHAP
    ''' configured, a CHAP response failure plus a PAP success returns False. CHAP counts only when
    ''' both its question and response succeeded.
    ''' </summary>
    Private Function ProcessPPPResults(data As PppCredentials, results As SubnetFlags) As Boolean
        If data.PppAuthentication.Count = 0 Then Return False
        If data.PppAuthentication.Includes(AuthMethod.CHAP) AndAlso results.Success_CHAP_QUESTION AndAlso results.Success_CHAP_RESPONSE Then Return False
        If data.PppAuthentication.Includes(AuthMethod.PAP) AndAlso results.Success_PAP Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Writes the fixed debug header. The handle and session id are printed as given.
    ''' </summary>
    Friend Sub DebugOutboundInitialization(interfaceName As String, handle As Integer, sessionID As Integer)
        Logger.LogDebuggingFormat("{0} PPP: Using default call direction", interfaceName)
        Logger.LogDebuggingFormat("{0} PPP: Treating connection as a dedicated line", interfaceName)
        Logger.LogDebuggingFormat("{0} PPP: Session handle[{1}] Session id[{2}]", interfaceName, handle, sessionID)
    End Sub

    ''' <summary>
    ''' Each Debug helper below only writes fixed debug text with the given names filled in. None of
    ''' them changes router state.
    ''' </summary>
    Friend Sub DebugOutboundChapChallenge(interfaceName As String, localHost As String)
        Logger.LogDebuggingFormat("{0} CHAP: O CHALLENGE id 1 len 23 from ""{1}""", interfaceName, localHost)
    End Sub
    Friend Sub DebugInboundChapChallengePassed(interfaceName As String, remoteHost As String, localHost As String)
        Logger.LogDebuggingFormat("{0} CHAP: I CHALLENGE id 1 len 23 from ""{1}""", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PPP: Sent CHAP SENDAUTH Request", interfaceName)
        Logger.LogDebuggingFormat("{0} PPP: Received SENDAUTH Response PASS", interfaceName)
        Logger.LogDebuggingFormat("{0} CHAP: Using hostname from configured hostname", interfaceName)
        Logger.LogDebuggingFormat("{0} CHAP: O RESPONSE id 1 len 23 from ""{1}""", interfaceName, localHost)
    End Sub
    Friend Sub DebugInboundChapChallengeFailed(interfaceName As String, remoteHost As String)
        Logger.LogDebuggingFormat("{0} CHAP: I CHALLENGE id 1 len 23 from ""{1}""", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PPP: Sent CHAP SENDAUTH Request", interfaceName)
        Logger.LogDebuggingFormat("{0} PPP: Received SENDAUTH Response FAIL", interfaceName)
        Logger.LogDebuggingFormat("{0} CHAP: Unable to authenticate for peer", interfaceName)
    End Sub
    Friend Sub DebugInboundChapResponsePassed(interfaceName As String, remoteHost As String)
        Logger.LogDebuggingFormat("{0} CHAP: I RESPONSE id 1 len 23 from ""{1}""", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PPP: Sent CHAP LOGIN Request", interfaceName)
        Logger.LogDebuggingFormat("{0} PPP: Received LOGIN Response PASS", interfaceName)
        Logger.LogDebuggingFormat("{0} CHAP: O SUCCESS id 1 len 4", interfaceName)
    End Sub
    Friend Sub DebugInboundChapResponseFailed(interfaceName As String, remoteHost As String)
        Logger.LogDebuggingFormat("{0} CHAP: I RESPONSE id 1 len 23 from ""{1}""", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PPP: Sent CHAP LOGIN Request", interfaceName)
        Logger.LogDebuggingFormat("{0} PPP: Received LOGIN Response FAIL", interfaceName)
        Logger.LogDebuggingFormat("{0} CHAP: O FAILURE id 1 len 25 msg is ""Authentication failed""", interfaceName)
    End Sub
    Friend Sub DebugInboundChapSuccess(interfaceName As String)
        Logger.LogDebuggingFormat("{0} CHAP: I SUCCESS id 1 len 4", interfaceName)
    End Sub

    Friend Sub DebugOutboundPapRequest(interfaceName As String, localHost As String)
        Logger.LogDebuggingFormat("{0} PAP: Using hostname from interface PAP", interfaceName)
        Logger.LogDebuggingFormat("{0} PAP: Using password from interface PAP", interfaceName)
        Logger.LogDebuggingFormat("{0} PAP: O AUTH-REQ id 1 len 13 from ""{1}""", interfaceName, localHost)
    End Sub
    Friend Sub DebugInboundPapRequestPass(interfaceName As String, remoteHost As String, localHost As String)
        Logger.LogDebuggingFormat("{0} PAP: I AUTH-REQ id 1 len 13 from ""{1}""", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PAP: Authenticating peer {1}", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PAP: Sent PAP LOGIN Request", interfaceName)
        Logger.LogDebuggingFormat("{0} PAP: Received PAP LOGIN Response PASS", interfaceName)
        Logger.LogDebuggingFormat("{0} PAP: O AUTH-ACK id 1 len 5", interfaceName)

    End Sub
    Friend Sub DebugInboundPapRequestFail(interfaceName As String, remoteHost As String, localHost As String)
        Logger.LogDebuggingFormat("{0} PAP: I AUTH-REQ id 1 len 13 from ""{1}""", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PAP: Authenticating peer {1}", interfaceName, remoteHost)
        Logger.LogDebuggingFormat("{0} PAP: Sent PAP LOGIN Request", interfaceName)
        Logger.LogDebuggingFormat("{0} PAP: Received PAP LOGIN Response FAIL", interfaceName)
        Logger.LogDebuggingFormat("{0} PAP: O AUTH-NAK id 1 len 26 msg is ""Authentication failed""", interfaceName)
    End Sub
    Friend Sub DebugInboundPapAck(interfaceName As String)
        Logger.LogDebuggingFormat("{0} PAP: I AUTH-ACK id 1 len 5", interfaceName)
    End Sub
    Friend Sub DebugInboundPapNak(interfaceName As String)
        Logger.LogDebuggingFormat("{0} PAP: I AUTH-NAK id 1 len 26 msg is ""Authentication failed""", interfaceName)
    End Sub

    Friend Sub DebugNoAuthorizationRequired(interfaceName As String)
        Logger.LogDebuggingFormat("{0} PPP: No authorization without authentication", interfaceName)
    End Sub


    ''' <summary>
    ''' Judges remoteData from localData's point of view. For the CHAP question, localData must know
    ''' remoteData's hostname. For the CHAP response, each side must list the other and both stored
    ''' secrets must be equal; for example, if A lists B with s1 and B lists A with s1, both flags
    ''' are True.
    ''' </summary>
    Friend Function EvaluateAuthentication(localData As PppCredentials,
                                           remoteData As PppCredentials) As SubnetFlags
        Dim output As New SubnetFlags
        output.Success_CHAP_QUESTION = localData.Users.ContainsKey(remoteData.HostName)
        ' The response is only evaluated when the question passed. Otherwise Success_CHAP_RESPONSE
        ' keeps its initial value.
        If output.Success_CHAP_QUESTION Then output.Success_CHAP_RESPONSE = If(remoteData.Users.ContainsKey(localData.HostName) AndAlso
                           If(localData.Users(remoteData.HostName) = remoteData.Users(localData.HostName),
                           True, False), True, False)
        ' PAP is checked on its own, apart from CHAP: the peer's PAP hostname must be in
        ' localData's users, and the stored secret must equal the PAP password the peer sent.
        output.Success_PAP = If(localData.Users.ContainsKey(remoteData.PapHostname) AndAlso
                     If(localData.Users(remoteData.PapHostname) = remoteData.PapPassword,
                     True, False), True, False)
        Return output
    End Function

#End Region

    ''' <summary>
    ''' The packet is passed ByRef, so a handler can change the caller's packet in place.
    ''' </summary>
    Friend Delegate Sub PacketHandler(ByRef packet As packet_type)

    ''' <summary>
    ''' Outcomes of a TACACS enable check, with -1 kept apart from 0 so that no server reply can be
    ''' told from a rejection.
    ''' </summary>
    Private Enum Tacacs_Enable_Authentication_Response As Integer
        NO_RESPONSE_FROM_TACACS_SERVER = -1
        AUTHENTICATION_FAILED = 0
        SUCCESSFUL_AUTHENTICATION = 1
    End Enum

End Class
End Namespace

Namespace Api
Public Module TextHelpers
    ''' <summary>
    ''' Returns True as soon as data starts with one of the prefixes, checked in the given order. A
    ''' null or empty data value, or an empty prefix list, returns False. An empty prefix matches
    ''' any non-empty data.
    ''' </summary>
    Public Function StartsWithAny(data As String, ParamArray prefixes() As String) As Boolean
        If String.IsNullOrEmpty(data) Then Return False
        For Each item In prefixes
            If data.StartsWith(item) Then Return True
        Next
        Return False
    End Function
End Module
End Namespace
