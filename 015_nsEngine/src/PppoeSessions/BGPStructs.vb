' Tracks PPPoE sessions and the router interfaces they use, and prints them as a session table.
' RouterInterfaceQueries holds linear lookups: the session searches return the first PppoeSession
' whose field matches, or Nothing. Its router_type helpers walk the router's 1-based interface
' array to find pool members, BBA virtual-access interfaces, the highest virtual-access number and
' a free subinterface number. PppoeSession records one session's IDs, MACs, port, virtual-template
' and virtual-access interfaces, state, role and address, and acts as an address-pool session
' record. SessionListCommand snapshots a set of sessions and writes two output lines per session.
Imports nsEngine

Namespace PppoeSessions
    Friend Module RouterInterfaceQueries
        ''' <summary>
        ''' The first match in enumeration order wins; Nothing is returned when no interface has
        ''' that name or the sequence is empty.
        ''' </summary>
        Public Function FindInterfaceByName(ByVal sessions As IEnumerable(Of InterfaceInfo), ByVal name As String) As InterfaceInfo
            For Each client_session In sessions
                If client_session.Name = name Then
                    Return client_session
                End If
            Next
            Return Nothing
        End Function

        Public Function FindSessionByVirtualAccessName(ByVal sessions As IEnumerable(Of PppoeSession), ByVal name As String) As PppoeSession
            For Each server_session In sessions
                If server_session.LocalVirtualAccess.interface_name_pretty = name Then
                    Return server_session
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Both the port name and the virtual-template name must match, so a session on the right
        ''' port with another template is skipped.
        ''' </summary>
        Public Function FindSessionByPortAndTemplate(ByVal sessions As IEnumerable(Of PppoeSession), ByVal requested_interface As String, ByVal virtual_template As String) As PppoeSession
            For Each server_session In sessions
                Dim session_requested_interface = server_session.LocalPort
                If session_requested_interface.interface_name_pretty = requested_interface Then
                    If server_session.LocalVirtualTemplate.interface_name_pretty = virtual_template Then
                        Return server_session
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' session_id is an Integer compared with the UShort SessionId, so values outside 0 to
        ''' 65535 never match and give Nothing.
        ''' </summary>
        Public Function FindSessionById(ByVal sessions As IEnumerable(Of PppoeSession), ByVal session_id As Integer) As PppoeSession
            For Each server_session In sessions
                If server_session.SessionId = session_id Then
                    Return server_session
                End If
            Next
            Return Nothing
        End Function

        Public Function FindSessionByVirtualTemplate(ByVal sessions As IEnumerable(Of PppoeSession), ByVal requested_interface As String) As PppoeSession
            For Each server_session In sessions
                If server_session.LocalVirtualTemplate.interface_name_pretty = requested_interface Then
                    Return server_session
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Scans only the original interfaces, 1 through number_of_interfaces, not created ones. It
        ''' returns their indexes in ascending order, or an empty list when none belong to the pool.
        ''' </summary>
        Friend Function GetInterfaceNumbersInPool(ByRef local_device_router As [global].router_type, ByVal pppoe_client_dialer_pool_number As Integer) As IEnumerable(Of Integer)
            Dim interface_indexes = New List(Of Integer)()
            For x As Integer = 1 To local_device_router.number_of_interfaces
                If local_device_router.[interface](x).pppoe_client_dialer_pool_number = pppoe_client_dialer_pool_number Then
                    interface_indexes.Add(x)
                End If
            Next
            Return interface_indexes
        End Function

        ''' <summary>
        ''' Searches original and created interfaces together. A return of 0 means none is a BBA
        ''' virtual access, which cannot be mistaken for a real index because the scan starts at 1.
        ''' </summary>
        Friend Function FindFirstBbaInterface(ByRef local_device_router As [global].router_type) As Integer
            For x As Integer = 1 To local_device_router.number_of_interfaces + local_device_router.number_of_Created_Interfaces
                If local_device_router.[interface](x).is_bba_va Then
                    Return x
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Scans from index number_of_interfaces through the last created interface. It returns the
        ''' largest va_number among VIRTUAL-ACCESS entries, or 0 when there are none.
        ''' </summary>
        Friend Function GetHighestVirtualAccessNumber(ByRef local_device_router As [global].router_type) As Integer
            Dim highest_va_number As Integer = 0
            For i As Integer = local_device_router.number_of_interfaces To local_device_router.number_of_interfaces + local_device_router.number_of_Created_Interfaces
                If local_device_router.[interface](i).interface_type = "VIRTUAL-ACCESS" Then
                    highest_va_number = Math.Max(highest_va_number, local_device_router.[interface](i).va_number)
                End If
            Next
            Return highest_va_number
        End Function

        ''' <summary>
        ''' Collects the subinterface numbers already used under the parent, then returns the
        ''' smallest positive number not among them. Example: used numbers 1, 2 and 4 give 3; none
        ''' used gives 1; 1, 2 and 3 give 4.
        ''' </summary>
        Friend Function FindFreeSubinterfaceNumber(ByRef local_device_router As [global].router_type, ByVal parent_interface_number As Integer) As Integer
            Dim subinterface_numbers = New List(Of Integer)()
            For x As Integer = local_device_router.number_of_interfaces To local_device_router.number_of_interfaces + local_device_router.number_of_Created_Interfaces
                If local_device_router.[interface](x).Parent_int_number = parent_interface_number Then
                    subinterface_numbers.Add(CInt(local_device_router.[interface](x).Subinterface_Number))
                End If
            Next
            ' Checking 1 to Count + 1 always finds a gap, because Count entries cannot fill Count
            ' + 1 values, so the loop always returns.
            For x As Integer = 1 To subinterface_numbers.Count + 1
                If Not subinterface_numbers.Contains(x) Then
                    Return x
                End If
            Next
        End Function
    End Module

    ''' <summary>
    ''' A named interface that can be bound to a local interface index and an AAA event port; Index
    ''' reads 0 until Attach is called and again after Detach.
    ''' </summary>
    <DebuggerDisplay("Name = {Name}")> _
    Friend Class InterfaceInfo
        Public Sub New(ByVal name As String)
            Me._name = name
        End Sub

        Private ReadOnly _name As String
        Public ReadOnly Property Name() As String
            Get
                Return Me._name
            End Get
        End Property

        Private _index As Integer
        Public ReadOnly Property Index() As Integer
            Get
                Return Me._index
            End Get
        End Property

        Private _port As Notifications.IAaaEvents
        ''' <summary>
        ''' Attach overwrites any earlier binding without detaching first.
        ''' </summary>
        Public Sub Attach(ByVal local_interface_number As Integer, ByVal port As Notifications.IAaaEvents)
            Me._index = local_interface_number
            Me._port = port
        End Sub

        ''' <summary>
        ''' Resets to the same values a new instance starts with: index 0 and no port.
        ''' </summary>
        Public Sub Detach()
            Me._index = 0
            Me._port = Nothing
        End Sub

        Private _claimedInterfaces As IDictionary(Of String, [global].int_type)

        Public Property VirtualAccessInterfaceIndex() As Integer
            Get
                Return Me._VirtualAccessInterfaceIndex
            End Get
            Set(ByVal Value As Integer)
                Me._VirtualAccessInterfaceIndex = Value
            End Set
        End Property
        Private _VirtualAccessInterfaceIndex As Integer

    End Class

    ''' <summary>
    ''' Per-session record. Through ISessionRecord it gives the address pool the assigned Address,
    ''' and as SessionName the virtual-access interface name.
    ''' </summary>
    Friend Class PppoeSession
        Implements AddressPools.ISessionRecord(Of IPv4Address)

        Public Event Changed As EventHandler(Of AddressPools.AddressEventArgs(Of IPv4Address)) Implements AddressPools.ISessionRecord(Of IPv4Address).AddressReleased

        Private _UniqueID As String
        Public Property UniqueId() As String
            Get
                Return Me._UniqueID
            End Get
            Set(ByVal value As String)
                Me._UniqueID = value
            End Set
        End Property

        Private _SessionID As UShort
        Public Property SessionId() As UShort
            Get
                Return Me._SessionID
            End Get
            Set(ByVal value As UShort)
                Me._SessionID = value
            End Set
        End Property

        Public Sub New()
            ' The session ID comes from cmds_show.Rand and is narrowed with CUShort, which throws
            ' OverflowException for any value outside 0 to 65535. Both MACs start as zero-filled
            ' dotted text, so the session table never prints an empty MAC.
            Me.SessionId = CUShort(cmds_show.Rand(65535, 1000))
            Me.LocalMac = "0000.0000.0000"
            Me.RemoteMac = "0000.0000.0000"
        End Sub

        Public Sub New(ByVal sessionID As UShort)
            ' Uses the given ID as is; the MACs get the same zero-filled starting text as in the
            ' other constructor.
            Me.SessionId = sessionID
            Me.LocalMac = "0000.0000.0000"
            Me.RemoteMac = "0000.0000.0000"
        End Sub

        Private _RemoteMac As String
        Public Property RemoteMac() As String
            Get
                Return Me._RemoteMac
            End Get
            Set(ByVal value As String)
                Me._RemoteMac = value
            End Set
        End Property

        Private _LocalMac As String
        Public Property LocalMac() As String
            Get
                Return Me._LocalMac
            End Get
            Set(ByVal value As String)
                Me._LocalMac = value
            End Set
        End Property

        Private _LocalPort As [global].int_type
        Public Property LocalPort() As [global].int_type
            Get
                Return Me._LocalPort
            End Get
            Set(ByVal value As [global].int_type)
                Me._LocalPort = value
            End Set
        End Property

        Private _LocalVirtualTemplate As [global].int_type
        Public Property LocalVirtualTemplate() As [global].int_type
            Get
                Return Me._LocalVirtualTemplate
            End Get
            Set(ByVal value As [global].int_type)
                Me._LocalVirtualTemplate = value
            End Set
        End Property

        Private _LocalVirtualAccess As [global].int_type
        Public Property LocalVirtualAccess() As [global].int_type
            Get
                Return Me._LocalVirtualAccess
            End Get
            Set(ByVal value As [global].int_type)
                Me._LocalVirtualAccess = value
            End Set
        End Property

        ''' <summary>
        ''' The alias members share values with the first three members and compare equal to them.
        ''' PadSent is the only member with a value of its own beyond those three.
        ''' </summary>
        Public Enum SessionState
            Discovery = 0
            Up = 1
            Shutdown = 2
            ' The names the PADI/PADO/PADH handlers use: no session yet, established, ended, and a
            ' server session whose PADH has been answered.
            NoSession = Discovery
            Idle = Discovery
            Session_Established = Up
            Terminated = Shutdown
            PadSent = 3
        End Enum

        Private _State As SessionState
        Public Property State() As SessionState
            Get
                Return Me._State
            End Get
            Set(ByVal value As SessionState)
                Me._State = value
            End Set
        End Property

        Public Property Address() As IPv4Address Implements AddressPools.ISessionRecord(Of IPv4Address).Address
            Get
                Return Me._Address
            End Get
            Set(ByVal value As IPv4Address)
                Me._Address = value
            End Set
        End Property
        Private _Address As IPv4Address

        Public Property Mask() As IPv4Mask
            Get
                Return Me._Mask
            End Get
            Set(ByVal value As IPv4Mask)
                Me._Mask = value
            End Set
        End Property
        Private _Mask As IPv4Mask

        Public Property LastHelloReceived() As Integer
            Get
                Return Me._LastHelloReceived
            End Get
            Set(ByVal Value As Integer)
                Me._LastHelloReceived = Value
            End Set
        End Property
        Private _LastHelloReceived As Integer

        Public Enum SessionRole
            Client = 0
            Template = 1
            ''' <summary>
            ''' Server has the same value as Template, so any Role check against Template is also
            ''' true for Server sessions.
            ''' </summary>
            Server = Template
        End Enum

        Private _Role As SessionRole
        Public Property Role() As SessionRole
            Get
                Return Me._Role
            End Get
            Set(ByVal value As SessionRole)
                Me._Role = value
            End Set
        End Property

        Private ReadOnly Property VirtualAccessName() As String Implements AddressPools.ISessionRecord(Of IPv4Address).SessionName
            Get
                Return Me.LocalVirtualAccess.interface_name_pretty
            End Get
        End Property
    End Class

    Friend Class SessionListCommand
        Implements Api.CommandBase

        Private ReadOnly _sessions As IList(Of PppoeSession)
        Public Sub New(ByVal sessions As IEnumerable(Of PppoeSession))
            ' Copies the sessions into a new list, so later additions to or removals from the
            ' source do not change what is printed. The session objects themselves are shared, not
            ' copied.
            Me._sessions = New List(Of PppoeSession)(sessions)
        End Sub

        Public Sub WriteRoutes(ByVal displayer As Api.CommandOutput) Implements Api.CommandBase.WriteRoutes
            ' Nothing, not even the header, is written for an empty set.
            If Not Me._sessions.Count > 0 Then
                Return
            End If

            displayer.AppendLine().AppendFormat("     {0} client session", Me._sessions.Count)
            displayer.AppendLine()
            ' The two header rows mirror the two rows written per session: the first holds ID,
            ' remote MAC, port, VT, VA and state, and the second holds local MAC and VA state, in
            ' the same column widths.
            displayer.AppendLine().AppendFormat("{0,-8} {1,5}  {2,-15} {3,-23} {4,3}  {5,-10} {6}", "Uniq ID", "PPPoE", "RemMAC", "Port", "VT", "VA", "State")
            displayer.AppendLine().AppendFormat("{0,8} {1,5}  {2,-15} {3,-23} {4,3}  {5,-10} {6}", "", "SID", "LocMAC", "", "", "VA-st", "Type")
            For Each session In Me._sessions
                Dim virtual_template As String
                If Not String.IsNullOrEmpty(session.LocalVirtualTemplate.interface_name_pretty) Then
                    ' Template-role sessions, which includes Server, show only what remains after
                    ' removing the text Virtual-Template, so Virtual-Template1 prints as 1. Other
                    ' roles show the shortened interface name.
                    If session.Role = PppoeSession.SessionRole.Template Then
                        virtual_template = session.LocalVirtualTemplate.interface_name_pretty.Replace("Virtual-Template", String.Empty)
                    Else
                        virtual_template = CommonString.InterfaceNameToShort(session.LocalVirtualTemplate.interface_name_pretty)
                    End If
                Else
                    virtual_template = String.Empty
                End If

                Dim virtual_access As String
                Dim va_state As String
                ' A non-empty virtual-access name is shown as an up VA; without one, the VA column
                ' shows N/A and the VA state is blank.
                If Not String.IsNullOrEmpty(session.LocalVirtualAccess.interface_name_pretty) Then
                    virtual_access = CommonString.InterfaceNameToShort(session.LocalVirtualAccess.interface_name_pretty)
                    va_state = "UP"
                Else
                    virtual_access = "N/A"
                    va_state = String.Empty
                End If

                Dim session_state As String
                ' Because of the aliases, Idle and NoSession sessions print as PADISNT, Terminated
                ' prints as SHUTDOWN and Session_Established prints as UP. PadSent matches none of
                ' these and prints ?.
                If session.State = PppoeSession.SessionState.Shutdown Then
                    session_state = "SHUTDOWN"
                ElseIf session.State = PppoeSession.SessionState.Discovery Then
                    session_state = "PADISNT"
                ElseIf session.State = PppoeSession.SessionState.Up Then
                    session_state = "UP"
                Else
                    session_state = "?"
                End If

                ' The unique ID column always prints N/A; the UniqueId property is not shown.
                displayer.AppendLine().AppendFormat("{0,7}  {1,5}  {2,-15} {3,-23} {4,3}  {5,-10} {6}", "N/A", session.SessionId, session.RemoteMac, session.LocalPort.interface_name_pretty, virtual_template, virtual_access, session_state)
                displayer.AppendLine().AppendFormat("{0,7}  {1,5}  {2,-15} {3,-23} {4,3}  {5,-10} {6}", "", "", session.LocalMac, "", "", va_state, "")
            Next
        End Sub
    End Class

End Namespace
