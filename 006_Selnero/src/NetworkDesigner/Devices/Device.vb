' Draws one network device on a topology canvas and keeps its links, hover details and undo
' history in step with the user's actions. The visual is a DockPanel holding two parts: a stack
' with a 65×31 icon rectangle over an editable caption, and a canvas with a statistics expander
' that is filled and shown on mouse enter and hidden on mouse leave. Position lives in the
' Canvas.Left/Top attached properties behind XPos/YPos. A move raises Moved, which refreshes every
' PathManager (one per remote device) and notifies the parent topology. Deleting records undo
' commands in the owning tab's Invoker, hides the device, removes its paths and connector data,
' and finally asks the topology to drop the child. Most members reach through ParentTopology, so
' it must be assigned before the device is moved, deleted, hovered or given a context menu.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Shapes
Imports Selnero.NetworkDesigner.CommandPattern
Imports Selnero.NetworkDesigner.Connectors
Imports Selnero.NetworkDesigner.Interfaces
Imports Selnero.NetworkDesigner.Miscellaneous
Imports Selnero.NetworkDesigner.TopologyManagement

Namespace NetworkDesigner.Devices
    Partial Public Class Device
        Inherits DockPanel

#Region "Declarations"
        ''' <summary>
        ''' Integer identity passed to the topology and to Callback (DeviceSelected,
        ''' ConfigureDevice, DeleteChild, DeleteFrameRelayConnector); it is separate from the Guid
        ''' in m_DeviceID.
        ''' </summary>
        Protected m_ID As Integer
        Protected m_DeviceType As DeviceTypes
        ' This is the collection of the Device's interfaces. 
        Protected m_Interfaces As ArrayList = New ArrayList
        ''' <summary>
        ''' Every Device built adds this dictionary to the application's merged dictionaries again,
        ''' so the number of merged copies grows with the number of devices created.
        ''' </summary>
        Protected m_CiscoDictionary As ResourceDictionary = New ResourceDictionary
        Protected m_ParentTopology As TopologyManagement.Topology
        Protected m_Model As String
        Protected m_Series As String
        Protected m_InitialPortNumber As Integer
        Protected m_IndexOffset As Integer
        ''' <summary>
        ''' WithEvents lets the Handles clause wire PreviewKeyDown; LostFocus is wired separately
        ''' with AddHandler in the constructor.
        ''' </summary>
        Protected WithEvents m_Captionbox As TextBox = New TextBox
        'Used when determing if we should use the {Type}Cisco images or just {Type}s
        Protected m_CiscoModel As Boolean = False
        Protected m_InterfaceCaptionPrefix As String = ""
        Protected m_RectangleForBackground As Shapes.Rectangle = New Shapes.Rectangle
        ''' <summary>
        ''' Last position Move compared against; Moved is raised only when the canvas position
        ''' differs from this point.
        ''' </summary>
        Protected m_PreviousCoordinates As Point = New Point
        'This will store the caption before the user started editing it.
        Protected m_PreviousCaption As String = -1
        ''' <summary>
        ''' Holds PathManager objects, each grouping all links between this device and one remote
        ''' device; filled by UpdateListOfPathManagers and emptied entry by entry through
        ''' DeletePathManager.
        ''' </summary>
        Protected m_ListOfPathManagers As ArrayList = New ArrayList
        ''' <summary>
        ''' May be Nothing; when set, it is told this device's m_ID each time IsSelected changes
        ''' from False to True.
        ''' </summary>
        Public Callback As IDeviceCallback
        Protected m_DeviceID As Guid
        'Events
        Public Event Moved()
        Public Event Deleted()
        Public Event SwitchToDevice(ByVal DeviceID As Integer)
#End Region

#Region "Properties"
        ''' <summary>
        ''' Horizontal inset used by LeftAndTopPerimeterForAxis; RightAndBottomPerimeterForAxis uses
        ''' the same 15 as a literal.
        ''' </summary>
        Private Const xPadding As Integer = 15
        Private Const yPadding As Integer = 10
        ''' <summary>
        ''' Shared by all devices: the auto-placement cursor that SetCoordinates reads and advances
        ''' when a coordinate of -1 is passed.
        ''' </summary>
        Private Shared m_InitialXPos As Integer
        Private Shared m_InitialYPos As Integer
        ''' <summary>
        ''' Copied from the icon rectangle's height, so connection lines anchor to the icon and
        ''' ignore the caption below it.
        ''' </summary>
        Private m_HeightForLines As Integer
        Protected m_Ethernet As String
        Protected m_FastEthernet As String
        Protected m_GigabitEthernet As String
        Protected m_Console As String
        Protected m_Bri As String
        Protected m_Serial As String
        ''' <summary>
        ''' Lives inside its own Canvas, so it can show beyond the device's measured size without
        ''' changing the device's layout.
        ''' </summary>
        Dim m_DeviceStatistics As New Expander
        Dim m_grpDisconnectedLocalInterfaces As New GroupBox
        Dim m_lstDisconnectedLocalInterfaces As New ListBox
        Dim m_grpConnectedLocalInterfaces As New GroupBox
        Dim m_lsvConnectedLocalInterfaces As New ListView
        Dim m_gvcLocalConnectedInterface As New GridViewColumn
        Dim m_gvcRemoteConnectedDevice As New GridViewColumn
        Dim m_gvcRemoteConnectedInterface As New GridViewColumn
        Dim m_gvConnections As New GridView
        Protected m_txbDeviceType As New TextBlock
        Protected m_txbModel As New TextBlock
        Protected m_txbSeries As New TextBlock
        ''' <summary>
        ''' Backing value for IsSelected; assigning this directly skips the Callback notification
        ''' and the effect clearing that the IsSelected setter performs.
        ''' </summary>
        Public Property m_IsSelected As Boolean
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Builds the visual tree in a fixed order: the icon/caption stack first, then the canvas
        ''' that hosts the statistics expander. Only the layout and handlers are set here; ID, type,
        ''' topology and position are supplied later by other members.
        ''' </summary>
        Public Sub New()

            'Instantiate the CiscoIcon.xaml which contains all the resources needed for the GUI
            m_CiscoDictionary.Source = New Uri("/NetworkDesigner;component/Resources/Dictionaries/CiscoIcons.xaml", UriKind.RelativeOrAbsolute)
            ' Merging makes the icon resources resolvable application-wide for this and later
            ' devices.
            Application.Current.Resources.MergedDictionaries.Add(m_CiscoDictionary)

            'The Device's width and length needs to share the same dimensions as the RectangleForBackground
            Me.Width = Double.NaN
            ' NaN means auto size, so the panel takes the size of its content rather than a fixed
            ' box.
            Me.Height = Double.NaN

            'We are using a transparent background   
            Me.Background = Brushes.Transparent

            'Give the Rectangle we set aside for the Device dimensions
            m_RectangleForBackground.Height = 31
            ' With a height of 31, MidpointOnYForLines returns YPos + 15.5 and BottomEnd returns
            ' YPos + 31.
            m_HeightForLines = m_RectangleForBackground.Height
            m_RectangleForBackground.Width = 65

            'Set up our Caption box
            With m_Captionbox
                .MinWidth = 20
                .Background = Brushes.Orange
                .TextAlignment = TextAlignment.Center
                ' Returns are accepted by the TextBox, but the PreviewKeyDown handler swallows
                ' Enter, so only wrapping can break a caption into lines.
                .AcceptsReturn = True
                .IsUndoEnabled = True
                .TextWrapping = TextWrapping.Wrap
            End With
            'Handlers
            AddHandler m_Captionbox.LostFocus, AddressOf LogChangeInCaption

            ' The rectangle sits above the caption. The LostFocus handler added just before this
            ' records each finished caption edit as an undoable command.
            Dim StackPanelForTextAndBack As New StackPanel
            With StackPanelForTextAndBack
                .Children.Add(m_RectangleForBackground)
                .Children.Add(m_Captionbox)
            End With
            Me.Children.Add(StackPanelForTextAndBack)
            'Set up the Expander control that will host the expanded information.
            Dim DeviceStatisticsCanvas As New Canvas
            Dim MarginForExpander As New Thickness
            ' This Thickness is applied as the expander's Padding rather than its Margin, with
            ' extra room on the right.
            With MarginForExpander
                .Bottom = 1
                .Left = 1
                .Right = 6
                .Top = 1
            End With
            With m_DeviceStatistics
                .HorizontalAlignment = HorizontalAlignment.Left
                .VerticalAlignment = VerticalAlignment.Top
                .ExpandDirection = ExpandDirection.Down
                .Padding = MarginForExpander
                .Background = Brushes.Khaki
                .BorderBrush = Brushes.Black
                .Header = "Device Statistics"
            End With

            'We actually want to expand beyond the Device's real estate so that the right end 
            'of the control doesnt feel obscured as the user wants to see the list of interfaces
            'being displayed. It's just more intuitive that way.
            'Sets up all GUI components and add handler within the ExpandedDevice
            Dim ExpandedDevice As New StackPanel
            With m_txbDeviceType
                .FontWeight = FontWeights.Bold
            End With

            With m_lstDisconnectedLocalInterfaces
                .Background = Brushes.Goldenrod
            End With

            With m_grpDisconnectedLocalInterfaces
                .Header = "Disconnected Interfaces"
                ' The GroupBox shows the disconnected-interface list that
                ' PopulateInterfacesInPreparationForDeviceStatistics refills on each mouse enter.
                .Content = m_lstDisconnectedLocalInterfaces
            End With

            With m_lsvConnectedLocalInterfaces
                .Background = Brushes.Goldenrod
            End With
            With m_grpConnectedLocalInterfaces
                .Header = "Connected Interfaces"
                .Content = m_lsvConnectedLocalInterfaces
            End With

            'Setup Gridview for Connectors
            m_gvcLocalConnectedInterface.DisplayMemberBinding = New Binding("LocalInterface")
            ' The three bindings read LocalInterface, RemoteDevice and RemoteInterface from each
            ' connector-data item placed in the connected-interfaces ListView.
            m_gvcRemoteConnectedDevice.DisplayMemberBinding = New Binding("RemoteDevice")
            m_gvcRemoteConnectedInterface.DisplayMemberBinding = New Binding("RemoteInterface")
            m_gvcLocalConnectedInterface.Header = "Local Interface"
            m_gvcRemoteConnectedDevice.Header = "Remote Device"
            m_gvcRemoteConnectedInterface.Header = "Remote Interface"
            ' This GridView is attached as the ListView's View only when at least one connection
            ' exists; otherwise the list shows a plain placeholder string.
            With m_gvConnections.Columns
                .Add(m_gvcLocalConnectedInterface)
                .Add(m_gvcRemoteConnectedDevice)
                .Add(m_gvcRemoteConnectedInterface)
            End With

            'Begin assembly and presentation 
            With ExpandedDevice.Children
                .Add(m_txbDeviceType)
                .Add(m_txbModel)
                .Add(m_txbSeries)
                .Add(m_grpDisconnectedLocalInterfaces)
                .Add(m_grpConnectedLocalInterfaces)
            End With
            'populate interfaces expander area
            m_DeviceStatistics.Content = ExpandedDevice
            'Hide this information from the user until the mouse enters the device
            m_DeviceStatistics.Visibility = Visibility.Hidden

            'Handlers
            AddHandler m_DeviceStatistics.PreviewMouseDoubleClick, AddressOf ChangeTheExpander

            ' A Canvas does not size itself to its children, so the expander can grow downward and
            ' rightward past the device's own area.
            DeviceStatisticsCanvas.Children.Add(m_DeviceStatistics)

            'This line adds the DeviceStatisticsCanvas to the main device's collection of children
            Me.Children.Add(DeviceStatisticsCanvas)

            AddHandler Me.MouseDown, AddressOf Device_MouseDown
        End Sub

#End Region

#Region "Properties"
        Public Property DeviceGuid() As Guid
            Get
                Return m_DeviceID
            End Get
            Set(ByVal value As Guid)
                m_DeviceID = value
            End Set
        End Property

        ''' <summary>
        ''' The right edge comes from the caption's width, not the icon's. If the caption has not
        ''' been laid out yet (ActualWidth 0), a layout pass is forced first. Example: XPos 100 and
        ''' caption width 70 give 170.
        ''' </summary>
        Public ReadOnly Property RightEnd() As Double
            Get
                If m_Captionbox.ActualWidth = 0 Then
                    m_Captionbox.UpdateLayout()
                End If
                Return XPos + m_Captionbox.ActualWidth
            End Get
        End Property

        ''' <summary>
        ''' Uses the icon height, not the caption. Example: YPos 40 gives 40 + 31 = 71.
        ''' </summary>
        Public ReadOnly Property BottomEnd() As Double
            Get
                Return YPos + m_HeightForLines
            End Get
        End Property

        ''' <summary>
        ''' Horizontal centre of the caption. Example: XPos 100 and caption width 64 give 132.
        ''' </summary>
        Public ReadOnly Property MidpointOnX() As Double
            Get
                If m_Captionbox.ActualWidth = 0 Then
                    m_Captionbox.UpdateLayout()
                End If
                Return XPos + m_Captionbox.ActualWidth / 2
            End Get
        End Property

        ''' <summary>
        ''' Vertical centre of the icon rectangle. Example: YPos 40 gives 55.5.
        ''' </summary>
        Public ReadOnly Property MidpointOnYForLines() As Double
            Get
                Return YPos + m_HeightForLines / 2
            End Get
        End Property

        Protected Property PreviousCoordinates() As Point
            Get
                Return m_PreviousCoordinates
            End Get
            Set(ByVal value As Point)
                m_PreviousCoordinates = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list itself, so callers that add or remove items change the device's
        ''' interfaces directly.
        ''' </summary>
        Public ReadOnly Property Interfaces() As ArrayList
            Get
                Return m_Interfaces
            End Get
        End Property

        ''' <summary>
        ''' Name of the DeviceTypes enum value; other members compare it with
        ''' DeviceTypes.Cloud.ToString to treat clouds differently.
        ''' </summary>
        Public ReadOnly Property DeviceType() As String
            Get
                Return m_DeviceType.ToString
            End Get
        End Property

        ''' <summary>
        ''' Top-left corner of an inner box inset 15 right and 5 down. Example: XPos 100 and YPos 40
        ''' give (115, 45).
        ''' </summary>
        Public ReadOnly Property LeftAndTopPerimeterForAxis() As Point
            Get
                Dim Perimeter As New Point(XPos + xPadding, YPos + 5.0)
                Return Perimeter
            End Get
        End Property

        ''' <summary>
        ''' True when the device is at or past the left or top edge, or exactly on the right or
        ''' bottom limit. Both the right and bottom tests use equality, so a position past those
        ''' limits returns False. ParentTopology must be set.
        ''' </summary>
        Public ReadOnly Property CurrentlyLocatedOnThePerimeter() As Boolean
            Get
                If XPos <= 0 Or XPos = m_ParentTopology.ActualWidth Then
                    Return True
                End If
                If YPos <= 0 Or YPos = m_ParentTopology.ActualHeight - Me.Height Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Bottom-right corner of the same inner box. Example: RightEnd 170 and BottomEnd 71 give
        ''' (155, 66).
        ''' </summary>
        Public ReadOnly Property RightAndBottomPerimeterForAxis() As Point
            Get
                Dim Perimeter As New Point(RightEnd - 15, BottomEnd - 5)
                Return Perimeter
            End Get
        End Property

        Public ReadOnly Property ID() As Integer
            Get
                Return m_ID
            End Get
        End Property

        Public ReadOnly Property ListOfPathManagers() As ArrayList
            Get
                Return m_ListOfPathManagers
            End Get
        End Property

        Public ReadOnly Property HeightForLines() As Integer
            Get
                Return m_HeightForLines
            End Get
        End Property

        ''' <summary>
        ''' Only changes of value act. False to True notifies Callback when it is set. True to False
        ''' removes the glow effect. Reassigning the same value just stores it. The softer glow for
        ''' a selected device is applied in Device_MouseLeave.
        ''' </summary>
        Public Property IsSelected() As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(ByVal value As Boolean)
                If value <> m_IsSelected AndAlso value <> False Then
                    If Callback IsNot Nothing Then
                        Callback.DeviceSelected(m_ID)
                    End If
                ElseIf value <> m_IsSelected Then
                    Me.Effect = Nothing
                End If
                m_IsSelected = value
            End Set
        End Property

        Public ReadOnly Property Ethernet() As String
            Get
                Return m_Ethernet
            End Get
        End Property

        Public ReadOnly Property FastEthernet() As String
            Get
                Return m_FastEthernet
            End Get
        End Property

        Public ReadOnly Property GigabitEthernet() As String
            Get
                Return m_GigabitEthernet
            End Get
        End Property

        Public ReadOnly Property Bri() As String
            Get
                Return m_Bri
            End Get
        End Property

        Public ReadOnly Property Serial() As String
            Get
                Return m_Serial
            End Get
        End Property

        Public ReadOnly Property Console() As String
            Get
                Return m_Console
            End Get
        End Property

        Protected ReadOnly Property InterfaceCaptionPrefix() As String
            Get
                Return m_InterfaceCaptionPrefix
            End Get
        End Property

        Public ReadOnly Property Model() As String
            Get
                Return m_Model
            End Get
        End Property

        Public ReadOnly Property Series() As String
            Get
                Return m_Series
            End Get
        End Property

        ''' <summary>
        ''' Returns the icon rectangle's size set in the constructor: 65 wide, and 31 high for
        ''' InnerHeight.
        ''' </summary>
        Public ReadOnly Property InnerWidth() As Double
            Get
                Return m_RectangleForBackground.Width
            End Get
        End Property

        Public ReadOnly Property InnerHeight() As Double
            Get
                Return m_RectangleForBackground.Height
            End Get
        End Property
#End Region

#Region "Methods"

#Region "Set Coordinates"

        ''' <summary>
        ''' Shared placement cursor, read and advanced only by SetCoordinates.
        ''' </summary>
        Protected Shared Property InitialXPos() As Integer
            Get
                Return m_InitialXPos
            End Get
            Set(ByVal value As Integer)
                m_InitialXPos = value
            End Set
        End Property

        Protected Shared Property InitialYPos() As Integer
            Get
                Return m_InitialYPos
            End Get
            Set(ByVal value As Integer)
                m_InitialYPos = value
            End Set
        End Property

        ''' <summary>
        ''' A value of -1 in either coordinate selects auto-placement from the shared cursor;
        ''' otherwise both coordinates are applied as given and the cursor is left alone.
        ''' Auto-placement also resets PreviousCoordinates, so the next Move only raises Moved after
        ''' a real change.
        ''' </summary>
        Public Shared Sub SetCoordinates(ByRef _SampleDevice As Device, ByVal _Coordinates As Point)
            ' Both coordinates are first written as given, including any -1, and then each is
            ' overwritten below.
            If _Coordinates.X = -1 Or _Coordinates.Y = -1 Then
                _SampleDevice.XPos = _Coordinates.X
                _SampleDevice.YPos = _Coordinates.Y

                If _Coordinates.X = -1 Then
                    _SampleDevice.XPos = InitialXPos
                    Canvas.SetLeft(_SampleDevice, InitialXPos)
                Else
                    ' A given X is offset by the cursor here. Example: X 30 with InitialXPos 55
                    ' puts Canvas.Left, and so XPos, at 85.
                    Canvas.SetLeft(_SampleDevice, InitialXPos + _SampleDevice.XPos)
                End If

                If _Coordinates.Y = -1 Then
                    _SampleDevice.YPos = InitialYPos
                    Canvas.SetTop(_SampleDevice, InitialYPos)
                Else
                    ' A given Y is offset by the cursor in the same way. Example: Y 200 with
                    ' InitialYPos 110 gives Canvas.Top, and so YPos, 310.
                    Canvas.SetTop(_SampleDevice, InitialYPos + _SampleDevice.YPos)
                End If

                ' Records the final placement so Move does not report this initial positioning as
                ' a user move.
                _SampleDevice.PreviousCoordinates = New Point(_SampleDevice.XPos, _SampleDevice.YPos)

                ' Devices stack downward in 55-pixel steps. A device placed at Y 660 advances the
                ' cursor to 715, and the device placed at 715 resets Y to 0 and shifts X by 55.
                ' Starting from 0, each column holds 14 devices.
                If InitialYPos >= 665 Then
                    InitialYPos = 0
                    InitialXPos += 55
                Else : InitialYPos += 55
                End If
            Else
                ' Explicit coordinates bypass the cursor and leave PreviousCoordinates unchanged.
                _SampleDevice.XPos = _Coordinates.X
                _SampleDevice.YPos = _Coordinates.Y
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Setting the text here does not update m_PreviousCaption, so the next focus loss compares
        ''' the caption against the last logged value.
        ''' </summary>
        Public Overridable Property Caption() As String
            Get
                Return m_Captionbox.Text
            End Get
            Set(ByVal value As String)
                m_Captionbox.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the Canvas.Left attached property; the Double is converted to Integer,
        ''' so fractional positions are rounded.
        ''' </summary>
        Public Property XPos() As Integer
            Get
                Return Canvas.GetLeft(Me)
            End Get
            Set(ByVal value As Integer)
                Canvas.SetLeft(Me, value)
            End Set
        End Property

        Public Property YPos() As Integer
            Get
                Return Canvas.GetTop(Me)
            End Get
            Set(ByVal value As Integer)
                Canvas.SetTop(Me, value)
            End Set
        End Property

        ''' <summary>
        ''' Can be called repeatedly during a drag. The device is brought to the front each time,
        ''' but Moved, and with it the path redraw, fires only when the position actually changed
        ''' since the last call.
        ''' </summary>
        Public Sub Move()
            'This will ensure that the device is always the top-most to show 
            'when clicked on.
            ParentTopology.BringMeToFront(Me)

            'Moves around the device and all its components.
            Dim CurrX As Integer = Canvas.GetLeft(Me)
            Dim CurrY As Integer = Canvas.GetTop(Me)

            If CurrX <> m_PreviousCoordinates.X Or CurrY <> m_PreviousCoordinates.Y Then
                m_PreviousCoordinates.X = CurrX
                m_PreviousCoordinates.Y = CurrY
                RaiseEvent Moved()
            End If
        End Sub

        ''' <summary>
        ''' Raising Deleted runs Device_Deleted, which does the actual removal.
        ''' </summary>
        Public Sub Delete()
            RaiseEvent Deleted()
        End Sub

        ''' <summary>
        ''' Connector data is held by the topology; this returns the entries it reports for this
        ''' device.
        ''' </summary>
        Public Function GetConnectorData() As ArrayList
            Return ParentTopology.GetConnectorData(Me)
        End Function

        ''' <summary>
        ''' Keeps only connectors that list this exact interface object, matched by reference. A
        ''' connector is added once for each time the interface appears in its Interfaces.
        ''' </summary>
        Public Function GetConnectorData(ByVal _CallingInterface As DeviceInterface) As ArrayList
            Dim MatchingConnectorData As New ArrayList
            For Each Connector As ConnectorData In GetConnectorData()
                For Each ConnectorInterface As DeviceInterface In Connector.Interfaces
                    If ConnectorInterface Is _CallingInterface Then
                        MatchingConnectorData.Add(Connector)
                    End If
                Next
            Next
            Return MatchingConnectorData
        End Function

        ''' <summary>
        ''' Forwards to the topology, which owns the connector data.
        ''' </summary>
        Public Sub UpdateConnectorData(ByVal _Update As ConnectorData, ByVal _Original As ConnectorData)
            ParentTopology.UpdateConnectorData(_Update, _Original)
        End Sub

        ''' <summary>
        ''' The order matters. The delete command is recorded first. Then the device is hidden and
        ''' every path is deleted, with these steps bracketed by command delimiters only when path
        ''' managers exist. Next the connector data is removed, and last the topology drops the
        ''' child, which the code marks as required to run at the very end.
        ''' </summary>
        Public Sub Device_Deleted() Handles Me.Deleted
            Dim CommandManager As Invoker = GetCommandManager()
            If ListOfPathManagers.Count >= 1 Then CommandManager.InsertCommandDelimiter()
            CommandManager.InsertCommand(New Command_DeleteDevice(Me))
            Me.Visibility = Visibility.Hidden

            For Each PathManager As PathManager In ListOfPathManagers
                PathManager.DeleteAllPaths()
            Next

            If ListOfPathManagers.Count >= 1 Then CommandManager.InsertCommandDelimiter()

            Dim ConnectorDataArray As ArrayList = GetConnectorData()
            For Each Item In ConnectorDataArray
                ' Only two-point connector data is deleted here; other connector types in the list
                ' are skipped.
                Dim ConnectorData As TwoPointConnectorData = TryCast(Item, TwoPointConnectorData)
                If Not ConnectorData Is Nothing Then
                    ConnectorData.Delete()
                End If
                ' For a cloud, this runs once per connector entry, and not at all when the cloud
                ' has no connectors.
                If DeviceType.ToString.ToLower = DeviceTypes.Cloud.ToString.ToLower Then
                    m_ParentTopology.DeleteFrameRelayConnector(m_ID)
                End If
            Next

            'Important! Has to be called at the very end of this procedure.
            m_ParentTopology.DeleteChild(m_ID)
        End Sub

        ''' <summary>
        ''' Redraws every link to every remote device without raising Moved or notifying the
        ''' topology.
        ''' </summary>
        Public Sub RefreshConnections()
            For Each PathManager As PathManager In ListOfPathManagers
                PathManager.UpdateConnections()
            Next
        End Sub

        ''' <summary>
        ''' Redraws all links and then tells the topology a device moved. The path update sits
        ''' inside a loop over the panel's children, so it runs once per child element.
        ''' </summary>
        Public Sub Device_Moved() Handles Me.Moved
            For Each PanelObject In Me.Children
                'Since any one Device can have multiple connections
                'to another, we traverse the list of PathManagers.
                For Each PathManager As PathManager In ListOfPathManagers
                    PathManager.UpdateConnections()
                Next
            Next

            ParentTopology.DeviceMoved()
        End Sub

        ''' <summary>
        ''' Adds a serial link under the PathManager for this remote device, matched by reference.
        ''' When none exists, a new manager is created with this device as local, given the link and
        ''' stored.
        ''' </summary>
        Public Sub UpdateListOfPathManagers(ByVal _RemoteDevice As Device, ByRef _NewLink As SerialLink)
            Dim NewPathManagerFlag As Boolean = True

            For Each PathManager As PathManager In ListOfPathManagers
                'Does the PathManager already exist for the device at hand?
                If PathManager.RemoteDevice Is _RemoteDevice Then
                    PathManager.AddLink(_NewLink)
                    NewPathManagerFlag = False
                End If
            Next

            'If a PathManager does not exist for the device, then create one.
            If NewPathManagerFlag = True Then
                Dim TempPathManager As New PathManager(Me, _RemoteDevice)
                TempPathManager.AddLink(_NewLink)
                'Store the PathManager. 
                ListOfPathManagers.Add(TempPathManager)
            End If
        End Sub

        ''' <summary>
        ''' Same logic as the serial-link overload, applied to a plain WPF Path.
        ''' </summary>
        Public Sub UpdateListOfPathManagers(ByVal _RemoteDevice As Device, ByRef _NewLink As Shapes.Path)
            Dim NewPathManagerFlag As Boolean = True

            For Each PathManager As PathManager In ListOfPathManagers
                'Does the PathManager already exist for the device at hand?
                If PathManager.RemoteDevice Is _RemoteDevice Then
                    PathManager.AddLink(_NewLink)
                    NewPathManagerFlag = False
                End If
            Next

            'If a PathManager does not exist for the device, then create one.
            If NewPathManagerFlag = True Then
                Dim TempPathManager As New PathManager(Me, _RemoteDevice)
                TempPathManager.AddLink(_NewLink)
                'Store the PathManager. 
                ListOfPathManagers.Add(TempPathManager)
            End If
        End Sub

        ''' <summary>
        ''' Matches the ID against either end of each manager and removes only the first match.
        ''' </summary>
        Public Sub DeletePathManager(ByVal _RemoteDeviceID As Integer)
            Dim PathManager As PathManager = New PathManager
            For Each pManager As PathManager In ListOfPathManagers
                If pManager.RemoteDevice.ID = _RemoteDeviceID Or pManager.LocalDevice.ID = _RemoteDeviceID Then
                    PathManager = pManager
                    Exit For
                End If
            Next

            ListOfPathManagers.Remove(PathManager)
        End Sub

        ''' <summary>
        ''' Runs on LostFocus. An undo command is logged only when the text differs from the last
        ''' logged caption, and the remembered caption then moves forward, so leaving the box
        ''' without editing adds nothing.
        ''' </summary>
        Public Sub LogChangeInCaption(ByVal sender As Object, ByVal e As RoutedEventArgs)
            If m_Captionbox.Text <> m_PreviousCaption Then
                GetCommandManager.InsertCommand(New Command_SetCaption(Me, m_Captionbox.Text, m_PreviousCaption))
                m_PreviousCaption = m_Captionbox.Text
            End If
        End Sub

        ''' <summary>
        ''' Rebuilt on every mouse enter so the panel reflects the current state. Interfaces that
        ''' are not Locked count as disconnected. When the lists are empty, placeholder text is
        ''' shown instead, and for the connected list the GridView is detached first so the string
        ''' displays as-is.
        ''' </summary>
        Private Sub PopulateInterfacesInPreparationForDeviceStatistics()
            m_lstDisconnectedLocalInterfaces.Items.Clear()
            For Each LocalInterface As DeviceInterface In Me.Interfaces
                If Not LocalInterface.Locked Then
                    m_lstDisconnectedLocalInterfaces.Items.Add(LocalInterface.Caption)
                End If
            Next
            If m_lstDisconnectedLocalInterfaces.Items.Count = 0 Then
                m_lstDisconnectedLocalInterfaces.Items.Add("All interfaces connected")
            End If

            Dim ConnectorDataArray As ArrayList = GetConnectorData()
            With m_lsvConnectedLocalInterfaces
                .Items.Clear()
                If ConnectorDataArray.Count <= 0 Then
                    .View = Nothing
                    .Items.Add("No interfaces connected")
                Else
                    .View = m_gvConnections
                    For Each Item In ConnectorDataArray
                        .Items.Add(Item)
                    Next
                End If
            End With
        End Sub

        ''' <summary>
        ''' Toggles expansion on double-click. Marking the event handled stops the double-click from
        ''' reaching the device beneath.
        ''' </summary>
        Private Sub ChangeTheExpander(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Dim StatisticsExpander As Expander = CType(sender, Expander)
            Select Case StatisticsExpander.IsExpanded
                Case True
                    StatisticsExpander.IsExpanded = False
                Case False
                    StatisticsExpander.IsExpanded = True
            End Select
            e.Handled = True
        End Sub
#End Region

#Region "Context Menu"

        ''' <summary>
        ''' Builds a new menu on each call, replacing any previous one. The configure item is always
        ''' added; the connection and delete items only when the topology can be edited.
        ''' ParentTopology must be set, and the menu must exist before Device_MouseRightButtonUp
        ''' runs.
        ''' </summary>
        Public Overridable Sub GenerateContextMenu()
            'Set up the contextmenu
            Dim TempContextMenu As New ContextMenu
            Me.ContextMenu = TempContextMenu

            'Attach Items
            'This is so designers can add in their own device-specific items
            AddMenuItemsForConfigureDevice()
            'Dont allow any changes to the topology
            If ParentTopology.IsReadOnly = False Then
                AddMenuItemsForNewConnections()
                AddMenuItemForExistingConnections()
                AddMenuItemForDeleting()
            End If
        End Sub

        ''' <summary>
        ''' Asks the topology to configure the device identified by m_ID.
        ''' </summary>
        Protected Sub AddMenuItemsForConfigureDevice()
            Dim MnuConfigureInSimulator As New MenuItem
            'Attributes
            MnuConfigureInSimulator.Header = "Configure in Simulator"
            'Add to contextmenu
            Me.ContextMenu.Items.Add(MnuConfigureInSimulator)
            'Handlers
            AddHandler MnuConfigureInSimulator.Click, AddressOf Me.ConfigureDeviceInSimulator
        End Sub

        Protected Sub AddMenuItemsForNewConnections()
            Dim MnuNewConnection As New MenuItem
            'Attributes
            MnuNewConnection.Header = "New Connection..."
            'Add to contextmenu
            Me.ContextMenu.Items.Add(MnuNewConnection)
            'Handlers
            AddHandler MnuNewConnection.Click, AddressOf ShowNewConnectionsDialog
        End Sub

        Protected Sub AddMenuItemForExistingConnections()
            Dim MnuExistingConnection As New MenuItem
            'Attribtes
            MnuExistingConnection.Header = "Existing Connections..."
            'Add to contextmenu
            Me.ContextMenu.Items.Add(MnuExistingConnection)
            'Handlers
            AddHandler MnuExistingConnection.Click, AddressOf ShowExistingConnectionsDialog
        End Sub

        Protected Sub AddMenuItemForDeleting()
            Dim MnuDelete As New MenuItem
            'Attributes
            MnuDelete.Header = "Delete"
            'Add to contextmenu
            Me.ContextMenu.Items.Add(MnuDelete)
            'Handlers
            AddHandler MnuDelete.Click, AddressOf MnuDelete_Click
        End Sub


        Private Sub ConfigureDeviceInSimulator(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            ParentTopology.ConfigureDevice(m_ID)
        End Sub

        ''' <summary>
        ''' Goes through Delete so that removal runs via the Deleted event handler.
        ''' </summary>
        Private Sub MnuDelete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
            'The routine call to RaiseEvent Deleted() is handled in the Device_Deleted procedure
            Me.Delete()
        End Sub

        ''' <summary>
        ''' A parameterless overload for calls from code; the private overload below has the Click
        ''' handler signature.
        ''' </summary>
        Public Sub ShowNewConnectionsDialog()
            GlobalVariables.NewConnectionsDialog.ShowDialog()
        End Sub

        Private Sub ShowNewConnectionsDialog(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            GlobalVariables.NewConnectionsDialog.ShowDialog()
        End Sub
        Private Sub ShowExistingConnectionsDialog(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            GlobalVariables.ExistingConnectionsDialog.ShowDialog()
        End Sub
#End Region

#Region "Helpers"
        ''' <summary>
        ''' Default property, so device("X") finds the interface whose caption matches "X" without
        ''' regard to case. Returns the first match and skips items that are not DeviceInterface;
        ''' when nothing matches, the property returns Nothing.
        ''' </summary>
        Default Public ReadOnly Property GetThisInterface(ByVal _Caption As String) As DeviceInterface
            Get
                For Each Item In m_Interfaces
                    Dim Temp As DeviceInterface = TryCast(Item, DeviceInterface)
                    If Temp IsNot Nothing Then
                        If Temp.Caption.ToLower = _Caption.ToLower Then
                            Return Temp
                        End If
                    End If
                Next

            End Get
        End Property


        ''' <summary>
        ''' Nothing is ignored. A read-only topology locks the caption, but assigning an editable
        ''' topology later does not unlock it.
        ''' </summary>
        Public Property ParentTopology() As TopologyManagement.Topology
            Get
                Return m_ParentTopology
            End Get
            Set(ByVal value As TopologyManagement.Topology)
                If Not value Is Nothing Then
                    m_ParentTopology = value

                    'Check to see if the parent topology is not read only? If so, then disable the ability to 
                    'modify/change the device's caption.
                    If m_ParentTopology.IsReadOnly = True Then
                        m_Captionbox.IsReadOnly = True
                    End If
                End If
            End Set
        End Property

#End Region

#Region "Eventhandlers"
        ''' <summary>
        ''' Consuming Enter keeps captions free of typed line breaks even though the box accepts
        ''' returns.
        ''' </summary>
        Private Sub m_Captionbox_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_Captionbox.PreviewKeyDown
            'Do not let the user enter [Enter] as text into the Device's caption. We could either consume
            'the [Enter] button or raise the "Lost_Foocus" event here, which will cause us to handle
            'the __LostFocus event.
            If e.Key = Key.Enter Then
                e.Handled = True
                Exit Sub
            End If

            'Everything is fine, do normal processing

        End Sub

        ''' <summary>
        ''' Start position of a press; Device_MouseUp compares against it to decide whether a move
        ''' happened.
        ''' </summary>
        Private m_MouseDownCoordinates As Point

        ''' <summary>
        ''' Logs one undoable Command_SetCoordinates with the old and new positions per completed
        ''' drag, and only when the device actually moved.
        ''' </summary>
        Private Sub Device_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseUp
            If m_MouseDownCoordinates.X <> XPos Or m_MouseDownCoordinates.Y <> YPos Then
                GetCommandManager.InsertCommand(New Command_SetCoordinates(Me, m_MouseDownCoordinates, New Point(XPos, YPos)))
            End If

        End Sub

        ''' <summary>
        ''' Each tab owns its own Invoker, reached through topology, scroll viewer and tab item.
        ''' CType throws if the scroll viewer's parent is not an nvTabitem.
        ''' </summary>
        Public Function GetCommandManager() As Invoker
            Return CType(m_ParentTopology.ParentScrollViewer.Parent, nvTabitem).m_CommandManager
        End Function

        'Notice that the MouseLeave Event does not fire if another Element is placed in front of it (in the ZIndex)
        Private Sub Device_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
            ' Clears the shared flag that records whether the pointer is over an object on the
            ' map.
            GlobalVariables.mouseIsOverAnObjectOnTheNetmap = False

            ' Selected devices keep a softer white glow (opacity 0.75) after the pointer leaves;
            ' unselected ones lose the glow. The statistics panel is hidden either way.
            If IsSelected Then
                Dim BoxDropShadow As New DropShadowEffect
                BoxDropShadow.ShadowDepth = 0
                BoxDropShadow.BlurRadius = 20
                BoxDropShadow.Opacity = 0.75
                BoxDropShadow.Color = Colors.White
                Me.Effect = BoxDropShadow
            Else
                Me.Effect = Nothing
            End If

            Me.m_DeviceStatistics.Visibility = Visibility.Hidden

        End Sub

        Private Sub Device_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
            ' Sets the shared flag and applies the full-strength hover glow (opacity 1).
            GlobalVariables.mouseIsOverAnObjectOnTheNetmap = True

            Dim BoxDropShadow As New DropShadowEffect
            BoxDropShadow.ShadowDepth = 0
            BoxDropShadow.BlurRadius = 20
            BoxDropShadow.Opacity = 1
            BoxDropShadow.Color = Colors.White
            Me.Effect = BoxDropShadow

            ' Cloud devices never show the statistics panel. Other devices are raised above their
            ' neighbours and have their lists refreshed before the panel is shown.
            If DeviceType <> DeviceTypes.Cloud.ToString Then
                ParentTopology.BringMeToFront(Me)
                PopulateInterfacesInPreparationForDeviceStatistics()
                m_DeviceStatistics.Visibility = Visibility.Visible
            End If
        End Sub

        Private Sub Device_MouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseRightButtonUp
            ' Requires GenerateContextMenu to have run; otherwise ContextMenu is Nothing. Marking
            ' the event handled stops the right-click from going further.
            Me.ContextMenu.IsOpen = True
            e.Handled = True
        End Sub

#End Region

    End Class

End Namespace
