Imports Selnero.NetworkDesigner.TopologyManagement
Imports System.Windows
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Interfaces
Imports Selnero.NetworkDesigner.Miscellaneous
Imports System.Windows.Controls
Imports Selnero.NetworkDesigner.CommandPattern
Imports System.Windows.Media
Imports System.Windows.Shapes


Namespace NetworkDesigner.Connectors
    ''' <summary>
    ''' Cloud connecting up to eight router nodes in a full mesh. Node numbers run from 1 and map
    ''' onto Interfaces by position, and each node keeps seven DLCI strings, one per other node.
    ''' </summary>
    Public Class Cloud
        Inherits Device
        'Description:   inherits the Device class
        '               Whereas the Device class contains a list of links, a Cloud contains lists of Lines.
        '               This class contains all Cloud attributes and methods

#Region "private variables"

        'Cloud Caption
        Private m_Caption As String

        ''' <summary>
        ''' 56 DLCI slots, eight nodes times seven destinations. Within this class each TextBox is
        ''' used only through its Text, as string storage. Slot Dk is a destination slot, not a node
        ''' number: it means node k when k is below the owning node, and node k+1 otherwise. For R3,
        ''' D1 is R1, D2 is R2 and D3 is R4.
        ''' </summary>
        Private m_DLCI_R1D1 As New TextBox
        Private m_DLCI_R1D2 As New TextBox
        Private m_DLCI_R1D3 As New TextBox
        Private m_DLCI_R1D4 As New TextBox
        Private m_DLCI_R1D5 As New TextBox
        Private m_DLCI_R1D6 As New TextBox
        Private m_DLCI_R1D7 As New TextBox
        Private m_DLCI_R2D1 As New TextBox
        Private m_DLCI_R2D2 As New TextBox
        Private m_DLCI_R2D3 As New TextBox
        Private m_DLCI_R2D4 As New TextBox
        Private m_DLCI_R2D5 As New TextBox
        Private m_DLCI_R2D6 As New TextBox
        Private m_DLCI_R2D7 As New TextBox
        Private m_DLCI_R3D1 As New TextBox
        Private m_DLCI_R3D2 As New TextBox
        Private m_DLCI_R3D3 As New TextBox
        Private m_DLCI_R3D4 As New TextBox
        Private m_DLCI_R3D5 As New TextBox
        Private m_DLCI_R3D6 As New TextBox
        Private m_DLCI_R3D7 As New TextBox
        Private m_DLCI_R4D1 As New TextBox
        Private m_DLCI_R4D2 As New TextBox
        Private m_DLCI_R4D3 As New TextBox
        Private m_DLCI_R4D4 As New TextBox
        Private m_DLCI_R4D5 As New TextBox
        Private m_DLCI_R4D6 As New TextBox
        Private m_DLCI_R4D7 As New TextBox
        Private m_DLCI_R5D1 As New TextBox
        Private m_DLCI_R5D2 As New TextBox
        Private m_DLCI_R5D3 As New TextBox
        Private m_DLCI_R5D4 As New TextBox
        Private m_DLCI_R5D5 As New TextBox
        Private m_DLCI_R5D6 As New TextBox
        Private m_DLCI_R5D7 As New TextBox
        Private m_DLCI_R6D1 As New TextBox
        Private m_DLCI_R6D2 As New TextBox
        Private m_DLCI_R6D3 As New TextBox
        Private m_DLCI_R6D4 As New TextBox
        Private m_DLCI_R6D5 As New TextBox
        Private m_DLCI_R6D6 As New TextBox
        Private m_DLCI_R6D7 As New TextBox
        Private m_DLCI_R7D1 As New TextBox
        Private m_DLCI_R7D2 As New TextBox
        Private m_DLCI_R7D3 As New TextBox
        Private m_DLCI_R7D4 As New TextBox
        Private m_DLCI_R7D5 As New TextBox
        Private m_DLCI_R7D6 As New TextBox
        Private m_DLCI_R7D7 As New TextBox
        Private m_DLCI_R8D1 As New TextBox
        Private m_DLCI_R8D2 As New TextBox
        Private m_DLCI_R8D3 As New TextBox
        Private m_DLCI_R8D4 As New TextBox
        Private m_DLCI_R8D5 As New TextBox
        Private m_DLCI_R8D6 As New TextBox
        Private m_DLCI_R8D7 As New TextBox

