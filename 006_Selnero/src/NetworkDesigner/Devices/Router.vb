Imports System.Windows

Namespace NetworkDesigner.Devices

Public Class Router
    Inherits Device

#Region "Private Data Members"

    Private m_UseSlotNumbersInDCESetup As Boolean = True
    Private SlotSupport As Boolean = False
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Requires all devices and connectors have an InstallDeviceInterface function.
    ''' </summary>
    ''' <param name="_InterfaceType">The type of interface we want to install.</param>
    ''' <param name="_ConfigurationString">This controls how many are installed. Can be a single number or an expression such as 2-3,0/4-5. This command will install interfaces at numbers 2-3 on module 0, and interfaces 4 and 5 on module 0.</param>
    Private Sub InstallRouterInterfaces(ByVal _InterfaceType As Interfaces.InterfaceTypes, ByVal _ConfigurationString As String)
        ' Each comma-separated entry is a count, slot/count or module/slot/count. With the router
        ' defaults (start 0, offset 1), "2" installs ports 0-1 with no slot, "1/2" installs ports
        ' 0-1 in slot 1, and "1/0/2" also sets module 1. An empty entry makes CInt throw.
        Dim rangeArray As Array = Split(_ConfigurationString, ",")
        Dim tempDeviceInterface As Interfaces.DeviceInterface
        Dim upperRange, moduleNumber, slot As Integer
        Dim rangeObjects() As String
        Dim loopIndex As Integer
        Dim currentItem As String

        For Each currentItem In rangeArray
            'Split the range by slot. This determines which slot we will be installing interfaces into.
            rangeObjects = Split(currentItem, "/")
            upperRange = 0
            slot = -1
            moduleNumber = -1
            'The last value represents the port numbers that we want to install.
            upperRange = CInt(rangeObjects(UBound(rangeObjects)))

            If UBound(rangeObjects) > 1 Then
                'The second to last object is always the slot.
                moduleNumber = CInt(rangeObjects(UBound(rangeObjects) - 2))
            End If

            'Install the slot number only if it exists.
            If UBound(rangeObjects) > 0 Then
                slot = CInt(rangeObjects(UBound(rangeObjects) - 1))
            End If

            ' The last part is a count. The loop runs from the start number to count minus offset,
            ' so a count of 0 installs nothing.
            For loopIndex = m_InitialPortNumber To upperRange - m_IndexOffset
                Select Case _InterfaceType
                    Case NetworkDesigner.Interfaces.InterfaceTypes.BRI
                        tempDeviceInterface = New Interfaces.BriInterface(Me, -1, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.FastEthernet
                        Select Case Series
                            Case "2600", "2800"
                                ' 2600 and 2800 FastEthernet ports always get a slot. A bare count
                                ' puts them in slot 0.
                                If slot = -1 Then
                                    slot = 0
                                End If
                        End Select
                        tempDeviceInterface = New Interfaces.FastEthernetInterface(Me, -1, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.Serial
                        Select Case Series
                            Case "2600"
                                '2600 Series devices have one module per slot.
                                If slot <> -1 Then
                                    m_UseSlotNumbersInDCESetup = True
                                End If
                        End Select
                        ' Any slotted serial entry enables slot lookups in SetDCE. Without one,
                        ' DCE entries are matched by port number alone.
                        If slot <> -1 Then
                            SlotSupport = True
                        End If
                        ' Only serial interfaces receive the parsed module. Every other type
                        ' passes -1.
                        tempDeviceInterface = New Interfaces.SerialInterface(Me, moduleNumber, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.GigabitEthernet
                        tempDeviceInterface = New Interfaces.GigabitEthernetInterface(Me, -1, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.Ethernet
                        tempDeviceInterface = New Interfaces.EthernetInterface(Me, -1, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.Console
                        ' Console ports ignore any parsed slot.
                        tempDeviceInterface = New Interfaces.ConsoleInterface(Me, -1, -1, loopIndex)
                End Select
            Next loopIndex
        Next currentItem

    End Sub

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        m_DeviceType = DeviceTypes.Router
        m_CiscoModel = True
        m_InitialPortNumber = 0
        m_IndexOffset = 1
        m_DeviceID = Guid.NewGuid()
    End Sub

    Public Sub New(ByRef _ParentTopology As TopologyManagement.Topology, ByVal _Guid As Guid, ByVal _Caption As String, _
        ByVal _Series As String, ByVal _Model As String, ByVal _Ethernet As String, ByVal _FastEthernet As String, _
        ByVal _GigabitEthernet As String, ByVal _Serial As String, ByVal _BRI As String, ByVal _Console As String, _
        Optional ByVal _DCE As String = "-1", Optional ByVal _XPos As Integer = -1, Optional ByVal _Ypos As Integer = -1)

        ' Me.New sets the router defaults: port numbering from 0 and an offset of 1. Its random
        ' Guid is replaced by _Guid below.
        Me.New()
        ParentTopology = _ParentTopology

        m_Series = _Series
        m_Ethernet = _Ethernet
        m_FastEthernet = _FastEthernet
        m_GigabitEthernet = _GigabitEthernet
        m_Serial = _Serial
        m_Bri = _BRI
        m_Console = _Console
        Caption = _Caption
        m_DeviceID = _Guid
        m_PreviousCaption = _Caption
        m_Model = _Model
        m_Series = _Series

        ' This must come before InstallRouterInterfaces, which may set the flag back to True for
        ' slotted serial entries.
        Select Case Series
            Case "2600"
                'In 2600 series devices the slot number is only applied to the DCE setting if there are more than one module.
                m_UseSlotNumbersInDCESetup = False
        End Select

        SetCoordinates(Me, New Point(_XPos, _Ypos))
        InstallRouterInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.BRI, Bri)
        InstallRouterInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.FastEthernet, _FastEthernet)
        InstallRouterInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.Serial, _Serial)
        InstallRouterInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.Ethernet, _Ethernet)
        InstallRouterInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.GigabitEthernet, _GigabitEthernet)
        InstallRouterInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.Console, _Console)

        ' DCE is applied only after the serial ports exist, because SetDCE finds them by name.
        ' "-1" and "" both mean no DCE ports.
        If _DCE <> CStr(-1) AndAlso _DCE <> "" Then
            SetDCE(_DCE)
        End If

        GenerateContextMenu()
        ' A "generic" series, in any letter case, gets the wireless router icon.
        Select Case _Series.ToLower
            Case "generic"
                m_rectangleForBackground.Fill = CType(Application.Current.Resources("wirelessRouterBrush"), System.Windows.Media.DrawingBrush)
            Case Else
                m_rectangleForBackground.Fill = CType(Application.Current.Resources("routerBrush"), System.Windows.Media.DrawingBrush)
        End Select

        m_ID = m_ParentTopology.AddChild(Me)
        m_txbSeries.Text = "Series: " + Series
        m_txbModel.Text = "Model: " + Model
        m_txbDeviceType.Text = "Device Type: " + DeviceType
        Dim newCommand As New CommandPattern.Command_AddDevice(Me)
        ' The undo command is recorded last, once the device has its topology ID and its ports.
        GetCommandManager().InsertCommand(newCommand)

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property CiscoModel() As Boolean
        Get
            Return m_CiscoModel
        End Get
    End Property

    ''' <summary>
    ''' Lists every DCE serial port as [rack/]slot/port, separated by commas. A port with no slot is
    ''' written with "0/", so a slotless port 1 gives "0/1". The result is Nothing when no port is
    ''' DCE. This is the format SetDCE reads back.
    ''' </summary>
    Public ReadOnly Property DCE() As String
        Get

            Dim requiredObject As Interfaces.DeviceInterface
            Dim requiredSerial As Interfaces.SerialInterface
            Dim dceString As String

            For Each requiredObject In m_Interfaces
                If requiredObject.InterfaceType.ToLower = Connectors.ConnectorTypes.Serial.ToString.ToLower Then
                    requiredSerial = CType(requiredObject, Interfaces.SerialInterface)
                    If requiredSerial.DCE Then
                        With requiredSerial
                            'Add a comma if we already have entries in the string.
                            If dceString <> "" Then
                                dceString &= ","
                            End If
                            If .ParentRack <> -1 Then
                                dceString &= CStr(.ParentRack) & "/"
                            End If
                            If .ParentSlot = -1 Then
                                dceString &= "0/"
                            Else
                                dceString &= CStr(.ParentSlot) & "/"
                            End If
                            dceString &= CStr(.Port)
                        End With
                    End If

                End If
            Next

            Return dceString
        End Get
    End Property

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Marks serial ports as DCE from a comma list of port, slot/port or module/slot/port entries.
    ''' Slot and module are used only when the router has slotted serial ports and slot numbers are
    ''' enabled. Otherwise "0/1" looks up "Serial1". With both enabled, "0/1" looks up "Serial0/1"
    ''' and "1/0/1" looks up "Serial1/0/1".
    ''' </summary>
    Public Sub SetDCE(ByVal _DCEString As String)
        Dim rangeArray As Array = Split(_DCEString, ",")
        Dim lookupString As String
        Dim currentInterface As Interfaces.SerialInterface
        Dim portNumber, slot, moduleNumber As Integer
        Dim rangeObjects() As String
        Dim currentItem As String
        For Each currentItem In rangeArray
            'Split the range by slot. This determines which slot we will be installing interfaces into.
            rangeObjects = Split(currentItem, "/")
            moduleNumber = -1
            slot = -1
            portNumber = -1
            lookupString = NetworkDesigner.Interfaces.InterfaceTypes.Serial.ToString
            'The last value represents the port numbers that we want to install.
            portNumber = CInt(rangeObjects(UBound(rangeObjects)))

            'The second to last object is always the slot.
            'The slot is not needed for a lookup, however. To find a serial interface without a slot, just use a format like Serial0/0.

            If UBound(rangeObjects) > 0 And SlotSupport And m_UseSlotNumbersInDCESetup Then
                ' A module is read only when the entry has exactly three parts.
                If UBound(rangeObjects) = 2 Then
                    moduleNumber = CInt(rangeObjects(UBound(rangeObjects) - 2))
                    lookupString &= CStr(moduleNumber) & "/"
                End If
                slot = CInt(rangeObjects(UBound(rangeObjects) - 1))
                lookupString &= CStr(slot) & "/"
            End If

            lookupString &= CStr(portNumber)
            currentInterface = CType(Me(lookupString), Interfaces.SerialInterface)
            currentInterface.DCE = True
        Next currentItem
    End Sub
#End Region

End Class

End Namespace
