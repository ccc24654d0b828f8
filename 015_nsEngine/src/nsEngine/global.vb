' Holds the engine's shared state and definitions: module-level variables for the loaded device
' documents, telnet and IPC sessions, parsing and timing, numeric codes for every command mode and
' password prompt, and the value types that describe a simulated device, its interfaces, its
' routing processes and the packets passed between devices. Most structures declare arrays that
' stay Nothing until their Initialize method runs, and the larger ones chain those calls, so
' router_type.Initialize also initialises its aaa, history, rtr, Switch and telnet members and
' each Dhcp_Pool and Route_Maps slot. The INI helpers wrap the Win32 private-profile functions,
' and LogError writes to a log4net logger fetched on first use. Devices, interfaces and packets
' are structures, so assigning one copies its scalar fields while any arrays, lists and objects
' inside stay shared between the copies.
Imports log4net
Imports System.ComponentModel
Imports NetSim.Shared.UI
Imports NetSim.Shared

Namespace nsEngine
Module [global]

    Public gblLicenseServerMode As Boolean
    ''' <summary>
    ''' Allow us to specifically say if this sdm is a lite version
    ''' </summary>
    ''' <remarks></remarks>
    Public SingleProductVersion As Activation.ProductVersionType

    Public gblUserPath As String
    Public gblProductSku As String
    Public cparse As Parser_Class
    Public Carrot_Count As Short
    Public useDemoCommandSet As Boolean
    Public gblTimer As Double
    Public Top_Loaded As Boolean
    Public Start_with_device As Boolean
    Public Traceroute_Path As String
    Public Do_Not_Allow_5sTimer As Boolean
    Public DemoMode As Boolean 'This is the variable that will disable saving of diagrams if this application is registered to just do the demo files

    ''' <remarks>
    ''' frmrouter(1) = Device 1 in a config.
    ''' </remarks>
    Public frmrouter() As clsDocument
    Public lDocumentCount As Integer

    Public Use_Telnet_Interface As Boolean 'variable on if using telnet interface
    Public Pelranix_Telnet_Interface As Boolean
    Public Using_Advanced_Mode As Boolean
    Public Router_Telnetting_To As Short
    Public Telnet_App_Loc As String

    Public Access_List_Blocked_Packet As Boolean
    Public Suppress_Navigator_Responses As Boolean

    Public Book_Mode As Boolean
    ''' <summary>
    ''' Publisher codes 1 to 4 for Book_Publisher, which holds 0 until assigned, a value that
    ''' matches none of them.
    ''' </summary>
    Public Const DalnoDex As Short = 1
    Public Const Ixbetor As Short = 2
    Public Const JalvoDex As Short = 3
    Public Const CPNetSim As Short = 4
    Public Book_Publisher As Short

    Public DebugUpdateRoutes As Boolean
    Public UpdateRoutesTime As Double
    ''' <summary>
    ''' A bound of 200 declared as Integer; PacketQueueType and router_type.PacketQueue do not apply
    ''' it themselves, so it limits queued packets only where enqueuing code compares a queue's
    ''' Count against it.
    ''' </summary>
    Public Const PACKET_QUEUE_LIMIT As Integer = 200

    Public CommandsVisited As Integer
    Public TotalSearchDepth As Integer
    Public SearchAgainInGlobal As Integer

    Public Num_Of_Telnet_Sessions As Short
    Public Telnet_Session As Short

    ''' <summary>
    ''' Set to -1, below the lowest index of every array in this module, so it can be told apart
    ''' from any real device, session or console slot.
    ''' </summary>
    Public Const NON_CONSOLE_ID As Short = -1

#Region "Socket Ports - Sockets used for IPC. Names have been deprecated & updated."
    Public frmMain2 As clsMain
    ''' <summary>
    ''' Holds an ISynchronizeInvoke, such as a form, through which code running on a worker thread
    ''' can run a delegate on the owner's thread with Invoke or BeginInvoke; it is Nothing until
    ''' assigned, so any use must come after that setup.
    ''' </summary>
    Public GlobalSynchronizingObject As ISynchronizeInvoke
    Public Using_TestSim_Interface As Boolean
    Public SocketIPCPortNumbers As SocketIPCPortNumbersType
    Public loading_config_wait As Boolean
    Public loading_finish_time As Short 'number of ticks to expect after receiving last line of config file to assume we are done
    Public TotalTimeParsing As Double   'The total time parsing commands
    Public TotalTimeExecuting As Double 'The total time executing commands
#End Region

    Public User_Language As String

    ''' <summary>
    '''Array of the actual ids to load resource strings (unless using old language files)
    ''' </summary>
    Public Ids_Mapped_To_Language() As String

#Region "Device Levels - These essence determine the mode the device is currently set in, to help it parse commands"
    ''' <summary>
    ''' The mode codes are identities, not ranks: the numbering has gaps (23 to 25, 31 and 34 to 38
    ''' are unused in this list), related modes are spread apart (EigrpIPv6Mode is 61 while
    ''' EigrpMode is 10), and the comment on EigrpIPv6Mode requires each value to be unique, so a
    ''' new mode needs an unused number and a range test such as mode &gt; GlobMode would mix
    ''' unrelated modes. The highest code, 74, is still within the 0 to 76 bounds of prompts and
    ''' modename.
    ''' </summary>
    Public Const NoLogMode As Short = 1
    Public Const UserMode As Short = 2
    Public Const PrivMode As Short = 3
    Public Const GlobMode As Short = 4
    Public Const EtheMode As Short = 5
    Public Const SeriMode As Short = 6
    Public Const BriMode As Short = 7
    Public Const RipMode As Short = 8
    Public Const IgrpMode As Short = 9
    Public Const EigrpMode As Short = 10
    Public Const EigrpIPv6Mode As Short = 61 'This must be a unique value for each mode
    Public Const OspfMode As Short = 11
    Public Const ConsMode As Short = 12
    Public Const VtyMode As Short = 13
    Public Const AuxMode As Short = 14
    Public Const BgpMode As Short = 15
    Public Const IsisMode As Short = 16
    Public Const RMapMode As Short = 17

    'Mode for a specific crypto map
    Public Const CryptoMapMode As Short = 18
    Public Const CryptoProfileMode As Short = 62
    Public Const IsaKmpMode As Short = 19
    Public Const CmapMode As Short = 20
    Public Const PmapMode As Short = 43
    Public Const PmapModeC As Short = 44
    Public Const MapClassMode As Short = 45
    Public Const AccessMapMode As Short = 46
    Public Const KeychainMode As Short = 47
    Public Const KeychainKeyMode As Short = 48

    ''' <summary>
    ''' Not a mode despite its place among them: 5 equals the upper bound given to
    ''' router_type.user_database and packet_type.telnet_local_user_db, so each of those holds slots
    ''' 0 to 5, and PppCredentials.LoadFrom reads the user database from slot 1 up to
    ''' user_database_count.
    ''' </summary>
    Public Const LocalUserDBSize As Short = 5
    Public Const VpnClientMode As Short = 50
    Public Const TunnMode As Short = 51
    Public Const MultilinkMode As Short = 52
    Public Const TrafficGeneratorMode As Short = 53
    Public Const TrafficPolicyMode As Short = 54
    Public Const TrafficClassMode As Short = 55

    'Switch Modes
    Public Const EtherMode As Short = 21
    Public Const FastEtherMode As Short = 22
    Public Const PassWordMode As Short = 26
    Public Const SUserMode As Short = 27
    Public Const SwitchMode As Short = 28
    Public Const SubIntMode As Short = 29
    Public Const TelnetMode As Short = 32
    Public Const VlanMode As Short = 33
    Public Const DialerMode As Short = 39
    Public Const ControllerMode As Short = 40
    Public Const ExtNamedAclMode As Short = 41
    Public Const DHCPmode As Short = 42

    'RangeMode is where the command begins with the keyword "range"
    Public Const RangeMode As Short = 30

    Public Const VlanIntMode As Short = 49
    Public Const VlanConfigMode As Short = 56

    Public Const MACACLmode As Short = 57

    Public Const MSTMode As Short = 58

    Public Const Ospfv3Mode As Short = 59

    Public Const PortChannelMode As Short = 60

    Public Const EigrpNamedMode As Short = 63

    Public Const EigrpAddressFamilyMode As Short = 64

    Public Const EigrpAddressFamilyInterfaceMode As Short = 65

    Public Const EigrpAddressFamilyTopologyMode As Short = 66

    Public Const SlaMode As Short = 67

    Public Const SlaIcmpEchoMode As Short = 68

    Public Const DHCPv6mode As Short = 69

    Public Const TrackConfigMode As Short = 70

    Public Const StdNamedAclMode As Short = 71
    Public Const IPv6AclMode As Short = 72

    Public Const BbaGroupMode As Short = 73

    Public Const VirtualTemplateMode As Short = 74
#End Region

#Region "GETPASS"
    ''' <summary>
    ''' Password-prompt codes 0 to 7; GetPass_None is 0, which is also the value
    ''' router_type.getpass, a Short, holds before anything assigns it.
    ''' </summary>
    Public Const GetPass_None As Short = 0
    Public Const GetPass_Enable As Short = 1
    Public Const GetPass_Console As Short = 2
    Public Const GetPass_Aux As Short = 3
    Public Const GetPass_Telnet As Short = 4
    Public Const GetPass_Username As Short = 5
    Public Const GetPass_Username_Password As Short = 6
    Public Const GetPass_Enable_Username As Short = 7