#End Region 'private variables

#Region "Constructors"

        'Description:   Public Constructor
        Public Sub New()
            ' This constructor sets no topology, ID, interfaces or context menu. Only the
            ' parameterised constructor registers the cloud and draws its lines.
            MyBase.New()
        End Sub 'New

        'Description:   Public Constructor
        'Parameters:    (between parentheses in code sample above)
        '               _ParentTopology - Reference to the Topology object that is the parent
        '               _Caption - The devices caption that will be shown on the drawing surface (i.e. VP1)
        '               _Coordinates - The coordinates on the drawing surface
        '               _InterfacesOnNodes - List of interfaces this device has that other devices can link to (i.e. FastEthernet0/0)
        '               _Lines - A list of Lines
        Public Sub New(ByVal _ParentTopology As Topology, ByVal _Caption As String, ByVal _Coordinates As Point, ByVal _InterfacesOnNodes As ArrayList, ByVal _Lines As ArrayList)
            'initialize base level variables and settings
            m_ParentTopology = _ParentTopology
            m_DeviceType = DeviceTypes.Cloud
            m_CiscoModel = False
            ' The cloudBrush resource must be a DrawingBrush in the application resources, or this
            ' cast throws.
            m_RectangleForBackground.Fill = CType(Application.Current.Resources("cloudBrush"), DrawingBrush)
            ' The Caption setter also writes the shared frame relay dialog, so building any cloud
            ' overwrites the caption shown there.
            Caption = _Caption
            m_PreviousCaption = _Caption
            SetCoordinates(Me, _Coordinates)
            m_Interfaces = _InterfacesOnNodes
            'set the combobox value in the properties dialog based on the number of interfaces
            With GlobalVariables.FrameRelayConnectionsDialog.cboNumberOfNodes
                If _InterfacesOnNodes.Count > 0 Then
                    'we loaded from a file instead of newly created: set the comboBox value
                    .SelectedIndex = Interfaces.Count - 2
                Else
                    'this is called when the constructor is used to create the device. Set the selected index to 0 so the Dialog starts with 3 nodes whenever it constructs the rows
                    .SelectedIndex = 0
                End If
            End With
            ' Lines must be stored before the connector data is built, because that data reads
            ' them back through the Lines getter. Empty DLCIs come back as "0".
            Me.Lines = _Lines
            'add this device
            m_ID = ParentTopology.AddChild(Me)
            'add my context menu
            GenerateContextMenu()
            'add the connector data
            Dim connectorData As New FrameRelayConnectorData(m_ID, _Caption, CStr(_Coordinates.X), CStr(_Coordinates.Y), _
                                                 _InterfacesOnNodes, Lines)
            ' m_ID comes from AddChild above. It must be assigned before the connector data and
            ' Command_AddDevice, which both use it.
            m_ParentTopology.AddConnectorData(connectorData)
            Dim commandManager As Invoker = GetCommandManager()
            ' The AddDevice command and every AddLink command inserted by ConnectNodes sit between
            ' this delimiter and the one after ConnectNodes.
            commandManager.InsertCommandDelimiter()
            commandManager.InsertCommand(New Command_AddDevice(Me))
            'connect the frame relay nodes
            ConnectNodes()
            commandManager.InsertCommandDelimiter()
            'add myself and my nodes to the top of the drawing surface
            ParentTopology.BringMeToFront(Me)
            For i As Integer = 1 To _InterfacesOnNodes.Count
                ParentTopology.BringMeToFront(Me(i))
            Next
        End Sub 'New

#End Region 'Constructors

