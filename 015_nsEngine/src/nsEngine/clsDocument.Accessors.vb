' Gives outside callers access to the device state held in Router. Most members just pass Router
' to shared helper routines and return their result. A few read Router's interface array directly,
' and two push text into the output and input text boxes. ClearStaticMacAddresses is the only
' member with real logic: it edits rlocal's MAC table in place.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NetSim.Parser
Imports NetSim.IFTrack
Imports ProtoFactory
Imports AodvConst
Imports NetSim.FilePath
Imports System.Windows.Interop
Imports NetSim.clsDataTransfer
Imports VLANClasses.clsVLANPacket
Imports VLANClasses
Imports System.Xml.Serialization
Imports SelneroSerializer
Imports NetSim.clsILM_TunnelMap
Namespace nsEngine
Partial Public Class clsDocument
    Implements Api.IPacketSink
    Implements Api.IInterfaceEvents
    Implements Routing.OutputStream
    Implements AddressPools.IAddressPoolSource
    Implements Api.IInterfaceEvents2
    Implements IOspfProtocolEventHandler
    Implements Logging.ILogEventHandler
    Implements Api.IAccessListEvents
    Implements Api.ICommandEvents
    Implements Notifications.IAaaEvents
    Implements ISetupWizardEventHandler
    Implements App.IpsecProfiles.ICommandHost
    Implements App.IpsecProfiles.ICommandEventSource

    Public txtout As ThreadSafeTextbox

    Public Function GetInterfaceIDFromCryptoMapName(ByVal pName As String) As Integer
        GetInterfaceIDFromCryptoMapName = GetInterfaceIDFromCryptoMapName_v2(Router, pName)
    End Function

    ''' <summary>
    ''' Walks slots 0 to 20 and blanks each STATIC entry, counting it in Moveup. Every other entry
    ''' is copied down by Moveup slots, so kept entries close the gap and keep their order. Example:
    ''' slot 0 STATIC and slot 1 DYNAMIC clears slot 0, sets Moveup to 1, then copies slot 1 into
    ''' slot 0.
    ''' </summary>
    Private Sub ClearStaticMacAddresses()
        Dim Moveup As Integer
        Dim count As Integer
        ' The whole pass, including the count adjustment, is skipped when the table holds no
        ' static entries.
        If GetStaticMacAddressCount(rlocal) > 0 Then
            Moveup = 0
            For count = 0 To 20
                If rlocal.mac_table(count).type = "STATIC" Then
                    rlocal.mac_table(count).interface = 0
                    rlocal.mac_table(count).mac_add = ""
                    rlocal.mac_table(count).type = ""
                    rlocal.mac_table(count).vlan = ""
                    Moveup = Moveup + 1
                Else
                    rlocal.mac_table(count - Moveup) = rlocal.mac_table(count)
                End If
            Next count
            ' Moveup equals the number of STATIC entries cleared, so the entry count drops by
            ' exactly that many.
            rlocal.number_mac_entries = rlocal.number_mac_entries - Moveup
        End If
    End Sub


    Public Sub InitializeRouter_v2()
        Call InitializeRouter(Router)
    End Sub

    Public Sub InitializeSwitch_v2()
        Call Various_Functions.InitializeSwitch(Router)
    End Sub

    Public Sub InitializePC_v2()
        Call InitializePC(Router)

    End Sub

    Friend Function GetRouterType() As [global].router_type
        GetRouterType = Router
    End Function


    Public Function GetRandomInterfaceForMultilink_v2(ByVal multilinkInterfaceID) As Integer
        GetRandomInterfaceForMultilink_v2 = Various_Functions.GetRandomInterfaceForMultilink(Router, multilinkInterfaceID)
    End Function

    Public Function GetInterfaceNumberFromInterfaceName_v2(ByVal theInterfacesName As String) As Integer
        GetInterfaceNumberFromInterfaceName_v2 = Various_Functions.GetInterfaceIndexFromInterfaceName(Router, theInterfacesName)
    End Function


    Public Function GetVlanIntFromVlanNumv2(ByVal vlanname As String) As Integer
        GetVlanIntFromVlanNumv2 = Various_Functions.GetVlanIntFromVlanNum(Router, vlanname)
    End Function

    Public Function GetInterfaceNamePretty(ByVal InterfaceNumber As Integer) As String
        GetInterfaceNamePretty = Router.interface(InterfaceNumber).interface_name_pretty
    End Function

    Public Function GetPortChannelInterface(ByVal InterfaceNumber As Long) As PortChannelInterface
        ' CInt narrows the Long index, so a value outside Integer range raises an overflow before
        ' any array access.
        GetPortChannelInterface = Router.interface(CInt(InterfaceNumber)).portChannel
    End Function

    Friend Function GetEtherchannelSelectInterfaceToSendPacket(ByRef packet As [global].packet_type, ByVal ChannelGroup As Integer) As Integer
        GetEtherchannelSelectInterfaceToSendPacket = Etherchannel.EtherchannelSelectInterfaceToSendPacket(Router, packet, ChannelGroup)
    End Function

    ''' <summary>
    ''' Returns -1 for an empty address or when nothing matches. Otherwise it returns the first
    ''' interface whose address string is exactly equal, with no normalisation of the text.
    ''' </summary>
    Public Function GetInterfaceIDFromIP(ByVal pIPAddress As String) As Integer
        Dim counter As Integer
        GetInterfaceIDFromIP = -1
        If Not IsStringEmpty(pIPAddress) Then
            ' The upper bound is inclusive and covers created interfaces after the physical ones.
            ' With 4 physical and 2 created interfaces, indices 0 through 6 are checked.
            For counter = 0 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Router.interface(counter).ip_Address = pIPAddress Then
                    GetInterfaceIDFromIP = counter
                    Exit Function
                End If
            Next counter
        End If
    End Function
    Public Function IsDeviceSwitchingOnInterface_v2(ByVal pInterfaceID As Integer) As Boolean
        IsDeviceSwitchingOnInterface_v2 = Various_Functions.IsDeviceSwitchingOnInterface(Router, pInterfaceID)
    End Function

    ''' <summary>
    ''' The whole text is replaced and the view always scrolls to the end, unlike UpdateInText,
    ''' which scrolls only when pScollToEnd is True.
    ''' </summary>
    Public Sub UpdateOutText(ByVal outText As String)
        txtout.Text = outText
        txtout.ScrollToEnd()
    End Sub

    Public Sub UpdateInText(ByVal inText As String, Optional ByVal pScollToEnd As Boolean = False)
        txtin.Text = inText
        If pScollToEnd Then
            txtin.ScrollToEnd()
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the overload that takes the router, passing the preempt flag on unchanged.
    ''' </summary>
    Private Sub calculate_vrrp_hsrp_master(ByVal preempt As Boolean)
        calculate_vrrp_hsrp_master(Router, preempt)
    End Sub

End Class
End Namespace
