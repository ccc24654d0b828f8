' Models one port on a network device as a WPF ComboBoxItem, identified by rack, slot and port
' numbers where -1 marks an absent level, and shows a caption built from the interface type name
' and those numbers. Each subclass fixes the interface type, sets its Content to that caption and
' adds itself to the parent device's Interfaces collection. ConnectToThisInterface links two
' ports: it builds one connector data object for both ends, assigns it through ActiveConnectorData
' so the previous and new connector are both kept, and queues type-specific setting commands plus
' an add-connector command between two delimiters on the parent device's invoker. Locked and
' Disconnect work on the current connector's ID and HiddenByRevisor flag.
Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Connectors
Imports Selnero.NetworkDesigner.CommandPattern

Namespace NetworkDesigner.Interfaces
    Public Class DeviceInterface
        Inherits System.Windows.Controls.ComboBoxItem
        ''' <summary>
        ''' Rack, slot and port as given to the constructor; -1 means that level is absent, and
        ''' Caption leaves it out.
        ''' </summary>
        Protected m_ParentRack, m_ParentSlot, m_Port As Integer
        Protected m_ParentDevice As Devices.Device
        Protected m_InterfaceType As Interfaces.InterfaceTypes
        ''' <summary>
        ''' Previous and current connector data: the ActiveConnectorData setter moves current into
        ''' old before storing the new value, and ConnectToThisInterface hands both to the
        ''' add-connector command as the before and after states.
        ''' </summary>
        Protected m_OldActiveConnectorData As New ConnectorData
        Protected m_CurrentActiveConnectorData As New ConnectorData
        Public ReadOnly Property Locked() As Boolean
            Get
                ' Locked needs both a positive connector ID and a visible connector, so a
                ' connector hidden by Disconnect unlocks the port even though its ID is kept.
                If m_CurrentActiveConnectorData.ID > 0 And m_CurrentActiveConnectorData.HiddenByRevisor = False Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Only hides the current connector; its ID stays, so assigning it again through
        ''' ActiveConnectorData with True shows it and makes the port Locked again.
        ''' </summary>
        Public Sub Disconnect()
            m_CurrentActiveConnectorData.HiddenByRevisor = True
        End Sub

        ''' <summary>
        ''' Removes this item from its parent's Items when the parent is a ComboBox or a ListBox;
        ''' any other parent, or none, leaves it where it is.
        ''' </summary>
        Public Sub Detach()
            Dim comboParent As System.Windows.Controls.ComboBox = TryCast(Me.Parent, System.Windows.Controls.ComboBox)
            If Not comboParent Is Nothing Then
                comboParent.Items.Remove(Me)
            End If
            Dim listBoxParent As System.Windows.Controls.ListBox = TryCast(Me.Parent, System.Windows.Controls.ListBox)
            If Not listBoxParent Is Nothing Then
                listBoxParent.Items.Remove(Me)
            End If
        End Sub

        ''' <summary>
        ''' The Boolean index is used only by the setter; the getter returns the current connector
        ''' whatever is passed. Example: with A current, setting B makes A the old and B the current
        ''' connector, and passing True also clears HiddenByRevisor on B itself.
        ''' </summary>
        Default Public Property ActiveConnectorData(ByVal _EnableConnector As Boolean) As ConnectorData
            Get
                Return m_CurrentActiveConnectorData
            End Get
            Set(ByVal Value As ConnectorData)
                'He stores the current active connector data to be the old active connector data before changing the current one
                'So later on, based on the new values for both current and old active connector data he decides to generate a "modify connector" command or not
                m_OldActiveConnectorData = m_CurrentActiveConnectorData
                m_CurrentActiveConnectorData = Value
                'This is to make sure that if "This" has a connector and it is hidden we show it (set HiddenByRevisor false)
                If _EnableConnector = True Then
                    m_CurrentActiveConnectorData.HiddenByRevisor = False
                End If
            End Set
        End Property
        ''' <summary>
        ''' True whenever Connector(0) returns an object; Connector returns Nothing when its lookup
        ''' throws, which reads here as not connected.
        ''' </summary>
        Private ReadOnly Property Connected() As Boolean
            Get
                'If connector(0) is available then device is connected 
                'If connector(0) is not available but connector(1) is,  
                '   then it means that the interface is a min-1 of multi-link and it's the master. The slave(s) are connected
                If Connector(0) Is Nothing Then

                    Return False
                Else
                    Return True
                End If
            End Get
        End Property
        Public ReadOnly Property InterfaceType() As String
            Get
                ' Returns the enum name, which is why callers compare against InterfaceTypes
                ' values converted with ToString.
                Return m_InterfaceType.ToString
            End Get
        End Property
        Public ReadOnly Property ParentRack() As Integer
            Get
                Return m_ParentRack
            End Get
        End Property

        Public ReadOnly Property ParentSlot() As Integer
            Get
                Return m_ParentSlot
            End Get
        End Property

        Public ReadOnly Property Port() As Integer
            Get
                Return m_Port
            End Get
        End Property

        Public Sub New()

        End Sub
        Public Sub New(ByVal _ParentDevice As Devices.Device, ByVal _RackNumber As Integer, ByVal _SlotNumber As Integer, ByVal _PortNumber As Integer)
            m_ParentDevice = _ParentDevice
            m_ParentRack = _RackNumber
            m_ParentSlot = _SlotNumber
            m_Port = _PortNumber
        End Sub
        ''' <summary>
        ''' Appends the slot and a slash when the slot is not -1; only FastEthernet on a 2600-series
        ''' device turns a missing slot into "0/". Example: 2600, FastEthernet, rack -1, slot -1,
        ''' port 1 gives "FastEthernet0/1", while any other series gives "FastEthernet1".
        ''' </summary>
        Private Function DetermineSlotPrefix(ByVal _CurrentCaption As String) As String
            Select Case ParentDevice.Series
                Case "2600"
                    Select Case InterfaceType
                        Case InterfaceTypes.FastEthernet.ToString
                            'Ethernet port on a 2600 router always starts with 0
                            If ParentSlot = -1 Then
                                _CurrentCaption = _CurrentCaption + "0/"
                            Else
                                _CurrentCaption = _CurrentCaption & (CStr(ParentSlot) & "/")
                            End If
                        Case Else
                            If ParentSlot <> -1 Then
                                _CurrentCaption = _CurrentCaption & (CStr(ParentSlot) & "/")
                            End If
                    End Select
                Case Else
                    If ParentSlot <> -1 Then
                        _CurrentCaption = _CurrentCaption & (CStr(ParentSlot) & "/")
                    End If
            End Select

            Return _CurrentCaption
        End Function
        ''' <summary>
        ''' Built in order: type name, rack, slot, port, with no separator after the type name.
        ''' Example: Serial with rack -1, slot 0, port 1 gives "Serial0/1"; rack 1, slot 2, port 3
        ''' gives "Serial1/2/3".
        ''' </summary>
        Public ReadOnly Property Caption() As String
            Get
                Dim CurrentCaption As String = InterfaceType
                If ParentRack <> -1 Then
                    CurrentCaption = CurrentCaption & (CStr(ParentRack) & "/")
                End If
                CurrentCaption = DetermineSlotPrefix(CurrentCaption)
                If Port <> -1 Then
                    CurrentCaption = CurrentCaption & CStr(Port)
                End If
                Return CurrentCaption
            End Get
        End Property

        ''' <summary>
        ''' Asks the parent device for this interface's connector list and returns the entry at the
        ''' index; any exception from the lookup or cast goes to Application.HandleException and the
        ''' result is Nothing.
        ''' </summary>
        Public ReadOnly Property Connector(Optional ByVal indexToUse As Integer = 0) As ConnectorData
            Get
                Try
                    Return CType(ParentDevice.GetConnectorData(Me).Item(indexToUse), ConnectorData)
                Catch ex As Exception
                    Application.HandleException(Me, ex)
                    Return Nothing
                End Try
            End Get
        End Property

        Public ReadOnly Property RemoteDevice() As Devices.Device
            Get
                ' Follows connector 0 to the interface it reports at index 2 and returns that
                ' interface's parent device.
                Return Connector(0).InterfaceOnThisNode(2).ParentDevice
            End Get
        End Property

        Public Sub ConnectToThisInterface(ByVal _RemoteInterface As DeviceInterface)
            Dim m_LocalEndPoint As ConnectorData
            Dim invoker As CommandPattern.Invoker = ParentDevice.GetCommandManager
            ' Opens the group of commands for this connection; the matching delimiter at the end
            ' closes it.
            invoker.InsertCommandDelimiter()

            Select Case InterfaceType
                ' BRI: both ends are cast to BriInterface, so the remote port must also be BRI.
                ' Each side's current dialer string, SPIDs and switch type are queued again as a
                ' settings command.
                Case InterfaceTypes.BRI.ToString
                    Dim switchTypeDeletionCommandList As New ArrayList
                    switchTypeDeletionCommandList.Add(Me)
                    switchTypeDeletionCommandList.Add(_RemoteInterface)
                    m_LocalEndPoint = New ISDNConnectorData(switchTypeDeletionCommandList)
                    Dim localInterface As BriInterface = CType(Me, BriInterface)
                    Dim remoteInterface As BriInterface = CType(_RemoteInterface, BriInterface)

                    Dim localSwitchSetCommand As New Command_SetInterfaceISDNSettings(localInterface, localInterface.DialerString, localInterface.SpidOne, localInterface.SpidTwo, localInterface.IsdnSwitchType, False)
                    invoker.InsertCommand(localSwitchSetCommand)

                    Dim remoteSwitchSetCommand As New Command_SetInterfaceISDNSettings(remoteInterface, remoteInterface.DialerString, remoteInterface.SpidOne, remoteInterface.SpidTwo, remoteInterface.IsdnSwitchType, False)
                    invoker.InsertCommand(remoteSwitchSetCommand)

                Case Else
                    ' The connector type is chosen from the local interface only; both interfaces
                    ' are passed to its constructor.
                    Dim multiLinkDeletionCommandList As New ArrayList
                    multiLinkDeletionCommandList.Add(Me)
                    multiLinkDeletionCommandList.Add(_RemoteInterface)

                    Select Case InterfaceType
                        Case InterfaceTypes.Ethernet.ToString, InterfaceTypes.FastEthernet.ToString, InterfaceTypes.GigabitEthernet.ToString
                            m_LocalEndPoint = New EthernetConnectorData(multiLinkDeletionCommandList)
                        Case InterfaceTypes.Console.ToString
                            m_LocalEndPoint = New ConsoleConnectorData(multiLinkDeletionCommandList)
                        Case ConnectorTypes.Serial.ToString
                            m_LocalEndPoint = New SerialConnectorData(multiLinkDeletionCommandList)

                            'This might be the second time when this happens,( the connector is deleted, the interfaces DCE is modified by the user and then another connection is done between
                            'this two ) This might happen in a frame relay scenario when a connector is deleted then reconnected
                            Dim localInterface As SerialInterface = CType(Me, SerialInterface)
                            ' Queues each side's current DCE flag as a command, so the
                            ' connection's command group also carries the DCE state of both serial
                            ' ends.
                            Dim localInterfaceDCECommand As New Command_SetInterfaceDCEState(localInterface, localInterface.DCE, True)
                            invoker.InsertCommand(localInterfaceDCECommand)

                            Dim remoteInterface As SerialInterface = CType(_RemoteInterface, SerialInterface)
                            Dim remoteInterfaceDCECommand As New Command_SetInterfaceDCEState(remoteInterface, remoteInterface.DCE, True)
                            invoker.InsertCommand(remoteInterfaceDCECommand)
                    End Select

            End Select

            'Causes DetectConnectors() routine to recollect connectors after "Undo"
            Me.ActiveConnectorData(False) = m_LocalEndPoint
            ' Both ends receive the same connector object, so a later change through either port's
            ' connector is seen by the other.
            _RemoteInterface.ActiveConnectorData(False) = m_LocalEndPoint

            ' Refresh runs after both ends hold the new connector, so the device redraws with the
            ' link already assigned.
            ParentDevice.RefreshConnections()

            'Create a "modify connector" command
            Dim modifyConnectorCommand As New CommandPattern.Command_AddConnectorForInterfaces(Me, _RemoteInterface, m_OldActiveConnectorData, m_CurrentActiveConnectorData)
            ' The old and current data come from this interface's fields, set by the assignment to
            ' Me above, so the command records the local port's previous connector, not the remote
            ' one's.
            invoker.InsertCommand(modifyConnectorCommand)

            invoker.InsertCommandDelimiter()

        End Sub
        Public ReadOnly Property ParentDevice() As Devices.Device
            Get
                Return m_ParentDevice
            End Get
        End Property


    End Class

    Public Class SerialInterface
        Inherits DeviceInterface
        ''' <summary>
        ''' Holds the serial port's DCE flag; ConnectToThisInterface and ShowDCESettings read it
        ''' through the DCE property.
        ''' </summary>
        Public m_DCE As Boolean = False
        Public Property DCE() As Boolean
            Get
                Return m_DCE
            End Get
            Set(ByVal value As Boolean)
                m_DCE = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves the interface type, Content and device registration unset; only the four-argument
        ''' constructor does those steps.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The base constructor must run first and the type must be set before Caption is read,
        ''' since the caption starts with the type name and uses rack, slot and port; the parent
        ''' device must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal _ParentDevice As Devices.Device, ByVal _RackNumber As Integer, ByVal _SlotNumber As Integer, ByVal _PortNumber As Integer)
            MyBase.New(_ParentDevice, _RackNumber, _SlotNumber, _PortNumber)
            m_InterfaceType = Interfaces.InterfaceTypes.Serial
            Me.Content = Me.Caption
            ParentDevice.Interfaces.Add(Me)
        End Sub
    End Class

    Public Class ConsoleInterface
        Inherits DeviceInterface
        ''' <summary>
        ''' Same construction order as the serial constructor, with the Console type.
        ''' </summary>
        Public Sub New(ByVal _ParentDevice As Devices.Device, ByVal _RackNumber As Integer, ByVal _SlotNumber As Integer, ByVal _PortNumber As Integer)
            MyBase.New(_ParentDevice, _RackNumber, _SlotNumber, _PortNumber)
            m_InterfaceType = Interfaces.InterfaceTypes.Console
            Me.Content = Me.Caption
            ParentDevice.Interfaces.Add(Me)
        End Sub
    End Class

    Public Class EthernetInterface
        Inherits DeviceInterface
        ''' <summary>
        ''' Same order, Ethernet type; the resulting caption starts with "Ethernet".
        ''' </summary>
        Public Sub New(ByVal _ParentDevice As Devices.Device, ByVal _RackNumber As Integer, ByVal _SlotNumber As Integer, ByVal _PortNumber As Integer)
            MyBase.New(_ParentDevice, _RackNumber, _SlotNumber, _PortNumber)
            m_InterfaceType = Interfaces.InterfaceTypes.Ethernet
            Me.Content = Me.Caption
            ParentDevice.Interfaces.Add(Me)
        End Sub
    End Class

    Public Class FastEthernetInterface
        Inherits DeviceInterface
        ''' <summary>
        ''' Same order, FastEthernet type, which also gets the 2600 slot rule in the caption.
        ''' </summary>
        Public Sub New(ByVal _ParentDevice As Devices.Device, ByVal _RackNumber As Integer, ByVal _SlotNumber As Integer, ByVal _PortNumber As Integer)
            MyBase.New(_ParentDevice, _RackNumber, _SlotNumber, _PortNumber)
            m_InterfaceType = Interfaces.InterfaceTypes.FastEthernet
            Me.Content = Me.Caption
            ParentDevice.Interfaces.Add(Me)
        End Sub
    End Class

    Public Class GigabitEthernetInterface
        Inherits DeviceInterface
        ''' <summary>
        ''' Same order, GigabitEthernet type.
        ''' </summary>
        Public Sub New(ByVal _ParentDevice As Devices.Device, ByVal _RackNumber As Integer, ByVal _SlotNumber As Integer, ByVal _PortNumber As Integer)
            MyBase.New(_ParentDevice, _RackNumber, _SlotNumber, _PortNumber)
            m_InterfaceType = Interfaces.InterfaceTypes.GigabitEthernet
            Me.Content = Me.Caption
            ParentDevice.Interfaces.Add(Me)
        End Sub
    End Class

    Public Class BriInterface
        Inherits DeviceInterface
        ''' <summary>
        ''' ISDN settings reapplied by ConnectToThisInterface and listed by ShowISDNSettings.
        ''' </summary>
        Public DialerString, SpidOne, SpidTwo, IsdnSwitchType As String
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal _ParentDevice As Devices.Device, ByVal _RackNumber As Integer, ByVal _SlotNumber As Integer, ByVal _PortNumber As Integer)
            MyBase.New(_ParentDevice, _RackNumber, _SlotNumber, _PortNumber)
            ' Sets the BRI type before Caption so the content starts with "BRI".
            m_InterfaceType = Interfaces.InterfaceTypes.BRI
            Me.Content = Me.Caption
            ParentDevice.Interfaces.Add(Me)
        End Sub

    End Class

End Namespace