#Region "Public properties"

        'Description:   Returns a reference to a node object
        Default Public ReadOnly Property Node(ByVal _NodeNumber As Integer) As Router
            Get
                ' On any failure, for example a node number outside 1 to NumberOfNodes, the
                ' exception goes to HandleException and the property returns Nothing.
                Try
                    Return InterfaceOnNode(_NodeNumber).ParentDevice
                Catch ex As Exception
                    Application.HandleException(Me, ex)
                End Try
            End Get
        End Property 'Node

        'Description:   Returns a reference to the interface this cloud has on Node #(_NodeNumber) 
        Public ReadOnly Property InterfaceOnNode(ByVal _NodeNumber As Integer) As SerialInterface
            Get
                ' Node numbers are 1-based, so node 1 is Interfaces(0). Numbers outside 1 to
                ' Interfaces.Count throw here.
                Return Interfaces(_NodeNumber - 1)
            End Get
        End Property 'InterfaceOnNode

        'Description:   Returns the number of nodes
        Public ReadOnly Property NumberOfNodes() As Integer
            Get
                Return Interfaces.Count
            End Get
        End Property 'NumberOfNodes

        'Description:   Gets/sets the device's caption.
        Public Overrides Property Caption() As String
            Get
                Return m_Caption
            End Get
            Set(ByVal value As String)
                m_Caption = value
                ' The caption is kept in three places: the field, the caption box on the surface
                ' and the shared dialog. All three must be set together.
                m_Captionbox.Text = value
                GlobalVariables.FrameRelayConnectionsDialog.txtCloudCaption.Text = value
            End Set
        End Property 'Caption

#End Region 'Public properties

#Region "Public methods"

        'Description:   this method creates the context menu of the device on the drawing surface
        '               i.e. what the method will do when you right-click on it
        '               this method overrides the device class method, since the clouds context menu varies slightly
        Public Overrides Sub GenerateContextMenu()
            'add the context menu on which drop down properties
            Dim cm As New ContextMenu
            Me.ContextMenu = cm
            'Display a menu item called "Properties"
            Dim mi As New MenuItem
            mi.Header = "Properties"
            AddHandler mi.Click, AddressOf Me.ShowConfigurationDialog
            Me.ContextMenu.Items.Add(mi)
            'Display a menu item for deleting: there are a lot of restrictions, if we are not allowed the method will exit
            AddMenuItemForDeleting()
        End Sub 'GenerateContextMenu

#End Region 'Public methods

