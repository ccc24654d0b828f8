Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Selnero.NetworkDesigner.CommandPattern
Imports Selnero.NetworkDesigner.Connectors
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Interfaces
Imports Selnero.NetworkDesigner.Miscellaneous

Namespace NetworkDesigner.TopologyManagement
    ''' <summary>
    ''' The drawing surface of one topology, placed in a ScrollViewer inside an nvTabitem. Devices,
    ''' paths, serial links and clouds are its children, each with an ID from one IDManager, so the
    ''' devices read from a file are numbered 1, 2, 3... in file order (routers, switches, PCs), the
    ''' order in which the simulator numbers them. It keeps the connector data, the IDs of links
    ''' hidden by undo, the file it came from and whether it changed since.
    ''' </summary>
    Public Class Topology
        Inherits Canvas
        Implements IDeviceCallback

        Private m_IDManager As New IDManager
        Private m_ConnectorData As New ArrayList
        Private m_HiddenLinks As New ArrayList
        Private m_FileManager As New TopologyFileMgr
        Private m_IsReadOnly As Boolean
        Private m_HasChanges As Boolean
        Private m_NewGuidsUsed As Boolean
        Private m_SelectedDeviceID As Integer
        Private m_TopZIndex As Integer
        Private m_GrabOffset As Point

        Public Property TopologyName As String = "Untitled"
        Public Property TopologyFilePath As String
        ''' <summary>
        ''' The program's file (a Sim) this topology was last loaded from or saved to.
        ''' </summary>
        Public Property TopFile As Object

        Public Event ConfigureDeviceClicked(ByVal pDeviceID As Integer)
        ''' <summary>
        ''' Raised when HasChanges, the name or the path changes.
        ''' </summary>
        Public Event HasChangesChanged()

        Public Sub New()
            Me.Background = Brushes.Black
            Me.Width = 2000
            Me.Height = 2000
            Me.AllowDrop = True
        End Sub

#Region "Properties"
        Public ReadOnly Property ParentScrollViewer() As ScrollViewer
            Get
                Return CType(Me.Parent, ScrollViewer)
            End Get
        End Property

        ''' <summary>
        ''' IDs of the links an undo or a delete has hidden. PathManager leaves them out when it
        ''' spreads the visible links.
        ''' </summary>
        Public ReadOnly Property HiddenLinks() As ArrayList
            Get
                Return m_HiddenLinks
            End Get
        End Property

        Public ReadOnly Property FileManager() As TopologyFileMgr
            Get
                Return m_FileManager
            End Get
        End Property

        ''' <summary>
        ''' A read-only topology offers no editing: its devices lock their captions and show only
        ''' "Configure in Simulator", and nothing can be dropped, dragged or cleared.
        ''' </summary>
        Public Property IsReadOnly() As Boolean
            Get
                Return m_IsReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_IsReadOnly = value
                For Each l_Device As Device In Children.OfType(Of Device)().ToList
                    l_Device.ParentTopology = Me
                    l_Device.GenerateContextMenu()
                Next
            End Set
        End Property

        Public ReadOnly Property HasChanges() As Boolean
            Get
                Return m_HasChanges
            End Get
        End Property

        ''' <summary>
        ''' True when the file named no DeviceGuid for some device and one was given to it.
        ''' </summary>
        Public ReadOnly Property NewGuidsUsed() As Boolean
            Get
                Return m_NewGuidsUsed
            End Get
        End Property

        Public ReadOnly Property SelectedDeviceID() As Integer
            Get
                Return m_SelectedDeviceID
            End Get
        End Property

        Public ReadOnly Property IsDeviceSelected() As Boolean
            Get
                Return GetThisDevice(m_SelectedDeviceID) IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property NumberOfRouters() As Integer
            Get
                Return ShownDevices.OfType(Of Router)().Count
            End Get
        End Property

        Public ReadOnly Property NumberOfSwitches() As Integer
            Get
                Return ShownDevices.OfType(Of [Switch])().Count
            End Get
        End Property

        Public ReadOnly Property NumberOfPCs() As Integer
            Get
                Return ShownDevices.OfType(Of PC)().Count
            End Get
        End Property

        ''' <summary>
        ''' The routers, switches and PCs shown (an undone add only hides its device), in the order
        ''' the file is written and the simulator numbers them: routers, then switches, then PCs.
        ''' </summary>
        Public ReadOnly Property ShownDevices() As List(Of Device)
            Get
                Dim l_Shown = Children.OfType(Of Device)().Where(Function(d) d.Visibility = Visibility.Visible)
                Return l_Shown.Where(Function(d) TypeOf d Is Router).Concat(l_Shown.Where(Function(d) TypeOf d Is [Switch])).Concat(l_Shown.Where(Function(d) TypeOf d Is PC)).ToList
            End Get
        End Property

        ''' <summary>
        ''' The simulator's number (1-based) of the device with this ID; 0 when it has none.
        ''' </summary>
        Public Function GetDeviceNumber(ByVal _ID As Integer) As Integer
            Return ShownDevices.IndexOf(GetThisDevice(_ID)) + 1
        End Function

        Public ReadOnly Property NumberOfConnectors() As Integer
            Get
                Return GetConnectorData.Count
            End Get
        End Property
#End Region

#Region "Children"
        Public Function GetNewChildID() As Integer
            Return m_IDManager.GenerateID
        End Function

        Public Function AddChild(ByVal _Element As UIElement) As Integer
            Dim l_ID As Integer = GetNewChildID()
            AddChild(l_ID, _Element)
            Return l_ID
        End Function

        Public Sub AddChild(ByVal _ID As Integer, ByVal _Element As UIElement)
            Children.Add(_Element)
            Dim l_Device As Device = TryCast(_Element, Device)
            If l_Device IsNot Nothing Then
                l_Device.Callback = Me
                BringMeToFront(l_Device)
            End If
        End Sub

        Public Function GetThisPath(ByVal _Name As String) As Path
            Return Children.OfType(Of Path)().FirstOrDefault(Function(p) p.Name = _Name)
        End Function

        Public Function GetThisDevice(ByVal _ID As Integer) As Device
            Return Children.OfType(Of Device)().FirstOrDefault(Function(d) d.ID = _ID)
        End Function

        ''' <summary>
        ''' Removes a deleted device from the surface and frees its ID for the next child.
        ''' </summary>
        Public Sub DeleteChild(ByVal _ID As Integer)
            Dim l_Device As Device = GetThisDevice(_ID)
            Children.Remove(l_Device)
            m_IDManager.ReleaseID(_ID)
            If m_SelectedDeviceID = _ID Then
                m_SelectedDeviceID = 0
            End If
            UpdateChangeOccured()
        End Sub

        Public Sub DeleteSelectedChild()
            Dim l_Device As Device = GetThisDevice(m_SelectedDeviceID)
            If l_Device IsNot Nothing Then
                l_Device.Delete()
            End If
        End Sub

        Public Sub NewConnectionForSelected()
            Dim l_Device As Device = GetThisDevice(m_SelectedDeviceID)
            If l_Device IsNot Nothing Then
                GlobalVariables.NewConnectionsDialog.GenerateSelections(l_Device)
                l_Device.ShowNewConnectionsDialog()
            End If
        End Sub

        Public Sub BringMeToFront(ByVal _Element As UIElement)
            m_TopZIndex += 1
            Panel.SetZIndex(_Element, m_TopZIndex)
        End Sub

        Public Sub BringAllDevicesToFront()
            For Each l_Device As Device In Children.OfType(Of Device)().ToList
                BringMeToFront(l_Device)
            Next
        End Sub

        Public Sub RecalculateSerialLink(ByVal _Device As Device)
            For Each l_Link As SerialLink In Children.OfType(Of SerialLink)()
                l_Link.RecalculateLink(_Device)
            Next
        End Sub

        Public Sub DeviceMoved()
            UpdateChangeOccured()
        End Sub

        ''' <summary>
        ''' Hands the device to the simulator by its number there (GetDeviceNumber).
        ''' </summary>
        Public Sub ConfigureDevice(ByVal _ID As Integer)
            RaiseEvent ConfigureDeviceClicked(GetDeviceNumber(_ID))
        End Sub

        Public Sub DeviceSelected(ByVal pId As Integer) Implements IDeviceCallback.DeviceSelected
            m_SelectedDeviceID = pId
            For Each l_Device As Device In Children.OfType(Of Device)()
                If l_Device.ID <> pId Then
                    l_Device.IsSelected = False
                End If
            Next
        End Sub

        ''' <summary>
        ''' Empties the topology. Its undo history starts again, so this cannot be undone.
        ''' </summary>
        Friend Sub ClearTopology()
            Children.Clear()
            m_ConnectorData.Clear()
            m_HiddenLinks.Clear()
            m_IDManager.ClearAllIDs()
            m_SelectedDeviceID = 0
            CType(ParentScrollViewer.Parent, nvTabitem).m_CommandManager = New Invoker
            UpdateChangeOccured()
        End Sub
