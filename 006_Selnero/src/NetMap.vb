Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Selnero.NetworkDesigner.CommandPattern
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Miscellaneous
Imports Selnero.NetworkDesigner.TopologyManagement

''' <summary>
''' The network map: one tab (nvTabitem) per open topology. The simulator uses one NetMap as the
''' designer, where devices are dropped from its device tree ("NewTopologyDevice", a DataRowView of
''' DeviceDataProvider's tables) or its recent devices ("NewRecentTopologyDevice", a RecentDevice),
''' and another, read-only, as the map of the running lab. A new NetMap holds one empty topology.
''' </summary>
Public Class NetMap
    Inherits UserControl

    Private m_TopologyTabControl As New TabControl
    Private m_NumberOfNewTopologies As Integer
    Private m_LastDeviceSelection As DeviceSelection

    Public Event ConfigureDeviceClicked(ByVal pDeviceID As Integer)
    Public Event HasChangesChanged()
    Public Event CloseTopologyClicked(ByRef pTopology As Topology)
    Public Event ClearDeviceClicked()
    Public Event DeviceAdded(ByVal pData As DeviceSelection, ByVal pName As String, ByVal pDeviceType As String)
    Public Event CurrentTopologyChanged()

    Public Sub New()
        Me.Content = m_TopologyTabControl
        AddHandler m_TopologyTabControl.SelectionChanged, AddressOf TopologyTabControl_SelectionChanged
        AddAnEmptyTopology(False)
    End Sub

#Region "Properties"
    Public ReadOnly Property TopologyTabControl() As TabControl
        Get
            Return m_TopologyTabControl
        End Get
    End Property

    Public ReadOnly Property SelectedTopology() As Topology
        Get
            Dim l_Tab As nvTabitem = TryCast(m_TopologyTabControl.SelectedItem, nvTabitem)
            If l_Tab Is Nothing Then
                Return Nothing
            End If
            Return GetTopology(l_Tab)
        End Get
    End Property

    Public ReadOnly Property Topologies() As List(Of Topology)
        Get
            Return m_TopologyTabControl.Items.OfType(Of nvTabitem)().Select(Function(t) GetTopology(t)).ToList
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean
        Get
            Return Topologies.Any(Function(t) t.HasChanges)
        End Get
    End Property
#End Region

