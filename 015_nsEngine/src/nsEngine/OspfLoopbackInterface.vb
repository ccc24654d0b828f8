' Models a loopback interface for the OSPF engine by reusing the shared interface state held by
' OspfBaseInterface and answering the IOspfInterface contract without forming adjacencies, so
' neighbor, packet and timer members return empty values or do nothing. The interface is in the
' loopback state from construction; InterfaceUp binds it to an area database, router ID and
' process, and InterfaceDown moves it to down. Its contribution to routing is GetRouterLinks,
' which advertises the loopback as a single stub network link, while ShowInterface renders the
' detailed or brief text for show commands.
Option Strict Off
Option Explicit On

Imports log4net
Namespace nsEngine
<System.Runtime.InteropServices.ProgIdAttribute("OspfLoopbackInterface_NET.OspfLoopbackInterface")> Friend Class OspfLoopbackInterface
    Inherits OspfBaseInterface
    Implements System.IComparable
    Implements IOspfInterface

    ''' <summary>
    ''' Notified through CostChanged when the configured cost actually changes; it may stay Nothing,
    ''' so its use is guarded.
    ''' </summary>
    Private mCallback As IOspfInterfaceEventHandler
    ''' <summary>
    ''' Debug flags read by InterfaceUp; must be set before InterfaceUp is called.
    ''' </summary>
    Private mDebug As OspfDebug
    Private mOutputStream As Routing.OutputStream

    Private Sub Class_Terminate_Renamed()
        IOspfInterface_Terminate()
    End Sub
    ''' <summary>
    ''' Drops this object's references to the debug settings, output stream and callback before the
    ''' base class releases its own state, so a later cost change no longer reaches the callback.
    ''' </summary>
    Private Sub IOspfInterface_Terminate() Implements IOspfInterface.Terminate
        mDebug = Nothing
        mOutputStream = Nothing
        mCallback = Nothing

        Terminate()
    End Sub

    ''' <summary>
    ''' Calls the base Initialize first and only then sets DefaultPriority and State, so these
    ''' loopback values replace whatever Initialize assigns; the debug settings and output stream
    ''' are also kept in local fields for InterfaceUp.
    ''' </summary>
    Public Sub New(ByVal pName As String, ByVal pVersion As OspfProtocol.eOspfVersion, _
            ByVal pDebugSettings As OspfDebug, ByVal pOutputStream As Routing.OutputStream)
        MyBase.New()

        Initialize(pName, pVersion, pDebugSettings, pOutputStream)
        DefaultPriority = 1
        State = eOspfInterfaceState.emLoopback
        mDebug = pDebugSettings
        mOutputStream = pOutputStream
    End Sub

    Private ReadOnly Property IOspfInterface_Address() As IIPAddress Implements IOspfInterface.Address
        Get
            IOspfInterface_Address = Address
        End Get
    End Property
    Private ReadOnly Property IOspfInterface_AreaID() As Double Implements IOspfInterface.AreaID
        Get
            IOspfInterface_AreaID = AreaID
        End Get
    End Property

    Private Property IOspfInterface_Authentication() As OspfAuthentication Implements IOspfInterface.Authentication
        Get
            IOspfInterface_Authentication = Authentication
        End Get
        Set(ByVal Value As OspfAuthentication)
            Authentication = Value
        End Set
    End Property

    Private Property IOspfInterface_Bandwidth() As Integer Implements IOspfInterface.Bandwidth
        Get
            IOspfInterface_Bandwidth = InterfaceBandwidth
        End Get
        Set(ByVal Value As Integer)
            InterfaceBandwidth = Value
        End Set
    End Property

    Private WriteOnly Property IOspfInterface_Callback() As IOspfInterfaceEventHandler Implements IOspfInterface.Callback
        Set(ByVal Value As IOspfInterfaceEventHandler)
            mCallback = Value
        End Set
    End Property

    Private Property IOspfInterface_HelloInterval() As Integer Implements IOspfInterface.HelloInterval
        Get
            IOspfInterface_HelloInterval = HelloInterval
        End Get
        Set(ByVal Value As Integer)
            HelloInterval = Value
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_Mask() As IIPSubnetMask Implements IOspfInterface.Mask
        Get
            IOspfInterface_Mask = Mask
        End Get
    End Property
    Private ReadOnly Property IOspfInterface_Name() As String Implements IOspfInterface.Name
        Get
            IOspfInterface_Name = Name
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_NeighborCount() As Integer Implements IOspfInterface.NeighborCount
        Get
            'Does not maintain a neighbor list.
            IOspfInterface_NeighborCount = 0
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_Neighbors() As UnorderedList Implements IOspfInterface.Neighbors
        Get
            IOspfInterface_Neighbors = Neighbors
        End Get
    End Property


    Private Property IOspfInterface_ConfiguredCost() As Integer Implements IOspfInterface.ConfiguredCost
        Get
            IOspfInterface_ConfiguredCost = ConfiguredCost
        End Get
        Set(ByVal Value As Integer)

            ' A cost of -1 is taken as 0.
            If Value = -1 Then Value = 0
            ' Only a real change is stored and reported, so setting the current value again, for
            ' example 10 when the cost is already 10, raises no CostChanged; a -1 request on an
            ' interface already at 0 is likewise silent.
            If ConfiguredCost <> Value Then
                ConfiguredCost = Value
                If Not mCallback Is Nothing Then mCallback.CostChanged(Me)
            End If
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_Cost() As Integer Implements IOspfInterface.Cost
        Get
            IOspfInterface_Cost = Me.Cost
        End Get
    End Property


    Private ReadOnly Property IOspfInterface_ProcessID() As Integer Implements IOspfInterface.ProcessID
        Get
            IOspfInterface_ProcessID = ProcessID
        End Get
    End Property

    Private Property IOspfInterface_RouterDeadInterval() As Integer Implements IOspfInterface.RouterDeadInterval
        Get
            IOspfInterface_RouterDeadInterval = RouterDeadInterval
        End Get
        Set(ByVal Value As Integer)
            RouterDeadInterval = Value
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_RouterID() As IPv4Address Implements IOspfInterface.RouterID
        Get
            IOspfInterface_RouterID = RouterID
        End Get
    End Property

    Private Property IOspfInterface_RouterPriority() As Integer Implements IOspfInterface.RouterPriority
        Get
            IOspfInterface_RouterPriority = RouterPriority
        End Get
        Set(ByVal Value As Integer)
            ' -1 is turned into priority 1, the same value the constructor gives DefaultPriority.
            If Value = -1 Then Value = 1
            RouterPriority = Value
        End Set
    End Property

    Private ReadOnly Property IOspfInterface_State() As eOspfInterfaceState Implements IOspfInterface.State
        Get
            IOspfInterface_State = State
        End Get
    End Property

    Private ReadOnly Property IOspfInterface_UniqueID() As IPv4Address Implements IOspfInterface.UniqueID
        Get
            ' Version 2 identifies the interface by its own address; any other version uses the
            ' router ID instead.
            If Version = OspfProtocol.eOspfVersion.Version2 Then
                IOspfInterface_UniqueID = (Address)
            Else
                IOspfInterface_UniqueID = RouterID
            End If

        End Get
    End Property


