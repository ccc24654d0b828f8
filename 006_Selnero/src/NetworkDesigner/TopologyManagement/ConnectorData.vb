' Models the links between devices in a network topology and the integer IDs they carry. IDManager
' hands out IDs and reuses released ones lowest first; one shared instance numbers every
' ConnectorData. ConnectorData keeps the connected device interfaces, addressed by 1-based node
' numbers. Each two-point subclass constructor sets its type and colour, calls GeneratePaths to
' draw WPF lines and record link commands with the Invoker, and then registers itself with the
' topology; Delete undoes that registration. FrameRelayConnectorData only stores cloud data, and
' all topology lookups go through Node(1), so at least one interface must be present.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Selnero.NetworkDesigner.CommandPattern
Imports Selnero.NetworkDesigner.Connectors
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Interfaces
Imports Selnero.NetworkDesigner.Miscellaneous

Namespace NetworkDesigner.TopologyManagement

    Public Class IDManager
        ''' <summary>
        ''' Released IDs waiting for reuse, kept sorted ascending so index 0 is always the lowest.
        ''' </summary>
        Private m_PoolOfIDs As New ArrayList
        ''' <summary>
        ''' Count of IDs currently handed out, which is also the next fresh ID once the pool is
        ''' empty.
        ''' </summary>
        Private m_NumberOfObjects As Integer = 0
        Private m_NextId As Integer = 0

        ''' <summary>
        ''' Empties the pool and resets the count, so the next GenerateID returns 1.
        ''' </summary>
        Public Sub ClearAllIDs()
            m_PoolOfIDs.Clear()
            m_NumberOfObjects = 0
        End Sub

        Public Function GenerateID() As Integer
            ' Guards against the count having gone negative through more releases than
            ' generations.
            If m_NumberOfObjects < 0 Then
                m_NumberOfObjects = 0
            End If

            m_NumberOfObjects += 1
            ' Trace: generate 1, 2 and 3, then release 2 (count 2, pool [2]). The next call raises
            ' the count to 3 and returns 2 from the pool. The call after that raises it to 4 and
            ' returns 4, so no ID is repeated.
            If m_PoolOfIDs.Count < 1 Then
                ' there are no released IDs
                m_NextId = m_NumberOfObjects
            Else
                ' use one old ID
                m_NextId = m_PoolOfIDs(0)
                m_PoolOfIDs.RemoveAt(0) ' remove the 1st ID from pool
            End If

            Return m_NextId

        End Function

        Public Sub ReleaseID(ByVal _IdToRelease As Integer)
            ' A second release of the same ID is ignored, so it cannot lower the count twice or
            ' sit in the pool twice.
            If Not m_PoolOfIDs.Contains(_IdToRelease) Then
                ' avoid double release
                m_NumberOfObjects -= 1
                m_PoolOfIDs.Add(_IdToRelease)
                m_PoolOfIDs.Sort()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' This class represents a link which connects two or more devices.
    ''' </summary>
    Public Class ConnectorData
        Protected m_ID As Integer
        Protected m_ConnectorType As ConnectorTypes
        Protected m_ListOfInterfaces As New ArrayList    'Represents nodes which are connected by a connector
        ''' <summary>
        ''' Shared across all instances and subclasses, so Ethernet, serial, ISDN and other
        ''' connectors draw from one ID sequence.
        ''' </summary>
        Protected Shared m_connectorDataIDManager As New IDManager
        Protected m_LinkColor As Brush
        Protected m_Reversed As Boolean = False
        Protected m_HiddenByRevisor As Boolean
        Public Property HiddenByRevisor() As Boolean
            Get
                Return m_HiddenByRevisor
            End Get
            Set(ByVal value As Boolean)
                m_HiddenByRevisor = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the only instance of the Invoker class
        ''' </summary>
        Protected Function GetCommandManager() As Invoker
            ' Walks from the first node's device to its topology, then its scroll viewer, and
            ' casts the viewer's parent to nvTabitem to reach its command manager; the cast throws
            ' if that parent is any other type.
            Return CType(Me.Node(1).ParentTopology.ParentScrollViewer.Parent, nvTabitem).m_CommandManager
        End Function

        Public ReadOnly Property ConnectorType() As String
            Get
                Return m_ConnectorType.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Node numbers are 1-based: Node(1) is the device owning the first interface. Node 0, or a
        ''' number above the interface count, throws from ArrayList.
        ''' </summary>
        Default ReadOnly Property Node(ByVal _NodeNumber As Integer) As Device
            Get
                Return CType(Me.Interfaces(_NodeNumber - 1), DeviceInterface).ParentDevice
            End Get
        End Property

        ''' <summary>
        ''' Lists the distinct parent devices in interface order, so two interfaces on the same
        ''' device give a single entry.
        ''' </summary>
        Public ReadOnly Property Devices() As ArrayList
            Get
                Dim listOfDevices As New ArrayList
                Dim item As DeviceInterface
                For Each item In m_ListOfInterfaces
                    If Not listOfDevices.Contains(item.ParentDevice) Then
                        listOfDevices.Add(item.ParentDevice)
                    End If
                Next
                Return listOfDevices
            End Get
        End Property
        Public ReadOnly Property Interfaces() As ArrayList
            Get
                ' Returns the live list itself, so changes made by callers change the connector.
                Return Me.m_ListOfInterfaces
            End Get
        End Property

        ''' <summary>
        ''' The setter overwrites an existing slot, but appends when the slot is out of range.
        ''' Example: on an empty list, setting node 3 adds the value at index 0, so it becomes node
        ''' 1.
        ''' </summary>
        Property InterfaceOnThisNode(ByVal _NodeNumber As Integer) As DeviceInterface
            Get
                Return CType(Me.m_ListOfInterfaces(_NodeNumber - 1), DeviceInterface)
            End Get
            Set(ByVal value As DeviceInterface)
                Try
                    Me.m_ListOfInterfaces(_NodeNumber - 1) = value
                Catch ex As Exception
                    Me.m_ListOfInterfaces.Add(value)
                End Try
            End Set
        End Property

        Public ReadOnly Property ID() As Integer
            Get
                Return Me.m_ID
            End Get
        End Property

        Public Sub New()
            'previous usages of this constructor are risky as they omit to initialize m_ID
        End Sub
        ''' <summary>
        ''' Used when generating a CableConnector_XXX object from a command
        ''' </summary>
        Public Sub New(ByVal _Interfaces As ArrayList)
            ' Takes the next ID from the shared manager. The caller's ArrayList is kept by
            ' reference, not copied.
            m_ID = Me.m_connectorDataIDManager.GenerateID
            m_ListOfInterfaces = _Interfaces
        End Sub

        ''' <summary>
        ''' Returns the Topology object the connector is currently located in
        ''' </summary>
        Public ReadOnly Property ParentTopology() As Topology
            Get
                ' Needs at least one interface, because it is resolved through Node(1).
                Return Me.Node(1).ParentTopology
            End Get
        End Property

    End Class

    ''' <summary>
    ''' This class represents a link which connects only 2 nodes. E.g. an ethernet link connecting 2 devices in the topology.
    ''' </summary>
    Public Class TwoPointConnectorData
        Inherits ConnectorData

        ''' <summary>
        ''' Topology child IDs of the Paths drawn by GeneratePaths; Delete uses them to remove those
        ''' links from the path managers.
        ''' </summary>
        Dim m_ListOfPathIds As New ArrayList

        Public Sub Delete()
            ' Read before the interfaces are disconnected and kept for the final
            ' DeleteConnectorData call.
            Dim cmdLayer As Topology = ParentTopology

            InterfaceOnThisNode(1).DisConnect()
            InterfaceOnThisNode(2).DisConnect()

            Dim ComDeleteCable As New Command_DeleteConnectorForInterfaces(Me.InterfaceOnThisNode(1), Me.InterfaceOnThisNode(2), Me, Me)
            Me.GetCommandManager().InsertCommand(ComDeleteCable)

            ' ConnectorType is a string, so the enum name is compared. The serial case deletes the
            ' grouped SerialLink by its ID through the first device's first path manager only.
            If Me.ConnectorType = ConnectorTypes.Serial.ToString() Then
                Dim pm As PathManager = CType(CType(Me.Devices(0), Device).ListOfPathManagers(0), PathManager)
                pm.DeleteLink(CType(Me, SerialConnectorData).m_SerialLink.ID)
            Else
                ' For other types, every recorded path ID is removed from every path manager of
                ' every connected device.
                For Each dev As Device In Me.Devices()
                    For Each Path As Integer In Me.m_ListOfPathIds
                        For Each pm As PathManager In dev.ListOfPathManagers
                            pm.DeleteLink(Path)
                        Next
                    Next
                Next
            End If


            cmdLayer.DeleteConnectorData(Me)
            cmdLayer = Nothing
        End Sub


        Public Sub New()

        End Sub


        Public Sub New(ByVal _Interfaces As ArrayList)
            MyBase.New(_Interfaces)
        End Sub

        Public Property Reversed() As Boolean
            Get
                Return Me.m_Reversed
            End Get
            Set(ByVal value As Boolean)
                Me.m_Reversed = value
            End Set
        End Property

        ''' <summary>
        ''' With Reversed False the local node is 1 and the remote node is 2; with True the two are
        ''' swapped. RemoteNodeNumber mirrors this.
        ''' </summary>
        Private ReadOnly Property LocalNodeNumber() As Integer
            Get
                Select Case Me.m_Reversed
                    Case False : Return 1
                    Case True : Return 2
                End Select
            End Get
        End Property

        Private ReadOnly Property RemoteNodeNumber() As Integer
            Get
                Select Case Me.m_Reversed
                    Case False : Return 2
                    Case True : Return 1
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Represents the IP address of the CIN’s interface that connects the CIN to this link
        ''' </summary>
        Public ReadOnly Property LocalIpAddress() As String
            Get
                Return Me.InterfaceOnThisNode(Me.LocalNodeNumber).Caption
            End Get
        End Property

        ''' <summary>
        ''' Represents the IP address of the CIN’s interface that connects the CIN to this link
        ''' </summary>
        Public ReadOnly Property LocalInterface() As String
            Get
                ' Returns the same local interface caption as LocalIpAddress.
                Return Me.InterfaceOnThisNode(Me.LocalNodeNumber).Caption
            End Get
        End Property

        ''' <summary>
        ''' Represents the name (and not IP address) of the CoreML device at the other end of this connector
        ''' </summary>
        Public ReadOnly Property RemoteDevice() As String
            Get
                Return Me.InterfaceOnThisNode(Me.RemoteNodeNumber).ParentDevice.Caption
            End Get
        End Property

        ''' <summary>
        ''' Represents the IP address of the CoreML device’s interface that connects the CIN to this link
        ''' </summary>
        Public ReadOnly Property RemoteInterface() As String
            Get
                Return Me.InterfaceOnThisNode(Me.RemoteNodeNumber).Caption
            End Get
        End Property

        ''' <summary>
        ''' Requires two interfaces and needs m_ConnectorType and m_LinkColor set beforehand, since
        ''' both are read here. Node 1 is always the start point, whatever the value of Reversed.
        ''' </summary>
        Protected Sub GeneratePaths()
            Dim LocalNode As Device = New Device
            Dim RemoteNode As Device = New Device
            ' If the device lookup fails, the error is shown and drawing goes on with the blank
            ' placeholder devices created above.
            Try
                LocalNode = Me.InterfaceOnThisNode(1).ParentDevice
                RemoteNode = Me.InterfaceOnThisNode(2).ParentDevice
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try
            ' Serial links draw two paths, and every other type draws one.
            Dim counter As Integer = 1
            If m_ConnectorType = ConnectorTypes.Serial Then
                counter = 2
            End If

            Dim cm As Invoker = Me.GetCommandManager
            Dim PathListSerial As New ArrayList
            ' Ethernet gives one Path and one AddLink command. Serial gives two Paths with one
            ' command each, plus the extra SerialLink command below, so three in all.
            For PathNum As Integer = 1 To counter
                'Create ICommands and Paths
                Dim SimpleP As New Path
                Dim connectorLine As New LineGeometry
                connectorLine.StartPoint = New Point(LocalNode.XPos, LocalNode.YPos)
                connectorLine.EndPoint = New Point(RemoteNode.XPos, RemoteNode.YPos)
                SimpleP.Data = connectorLine
                SimpleP.StrokeThickness = 1.0
                SimpleP.Stroke = Me.m_LinkColor
                ' The topology returns the child's ID, which is kept for Delete and used in the
                ' name, e.g. ID 7 gives "path7".
                Dim _pathID As Integer = Me.ParentTopology.AddChild(SimpleP)
                Me.m_ListOfPathIds.Add(_pathID)
                SimpleP.Name = "path" + _pathID.ToString
                ' Each path is registered on both devices, each pointing at the other end.
                LocalNode.UpdateListOfPathManagers(RemoteNode, SimpleP)
                RemoteNode.UpdateListOfPathManagers(LocalNode, SimpleP)
                If m_ConnectorType = ConnectorTypes.Serial Then
                    PathListSerial.Add(SimpleP)
                End If

                'Create an ICommand for this connection
                Dim ComPairVS As New Command_AddLink(LocalNode, RemoteNode, _pathID, Nothing)
                cm.InsertCommand(ComPairVS)

            Next

            ' Groups the serial paths into one SerialLink; InterfacesList holds the two devices.
            If m_ConnectorType = ConnectorTypes.Serial Then
                Dim InterfacesList As New ArrayList
                InterfacesList.Add(LocalNode)
                InterfacesList.Add(RemoteNode)
                Dim SerialLink As SerialLink = New SerialLink(Me, PathListSerial, InterfacesList)
                ' This branch runs for SerialConnectorData, whose constructor sets the Serial
                ' type, so the cast succeeds there.
                CType(Me, SerialConnectorData).m_SerialLink = SerialLink

                'Update the paths of PathManager objects in both Devices which contain a reference to the newly created link in the PathManager object.
                LocalNode.UpdateListOfPathManagers(RemoteNode, SerialLink)
                RemoteNode.UpdateListOfPathManagers(LocalNode, SerialLink)

                'Create an ICommand for this serial link connection (a serial link may have several paths connected with inbetween device, but we need only one command to create the link).
                Dim ComPairVS As New Command_AddLink(LocalNode, RemoteNode, -1, SerialLink)
                cm.InsertCommand(ComPairVS)
            End If
        End Sub
    End Class

    Public Class ISDNConnectorData
        Inherits TwoPointConnectorData

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Order matters: the base constructor assigns the ID and interfaces, then type and colour
        ''' are set, GeneratePaths reads them, and the connector is registered with the topology
        ''' last. The parameterless constructor does none of this.
        ''' </summary>
        Public Sub New(ByVal _Interfaces As ArrayList)
            MyBase.New(_Interfaces)
            Me.m_ConnectorType = ConnectorTypes.ISDN
            Me.m_LinkColor = Brushes.Red
            Me.GeneratePaths()
            Me.ParentTopology.AddConnectorData(Me)
        End Sub

    End Class

    Public Class EthernetConnectorData
        Inherits TwoPointConnectorData

        ''' <summary>
        ''' Follows the same construction order as ISDN, but with the Ethernet type and a blue line.
        ''' </summary>
        Public Sub New(ByVal _Interfaces As ArrayList)
            MyBase.New(_Interfaces)
            Me.m_ConnectorType = ConnectorTypes.Ethernet
            Me.m_LinkColor = Brushes.Blue
            Me.GeneratePaths()
            Me.ParentTopology.AddConnectorData(Me)
        End Sub

    End Class

    Public Class ConsoleConnectorData
        Inherits TwoPointConnectorData

        ''' <summary>
        ''' Same construction order; the colour is set before the type, and both come before
        ''' GeneratePaths.
        ''' </summary>
        Public Sub New(ByVal _Interfaces As ArrayList)
            MyBase.New(_Interfaces)
            Me.m_LinkColor = Brushes.LightBlue
            Me.m_ConnectorType = ConnectorTypes.Console
            Me.GeneratePaths()
            Me.ParentTopology.AddConnectorData(Me)
        End Sub

    End Class

    Public Class SerialConnectorData
        Inherits TwoPointConnectorData

        ''' <summary>
        ''' Default instance, replaced by the SerialLink built in GeneratePaths.
        ''' </summary>
        Public m_SerialLink As SerialLink = New SerialLink
        ''' <summary>
        ''' Gives the 0-based position of the first interface whose DCE flag is set. Every interface
        ''' must be a SerialInterface, or the loop cast throws. If none is DCE, the getter ends
        ''' without a Return and yields 0.
        ''' </summary>
        Public ReadOnly Property DceIndex() As Integer
            Get
                Dim index As Integer = 0
                For Each IT As SerialInterface In Me.Interfaces
                    If IT.DCE Then
                        Return index
                    End If
                    index += 1
                Next
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal _Interfaces As ArrayList)
            MyBase.New(_Interfaces)
            Me.m_ConnectorType = ConnectorTypes.Serial
            ' Transparent, so the two serial paths are drawn without visible colour.
            Me.m_LinkColor = Brushes.Transparent
            Me.GeneratePaths()
            Me.ParentTopology.AddConnectorData(Me)
        End Sub

    End Class

    Public Class FrameRelayConnectorData
        Inherits ConnectorData

        Private m_CloudID As Integer
        Private m_Caption As String
        Private m_NumOfDevices As String
        Private m_Xpos As String
        Private m_Ypos As String
        Private m_ListOfLines As New ArrayList

        ''' <summary>
        ''' Gets an ID through the base constructor, but unlike the two-point types it draws no
        ''' paths and does not register itself with the topology.
        ''' </summary>
        Public Sub New(ByVal _CloudID As Integer, ByVal _CloudCaption As String, ByVal _XPos As String, ByVal _YPos As String, ByVal _InterfacesOnNodes As ArrayList, ByVal _Lines As ArrayList)
            MyBase.New(_InterfacesOnNodes)
            Me.m_CloudID = _CloudID
            Me.m_Caption = _CloudCaption
            Me.m_ConnectorType = ConnectorTypes.FrameRelay
            ' The count is implicitly converted to a string, e.g. 3 interfaces give "3".
            Me.m_NumOfDevices = _InterfacesOnNodes.Count
            Me.m_Xpos = _XPos
            Me.m_Ypos = _YPos
            Me.m_ListOfInterfaces = _InterfacesOnNodes
            Me.m_ListOfLines = _Lines
            Me.m_LinkColor = Brushes.White
        End Sub

        Public ReadOnly Property CloudID() As Integer
            Get
                Return Me.m_CloudID
            End Get
        End Property

        Public ReadOnly Property XPos() As String
            Get
                Return Me.m_Xpos
            End Get
        End Property

        Public ReadOnly Property YPos() As String
            Get
                Return Me.m_Ypos
            End Get
        End Property

        Public ReadOnly Property NumOfDevices() As String
            Get
                Return Me.m_NumOfDevices
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return Me.m_Caption
            End Get
        End Property

        ''' <summary>
        ''' Lines are 1-based. Unlike InterfaceOnThisNode, the setter does not append, so an
        ''' out-of-range number throws.
        ''' </summary>
        Default Property Line(ByVal _LineNumber As Integer) As String
            Get
                Return CType(Me.m_ListOfLines(_LineNumber - 1), String)
            End Get
            Set(ByVal value As String)
                Me.m_ListOfLines(_LineNumber - 1) = value
            End Set
        End Property

    End Class

End Namespace