#Region "Tabs"
    Private Function GetTopology(ByVal _Tab As nvTabitem) As Topology
        Return CType(CType(_Tab.Content, ScrollViewer).Content, Topology)
    End Function

    ''' <summary>
    ''' Adds and selects a tab holding a new topology in a ScrollViewer. Its header shows the
    ''' topology's name, a "*" while it has changes, and a close button.
    ''' </summary>
    Private Function AddTab(ByVal _IsReadOnly As Boolean) As Topology
        Dim l_Topology As New Topology
        l_Topology.IsReadOnly = _IsReadOnly
        Dim l_Scroller As New ScrollViewer
        l_Scroller.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
        l_Scroller.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        l_Scroller.Content = l_Topology
        Dim l_Tab As New nvTabitem
        l_Tab.Content = l_Scroller
        Dim l_Header As New StackPanel
        l_Header.Orientation = Orientation.Horizontal
        l_Header.Children.Add(New TextBlock)
        Dim l_Close As New nvButton(l_Tab)
        l_Close.Content = "x"
        l_Close.Margin = New Thickness(6, 0, 0, 0)
        AddHandler l_Close.Click, AddressOf CloseButton_Click
        l_Header.Children.Add(l_Close)
        l_Tab.Header = l_Header

        AddHandler l_Topology.ConfigureDeviceClicked, AddressOf Topology_ConfigureDeviceClicked
        AddHandler l_Topology.HasChangesChanged, AddressOf Topology_HasChangesChanged
        AddHandler l_Topology.Drop, AddressOf Topology_Drop
        AddHandler l_Topology.MouseRightButtonUp, AddressOf Topology_MouseRightButtonUp
        m_TopologyTabControl.Items.Add(l_Tab)
        m_TopologyTabControl.SelectedItem = l_Tab
        RefreshHeaders()
        Return l_Topology
    End Function

    Private Sub RefreshHeaders()
        For Each l_Tab As nvTabitem In m_TopologyTabControl.Items
            Dim l_Topology As Topology = GetTopology(l_Tab)
            CType(CType(l_Tab.Header, StackPanel).Children(0), TextBlock).Text = l_Topology.TopologyName & If(l_Topology.HasChanges, "*", "")
        Next
    End Sub

    Public Sub AddAnEmptyTopology(ByVal pIsReadOnly As Boolean)
        m_NumberOfNewTopologies += 1
        Dim l_Topology As Topology = AddTab(pIsReadOnly)
        l_Topology.TopologyName = "Untitled" & m_NumberOfNewTopologies
        RefreshHeaders()
    End Sub

    ''' <summary>
    ''' Opens the topology file at pFilePath in a new tab.
    ''' </summary>
    Public Sub LoadTopology(ByVal pFilePath As String, ByVal pIsReadOnly As Boolean)
        Dim l_Topology As Topology = AddTab(pIsReadOnly)
        l_Topology.FileManager.ReadTopologyFromDisk(pFilePath)
        l_Topology.UpdateHeader(pFilePath)
        l_Topology.LoadFromFileManager(Nothing)
    End Sub

    ''' <summary>
    ''' Opens a topology held in memory (a lab's .top) in a new tab. pDeviceGuids are the
    ''' simulator's device guids in device order, for devices the file gives none.
    ''' </summary>
    Public Sub LoadTopology(ByVal pData As Byte(), ByVal pIsReadOnly As Boolean, ByVal pDeviceGuids As List(Of Guid))
        m_NumberOfNewTopologies += 1
        Dim l_Topology As Topology = AddTab(pIsReadOnly)
        l_Topology.TopologyName = "Untitled" & m_NumberOfNewTopologies
        l_Topology.FileManager.ReadTopologyFromByte(pData)
        l_Topology.LoadFromFileManager(pDeviceGuids)
    End Sub

    ''' <summary>
    ''' Opens a topology held in memory that belongs to the file at pFilePath.
    ''' </summary>
    Public Sub LoadTopology(ByVal pFilePath As String, ByVal pData As Byte(), ByVal pIsReadOnly As Boolean)
        Dim l_Topology As Topology = AddTab(pIsReadOnly)
        l_Topology.FileManager.ReadTopologyFromByte(pData)
        l_Topology.UpdateHeader(pFilePath)
        l_Topology.LoadFromFileManager(Nothing)
    End Sub

    Public Sub CloseTab(ByVal pIndex As Integer)
        m_TopologyTabControl.Items.RemoveAt(pIndex)
    End Sub

    Public Sub SetSelectedTab(ByVal pIndex As Integer)
        m_TopologyTabControl.SelectedIndex = pIndex
    End Sub

    Public Sub SetSelectedTopologyReadOnly()
        SelectedTopology.IsReadOnly = True
    End Sub

    Public Sub ClearReadOnly()
        For Each l_Topology As Topology In Topologies
            l_Topology.IsReadOnly = False
        Next
    End Sub

    Public Sub ClearNetMap()
        If SelectedTopology IsNot Nothing Then
            SelectedTopology.ClearTopology()
        End If
    End Sub

    Public Sub ZoomIn()
        Zoom(1.25)
    End Sub

    Public Sub ZoomOut()
        Zoom(0.8)
    End Sub

    Private Sub Zoom(ByVal _Factor As Double)
        Dim l_Topology As Topology = SelectedTopology
        If l_Topology Is Nothing Then
            Exit Sub
        End If
        Dim l_Scale As ScaleTransform = TryCast(l_Topology.LayoutTransform, ScaleTransform)
        If l_Scale Is Nothing Then
            l_Scale = New ScaleTransform(1, 1)
        End If
        l_Topology.LayoutTransform = New ScaleTransform(l_Scale.ScaleX * _Factor, l_Scale.ScaleY * _Factor)
    End Sub
#End Region