#End Region

#Region "Connector Data"
        Public Sub AddConnectorData(ByVal _ConnectorData As ConnectorData)
            m_ConnectorData.Add(_ConnectorData)
        End Sub

        Public Sub UpdateConnectorData(ByVal _Update As ConnectorData, ByVal _Original As ConnectorData)
            Dim l_Index As Integer = m_ConnectorData.IndexOf(_Original)
            If l_Index < 0 Then
                m_ConnectorData.Add(_Update)
            Else
                m_ConnectorData(l_Index) = _Update
            End If
        End Sub

        Public Sub DeleteConnectorData(ByVal _ConnectorData As ConnectorData)
            m_ConnectorData.Remove(_ConnectorData)
        End Sub

        Public Sub DeleteFrameRelayConnector(ByVal _CloudID As Integer)
            m_ConnectorData.Remove(m_ConnectorData.OfType(Of FrameRelayConnectorData)().FirstOrDefault(Function(c) c.CloudID = _CloudID))
        End Sub

        ''' <summary>
        ''' The connectors in use: those an undo has hidden are left out.
        ''' </summary>
        Public Function GetConnectorData() As ArrayList
            Return New ArrayList(m_ConnectorData.OfType(Of ConnectorData)().Where(Function(c) Not c.HiddenByRevisor).ToList)
        End Function

        ''' <summary>
        ''' The connectors in use on one of the device's interfaces (for a cloud, the routers'
        ''' interfaces it joins).
        ''' </summary>
        Public Function GetConnectorData(ByVal _Device As Device) As ArrayList
            Return New ArrayList(GetConnectorData.OfType(Of ConnectorData)().Where(Function(c) c.Interfaces.OfType(Of Object)().Any(Function(i) _Device.Interfaces.Contains(i))).ToList)
        End Function
#End Region

#Region "Changes and Header"
        Public Sub UpdateChangeOccured()
            m_HasChanges = True
            RaiseEvent HasChangesChanged()
        End Sub

        Public Sub ClearHasChangesFlag()
            m_HasChanges = False
            RaiseEvent HasChangesChanged()
        End Sub

        ''' <summary>
        ''' Takes the path the topology is saved to; the name becomes the file name without its
        ''' extension.
        ''' </summary>
        Public Sub UpdateHeader(ByVal _FilePath As String)
            TopologyFilePath = _FilePath
            TopologyName = System.IO.Path.GetFileNameWithoutExtension(_FilePath)
            RaiseEvent HasChangesChanged()
        End Sub
#End Region

#Region "Loading"
        Private Function ReadValue(ByVal _Section As String, ByVal _Attribute As String) As String
            Return m_FileManager.GetAValueFromTheTopology(_Section, _Attribute)
        End Function

        ''' <summary>
        ''' Builds the devices and connectors of the topology the FileManager has read. A device
        ''' whose section names no DeviceGuid takes the simulator's guid at the same position in
        ''' _Guids, or a new one. Loading leaves no undo history and no changes.
        ''' </summary>
        Friend Sub LoadFromFileManager(ByVal _Guids As List(Of Guid))
            Dim l_Devices As New Dictionary(Of String, Device)(StringComparer.OrdinalIgnoreCase)
            Dim l_Kinds(,) As String = {{"Router", "NumberOfRouters"}, {"Switch", "NumberOfSwitches"}, {"PC", "NumberOfPCs"}}
            For l_Kind As Integer = 0 To 2
                For l_Number As Integer = 1 To CInt(ReadValue("General", l_Kinds(l_Kind, 1)))
                    Dim l_Section As String = l_Kinds(l_Kind, 0) & l_Number
                    l_Devices(l_Section) = LoadDevice(l_Kinds(l_Kind, 0), l_Section, GetGuid(l_Section, l_Devices.Count, _Guids))
                Next
            Next

            For l_Number As Integer = 1 To CInt(ReadValue("General", "NumberOfConnectors"))
                Dim l_Section As String = "Connector" & l_Number
                If ReadValue(l_Section, "connectortype").ToLower = ConnectorTypes.FrameRelay.ToString.ToLower Then
                    Dim l_Interfaces As New ArrayList
                    For l_Node As Integer = 1 To CInt(ReadValue(l_Section, "NumOfDevices"))
                        l_Interfaces.Add(l_Devices(ReadValue(l_Section, "dev" & l_Node & "name"))(ReadValue(l_Section, "dev" & l_Node & "interface")))
                    Next
                    Dim l_Lines As New ArrayList
                    For l_Line As Integer = 1 To 8
                        l_Lines.Add(ReadValue(l_Section, "Line" & l_Line))
                    Next
                    Dim l_Cloud As New Cloud(Me, ReadValue(l_Section, "Caption"), New Point(CInt(ReadValue(l_Section, "xPos")), CInt(ReadValue(l_Section, "yPos"))), l_Interfaces, l_Lines)
                Else
                    Dim l_Local As DeviceInterface = l_Devices(ReadValue(l_Section, "dev1name"))(ReadValue(l_Section, "dev1interface"))
                    Dim l_Remote As DeviceInterface = l_Devices(ReadValue(l_Section, "dev2name"))(ReadValue(l_Section, "dev2interface"))
                    If TypeOf l_Local Is BriInterface AndAlso TypeOf l_Remote Is BriInterface Then
                        ReadIsdnSettings(CType(l_Local, BriInterface), l_Section, "dev1")
                        ReadIsdnSettings(CType(l_Remote, BriInterface), l_Section, "dev2")
                    End If
                    l_Local.ConnectToThisInterface(l_Remote)
                End If
            Next

            CType(ParentScrollViewer.Parent, nvTabitem).m_CommandManager = New Invoker
            ClearHasChangesFlag()
        End Sub

        Private Function GetGuid(ByVal _Section As String, ByVal _Index As Integer, ByVal _Guids As List(Of Guid)) As Guid
            Dim l_Guid As Guid
            If Guid.TryParse(ReadValue(_Section, "DeviceGuid"), l_Guid) Then
                Return l_Guid
            End If
            m_NewGuidsUsed = True
            If _Guids IsNot Nothing AndAlso _Index < _Guids.Count Then
                Return _Guids(_Index)
            End If
            Return Guid.NewGuid
        End Function

        Private Function LoadDevice(ByVal _Kind As String, ByVal _Section As String, ByVal _Guid As Guid) As Device
            Dim l_X As Integer = CInt(ReadValue(_Section, "xpos"))
            Dim l_Y As Integer = CInt(ReadValue(_Section, "ypos"))
            Select Case _Kind
                Case "Router"
                    Return New Router(Me, _Guid, ReadValue(_Section, "Devicename"), ReadValue(_Section, "Series"), ReadValue(_Section, "Model"), _
                                      ReadValue(_Section, "Ethernet"), ReadValue(_Section, "FastEthernet"), ReadValue(_Section, "GigabitEthernet"), _
                                      ReadValue(_Section, "Serial"), ReadValue(_Section, "BRI"), ReadValue(_Section, "Console"), ReadValue(_Section, "DCE"), l_X, l_Y)
                Case "Switch"
                    Return New [Switch](Me, _Guid, ReadValue(_Section, "Devicename"), ReadValue(_Section, "Series"), ReadValue(_Section, "Model"), _
                                        ReadValue(_Section, "Ethernet"), ReadValue(_Section, "FastEthernet"), ReadValue(_Section, "GigabitEthernet"), _
                                        ReadValue(_Section, "Console"), l_X, l_Y)
                Case Else
                    Return New PC(Me, _Guid, ReadValue(_Section, "Devicename"), ReadValue(_Section, "Model"), ReadValue(_Section, "Ethernet"), _
                                  ReadValue(_Section, "TrafficGen") = "True", ReadValue(_Section, "TFTP") = "True", _
                                  ReadValue(_Section, "AAA") = "True", ReadValue(_Section, "VPNCLIENT") = "True", l_X, l_Y)
            End Select
        End Function

        Private Sub ReadIsdnSettings(ByVal _Bri As BriInterface, ByVal _Section As String, ByVal _Node As String)
            _Bri.IsdnSwitchType = ReadValue(_Section, "IsdnSwitchType")
            _Bri.DialerString = ReadValue(_Section, _Node & "Dial1")
            _Bri.SpidOne = ReadValue(_Section, _Node & "Spid1")
            _Bri.SpidTwo = ReadValue(_Section, _Node & "Spid2")
        End Sub
