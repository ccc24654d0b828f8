' A modal WPF window for creating or editing a frame relay cloud that links two to eight routers
' of the calling device's topology. Display fills each node's router list from the routers in that
' topology, and when the caller is already a Cloud it restores its caption, node count, routers,
' DLCIs and interfaces. Choosing a router for a node lists that router's unconnected serial
' interfaces. Changing the node count shows or hides node panels and DLCI boxes, where each node
' has one DLCI per other node. ChangeStateOfApplyButton runs after most edits and enables Apply
' only when every visible field is filled; Apply then replaces any edited cloud with a new Cloud
' built from the entries.
#Region "IMPORTS"

Imports System
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Selnero.NetworkDesigner.Interfaces
Imports Selnero.NetworkDesigner.Connectors
Imports System.Windows.Shapes
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.CommandPattern

#End Region

Partial Public Class FrameRelayConnectionDialog : Inherits Window

    ''' <summary>
    ''' Device the dialog was opened from; Display overwrites it. Its ParentTopology supplies the
    ''' routers and the command manager, and when it is a Cloud it is the cloud that Apply deletes
    ''' and rebuilds.
    ''' </summary>
    Private m_CallingDevice As New Device

    Private m_ListOfIndexes As New ArrayList
    Private m_ListOfCaptions As New ArrayList

#Region "EVENTS"

    ''' <summary>
    ''' Hides instead of closing, because a closed WPF Window cannot be shown again and Display
    ''' reuses the same instance.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnExit.Click
        Me.Hide()
    End Sub

#End Region

