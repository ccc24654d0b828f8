Imports System.Windows
Imports System.Windows.Controls
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Interfaces
Imports Selnero.NetworkDesigner.Miscellaneous


Public Class NewConnections

#Region " Member Variables and Associated Properties "

    ''' <summary>
    ''' Kept in the same order as the captions in cboRemoteDevices. UpdateTheRemoteInterfaces looks
    ''' up the chosen device here by that combo box's SelectedIndex, so the two must be filled
    ''' together.
    ''' </summary>
    Private listOfRemoteDevices As New ArrayList
    Private m_CallingDevice As New Device

#End Region

#Region " Class Constructor "

    ''' <summary>
    ''' Application.Current.MainWindow must already exist when this dialog is constructed.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Owner = Application.Current.MainWindow ' sets an owner for the window (so that always appears in front)

    End Sub

#End Region

#Region " Master Methods "

    ''' <summary>
    ''' Entry point for each use of the dialog. Call it before showing the window.
    ''' </summary>
    Public Sub GenerateSelections(ByVal _callingDevice As Device)

        ' Store the device before building the type list, because
        ' GenerateInterfaceTypesSupportedByTheCallingDevice reads m_CallingDevice to decide which
        ' types to offer.
        m_CallingDevice = _callingDevice

        'Procedure that generates connections of all kinds.
        Call GenerateInterfaceTypesSupportedByTheCallingDevice()

        With _callingDevice
            Me.Title = "New Connection: " & .Caption
            tbLocalDevice.Text = .Caption
            lblModelName.Text = .Model
            lblSeries.Text = .Series
            lblDeviceType.Text = .DeviceType
        End With

        ' The dialog is hidden rather than closed and reused, so the previous call's remote
        ' devices must be dropped.
        listOfRemoteDevices.Clear()

        Dim item As Object

        ' Only children that are Device objects are kept. Other items on the canvas are skipped.
        For Each item In _callingDevice.ParentTopology.Children

            'Add other devices that are located at the network design canvas to the array.
            Dim d As Device = TryCast(item, Device)

            If d IsNot Nothing Then
                ' Devices are compared by caption, so any other device with the same caption as
                ' the calling device is also left out of the remote list.
                If d.Caption <> _callingDevice.Caption Then
                    listOfRemoteDevices.Add(d)
                End If
            End If

        Next

        ' generates the top most list of the connect dialog (the local interfaces on the calling device)
        Call PopulateTheLocalInterfaces()

    End Sub

    ''' <summary>
    ''' Every device is offered All, Console and Ethernet. Switches and routers also get
    ''' FastEthernet and GigabitEthernet. Only routers get BRI and Serial.
    ''' </summary>
    Private Sub GenerateInterfaceTypesSupportedByTheCallingDevice()

        'Generated the list of all possible Interface types supported by the Calling-Device (sender object)
        'and which resides in the cbo combo box

        cboInterfaceType.Items.Clear()

        Dim all As New ComboBoxItem
        all.Content = "All"
        Dim consoleItem As New ComboBoxItem
        consoleItem.Content = "Console"
        Dim ethernet As New ComboBoxItem
        ethernet.Content = "Ethernet"
        Dim fastEthernet As New ComboBoxItem
        fastEthernet.Content = "FastEthernet"
        Dim gigabitEthernet As New ComboBoxItem
        gigabitEthernet.Content = "GigabitEthernet"
        Dim bri As New ComboBoxItem
        bri.Content = "BRI"
        Dim serial As New ComboBoxItem
        serial.Content = "Serial"

        With cboInterfaceType.Items

            .Clear()
            .Add(all)
            .Add(consoleItem)
            .Add(ethernet)

            If m_CallingDevice.DeviceType.ToString = DeviceTypes.Switch.ToString Or _
        m_CallingDevice.DeviceType.ToString = DeviceTypes.Router.ToString Then

                .Add(fastEthernet)
                .Add(gigabitEthernet)

                If m_CallingDevice.DeviceType.ToString = DeviceTypes.Router.ToString Then

                    .Add(bri)
                    .Add(serial)

                End If

            End If

        End With

        ' While the window is hidden, the SelectionChanged handler ignores this change. That is
        ' why GenerateSelections fills the local interfaces itself afterwards.
        cboInterfaceType.SelectedIndex = 0


    End Sub

