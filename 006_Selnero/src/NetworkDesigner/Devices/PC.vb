' Builds a PC device on the topology canvas: the constructor sets its type, brush, caption and
' model, creates its Ethernet ports and one console port, registers with the parent topology and
' then records an add-device command. The four service flags are set once here and are exposed
' only through read-only properties.
Imports System.Windows
Imports Selnero.NetworkDesigner.CommandPattern
Namespace NetworkDesigner.Devices

Public Class PC
    Inherits Device

#Region "Private Data Members"
    Private m_TrafficGenerator As Boolean
    Private m_TftpServer As Boolean
    Private m_AaaServer As Boolean
    Private m_VpnClient As Boolean

#End Region

#Region "Properties"
    Public ReadOnly Property IsTrafficGenerator() As Boolean
        Get
            Return m_TrafficGenerator
        End Get
    End Property

    Public ReadOnly Property IsTftpServer() As Boolean
        Get
            Return m_TftpServer
        End Get
    End Property
    Public ReadOnly Property IsAaaServer() As Boolean
        Get
            Return m_AaaServer
        End Get
    End Property

    Public ReadOnly Property IsVpnClient() As Boolean
        Get
            Return m_VpnClient
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByRef _ParentTopology As TopologyManagement.Topology, ByVal _Guid As Guid, ByVal _Caption As String, _
                   ByVal _Model As String, ByVal _NumberOfEthernet As String, ByVal _TrafficGenerator As Boolean, _
                   ByVal _TftpServer As Boolean, ByVal _AaaServer As Boolean, ByVal _VpnClient As Boolean, Optional ByVal _XPos As Integer = -1, Optional ByVal _Ypos As Integer = -1)
        ParentTopology = _ParentTopology
        m_DeviceType = DeviceTypes.PC
        m_CiscoModel = False
        m_rectangleForBackground.Fill = CType(Application.Current.Resources("pcBrush"), System.Windows.Media.DrawingBrush)
        Caption = _Caption
        m_PreviousCaption = _Caption
        m_DeviceID = _Guid
        m_Model = _Model
        SetCoordinates(Me, New Point(_XPos, _Ypos))
        m_Ethernet = _NumberOfEthernet
        Dim ethernetConsole As Interfaces.ConsoleInterface
        Dim loopIndex As Integer
        Dim tempEthernet As Interfaces.EthernetInterface

        ' The count arrives as a string and ports are numbered from zero, so "2" creates Ethernet
        ' ports 0 and 1, "0" creates none, and text that CInt cannot convert throws before the
        ' device is registered.
        For loopIndex = 1 To CInt(_NumberOfEthernet)
            tempEthernet = New Interfaces.EthernetInterface(Me, -1, -1, loopIndex - 1)
        Next loopIndex

        ' Every PC gets exactly one console interface, numbered 0, whatever the Ethernet count.
        ethernetConsole = New Interfaces.ConsoleInterface(Me, -1, -1, 0)

        GenerateContextMenu()
        m_ID = m_ParentTopology.AddChild(Me)
        m_txbModel.Text = "Model: " + _Model
        m_txbDeviceType.Text = "Device Type: " + DeviceType
        m_TrafficGenerator = _TrafficGenerator
        m_AaaServer = _AaaServer
        m_VpnClient = _VpnClient
        m_TftpServer = _TftpServer

        ' The add-device command is inserted last, after AddChild has assigned the ID and all
        ' ports exist.
        GetCommandManager().InsertCommand(New Command_AddDevice(Me))
    End Sub

#End Region

End Class

End Namespace