#Region "CUSTOM USER CONTROL METHODS"

    Public Sub Display(ByVal _CallingDevice As Device)
        m_CallingDevice = _CallingDevice

        ClearAllDLCIs()
        LoadOptions()

        ' Type names are compared in lower case, so only a device whose DeviceType names Cloud
        ' takes the edit path.
        Select Case _CallingDevice.DeviceType.ToString.ToLower
            Case DeviceTypes.Cloud.ToString.ToLower
                LoadSavedSettings()
            Case Else
                ' Index 0 of the node-count list means two nodes, matching the "+ 2" used wherever
                ' the count is read back.
                cboNumberOfNodes.SelectedIndex = 0
                txtCloudCaption.Clear()
        End Select
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Clears every DLCI box up to the configured maxima. GetDLCITextBox only knows nodes 1–8 and
    ''' destinations 1–7; outside that it returns Nothing and Clear would throw.
    ''' </summary>
    Private Sub ClearAllDLCIs()
        For IndexNodeNumber As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
            For IndexDestination As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfDestinations
                GetDLCITextBox(IndexNodeNumber, IndexDestination).Clear()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds both parallel lists from the current topology each time the dialog opens, so
    ''' routers added or removed since the last opening are picked up.
    ''' </summary>
    Private Sub LoadOptions()
        m_ListOfIndexes.Clear()
        m_ListOfCaptions.Clear()
        m_ListOfCaptions.Add("<none>")
        Dim _Counter As Integer = 0
        For Each _element As UIElement In m_CallingDevice.ParentTopology.Children
            Dim _Router As Router = TryCast(_element, Router)
            If _Router IsNot Nothing Then
                m_ListOfIndexes.Add(_Counter)
                m_ListOfCaptions.Add(_Router.Caption)
            End If
            _Counter = _Counter + 1
        Next
        For C As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
            Dim _ComboBox As ComboBox = GetSourceRouterComboBox(C)
            ' The same ArrayList instance is reassigned each time and it raises no change
            ' notifications, so ItemsSource is first set to Nothing to make the combo re-read the
            ' list.
            _ComboBox.ItemsSource = Nothing
            _ComboBox.ItemsSource = m_ListOfCaptions
            _ComboBox.SelectedIndex = 0
        Next
    End Sub

    ''' <summary>
    ''' Restores an existing cloud's entries into the controls; the caller must be a Cloud, since
    ''' the CType throws otherwise.
    ''' </summary>
    Private Sub LoadSavedSettings()
        Dim _Cloud As Cloud = CType(m_CallingDevice, Cloud)
        txtCloudCaption.Text = _Cloud.Caption
        ' Node count 3 gives index 1, which cboNumberOfNodes_SelectionChanged turns back into 3
        ' and uses to show nodes 1–3 and hide the rest.
        cboNumberOfNodes.SelectedIndex = (_Cloud.NumberOfNodes) - 2
        Dim _NumberOfNodes As Integer = _Cloud.NumberOfNodes
        For N As Integer = 1 To _NumberOfNodes
            ' Selecting by caption raises the router selection handler, which refills this node's
            ' interface combo with the router's free serial interfaces. If two routers share a
            ' caption, the first matching entry is chosen.
            GetSourceRouterComboBox(N).SelectedValue = _Cloud.Node(N).Caption
            ' Each node has one DLCI per other node, so a four-node cloud restores destinations 1
            ' to 3 for each node.
            For D As Integer = 1 To _Cloud.NumberOfNodes - 1
                GetDLCITextBox(N, D).Text = _Cloud.DLCI(N, D)
            Next
            Dim _Interface As SerialInterface = _Cloud.InterfaceOnNode(N)
            Dim _ComboBox As ComboBox = GetSourceInterfaceComboBox(N)
            ' Walks the interfaces of the device that owns the saved interface, which is the
            ' router selected just above.
            For Each _addressInterface As DeviceInterface In _Interface.ParentDevice.Interfaces
                Dim _SerialInterface As SerialInterface = TryCast(_addressInterface, SerialInterface)
                If _SerialInterface IsNot Nothing Then
                    ' Interfaces are matched by caption. The free serial interfaces are already
                    ' listed, so only the saved, connected interface is added here.
                    If _SerialInterface.Caption = _Interface.Caption AndAlso _SerialInterface.Connector(0) IsNot Nothing Then
                        ' Detach is called on each interface before it becomes a combo item, the
                        ' same as for free interfaces in the router selection handler.
                        _SerialInterface.Detach()
                        _ComboBox.Items.Add(_SerialInterface)
                    End If
                End If
            Next
            _ComboBox.SelectedItem = _Interface
        Next
    End Sub

    ''' <summary>
    ''' Shared work for the eight router combos: recolours the combo, refreshes destination labels,
    ''' and rebuilds this node's interface list from the chosen router.
    ''' </summary>
    Private Sub ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(ByVal _NodeNumber As Integer, ByRef e As System.Windows.Controls.SelectionChangedEventArgs)
        ' SelectionChanged is a bubbling routed event; marking it handled stops it from reaching
        ' handlers further up the element tree.
        e.Handled = True
        ChangeBackgroundColorOfSourceRouterComboBox(_NodeNumber)
        HideDestinationLabelsThatHaveKeywordNoneAsTheirContent()
        Dim _ComboBoxRouter As ComboBox = GetSourceRouterComboBox(_NodeNumber)
        Dim _ComboBoxInterface As ComboBox = GetSourceInterfaceComboBox(_NodeNumber)
        _ComboBoxInterface.Items.Clear()
        _ComboBoxInterface.Items.Add("<none>")
        Select Case _ComboBoxRouter.SelectedIndex
            Case 0
                GetInterfaceControls(_NodeNumber).Visibility = Visibility.Hidden
            Case Is > 0
                GetInterfaceControls(_NodeNumber).Visibility = Visibility.Visible
                ' Maps the caption back to the topology child: with indexes {1, 3}, choosing
                ' "RouterB" at index 2 reads m_ListOfIndexes(1) = 3 and casts Children(3) to
                ' Router.
                Dim _SelectedRouter As Router = CType(m_CallingDevice.ParentTopology.Children(CInt(m_ListOfIndexes(_ComboBoxRouter.SelectedIndex - 1))), Router)
                For Each _Interface As DeviceInterface In _SelectedRouter.Interfaces
                    If _Interface.InterfaceType.ToLower = InterfaceTypes.Serial.ToString.ToLower Then
                        ' Only serial interfaces whose first connector slot is empty are offered;
                        ' a connected interface appears only when LoadSavedSettings adds back the
                        ' one a saved cloud uses.
                        If _Interface.Connector(0) Is Nothing Then
                            _Interface.Detach()
                            _ComboBoxInterface.Items.Add(_Interface)
                        End If
                    End If
                Next
        End Select
        _ComboBoxInterface.SelectedIndex = 0
        ChangeStateOfApplyButton()
    End Sub

    ''' <summary>
    ''' Maps a node (1–8) and destination (1–7) to its named DLCI box. Any other pair falls out of
    ''' the Select and returns Nothing, the default for a function without a Return.
    ''' </summary>
    Private Function GetDLCITextBox(ByVal _NodeNumber As Integer, ByVal _Destination As Integer) As TextBox
        Select Case _NodeNumber
            Case 1
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R1D1
                    Case 2
                        Return txtDLCI_R1D2
                    Case 3
                        Return txtDLCI_R1D3
                    Case 4
                        Return txtDLCI_R1D4
                    Case 5
                        Return txtDLCI_R1D5
                    Case 6
                        Return txtDLCI_R1D6
                    Case 7
                        Return txtDLCI_R1D7
                End Select
            Case 2
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R2D1
                    Case 2
                        Return txtDLCI_R2D2
                    Case 3
                        Return txtDLCI_R2D3
                    Case 4
                        Return txtDLCI_R2D4
                    Case 5
                        Return txtDLCI_R2D5
                    Case 6
                        Return txtDLCI_R2D6
                    Case 7
                        Return txtDLCI_R2D7
                End Select
            Case 3
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R3D1
                    Case 2
                        Return txtDLCI_R3D2
                    Case 3
                        Return txtDLCI_R3D3
                    Case 4
                        Return txtDLCI_R3D4
                    Case 5
                        Return txtDLCI_R3D5
                    Case 6
                        Return txtDLCI_R3D6
                    Case 7
                        Return txtDLCI_R3D7
                End Select
            Case 4
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R4D1
                    Case 2
                        Return txtDLCI_R4D2
                    Case 3
                        Return txtDLCI_R4D3
                    Case 4
                        Return txtDLCI_R4D4
                    Case 5
                        Return txtDLCI_R4D5
                    Case 6
                        Return txtDLCI_R4D6
                    Case 7
                        Return txtDLCI_R4D7
                End Select
            Case 5
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R5D1
                    Case 2
                        Return txtDLCI_R5D2
                    Case 3
                        Return txtDLCI_R5D3
                    Case 4
                        Return txtDLCI_R5D4
                    Case 5
                        Return txtDLCI_R5D5
                    Case 6
                        Return txtDLCI_R5D6
                    Case 7
                        Return txtDLCI_R5D7
                End Select
            Case 6
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R6D1
                    Case 2
                        Return txtDLCI_R6D2
                    Case 3
                        Return txtDLCI_R6D3
                    Case 4
                        Return txtDLCI_R6D4
                    Case 5
                        Return txtDLCI_R6D5
                    Case 6
                        Return txtDLCI_R6D6
                    Case 7
                        Return txtDLCI_R6D7
                End Select
            Case 7
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R7D1
                    Case 2
                        Return txtDLCI_R7D2
                    Case 3
                        Return txtDLCI_R7D3
                    Case 4
                        Return txtDLCI_R7D4
                    Case 5
                        Return txtDLCI_R7D5
                    Case 6
                        Return txtDLCI_R7D6
                    Case 7
                        Return txtDLCI_R7D7
                End Select
            Case 8
                Select Case _Destination
                    Case 1
                        Return txtDLCI_R8D1
                    Case 2
                        Return txtDLCI_R8D2
                    Case 3
                        Return txtDLCI_R8D3
                    Case 4
                        Return txtDLCI_R8D4
                    Case 5
                        Return txtDLCI_R8D5
                    Case 6
                        Return txtDLCI_R8D6
                    Case 7
                        Return txtDLCI_R8D7
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Maps node 1–8 to its router combo; any other number returns Nothing.
    ''' </summary>
    Private Function GetSourceRouterComboBox(ByVal _NodeNumber As Integer) As ComboBox
        Select Case _NodeNumber
            Case 1
                Return cboSourceR1
            Case 2
                Return cboSourceR2
            Case 3
                Return cboSourceR3
            Case 4
                Return cboSourceR4
            Case 5
                Return cboSourceR5
            Case 6
                Return cboSourceR6
            Case 7
                Return cboSourceR7
            Case 8
                Return cboSourceR8
        End Select
    End Function

    ''' <summary>
    ''' Replaces the edited cloud, if any, with a new Cloud built from the dialog. The work is
    ''' placed between two command delimiters, and further delimiters are disallowed until the end
    ''' so that calls made in between cannot insert their own.
    ''' </summary>
    Private Sub btnApplySettings_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnApplySettings.Click
        Dim _CommandManager As Invoker = m_CallingDevice.GetCommandManager
        _CommandManager.InsertCommandDelimiter()
        _CommandManager.DisallowFurtherDelimiters()
        ' The node-count items are ComboBoxItems whose content is the number itself, so CInt of
        ' the content gives the count directly.
        Dim _NumberOfNodes As Integer = CInt(CType(cboNumberOfNodes.SelectedItem, ComboBoxItem).Content)
        Dim _ListOfInterfaces As New ArrayList
        For Source As Integer = 1 To _NumberOfNodes
            _ListOfInterfaces.Add(GetSourceInterfaceComboBox(Source).SelectedItem)
        Next
        Dim _Topology As Topology = m_CallingDevice.ParentTopology
        ' This first Cloud only holds the DLCI strings; its Line values are passed to the Cloud
        ' built further down.
        Dim _Cloud As Cloud = New Cloud()
        ' Stays (-1, -1) for a new cloud; an edited cloud passes on its old position instead.
        Dim _InsertionPoint As New Point(-1, -1)
        If m_CallingDevice.DeviceType.ToString.ToLower = DeviceTypes.Cloud.ToString.ToLower Then
            _InsertionPoint.X = m_CallingDevice.XPos
            _InsertionPoint.Y = m_CallingDevice.YPos
            ' The old cloud is deleted before the new one is built from the same interfaces.
            m_CallingDevice.Delete()
        End If
        For S As Integer = 1 To _NumberOfNodes
            For D As Integer = 1 To _NumberOfNodes - 1
                ' Only the visible grid is copied: three nodes give S = 1–3 and D = 1–2, six DLCIs
                ' in all.
                _Cloud.DLCI(S, D) = GetDLCITextBox(S, D).Text
            Next
        Next
        Dim _Line As New ArrayList
        For L As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
            ' Collects Line for every node up to the maximum, not just the active ones.
            _Line.Add(_Cloud.Line(L))
        Next
        ' The result is not stored here; the constructor receives the topology, caption, position,
        ' interfaces and lines.
        _Cloud = New Cloud(_Topology, txtCloudCaption.Text, _InsertionPoint, _ListOfInterfaces, _Line)
        Me.Hide()
        m_CallingDevice.ParentTopology.UpdateChangeOccured()
        _CommandManager.AllowFurtherDelimiters()
        _CommandManager.InsertCommandDelimiter()
    End Sub

    ''' <summary>
    ''' Each router combo handler only passes its node number to the shared routine.
    ''' </summary>
    Private Sub cboSourceR1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR1.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(1, e)
    End Sub

    Private Sub cboSourceR2_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR2.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(2, e)
    End Sub

    Private Sub cboSourceR3_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR3.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(3, e)
    End Sub

    Private Sub cboSourceR4_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR4.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(4, e)
    End Sub

    Private Sub cboSourceR5_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR5.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(5, e)
    End Sub

    Private Sub cboSourceR6_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR6.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(6, e)
    End Sub

    Private Sub cboSourceR7_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR7.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(7, e)
    End Sub

    Private Sub cboSourceR8_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboSourceR8.SelectionChanged
        ExecuteRoutinesForWhenCBOSourceRouterSelectedItemChanged(8, e)
    End Sub

    ''' <summary>
    ''' Maps node 1–8 to the canvas whose visibility shows or hides that node's interface controls;
    ''' any other number returns Nothing.
    ''' </summary>
    Private Function GetInterfaceControls(ByVal _NodeNumber As Integer) As Canvas
        Select Case _NodeNumber
            Case 1
                Return cnvInterfaceVisibilityChanger_R1
            Case 2
                Return cnvInterfaceVisibilityChanger_R2
            Case 3
                Return cnvInterfaceVisibilityChanger_R3
            Case 4
                Return cnvInterfaceVisibilityChanger_R4
            Case 5
                Return cnvInterfaceVisibilityChanger_R5
            Case 6
                Return cnvInterfaceVisibilityChanger_R6
            Case 7
                Return cnvInterfaceVisibilityChanger_R7
            Case 8
                Return cnvInterfaceVisibilityChanger_R8
        End Select
    End Function

    ''' <summary>
    ''' Maps node 1–8 to its interface combo; any other number returns Nothing.
    ''' </summary>
    Private Function GetSourceInterfaceComboBox(ByVal _NodeNumber As Integer) As ComboBox
        Select Case _NodeNumber
            Case 1
                Return cboInterfaceR1
            Case 2
                Return cboInterfaceR2
            Case 3
                Return cboInterfaceR3
            Case 4
                Return cboInterfaceR4
            Case 5
                Return cboInterfaceR5
            Case 6
                Return cboInterfaceR6
            Case 7
                Return cboInterfaceR7
            Case 8
                Return cboInterfaceR8
        End Select
    End Function

    ''' <summary>
    ''' Red marks a node with no router chosen. The items are the caption strings from
    ''' m_ListOfCaptions, so CStr yields the caption.
    ''' </summary>
    Private Sub ChangeBackgroundColorOfSourceRouterComboBox(ByVal _NodeNumber As Integer)
        Dim _ComboBox As ComboBox = GetSourceRouterComboBox(_NodeNumber)
        Dim _SelectedItem As String = CStr(_ComboBox.SelectedItem)
        If _SelectedItem = "<none>" Then
            _ComboBox.Background = Brushes.Red
        Else
            _ComboBox.Background = Brushes.White
        End If
    End Sub

    Private Sub UnselectThisNodesValueFromNodesWhereItWasPreviouslySelected(ByVal _NumberOfSelectedNode As Integer)
        Dim _SelectedItem As String = CStr(GetSourceRouterComboBox(_NumberOfSelectedNode).SelectedItem)
        For N As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
            Dim _ComboBox As ComboBox = GetSourceRouterComboBox(N)
            If N <> _NumberOfSelectedNode Then
                If CStr(_ComboBox.SelectedItem) = _SelectedItem And CStr(_ComboBox.SelectedItem) <> "<none>" Then
                    _ComboBox.SelectedItem = "<none>"
                End If
            End If
        Next
    End Sub

    Private Sub HideDestinationLabelsThatHaveKeywordNoneAsTheirContent()
        Dim _Destination As New Label
        For IndexNodeNumber As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
            For IndexDestination As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfDestinations
                _Destination = GetDestinationLabel(IndexNodeNumber, IndexDestination)
                Dim _Content As String = CStr(_Destination.Content)
                If _Content = "<none>" Then
                    _Destination.Visibility = Visibility.Hidden
                Else
                    _Destination.Visibility = Visibility.Visible
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Shows DLCI boxes for destinations 1 to node count minus one and hides the rest for every
    ''' node row, including rows of hidden nodes.
    ''' </summary>
    Private Sub HideDLCIsBeyondTheNumberOfNodesMinusOne()
        ' Despite the name, this holds node count minus one: index 1 means three nodes, so
        ' destinations 1–2 stay visible and 3–7 are hidden.
        Dim _NumberOfNodes As Integer = cboNumberOfNodes.SelectedIndex + 1
        For IndexNodeNumber As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
            For IndexDestination As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfDestinations
                Select Case IndexDestination
                    Case Is <= _NumberOfNodes
                        GetDLCITextBox(IndexNodeNumber, IndexDestination).Visibility = Visibility.Visible
                    Case Is > _NumberOfNodes
                        GetDLCITextBox(IndexNodeNumber, IndexDestination).Visibility = Visibility.Hidden
                End Select
            Next
        Next
    End Sub

    Private Function GetDestinationLabel(ByVal _NodeNumber As Integer, ByVal _Destination As Integer) As Label
        Select Case _NodeNumber
            Case 1
                Select Case _Destination
                    Case 1
                        Return lblDestination_R1D1
                    Case 2
                        Return lblDestination_R1D2
                    Case 3
                        Return lblDestination_R1D3
                    Case 4
                        Return lblDestination_R1D4
                    Case 5
                        Return lblDestination_R1D5
                    Case 6
                        Return lblDestination_R1D6
                    Case 7
                        Return lblDestination_R1D7
                End Select
            Case 2
                Select Case _Destination
                    Case 1
                        Return lblDestination_R2D1
                    Case 2
                        Return lblDestination_R2D2
                    Case 3
                        Return lblDestination_R2D3
                    Case 4
                        Return lblDestination_R2D4
                    Case 5
                        Return lblDestination_R2D5
                    Case 6
                        Return lblDestination_R2D6
                    Case 7
                        Return lblDestination_R2D7
                End Select
            Case 3
                Select Case _Destination
                    Case 1
                        Return lblDestination_R3D1
                    Case 2
                        Return lblDestination_R3D2
                    Case 3
                        Return lblDestination_R3D3
                    Case 4
                        Return lblDestination_R3D4
                    Case 5
                        Return lblDestination_R3D5
                    Case 6
                        Return lblDestination_R3D6
                    Case 7
                        Return lblDestination_R3D7
                End Select
            Case 4
                Select Case _Destination
                    Case 1
                        Return lblDestination_R4D1
                    Case 2
                        Return lblDestination_R4D2
                    Case 3
                        Return lblDestination_R4D3
                    Case 4
                        Return lblDestination_R4D4
                    Case 5
                        Return lblDestination_R4D5
                    Case 6
                        Return lblDestination_R4D6
                    Case 7
                        Return lblDestination_R4D7
                End Select
            Case 5
                Select Case _Destination
                    Case 1
                        Return lblDestination_R5D1
                    Case 2
                        Return lblDestination_R5D2
                    Case 3
                        Return lblDestination_R5D3
                    Case 4
                        Return lblDestination_R5D4
                    Case 5
                        Return lblDestination_R5D5
                    Case 6
                        Return lblDestination_R5D6
                    Case 7
                        Return lblDestination_R5D7
                End Select
            Case 6
                Select Case _Destination
                    Case 1
                        Return lblDestination_R6D1
                    Case 2
                        Return lblDestination_R6D2
                    Case 3
                        Return lblDestination_R6D3
                    Case 4
                        Return lblDestination_R6D4
                    Case 5
                        Return lblDestination_R6D5
                    Case 6
                        Return lblDestination_R6D6
                    Case 7
                        Return lblDestination_R6D7
                End Select
            Case 7
                Select Case _Destination
                    Case 1
                        Return lblDestination_R7D1
                    Case 2
                        Return lblDestination_R7D2
                    Case 3
                        Return lblDestination_R7D3
                    Case 4
                        Return lblDestination_R7D4
                    Case 5
                        Return lblDestination_R7D5
                    Case 6
                        Return lblDestination_R7D6
                    Case 7
                        Return lblDestination_R7D7
                End Select
            Case 8
                Select Case _Destination
                    Case 1
                        Return lblDestination_R8D1
                    Case 2
                        Return lblDestination_R8D2
                    Case 3
                        Return lblDestination_R8D3
                    Case 4
                        Return lblDestination_R8D4
                    Case 5
                        Return lblDestination_R8D5
                    Case 6
                        Return lblDestination_R8D6
                    Case 7
                        Return lblDestination_R8D7
                End Select
        End Select
    End Function

    Private Sub cboInterface_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboInterfaceR8.SelectionChanged, cboInterfaceR7.SelectionChanged, cboInterfaceR6.SelectionChanged, cboInterfaceR5.SelectionChanged, cboInterfaceR4.SelectionChanged, cboInterfaceR3.SelectionChanged, cboInterfaceR2.SelectionChanged, cboInterfaceR1.SelectionChanged
        With CType(sender, ComboBox)
            Select Case .SelectedIndex
                Case 0
                    .Background = Brushes.Red
                Case Else
                    .Background = Brushes.White
            End Select
        End With
        ChangeStateOfApplyButton()
    End Sub

    ''' <summary>
    ''' Maps node 1–8 to the border that frames that node's controls; any other number returns
    ''' Nothing.
    ''' </summary>
    Private Function GetNode(ByVal _NodeNumber As Integer) As Border
        Select Case _NodeNumber
            Case 1
                Return bdrR1
            Case 2
                Return bdrR2
            Case 3
                Return bdrR3
            Case 4
                Return bdrR4
            Case 5
                Return bdrR5
            Case 6
                Return bdrR6
            Case 7
                Return bdrR7
            Case 8
                Return bdrR8
        End Select
    End Function

    ''' <summary>
    ''' Shows node panels up to the chosen count and resets the nodes beyond it. Any exception
    ''' raised inside the update ends it without further action.
    ''' </summary>
    Private Sub cboNumberOfNodes_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboNumberOfNodes.SelectionChanged
        Dim _NumberOfNodes As Integer = cboNumberOfNodes.SelectedIndex + 2
        Try
            For IndexN As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
                ' GetNode returns Nothing while the border fields are still unassigned, for
                ' example if this event fires while the window is still being built; the update
                ' then stops.
                If GetNode(IndexN) Is Nothing Then Exit Sub
                Select Case IndexN
                    Case Is <= _NumberOfNodes
                        GetNode(IndexN).Visibility = Visibility.Visible
                    Case Is > _NumberOfNodes
                        GetNode(IndexN).Visibility = Visibility.Hidden
                        GetSourceRouterComboBox(IndexN).SelectedIndex = 0
                        For IndexCounter As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfDestinations
                            GetDLCITextBox(IndexN, IndexCounter).Clear()
                        Next
                End Select
            Next
            HideDLCIsBeyondTheNumberOfNodesMinusOne()
            ' The Apply check is only run once the window is visible; before that, the router and
            ' interface handlers refresh it.
            If Visibility = Windows.Visibility.Visible Then ChangeStateOfApplyButton()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Revalidates on every caption or DLCI edit.
    ''' </summary>
    Private Sub TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtCloudCaption.TextChanged
        ChangeStateOfApplyButton()
    End Sub

    Private Sub FrameRelayConnections_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles FrameRelayConnections.Loaded
        AttachTextChangedEventToTextBoxes()
    End Sub

    ''' <summary>
    ''' Run from Loaded, so the DLCI boxes only start revalidating once the window has loaded. The
    ''' caption box is also wired by the Handles clause, so a caption edit runs the check twice with
    ''' the same result.
    ''' </summary>
    Private Sub AttachTextChangedEventToTextBoxes()
        AddHandler txtCloudCaption.TextChanged, AddressOf TextChanged
        For IndexNodeNumber As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfNodes
            For IndexDestination As Integer = 1 To NetworkDesigner.Miscellaneous.GlobalVariables.maximumNumberOfDestinations
                AddHandler GetDLCITextBox(IndexNodeNumber, IndexDestination).TextChanged, AddressOf TextChanged
            Next
        Next
    End Sub

    ''' <summary>
    ''' Despite its name, _EnableApplyButton is set True when any required field is missing, and
    ''' True disables Apply and shows the incomplete-information label.
    ''' </summary>
    Private Sub ChangeStateOfApplyButton()
        Dim _EnableApplyButton As Boolean = False
        Dim _NormalColor As Brush = Brushes.White
        Dim _UIAlertColor As Brush = Brushes.Red
        ' The check only looks for empty text; any non-empty caption or DLCI passes.
        If txtCloudCaption.Text = "" Then
            _EnableApplyButton = True
            txtCloudCaption.Background = _UIAlertColor
        Else
            txtCloudCaption.Background = _NormalColor
        End If
        ' With three nodes (index 1), nodes 1–3 need a router and an interface, and DLCI boxes
        ' D1–D2 are checked for each, six boxes in all; boxes beyond those are not recoloured.
        For N As Integer = 1 To cboNumberOfNodes.SelectedIndex + 2
            If GetSourceRouterComboBox(N).SelectedIndex = 0 Or _
            GetSourceInterfaceComboBox(N).SelectedIndex = 0 Then _EnableApplyButton = True
            For D As Integer = 1 To cboNumberOfNodes.SelectedIndex + 1
                Dim _TextBox As TextBox = GetDLCITextBox(N, D)
                If _TextBox.Text = "" Then
                    _EnableApplyButton = True
                    _TextBox.Background = _UIAlertColor
                Else
                    _TextBox.Background = _NormalColor
                End If
            Next
        Next
        If _EnableApplyButton Then
            btnApplySettings.IsEnabled = False
            lblIncompleteInformation.Visibility = System.Windows.Visibility.Visible
        Else
            btnApplySettings.IsEnabled = True
            lblIncompleteInformation.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

#End Region

    Public Sub New()
        Me.InitializeComponent()
        ' Making the main window the owner keeps this dialog above it and minimises it with it.
        Me.Owner = Application.Current.MainWindow
    End Sub

End Class