#End Region

    ''' <summary>
    ''' FlagState.Flag copies this value into _flagChangedTime whenever a flag really changes, so
    ''' those timestamps are ticks of this counter; being a Short, it holds at most 32767.
    ''' </summary>
    Public Krang_Time As Short 'used to trigger an event to say once a second do this.
    Public timerCount As Integer

    Public Successfull_Ping As Boolean 'gives the response if a ping command is successful
    Public Successfull_ARP As Boolean
    Public Tunnel_Ping_Test As Boolean

    Public SdmDeviceDestination As Integer

    Public numconnectors As Short
    Public Number_Of_Routers As Short
    Public Number_Of_Switches As Short
    Public Number_OF_PCS As Short
    Public number_of_devices As Short  ' the number of devices that the menu is going to be building from
    Public Loading_config As Boolean
    Public Loading_Router_config As Boolean
    Public Copying_Config As Boolean
    ''' <summary>
    ''' Like every router_type, it needs Initialize before its fixed arrays are indexed; assigning
    ''' it to another router variable copies its scalar fields but leaves both variables sharing the
    ''' same arrays and lists.
    ''' </summary>
    Public temp_router As router_type 'create a temporary storage for the router to be passed to the configure router if it is a config file
    Public temp_rlocal As local_router
    Public Ip_Mask As Short
    ''' <summary>
    ''' curr_type is a structure, so copying curr into backupCurr, or back, copies its strings and
    ''' flags but not its five arrays: both variables then point at the same cmds, curr_line and
    ''' other arrays, and a change made through one shows in the other until one side calls
    ''' Initialize and gets new arrays.
    ''' </summary>
    Public curr As curr_type
    Public backupCurr As curr_type
    Public thetempip As int_type
    Public temp_network_address As Double 'used to create a place holder for network address that needs to be incremented in local_router.

    Public Frame_Switch_number_of As Short
    Public Temp_Storage As String


    ''' <summary>
    ''' Declared with upper bound 200, so it has 201 slots, 0 to 200; Telnet_Sessions and tmp_curr
    ''' below share that bound.
    ''' </summary>
    Public Device_Hostnames(200) As String 'the names of the devices

    Public DalnoDexRestrictedVersion As ProductCatalog.Priority = 0 ' this is the ending version of old versions to convert from. Set to zero if this is not a converter mode.

    ''' <summary>
    ''' Built by the module's initialiser, so a single patch panel object exists before any member
    ''' of this module is first used and is shared by every caller.
    ''' </summary>
    Public frmPatchPanel As clsPatchPanel = New clsPatchPanel()

    Public IgnoreMoreParsing As Boolean = False

    ''' <summary>
    ''' Num_Of_Telnet_Sessions and Telnet_Session are Short, which covers this array's 0 to 200
    ''' index range; each element starts with every field at its default.
    ''' </summary>
    Public Telnet_Sessions(200) As Telnet_Sessions_Type

    ''' <summary>
    ''' Evaluated once when the module initialises; StartupPath has no trailing separator, so the
    ''' appended backslash lets callers add a file name directly, e.g. a startup folder C:\App gives
    ''' C:\App\ and then C:\App\settings.ini.
    ''' </summary>
    Public AppPath As String = System.Windows.Forms.Application.StartupPath & "\"

    ''' <summary>
    ''' 401 slots, 0 to 400; a slot never written has Nothing in every string field, including its
    ''' isdn members.
    ''' </summary>
    Public Connector(400) As connector_type

    ''' <summary>
    ''' 77 slots each, 0 to 76, which covers every mode code above, the largest being 74.
    ''' </summary>
    Public prompts(76) As String
    Public modename(76) As String
    ''' <summary>
    ''' Ip_Temp has 5 slots (0 to 4), Valid_Masks 33 (0 to 32) and Frame_Switch 11 (0 to 10); each
    ''' Frame_Switch element needs its own Initialize before its device and DLCI arrays exist.
    ''' </summary>
    Public Ip_Temp(4) As Short
    ''' <summary>
    ''' Elements start with their arrays unallocated; call Initialize on an element before writing
    ''' its cmds or curr_line slots.
    ''' </summary>
    Public tmp_curr(200) As curr_type
    Public Valid_Masks(32) As String
    Public Frame_Switch(10) As frame_relay_switch_map

    ''' <summary>
    ''' Rebuilt on every read from the local clock, so it returns the current four-digit year as
    ''' text rather than a fixed string and changes as soon as the year turns.
    ''' </summary>
    Public ReadOnly Property COPYRIGHT() As String
        Get
            'use the current year as copyright year
            COPYRIGHT = System.DateTime.Now.Year.ToString
        End Get
    End Property

    ''' <summary>
    ''' Reads one string value from an INI file with GetPrivateProfileString, then trims it, cuts it
    ''' at the first null character and returns empty text when nothing was read or when the value
    ''' holds a backslash. The three ByRef parameters are only read, never written back.
    ''' </summary>
    Public Function loadini(ByRef KeySection As String, ByRef KeyKey As String, ByRef File1 As String) As String
        Dim nullPosition, index, result As Integer
        Dim fileObject As Object
        ' The API receives Len(buffer), 100, as the buffer size, so at most 99 characters of a
        ' value come back, one slot being kept for the terminating null.
        Dim buffer As String = New String(" "c, 100)
        ' File1 goes in through an Object and is passed both as the default value and as the file
        ' name, so for a missing section or key the API copies the file path itself into the
        ' buffer.
        fileObject = File1
        Dim text As String
        result = GetPrivateProfileString(KeySection, KeyKey, fileObject, buffer, Len(buffer), fileObject)
        ' GetPrivateProfileString returns the number of characters copied; 0 means nothing came
        ' back, and the buffer is then not examined at all.
        If result = 0 Then
            loadini = ""
        Else
            nullPosition = 0
            ' Trim strips spaces only; a null character is not a space, so a terminator and
            ' anything after it survive until the scan below.
            text = Trim(buffer)
            ' Walking from the end down to 1 overwrites nullPosition at each null found, so it
            ' finishes on the first null in the text: for abc, a null, then xy, it ends at 4 and
            ' Left keeps abc.
            For index = Len(text) To 1 Step -1
                If Asc(Mid(text, index, 1)) = 0 Then
                    nullPosition = index
                End If
            Next index
            If nullPosition <> 0 Then
                text = Left(text, nullPosition - 1)
            End If
            ' A value holding a backslash becomes empty text; together with the default passed
            ' above, a missing key in a file whose path contains a backslash therefore also
            ' returns empty text instead of the path.
            If InStr(1, text, "\") <> 0 Then
                text = ""
            End If
            loadini = text
        End If
    End Function

    ''' <summary>
    ''' GetPrivateProfileInt returns the integer stored at the key, or [default], 0 unless given,
    ''' when the section or key does not exist; no exception is raised in either case.
    ''' </summary>
    Public Function loadIniInt(ByRef KeySection As String, ByRef KeyKey As String, ByRef File1 As String, Optional ByRef [default] As Integer = 0) As Integer
        loadIniInt = GetPrivateProfileInt(KeySection, KeyKey, [default], File1)
    End Function

    ''' <summary>
    ''' Writes or replaces one key through WritePrivateProfileString, which returns 0 on failure;
    ''' only then is a warning shown, its text and caption taken from Ids_Mapped_To_Language entries
    ''' 562 and 563, so that array must hold at least 564 entries before a write can fail.
    ''' </summary>
    Public Sub saveini(ByRef KeySection As String, ByRef KeyKey As String, ByRef KeyValue As String, ByRef strFileName As String)
        Dim result As Integer = WritePrivateProfileString(KeySection, KeyKey, KeyValue, strFileName)
        If result = 0 Then
            Various_Functions.LogMsgBox(Ids_Mapped_To_Language(562), MsgBoxStyle.Exclamation, Ids_Mapped_To_Language(563), "", "")
        End If
    End Sub

    ''' <summary>
    ''' Logs routineName and errorMessage as one error entry in the form routine - message through
    ''' the log4net logger named nsEngine, so LogError("Timeout", "SendPacket") logs SendPacket -
    ''' Timeout. The Static local keeps the logger between calls, and LogManager is asked for it
    ''' only while that local is still Nothing.
    ''' </summary>
    Public Sub LogError(ByRef errorMessage As String, ByRef routineName As String)
        Static logger As ILog
        If logger Is Nothing Then
            logger = LogManager.GetLogger("nsEngine")
        End If
        logger.ErrorFormat("{0} - {1}", routineName, errorMessage)
    End Sub

    ''' <summary>
    ''' Per-device ARP, NAT and MAC tables with 101, 21 and 41 slots once Initialize has run; the
    ''' VBFixedArray attributes only describe lengths for file I/O and allocate nothing, so the
    ''' arrays are Nothing before Initialize. NAT_Table entries use NTP_Table_Type, whose fields are
    ''' the inside and outside address columns.
    ''' </summary>
    Structure local_router
        Dim number_arp_entries As Short
        <VBFixedArray(100)> Dim arp_table() As arp_table_type
        <VBFixedArray(20)> Dim NAT_Table() As NTP_Table_Type
        Dim NAT_Table_num_of As Short
        Dim number_mac_entries As Short
        <VBFixedArray(40)> Dim mac_table() As Mac_table_type
        Sub Initialize()
            ReDim arp_table(100)
            ReDim NAT_Table(20)
            ReDim mac_table(40)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives login_method 3 slots, 0 to 2; aaa_type.Initialize calls it for every
    ''' authentication slot and for current_authentication.
    ''' </summary>
    Structure aaa_authentication_type
        Dim auth_mode As String
        <VBFixedArray(2)> Dim login_method() As String
        Dim auth_list As String
        Sub Initialize()
            ReDim login_method(2)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives auth_method 3 slots; telnet_type.Initialize calls it for its
    ''' aaa_authorization member, while aaa_type does not call it for the authorization array.
    ''' </summary>
    Structure aaa_authorization_type
        Dim auth_mode As String
        Dim auth_list As String
        <VBFixedArray(2)> Dim auth_method() As String
        Sub Initialize()
            ReDim auth_method(2)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize allocates authentication with 7 slots and initialises each, plus
    ''' current_authentication, but leaves authorization and tacacs_db unallocated, so code that
    ''' fills those must ReDim them first.
    ''' </summary>
    Structure aaa_type
        Dim new_model As Boolean
        <VBFixedArray(6)> Dim authentication() As aaa_authentication_type
        Dim authenticated As Boolean
        Dim current_authentication As aaa_authentication_type
        Dim authorization() As aaa_authorization_type
        Dim authorization_count As Short
        Dim tacacs As tacacs_server_type
        Dim tacacs_db_count As Short
        Dim tacacs_db() As tacacs_database
        Dim tacacs_key As String
        Dim tacacs_user As String
        Dim tacacs_password As String
        Dim tacacs_telnet As Boolean
        Dim tacacs_enable As Boolean
        Sub Initialize()
            ReDim authentication(6)
            For auth_index As Integer = 0 To UBound(authentication)
                authentication(auth_index).Initialize()
            Next
            current_authentication.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives child_routes 101 slots; the num_of_ counters beside it are plain fields
    ''' that nothing in this structure keeps in line with the array.
    ''' </summary>
    Structure show_ip_routes_heirarchy
        Dim major_net As String
        Dim Mask As Short
        <VBFixedArray(100)> Dim child_routes() As routing_table_mail_type
        Dim variably_subnetted As Boolean
        Dim num_of_subnets As Integer
        Dim num_of_child_routes As Integer
        Dim num_of_masks As Integer
        Dim show_major_net As Boolean
        Sub Initialize()
            ReDim child_routes(100)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives vlans and port_ass 16 slots each, 0 to 15, the same bounds as
    ''' Switch_Type.vlans, so one vlan index is valid in both.
    ''' </summary>
    Structure VTP_Packet_Stuff
        Dim domain_name As String
        Dim revision_Number As Short
        Dim update_timestamp As Short
        <VBFixedArray(15)> Dim vlans() As vlan_type
        <VBFixedArray(15)> Dim port_ass() As Short
        Dim STP_PVST As Boolean
        Dim Vlan_number_of As Short
        Dim vtp_ver2_on As Boolean
        Dim vtp_pruning_enabled As Boolean
        Dim vtp_passwd As String
        Sub Initialize()
            ReDim vlans(15)
            ReDim port_ass(15)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize prepares only aaa_authorization; tacacs_db stays Nothing and has to be allocated
    ''' by whatever code fills it.
    ''' </summary>
    Structure telnet_type
        Dim banner As String
        Dim is_telnet As Boolean
        Dim is_ssh As Boolean
        Dim ssh_username As String
        Dim Password As String
        Dim tacacs_db() As tacacs_database
        Dim tacacs_db_count As Short
        Dim telnet_router_number As Short
        Dim hostname As String
        Dim aaa_authorization As aaa_authorization_type
        Dim remote_address As String
        Dim AclRefusedConnection As Boolean
        Sub Initialize()
            aaa_authorization.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Describes one link as two device name and interface name pairs; isdn holds the switch type,
    ''' SPIDs and dial strings for the two ends.
    ''' </summary>
    Structure connector_type
        Dim connectortype As String ' Ethernet, Serial, ISDN, FrameRelay ...
        Dim dev1name As String
        Dim dev1interface As String
        Dim background_line As String
        Dim dev2name As String
        Dim dev2interface As String
        Dim isdn As isdn_connect
    End Structure

    Structure isdn_connect
        Dim IsdnSwitchType As String
        Dim Dev1Spid1 As String
        Dim Dev1Spid2 As String
        Dim Dev2Spid1 As String
        Dim Dev2Spid2 As String
        Dim Dev1Dial1 As String
        Dim Dev2Dial1 As String
    End Structure

    ''' <summary>
    ''' Couples a flag with the Krang_Time tick of its last change, a counter and connection
    ''' indices. Being a structure nested in ConfigEntry, TrackList, GlbpHelloPacket and others, it
    ''' is copied with its owner, so setting Flag on a copy, for example one read out of a List,
    ''' leaves the stored element and its timestamp unchanged.
    ''' </summary>
    Structure FlagState
        Private _counter As Integer
        Private _flag As Boolean
        Public connections As Integer
        Public next_connection As Integer
        Public last_connection As Integer
        Public _flagChangedTime As Long

        Public Property Flag() As Boolean
            Get
                Return _flag
            End Get
            Set(ByVal Value As Boolean)
                ' The timestamp moves only on a real change: setting True twice keeps the tick of
                ' the first change, so Krang_Time minus _flagChangedTime is how long the current
                ' value has held.
                If (Value <> _flag) Then
                    ' Krang_Time is a Short and widens to the Long field without loss.
                    _flagChangedTime = Krang_Time
                End If
                _flag = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike Flag, Counter has no side effect: setting it records no time and compares
        ''' nothing.
        ''' </summary>
        Public Property Counter() As Integer
            Get
                Return _counter
            End Get
            Set(ByVal Value As Integer)
                _counter = Value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' One record inside GLBP member and hello lists, holding owner addresses, a sequence and a
    ''' FlagState. The four properties read and write the public fields beside them, so a property
    ''' and its field always hold the same value.
    ''' </summary>
    Public Structure ConfigEntry
        Public cache As String
        Public Distance As Integer
        Public Version As Integer
        Public State As FlagState
        Public nexthop As Boolean
        Public owner_ip_value As String
        Public scope As ScopeKind
        Public port As Integer
        Public owner_mac_value As String
        Public previous_owner_mac_value As String
        Public sequence_value As Integer

        Public Property OwnerIp() As String
            Get
                Return owner_ip_value
            End Get
            Set(ByVal value As String)
                owner_ip_value = value
            End Set
        End Property

        Public Property OwnerMac() As String
            Get
                Return owner_mac_value
            End Get
            Set(ByVal value As String)
                owner_mac_value = value
            End Set
        End Property

        Public Property PreviousOwnerMac() As String
            Get
                Return previous_owner_mac_value
            End Get
            Set(ByVal value As String)
                previous_owner_mac_value = value
            End Set
        End Property

        Public Property Sequence() As Integer
            Get
                Return sequence_value
            End Get
            Set(ByVal value As Integer)
                sequence_value = value
            End Set
        End Property
    End Structure

    Structure TrackList
        ''' <summary>
        ''' Creates the list on first read and stores it in this structure, so two reads return the
        ''' same list only when both go through the same variable or array element; a read through a
        ''' temporary copy creates a list that is lost with the copy.
        ''' </summary>
        Public Property Tracks() As List(Of TrackNumber)
            Get
                If m_tracks Is Nothing Then
                    m_tracks = New List(Of TrackNumber)
                End If
                Return m_tracks
            End Get
            Set(ByVal value As List(Of TrackNumber))
                m_tracks = value
            End Set
        End Property
        Private m_tracks As List(Of TrackNumber)
        Public State As FlagState
    End Structure

    ''' <summary>
    ''' Members uses the same create-on-first-read rule as TrackList.Tracks; Status starts as
    ''' TrackStatus.Up, value 0, until assigned.
    ''' </summary>
    Structure GlbpState
        Public Tracking As TrackList

        Public Property Members() As List(Of ConfigEntry)
            Get
                If m_members Is Nothing Then
                    m_members = New List(Of ConfigEntry)
                End If
                Return m_members
            End Get
            Set(ByVal value As List(Of ConfigEntry))
                m_members = value
            End Set
        End Property
        Public Status As TrackStatus
        Public virtual_mac As String

        Private m_members As List(Of ConfigEntry)
    End Structure

    ''' <summary>
    ''' Entries is created on first read like the other lazy lists here; IETF_priority and
    ''' authentication are text, so any numeric use needs a conversion first.
    ''' </summary>
    Structure GlbpHelloPacket
        Public mode As Integer
        Public active As Boolean
        Public authentication As String
        Public virtual_ip As String
        Public IETF_priority As String
        Public State As FlagState

        Public Property Entries() As List(Of ConfigEntry)
            Get
                If m_entries Is Nothing Then
                    m_entries = New List(Of ConfigEntry)
                End If
                Return m_entries
            End Get
            Set(ByVal value As List(Of ConfigEntry))
                m_entries = value
            End Set
        End Property

        Private m_entries As List(Of ConfigEntry)
    End Structure

    ''' <summary>
    ''' Priorities, group number and backup are stored as text, so comparing them as strings orders
    ''' "90" after "100"; convert before any numeric comparison. Nothing in this structure allocates
    ''' track_interface or track_int_priority_decrement, so they are Nothing until other code sizes
    ''' them.
    ''' </summary>
    Structure hsrp_vrrp_int_type
        Dim active As Boolean
        Dim activeip As String
        Dim authentication_enabled As Boolean
        Dim auth_password As String
        Dim auth_md5 As Boolean
        Dim backup As String
        Dim groupnum As String
        Dim calculationNeeded As Boolean
        Dim configurationEmpty As Boolean
        Dim Mac As String
        Dim Protocol As String
        Dim ip As String
        Dim master_time As Short
        Dim priority As String
        Dim priority_configured As String
        Dim priority_master As String
        Dim priority_backup As String
        Dim preempt As Boolean
        Dim keepalive As Short ' keep alive time in terms of krang ticks
        Dim State As String
        Dim track_interface() As String
        Dim track_int_priority_decrement() As String
        Dim track_int_num_of As Integer
        Dim vlan As String
        ' GLBP state, so the HSRP/VRRP structure can be reused.
        Dim GLBP As GlbpState
        ' track numbers configured in the running config under the interface or track statement.
        Private _track_numbers As List(Of TrackNumber)
        ''' <summary>
        ''' Created on first read and stored in this instance, with the same copy rule as
        ''' TrackList.Tracks.
        ''' </summary>
        Public Property Track_Numbers As List(Of TrackNumber)
            Get
                If (_track_numbers Is Nothing) Then
                    _track_numbers = New List(Of TrackNumber)
                End If
                Return _track_numbers
            End Get
            Set(value As List(Of TrackNumber))
                _track_numbers = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Initialize gives esp 3 slots; crypto_map_type and crypto_packet_type reach this through
    ''' their own Initialize calls.
    ''' </summary>
    Structure transform_set_type
        Dim Name As String
        Dim transform As String
        <VBFixedArray(2)> Dim esp() As String
        Dim ah As String
        Sub Initialize()
            ReDim Me.esp(2)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize only prepares transform_set; peer stays Nothing, so it must be sized before peers
    ''' are stored.
    ''' </summary>
    Structure crypto_map_type
        Dim ipsec_isakmp As Boolean
        Dim sequence_number As Short
        Dim current_peer_index As Short
        Dim Description As String
        Dim num_of_peers As Short
        Dim peer() As String
        Dim transform_set As transform_set_type
        Dim match_address As String
        Dim Tag As String
        Sub Initialize()
            With transform_set
                .Initialize()
            End With
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives acl_flags 11 slots; isakmp_key and isakmp_policy need no setup because they
    ''' hold only strings and numbers.
    ''' </summary>
    Structure sa_type
        Dim crypto_map As String
        Dim profile_name As String
        Dim local_ident As String
        Dim local_mask As String
        Dim remote_ident As String
        Dim remote_mask As String
        Dim current_peer As String

        Dim acl_permit_deny As String
        <VBFixedArray(10)> Dim acl_flags() As String

        Dim pkts_encaps As Integer
        Dim pkts_encrypt As Integer
        Dim pkts_digest As Integer
        Dim pkts_decaps As Integer
        Dim pkts_decrypt As Integer
        Dim pkts_verify As Integer
        Dim pkts_compressed As Integer
        Dim pkts_decompressed As Integer
        Dim send_errors As Short
        Dim recv_errors As Short

        Dim isakmp_key As isakmp_key_type
        Dim isakmp_policy As isakmp_policy_type
        Sub Initialize()
            ReDim acl_flags(10)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize runs map.Initialize, which in turn initialises map.transform_set, so one call
    ''' prepares the chain down to the esp array; packet_type.Initialize makes this call for its
    ''' crypto member.
    ''' </summary>
    Structure crypto_packet_type
        Dim vpn_enabled As Boolean
        Dim Key As isakmp_key_type
        Dim source_ip As String
        Dim map As crypto_map_type
        Dim isakmp As isakmp_type
        Dim profile As App.IpsecProfiles.IpsecProfile
        Sub Initialize()
            With map
                .Initialize()
            End With
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives Precedence 5 slots, 0 to 4.
    ''' </summary>
    Structure class_map_ip_match
        <VBFixedArray(4)> Dim Precedence() As Short
        Dim rtp_udp_lower_bound As Integer
        Dim rtp_udp_range As Integer
        Sub Initialize()
            ReDim Me.Precedence(4)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize allocates cos with 5 slots and mpls_bits with 9 and initialises ip, so all three
    ''' arrays exist after one call.
    ''' </summary>
    Structure class_map_match_type
        Dim match_what As String
        Dim acl As String
        Dim class_map As String
        <VBFixedArray(4)> Dim cos() As Short
        Dim destination_address As String
        Dim Dscp As String
        Dim input_interface As String
        Dim ip As class_map_ip_match
        <VBFixedArray(8)> Dim mpls_bits() As Short
        Dim Protocol As String
        Dim qos_group As Short
        Dim source_address As String
        Sub Initialize()
            ReDim cos(4)
            ip.Initialize()
            ReDim mpls_bits(8)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize allocates 65 Match slots and initialises each, so every slot's arrays exist
    ''' whatever num_of_matches says.
    ''' </summary>
    Structure class_map_type
        Dim map_name As String
        <VBFixedArray(64)> Dim Match() As class_map_match_type
        Dim num_of_matches As Short
        Dim match_any_all As String
        Dim Description As String

        Sub Initialize()
            ReDim Match(64)
            For Me_count As Integer = 0 To UBound(Match)
                Match(Me_count).Initialize()
            Next
        End Sub
    End Structure

    ''' <summary>
    ''' PPP settings of one router interface plus the router's local users, taken by LoadFrom; the
    ''' users are copied into a new dictionary, so user changes made on the router afterwards do not
    ''' appear here.
    ''' </summary>
    Structure PppCredentials
        Public HostName As String
        Public Users As IDictionary(Of String, String)
        Public PppAuthentication As RouteLists.ConnectionList
        Public PapHostname As String
        Public PapPassword As String
        Public RouterNumber As Integer
        Public PeerSubnet As IPv4Subnet

        ''' <summary>
        ''' router arrives ByVal, but as a structure its interface and user_database arrays are
        ''' still the router's own; the method only reads them, and interfaceIndex must be a valid
        ''' slot of an allocated interface array.
        ''' </summary>
        Friend Sub LoadFrom(ByVal router As router_type, ByVal interfaceIndex As Integer)
            RouterNumber = router.my_router_number
            HostName = router.hostname
            PppAuthentication = router.[interface](interfaceIndex).ppp_authentication
            PapPassword = router.[interface](interfaceIndex).ppp_pap_password
            PapHostname = router.[interface](interfaceIndex).ppp_pap_hostname
            ' A fresh dictionary on each call, so a second LoadFrom drops the users gathered by
            ' the first.
            Users = New Dictionary(Of String, String)
            ' Slots 1 to user_database_count are read and slot 0 never is; Dictionary.Add throws
            ' ArgumentException when two slots hold the same user name, so duplicate names in the
            ' database make this call fail.
            For userIndex As Integer = 1 To router.user_database_count
                Users.Add(router.user_database(userIndex).userName, router.user_database(userIndex).Password)
            Next
            If Not String.IsNullOrEmpty(router.[interface](interfaceIndex).ip_Address) Then
                PeerSubnet = New IPv4Subnet(router.[interface](interfaceIndex).ip_Address, 32)
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' Everything one simulated packet carries between devices, from layer-2 fields through routing
    ''' payloads to telnet, PPP and DHCP data. As a structure it is copied when passed ByVal or
    ''' placed in a queue, while its arrays and object members stay shared between the copies.
    ''' </summary>
    Structure packet_type
        Dim aaa As aaa_type
        Dim cost As Short
        Dim crypto As crypto_packet_type
        Dim Datagram_Size As String
        Dim Destination_DLCI As String
        Dim DHCPv6 As Boolean
        Dim DHCPv6_Stateless As Boolean
        Dim DHCPv6_Stateless_Data As Dhcpv6StatelessData
        Dim DHCPv6_link_local As String
        Dim DHCP_RELAY_IP As String
        Dim DHCP_Client_ID As String
        Dim DLCI As String
        Dim Dns As Dns.DnsMessage
        Dim eigrp_as_number As String
        Dim Eigrp As EigrpPacket
        Dim encapsulation As String
        Dim Etherchannel As etherchannel_packet_type
        Dim GLBP_Hello As GlbpHelloPacket
        Dim hop_count As Short
        Dim hsrp_vrrp_group() As hsrp_vrrp_int_type
        Dim hsrp_vrrp_groups_joined_num As Short
        Dim isdn As isdn_layer1
        Dim isdn_type As String
        Dim Isis_level As Short
        Dim isis_net As String
        Dim isis_AreaID As String
        <VBFixedArray(4)> Dim isis_areas() As String
        Dim ip_dest_address As String
        Dim target_arp_ip As String
        Dim ip_routes_number_of As Short
        Dim ipx_routes_number_of As Short
        Dim ip_source_address As String
        Dim ipv6_router_advertisement As Ipv6RouterAdvertisement
        Dim ip_multicast_source_address As String
        Dim is_Pri_Packet As Boolean
        Dim IsFromMultilinkEnabledGroup As Boolean
        Dim layer2_protocol As String
        Dim layer2_keepalive As Boolean
        Dim layer2_keepalive_serial_clockrate_not_configured As Boolean
        Dim layer2_dupe_address_check As String
        Dim layer2_data As Boolean
        Dim layer2_address As String
        Dim layer2_dest_mac As String
        Dim layer2_cdp As cdp_packet_type
        Dim layer3_protocol As String
        Dim layer4_protocol As String
        Dim lmi_type As String
        Dim mpls_table() As MPLS_TAble_Type
        Dim mpls_table_num_of_entries As Short
        Dim nat_ip As String
        Dim next_hop_ip As String
        Dim ntp As NtpClient.SystemState
        Dim Ospf As IOspfPacket
        Dim MPLS_Router_ID As String
        Dim pim_Join_Leave_Group As String
        Dim pim_UpdateID As Guid
        Dim ping_Delay As Integer
        Dim ppp_authentication As PppCredentials
        Dim multilink_bundle_name As String
        Dim pppoe_session_id As UShort
        Dim pppoe_address As IPv4Address
        Dim pppoe_mask As IPv4Mask
        Dim pokingTunnel As Boolean
        Dim port_num As String
        Dim protocolPacket As Api.InterfaceBinderBase
        Dim Repeat_Count As String
        <VBFixedArray(50)> Dim route() As routing_table_mail_type
        Dim router_config As String
        <VBFixedArray(10)> Dim ipx_route() As ipx_routing_table_mail_type
        Dim router_number As Integer
        Dim glbpShowAuthDebug As Boolean
        Dim source_interface As String
        Dim source_mac As String
        Dim source_device_num As Single
        Dim STP() As Spanning_Tree_Type
        Dim STP_Instance_Num_of As Short
        Dim stp_Topology_Change As Boolean
        Dim stp_TopologyChange_fast As Boolean
        <VBFixedArray(5)> Dim telnet_local_user_db() As local_user_db_type
        Dim telnet_local_user_count As Short
        Dim telnet As telnet_type
        Dim TftpType As TftpPacketEnum
        Dim ssh As Boolean
        Dim ssh_data As telnet_type
        Dim Timeout As String
        Dim trace_route_extended As Boolean
        Dim trace_route_options As extended_traceroute_type
        Dim trace_route As String
        Dim trace_route_num_of As Short
        Dim Traffic As PacketTraffic
        Dim TaggedVlan As Integer?
        Dim ttl As Short
        Dim VTP As VTP_Packet_Stuff
        Dim UniquePacketID As Guid
        ''' <summary>
        ''' Allocates only isis_areas (5 slots), route (51), ipx_route (11) and telnet_local_user_db
        ''' (6), initialises aaa, crypto, telnet and VTP and creates a PacketTraffic;
        ''' hsrp_vrrp_group, mpls_table and STP stay Nothing for the code that fills them.
        ''' </summary>
        Sub Initialize()
            Me.aaa.Initialize()
            crypto.Initialize()
            ReDim isis_areas(4)
            ReDim route(50)
            ReDim ipx_route(10)
            ReDim telnet_local_user_db(5)
            telnet.Initialize()
            Traffic = New PacketTraffic()
            VTP.Initialize()
            ' A fresh Guid on each call, so re-initialising a packet gives it a new identity,
            ' whereas copying a packet keeps the same UniquePacketID in both copies.
            UniquePacketID = Guid.NewGuid()
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize allocates the 5-slot curr_line and old_text and the 27-slot cmds, cmds_with_case
    ''' and foundcmds; the last three share bounds 0 to 26, so one index is valid in all of them.
    ''' </summary>
    Structure curr_type
        Dim TopText As String
        Dim a_NO_command As Boolean
        Dim DeviceType As String
        Dim command_mode As String
        <VBFixedArray(4)> Dim curr_line() As String
        <VBFixedArray(4)> Dim old_text() As String
        Dim full_cmd As String
        Dim router As Short
        <VBFixedArray(26)> Dim cmds() As String
        <VBFixedArray(26)> Dim cmds_with_case() As String
        <VBFixedArray(26)> Dim foundcmds() As String
        Dim whole_line As String
        Dim IsDoCommand As Boolean
        Dim TempMode As Integer
        Sub Initialize()
            ReDim curr_line(4)
            ReDim old_text(4)
            ReDim cmds(26)
            ReDim cmds_with_case(26)
            ReDim foundcmds(26)
        End Sub
    End Structure

    ''' <summary>
    ''' One access-list line; as a class, an entry held in AccessList.Entries is the same object as
    ''' any other reference to it, so changes through either show in both.
    ''' </summary>
    Public Class AccessListEntry
        Implements IComparable(Of AccessListEntry)

        Private _permit_or_deny As String
        Private _dest_ip As String
        Private _dest_wildcard As String
        Private _source_ip As String
        Private _source_wildcard As String
        Private _Protocol As String
        Private _eq_protocol As String
        Private _full_list As String
        Private _logging As Boolean
        Private _times_logged As Short
        Private _isPortRange As Boolean
        Private _mRangeBeginProtocol As Integer
        Private _mRangeEndProtocol As Integer
        Private _SequenceNumber As Integer

        Public Property PermitOrDeny() As String
            Get
                Return _permit_or_deny
            End Get
            Set(ByVal Value As String)
                _permit_or_deny = Value
            End Set
        End Property

        Public Property DestIp() As String
            Get
                Return _dest_ip
            End Get
            Set(ByVal Value As String)
                _dest_ip = Value
            End Set
        End Property

        Public Property DestWildcard() As String
            Get
                Return _dest_wildcard
            End Get
            Set(ByVal Value As String)
                _dest_wildcard = Value
            End Set
        End Property

        Public Property SourceIp() As String
            Get
                Return _source_ip
            End Get
            Set(ByVal Value As String)
                _source_ip = Value
            End Set
        End Property

        Public Property SourceWildcard() As String
            Get
                Return _source_wildcard
            End Get
            Set(ByVal Value As String)
                _source_wildcard = Value
            End Set
        End Property

        Public Property Protocol() As String
            Get
                Return _Protocol
            End Get
            Set(ByVal Value As String)
                _Protocol = Value
            End Set
        End Property

        Public Property EqProtocol() As String
            Get
                Return _eq_protocol
            End Get
            Set(ByVal Value As String)
                _eq_protocol = Value
            End Set
        End Property

        Public Property FullList() As String
            Get
                Return _full_list
            End Get
            Set(ByVal Value As String)
                _full_list = Value
            End Set
        End Property

        Public Property Logging() As Boolean
            Get
                Return _logging
            End Get
            Set(ByVal Value As Boolean)
                _logging = Value
            End Set
        End Property

        Public Property TimesLogged() As Short
            Get
                Return _times_logged
            End Get
            Set(ByVal Value As Short)
                _times_logged = Value
            End Set
        End Property

        Public Property IsPortRange() As Boolean
            Get
                Return _isPortRange
            End Get
            Set(ByVal Value As Boolean)
                _isPortRange = Value
            End Set
        End Property

        Public Property RangeBeginProtocol() As Integer
            Get
                Return _mRangeBeginProtocol
            End Get
            Set(ByVal Value As Integer)
                _mRangeBeginProtocol = Value
            End Set
        End Property

        Public Property RangeEndProtocol() As Integer
            Get
                Return _mRangeEndProtocol
            End Get
            Set(ByVal Value As Integer)
                _mRangeEndProtocol = Value
            End Set
        End Property

        Public Property SequenceNumber() As Integer
            Get
                Return _SequenceNumber
            End Get
            Set(ByVal Value As Integer)
                _SequenceNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' Orders entries by SequenceNumber alone. AccessList keeps entries in a SortedSet, which
        ''' treats a result of 0 as a duplicate, so adding a second entry with an existing number
        ''' returns False and stores nothing, e.g. two entries numbered 10 leave one; changing
        ''' SequenceNumber of an entry already in the set does not move it. other must not be
        ''' Nothing.
        ''' </summary>
        Public Function CompareTo(ByVal other As AccessListEntry) As Integer Implements IComparable(Of AccessListEntry).CompareTo
            Return SequenceNumber.CompareTo(other.SequenceNumber)
        End Function
    End Class

    ''' <summary>
    ''' A named access list that also serves as a subnet filter; Entries iterates in ascending
    ''' sequence number, and lists order among themselves by name through CompareTo.
    ''' </summary>
    Public Class AccessList
        Implements Forwarding.ISubnetFilter(Of IPv4Subnet), IComparable(Of AccessList)

        Public AclName As String
        Public AclRemark As String
        ''' <summary>
        ''' Created empty by the constructor; see AccessListEntry.CompareTo for how equal sequence
        ''' numbers are handled.
        ''' </summary>
        Public Entries As SortedSet(Of AccessListEntry)
        Public Kind As AccessListKind

        Public Sub New()
            Entries = New SortedSet(Of AccessListEntry)
        End Sub

        ''' <summary>
        ''' Numeric names compare as numbers, a numeric name comes before a non-numeric other, and
        ''' every other case falls back to String.Compare on the names.
        ''' </summary>
        Public Function CompareTo(ByVal other As AccessList) As Integer Implements IComparable(Of AccessList).CompareTo
            ' An exception anywhere, such as CInt overflowing on a numeric name beyond
            ' Integer.MaxValue, is swallowed, and the function then returns 0, the default result
            ' when no Return runs, ranking the two lists equal.
            Try
                ' Numeric order puts "9" before "10", where a string comparison would put "10"
                ' first.
                If IsNumeric(AclName) AndAlso IsNumeric(other.AclName) Then
                    Return CInt(AclName).CompareTo(CInt(other.AclName))
                End If
                ' Only this side is checked here; a non-numeric name compared with a numeric one
                ' is left to String.Compare below.
                If IsNumeric(AclName) Then
                    Return -1
                End If
                ' A culture-sensitive comparison in which a Nothing name sorts before any other
                ' name.
                Return String.Compare(AclName, other.AclName)
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Walks the entries in ascending sequence order and lets the first entry that covers the
        ''' subnet decide, in the manner of an access list's first-match rule.
        ''' </summary>
        Public Function IsSubnetIncluded(ByVal subnetAdddress As IPv4Subnet) As Boolean Implements Forwarding.ISubnetFilter(Of IPv4Subnet).IsSubnetIncluded
            For Each entry As AccessListEntry In Entries
                ' The subnet's address is tested against the source pair and its mask against the
                ' destination pair; for a /24 subnet the mask built from PrefixLength, the one
                ' with its first 24 bits set, is matched against DestIp and DestWildcard.
                If Various_Functions.Is_IP_Covered_In_Access_List(subnetAdddress.Address.ToString_Renamed(), entry.SourceIp, entry.SourceWildcard) AndAlso Various_Functions.Is_IP_Covered_In_Access_List(New IPv4Mask(subnetAdddress.PrefixLength).ToString_Renamed(), entry.DestIp, entry.DestWildcard) Then
                    ' The first covering entry returns at once, True only when PermitOrDeny equals
                    ' PERMIT, and later entries are never consulted.
                    Return entry.PermitOrDeny = "PERMIT"
                End If
            Next
            ' When no entry covers the subnet the answer is False, so an empty list admits
            ' nothing.
            Return False
        End Function

        ''' <summary>
        ''' Delegates to the device document at packet.router_number, passing this list's name and
        ''' Is_IP_Covered_In_Access_List as the wildcard matcher; that index must name a loaded
        ''' frmrouter slot.
        ''' </summary>
        Friend Function IsPacketPermitted(ByVal packet As packet_type) As Boolean
            Return frmrouter(packet.router_number).Access_List_Allows_Packet_To_Be_Sent(packet, AclName, New Various_Functions.WildcardMatchHandler(AddressOf Various_Functions.Is_IP_Covered_In_Access_List))
        End Function

        ''' <summary>
        ''' Standard is 0, so a new AccessList has Kind Standard until it is set.
        ''' </summary>
        Friend Enum AccessListKind
            Standard = 0
            Extended = 1
        End Enum
    End Class

    ''' <summary>
    ''' Initialize gives octets and subnet_octets 5 slots each, 0 to 4.
    ''' </summary>
    Public Structure ip_Only_Type
        <VBFixedArray(4)> Dim octets() As Short
        <VBFixedArray(4)> Dim subnet_octets() As Short
        Dim network As String
        Dim Subnet As String
        Dim subnet_slash As Short 'so 255.255.255.0 becomes /24
        Dim [Class] As Short   'class B or C
        Sub Initialize()
            ReDim octets(4)
            ReDim subnet_octets(4)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize replaces both members with new instances, discarding any earlier QoS settings
    ''' they held.
    ''' </summary>
    Structure AutoConfigure
        Dim mDiscoveryQos As AutoDiscoveryQoS
        Dim mQoS As AutoQoS
        Sub Initialize()
            mDiscoveryQos = New AutoDiscoveryQoS()
            mQoS = New AutoQoS()
        End Sub
    End Structure

    ''' <summary>
    ''' AuthenticationMethod starts as AuthMethod.Local, value 0, and AuthenticationListName as
    ''' Nothing until assigned.
    ''' </summary>
    Public Class AuthenticationSettings
        Public Property AuthenticationMethod() As AuthMethod
            Get
                Return _AuthenticationMethod
            End Get
            Set(ByVal Value As AuthMethod)
                _AuthenticationMethod = Value
            End Set
        End Property
        Private _AuthenticationMethod As AuthMethod
        Public Property AuthenticationListName() As String
            Get
                Return _AuthenticationListName
            End Get
            Set(ByVal Value As String)
                _AuthenticationListName = Value
            End Set
        End Property
        Private _AuthenticationListName As String

    End Class


    ''' <summary>
    ''' Configuration and runtime state of one device interface. Initialize allocates the fixed
    ''' DLCI, dialer map, frame map, lease and isl_routing arrays and creates the objects it names;
    ''' the per-AS EIGRP arrays, hsrp_vrrp_group, STP_Int, crypto_map, igmp_groups,
    ''' port_secure_Mac_Addresses, Summaries and vrrpIntTrackedObj stay Nothing until other code
    ''' sizes them.
    ''' </summary>
    Structure int_type
        Dim access_list_ip_inbound As String
        Dim access_list_ip_outbound As String
        Dim access_list_ipv6_inbound As String
        Dim access_list_ipv6_outbound As String
        Dim auto As AutoConfigure
        Dim Bandwidth As String
        Dim backup_load As String 'load is between 1 and 255
        Dim backup_delay As String 'in seconds
        Dim backup_interface As Short
        Dim calculate_master_hold_time As Short
        Dim cdp_enabled As Boolean
        Dim clock_rate As String
        Dim compress As Boolean
        Dim connected_to_FR_Switch As Boolean
        <VBFixedArray(8)> Dim Connected_Dlcis() As String
        Dim crypto_map() As String
        Dim custom_queue_list As Short
        Dim num_of_crypto_maps As Short
        Dim current_dialer_map As Short
        Dim Delay As Integer
        Dim Description As String

        Dim dhcp_ip_address As Boolean
        Dim dhcp_helper_Address As String
        Dim dhcp_info As String
        Dim dhcpv6_ip_address As Boolean
        Dim dhcpv6_helper_Address As String
        Dim dhcpv6_helper_address_out_interface_index As Integer
        Dim dhcpv6_info As String
        Dim dhcp_reply_processed As Boolean
        <VBFixedArray(2)> Dim dhcplease() As Short ' 0 = days, 1=hours, 2=mins
        <VBFixedArray(5)> Dim dialer_map() As dialer_map_type
        Dim dialer_map_number_of As Short
        Dim DLCI_Num_of As Short
        ''' <summary>
        ''' DLCI and dlci_Encap both get 10 slots from Initialize, so one index is valid in both;
        ''' DLCI_Num_of is a separate field that nothing here ties to them.
        ''' </summary>
        <VBFixedArray(9)> Dim DLCI() As String
        <VBFixedArray(9)> Dim dlci_Encap() As String
        Dim Duplex As String
        ''' <summary>
        ''' Initialize leaves every EIGRP array from here down unallocated; IsEigrpRunningForAnyAS
        ''' checks eigrp_enabled for Nothing before it reads eigrp_running.
        ''' </summary>
        Dim eigrp_running() As Boolean
        Dim eigrp_enabled() As Boolean
        Dim eigrp_authentication() As eigrp_authentication_type
        Dim eigrp_authentication_num_of As Short
        Dim eigrp_split_horizons() As Boolean
        Dim eigrp_next_hop_self() As Boolean
        Dim eigrp_ip_hello_interval() As Integer

        ''' <summary>
        ''' An array of lists, so both the array and each list in it must be created before a
        ''' summary can be added.
        ''' </summary>
        Dim eigrp_summaries() As List(Of EigrpInterfaceSummaryType)
        Dim eigrp_summaries_count() As Integer

        Dim EigrpCachedData() As EigrpInterfaceCachedData
        Dim EigrpLastHello() As Integer
        Dim EigrpTraffic() As EigrpRouting.TrafficCounters

        Dim encapsulation As String
        'encapsulation_text differs because, normally it will be THE SAME AS ENCAPSULATION
        'but for PPP interfaces, encapsulation is displayed as PPP, but encap text is what was last set by
        ' a: encapsulation command, or
        ' b: encap was negotiated, or
        ' c: on the default encapsulation (cisco)
        Dim encapsulation_text As String
        Dim encapsulation_mismatch As Boolean

        Dim Etherchannel As etherchannel_properties_type

        Dim fair_queue As Boolean
        Dim fair_queue_extended As fair_queue_type
        Dim fast_idle As String
        Dim frame_INverse_ARP_Disabled As Boolean
        Dim framerelay_map_num_of As Short
        <VBFixedArray(10)> Dim framerelay_map() As frame_map
        Dim Frame_relay_network_type As String ' point-to-point | multipoint
        Dim frame_relay_class As String
        Dim frame_relay_traffic_shaping As Boolean
        Dim has_a_Child As Boolean
        Dim hsrp_vrrp_group() As hsrp_vrrp_int_type
        Dim hsrp_vrrp_groups_joined_num As Short
        Dim idle_timeout As String
        Dim igmp_groups() As String
        Dim igmp_groups_num_of As Short
        Dim igrp_enabled As Boolean
        Dim interface_type As String
        Dim interface_number As String  'stores the remainder of the interface: i.e. "fastethernet 0/0/2" stores "0/0/2"
        Dim interface_name_pretty As String 'pretty interface names, i.e. fastethernet = FastEthernet
        Dim ip As ip_Only_Type
        Dim ip_Address As String
        Dim ip_address_negotiated As Boolean  'for pppoe - true or false
        Dim ip_address_slash As Short
        Dim ip_address_network_portion As String 'for /22 for example, make sure that we use the right network entry
        Dim ip_address_network_portion_int As Double 'for /22 for example, make sure that we use the right network entry
        Dim IpFlow As Api.FlagSet
        Dim ip_mtu As Integer
        Dim ipv6_dhcp_server_pool As String
        Dim ipv6_enabled As Boolean
        Dim ipv6_eigrp_as As String
        Dim ipv6_autoconfig As Boolean
        Dim ipv6_O_flag As Boolean
        Dim ipv6_M_flag As Boolean
        Dim ipx_address As String
        Dim ipx_encap As String
        Dim ipx_network As String
        Dim ipx_rip_enabled As Boolean
        Dim isis_enabled As Boolean
        Dim isis_area As String
        Dim Isis_level As Short
        Dim Is_Connected As Boolean
        Dim is_a_Child As Boolean
        Dim is_bba_va As Boolean
        Dim is_DCE As Boolean
        Dim isdn As Isdn_Interface_Type
        Dim keep_alive_count As Short
        Dim keep_alive_enabled As Boolean

        Dim layer2_protocol As String
        Dim layer1_Keep_Alive_Count As Short
        Dim layer1_isdn_state_up As Boolean
        Dim layer3_isdn_state_up As Boolean
        Dim line_state As String
        Dim ipv6_link_local As String
        ''' <summary>
        ''' The Identity Association identifier (IAID) of RFC 3315,
        ''' used by both a client and server to identify the IA.
        ''' </summary>
        Dim ipv6_iaid As String
        Dim ipv6_timestamp As Long
        Dim lmi_type As String 'only exist on DTE side now
        Dim Loopback_Number As String
        Dim mac_address As String
        Dim mls_qos As interface_mls_qos_type
        Dim mpls_enabled As Boolean
        Dim mpls_mtu_size As String
        ''' <summary>
        ''' Labelling Protocol
        ''' </summary>
        Dim mpls_label_protocol As String
        Dim mpls_tag_enabled As Boolean
        Dim mode As String
        Dim multilink_group As Integer
        Dim Multilink As MultilinkInterface
        Dim name1 As String
        Dim nat As String    'inside|outside|NULL
        Dim Nbar As NbarProtocolDiscovery
        Dim NtpEnabled As Boolean
        Dim OspfInterface As IOspfInterface
        Dim _parent_int_number As Short
        Dim packet_count As Integer
        Dim packet_counters_cleared As Integer
        Dim pim_mode As String ' none, sparse or sparse-dense
        Dim pim_Query_Interval As Short
        Dim port_security_enabled As Boolean
        Dim port_secure_max_mac_count As Short
        Dim port_secure_Mac_Addresses() As String
        Dim port_secure_mac_add_count As Short
        Dim port_secure_mac_add_sticky As Boolean
        Dim port_secure_dynamic_mac As String
        Dim port_security_shutdown As Boolean
        ' used in order to tell which vlan on a trunk we have a violation on
        Dim port_security_Trigger_vlan As String
        Dim port_security_trigger_mac As String
        Dim port_security_violation_mode As PortSecurityViolationEnum
        Dim ppp_authentication As RouteLists.ConnectionList
        Dim ppp_last_message_time As Integer
        Dim ppp_authentication_failed As Boolean
        Dim ppp_authentication_failed_for_peer As Boolean
        Dim ppp_pap_hostname As String
        Dim ppp_pap_password As String
        Dim ppp_multilink As Boolean
        Dim pppoe_client_dialer_pool_number As Integer
        Dim pppoe_group As String
        Dim protocol_state As String
        Dim point_to_point As Boolean 'serial is true - Ethernet is false (Ethernets are broadcast)

        'etherchannel
        Dim portChannel As PortChannelInterface

        Dim rip_enabled As Boolean
        Dim rip_ipv6_enabled As Boolean
        Dim rip_ipv6_name As String
        Dim rip_ipv6_default_information As LinkModes.LinkMode

        Dim RouteMap As Routing2.IRouteFilter

        Dim serial_clock_rate_not_set As Boolean
        Dim service_policy As service_policy_type
        Dim shutdown_state As Boolean
        Dim Spanning_tree_State As String 'reflects the current state of the spanning tree port this is on
        Dim Speed As String
        Dim STP_Int() As Spanning_Tree_int_Type
        Dim STP_Int_num_of As Short
        Dim stp_int_PortPriority As Integer
        Dim BPDU_Guard_Enabled As Boolean
        ' bpduguard as seen in "sho run" last line of an interface.
        Dim BPDU_Guard_Configured As Boolean
        Dim Root_Guard_Enabled As Boolean
        Dim BPDU_Guard_Shutdown As Boolean
        Dim subnet_mask As String 'the dotted version 255.255.255.0
        Dim Subinterface_Number As String
        Dim Summaries() As interface_summary
        Dim Switchport_Disabled As Boolean
        Dim switchport_priority_extend As switchport_priority_extend_type
        Dim Traffic As PacketTraffic
        Dim TrafficStats As InterfaceTraffic
        Dim trunk As String
        Dim trunk_encapsulation As String ' ISL vs 802.1q
        Dim trunk_encapsulation_Admin As String ' used to show admin vs operating mode on encapsulation
        Dim trunk_non_negotiate As Boolean
        Dim Trunked_Vlans As String

        Dim Tunnel As Ipsec.IpsecTunnel
        ''' <summary>
        ''' Essentially just the Nic's transmit ring (buffer)
        ''' </summary>
        Dim TxRingLimit As Integer
        Dim type_of_interface As String
        Dim va_number As Integer
        Dim VirtualTemplateInterface As Notifications.VirtualTemplate
        <VBFixedArray(2)> Dim isl_routing() As String
        Dim vlan As String
        Dim configured_native_vlan As Integer? 'used only in trunk mode

        Public vlan_Membership As String
        Public voice_vlan As String

        Public vrrpIntTrackedObj() As VrrpTrackedObject
        Public vrrpIntTrackedObjCount As Integer

        ''' <summary>
        ''' _parent_int_number is declared with Dim and so is public in this structure; the property
        ''' and the field are two routes to the same value.
        ''' </summary>
        Property Parent_int_number() As Short
            Get
                Return _parent_int_number
            End Get
            Set(ByVal Value As Short)
                _parent_int_number = Value
            End Set
        End Property

        ''' <summary>
        ''' The native vlan in use, whether or not the interface is configured as trunk or switchport
        ''' </summary>
        Public ReadOnly Property operating_native_vlan As Integer
            Get
                ' A configured value wins, so 20 returns 20; with no value it returns 1, even when
                ' the interface is not a trunk.
                If configured_native_vlan.HasValue Then
                    Return CInt(configured_native_vlan)
                End If

                'If this is not a trunk port, by default, we still want to act as if we have a default (vlan 1).
                Return 1

            End Get
        End Property

        ''' <summary>
        ''' Allocates the fixed arrays and creates fresh Multilink, Nbar, traffic, port-channel and
        ''' PPP objects, so calling it again on a configured interface discards those members'
        ''' earlier contents.
        ''' </summary>
        Sub Initialize()
            ReDim Connected_Dlcis(8)
            ReDim dialer_map(5)
            ReDim DLCI(9)
            ReDim dlci_Encap(9)
            ReDim framerelay_map(10)
            ReDim dhcplease(2)
            Call ip.Initialize()
            ReDim isl_routing(2)
            Multilink = New MultilinkInterface()
            Nbar = New NbarProtocolDiscovery()
            Traffic = New PacketTraffic()
            TrafficStats = New InterfaceTraffic()
            portChannel = New PortChannelInterface()
            ' NTP starts enabled here; an interface value that never runs Initialize has
            ' NtpEnabled False instead.
            NtpEnabled = True
            ppp_authentication = New RouteLists.ConnectionList()

            ppp_pap_hostname = String.Empty
            ppp_pap_password = String.Empty
            ' Starts at -999 rather than the default 0; router_type.Initialize gives
            ' last_dupe_ip_error_message the same starting value.
            ppp_last_message_time = -999
            ppp_authentication_failed = False
            ppp_authentication_failed_for_peer = False

        End Sub

        ''' <summary>
        ''' Returns true if EIGRP is running for any Autonomous System for this interface
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsEigrpRunningForAnyAS() As Boolean
            ' When eigrp_enabled is allocated, every slot of eigrp_running is checked and the
            ' first True returns at once; otherwise the answer is False without reading
            ' eigrp_running.
            If eigrp_enabled IsNot Nothing Then
                For AS_Index As Integer = 0 To UBound(eigrp_running)
                    If (eigrp_running(AS_Index) = True) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

    End Structure

    ''' <summary>
    ''' A class, unlike the structures around it, so an entry taken from an eigrp_neighbors list is
    ''' the stored object itself and changes to its timers or sequence numbers take effect in the
    ''' list.
    ''' </summary>
    Public Class router_eigrp_neighbors
        Public ip_Address As String
        Public [interface] As String
        Public interfaceIndex As Integer
        Public Hold_Time As Integer
        Public SRTT As Short
        Public Uptime As Short

        Public sequenceNumber As Integer
        Public lastAck As Integer

        Public lastHelloTime As Integer
        Public receivedAckForFirstUpdate As Boolean
        Public lastUpdateReceived As Integer
    End Class


    ''' <summary>
    ''' Initialize gives distribute_lists 6 slots and ForWhatProtocol and ForWhatProtocolAsNum 8
    ''' each; the last two share bounds 0 to 7, so one index is valid in both.
    ''' </summary>
    Public Structure Redistribute_Command_TYPE
        Dim Default_Metric As String
        Dim Distance As String
        Dim Distance_wcard As String
        Dim Distance_wmask As String
        Dim Distance_acl As String
        <VBFixedArray(5)> Dim distribute_lists() As distribute_list_type
        <VBFixedArray(7)> Dim ForWhatProtocol() As String
        <VBFixedArray(7)> Dim ForWhatProtocolAsNum() As Integer
        Dim Metric_Value As Integer
        Dim metric As String
        Dim Protocol As String
        Dim Process_ASNum As Integer
        Dim redistribute_default As Boolean
        Dim Redistribute_connected As Boolean
        Dim redistribute_static As Boolean
        Dim redistribute_subnets As Boolean
        Dim Route_Map As String
        Dim Isis_level As Short
        Dim OspfMetricType As Short

        Public Sub Initialize()
            ReDim Me.distribute_lists(5)
            ReDim Me.ForWhatProtocol(7)
            ReDim ForWhatProtocolAsNum(7)
        End Sub
    End Structure

    ''' <summary>
    ''' Routing-process state of one device. Initialize sizes the IGRP, IS-IS and RIP fixed arrays
    ''' and the 8 REDISTRIBUTION slots and creates the BGP and RIP collections; the per-AS EIGRP
    ''' arrays, OspfV2, OspfV3, isis_Summary and pim_Neighbors are left to other code.
    ''' </summary>
    Structure rtr_type
        Public eigrp_enabled As Boolean

        Public eigrp_configured_router_id() As IPv4Address
        Public eigrp_running_router_id() As IPv4Address
        Public eigrp_AS As List(Of EigrpRouting.IRouterConfigurator)
        Public eigrp_number_of_routes() As Integer ' the number of routes for a given AS
        Public eigrp_networks(,) As String
        Public eigrp_network_wcards(,) As String
        Public eigrp_auto_summary() As Boolean
        Public eigrp_summarizing() As Boolean
        Public eigrp_Passive_interfaces() As String
        Public eigrp_passive_interface_default() As Api.PassiveDefault
        ''' <summary>
        ''' Keep a running list of all possible networks configured for a given as - regardless if eigrp is running on it
        ''' </summary>
        ''' <remarks></remarks>
        Public eigrp_all_configured_networks() As String

        Public eigrp_current_AS As EigrpRouting.IRouterConfigurator
        Public eigrp_log_neighbor_change() As Boolean
        Public eigrp_log_neighbor_warnings() As Boolean
        Public eigrp_metric_parameters() As EigrpPacketParameters
        Public eigrp_neighbors() As List(Of router_eigrp_neighbors)
        Public eigrp_Topology() As EigrpTopologyTableType
        Public eigrp_variance() As Integer
        'Internal: 90 Default - External: 170 Default
        Public eigrp_internal_AD() As Integer
        Public eigrp_external_AD() As Integer

        Public eigrp_named_configurations As List(Of EigrpRouting.RoutingProcess)
        Public eigrp_current_named_configuration As EigrpRouting.RoutingProcess
        Public eigrp_current_af_interface As String 'AF Interface command inside an AF-INTERFACE.

        <VBFixedArray(10)> Public igrp_networks() As String
        Public igrp_number_of_routes As Short
        Public igrp_enabled As Boolean
        <VBFixedArray(2)> Public igrp_as_number() As Short
        Public isis_enabled As Boolean
        Public isis_as_number As String
        <VBFixedArray(4)> Public isis_area() As String
        <VBFixedArray(4)> Public isis_networks() As String
        Public isis_networks_num_of As Short
        Public Isis_level As Short
        <VBFixedArray(6)> Public isis_Neighbors() As isis_neighbor_type
        Public isis_neighbors_num_of As Short
        Public isis_Summary() As interface_summary
        Public isis_summary_num_of As Short


        ''' <summary>
        ''' Indicates whether any of the Interfaces are OSPF Enabled
        ''' </summary>
        ''' <remarks></remarks>
        Public ospf_enabled As Boolean
        Public ospf_v3_enabled As Boolean
        Public OspfV2 As OspfProtocol
        Public OspfV3 As OspfProtocol
        Public OspfCurrentProcess As Double ' what number [1-65535] the current process is running

        ' **********************RIP V1 AND V2*************************
        Public rip_enabled As Boolean
        Public rip_v2_enabled As Boolean  ' v1 if false, 2= true;
        <VBFixedArray(10)> Public rip_networks() As String
        Public rip_number_of_networks As Short
        Public rip_auto_summary As Boolean
        Public rip_Passive_Interfaces As IList(Of String)
        Public rip_passive_interface_default As Api.PassiveDefault
        Public rip_ipv6_enabled As Boolean
        Public rip_ipv6_name As String
        Public rip_my_ipv4_routes As IList(Of String)
        Public rip_ipv4_connected_routes As IList(Of LinkModes.ConnectedRoute(Of IPv4Subnet))
        Public rip_ipv4_autosummary_routes As IList(Of LinkModes.AutoSummaryRoute(Of IPv4Subnet))
        Public rip_ipv4_learned_routes As IList(Of LinkModes.LearnedRoute(Of IPv4Subnet))
        Public rip_ipv4_redistributed_routes As IList(Of LinkModes.RedistributedRoute(Of IPv4Subnet))
        Public rip_router_information_sources As IDictionary(Of String, Integer)
        Public rip_default_information As LinkModes.LinkMode
        ' ***************** RIP V1 and V2 done ************************

        <VBFixedArray(7)> Public REDISTRIBUTION() As Redistribute_Command_TYPE

        Public BgpProcess As AccessLists.BgpProcess

        Public BgpFilters As IDictionary(Of Int32, AccessLists.AccessList)
        Public BgpPlaceHolderLists As IDictionary(Of Int32, AccessLists.PeerAccessList)

        Public pim_Neighbors() As pim_neighbor_type
        Public pim_Neighbors_Num_Of As Short
        Public pim_Send_RP_Announce As pim_rp_type
        Public pim_Send_RP_Discovery As pim_rp_type


        Friend Function IsRipInterfacePassive(ByVal interfaceName As String) As Boolean
            ' Treats rip_Passive_Interfaces as the exceptions to rip_passive_interface_default.
            ' AndAlso binds tighter than Or, so the test is (default Passive and name not listed)
            ' or (default None and name listed): with Passive an unlisted interface is passive and
            ' a listed one is not, with None only listed names are passive, and any other default
            ' gives False. Or evaluates both sides, so rip_Passive_Interfaces must be allocated,
            ' which Initialize does.
            If rip_passive_interface_default = Api.PassiveDefault.Passive AndAlso rip_Passive_Interfaces.Contains(interfaceName) = False Or rip_passive_interface_default = Api.PassiveDefault.None AndAlso rip_Passive_Interfaces.Contains(interfaceName) = True Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Must run before any of the fixed arrays below or the RIP lists are used; calling it
        ''' again replaces those collections with empty ones.
        ''' </summary>
        Sub Initialize()
            ReDim igrp_networks(10)
            ReDim igrp_as_number(2)
            ReDim isis_area(4)
            ReDim isis_networks(4)
            ReDim isis_Neighbors(6)
            ReDim rip_networks(10)

            ' 8 slots, 0 to 7, each initialised so its distribute_lists and protocol arrays exist.
            ReDim REDISTRIBUTION(7)
            For the_count As Integer = 0 To UBound(REDISTRIBUTION)
                REDISTRIBUTION(the_count).Initialize()
            Next the_count

            ' SortedList keeps keys in ascending order, and Add with an existing key throws
            ' ArgumentException, so a filter number already present must be replaced through the
            ' indexer instead.
            BgpFilters = New SortedList(Of Int32, AccessLists.AccessList)

            BgpPlaceHolderLists = New SortedList(Of Int32, AccessLists.PeerAccessList)

            rip_my_ipv4_routes = New List(Of String)
            rip_ipv4_connected_routes = New List(Of LinkModes.ConnectedRoute(Of IPv4Subnet))
            rip_ipv4_autosummary_routes = New List(Of LinkModes.AutoSummaryRoute(Of IPv4Subnet))
            rip_ipv4_learned_routes = New List(Of LinkModes.LearnedRoute(Of IPv4Subnet))
            rip_ipv4_redistributed_routes = New List(Of LinkModes.RedistributedRoute(Of IPv4Subnet))

            rip_router_information_sources = New Dictionary(Of String, Integer)

            ' Must be allocated before IsRipInterfacePassive runs, since that method reads it on
            ' every call.
            rip_Passive_Interfaces = New List(Of String)()
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives exec_mode and config_mode 258 slots each, 0 to 257; the pointer and length
    ''' fields are Short, which reaches every one of those indices.
    ''' </summary>
    Public Structure history_type
        <VBFixedArray(257)> Dim exec_mode() As String
        Dim exec_pointer As Short
        Dim exec_pointer_overflow As Boolean
        Dim exec_history_length As Short
        <VBFixedArray(257)> Dim config_mode() As String
        Dim config_pointer As Short
        Dim config_pointer_overflow As Boolean
        Dim config_history_length As Short
        Dim vty_history_length As Integer
        Dim temp_pointer As Short

        Dim temp_text As String
        Sub Initialize()
            ReDim exec_mode(257)
            ReDim config_mode(257)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives device and device_Int 9 slots and DLCIs and Configured_Good 9 by 9, so one
    ''' row and column pair is valid in both tables and one device index in both lists.
    ''' </summary>
    Public Structure frame_relay_switch_map 'maps what device name is connected to the other
        Dim Connector_Number As String 'what connector's name is this connected to
        Dim number_of_devices As Short  'used for List of devices in a frame relay cloud
        <VBFixedArray(8)> Dim device() As String          'used for the knowing the name of the device
        <VBFixedArray(8)> Dim device_Int() As String      'used for knowing that interface that device uses to connect in the cloud
        <VBFixedArray(8, 8)> Dim DLCIs(,) As String          'the DLCI routing table
        <VBFixedArray(8, 8)> Dim Configured_Good(,) As Boolean  'whether we are using the DLCI correctly
        Sub Initialize()
            ReDim device(8)
            ReDim device_Int(8)
            ReDim DLCIs(8, 8)
            ReDim Configured_Good(8, 8)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize creates an empty mac_access_lists and gives vlans 16 and switchstacks 9 slots;
    ''' the STP, vlan filter and port-channel range arrays stay Nothing.
    ''' </summary>
    Structure Switch_Type
        Dim broadcast As String
        Dim current_vlan As Short
        Dim default_gateway As String
        Dim domain_name As String
        Dim interface_up As Boolean
        Dim ip_Routing_Enabled As Boolean
        Dim ip_Address As String
        Dim lacp_priority As Long
        Dim management_vlan As Short
        Dim mac_access_lists As List(Of AccessList)
        Dim Current_Mac_AcL_Number As Short
        Dim name_server1 As String
        Dim name_server2 As String
        ''' <summary>
        ''' Starts at 0, which is not a member of port_channel_load_balance_enum, not even
        ''' not_configured (-1), until something assigns it.
        ''' </summary>
        Dim port_channel_load_balance As port_channel_load_balance_enum
        Dim port_channel_interface_range_count As Integer
        Dim port_channel_interface_range() As Integer
        Dim portfast_bpduguard_default As Boolean
        Dim Running_MST As Boolean
        Dim Running_PVST As Boolean

        Dim Send_STP_TCN As String

        Dim Stack As Api.StackConfig
        Dim STP_MST_Inst() As mst_instance_type
        Dim STP_STP_Backup_Inst() As mst_instance_type
        Dim STP_MST_Inst_name As String
        Dim STP_MST_revision As String
        Dim Spanning_Tree_Mode As String 'Normal vs Rapid
        Dim slo_IP_Address As String
        Dim SLO_Subnet_Mask As String
        Dim subnet_mask As String
        Dim SwitchStacksNumOf As Integer
        Dim switchstack_master_device_number As Integer
        <VBFixedArray(8)> Dim switchstacks() As SwitchStack
        Dim vlan As String
        <VBFixedArray(15)> Dim vlans() As vlan_type
        Public Vlan_number_of As Short
        Dim vlan_filters() As vlan_filter_type
        Dim vlan_filter_num_of As Short
        'VTP
        Dim vtp_on As Boolean
        Dim vtp_ver2_on As Boolean
        Dim vtp_name As String
        Dim vtp_mode As String
        Dim vtp_pruning_enabled As Boolean
        Dim vtp_trap_enabled As Boolean
        Dim vtp_passwd As String
        Dim vtp_revision As Short
        Sub Initialize()
            Me.mac_access_lists = New List(Of AccessList)
            ReDim vlans(15)
            ReDim switchstacks(8)
        End Sub
    End Structure
    Friend Class ip_host_type
        Implements IComparable(Of ip_host_type)

        Public Property hostname() As String
            Get
                Return _hostname
            End Get
            Set(ByVal Value As String)
                _hostname = Value
            End Set
        End Property
        Private _hostname As String
        Public Property ip() As String
            Get
                Return _ip
            End Get
            Set(ByVal Value As String)
                _ip = Value
            End Set
        End Property
        Private _ip As String

        ''' <summary>
        ''' Orders hosts by hostname with the culture-sensitive String.CompareTo. In
        ''' router_type.host_table, a SortedSet, two hosts with equal names count as one, so the
        ''' second Add returns False and the first IP stays; hostname must be set before the object
        ''' joins the set, because the comparison calls a method on it.
        ''' </summary>
        Public Function CompareTo(ByVal other As ip_host_type) As Integer Implements IComparable(Of ip_host_type).CompareTo
            Return Me.hostname.CompareTo(other.hostname)
        End Function
    End Class

    ''' <summary>
    ''' Initialize gives default_routers 9 slots and lease 3, 0 to 2.
    ''' </summary>
    Structure Dhcp_Pool
        Dim pool_name As String
        Dim host_add As String 'only if not network
        Dim host_mask As String 'only if user configured
        Dim ipv6 As Boolean
        Dim network_start_add As String
        Dim network_submask As String
        Dim Others_stuff As String
        <VBFixedArray(8)> Dim default_routers() As String
        Dim dns_server As String
        Dim domain_name As String
        Dim netbios_name_server As String
        Dim import_all As Boolean
        <VBFixedArray(2)> Dim lease() As Short  'how many days | hours | minutes
        Dim is_infinite As Boolean
        Dim client_identifier As String

        Sub Initialize()
            ReDim default_routers(8)
            ReDim lease(2)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives Sequence_num, permit and Match bounds 0 to 5, so one index is valid in all
    ''' three, while Set_r gets only 0 to 4.
    ''' </summary>
    Public Structure ROUTE_MAPS_TYPE
        Dim Name As String
        <VBFixedArray(5)> Dim Sequence_num() As Short
        <VBFixedArray(5)> Dim permit() As Boolean
        <VBFixedArray(5)> Dim Match() As Route_map_match_type
        <VBFixedArray(4)> Dim Set_r() As route_map_set_type

        Sub Initialize()
            ReDim Sequence_num(5)
            ReDim permit(5)
            ReDim Match(5)
            ReDim Set_r(4)
        End Sub

    End Structure


    Friend Class IPComparer
        Implements IComparer(Of KeyValuePair(Of String, String))


        Public Function Compare(ByVal x As KeyValuePair(Of String, String), ByVal y As KeyValuePair(Of String, String)) As Integer Implements IComparer(Of System.Collections.Generic.KeyValuePair(Of String, String)).Compare
            Dim ip1 As New IPv4Address(x.Key)
            Dim ip2 As New IPv4Address(y.Key)
            Dim result As Integer = ip1.CompareTo(ip2)
            If result = 0 Then
                Return x.Value.CompareTo(y.Value)
            Else
                Return result
            End If
        End Function

    End Class

    Friend Class SnmpConfiguration
        Public Property Contact() As String
            Get
                Return _Contact
            End Get
            Set(ByVal Value As String)
                _Contact = Value
            End Set
        End Property
        Private _Contact As String

        Public Property Location() As String
            Get
                Return _Location
            End Get
            Set(ByVal Value As String)
                _Location = Value
            End Set
        End Property
        Private _Location As String


        ''' <summary>
        ''' Name in the dictionary entry represents Community "name" and Value represents the community access "type".
        ''' Assume "type" is RO/RW.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Community() As IDictionary(Of String, String)
            Get
                Return _Community
            End Get
            Set(ByVal Value As IDictionary(Of String, String))
                _Community = Value
            End Set
        End Property
        Private _Community As IDictionary(Of String, String)

        ''' <summary>
        ''' Host objects represent community names and addresses that generate snmp traps.
        ''' Name in the dictionary entry represents Community "name" and Value represents a traphost "address".
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Hosts() As IList(Of KeyValuePair(Of String, String))
            Get
                Return _Hosts
            End Get
            Set(ByVal Value As IList(Of KeyValuePair(Of String, String)))
                _Hosts = Value
            End Set
        End Property
        Private _Hosts As IList(Of KeyValuePair(Of String, String))

        ''' <summary>
        ''' Both collections start empty rather than Nothing, so communities and trap hosts can be
        ''' added at once; Community is a Dictionary, so Add with an existing community name throws,
        ''' while Hosts is a List and accepts repeats.
        ''' </summary>
        Public Sub New()
            Community = New Dictionary(Of String, String)
            Hosts = New List(Of KeyValuePair(Of String, String))()
        End Sub


    End Class

    ''' <summary>
    ''' Initialize gives ip_acl_matches 5 slots, 0 to 4.
    ''' </summary>
    Structure access_map_type
        <VBFixedArray(4)> Dim ip_acl_matches() As String
        Dim Action As String
        Dim sequence_number As Short
        Dim map_name As String
        Sub Initialize()
            ReDim ip_acl_matches(4)
        End Sub
    End Structure

    ''' <summary>
    ''' Full state of one simulated device: configuration, tables, sessions and parser position.
    ''' Initialize must run before use, and it leaves [interface], ip_routes, the STP arrays and
    ''' many other arrays Nothing for the code that builds them.
    ''' </summary>
    Structure router_type
        Dim aaa As aaa_type
        Dim access_lists As List(Of AccessList)
        Dim access_list_remarks() As access_list_remark_type
        Dim access_list_remarks_num_of As Short
        Dim access_maps() As access_map_type
        Dim access_maps_num_of As Short
        Dim access_map_current_index As Short
        Dim CurrentAcl As AccessList
        Dim aux_password As String
        Dim aux_login As Boolean
        Dim banner As String
        ''' <summary>
        ''' A single banner is allowed with the delimiting char in the first two lines.
        ''' The delimiting character begins and ends the banner text.
        ''' </summary>
        ''' <remarks></remarks>
        Dim banner_login As String
        Dim banner_exec As String
        Public BbaGroups As IList(Of PppoeSessions.InterfaceInfo)
        Public BbaSessions As IList(Of PppoeSessions.PppoeSession)
        Dim BGP_Synch_On As Boolean
        Dim BGP_Routes_Num_of As Short
        Dim BootTime As Short
        Dim cdp As router_cdp
        <VBFixedArray(26)> Dim cdp_neighbors() As cdp_neighbors_type
        Dim cdp_number_of_neighbors As Short
        Dim cef_enabled As Boolean

        Dim classless_running As Boolean
        ''' <summary>
        ''' When changing ip addresses, we have to validate the Arp cache of the next hop of the container,
        ''' but in order to be efficient, we only want to remove the entries who arp lookups rely on
        ''' this interface.
        ''' </summary>
        ''' <remarks></remarks>
        Dim clear_arp_for_interfaces As IList(Of Short)

        Dim clock As clock_type
        Dim config_register As String
        Dim config_register_next_reload As String
        Dim console_authentication_list As String
        Dim console_login As Boolean
        Dim console_password As String
        Dim console_exec_timeout As String
        Dim console_logging_syn As Boolean
        Dim crypto As crypto_type
        Dim curr_backup As Short
        Dim curr_prompt As String
        Dim CurrentBbaGroup As PppoeSessions.InterfaceInfo
        Private _current_interface_number As Short
        ''' <summary>
        ''' Read-only; only SetCurrentInterfaceNumber changes it, and SetCurrentInterfaceRange
        ''' leaves it as it was.
        ''' </summary>
        Public ReadOnly Property current_interface_number As Short
            Get
                Return _current_interface_number
            End Get
        End Property
        Private _CurrentInterfaceToConfigure As List(Of Short)
        ''' <summary>
        ''' Created on first read, so it yields an empty sequence, never Nothing, before any
        ''' interface is selected.
        ''' </summary>
        Public ReadOnly Property CurrentInterfaceToConfigure() As IEnumerable(Of Short)
            Get
                If _CurrentInterfaceToConfigure Is Nothing Then
                    _CurrentInterfaceToConfigure = New List(Of Short)
                End If
                Return _CurrentInterfaceToConfigure
            End Get
        End Property
        ''' <summary>
        ''' Selects one interface: the list becomes exactly that number and current_interface_number
        ''' follows, e.g. SetCurrentInterfaceNumber(3) after a range of 1 and 2 leaves only 3.
        ''' </summary>
        Public Sub SetCurrentInterfaceNumber(ByVal number As Short)
            If _CurrentInterfaceToConfigure Is Nothing Then
                _CurrentInterfaceToConfigure = New List(Of Short)
            Else
                ' The existing list object is cleared rather than replaced, so a list handed in
                ' through SetCurrentInterfaceRange is itself emptied and refilled.
                _CurrentInterfaceToConfigure.Clear()

            End If
            _CurrentInterfaceToConfigure.Add(number)
            _current_interface_number = number
        End Sub
        Public Sub SetCurrentInterfaceRange(ByVal range As IEnumerable(Of Short))
            ' The caller's sequence is stored by reference after an implicit conversion to List(Of
            ' Short), so range must really be a List(Of Short) or the conversion throws;
            ' current_interface_number keeps its previous value.
            _CurrentInterfaceToConfigure = range
        End Sub
        Dim current_keychain_index As Short
        Dim currline As String
        Dim debug_ip_icmp As Boolean
        Dim debug_ip_nat As Boolean
        Dim Debug_ip_Igrp_Events As Boolean
        Dim DEbug_Ip_Igrp_Transactions As Boolean
        Dim Debug_IP_Rip As Boolean
        Dim debug_PPP_Negotiation As Boolean
        Dim debug_PPP_Authentication As Boolean
        Dim debug_ISDN_Q931 As Boolean
        Dim debug_dialer_Events As Boolean
        Dim debug_Dialer_Packets As Boolean
        Dim DebugEigrp As DebugRouterEigrp
        Dim Device_Type As String
        <VBFixedArray(10)> Dim dialer_list() As Dialer_List_Type
        Dim dialer_list_number_of As Short
        Dim Description As String
        <VBFixedArray(20)> Dim dhcp_table() As dhcp_table_type
        <VBFixedArray(20)> Dim dhcp_relay_table() As DhcpRelayEntry
        <VBFixedArray(20)> Dim dhcpv6_table() As Dhcpv6Binding
        Dim dhcp_relay_table_num_of As Integer
        Dim dhcp_current_num As Short
        Dim dhcp_number_of As Short
        Dim dhcp_num_of_entries As Short
        <VBFixedArray(50)> Dim Dhcp_Pool() As Dhcp_Pool
        Dim dhcpv6_num_of_entries As Short
        Dim dhcp_excluded_num_of As Short
        Dim dhcp_excluded_address() As dhcp_excluded_address
        Dim dhcp_server_stats As DhcpStats
        Dim dhcpv6_stateless_table() As Dhcpv6StatelessData
        Dim dhcpv6_stateless_table_count As Integer
        ''' <summary>
        ''' A packet_type nested in the router; router_type.Initialize does not initialise it, so
        ''' its arrays stay Nothing until this packet is set up.
        ''' </summary>
        Dim do_ping_packet As packet_type
        Dim EigrpRouteMapRedistribution As Dictionary(Of String, EigrpRouting.EigrpFunctions.RedistributionBucket)
        ''' <summary>
        ''' enable password [encryption-type] password
        ''' enable secret [encryption-type] password
        ''' Any configuration that includes both enable password and secret
        ''' uses the secret.
        ''' </summary>
        ''' <remarks></remarks>
        Dim enable_password As String

        Dim enable_pass_level As Short

        Dim [Function] As String
        Dim getpass As Short
        Dim has_PRI_Interface As Boolean
        Dim history As history_type
        Dim hostname As String
        Dim hostname_good As String
        Dim host_table As ISet(Of ip_host_type)
        Dim hsrp_vrrp_nei() As hsrp_vrrp_neighbors
        Dim hsrp_vrrp_nei_num As Short
        ''' <summary>
        ''' Left Nothing by Initialize; PppCredentials.LoadFrom and the other readers index it, so
        ''' it must be sized before they run.
        ''' </summary>
        Dim [interface]() As int_type
        Public InterfaceAddressChangedEvents As IList(Of AccessLists.InterfaceAddressEventArgs)
        Public InterfaceProtocolChangedEvents As IList(Of AccessLists.InterfaceProtocolStateEventArgs)
        Public InterfaceStateTrackObjects As SortedList(Of Integer, Monitoring.InterfaceTracker)
        Dim is_dns_server As Boolean
        Dim ip_domain_server As List(Of IIPAddress)
        Dim ip_domain_name As String
        Dim ip_domain_list() As String
        Dim ip_domain_lookup As Boolean ' true or false
        Public IPFlowExport As Api.EndpointCollection
        Dim ip_http_Server As Boolean
        Dim ip_multicast_routes() As multicast_route_type
        Dim ip_multicast_routes_num_of As Short
        Dim ip_routes() As routing_table_mail_type
        Dim ip_routes_possible() As routing_table_mail_type
        Dim ip_routes_number_of As Short
        Dim ip_routes_possible_number_of As Integer
        Dim ip_ssh_version_2 As Boolean
        Dim ip_ssh_timeout As Long
        Dim ip_ssh_retries As Long
        Public IPv4LocalPools As IList(Of AddressPools.IPv4AddressPool)
        ''' <summary>
        ''' This will contain the general router level configuration of the current IPv4Prefix Lists
        ''' </summary>
        ''' <remarks></remarks>
        Public IPv4PrefixLists As List(Of PrefixFilters.IPv4PrefixList)
        Public IPv4PrefixListsDisplaySequenceState As PrefixFilters.SequenceDisplayMode
        Public ipv6_unicast_routing_enabled As Boolean
        Dim ipv6_cef_enabled As Boolean
        Dim ipv6_duid As String
        <VBFixedArray(10)> Dim ipx_routes() As ipx_routing_table_mail_type
        Dim ipx_routes_number_of As Short
        <VBFixedArray(15)> Dim ipx_routes_possible() As ipx_routing_table_mail_type
        Dim ipx_routes_possible_number_of As Short
        Dim ipx_Routing_Mac As String
        Dim ipx_routing_enabled As Boolean
        Dim Isdn_Switch_type As String
        Dim key_chains() As keychain_type
        Dim key_chains_num_of As Short
        Dim last_dupe_ip_error_message As Integer
        Dim logging As sys_log_type
        Dim login_local As Boolean
        Dim mac_table_number_of_entries As Short
        Dim mac_table() As mac_address_table
        Dim map_class() As map_class
        Dim map_class_number_of As Short
        Dim map_class_current As Short
        Dim mpls_enabled As Boolean
        Dim mpls_label_protocol As String
        <VBFixedArray(40)> Dim mpls_table() As MPLS_TAble_Type 'used to show what is in mpls table on router.
        Dim mpls_table_num_entries As Short
        Dim MyName As String
        Dim my_Lowest_Mac As String
        Dim mode As Short
        Dim sub_mode As Short
        Dim Model As String
        Dim multicast_routing As Boolean
        Dim my_router_number As Short
        Dim IsNameResolveRequired As Boolean
        Dim NameToResolve As String
        Dim NameIsResolved As Boolean
        Dim nat() As nat_type
        Dim ntp As NtpClient.NtpConfig
        Dim number_of_Created_Interfaces As Short
        Dim number_of_interfaces As Short
        Dim qos_enabled As Boolean
        Dim Queuing As queuing_type
        ''' <summary>
        ''' Initialize creates neither Packets nor LockObject inside this member; it sets only the
        ''' separate PacketQueueLockObj.
        ''' </summary>
        Dim PacketQueue As PacketQueueType
        Dim PacketQueueLockObj As Object
        Dim parsed_text As String 'all data that has been submitted so far in any of the router modes
        Dim parsed_text_tab As String
        Dim parsemode As String
        'used to keep track of the number of passwords tried while login at exec prompt
        Dim password_attempts As Short
        'storage for pausing the present process
        Dim Paused_Text As Boolean 'turned on by more, turned off by enter
        Dim Paused_Storage As String 'used for storing the current running output screen
        Dim PC As pc_type
        Dim PendingReachabilityTrackObjects As SortedList(Of Integer, Monitoring.IpSlaTracker)
        Dim ppp_authentication As String
        Dim pri_controller As pri_controller_type
        Dim reload As String
        Dim RouteMaps As List(Of RouteFilters.RouteMap)
        Dim RouteMapInterfacePlaceholders As Dictionary(Of String, String)
        Dim CurrentRouteMapSequence As RouteFilters.RouteMapEntry
        <VBFixedArray(5)> Dim Route_Maps() As ROUTE_MAPS_TYPE
        Dim Route_map_active As Short
        Dim route_map_active_position As Short
        Dim rtr As rtr_type
        Dim secret_password As Api.Encryptor
        Dim secret_pass_level As Short
        Dim Series As String
        Dim service_dhcp_disabled As Boolean
        Dim service_password_encrypt As Boolean

        Dim ServiceDebugFormat As Logging.ILogPrefix

        ''' <summary>
        ''' This is the string that will be displayed when issuing the "show run"
        ''' if debug timestamps is enabled.
        ''' </summary>
        ''' <remarks></remarks>
        Dim ServiceDebugConfiguration As String

        Dim ServiceLogFormat As Logging.ILogPrefix

        ''' <summary>
        ''' This is the string that will be displayed when issuing the "show run"
        ''' or displaying messages to the terminal if log timestamps is enabled.
        ''' </summary>
        ''' <remarks></remarks>
        Dim ServiceLogConfiguration As String

        ''' <summary>
        ''' Represents the output of a show command
        ''' </summary>
        Dim show_output As String

        Dim show_output_exist As Boolean
        Dim Slas As SortedList(Of Integer, RouteHandling.IProbeOperation)

        Dim CurrentSla As RouteHandling.IProbeOperation

        Dim CurrentSlaNumber As Integer

        Dim Snmp As SnmpConfiguration
        Dim default_config As String
        Dim startup_config As String
        Dim startup_config_for_display As String
        Dim static_routes_number_of As Short
        <VBFixedArray(20)> Dim static_routes() As static_routes_type
        Dim STP_Instance_Num_of As Short
        Dim STP_Instance_Backup_Num_of As Short
        Dim STP_Instance_Num_of_Previously As Short
        Dim stp_priority_configured() As String
        Dim stp_Priority() As String
        Dim stp_designated_root_add() As String
        Dim stp_designated_root_priority() As Integer
        Dim stp_designated_root_cost() As Integer
        Dim stp_designated_root_port() As String
        Dim stp_is_root_bridge() As Boolean
        Dim Switch As Switch_Type
        Dim Term_History_Size As Short
        Dim telnet As telnet_type
        Dim telnet_login_state As String
        Dim Telnet_Source As Short
        Dim Telnet_Destination As Short
        <VBFixedArray(5)> Dim telnet_sessions_active() As Active_telnet_type
        Dim Telnet_Sessions_Num_Of As Short
        <VBFixedArray(10)> Dim tftp_configs() As tftp_type
        Dim tftp_configs_num_of As Short
        Dim track_vrrp_int() As vrrp_int_tracking_type 'storage to know what interface to track what HSRP group on
        Dim track_vrrp_int_num_of As Short
        Dim TrackObjects As SortedList(Of Integer, Monitoring.TrackingObject)
        Dim TrafficGenerator As TrafficGenerator
        <VBFixedArray(5)> Dim user_database() As local_user_db_type
        Dim user_database_count As Short
        Dim user_sessions() As user_session_type
        Dim user_session_count As Short
        Dim Using_Pri_Interface As Boolean
        Dim vpn_client_connections() As vpn_client_connection_type
        Dim vpn_client_connection_count As Short
        Dim vpn_client_current_connection As Short
        Dim vty_login_set As Boolean
        Dim vty_login_local As Boolean
        Dim vty_password As String
        Dim vty_access_class As String
        Dim vty_access_direction As String
        Dim vty_authentication_list As String
        Dim vty_authorization_list As String
        Dim vty_exec_timeout As String
        Dim vty_line_configure As System.Drawing.Point?
        Dim vty_transport_input() As String
        Dim vty_transport_input_num_of As Short

        ''' <summary>
        ''' Must run before the router is used; it also resets the collections, timestamp settings
        ''' and defaults below, so calling it on a configured router discards that configuration.
        ''' </summary>
        Sub Initialize()
            Me.aaa.Initialize()
            Me.access_lists = New List(Of AccessList)
            ReDim cdp_neighbors(26)
            ReDim dialer_list(10)
            ReDim dhcp_table(20)
            ReDim dhcpv6_table(20)
            ReDim Me.Dhcp_Pool(50)
            ReDim dhcp_relay_table(20)
            Call history.Initialize()
            ' A SortedSet ordered by hostname, so host entries iterate alphabetically and a second
            ' host with an existing name is not added.
            host_table = New SortedSet(Of ip_host_type)()
            ReDim ipx_routes(10)
            ReDim ipx_routes_possible(15)
            ReDim mpls_table(40)
            ' A new lock object per Initialize; router copies made afterwards hold the same
            ' reference and so share the lock.
            Me.PacketQueueLockObj = New Object()
            ReDim Route_Maps(5)
            rtr.Initialize()
            ReDim static_routes(20)
            Me.Switch.Initialize()
            Me.telnet.Initialize()
            ReDim telnet_sessions_active(5)
            ReDim tftp_configs(10)
            Me.TrafficGenerator = New TrafficGenerator()
            ReDim user_database(5)
            ' Each of the 51 pools is initialised so its default_routers and lease arrays exist.
            For temp = 0 To UBound(Me.Dhcp_Pool)
                Me.Dhcp_Pool(temp).Initialize()
            Next temp
            For i = 0 To UBound(Route_Maps)
                Route_Maps(i).Initialize()
            Next
            Me.ip_domain_server = New List(Of IIPAddress)()
            Me.ip_domain_server.Add(New IPv4Address("255.255.255.255"))
            IPv4PrefixLists = New List(Of PrefixFilters.IPv4PrefixList)()
            IPv4PrefixListsDisplaySequenceState = PrefixFilters.SequenceDisplayMode.None
            RouteMaps = New List(Of RouteFilters.RouteMap)()
            Slas = New SortedList(Of Integer, RouteHandling.IProbeOperation)()
            Me.TrackObjects = New SortedList(Of Integer, Monitoring.TrackingObject)
            PendingReachabilityTrackObjects = New SortedList(Of Integer, Monitoring.IpSlaTracker)()
            RouteMapInterfacePlaceholders = New Dictionary(Of String, String)()
            EigrpRouteMapRedistribution = New Dictionary(Of String, EigrpRouting.EigrpFunctions.RedistributionBucket)()
            InterfaceAddressChangedEvents = New List(Of AccessLists.InterfaceAddressEventArgs)()
            InterfaceProtocolChangedEvents = New List(Of AccessLists.InterfaceProtocolStateEventArgs)()
            IPv4LocalPools = New List(Of AddressPools.IPv4AddressPool)()
            BbaGroups = New List(Of PppoeSessions.InterfaceInfo)()
            BbaSessions = New List(Of PppoeSessions.PppoeSession)()
            ' Starts at -999 rather than 0, the same starting value int_type.Initialize gives
            ' ppp_last_message_time.
            last_dupe_ip_error_message = -999
            Snmp = New SnmpConfiguration()
            ' vty login starts enabled, while the other vty fields keep their defaults.
            vty_login_set = True

            ' Each timestamp text is set together with a matching uptime formatter; the text and
            ' the formatter are separate fields, so a change to one must be made to the other as
            ' well.
            ServiceDebugConfiguration = "service timestamps debug uptime"
            ServiceDebugFormat = New Logging.UptimeLogFormat(Me)
            ServiceLogConfiguration = "service timestamps log uptime"
            ServiceLogFormat = New Logging.UptimeLogFormat(Me)
        End Sub
    End Structure

    Structure SwitchStack
        Dim name As String
        Dim status As Boolean ' master or slave
        Dim master_Active As Boolean
        Dim Priority As Integer
        Dim state As Boolean 'started or not
        Dim mac_address As String ' the member's MAC address
    End Structure

    Structure Active_telnet_type
        Dim hostname As String
        Dim number As Short
        Dim ip As String
        Dim source_ip As String  'we need to know where the original telnet to the device was from
        Dim router_num As Short
    End Structure

    Structure Dhcpv6Binding
        Public ipv6_prefix As String
        Public client_address As String
        Public Lease As Integer
        Public client_id As String
        Public host_name As String
        Public valid_lifetime As String
        Public preferred_lifetime As String
        Public server_address As String
        Public outgoing_interface_index As Integer
        Public outgoing_interface_name As String
        Public incoming_interface_index As String
        ''' <summary>
        ''' The leased address; an empty one marks a free slot.
        ''' </summary>
        Public ipv6_address As String
        Public link_local_address As String
        Public pool_member_list_number As String
        Public expiration As Double
        Public sourcedevnum As Integer

        ''' <summary>
        ''' "DUID:IAID" of the client.
        ''' </summary>
        Public Property client_duid As String
            Get
                ' client_duid and client_id are two names for the same stored value.
                Return client_id
            End Get
            Set(ByVal value As String)
                client_id = value
            End Set
        End Property

    End Structure

    Structure DebugRouterEigrp

        ''' <summary>
        ''' debug eigrp packets &lt;Ack | Hello | query | reply | update&gt;
        ''' </summary>
        ''' <remarks></remarks>
        Public mPacketAck As Boolean
        Public mPacketHello As Boolean
        Public mPacketQuery As Boolean
        Public mPacketReply As Boolean
        Public mPacketUpdate As Boolean

        ''' <summary>
        ''' debug eigrp neighbor
        ''' </summary>
        ''' <remarks></remarks>
        Public mNeighbor As Boolean
    End Structure

    Structure Dialer_List_Type
        Dim dialer_number As Short
        Dim Protocol As String      'what protocol is to allowed to pass to this dialer list
        Dim permit_deny As String   'permit or deny the access list
        Dim List As String          'what access list to permit / deny
    End Structure


    Public Structure EigrpIPRoute
        Public mType As String
        Public mNextHop As String
        Public mDelay As Integer
        Public mBandwidth As Integer
        Public mMtu As Integer
        Public mHopCount As Integer
        Public mReliability As Integer
        Public mLoad As Integer
        Public mDestination As String
        Public mDestinationSubnet As String
        Public mDestinationWildcard As String
        Public mOriginatingAS As Integer
        Public mOriginatingRouter As String
        Public mExternalMetric As Integer
        Public mExternalProtocol As String
        Public mLocalViaInterfaces As IList(Of String)
        Public mLocalIsManualSummary As Boolean
        Public mTag As Integer

    End Structure
    Structure EigrpInterfaceCachedData
        Public mInterfaceIPAddress As String
        Public mEigrpNetworkAndMask As String
        Public mEigrpNetworkIndex As Integer
        Public mLastResult As Boolean
        ''' <summary>
        ''' True only if mLastResult has been given a value
        ''' </summary>
        ''' <remarks></remarks>
        Public mEverChecked As Boolean
        Public mAllEigrpNetworks As String

    End Structure

    Structure EigrpInterfaceSummaryType
        Public mNetwork As String
        Public mSubnet As String
        Public mWildcard As String
        Public mAdministrativeDistance As Integer
    End Structure

    Structure EigrpPacket
        Public mSourceIP As String
        Public mOpcode As String
        Public mChecksum As String
        Public mFlag As Integer
        Public mSequence As Integer
        Public mAcknowledge As Integer
        Public mAS As Integer
        Public mParameters As EigrpPacketParameters
        Public mRoutes() As EigrpIPRoute
        Public mRoutesCount As Integer
        Public mIosVersion As String
        Public mEigrpVersion As String
        Public mIP_authentication_keychain As keychain_type
        Public mEigrpIPVersion As Common.ChecksumMode

    End Structure

    ''' <summary>
    ''' Each K value is a Byte, so 0 to 255.
    ''' </summary>
    Public Structure EigrpPacketParameters
        Public mK1 As Byte
        Public mK2 As Byte
        Public mK3 As Byte
        Public mK4 As Byte
        Public mK5 As Byte

        ''' <summary>
        ''' Hold time is in seconds
        ''' </summary>
        ''' <remarks></remarks>
        Public mHoldTime As Integer
    End Structure

    ''' <summary>
    ''' EIGRP stub routing parameters.
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure EigrpStubParameters
        Public mReceiveOnly As Boolean

        ''' <summary>
        ''' Connected and summary routes will be sent by default
        ''' </summary>
        ''' <remarks></remarks>
        Public mConnected As Boolean

        Public mStatic As Boolean
        Public mSummary As Boolean
        Public mRedistributed As Boolean
    End Structure

    ''' <summary>
    ''' mEigrpRoutes starts as Nothing and needs a list assigned before routes are added.
    ''' </summary>
    Public Structure EigrpTopologyTableType
        Public mAS As String
        Public mID As String 'this is the neighbor ID - IP
        Public mEigrpRoutes As List(Of EigrpRoute)
        Public mSequence As Integer

    End Structure

    Public Structure DhcpRelayEntry

        Public xid As Integer
        Public client_udp_time As Integer
        Public client_address As String
        Public interface_number As Integer
        Public sourcedevnum As Integer
        Public source_mac_add As String

    End Structure

    Public Structure DhcpStats
        Public dhcp_secs_timer As Integer
        Public giaddr_timer As Integer
        Public offer_timer As Integer
        Public server_request_timer As Integer
        Public server_ack_timer As Integer
        Public server_renewal_request_timer As Integer
        Public server_renewal_ack_timer As Integer
        Public clients_arping_back_timer As Integer
        Public server_release_timer As Integer
        Public Discovers_Off_Network As Integer
        Public Discovers_Dropped_Function As Integer
        Public Real_Offered As Integer
        Public Acks_Sent As Integer
        Public Releases As Integer

        ''' <summary>
        ''' DHCPDISCOVER received: answered plus dropped.
        ''' </summary>
        Public ReadOnly Property Discovers_Received As Integer
            Get
                ' A derived count, recomputed on each read: 3 off-network plus 2 dropped gives 5.
                Return Discovers_Off_Network + Discovers_Dropped_Function
            End Get
        End Property

        ''' <summary>
        ''' DHCPREQUEST received: each one is acknowledged.
        ''' </summary>
        Public ReadOnly Property Requests_Received As Integer
            Get
                ' Equal to Acks_Sent on every read, so 4 acknowledgements report 4 requests.
                Return Acks_Sent
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Numbered 0 to 6 in the order listed. None and the HSRP/VRRP/GLBP state transitions that
    ''' calculate_vrrp_hsrp_master logs follow from 7.
    ''' </summary>
    Public Enum StateKind
        Solicit = 0
        Advertise = 1
        Request = 2
        Confirm = 3
        Renew = 4
        Rebind = 5
        Reply = 6
        None = 7
        InitToMaster = 8
        InitToBackup = 9
        MasterToBackup = 10
        MasterToInit = 11
        BackupToMaster = 12
        BackupToInit = 13
    End Enum

    ''' <summary>
    ''' Codes start at 1, so 0, the value of an unassigned variable of this type, is none of them.
    ''' </summary>
    Public Enum IsAuthorizedReturnCodes
        SUCCESS = 1
        Invalid_User_Name_Password = 2
        User_Not_Found = 3
        Inactive_Activation_Key = 4
        Activation_Key_Not_Found = 5
        UNSPECIFIED_ERROR = 6

    End Enum

    Public Structure Isdn_Interface_Type
        Dim dialer_group As Short
        Dim dialer_string As String
        Dim dialer_string_in_map As Boolean ' will be true if dialer string is under dialer map else false
        Dim dialer_pool As String
        Dim dialer_remote_name As String
        Dim Switch_Type As String
        Dim SPID1 As String
        Dim SPID2 As String
        Dim load_threshold As load_threshold_type
        Dim success_count As Short
    End Structure
    Public Structure NameAddressPair
        Public Name As String
        Public Address As String
    End Structure
    Public Structure MPLS_TAble_Type
        Dim network As String
        Dim Tag As String 'Also called Outgoing Label.
        Dim Source As String
        Dim sending_ip As String
    End Structure

    Structure Mac_table_type
        Dim vlan As String
        Dim mac_add As String
        Dim [interface] As Short 'in the form of an interface number
        Dim type As String 'this will either be dynamic or static
    End Structure

    Structure NTP_Table_Type
        Dim inside_global As String
        Dim inside_local As String
        Dim outside_local As String
        Dim outside_global As String
        Dim ip_type As String
    End Structure

    ''' <summary>
    ''' Same is 0, so a new ConfigEntry has scope Same until assigned.
    ''' </summary>
    Public Enum ScopeKind
        Same = 0
        Newer = 1
        Older = 2
        ' States of a GLBP forwarder.
        Active = 3
        [Short] = 4
    End Enum

    ''' <summary>
    ''' Neither field is created by the structure itself; Generic.Queue is not synchronised, so
    ''' producers and consumers on different threads need a shared lock such as LockObject.
    ''' </summary>
    Public Structure PacketQueueType
        ''' <summary>
        ''' Packets waiting on this queue.
        ''' </summary>
        Public Packets As Generic.Queue(Of KeyValuePair(Of Integer, packet_type))
        Public LockObject As Object
    End Structure

    ''' <summary>
    ''' Shutdown is 0, so a new interface's port_security_violation_mode is Shutdown until set.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True)> Public Enum PortSecurityViolationEnum
        Protect = 1
        Restrict = 2
        Shutdown = 0 ' shutdown is also default behavior

    End Enum

    Public Structure Route_map_match_type
        Dim ip As String
        Dim ACLnum As String
        ' used for storing match ip, route-source, address, etc...
        Dim number As String
        Dim [interface] As Short
        Dim type As Short
    End Structure

#Region "Socket Ports"
    ''' <summary>
    ''' The ports used for Interprocess Communication
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure SocketIPCPortNumbersType
        ''' <summary>
        ''' Each port is a Short, so values above 32767 cannot be held.
        ''' </summary>
        Public NETSIM_ENGINE As Short
        Public NAVIGATOR As Short
        Public SDM As Short
        Public vpn_client As Short
    End Structure
#End Region

    Structure Spanning_Tree_Type
        Dim Age_Time As Integer
        Dim current_cost As Short
        Dim sending_priority As Integer
        Dim sending_mac As String
        Dim Best_priority As Integer
        Dim Best_mac As String
        Dim transmitting_switch_port_number As Short
        Dim Temporary As Boolean 'this is a temporary path waiting to be deleted
        Dim vlans As String 'all the vlans that the spanning tree works with on this port
        Dim mode As String 'PVST or MST?
        Dim TopologyChange As Boolean
        Dim Root_Bridge_Down As Boolean
    End Structure


    Structure Spanning_Tree_int_Type
        Dim Age_Time As Integer
        Dim Is_Root_Port As Boolean
        Dim is_Designated_port As Boolean  'is this the designated port on the network segment.
        Dim STP_Shutdown As Boolean
        Dim Best_Learned_Cost As Integer ' the best cost learned from the best or designated port of a neighbor
        Dim Best_Learned_Priority As Integer  ' the best priority learned from the best or designated port of a neighbor
        Dim Best_Learned_mac As String ' the best mac learned from the best or designated port of a neighbor
        Dim cost As Short
        Dim neighbor_priority As Integer 'the priority of the neighbor device
        Dim neighbor_mac As String 'the mac address of the directly connected device on the switch's port
        Dim BPDU_Sent_Count As Integer
        Dim BPDU_Recieved_Count As Integer
        Dim STP_Recalculating As Boolean
        Dim STP_Delayed_Timer As Long
        Dim MyPortPriority As Integer
    End Structure

    Structure Telnet_Sessions_Type
        Dim Origin_IP As String 'where the IP is from
        Dim router_num As Integer
        Dim picked_router As Boolean
        Dim picket_Student As Boolean
        Dim Student_Number As Short
        Dim winsock_index As Short
    End Structure

    ''' <summary>
    ''' Members take 0 to 3 in order, so a new packet's TftpType is None.
    ''' </summary>
    Public Enum TftpPacketEnum
        None
        Request
        Reply
        Store
    End Enum

    ''' <summary>
    ''' Explicit codes 0 to 7; NoResult is 0, the value of an unassigned variable of this type.
    ''' </summary>
    Enum UpdaterExitCodes
        NoResult = 0
        UpdateNecessary = 1
        NoUpdateNeeded = 2
        ParamMissing = 3
        ErrorUpdating = 4
        UserWishesToUpdate = 5
        UserWishesToSkipUpdate = 6
        ApplicationRepairNecessary = 7

    End Enum

    ''' <summary>
    ''' Up is 0, so a new GlbpState's Status is Up until assigned.
    ''' </summary>
    Enum TrackStatus
        Up = 0
        Down = 1
        ' A GLBP group whose AVG is this device.
        [Short] = 2
    End Enum

    Public Structure WFQSortingType
        Public packetItem As Integer
        Public packetWeight As Integer
    End Structure

    Structure TrackNumber
        Dim metric As Integer
        Dim counter As Integer
    End Structure


    Structure access_list_remark_type
        Dim acl_number As Short
        Dim Text As String
    End Structure
    Public Structure arp_table_type
        Dim age As Short
        Dim [interface] As String
        Dim interface_name_pretty As String
        Dim ip_Address As String
        Dim mac_address As String
        Dim type As String
        Dim vlan As String
    End Structure


    Structure cdp_neighbors_type
        Dim cdp_packet As cdp_packet_type
        Dim cdp_packet_time As Short
        Dim incoming_interface As String
        Dim incoming_interface_num As Short
        Dim Model As String
        Dim router_num As Single
    End Structure

    Structure cdp_packet_type
        Dim is_cdp_packet As Boolean
        Dim version As String
        Dim hostname As String
        Dim big_text As String
        Dim local_interface As String
        Dim port_id As String
        Dim platform As String
        Dim capability As String
        Dim ip_Address As String
        Dim Device_Num As Single
        Dim NativeVlan As Integer?

    End Structure

    Structure VrrpTrackedObject
        Public InterfaceName As String
        Public TrackNumberText As String
        Public DecrementAmount As Integer
        Public InterfaceIndex As Integer
        Public GroupNumber As Integer
    End Structure

    Structure class_map_bandwidth_type
        Dim Kbps As Integer
        Dim Percent As Short
        Dim kbps_or_percent As String
        Dim llq As Boolean
        Dim burst As Integer
    End Structure


    Structure clock_type
        Dim clock_hour As Short
        Dim clock_minute As Short
        Dim clock_second As Short
        Dim clock_month As String
        Dim clock_day As String
        Dim clock_year As String
        Dim krang_time_at_setting As Short
        Dim clock_is_set As Boolean
    End Structure

    Structure crypto_key_type
        Dim rsa_keys() As rsa_key_type
        Dim rsa_key_count As Short
    End Structure

    Structure crypto_type
        Dim isakmp As isakmp_type
        Dim ipsec As ipsec_type
        Dim maps() As crypto_map_type
        Dim isakmp_enable As Boolean
        Dim num_of_maps As Short
        Dim curr_map_index As Short
        Dim num_of_sa As Short
        Dim sa() As sa_type
        Dim Key As crypto_key_type
    End Structure

    Structure Ipv6RouterAdvertisement
        Public prefix As String
        Public lifetime_preffered As String
        Public lifetime_valid As String
        Public onlink_flag As String
        ''' <summary>
        ''' Prefix length, name server and domain name advertised with the prefix.
        ''' </summary>
        Public prefix_length As String
        Public dns_server As String
        Public domain_name As String
    End Structure

    Public Structure dhcp_excluded_address
        Dim low As String
        Dim high As String
    End Structure

    Structure dhcp_table_type
        Dim ip_add As String  'ip address being given out
        Dim mac_add As String 'mac assigned to give this address to
        Dim expiration As String 'when it expires
        Dim lease As String  'how long it lasted
        Dim list_num As String
        Dim sourcedevnum As Integer
        Dim isStaticBinding As Boolean
        Dim client_id As String
    End Structure

    Structure dialer_map_type
        Dim Allows_broadcasts As Boolean
        Dim ip As String
        Dim RouterName As String
        Dim Speed As String ' 56k or 64k
        Dim number As String
        Dim line As String
    End Structure

    Structure distribute_list_type
        Dim distribute_list_acl As String
        Dim distribute_list_interface As Short
        Dim distribute_list_direction As String
    End Structure

    ''' <summary>
    ''' Members take 0, 1 and 2 in order, so an unassigned value is RTPHeaderCompression, not None.
    ''' </summary>
    Public Enum eHeaderCompression
        RTPHeaderCompression
        TCPHeaderCompression
        None
    End Enum

    Structure Dhcpv6StatelessData
        Public valid_stateless As Boolean
        Public default_domain As String
        Public dns_server As String
        Public domain_name As String
        Public dhcpv6_val As Long
        Public NTP_Server As String
        Public Originator_iaid As String

        ''' <summary>
        ''' Has_DNS, DNS_Servers, DNS_Domains and Request_Timestamp are other names for
        ''' valid_stateless, dns_server, domain_name and dhcpv6_val; default_domain has no alias and
        ''' is separate from domain_name.
        ''' </summary>
        Public Property Has_DNS As Boolean
            Get
                Return valid_stateless
            End Get
            Set(ByVal value As Boolean)
                valid_stateless = value
            End Set
        End Property

        Public Property DNS_Servers As String
            Get
                Return dns_server
            End Get
            Set(ByVal value As String)
                dns_server = value
            End Set
        End Property

        Public Property DNS_Domains As String
            Get
                Return domain_name
            End Get
            Set(ByVal value As String)
                domain_name = value
            End Set
        End Property

        ''' <summary>
        ''' Krang time of the request this data answers.
        ''' </summary>
        Public Property Request_Timestamp As Long
            Get
                Return dhcpv6_val
            End Get
            Set(ByVal value As Long)
                dhcpv6_val = value
            End Set
        End Property
    End Structure

    Public Structure eigrp_authentication_type

        ''' <summary>
        ''' What autonomous system the configuration contained in this structure should be applied to
        ''' </summary>
        ''' <remarks></remarks>
        Public asn As String

        Public addressFamily As Common.ChecksumMode
        ''' <summary>
        ''' Name of the keychain
        ''' </summary>
        Public keychainName As String
        Public hashAlgorithm As String
    End Structure

    Structure etherchannel_packet_type

        Public pagp As pagp_packet_type
        Public lacp As lacp_packet_type
        ''' <summary>
        ''' desirable, auto, active, passive, and others
        ''' </summary>
        ''' <remarks></remarks>
        Public mode As String
        ''' <summary>
        ''' whether PAgP or LACP is used to negotiate a channel.
        ''' </summary>
        ''' <remarks></remarks>
        Public negotiation_protocol As String
        Public device_id As String
        Public gc As String

    End Structure

    Structure etherchannel_properties_type
        Public channel_group_number As Integer
        Public pagp As pagp_type
        Public lacp As lacp_type
        Public mode As String ' on, desirable, auto, active, passive, and others
        Public channel_protocol As String ' pagp | lacp
        Public channel_protocol_show_run As Boolean
        Public gc As String
        Public respond_to_negotiation As Boolean
        Public successful_negotiation As Boolean
        Public negotiation_timeout As Integer
        Public neighbor_device_id As String
        Public port_state As String
    End Structure

    Structure extended_traceroute_type
        Public targetIP As String
        Public sourceip As String
        Public numericDisplay As Boolean
        Public timeoutSeconds As Short
        Public probeCount As Short
        Public minTTL As Short
        Public maxTTL As Short
        Public portNumber As Short
        Public ipHeaderOptions As String
    End Structure

    Structure fair_queue_type
        Dim threshold As Integer
        Dim dynamic_queues As Integer
        Dim reservable_queues As Integer
    End Structure

    Structure frame_map
        Dim Allows_broadcasts As Boolean
        Dim DLCI As String
        Dim encapsulation As String
        Dim ip As String
        Dim type As String ' static | dynamic (inverse)
    End Structure

    Structure hsrp_vrrp_neighbors
        Dim ip As String
        Dim out_int As Short
        Dim priority As String
        Dim groupnum As String
        Dim master_time As Short
        Dim keepalive As Short ' keep alive time in terms of krang ticks
        Dim preempt_enabled As Boolean
        Dim GLBP As GlbpState
        Dim mac As String
        Dim groupip As String
    End Structure

    Structure SubnetFlags
        Public Success_CHAP_QUESTION As Boolean
        Public Success_CHAP_RESPONSE As Boolean
        Public Success_PAP As Boolean
    End Structure

    Structure interface_mls_qos_type
        Dim trust_state As String
        Dim trust_device As String
        Dim trust_mode As String
        Dim cos_override As Boolean
        Dim dscp_mutation_map As String
        Dim qos_mode As String
        Dim default_cos As Short 'default cos when not preconfigured
        Dim trust_flag As Boolean
    End Structure

    Structure interface_summary
        Dim ip As String
        Dim Mask As String
        Dim autoSummary As Boolean
        Dim Protocol As String
        Dim metric As Integer
        Dim Num_Of_Children As Integer
        Dim child_routes() As routing_table_mail_type
        Dim route_properties As routing_table_mail_type
        Dim Enabled As Boolean
        Dim Key As Integer
        Dim AS_Number As Integer
        Dim Isis_level As String
    End Structure

    Structure ipadd_mask_type
        Dim ip_Address As String
        Dim submask As String
        Dim Timer As Short
        Dim updated As Boolean
    End Structure

    Structure ipsec_type
        Dim sa_lifetime As sa_lifetime_type
        Dim num_of_tranform_sets As Short
        Dim transform_sets() As transform_set_type
        Dim profiles As List(Of App.IpsecProfiles.IpsecProfile)
        Dim current_profile As App.IpsecProfiles.IpsecProfile
    End Structure

    Public Structure ipx_routing_table_mail_type
        Dim Admin_Dist As Short
        Dim already_check As Boolean
        Dim age_timer As Short

        Dim Protocol As String
        Dim route As String
        Dim hop_count As Integer
        Dim incoming_interface_number As Short
        Dim next_hop As String
        Dim outgoing_interface As String
        Dim outgoing_interface_ip As String
        Dim outgoing_interface_number As Short
        Dim route_source As String
        Dim route_source_ip As String
    End Structure

    Structure isakmp_key_type
        Dim Key As String
        Dim Address As String
        Dim Mask As String
    End Structure

    Structure isakmp_policy_type
        Dim authentication As String
        Dim group As Short
        Dim Hash As String
        Dim lifetime As Integer
        Dim priority As Short
        Dim encryption As String
    End Structure

    Structure isakmp_type
        Dim Keys() As isakmp_key_type
        Dim policies() As isakmp_policy_type
        Dim num_of_keys As Short
        Dim num_of_policies As Short
        Dim curr_policy_index As Short
    End Structure

    Structure isdn_layer1
        Dim Is_ISDN As Boolean ' true if isdn enabled
        Dim Switch_Type As String 'basic-ni1
        Dim SPID1 As String
        Dim SPID2 As String
        Dim dialer_string As String
        Dim layer3up As Boolean
    End Structure

    Structure isis_neighbor_type
        Dim Area_ID As String
        Dim ip_Address As String
        Dim [interface] As String
        Dim Dead_time As Short
        Dim Uptime As Short
        Dim hostname As String
        Dim keepalive As Short
        Dim Mac As String
        Dim Level As Short
    End Structure

    Public Structure keychain_key_type
        Public keyID As Integer
        Public keyString As String
        Public acceptLifetimeStartTime As DateTime
        Public acceptLifetimeEndTime As DateTime
        Public acceptLifetimeDuration As Integer
        Public sendLifetimeStartTime As DateTime
        Public sendLifetimeEndTime As DateTime
        Public sendLifetimeDuration As Integer
        Public calculatedDuration As Integer
    End Structure

    ''' <summary>
    ''' Keys starts as Nothing and must be sized before keys are stored; keysNumOf and
    ''' currentKeyIndex are separate fields.
    ''' </summary>
    Public Structure keychain_type
        Public keychainName As String
        Public Keys As keychain_key_type()
        Public keysNumOf As Short
        Public currentKeyIndex As Short
    End Structure

    Structure lacp_packet_type
        Dim system_priority As String
        Dim port_priority As String
        Dim standby_interface As Boolean
        Dim portState As String
        Dim stateFlags As String
        Dim portNumber As Integer

    End Structure

    Structure lacp_type
        Dim priority As Long

        ''' <summary>
        ''' Connected to max-bundle 1
        ''' </summary>
        ''' <remarks></remarks>
        Dim standby_port As Boolean

        Dim neighbor_is_standby_port As Boolean

        Dim partnerPortState As String
        Dim partnerStateFlags As String
        Dim partnerPortPriority As Long
        Dim partnerPortNumber As Integer
        Dim partnerSystemPriority As String
    End Structure
    Structure load_threshold_type
        Dim Count As Short
        Dim type As String
    End Structure

    Structure local_user_db_type
        Dim userName As String
        Dim Password As String
        Dim privilege_level As String
    End Structure

    Structure mac_address_table
        Dim mac_address As String
        Dim interface_number As Short
        Dim interface_name_pretty As String
    End Structure

    Structure map_class
        Dim Name As String
        Dim frame_relay_CIR As String
        Dim frame_relay_peak_rate As String
        Dim frame_relay_adaptive_shaping As String
    End Structure

    Structure mst_instance_type
        ' Info on each multiple instance spanning tree
        Dim instance_id As Short
        Dim vlans As String
        Dim STP_Delayed_Timer As Integer
        Dim STP_Recalc_Checked As Boolean
    End Structure

    Public Structure multicast_outgoing_interface_type
        Dim [interface] As Short
        Dim time_added As Integer
        Dim pim_join_timer As Short
    End Structure

    Structure multicast_route_type
        Dim group As String
        Dim incoming_interface As Short
        Dim outgoing_interfaces() As multicast_outgoing_interface_type
        Dim outgoing_interface_count As Short
        Dim expire_timer As Integer
        Dim time_added As Integer
        Dim source_ip As String
    End Structure

    Structure nat_list_type
        Dim pool_name As String
        Dim start_nat_ip As String
        Dim end_nat_ip As String
        Dim Mask As String
    End Structure
    Structure nat_type
        Dim overload As Boolean
        Dim Source As String
        Dim static_ip As String
        Dim static_nat_ip As String
        Dim interface_Num As Short
        Dim List As nat_list_type
        Dim list_num As Short
    End Structure
    Structure pagp_packet_type
        Dim stateFlags As String
        Dim timerFlags As String
    End Structure

    Structure pagp_type
        Dim partnerStateFlags As String
        Dim partnerTimerFlags As String
    End Structure

    Structure parsed_type
        Dim command_not_found As Boolean
        Dim complete_command As Boolean
        Dim error_text As String
        Dim tab_completed As String
        Dim outText As String
        Dim help_question As String
        Dim help_space_question As String
    End Structure

    Structure pc_type
        Dim Use_DHCP As Boolean
        Dim ip_Address As String
        Dim subnet_mask As String
        Dim ipv6_address As String
        Dim ipv6_subnet_mask As String
        Dim Use_DHCPv6 As Boolean
        Dim default_gateway As String
        Dim DHCP_Info As String
        Dim DHCPv6_Info As String
        Dim multicast_streams() As String
        Dim multicast_streams_num_of As Short
        Dim hosts_file_content As String
    End Structure

    Public Structure pim_neighbor_type
        Dim local_Interface_Number As Short
        Dim ip_Address As String
        Dim Uptime As Short
        Dim keepalive As Short ' keep alive time in terms of krang ticks
    End Structure

    Structure pim_rp_type
        Dim [interface] As Short
        Dim scope As Short
        Dim send_rp_group_list As String
    End Structure


    Structure policy_map_class_list_type
        Dim class_map_name As String
        Dim Bandwidth As class_map_bandwidth_type
        Dim strategy As String
        Dim randomDetectDscpBased As Boolean
        Dim ip_precedence As Short
        Dim rtpIPHeaderCompression As Boolean
        Dim tcpIPHeaderCompression As Boolean
        Dim Dscp As String
    End Structure

    Structure policy_map_type
        Dim map_name As String
        Dim class_maps() As policy_map_class_list_type
        Dim num_of_class_maps As Integer
        Dim curr_class_map_index As Integer
    End Structure

    ''' <summary>
    ''' Modeled after the device configuration; an enum limits the allowed values
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum port_channel_load_balance_enum
        ''' <summary>
        ''' Members after src_dst_ip continue by one, so src_dst_mac is 4, src_ip 5 and src_mac 6.
        ''' </summary>
        not_configured = -1 ' if not configured in config.
        dst_ip = 1
        dst_mac = 2
        src_dst_ip = 3
        src_dst_mac
        src_ip
        src_mac
    End Enum

    Public Structure pri_controller_type
        ' controller t1 1/0 framing esf | sf linecode ami | b8zs [timeslots 1-31]
        Dim framing As String
        Dim linecode As String ' ami | b8zs
        Dim timeslots As String
    End Structure

    Structure queue_interface_type
        Dim [interface] As String
        Dim queue_number As Short
    End Structure

    Structure queue_protocol_type
        Dim layer_4 As String
        Dim layer_3 As String
        Dim port_number As Short
        Dim port_description As String
        Dim queue_number As Short
        Dim acl As String
    End Structure

    Structure queue_size_type
        Dim byte_count As Integer
        Dim limit As Integer
        Dim queue_number As Short
    End Structure

    Structure queueing_list_type
        Dim list_number As Short
        Dim queue() As queue_size_type
        Dim Protocol() As queue_protocol_type
        Dim [interface]() As queue_interface_type
        Dim num_of_queues As Short
        Dim num_of_protocols As Short
        Dim num_of_interfaces As Short
        Dim default_queue As Short
        Dim lowest_custom_queue As Short
    End Structure

    Structure queuing_type
        Dim queue_lists() As queueing_list_type
        Dim policy_maps() As policy_map_type
        Dim class_maps() As class_map_type
        Dim num_of_cmaps As Short
        Dim num_of_pmaps As Short
        Dim num_of_qlists As Short
        Dim curr_cmap_index As Short
        Dim curr_pmap_index As Short
    End Structure

    Structure route_map_set_type
        Dim ip As String
        Dim ACLnum As String
        Dim number As String
        Dim type As Short ' | next_hop(type=1)
    End Structure

    Structure router_cdp
        Dim Running As Boolean
        Dim Timer As Integer
        Dim Holdtime As Integer
        Dim ADVERTISE_V2 As Boolean
        Dim inputPacketCount As Integer
        Dim outputPacketCount As Integer

    End Structure

    Structure routing_table_mail_type
        Dim admin_distance As Short
        Dim already_check As Boolean
        Dim age_timer As Short
        Dim AS_Number As Short
        Dim AS_Path As String
        Dim BGP_Stuff As String
        Dim Protocol As String
        Dim [Mask] As String
        Dim metric1 As Integer
        Dim next_hop As String

        Dim IPv6NextHop As String
        Dim incoming_interface_number As Short
        Dim outgoing_interface As String
        Dim outgoing_interface_ip As String
        Dim outgoing_interface_number As Short
        Dim originating_router As Short
        Dim ospf_link_id As String
        Dim rip_v2 As Boolean
        Dim Router_ID As String
        Dim route As String
        ' route addition time, so that we can delete anything older than 180s that isnt static
        Dim time_added As Integer
        Dim Tag As Integer
    End Structure


    Structure rsa_key_type
        Dim rsa_key_usage As rsa_key_usage_enum
        Dim key_data As String
        Dim key_name As String
        Dim time_generated As String
        Dim key_size As Integer
    End Structure

    ''' <summary>
    ''' commands for invoking rsa keys are
    ''' crypto key generate rsa general-keys label key-label [exportable] [modulus modulus-size]
    ''' crypto key generate rsa encryption usage-keys
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum rsa_key_usage_enum
        ''' <summary>
        ''' the default rsa usage
        ''' </summary>
        ''' <remarks></remarks>
        RSA_GENERAL_USE = 0
        ''' <summary>
        ''' Continues from RSA_GENERAL_USE, so RSA_SIGNATURE is 1 and RSA_ENCRYPTION 2.
        ''' </summary>
        RSA_SIGNATURE
        RSA_ENCRYPTION
    End Enum

    Structure sa_lifetime_type
        Dim seconds As Integer
        Dim kilobytes As Integer
    End Structure

    Structure service_policy_type
        Dim input_policy As String
        Dim output_policy As String
    End Structure

    Structure static_routes_type
        Dim network As String
        Dim Subnet As String
        Dim next_hop As String
        Dim admin_distance As String
    End Structure

    Structure switchport_priority_extend_type
        Dim trust As Boolean
        Dim cos As Short
    End Structure

    Structure sys_log_type
        Dim ip_Address() As String
        Dim ip_Address_Count As Integer
        Dim facility As String
        Dim history As String
    End Structure

    Structure tacacs_database
        Dim user As String
        Dim Password As String
        Dim enable_password As String
    End Structure

    Structure tacacs_server_type
        Dim host As String
        Dim Timeout As Short
        Dim Key As String
        Dim single_connection As Boolean
    End Structure

    Structure tftp_type
        Dim Filename As String
        Dim Config As String
    End Structure

    Structure transform_type
        Dim Protocol As String 'ah | esp | ah-esp
        Dim algorithm As String
    End Structure

    Structure user_session_type
        Dim sessionID As Short
        Dim userName As String
    End Structure

    Structure vlan_filter_type
        Dim Vlan_List() As Short
        Dim vlan_count As Short
        Dim access_map As String
    End Structure
    Structure vlan_type
        Dim vlan_number As Short
        Dim vlan_name As String
        Dim vlan_access_map As String
        Dim priority As String
        Dim shutdown As Boolean
    End Structure

    Structure vpn_client_connection_type
        Dim Name As String
        Dim Description As String ' what the connection does
        Dim group_authentication As vpn_group_auth_type
        Dim host As String 'This is a ip address or DNS name
    End Structure

    Structure vpn_group_auth_type
        Dim Name As String
        Dim Password As String
    End Structure

    Structure vrrp_int_tracking_type
        Dim track_interface As String
        Dim track_number As String
        Dim hsrp_group_num As Integer
        Dim track_interface_down As Boolean 'if true it means to dec pri
        Dim last_change As String
        Dim change_count As Integer 'keep count of all the changes
        Dim associated_interface_number As Integer
        Dim fhrp_protocol As String
        Dim vrrp_track_num As String
    End Structure

    ''' <summary>
    ''' Local is 0, so a new AuthenticationSettings reports Local until set.
    ''' </summary>
    Public Enum AuthMethod
        Local = 0
        Remote = 1
        CHAP = 2
        PAP = 3
    End Enum
End Module
End Namespace