#End Region

#Region "Dragging"
        Private Sub Topology_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonDown
            If e.OriginalSource Is Me Then
                DeviceSelected(0)
                Exit Sub
            End If
            Dim l_Element As DependencyObject = TryCast(e.OriginalSource, DependencyObject)
            Do Until l_Element Is Nothing OrElse TypeOf l_Element Is Device
                If TypeOf l_Element Is Visual Then
                    l_Element = VisualTreeHelper.GetParent(l_Element)
                Else
                    l_Element = LogicalTreeHelper.GetParent(l_Element)
                End If
            Loop
            If l_Element IsNot Nothing Then
                m_GrabOffset = e.GetPosition(CType(l_Element, Device))
            End If
        End Sub

        ''' <summary>
        ''' A device captures the mouse when pressed on (Device_MouseDown); while it holds the
        ''' capture it follows the mouse, kept inside the surface.
        ''' </summary>
        Private Sub Topology_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
            Dim l_Device As Device = TryCast(Mouse.Captured, Device)
            If l_Device Is Nothing OrElse l_Device.ParentTopology IsNot Me OrElse e.LeftButton <> MouseButtonState.Pressed Then
                Exit Sub
            End If
            Dim l_Position As Point = e.GetPosition(Me)
            l_Device.XPos = Math.Max(0, l_Position.X - m_GrabOffset.X)
            l_Device.YPos = Math.Max(0, l_Position.Y - m_GrabOffset.Y)
            l_Device.Move()
        End Sub

        Private Sub Topology_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseUp
            If TypeOf Mouse.Captured Is Device Then
                Mouse.Capture(Nothing)
            End If
        End Sub
#End Region

    End Class
End Namespace