#Region "Private methods"

        'Description:   Method for displaying the properties dialog of a device on the canvas
        '               Since this is a context menu item for a device, the object must be type 'device'
        Private Sub ShowConfigurationDialog(ByVal sender As Object, ByVal e As RoutedEventArgs)
            GlobalVariables.FrameRelayConnectionsDialog.Display(Me)
        End Sub 'ShowConfigurationDialog

        'Description:   draws a line between the cloud and each of its nodes
        Private Overloads Sub ConnectNodes()
            ' Only the last node is checked, so the other nodes are assumed to be present when it
            ' is. With no interfaces, the Node lookup fails, the failure is reported, Nothing is
            ' returned and the method exits.
            Dim x As Integer
            'check whether connected
            If Node(NumberOfNodes) Is Nothing Then Exit Sub
            'the clouds are all connected to each other: this is a kind of mesh network
            'so no need to do any checking on how many connections are allowed or whether they are already linked
            For x = 1 To NumberOfNodes
                Dim _Node As Router = Node(x)
                Dim l As New LineGeometry
                l.StartPoint = New Point(XPos, YPos)
                ' Each line runs from the cloud's position straight to the node's position.
                l.EndPoint = New Point(_Node.XPos, _Node.YPos)
                Dim lp As New Path
                lp.Data = l
                lp.StrokeThickness = 1
                lp.Stroke = Brushes.White
                ' The new child ID is used for the path name and for the AddLink command, so undo
                ' can find this line.
                Dim _NewID As Integer = ParentTopology.AddChild(lp)
                lp.Name = "path" + _NewID.ToString
                'update the connection managers of both nodes with this link
                UpdateListOfPathManagers(_Node, lp)
                _Node.UpdateListOfPathManagers(Me, lp)
                'notify the command manager of this change
                Dim c As New Command_AddLink(Me, _Node, _NewID, Nothing)
                GetCommandManager.InsertCommand(c)
            Next
            RefreshConnections()
        End Sub 'ConnectNodes

        'Description:   this function returns the string that will be shows in the 'Lines' combo box for a specific node number (let's say 1 for R1):
        '               0,10,11,12,13,14,15,16
        '               where 0 is the Device itselve
        Private Function ConsolidateLineString(ByVal _CurrentNode As Integer) As String
            ' Builds eight comma-separated fields, one per node position. The node's own position
            ' holds "0" and the seven DLCI slots fill the other positions in order. For R3 with
            ' DLCIs 10 to 16 the result is "10,11,0,12,13,14,15,16".
            Dim _LineString As String = ""
            Dim _ZeroString As String = "0"
            Dim _DLCIString As String
            For i As Integer = 1 To 7
                ' The own-position "0" goes before the DLCI at the same index, which shifts the
                ' remaining DLCIs one field to the right.
                If i = _CurrentNode Then
                    _LineString += _ZeroString
                    If i <= 7 Then _LineString += ","
                End If
                _DLCIString = DLCI(_CurrentNode, i)
                Select Case _DLCIString
                    Case ""
                        ' An empty DLCI is written as "0", so after a round trip through Line an
                        ' empty slot reads back as "0".
                        _LineString += "0"
                    Case Else
                        _LineString += _DLCIString
                End Select
                If i <> 7 Then _LineString += ","
            Next
            ' The loop only reaches 7, so node 8's own-position "0" has to be appended at the end.
            If _CurrentNode = 8 Then _LineString += ",0"
            Return _LineString
        End Function

        'Description:   Returns the VPI seperated by commas for a specific device: 0,10,11,12,13,14,15,16
        '               where 0 is for the device itselve (and is based on the node number _CurrentNode)
        'Parameter:     _CurrentNode - node number used to get the correct VPI for that specific node
        '               For instance, VCI of R1 in its combobox looks as follows: 0,10,11,12,13,14,15,16.
        '               However, this is not saved as an array in the user interface. Instead, there will 
        '               be a variable that keeps track.
        Public Property Line(ByVal _NodeNumber As Integer) As String
            Get
                Return ConsolidateLineString(_NodeNumber)
            End Get
            Set(ByVal value As String)
                ' The value must have at least eight fields, or s(i - 1) throws. The field at the
                ' node's own position is skipped, and the rest fill slots D1 to D7 in order, which
                ' is the inverse of ConsolidateLineString.
                Dim s() As String = Split(value, ",")
                Dim y As Integer = 0
                For i As Integer = 1 To 8
                    If i <> _NodeNumber Then
                        ' y counts only the fields that were not skipped, so it runs from 1 to 7
                        ' whatever the node number.
                        y += 1
                        DLCI(_NodeNumber, y) = s(i - 1)
                    End If
                Next
            End Set
        End Property 'Line


        'Description:   returns an arraylist containing the VPI seperated by commas for each cloud node. 
        'Parameter:     _CurrentNode - node number used to get the correct VPI for that specific node
        '               For instance, VCI of R1 in its combobox looks as follows: 0,10,11,12,13,14,15,16.
        '               However, this is not saved as an array in the user interface. Instead, there will 
        '               be a variable that keeps track.
        Public Property Lines() As ArrayList
            Get
                Dim l As New ArrayList
                ' Always returns eight entries, even when the cloud has fewer nodes. Unused nodes
                ' contribute their stored or "0" fields.
                For i As Integer = 1 To 8 'eight destinations
                    l.Add(Line(i))
                Next
                Return l
            End Get
            Set(ByVal value As ArrayList)
                ' Entry i sets node i. With fewer than eight entries the later nodes keep their
                ' current DLCIs, and entries past the eighth have no storage.
                For i As Integer = 1 To value.Count
                    Line(i) = CStr(value(i - 1))
                Next
            End Set
        End Property 'Lines

        'Description:   Returns a specific DLCI as a string
        'Parameters:    _fromNode - the originating node
        '               _toNode - the destination node
        '               For instance: DLCI(1,3) will show you the DLCI 10 as a string
        '               Although this DLCI is between R1 and R3, only a VCI between R1 and R4 are kept track in combobox
        Public Property DLCI(ByVal _NodeNumber As Integer, ByVal destination As Integer) As String
            Get
                ' The second argument is a destination slot, not a node number. DLCI(3, 3) is R3's
                ' DLCI toward R4.
                Return GetSavedDLCI(_NodeNumber, destination).Text
            End Get
            Set(ByVal value As String)
                GetSavedDLCI(_NodeNumber, destination).Text = value
            End Set
        End Property 'DLCI