#Region "Devices"
    ''' <summary>
    ''' Adds another device like the one added last (same model and options) to the selected
    ''' topology, at the next free place.
    ''' </summary>
    Public Sub AddDevice()
        If m_LastDeviceSelection IsNot Nothing AndAlso SelectedTopology IsNot Nothing Then
            AddDevice(SelectedTopology, m_LastDeviceSelection, New Point(-1, -1))
        End If
    End Sub

    ''' <summary>
    ''' Builds the device pData names (a model, or a series without models such as WinPC) from the
    ''' catalogue, with the add-on option pData chose for each slot (where it chose none, as the
    ''' user chooses them in ChooseAddons; Cancel adds nothing), names it after its type (Router1,
    ''' Router2, ...) and places it at _Position (-1 for the next free place).
    ''' </summary>
    Private Sub AddDevice(ByVal _Topology As Topology, ByVal pData As DeviceSelection, ByVal _Position As Point)
        If _Topology.IsReadOnly Then
            Exit Sub
        End If
        Dim l_Row As NVDataRow = NVDataTable.GetInstance.First(Function(r) r.Model = pData.Device OrElse r.Series = pData.Device)
        Dim l_Info As New ModelInformationForGUI(l_Row)
        Dim l_Options As Integer = l_Info.NumberOfAvailableAddons
        If pData.SelectedOptions Is Nothing AndAlso l_Options > 0 AndAlso Not ChooseAddons(l_Info) Then
            Exit Sub
        End If
        Dim l_Selected As New List(Of String)
        For l_Slot As Integer = 1 To l_Options
            Dim l_Combo As ComboBox = l_Info(l_Slot).Children.OfType(Of ComboBox)().First
            If pData.SelectedOptions IsNot Nothing AndAlso l_Slot <= pData.SelectedOptions.Count Then
                l_Combo.SelectedIndex = CInt(pData.SelectedOptions(l_Slot - 1))
            End If
            l_Selected.Add(CStr(l_Combo.SelectedIndex))
        Next

        Dim l_Number As Integer = 1
        Do While _Topology.Children.OfType(Of Device)().Any(Function(d) d.Caption = l_Row.DeviceType & l_Number)
            l_Number += 1
        Loop
        Dim l_Caption As String = l_Row.DeviceType & l_Number
        Dim l_X As Integer = CInt(_Position.X)
        Dim l_Y As Integer = CInt(_Position.Y)
        Select Case l_Row.DeviceType
            Case DeviceTypes.Router.ToString
                Dim l_Router As New Router(_Topology, Guid.NewGuid, l_Caption, l_Row.Series, l_Row.Model, l_Info.Ethernet(l_Options), l_Info.FastEthernet(l_Options), _
                                           l_Info.GigabitEthernet(l_Options), l_Info.Serial(l_Options), l_Info.Bri(l_Options), CStr(l_Row.DefaultConsoleInterfaces), "-1", l_X, l_Y)
            Case DeviceTypes.Switch.ToString
                Dim l_Switch As New [Switch](_Topology, Guid.NewGuid, l_Caption, l_Row.Series, l_Row.Model, l_Info.Ethernet(l_Options), l_Info.FastEthernet(l_Options), _
                                             l_Info.GigabitEthernet(l_Options), CStr(l_Row.DefaultConsoleInterfaces), l_X, l_Y)
            Case Else
                Dim l_PC As New PC(_Topology, Guid.NewGuid, l_Caption, l_Row.Model, CStr(l_Row.DefaultEthernetInterfaces), False, False, False, False, l_X, l_Y)
        End Select
        _Topology.UpdateChangeOccured()

        m_LastDeviceSelection = New DeviceSelection
        m_LastDeviceSelection.Device = l_Row.Model
        m_LastDeviceSelection.NumberOfOptions = l_Options
        m_LastDeviceSelection.SelectedOptions = l_Selected
        RaiseEvent DeviceAdded(m_LastDeviceSelection, l_Row.Model, l_Row.DeviceType)
    End Sub

    ''' <summary>
    ''' Shows the model's add-on slot panels in a modal window; True when the user chose OK.
    ''' </summary>
    Private Function ChooseAddons(ByVal _Info As ModelInformationForGUI) As Boolean
        Dim l_Window As New Window
        Dim l_Panel As New StackPanel
        For l_Slot As Integer = 1 To _Info.NumberOfAvailableAddons
            l_Panel.Children.Add(_Info(l_Slot))
        Next
        Dim l_Ok As New Button
        l_Ok.Content = "OK"
        l_Ok.IsDefault = True
        AddHandler l_Ok.Click, Sub() l_Window.DialogResult = True
        Dim l_Cancel As New Button
        l_Cancel.Content = "Cancel"
        l_Cancel.IsCancel = True
        Dim l_Buttons As New StackPanel
        l_Buttons.Orientation = Orientation.Horizontal
        l_Buttons.HorizontalAlignment = HorizontalAlignment.Right
        l_Buttons.Children.Add(l_Ok)
        l_Buttons.Children.Add(l_Cancel)
        l_Panel.Children.Add(l_Buttons)
        l_Window.Title = _Info.Model
        l_Window.Content = l_Panel
        l_Window.SizeToContent = SizeToContent.WidthAndHeight
        l_Window.Owner = Window.GetWindow(Me)
        Return l_Window.ShowDialog() = True
    End Function
#End Region

#Region "Event Handlers"
    Private Sub TopologyTabControl_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        If e.OriginalSource Is m_TopologyTabControl Then
            RaiseEvent CurrentTopologyChanged()
        End If
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim l_Topology As Topology = GetTopology(CType(sender, nvButton).ParentTabitem)
        RaiseEvent CloseTopologyClicked(l_Topology)
    End Sub

    Private Sub Topology_ConfigureDeviceClicked(ByVal pDeviceID As Integer)
        RaiseEvent ConfigureDeviceClicked(pDeviceID)
    End Sub

    Private Sub Topology_HasChangesChanged()
        RefreshHeaders()
        RaiseEvent HasChangesChanged()
    End Sub

    Private Sub Topology_Drop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim l_Topology As Topology = CType(sender, Topology)
        If e.Data.GetDataPresent("NewTopologyDevice") Then
            Dim l_Selection As New DeviceSelection
            l_Selection.Device = CStr(CType(e.Data.GetData("NewTopologyDevice"), DataRowView).Row("Name"))
            AddDevice(l_Topology, l_Selection, e.GetPosition(l_Topology))
        ElseIf e.Data.GetDataPresent("NewRecentTopologyDevice") Then
            AddDevice(l_Topology, CType(e.Data.GetData("NewRecentTopologyDevice"), RecentDevice).DeviceData, e.GetPosition(l_Topology))
        End If
    End Sub

    ''' <summary>
    ''' A right click on the empty surface of an editable topology offers Undo and Redo of its tab's
    ''' history and Clear (which the program confirms before calling ClearNetMap). Devices handle
    ''' their own right clicks.
    ''' </summary>
    Private Sub Topology_MouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim l_Topology As Topology = CType(sender, Topology)
        If l_Topology.IsReadOnly Then
            Exit Sub
        End If
        Dim l_Invoker As Invoker = CType(l_Topology.ParentScrollViewer.Parent, nvTabitem).m_CommandManager
        Dim l_Menu As New ContextMenu
        l_Menu.Items.Add(NewMenuItem("Undo", Sub()
                                                 l_Invoker.Undo()
                                                 l_Topology.UpdateChangeOccured()
                                             End Sub))
        l_Menu.Items.Add(NewMenuItem("Redo", Sub()
                                                 l_Invoker.Redo()
                                                 l_Topology.UpdateChangeOccured()
                                             End Sub))
        l_Menu.Items.Add(NewMenuItem("Clear", Sub() RaiseEvent ClearDeviceClicked()))
        l_Menu.PlacementTarget = l_Topology
        l_Menu.IsOpen = True
        e.Handled = True
    End Sub

    Private Function NewMenuItem(ByVal _Header As String, ByVal _Action As Action) As MenuItem
        Dim l_Item As New MenuItem
        l_Item.Header = _Header
        AddHandler l_Item.Click, Sub() _Action()
        Return l_Item
    End Function
#End Region

End Class
