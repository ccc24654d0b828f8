Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Media
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.Miscellaneous
Imports Selnero.NetworkDesigner.CommandPattern
Imports Selnero.NetworkDesigner.Connectors
Imports Selnero.NetworkDesigner.Interfaces

Partial Public Class ExistingConnections
	Private m_CallingDevice As Device = New Device
	Private m_LocalConnectors As ArrayList = New ArrayList
	Private m_SelectedLocalInterface As DeviceInterface = New DeviceInterface
	Private m_SelectedRemoteInterface As DeviceInterface = New DeviceInterface

	Private Sub ExistingConnections_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Closing is cancelled so the same instance can be hidden and shown again;
		' LoadExistingConnections can then rebind it to another device.
		e.Cancel = True

		'Hide the dialog instead
		Me.Hide()

	End Sub

	Private Sub ExistingConnections_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

		' Set the ISDN data for the interfaces
		Dim moNVData As NVDataTable = NVDataTable.GetInstance
		' Switch types are the Model values of NVDataTable rows whose Series is the ISDN
		' connector name.
		Dim colModels As IEnumerable(Of String) = From oNVRow As NVDataRow In moNVData Where oNVRow.Series = ConnectorTypes.ISDN.ToString Select oNVRow.Model
		Me.cboISDNSwitchType.ItemsSource = colModels
		Me.cboISDNSwitchType.SelectedIndex = 0
	End Sub

	Public Sub LoadExistingConnections(ByRef _CallingDevice As Device)
		'Process intended for continuous use
		'Our reference to the calling device
		m_CallingDevice = _CallingDevice
		With _CallingDevice
			'Set control fields
			Me.Title = "Existing Connections: " & .Caption
			Me.lblModelName.Content = .Model
			Me.lblSeries.Content = .Series
			Me.lblDeviceType.Content = .DeviceType

			'Retrieve the device data
			m_LocalConnectors = m_CallingDevice.GetConnectorData

			'Set the listview's datasource
			Me.lsvConnections.ItemsSource = m_LocalConnectors

		End With

	End Sub

	Private Sub listView_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lsvConnections.SelectionChanged

		'Now do the rest
		Me.ReOrientExistingConnections()

	End Sub

	''' <summary>
	''' The window is reused through Hide, so every activation re-reads the selected link; this
	''' also unchecks Modify and drops unsaved edits.
	''' </summary>
	Private Sub ExistingConnections_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

		'Handle the WinForm issue
		Me.ReOrientExistingConnections()

	End Sub

	Private Sub ReOrientExistingConnections()
		Dim vsbOn As Visibility = Visibility.Visible
		Dim vsbOff As Visibility = Visibility.Hidden
		Dim oConnection As ConnectorData
		Dim objSerial1, objSerial2 As SerialInterface
		Dim objBRI1, objBRI2 As BriInterface

		If Me.lsvConnections.SelectedIndex <> -1 Then
			oConnection = CType(Me.m_LocalConnectors.Item(Me.lsvConnections.SelectedIndex), ConnectorData)

			' Both sides are lowercased, so differences in letter case between ConnectorType
			' and the enum names do not matter.
			Select Case oConnection.ConnectorType.ToLower
				Case ConnectorTypes.Serial.ToString.ToLower
					'Show the dce settings for the selected connection
					Me.chkModify.Visibility = Visibility.Visible
					Me.bdrDCESettings.Visibility = vsbOn
					Me.bdrISDNSettings.Visibility = vsbOff
					Me.btnSave.IsEnabled = True

					'Grab the dce data for both sides of the selected connection
					objSerial1 = CType(oConnection.InterfaceOnThisNode(1), SerialInterface)
					objSerial2 = CType(oConnection.InterfaceOnThisNode(2), SerialInterface)

					'Set the local data: This must be checked on the remote side incase its user created
					If objSerial1.ParentDevice Is Me.m_CallingDevice Then
						Me.m_SelectedLocalInterface = objSerial1
						Me.m_SelectedRemoteInterface = objSerial2
					End If
					If objSerial2.ParentDevice Is Me.m_CallingDevice Then
						Me.m_SelectedLocalInterface = objSerial2
						Me.m_SelectedRemoteInterface = objSerial1
					End If

					'Set the initial local selection
					Me.optLocalDCE.IsChecked = CType(m_SelectedLocalInterface, SerialInterface).DCE
					' Exactly one end of a serial link is DCE, so the remote option is the
					' opposite of the local one.
					Me.optRemoteDCE.IsChecked = Not Me.optLocalDCE.IsChecked

				Case ConnectorTypes.ISDN.ToString.ToLower
					'Show the isdn settings for the selected connection
					Me.chkModify.Visibility = Visibility.Visible
					Me.bdrDCESettings.Visibility = vsbOff
					Me.bdrISDNSettings.Visibility = vsbOn
					Me.btnSave.IsEnabled = True

					'Grab the isdn data for both sides of the selected connection
					objBRI1 = CType(oConnection.InterfaceOnThisNode(1), BriInterface)
					objBRI2 = CType(oConnection.InterfaceOnThisNode(2), BriInterface)
					If objBRI2.ParentDevice Is Me.m_CallingDevice Then
						objBRI1 = CType(oConnection.InterfaceOnThisNode(2), BriInterface)
						objBRI2 = CType(oConnection.InterfaceOnThisNode(1), BriInterface)
					End If

					With objBRI1
						Me.txtDialerString_Node1.Text = .DialerString
						Me.txtSPID1_Node1.Text = .SpidOne
						Me.txtSPID2_Node1.Text = .SpidTwo
						' One switch-type box serves both ends; it shows node 1's value, and
						' Save writes it to both interfaces.
						Me.cboISDNSwitchType.SelectedValue = .IsdnSwitchType
					End With

					With objBRI2
						Me.txtDialerString_Node2.Text = .DialerString
						Me.txtSPID1_Node2.Text = .SpidOne
						Me.txtSPID2_Node2.Text = .SpidTwo
					End With

					'Set the local data
					Me.m_SelectedLocalInterface = objBRI1
					Me.m_SelectedRemoteInterface = objBRI2

				Case Else
					'Show nothing so we can wait for the selection to change again
					Me.bdrDCESettings.Visibility = vsbOff
					Me.bdrISDNSettings.Visibility = vsbOff
					Me.chkModify.Visibility = vsbOff
					Me.btnSave.IsEnabled = False
			End Select

		Else
			'Make both settings invisible
			Me.bdrDCESettings.Visibility = vsbOff
			Me.bdrISDNSettings.Visibility = vsbOff

			'Make the check box for modification usable
			Me.chkModify.Visibility = vsbOn
		End If

		'Make everything unusable
		Me.chkModify.IsChecked = False
		' Runs after every selection change and activation, so editing stays locked until
		' Modify is checked again.
		Me.bdrDCESettings.IsEnabled = False
		Me.bdrISDNSettings.IsEnabled = False
	End Sub

	Private Sub Delete_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnDelete.Click

		'Procedure intended for continuous use
		If Me.lsvConnections.SelectedIndex <> -1 Then
			With Me.m_CallingDevice.GetCommandManager
				' The commands recorded by Delete fall between the two delimiters.
				.InsertCommandDelimiter()

				Dim oConnection As ConnectorData = CType(Me.m_LocalConnectors(Me.lsvConnections.SelectedIndex), ConnectorData)
				' Only two-point connectors can be deleted; other kinds are skipped, yet the
				' window still hides.
				Dim obj As TwoPointConnectorData = TryCast(CType(oConnection, Object), TwoPointConnectorData)
				If obj IsNot Nothing Then
					obj.Delete()
				End If

				'Close the existing connections window
				Me.Hide()

				.InsertCommandDelimiter()
			End With
		End If

	End Sub

	Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSave.Click

		'Used only when link data is modified
		'Procedure intended for continuous use
		If Me.lsvConnections.SelectedIndex <> -1 Then

			Dim oLocalTopology As Topology = Me.m_CallingDevice.ParentTopology
			Dim oLocalDevice As Device = Me.m_CallingDevice
			' The remote interface comes from the last ReOrientExistingConnections call, so a
			' selection must have been shown first.
			Dim oRemoteDevice As Device = oLocalTopology.GetThisDevice(Me.m_SelectedRemoteInterface.ParentDevice.ID)

			'Grab the command manager
			With Me.m_CallingDevice.GetCommandManager
				'Start the recording
				.InsertCommandDelimiter()

				Dim oConnection As ConnectorData = CType(Me.m_LocalConnectors(Me.lsvConnections.SelectedIndex), ConnectorData)
				Select Case oConnection.ConnectorType.ToLower
					Case ConnectorTypes.Serial.ToString.ToLower
						'Set the interface choices
						Dim objLocalSerial As SerialInterface = CType(oLocalDevice.GetThisInterface(Me.m_SelectedLocalInterface.Caption), SerialInterface)
						Dim objRemoteSerial As SerialInterface = CType(oRemoteDevice.GetThisInterface(Me.m_SelectedRemoteInterface.Caption), SerialInterface)

						' IsChecked is a nullable Boolean; when it is Nothing, neither branch
						' runs and no DCE commands are recorded.
						If Me.optLocalDCE.IsChecked = True Then
							'Set the local device as DCE
							Dim objSetLocalDce As New Command_SetInterfaceDCEState(objLocalSerial, True, False)
							.InsertCommand(objSetLocalDce)

							'Set the remote device as DTE
							Dim objSetRemoteDte As New Command_SetInterfaceDCEState(objRemoteSerial, False, False)
							.InsertCommand(objSetRemoteDte)

						ElseIf Me.optLocalDCE.IsChecked = False Then
							'Set the Local device as DTE
							Dim objSetLocalDte As New Command_SetInterfaceDCEState(objLocalSerial, False, False)
							.InsertCommand(objSetLocalDte)

							'Set the remote device as DCE
							Dim objSetRemoteDce As New Command_SetInterfaceDCEState(objRemoteSerial, True, False)
							.InsertCommand(objSetRemoteDce)
						End If

					Case ConnectorTypes.ISDN.ToString.ToLower
						'Set the local device's data
						Dim objLocalBri As BriInterface = CType(oLocalDevice.GetThisInterface(Me.m_SelectedLocalInterface.Caption), BriInterface)
						' SelectedValue is Nothing when no switch type is selected; it is then
						' passed as an empty string.
						Dim cmdSetLocalBri As New Command_SetInterfaceISDNSettings(objLocalBri, Me.txtDialerString_Node1.Text, Me.txtSPID1_Node1.Text, Me.txtSPID2_Node1.Text, Convert.ToString(Me.cboISDNSwitchType.SelectedValue), False)
						.InsertCommand(cmdSetLocalBri)

						'Set the remote device's data
						Dim objRemoteBri As BriInterface = CType(oRemoteDevice.GetThisInterface(Me.m_SelectedRemoteInterface.Caption), BriInterface)
						Dim cmdSetRemoteBri As New Command_SetInterfaceISDNSettings(objRemoteBri, Me.txtDialerString_Node2.Text, Me.txtSPID1_Node2.Text, Me.txtSPID2_Node2.Text, Convert.ToString(Me.cboISDNSwitchType.SelectedValue), False)
						.InsertCommand(cmdSetRemoteBri)
				End Select

				'End the recording
				.InsertCommandDelimiter()
			End With

		End If

		'Close the existing connections window
		Me.Hide()

	End Sub

	Private Sub chkModify_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkModify.Click

		' Both panels are toggled together because only the one matching the selected link is
		' visible.
		Select Case Me.chkModify.IsChecked
			Case True
				'Enable the border containing ISDN Settings
				Me.bdrISDNSettings.Background = Brushes.Transparent
				Me.bdrISDNSettings.IsEnabled = True
			Case False
				'Disable the border containing ISDN Settings
				Me.bdrISDNSettings.Background = Brushes.Gray
				Me.bdrISDNSettings.IsEnabled = False
		End Select

		Select Case Me.chkModify.IsChecked
			Case True
				'Enable the border containing dce settings
				Me.bdrDCESettings.Background = Brushes.Transparent
				Me.bdrDCESettings.IsEnabled = True
			Case False
				'Disable the border containing dce settings
				Me.bdrDCESettings.Background = Brushes.Gray
				Me.bdrDCESettings.IsEnabled = False
				' Unchecking reloads the fields from the interfaces and discards unsaved
				' edits.
				Me.ReOrientExistingConnections()
		End Select
	End Sub
End Class