#End Region 'Private methods

#Region "Active properties methods"

        'Description:   Manages savings of DLCI values here
        '               There are 56 fields that are saved
        Private Function GetSavedDLCI(ByVal _NodeNumber As Integer, ByVal _Destination As Integer) As TextBox
            ' Valid ranges are node 1 to 8 and destination 1 to 7. Anything else falls through and
            ' returns Nothing, so the DLCI property then fails with a null reference.
            Select Case _NodeNumber
                Case 1
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R1D1
                        Case 2
                            Return m_DLCI_R1D2
                        Case 3
                            Return m_DLCI_R1D3
                        Case 4
                            Return m_DLCI_R1D4
                        Case 5
                            Return m_DLCI_R1D5
                        Case 6
                            Return m_DLCI_R1D6
                        Case 7
                            Return m_DLCI_R1D7
                    End Select
                Case 2
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R2D1
                        Case 2
                            Return m_DLCI_R2D2
                        Case 3
                            Return m_DLCI_R2D3
                        Case 4
                            Return m_DLCI_R2D4
                        Case 5
                            Return m_DLCI_R2D5
                        Case 6
                            Return m_DLCI_R2D6
                        Case 7
                            Return m_DLCI_R2D7
                    End Select
                Case 3
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R3D1
                        Case 2
                            Return m_DLCI_R3D2
                        Case 3
                            Return m_DLCI_R3D3
                        Case 4
                            Return m_DLCI_R3D4
                        Case 5
                            Return m_DLCI_R3D5
                        Case 6
                            Return m_DLCI_R3D6
                        Case 7
                            Return m_DLCI_R3D7
                    End Select
                Case 4
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R4D1
                        Case 2
                            Return m_DLCI_R4D2
                        Case 3
                            Return m_DLCI_R4D3
                        Case 4
                            Return m_DLCI_R4D4
                        Case 5
                            Return m_DLCI_R4D5
                        Case 6
                            Return m_DLCI_R4D6
                        Case 7
                            Return m_DLCI_R4D7
                    End Select
                Case 5
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R5D1
                        Case 2
                            Return m_DLCI_R5D2
                        Case 3
                            Return m_DLCI_R5D3
                        Case 4
                            Return m_DLCI_R5D4
                        Case 5
                            Return m_DLCI_R5D5
                        Case 6
                            Return m_DLCI_R5D6
                        Case 7
                            Return m_DLCI_R5D7
                    End Select
                Case 6
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R6D1
                        Case 2
                            Return m_DLCI_R6D2
                        Case 3
                            Return m_DLCI_R6D3
                        Case 4
                            Return m_DLCI_R6D4
                        Case 5
                            Return m_DLCI_R6D5
                        Case 6
                            Return m_DLCI_R6D6
                        Case 7
                            Return m_DLCI_R6D7
                    End Select
                Case 7
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R7D1
                        Case 2
                            Return m_DLCI_R7D2
                        Case 3
                            Return m_DLCI_R7D3
                        Case 4
                            Return m_DLCI_R7D4
                        Case 5
                            Return m_DLCI_R7D5
                        Case 6
                            Return m_DLCI_R7D6
                        Case 7
                            Return m_DLCI_R7D7
                    End Select
                Case 8
                    Select Case _Destination
                        Case 1
                            Return m_DLCI_R8D1
                        Case 2
                            Return m_DLCI_R8D2
                        Case 3
                            Return m_DLCI_R8D3
                        Case 4
                            Return m_DLCI_R8D4
                        Case 5
                            Return m_DLCI_R8D5
                        Case 6
                            Return m_DLCI_R8D6
                        Case 7
                            Return m_DLCI_R8D7
                    End Select
            End Select
        End Function

#End Region 'Active properties methods

    End Class
End Namespace