#End Region

#Region "Generate Local and Remote Interfaces"

    ''' <summary>
    ''' Fills the free and connected local lists for the chosen type and resets the remote side. It
    ''' depends on cboInterfaceType holding ComboBoxItem entries whose text is the filter.
    ''' </summary>
    Private Sub PopulateTheLocalInterfaces()

        Dim connected As Boolean = True ' Represents that the interface is connected or disconnected

        'Operations that consider the cboInterfaceType as the index value for the local device interfaces to be pouplated in the cbo (cboDisconnectedLocal) combo box.
        cboDisconnectedLocalInterfaces.Items.Clear()

        lstConnectedLocalInterfaces.Items.Clear()

        cboRemoteDevices.Items.Clear()

        cboDisconnectedRemoteInterfaces.Items.Clear()

        lblNoRemoteDevices.Visibility = Windows.Visibility.Collapsed
        lblNoRemoteInterfaces.Visibility = Windows.Visibility.Collapsed
        cnvConnectedRemoteInterfaces.Visibility = Windows.Visibility.Collapsed

        ' The item text is the filter. "All" matches every interface, and any other text is
        ' compared case-insensitively with each interface's InterfaceType.
        Dim selectedType As String = CType(cboInterfaceType.SelectedItem, ComboBoxItem).Content.ToString

        Select Case selectedType.ToLower

            Case "all"

                ' find all the interfaces that can be added to the device based on the selected InterfaceType property
                For Each sourceInt As DeviceInterface In m_CallingDevice.Interfaces

                    ' calls the detach method which checks to see if there is already a connection present before doing anything
                    sourceInt.Detach()

                    ' puts the item in the correct listbox - this all needs to be cleaned up, but I'm not sure there will ever be
                    ' an occassion where the locked state of the interface doesn't correspond to what listbox the item will fall in.
                    Select Case sourceInt.Locked

                        ' Locked is read only after Detach has run, so the list reflects the state
                        ' Detach leaves behind.
                        Case False

                            If sourceInt.Locked Then

                                lstConnectedLocalInterfaces.Items.Add(sourceInt)
                            Else
                                cboDisconnectedLocalInterfaces.Items.Add(sourceInt)
                            End If


                        ' connected is True, so locked interfaces go to the connected list and
                        ' unlocked ones to the free list.
                        Case connected

                            lstConnectedLocalInterfaces.Items.Add(sourceInt)

                    End Select
                Next

            Case Else

                For Each sourceInt As DeviceInterface In m_CallingDevice.Interfaces

                    ' checks to see if the source interface matches the requsted type
                    If sourceInt.InterfaceType.ToLower = selectedType.ToLower Then

                        ' calls the detach method which checks to see if there is already a connection present before doing anything
                        sourceInt.Detach()

                        ' puts the item in the correct listbox - this all needs to be cleaned up, but I'm not sure there will ever be
                        ' an occassion where the locked state of the interface doesn't correspond to what listbox the item will fall in.
                        Select Case sourceInt.Locked

                            Case False ' not connected

                                cboDisconnectedLocalInterfaces.Items.Add(sourceInt)

                            Case connected

                                lstConnectedLocalInterfaces.Items.Add(sourceInt)

                        End Select

                    End If

                Next

        End Select

        ' checks the number of interfaces in the disconnected interfaces combobox
        Select Case cboDisconnectedLocalInterfaces.Items.Count

            ' With no free local port there is nothing to pair, so the remote device and interface
            ' panels are hidden.
            Case 0

                lblNoLocalInterfaces.Visibility = Windows.Visibility.Visible

                cnvRemoteDevice.Visibility = Windows.Visibility.Collapsed
                cnvRemoteInterface.Visibility = Windows.Visibility.Collapsed

            Case Else

                lblNoLocalInterfaces.Visibility = Windows.Visibility.Collapsed
                ' Clearing left the index at -1, so setting 0 always raises SelectionChanged,
                ' which fills the remote devices.
                cboDisconnectedLocalInterfaces.SelectedIndex = 0

                cnvRemoteDevice.Visibility = Windows.Visibility.Visible


        End Select

        ' Setting IsChecked in code does not raise Click, so this resets the mode without running
        ' optPointToPoint_Click.
        optPointToPoint.IsChecked = True

    End Sub