#Region "IosInterface Overloads"

    ''' <summary>
    ''' Records whether an area command enabled the interface, which ShowInterface reports; the
    ''' process ID is only taken when none is set yet, so a later call with a different process
    ''' leaves the first one in place.
    ''' </summary>
    Private Sub IOspfInterface_ConfigureAreaMask(ByVal pProcessID As Double, ByVal pAreaID As Double, ByVal pValue As Boolean) Implements IOspfInterface.ConfigureAreaMask
        IsAreaMaskConfigured = pValue
        If ProcessID = 0 Then ProcessID = pProcessID
    End Sub

    Protected Overrides ReadOnly Property ConfiguredNetworkType() As String
        Get
            ConfiguredNetworkType = "loopback"
        End Get
    End Property


    Private Property IOspfInterface_IsPassive() As Boolean Implements IOspfInterface.IsPassive
        Get
            Return IsPassive
        End Get
        Set(ByVal Value As Boolean)
            IsPassive = Value
        End Set
    End Property

    Private Property IOspfInterface_LinkLocal() As String Implements IOspfInterface.LinkLocal
        Get
            Return LinkLocal
        End Get
        Set(ByVal Value As String)
            LinkLocal = Value
        End Set
    End Property

    Private Property IOspfInterface_InterfaceID() As Integer Implements IOspfInterface.InterfaceID
        Get
            Return InterfaceID
        End Get
        Set(ByVal Value As Integer)
            InterfaceID = Value
        End Set
    End Property

    Private Function IOspfInterface_FullNeighborsExist() As Boolean Implements IOspfInterface.FullNeighborsExist

    End Function

    Private Sub IOspfInterface_ResetInterface() Implements IOspfInterface.ResetInterface

    End Sub

    Private Function IOspfInterface_IsDesignatedRouter() As Boolean Implements IOspfInterface.IsDesignatedRouter

    End Function


    Private Sub IOspfInterface_ConfigureAddress(ByVal pAddress As IIPAddress, ByVal pMask As IIPSubnetMask) Implements IOspfInterface.ConfigureAddress
        Address = pAddress
        Mask = pMask
    End Sub

#End Region
    Private Function IOspfInterface_ShowInterface(ByVal pProcessID As Double, Optional ByVal pIndention As String = "", Optional ByVal pBrief As Boolean = False) As String Implements IOspfInterface.ShowInterface
        Dim lRet As String

        ' The detailed form is multi-line and laid out differently for version 3, which shows the
        ' link-local address and interface ID, and for other versions, which show the address with
        ' its prefix length.
        If pBrief = False Then
            lRet = Name & " is up, line protocol is up" & vbNewLine

            If Version = OspfProtocol.eOspfVersion.Version3 Then
                lRet = lRet & "  Link Local Address " & LinkLocal & ", Interface ID " & InterfaceID & vbNewLine
                lRet = lRet & "  Area " & AreaID & ", Process " & pProcessID & ", Instance ID 0, Router ID " & RouterID.ToString_Renamed & vbNewLine
                lRet = lRet & "  Network Type LOOPBACK, Cost: " & Cost & vbNewLine
            Else
                lRet = lRet & "  Internet Address " & Me.Address.ToString_Renamed & "/" & Me.Mask.Slash & ", Area " & AreaID & vbNewLine
                lRet = lRet & "  Process ID " & pProcessID & ", Router ID " & RouterID.ToString_Renamed & ", Network Type LOOPBACK, Cost: " & Cost & vbNewLine
            End If

            If IsAreaMaskConfigured Then lRet = lRet & "  Enabled by interface config" & vbNewLine

            lRet = lRet & "  Loopback interface is treated as a stub Host" & vbNewLine
        ElseIf Me.Address.ToString.Contains(":") Then
            lRet = pIndention & FormatString(InterfaceNameToShort(Name), 13, "Left", " ") & FormatString(pProcessID, 6, "Left", " ") & FormatString(AreaID, 16, "Left", " ") & FormatString(InterfaceID, 11, "Left", " ") & FormatString(Cost, 6, "Left", " ") & FormatString("LOOP", 6, "Left", " ") & "0/0" & vbNewLine
        Else
            lRet = pIndention & FormatString(InterfaceNameToShort(Name), 13, "Left", " ") & FormatString(pProcessID, 6, "Left", " ") & FormatString(AreaID, 16, "Left", " ") & FormatString(Me.Address.ToString_Renamed & "/" & Me.Mask.Slash, 19, "Left", " ") & FormatString(Cost, 6, "Left", " ") & FormatString("LOOP", 6, "Left", " ") & "0/0" & vbNewLine
        End If

        IOspfInterface_ShowInterface = lRet
    End Function
    Private Function IOspfInterface_ShowNeighbors(Optional ByVal pIndention As String = "", Optional ByVal pDetail As Boolean = False) As String Implements IOspfInterface.ShowNeighbors
        Return ""
    End Function


    Private Sub IOspfInterface_ProcessPacket(ByVal pPacket As IOspfPacket) Implements IOspfInterface.ProcessPacket

    End Sub

    ''' <summary>
    ''' Only the state changes; the area, router and process bindings set by InterfaceUp are kept.
    ''' </summary>
    Private Sub IOspfInterface_InterfaceDown() Implements IOspfInterface.InterfaceDown
        State = eOspfInterfaceState.emDown
    End Sub
    Private Sub IOspfInterface_InterfaceUp(ByVal pAreaDatabaseProvider As IOspfAreaDBProvider, ByVal pProcessID As Double, ByVal pRouterID As IPv4Address) Implements IOspfInterface.InterfaceUp
        ' Only a down or loopback interface is brought up; in any other state the call is ignored
        ' and the existing area, router and process bindings stay as they were.
        If State = eOspfInterfaceState.emDown Or State = eOspfInterfaceState.emLoopback Then
            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetInterfaceUp((Name)))
            End If

            AreaDatabaseProvider = pAreaDatabaseProvider
            AreaID = pAreaDatabaseProvider.AreaID
            RouterID = pRouterID
            ProcessID = pProcessID
            ' The up state for a loopback is the loopback state itself, so a repeated InterfaceUp
            ' passes the guard again and rebinds to the new area database.
            State = eOspfInterfaceState.emLoopback
        End If
    End Sub

    Private Function IOspfInterface_GetRouterLinks() As UnorderedList Implements IOspfInterface.GetRouterLinks
        'LSA slaps the address in the link data and the mask in the link ID.
        Dim lMask As IIPMask
        Dim lLink As OspfRouterLsaLink

        Dim lSlash As Integer
        Dim lSlashName As String

        If Me.Address.ToString_Renamed.Contains(":") = True Then
            lMask = Me.Mask
            ' Assumes Mask is an IPv6Mask whenever the address text contains a colon; otherwise
            ' this cast throws.
            lSlash = CType(Mask, IPv6Mask).Slash
            lSlashName = lSlash.ToString()
        Else
            lMask = New IPv4Mask(32)
            lSlashName = "32"
        End If

        IOspfInterface_GetRouterLinks = New UnorderedList
        lLink = New OspfRouterLsaLink
        ' The masked address and prefix text become a single stub-network link carrying the
        ' interface cost.
        lLink.Initialize(lMask.GetMaskedAddress(Address), lSlashName, OspfRouterLsa.eOspfRouterLsaType.emStubNetwork, Cost)
        IOspfInterface_GetRouterLinks.Add(lLink)
    End Function
    Private Function IOspfInterface_ShowRunningConfig(Optional ByVal pIndention As String = "") As String Implements IOspfInterface.ShowRunningConfig
        IOspfInterface_ShowRunningConfig = ShowRunningConfig(pIndention)
    End Function

    ''' <summary>
    ''' Orders interfaces by name, case-insensitively, so Loopback1 and loopback1 compare equal;
    ''' pObject must implement IOspfInterface or the assignment raises an invalid cast error.
    ''' </summary>
    Private Function IComparable_CompareTo(ByVal pObject As Object) As Integer Implements System.IComparable.CompareTo
        Dim lTarget As IOspfInterface

        lTarget = pObject

        IComparable_CompareTo = StrComp(Name, lTarget.Name, CompareMethod.Text)


    End Function


    Private Sub MyBase_HelloTimerTick() Handles MyBase.HelloTimerTick
        'not used
    End Sub

    Private Sub MyBase_SendPacket(ByVal pPacket As IOspfPacket) Handles MyBase.SendPacket
        'not used
    End Sub
End Class


End Namespace
