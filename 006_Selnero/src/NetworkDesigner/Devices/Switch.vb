' Builds a switch-type device, which also covers series "IP Phone" and models whose name contains
' "Stack", from comma- and slash-separated port strings. The constructor picks the brush, stores
' the raw strings, and calls InstallSwitchInterfaces once per interface type, or once per stack
' member on 3750 models. It then registers with the topology and records an add-device command.
' InstallSwitchInterfaces picks a first port number per type and model, then reads each entry as
' an optional module and slot followed by a port count.
Imports System.Windows

Namespace NetworkDesigner.Devices

Public Class [Switch]
    Inherits Device

#Region "Constructors"

    Public Sub New(ByRef _ParentTopology As TopologyManagement.Topology, ByVal _Guid As Guid, ByVal _Caption As String, ByVal _Series As String, ByVal _Model As String, ByVal _Ethernet As String, _
                   ByVal _FastEthernet As String, ByVal _GigabitEthernet As String, ByVal _Console As String, Optional ByVal _XPos As Integer = -1, Optional ByVal _Ypos As Integer = -1)

        ParentTopology = _ParentTopology
        m_DeviceType = DeviceTypes.Switch
        m_CiscoModel = True
        ' Spaces are stripped from the series before comparing, so "IP Phone" and "IPPhone" both
        ' get the phone brush, and this check wins over a model containing "Stack".
        If Replace(_Series, " ", "") = Replace("IP Phone", " ", "") Then
            m_rectangleForBackground.Fill = CType(Application.Current.Resources("phoneBrush"), System.Windows.Media.DrawingBrush)
        ElseIf _Model.Contains("Stack") Then
            m_rectangleForBackground.Fill = CType(Application.Current.Resources("switchStackBrush"), System.Windows.Media.DrawingBrush)
        Else
            m_rectangleForBackground.Fill = CType(Application.Current.Resources("switchBrush"), System.Windows.Media.DrawingBrush)
        End If

        ' Switch ports start at 1, where the Router constructor uses 0; InstallSwitchInterfaces
        ' reads m_InitialPortNumber when choosing the first port.
        m_InitialPortNumber = 1
        m_IndexOffset = 0
        Caption = _Caption
        m_PreviousCaption = _Caption
        m_DeviceID = _Guid
        m_Model = _Model
        m_Series = _Series
        m_Ethernet = _Ethernet
        m_FastEthernet = _FastEthernet
        m_GigabitEthernet = _GigabitEthernet
        SetCoordinates(Me, New Point(_XPos, _Ypos))
        ' On 3750 models each comma-separated entry describes one stack member, so the lists are
        ' matched by position: FastEthernet entry i is installed, then Ethernet and
        ' GigabitEthernet entry i if those lists are that long. Ethernet or GigabitEthernet
        ' entries beyond the FastEthernet count are never installed.
        If m_Model.Contains("3750") Then
            Dim rawFastEthernetInterfaces As String() = Split(m_FastEthernet, ",")
            Dim rawGigabitEthernetInterfaces As String() = Split(m_GigabitEthernet, ",")
            Dim rawEthernetInterfaces As String() = Split(m_Ethernet, ",")
            For loopIndex As Integer = 0 To rawFastEthernetInterfaces.Length - 1
                InstallSwitchInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.FastEthernet, rawFastEthernetInterfaces(loopIndex))
                If loopIndex < rawEthernetInterfaces.Length Then
                    InstallSwitchInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.Ethernet, rawEthernetInterfaces(loopIndex))
                End If
                If loopIndex < rawGigabitEthernetInterfaces.Length Then
                    InstallSwitchInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.GigabitEthernet, rawGigabitEthernetInterfaces(loopIndex))
                End If
            Next
        Else
            InstallSwitchInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.FastEthernet, _FastEthernet)
            InstallSwitchInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.Ethernet, _Ethernet)
            InstallSwitchInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.GigabitEthernet, _GigabitEthernet)
        End If

        ' The console string is installed the same way for every model, and its ports start at 0
        ' because no start index is set for consoles.
        InstallSwitchInterfaces(NetworkDesigner.Interfaces.InterfaceTypes.Console, _Console)
        GenerateContextMenu()
        ' AddChild runs only after all interfaces and the context menu exist, and its return value
        ' becomes the device ID.
        m_ID = m_ParentTopology.AddChild(Me)
        m_txbSeries.Text = "Series: " + Series
        m_txbModel.Text = "Model: " + Model
        m_txbDeviceType.Text = "DeviceType: " + DeviceType
        Dim newCommand As New CommandPattern.Command_AddDevice(Me)
        GetCommandManager().InsertCommand(newCommand)
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Overload for switch installation. Installs switches into slot 0.
    ''' </summary>
    ''' <param name="_InterfaceType">This is the type of interface that we want to install, for example FastEthernet.</param>
    ''' <param name="_ConfigurationString">This can be a single number or an expression such as 1-3,5-6. By default it will install into slot 0 if the string is a single number.
    ''' If the string contains ranges, then one could specify interfaces in slot 0 by setting it to 1-3,0/4-5.</param>
    Private Sub InstallSwitchInterfaces(ByVal _InterfaceType As Interfaces.InterfaceTypes, ByVal _ConfigurationString As String)
        ' startIndex stays 0 unless one of the type, model or series cases below raises it. In
        ' each entry the last segment is a port count, not a port number, and it sets the loop
        ' length.
        Dim startIndex As Integer
        Dim rangeArray As Array = Split(_ConfigurationString, ",")
        Dim lastIndex, upperRange, moduleNumber As Integer
        Dim rangeObjects() As String
        Dim slot As Integer
        Dim currentItem As String
        Dim loopIndex As Integer
        slot = 0

        Select Case _InterfaceType
            Case NetworkDesigner.Interfaces.InterfaceTypes.FastEthernet
                Select Case Model
                    Case "1912"
                        ' A 1912 numbers its FastEthernet ports from 26, so a count of 2 yields
                        ' ports 26 and 27.
                        startIndex = 26
                    Case Else
                        startIndex = m_InitialPortNumber
                End Select
            ' Ethernet and GigabitEthernet keep start 0 except for model 7961 and for series 2900,
            ' 3500 or 3700, which use m_InitialPortNumber.
            Case NetworkDesigner.Interfaces.InterfaceTypes.Ethernet
                Select Case Model
                    Case "7961"
                        startIndex = m_InitialPortNumber
                End Select
            Case NetworkDesigner.Interfaces.InterfaceTypes.GigabitEthernet
                Select Case Series
                    Case "2900", "3500", "3700"
                        startIndex = m_InitialPortNumber
                End Select
        End Select

        ' A plain number takes the Else branch with slot 0 and module -1. Anything else, including
        ' a comma list of plain counts such as "24,24", is parsed entry by entry, and an entry
        ' without a slash leaves slot at -1 except on the 3700 series.
        If Not IsNumeric(_ConfigurationString) Then
            For Each currentItem In rangeArray
                'Split the range by slot. This determines which slot we will be installing interfaces into.
                rangeObjects = Split(currentItem, "/")
                upperRange = 0
                slot = -1
                moduleNumber = -1
                'The last value represents the port numbers that we want to install.
                upperRange = CInt(rangeObjects(UBound(rangeObjects)))

                ' With three segments, as in "1/0/24", the result is module 1, slot 0 and 24
                ' ports.
                If UBound(rangeObjects) > 1 Then
                    'The second to last object is always the slot.
                    moduleNumber = CInt(rangeObjects(UBound(rangeObjects) - 2))
                End If

                If UBound(rangeObjects) > 0 Then
                    slot = CInt(rangeObjects(UBound(rangeObjects) - 1))
                End If

                'There is an assumption that a 3700 series switch will not have a range of slots.
                If Series = "3700" Then
                    ' On the 3700 series a two-segment entry such as "2/24" becomes module 2, slot
                    ' 0.
                    moduleNumber = slot
                    slot = 0
                End If

                ' Example: FastEthernet "0/4" on an ordinary model gives startIndex 1 and
                ' lastIndex 4, so ports 1 to 4 in slot 0. A count of 0 makes lastIndex smaller
                ' than startIndex and installs nothing.
                lastIndex = startIndex + upperRange - 1
                For loopIndex = startIndex To lastIndex
                    Select Case _InterfaceType
                        Case NetworkDesigner.Interfaces.InterfaceTypes.FastEthernet
                            Select Case Series
                                Case "3700"
                                    If slot = -1 Then slot = 0
                            End Select
                            Dim tempInterface As New Interfaces.FastEthernetInterface(Me, moduleNumber, slot, loopIndex)
                        Case NetworkDesigner.Interfaces.InterfaceTypes.GigabitEthernet
                            Select Case Series
                                Case "3700"
                                    If slot = -1 Then slot = 0
                            End Select
                            Dim tempInterface As New Interfaces.GigabitEthernetInterface(Me, moduleNumber, slot, loopIndex)
                        Case NetworkDesigner.Interfaces.InterfaceTypes.Ethernet
                            Dim tempInterface As New Interfaces.EthernetInterface(Me, -1, slot, loopIndex)
                        Case NetworkDesigner.Interfaces.InterfaceTypes.Console
                            Dim tempInterface As New Interfaces.ConsoleInterface(Me, -1, -1, loopIndex)
                    End Select
                Next loopIndex
            Next currentItem
        Else
            'Since the input is a number, install that number.
            upperRange = CInt(_ConfigurationString)
            ' Example: "24" for FastEthernet on a model other than 1912 installs ports 1 to 24 in
            ' slot 0.
            lastIndex = startIndex + upperRange - 1
            For loopIndex = startIndex To lastIndex
                Select Case _InterfaceType
                    Case NetworkDesigner.Interfaces.InterfaceTypes.FastEthernet
                        Dim tempInterface As New Interfaces.FastEthernetInterface(Me, -1, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.GigabitEthernet
                        Dim tempInterface As New Interfaces.GigabitEthernetInterface(Me, -1, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.Ethernet
                        Dim tempInterface As New Interfaces.EthernetInterface(Me, -1, slot, loopIndex)
                    Case NetworkDesigner.Interfaces.InterfaceTypes.Console
                        Dim tempInterface As New Interfaces.ConsoleInterface(Me, -1, -1, loopIndex)
                End Select
            Next loopIndex
        End If
    End Sub

    ''' <summary>
    ''' This version is opposite of the other because the rule is to not specify slots when there is only one slot.
    ''' </summary>
    ''' <param name="_InterfaceType"></param>
    ''' <param name="_NumberOfPorts"></param>
    Private Sub InstallSwitchInterfaces(ByVal _InterfaceType As Interfaces.InterfaceTypes, ByVal _NumberOfPorts As Integer)
        ' CStr of an Integer always passes IsNumeric, so this overload always takes the numeric
        ' branch with slot 0 and module -1. A zero or negative count installs nothing.
        InstallSwitchInterfaces(_InterfaceType, CStr(_NumberOfPorts))
    End Sub

#End Region

End Class

End Namespace