#End Region

#Region " Visibility Management for all Constrols "

    Private Sub cboInterfaceType_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboInterfaceType.SelectionChanged

        ' the index of cboInterfaceType may have been reset to -1, so it is checked before the interfaces are repopulated

        If Me.Visibility = Windows.Visibility.Visible And cboInterfaceType.SelectedIndex > -1 Then

            'Reset lstLocalInterfaces.
            PopulateTheLocalInterfaces()

            Call Me.ChangeVisbilityOfInterfaceConfigurationDetails()

            Call Me.ChangeEnabledStatusOfBtnConnect()

        End If

    End Sub

    ''' <summary>
    ''' Clearing this list in PopulateTheLocalInterfaces also lands here with no items, which takes
    ''' the HideControls path.
    ''' </summary>
    Private Sub cboDisconnectedLocalInterfaces_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboDisconnectedLocalInterfaces.SelectionChanged
        'Individual controls enabling and disabling for porper UI feedback.

        If cboDisconnectedLocalInterfaces.Items.Count > 0 Then

            UpdateTheRemoteDevices()

        Else

            HideControls()

            ' HideControls collapses cnvLocalInterface, and the "no available interfaces" label
            ' sits inside it, so the panel is shown again.
            cnvLocalInterface.Visibility = Windows.Visibility.Visible

            lblNoLocalInterfaces.Visibility = Windows.Visibility.Visible

        End If

        Call Me.ChangeVisbilityOfInterfaceConfigurationDetails()


    End Sub

#Region " Control Visibility Toggle "

    ''' <summary>
    ''' cnvSerialConnectionType is not collapsed here, so the Point to Point and Frame Relay options
    ''' stay reachable after frame relay hides everything else.
    ''' </summary>
    Private Sub HideControls()
        ' grab all the objects with the visibility property
        Dim visible As System.Windows.Visibility = Windows.Visibility.Visible
        Dim collapsed As System.Windows.Visibility = Windows.Visibility.Collapsed

        ' collapse everything
        cnvLocalInterface.Visibility = collapsed
        cnvConnectedLocalInterfaces.Visibility = collapsed
        cnvLocalISDNSettings.Visibility = collapsed
        cnvConnectedRemoteInterfaces.Visibility = collapsed
        cnvRemoteDevice.Visibility = collapsed
        cnvRemoteInterface.Visibility = collapsed
        cnvRemoteISDNSettings.Visibility = collapsed
        lblNoLocalInterfaces.Visibility = collapsed
        lblNoRemoteDevices.Visibility = collapsed
        lblNoRemoteInterfaces.Visibility = collapsed
        cnvISDNSwitchType.Visibility = collapsed
        optRemoteDCE.Visibility = collapsed
        optLocalDCE.Visibility = collapsed
    End Sub

#End Region

#End Region

#Region " Frame Relay and Point to Point Controls and Events "

    ''' <summary>
    ''' Frame relay needs no port choices here. ChangeEnabledStatusOfBtnConnect only checks the
    ''' lists in point-to-point mode, so Connect stays enabled.
    ''' </summary>
    Private Sub optFrameRelay_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles optFrameRelay.Click

        'Enables the framerelay options.

        HideControls()

        Call Me.ChangeEnabledStatusOfBtnConnect()

    End Sub

    Private Sub optPointToPoint_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles optPointToPoint.Click
        ' PopulateTheLocalInterfaces moves the selection back to the first port, so the user's
        ' choice is saved first and restored after.
        Dim selectedIndex As Integer = cboDisconnectedLocalInterfaces.SelectedIndex

        PopulateTheLocalInterfaces()

        cboDisconnectedLocalInterfaces.SelectedIndex = selectedIndex

        Call Me.ChangeEnabledStatusOfBtnConnect()

    End Sub

#End Region

#Region " Button Connect and Cancel Operations "

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnConnect.Click

        'Connection button clicked
        If optFrameRelay.IsChecked = True Then

            ' need to hide the new connections window first, so it doesn't overlay the framerelay connections dialog
            Me.Hide()
            GlobalVariables.FrameRelayConnectionsDialog.Display(m_CallingDevice)

        ElseIf optFrameRelay.IsChecked = False Then

            ' In point-to-point mode Connect is enabled only when the local, remote device and
            ' remote interface lists are all non-empty.
            Dim sourceInt As DeviceInterface = CType(cboDisconnectedLocalInterfaces.SelectedItem, DeviceInterface)
            Dim destinationInt As DeviceInterface = CType(cboDisconnectedRemoteInterfaces.SelectedItem, DeviceInterface)
            Dim sourceSerialInt As SerialInterface
            Dim destinationSerialInt As SerialInterface
            Dim sourceBriInt As BriInterface
            Dim destinationBriInt As BriInterface


            If sourceInt.InterfaceType = NetworkDesigner.Interfaces.InterfaceTypes.Serial.ToString Then

                ' cast each DeviceInterface as a SerialInterface
                sourceSerialInt = CType(sourceInt, SerialInterface)
                ' Apart from the Ethernet family, the remote list holds only interfaces whose
                ' InterfaceType equals the source's, so the destination is also serial here.
                destinationSerialInt = CType(destinationInt, SerialInterface)

                ' configure the connection type for the serial connector
                If optLocalDCE.IsChecked Then
                    ' Exactly one end is DCE (the clock source). If Local DCE is not checked,
                    ' including when neither option was picked, the remote end becomes DCE.
                    sourceSerialInt.DCE = True
                    destinationSerialInt.DCE = False
                Else
                    sourceSerialInt.DCE = False
                    destinationSerialInt.DCE = True
                End If

                ' cast each serial interface as a device interface so we can use the same ConnectToThisInterface method
                sourceInt = sourceSerialInt
                destinationInt = destinationSerialInt

            End If

            If sourceInt.InterfaceType = NetworkDesigner.Interfaces.InterfaceTypes.BRI.ToString Then

                ' cast each DeviceInterface as a BriInterface
                sourceBriInt = CType(sourceInt, BriInterface)
                destinationBriInt = CType(destinationInt, BriInterface)

                ' set the source and destination interface variables
                With sourceBriInt
                    .DialerString = txtLocalDialerString.Text
                    .SpidOne = txtLocalSpid1.Text
                    .SpidTwo = txtLocalSpid2.Text
                    ' Both ends get the single switch type chosen in cboISDNSwitchType.
                    .IsdnSwitchType = cboISDNSwitchType.SelectedValue.ToString
                End With

                ' set the source and destination interface variables
                With destinationBriInt
                    .DialerString = txtRemoteDialerString.Text
                    .SpidOne = txtRemoteSpid1.Text
                    .SpidTwo = txtRemoteSpid2.Text
                    .IsdnSwitchType = cboISDNSwitchType.SelectedValue.ToString
                End With

                ' cast each bri interface as a device interface so we can use the same ConnectToThisInterface method
                sourceInt = sourceBriInt
                destinationInt = destinationBriInt

            End If

            ' by now, we should be in a point-to-point connection.  the interfaces have already been cast properly
            ' so now we create all the connecting logic
            sourceInt.ConnectToThisInterface(destinationInt)

            ' update the device changed flag so the save button lights up when we are ready to save the design
            m_CallingDevice.ParentTopology.UpdateChangeOccured()

            ' Hidden, not closed, so the same window can be used for the next connection.
            Me.Hide()

        End If

        'Levaing the networkDesigner page in focus in case when no connection is established.
        m_CallingDevice.ParentTopology.BringAllDevicesToFront()

    End Sub

    Private Sub NewConnections_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        'Populating the ISDN switch types into the cboISDNSwitchType combo box
        Dim interfaceTypes As NVDataTable = NVDataTable.GetInstance

        ' The query is deferred and runs when the combo box reads ItemsSource. Rows whose Series
        ' equals the ISDN connector name supply their Model as a switch type.
        Dim series = From row As NVDataRow In interfaceTypes
                     Where row.Series = NetworkDesigner.Connectors.ConnectorTypes.ISDN.ToString
                     Select row.Model

        Me.cboISDNSwitchType.ItemsSource = series

        ' Loaded fires when the window is first shown, so the first switch type is preselected
        ' once.
        Me.cboISDNSwitchType.SelectedIndex = 0

    End Sub

    Private Sub UpdateTheRemoteDevices()
        'Procedure Called:
        'cboDisconnectedLocalInterfaces_SelectionChanged - when a device interface is selected from the cbo combobox.
        'Lists the other devices that exist in the design canvas area in the cboRemoteDevices combobox.

        If listOfRemoteDevices.Count = 0 Then
            lblNoRemoteDevices.Visibility = Windows.Visibility.Visible
            cnvRemoteInterface.Visibility = Windows.Visibility.Collapsed
        Else

            cnvRemoteInterface.Visibility = Windows.Visibility.Visible
            lblNoRemoteDevices.Visibility = Windows.Visibility.Collapsed

            'Copy the available devices on the design canvas to the cboRemoteDevices combo box.
            cboRemoteDevices.Items.Clear()

            ' Captions are added in list order, so item N in cboRemoteDevices is
            ' listOfRemoteDevices(N). Sorting or filtering one without the other would connect to
            ' the wrong device.
            For Each remoteDevice As Device In listOfRemoteDevices
                cboRemoteDevices.Items.Add(remoteDevice.Caption)
            Next

            'Select the first item in the cboRemoteDevices combo box.
            cboRemoteDevices.SelectedIndex = 0

        End If

        'Setting the visibility index for the whole NewConnections form.
        Call Me.ChangeVisbilityOfInterfaceConfigurationDetails()

    End Sub

    Private Sub cboRemoteDevices_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboRemoteDevices.SelectionChanged
        ' Clearing cboRemoteDevices raises this event with no items. The guard skips the lookup by
        ' SelectedIndex in that case.
        If cboRemoteDevices.Items.Count > 0 Then

            UpdateTheRemoteInterfaces()

        End If

        Call Me.ChangeVisbilityOfInterfaceConfigurationDetails()

    End Sub

    ''' <summary>
    ''' Lists the chosen remote device's ports that can pair with the selected local port, split
    ''' into free and connected.
    ''' </summary>
    Private Sub UpdateTheRemoteInterfaces()
        'Procedure Description: Populates the interfaces of the selected remote device

        Dim connected As Boolean = True

        cboDisconnectedRemoteInterfaces.Items.Clear()

        lstConnectedRemoteInterfaces.Items.Clear()

        Dim selectedType As String = CType(cboInterfaceType.SelectedItem, ComboBoxItem).Content.ToString


        ' grab the device that was selected from the remote devices combobox (the destination device)
        Dim remoteDevice As Device = CType(listOfRemoteDevices.Item(cboRemoteDevices.SelectedIndex), Device)

        ' grab the source interface that was just selected
        Dim sourceInt As DeviceInterface = CType(cboDisconnectedLocalInterfaces.SelectedItem, DeviceInterface)

        ' checks the availability of interfaces that are of the same type as the chosen interface, matching available interfaces by type
        ' to add to the destination interfaces combo box
        If sourceInt IsNot Nothing Then

            ' checks to see if the remoteDevice interface count
            Dim interfaceCount As Integer = remoteDevice.Interfaces.Count

            Select Case interfaceCount

                ' A remote device without interfaces shows the "no available interfaces" label in
                ' place of the interface panel.
                Case 0

                    cnvRemoteISDNSettings.Visibility = Windows.Visibility.Collapsed
                    cnvRemoteInterface.Visibility = Windows.Visibility.Collapsed
                    lblNoRemoteInterfaces.Visibility = Windows.Visibility.Visible

                Case Is > 0

                    lblNoRemoteInterfaces.Visibility = Windows.Visibility.Collapsed
                    cnvRemoteInterface.Visibility = Windows.Visibility.Visible

                    ' Any Ethernet-family type pairs with any other. "Ethernet", "FastEthernet"
                    ' and "GigabitEthernet" all contain "Ethernet", so a FastEthernet port can
                    ' link to a GigabitEthernet port.
                    If sourceInt.InterfaceType.Contains(NetworkDesigner.Interfaces.InterfaceTypes.Ethernet.ToString) Then

                        ' go through each of the device interfaces and look for all the ethernet types
                        For Each remoteInt As DeviceInterface In remoteDevice.Interfaces

                            ' Detach runs before Locked is read, as on the local side.
                            If remoteInt.InterfaceType.Contains(NetworkDesigner.Interfaces.InterfaceTypes.Ethernet.ToString) Then

                                ' check to see if the interface is already a part of another connection
                                remoteInt.Detach()

                                Select Case remoteInt.Locked

                                    Case False ' not connected

                                        cboDisconnectedRemoteInterfaces.Items.Add(remoteInt)

                                    Case connected

                                        lstConnectedRemoteInterfaces.Items.Add(remoteInt)

                                End Select

                            End If

                        Next

                    Else

                        ' go through each of the device interfaces and look for interfaces that match the interface type of the selected
                        ' device interface
                        For Each remoteInt As DeviceInterface In remoteDevice.Interfaces


                            ' Other types must match exactly, and this comparison is
                            ' case-sensitive, unlike the local filter.
                            If remoteInt.InterfaceType = sourceInt.InterfaceType Then

                                ' check to see if the interface is already a part of another connection
                                remoteInt.Detach()

                                Select Case remoteInt.Locked

                                    Case False ' not connected

                                        cboDisconnectedRemoteInterfaces.Items.Add(remoteInt)

                                    Case connected

                                        lstConnectedRemoteInterfaces.Items.Add(remoteInt)

                                End Select

                            End If

                        Next

                    End If

            End Select
        End If


        ' check to see if any disconnected, matching devices were found
        ' if so hide the warning message
        Dim items As Integer = cboDisconnectedRemoteInterfaces.Items.Count

        ' This also covers a missing local selection, which leaves the remote list empty.
        If items = 0 Then
            lblNoRemoteInterfaces.Visibility = Windows.Visibility.Visible
        Else
            lblNoRemoteInterfaces.Visibility = Windows.Visibility.Collapsed
            ' Selecting the first free remote port raises SelectionChanged, which updates the DCE,
            ' ISDN and connected-list panels and the Connect button.
            cboDisconnectedRemoteInterfaces.SelectedIndex = 0
        End If

    End Sub
 
    Private Sub cboDisconnectedRemoteInterfaces_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboDisconnectedRemoteInterfaces.SelectionChanged

        If cboDisconnectedRemoteInterfaces.Items.Count > 0 Then

            cnvConnectedRemoteInterfaces.Visibility = Windows.Visibility.Visible

        End If

        Call Me.ChangeVisbilityOfInterfaceConfigurationDetails()

        Call Me.ChangeEnabledStatusOfBtnConnect()

    End Sub

#Region " Visibility Toggle Functions"
    ''' <summary>
    ''' The order matters only in that all four read the current list contents. Call this after any
    ''' list is refilled.
    ''' </summary>
    Private Sub ChangeVisbilityOfInterfaceConfigurationDetails()
        ' handles changing the visibility of the following items
        ' serial connection type selector
        ' DCE selector
        ' BRI configuration
        ' interconnected interfaces

        ' call the method to configure the visibility of the serial connection type selection control 
        Call Me.ChangeVisibilityOfSerialConnectionTypeSelector()

        ' call the method to configure the visibility of the DCE selector control 
        Call Me.ChangeVisibilityOfDCESelector()

        ' call the method to configure the visibility of the BRI configuration controls 
        Call Me.ChangeVisibilityOfBRIConfigurations()

        ' call the method to configure the visibility of the interconnected interfaces controls
        Call Me.ChangeVisibilityOfConnectedInterfaces()

    End Sub


    Private Sub ChangeVisibilityOfDCESelector()

        Dim visible As System.Windows.Visibility = Windows.Visibility.Visible
        Dim collapsed As System.Windows.Visibility = Windows.Visibility.Collapsed

        Dim serialType As String = NetworkDesigner.Interfaces.InterfaceTypes.Serial.ToString.ToLower

        ' The DCE choice is shown only in point-to-point mode, when a remote device exists and
        ' both selected ports are serial.
        If cboDisconnectedLocalInterfaces.Items.Count = 0 Or optFrameRelay.IsChecked = True Then

            optRemoteDCE.Visibility = collapsed
            optLocalDCE.Visibility = collapsed

        Else

            Select Case cboRemoteDevices.Items.Count

                Case 0

                    optRemoteDCE.Visibility = collapsed
                    optLocalDCE.Visibility = collapsed

                Case Is > 0

                    Select Case cboDisconnectedRemoteInterfaces.Items.Count

                        Case 0

                            optRemoteDCE.Visibility = collapsed
                            optLocalDCE.Visibility = collapsed

                        Case Is > 0

                            If CType(cboDisconnectedLocalInterfaces.SelectedItem, DeviceInterface).InterfaceType.ToLower = serialType And _
                            CType(cboDisconnectedRemoteInterfaces.SelectedItem, DeviceInterface).InterfaceType.ToLower = serialType Then

                                optRemoteDCE.Visibility = visible
                                optLocalDCE.Visibility = visible

                            Else

                                optRemoteDCE.Visibility = collapsed
                                optLocalDCE.Visibility = collapsed

                            End If

                    End Select

            End Select

        End If

    End Sub

    ''' <summary>
    ''' A side's connected-ports panel is always shown while it has free ports. Otherwise it appears
    ''' only if that side has connected ports.
    ''' </summary>
    Private Sub ChangeVisibilityOfConnectedInterfaces()
        ' how we test this depends on the existence of both source and destination interfaces.  
        ' this requires us to check to see if interfaces exist at both sides, the logic of which ever list
        ' the interface is contained in DOES NOT MATTER.

        ' first we test to see if there are interfaces declared on either device
        If cboDisconnectedLocalInterfaces.Items.Count <= 0 Then

            ' check the number of items in the connected interfaces list
            Select Case lstConnectedLocalInterfaces.Items.Count

                Case 0

                    ' hide the connected interfaces control since there are no items that match and no items to add
                    cnvConnectedLocalInterfaces.Visibility = Windows.Visibility.Collapsed

                Case Else

                    cnvConnectedLocalInterfaces.Visibility = Windows.Visibility.Visible

            End Select


        Else

            cnvConnectedLocalInterfaces.Visibility = Windows.Visibility.Visible

        End If


        ' first we test to see if there are interfaces declared on either device
        If cboRemoteDevices.Items.Count <= 0 Or cboDisconnectedRemoteInterfaces.Items.Count <= 0 Then

            ' check the number of items in the connected interfaces list
            Select Case lstConnectedRemoteInterfaces.Items.Count

                Case 0

                    ' hide the connected interfaces control since there are no items that match and no items to add
                    cnvConnectedRemoteInterfaces.Visibility = Windows.Visibility.Collapsed

                Case Else

                    cnvConnectedRemoteInterfaces.Visibility = Windows.Visibility.Visible

            End Select


        Else

            cnvConnectedRemoteInterfaces.Visibility = Windows.Visibility.Visible

        End If

    End Sub

    Private Sub ChangeVisibilityOfBRIConfigurations()
        Dim visible As System.Windows.Visibility = Windows.Visibility.Visible
        Dim collapsed As System.Windows.Visibility = Windows.Visibility.Collapsed

        ' now that all interfaces have been generated for the network, we need to verify that we even need to show the ISDN Settings
        ' if no ISDN connectors have been set in the compactflash then there is no need to display the ISDN Settings
        Select Case cboDisconnectedLocalInterfaces.Items.Count

            ' If nothing is selected, the local ISDN panel keeps its current visibility.
            Case Is > 0

                ' validate that the selected interface is BRI
                If cboDisconnectedLocalInterfaces.SelectedIndex > -1 Then

                    ' validate that the interface is the correct type
                    Dim iType As String = CType(cboDisconnectedLocalInterfaces.SelectedItem, DeviceInterface).InterfaceType.ToLower
                    If iType = NetworkDesigner.Interfaces.InterfaceTypes.BRI.ToString.ToLower Then
                        cnvLocalISDNSettings.Visibility = visible
                    Else
                        cnvLocalISDNSettings.Visibility = collapsed
                    End If

                End If

            Case Else

                ' no ports need to be configured if one of the sides doesn't have an interface available
                cnvLocalISDNSettings.Visibility = collapsed

        End Select

        ' now that all interfaces have been generated for the network, we need to verify that we even need to show the ISDN Settings
        ' if no ISDN connectors have been set in the compactflash then there is no need to display the ISDN Settings
        If cboRemoteDevices.Items.Count <= 0 Or cboDisconnectedRemoteInterfaces.Items.Count <= 0 Then

            cnvRemoteISDNSettings.Visibility = collapsed
            cnvISDNSwitchType.Visibility = collapsed

        Else

            ' validate that the selected interface is BRI
            Dim iType As String = CType(cboDisconnectedRemoteInterfaces.SelectedItem, DeviceInterface).InterfaceType.ToLower
            If iType = NetworkDesigner.Interfaces.InterfaceTypes.BRI.ToString.ToLower Then
                cnvRemoteISDNSettings.Visibility = visible
                cnvISDNSwitchType.Visibility = System.Windows.Visibility.Visible
            Else
                cnvRemoteISDNSettings.Visibility = collapsed
                cnvISDNSwitchType.Visibility = collapsed
            End If

        End If

    End Sub

    ''' <summary>
    ''' The point-to-point / frame relay choice is shown only for a serial local port. With items
    ''' but no selection, visibility is left unchanged.
    ''' </summary>
    Private Sub ChangeVisibilityOfSerialConnectionTypeSelector()

        ' display the DCE selector button, hide it if the interface type is not serial
        Select Case cboDisconnectedLocalInterfaces.Items.Count

            Case 0

                cnvSerialConnectionType.Visibility = Windows.Visibility.Collapsed

            Case Is > 0

                If cboDisconnectedLocalInterfaces.SelectedIndex > -1 Then

                    Dim im As String = NetworkDesigner.Interfaces.InterfaceTypes.Serial.ToString.ToLower
                    If CType(cboDisconnectedLocalInterfaces.SelectedItem, DeviceInterface).InterfaceType.ToLower = im Then
                        cnvSerialConnectionType.Visibility = Windows.Visibility.Visible
                    Else
                        cnvSerialConnectionType.Visibility = Windows.Visibility.Collapsed
                    End If

                End If

        End Select

    End Sub

#End Region

#Region "Enable and disable connector button properties"

    Private Sub ChangeEnabledStatusOfBtnConnect()
        'Procedure Called:
        'optFrameRelay_Click
        'optPointToPoint_Click
        'cboInterfaceType_SelectionChanged
        'cboDisconnectedRemoteInterfaces_SelectionChanged
        ' determins if the connect button should be enabled or disabled

        Dim _enabled As Boolean = True

        ' In frame relay mode Connect stays enabled regardless of the lists.
        Select Case optPointToPoint.IsChecked = True

            Case True

                If cboDisconnectedLocalInterfaces.Items.Count <= 0 Or _
                cboRemoteDevices.Items.Count <= 0 Or _
                cboDisconnectedRemoteInterfaces.Items.Count <= 0 Then

                    _enabled = False

                End If

        End Select

        If _enabled = True Then
            btnConnect.IsEnabled = True

        Else
            btnConnect.IsEnabled = False

        End If

    End Sub

#End Region

#Region " Form Close Methods "

    Private Sub NewConnections_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' whenever the user clicks the close button or presses alt-f4 to close the window here
        ' we override that functionality and only hide the window so there won't be any
        ' null-reference exceptions in the C# remoting code.  just let the c# manage the 
        ' closing of this window when the application itself closes.
        e.Cancel = True
        Me.Hide()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
        ' Close goes through NewConnections_Closing, which cancels it and hides the window, so
        ' Cancel only hides it.
        Me.Close()
    End Sub


#End Region

#End Region

End Class
