' Implements the main window's command handlers for lab viewing, console navigation, pasting and
' moving configurations, the network designer, running and stopping custom topologies, and
' importing or exporting custom labs. WPF routed commands report availability through CanExecute
' handlers built from shared window state (mIsLabLoaded, mTopologyIsRunning, ActiveComponent, the
' selected section, lab and lab pack), while lazily created CommandBase properties serve data
' bindings. Device positions are zero-based when passed to ConfigureDevice but one-based when
' passed to mEngine, so handlers convert between Console.DeviceIndex, tab indexes and engine IDs.
' Running a topology sets mTopologyIsRunning and stopping it clears the flag, and that flag gates
' most of the other commands.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Text
Imports nsEngine
Imports NetSim.Data
Imports NetSim.Activation.UI.Model

Partial Public Class MainWindow2
    Inherits System.Windows.Window
    Implements IUIDeviceHandler, INotifyPropertyChanged, IConsoleEventHandler, IConfigureProxyHandler


#Region "Instance Variables"
    ''' <summary>
    ''' Name and lab file of the currently loaded lab; the external viewer reads both, so they must
    ''' be set before that command can run.
    ''' </summary>
    Private mCurrentLabName As String
    Private mCurrentLabGuide As LabFile

#End Region

#Region "Controls"
    ''' <summary>
    ''' BlankConsole and ConsolePanel are swapped when a topology stops: the blank border is shown
    ''' and the console dock panel hidden.
    ''' </summary>
    Friend WithEvents DocumentViewer1 As LabTextViewer
    Friend WithEvents BlankConsole As System.Windows.Controls.Border
    Friend WithEvents ConsolePanel As System.Windows.Controls.DockPanel
#End Region

    ''' <summary>
    ''' Makes a lab view tab visible again. When no tab is visible, the grid rows are restored
    ''' first: rows 0 and 2 each get half of the star space with an 18-pixel row between them.
    ''' </summary>
    Private Sub UnHideLabViewTab(ByVal pTabToUnide As LabViewTab)
        Dim lVisibleTabs = 0
        For Each lLabTab As TabItem In LabView.Items
            If lLabTab.Visibility = Windows.Visibility.Visible Then
                lVisibleTabs += 1
            End If
        Next

        If lVisibleTabs = 0 Then
            Me.LabGrid.RowDefinitions(0).Height = New GridLength(0.5, GridUnitType.Star)
            Me.LabGrid.RowDefinitions(1).Height = New GridLength(18)
            Me.LabGrid.RowDefinitions(2).Height = New GridLength(0.5, GridUnitType.Star)
        End If

        ' The enum value is used directly as the index into LabView.Items, so the enum order must
        ' match the tab order.
        Dim lTab = DirectCast(LabView.Items(pTabToUnide), TabItem)
        If lTab.Visibility <> Windows.Visibility.Visible Then
            lTab.Visibility = Visibility.Visible
        End If
    End Sub

#Region "Launch Viewers"


    ''' <summary>
    ''' Opens the lab document in a separate viewer window and hides the embedded document tab.
    ''' </summary>
    Private Sub LaunchExternalViewerCommand_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' Don't allow view document for every click
        If mXpsViewer IsNot Nothing Then
            Return
        End If

        ' The viewer is created once and kept in mXpsViewer, so later clicks return early at the
        ' guard above.
        mXpsViewer = New ExternalXpsViewer()
        mXpsViewer.Show(mCurrentLabName, mCurrentLabGuide.Data, 0)

        ' Selection moves to the tab at index 1 before the document tab is hidden.
        If LabView.SelectedIndex <> 1 Then
            LabView.SelectedIndex = 1
        End If

        HideLabViewTab(LabViewTab.LabDocument)
    End Sub

    ''' <summary>
    ''' Available only while a lab is loaded, because the viewer needs mCurrentLabName and
    ''' mCurrentLabGuide.
    ''' </summary>
    Private Sub LaunchExternalViewerCommand_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub
#End Region

#Region " Move One Device Command "

    ''' <summary>
    ''' Cycles through the visible console tabs with wraparound. The parameter must be "Back" or
    ''' "Forward"; other values do nothing, and any exception is logged rather than propagated.
    ''' </summary>
    Private Sub MoveOneDeviceCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lParam As String
        Try
            lParam = e.Parameter
            If lParam = "Back" OrElse lParam = "Forward" Then
                ' Go to previous or next active device
                Dim lActiveDevices As New List(Of Integer)
                Dim lConsole As Console
                For Each lTab As TabItem In Consoles.Items
                    If lTab.Visibility = Windows.Visibility.Visible Then
                        lConsole = lTab.Content
                        ' DeviceIndex is one-based, so subtracting 1 gives the zero-based index
                        ' that is compared with Consoles.SelectedIndex and passed to
                        ' ConfigureDevice.
                        lActiveDevices.Add(lConsole.DeviceIndex - 1)
                    End If
                Next

                ' With only one visible device there is nowhere to move, so nothing happens.
                If lActiveDevices.Count > 1 Then
                    ' Position of the selected tab within the visible list, not within all tabs.
                    ' Example: visible devices [0, 2, 5] with tab 5 selected gives ActiveIndex 2;
                    ' Forward wraps to device 0 and Back goes to device 2.
                    Dim ActiveIndex As Integer = lActiveDevices.IndexOf(Consoles.SelectedIndex)
                    ' If the selected tab is not in the list, IndexOf returns -1, so Forward goes
                    ' to the first visible device.
                    If lParam = "Back" Then
                        If ActiveIndex = 0 Then
                            ConfigureDevice(lActiveDevices(lActiveDevices.Count - 1))
                        Else
                            ConfigureDevice(lActiveDevices(ActiveIndex - 1))
                        End If
                    Else
                        If ActiveIndex = lActiveDevices.Count - 1 Then
                            ConfigureDevice(lActiveDevices(0))
                        Else
                            ConfigureDevice(lActiveDevices(ActiveIndex + 1))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Application.Logger.Error("Unable to move to the adjacent device.", ex)
        End Try
    End Sub

    Private Sub MoveOneDeviceCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded Or mTopologyIsRunning
    End Sub
#End Region

#Region " Jump to Command "
    ''' <summary>
    ''' The parameter is a one-based device number, for example "3" configures zero-based device 2.
    ''' Non-numeric parameters are ignored.
    ''' </summary>
    Private Sub JumpToDeviceCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If IsNumeric(e.Parameter) Then
            Dim lDeviceID As Integer = e.Parameter
            ConfigureDevice(lDeviceID - 1)
        End If
    End Sub
    Private Sub JumpToDeviceCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded Or mTopologyIsRunning
    End Sub
#End Region

#Region " Expand Devices Command "
    Private Sub ExpandDevicesCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        DevicesList.IsDropDownOpen = True
    End Sub
    Private Sub ExpandDevicesCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' And binds tighter than AndAlso, so the command needs a running lab or topology, the Labs
        ' component active, and the consoles toggle unchecked.
        e.CanExecute = (mIsLabLoaded Or mTopologyIsRunning) And ActiveComponent = ActiveComponentType.Labs AndAlso ConsolesToggleButton.IsChecked = False
    End Sub
#End Region

#Region " Paste Router Config "
    ''' <summary>
    ''' Types the text into a device one key at a time. Each CR is sent as the Enter key and each LF
    ''' is skipped, so CRLF, lone CR and lone LF all behave differently: CRLF and CR produce one
    ''' Enter, while a lone LF joins two lines.
    ''' </summary>
    Private Sub PasteConfiguration(ByVal pDeviceID As Integer, ByVal pConfigurations As String)
        Dim lArr() As Char = pConfigurations.ToCharArray
        For Each iChar As Char In lArr
            If iChar = Constants.vbCr Then
                ' pDeviceID is passed straight to the engine, which uses one-based IDs, unlike
                ' ConfigureDevice.
                mEngine.DeviceKeyPress(pDeviceID, CShort(Forms.Keys.Enter))
            ElseIf iChar = Constants.vbLf Then
                Continue For
            Else
                mEngine.DeviceKeyPress(pDeviceID, Asc(iChar))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the paste dialog owned by this window and, if it is confirmed, types the text into the
    ''' console on the selected tab.
    ''' </summary>
    Private Sub PasteRouterConfigCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lWindow As New PasteConfiguration
        lWindow.Owner = Me
        If lWindow.ShowDialog() Then
            ' TryCast leaves lConsole as Nothing when the selected tab does not host a Console,
            ' and the paste is then skipped.
            Dim lConsole = TryCast(DirectCast(Consoles.SelectedItem, TabItem).Content, Console)
            If lConsole IsNot Nothing Then
                ' A trailing CRLF is added so the last line is submitted with Enter. Example:
                ' "hostname R1" is sent as its characters followed by one Enter.
                PasteConfiguration(lConsole.DeviceIndex, lWindow.Configurations & Constants.vbCrLf)
            End If
        End If
    End Sub

    Private Sub PasteRouterConfigCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = (mIsLabLoaded Or mTopologyIsRunning) And ActiveComponent = ActiveComponentType.Labs
    End Sub
#End Region

#Region " SDM "

    ''' <summary>
    ''' Created on first access and then cached, so every binding gets the same ICommand instance.
    ''' The other lazy command properties below follow the same pattern.
    ''' </summary>
    Private mSdmCommand As ICommand
    Public ReadOnly Property SdmCommand As ICommand
        Get
            If mSdmCommand Is Nothing Then
                mSdmCommand = New CommandBase(AddressOf ExecuteSdmCommand, AddressOf CanExecuteSdmCommand)
            End If
            Return mSdmCommand
        End Get
    End Property

    ''' <summary>
    ''' Asks for an address, then checks it against the selected console's device, converting the
    ''' zero-based tab index to a one-based engine ID. On success lDeviceID, which is handed to the
    ''' check, is the device LaunchSDM targets; otherwise an error box is shown.
    ''' </summary>
    Private Sub ExecuteSdmCommand(pParameters As Object)
        Dim lSdmLauncher As New SdmLauncher()

        If lSdmLauncher.ShowDialog() Then
            Dim lIPAddress As String = lSdmLauncher.Address
            Dim lDeviceID As Integer

            If mEngine.IsValidSdmDestination(Consoles.SelectedIndex + 1, lIPAddress, lDeviceID) Then
                mEngine.LaunchSDM(lDeviceID, lSdmLauncher.Address, "")
            Else
                NetSimMessageBox.Show(DirectCast(Me, Window), "Please enter a valid IP address or hostname.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled only when consoles exist, the current lab is one of the two lab IDs compared below,
    ''' and the engine reports the selected device as a PC. In every other case it returns False.
    ''' </summary>
    Private Function CanExecuteSdmCommand(pParameters As Object) As Boolean
        Dim lIsRunnableSDM As Boolean = False

        If Consoles IsNot Nothing Then
            If Consoles.Items.Count > 0 Then
                If mCurrentLabID.ToString = "eabe281e-f297-4745-b366-9e9b568a5d0a" OrElse mCurrentLabID.ToString = "1675ae29-515c-49a0-8bfd-4882f47777bd" Then
                    Return mEngine.IsDeviceAPC(Consoles.SelectedIndex + 1)
                End If
            End If
        End If

        Return lIsRunnableSDM
    End Function

#End Region

#Region "Config Commands"

#Region "ImportConfigs (ICommand) Property"
    Private mImportConfigsCommand As ICommand
    Public ReadOnly Property ImportConfigsCommand() As ICommand
        Get
            If mImportConfigsCommand Is Nothing Then
                mImportConfigsCommand = New CommandBase(AddressOf ExecuteImportConfigsCommand, AddressOf CanExecuteImportConfigsCommand)
            End If
            Return mImportConfigsCommand
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Imports and exports of configurations require the Labs component and either a loaded lab or
    ''' a running topology.
    ''' </summary>
    Public Function CanExecuteImportConfigsCommand(ByVal pParameters As Object) As Boolean
        CanExecuteImportConfigsCommand = ActiveComponent = ActiveComponentType.Labs And (mIsLabLoaded Or mTopologyIsRunning)
    End Function
    ''' <summary>
    ''' Loads an .nwc file into the engine. The loader runs inside a modal progress dialog, so this
    ''' method returns only after that dialog closes.
    ''' </summary>
    Public Sub ExecuteImportConfigsCommand(ByVal pParameters As Object)
        Dim diaOpen As New Forms.OpenFileDialog
        diaOpen.Title = "Import Configurations"
        diaOpen.Filter = "Network Configuration (*.nwc)|*.nwc"
        diaOpen.InitialDirectory = MyUserSettings().LabFilePath
        If diaOpen.ShowDialog = Forms.DialogResult.OK Then
            Dim lLoader = New ConfigLoader(mEngine, diaOpen.FileName)
            Dim lProgressBar = New ProgressBar(lLoader)
            lProgressBar.ShowDialog()
        End If
    End Sub

#Region "ExportConfigs (ICommand) Property"
    Private mExportConfigsCommand As ICommand
    Public ReadOnly Property ExportConfigsCommand() As ICommand
        Get
            If mExportConfigsCommand Is Nothing Then
                mExportConfigsCommand = New CommandBase(AddressOf ExecuteExportConfigsCommand, AddressOf CanExecuteExportConfigsCommand)
            End If
            Return mExportConfigsCommand
        End Get
    End Property
#End Region
    Public Function CanExecuteExportConfigsCommand(ByVal pParameters As Object) As Boolean
        CanExecuteExportConfigsCommand = ActiveComponent = ActiveComponentType.Labs And (mIsLabLoaded Or mTopologyIsRunning)
    End Function

    ''' <summary>
    ''' Writes every device configuration to the chosen .nwc file. The success message follows the
    ''' save call with no result check, so it appears whenever the call returns without throwing.
    ''' </summary>
    Public Sub ExecuteExportConfigsCommand(ByVal pParameters As Object)
        Dim lSaving As New Forms.SaveFileDialog
        lSaving.Title = "Export Configurations"
        lSaving.Filter = "Network Configuration (*.nwc)|*.nwc"
        lSaving.InitialDirectory = MyUserSettings().LabFilePath
        If lSaving.ShowDialog = Forms.DialogResult.OK Then
            mEngine.Save_Entire_Config(lSaving.FileName)
            NetSimMessageBox.Show(DirectCast(Me, Window), "Network configurations exported successfully!", "Selnero NetSim")
        End If
    End Sub
#End Region

#Region "Topology Export Commands"

#Region "ExportTopologyCommand"
    Private mExportTopology As ICommand
    Public ReadOnly Property ExportTopologyCommand() As ICommand
        Get
            If mExportTopology Is Nothing Then
                mExportTopology = New CommandBase(AddressOf ExecuteExportTopologyCommand, AddressOf CanExecuteExportTopologyCommand)
            End If

            Return mExportTopology
        End Get
    End Property
    ''' <summary>
    ''' Topology export is available only while a topology is running, because it writes the
    ''' topology selected in NetMap.
    ''' </summary>
    Public Function CanExecuteExportTopologyCommand(pParameters As Object) As Boolean
        Return mTopologyIsRunning
    End Function
    Public Sub ExecuteExportTopologyCommand(pParameters As Object)
        Dim diaOpen As New Forms.SaveFileDialog
        diaOpen.Title = "Export Topology"
        diaOpen.Filter = "Topology (*.top)|*.top"
        diaOpen.InitialDirectory = MyUserSettings().LabFilePath

        If diaOpen.ShowDialog = Forms.DialogResult.OK Then
            ' The selected topology's own file manager writes it, with the topology passed back in
            ' as the data to write.
            NetMap.SelectedTopology.FileManager.WriteTopologyToDisk(diaOpen.FileName, NetMap.SelectedTopology)
            NetSimMessageBox.Show(DirectCast(Me, Window), "Topology exported successfully!", "Selnero NetSim")
        End If
    End Sub
#End Region

#End Region

#Region "Close Tab"
    Private mCloseTabCommand As ICommand
    ''' <summary>
    ''' Exposed through IConsoleEventHandler so console tabs can bind to it. It is built without a
    ''' CanExecute delegate, unlike the other command properties.
    ''' </summary>
    Public ReadOnly Property CloseTabCommand As ICommand Implements IConsoleEventHandler.CloseTabCommand
        Get
            If mCloseTabCommand Is Nothing Then
                mCloseTabCommand = New CommandBase(AddressOf ExecuteCloseTabCommand)
            End If

            Return mCloseTabCommand
        End Get
    End Property

    ''' <summary>
    ''' Collapses the console tab passed as the parameter, which must be a TabItem. If that tab was
    ''' selected, the neighbouring visible tab is configured instead.
    ''' </summary>
    Public Sub ExecuteCloseTabCommand(pParameters As Object)
        ' Visible tabs are collected before the closing tab is collapsed, so the list still
        ' contains it; the neighbour lookups below depend on that.
        Dim lActiveDevices As New List(Of TabItem)
        For Each lTab As TabItem In Consoles.Items
            If lTab.Visibility = Windows.Visibility.Visible Then
                lActiveDevices.Add(lTab)
            End If
        Next

        ' With one visible tab the close is refused, so at least one console stays open.
        If lActiveDevices.Count = 1 Then
            ' Don't close the last tab
            NetSimMessageBox.Show(DirectCast(Me, Window), "At least one tab must remain open.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        Dim lTabToClose As TabItem = DirectCast(pParameters, TabItem)
        lTabToClose.Visibility = Visibility.Collapsed

        If Consoles.SelectedItem Is pParameters Then
            ' Selected tab is being closed.  Change to next open tab.
            Dim lNewConsole As Console
            ' Example: visible tabs [A, B, C]. Closing a selected C switches to B, which is Count
            ' - 2. Closing a selected A switches to B, which is IndexOf(A) + 1.
            If lActiveDevices(lActiveDevices.Count - 1) Is pParameters Then
                ' Last tab is being closed. Switch to previous tab.
                lNewConsole = DirectCast(lActiveDevices.Item(lActiveDevices.Count - 2).Content, Console)
            Else
                ' Switch to next tab
                lNewConsole = DirectCast(lActiveDevices.Item(lActiveDevices.IndexOf(lTabToClose) + 1).Content, Console)
            End If
            ' DeviceIndex is one-based, while ConfigureDevice takes a zero-based index.
            ConfigureDevice(lNewConsole.DeviceIndex - 1)
        End If
    End Sub

#End Region

#Region "Open All Devices"
    Private mOpenAllDevicesCommand As ICommand
    Public ReadOnly Property OpenAllDevicesCommand As ICommand Implements IConsoleEventHandler.OpenAllDevicesCommand
        Get
            If mOpenAllDevicesCommand Is Nothing Then
                mOpenAllDevicesCommand = New CommandBase(AddressOf ExecuteOpenAllDevicesCommand, AddressOf CanExecuteOpenAllDevicesCommand)
            End If

            Return mOpenAllDevicesCommand
        End Get
    End Property

    ''' <summary>
    ''' Configures devices 1 through Count - 1, then device 0 last, so the first device is the final
    ''' one configured. With a single item the loop does not run and only device 0 is configured.
    ''' </summary>
    Public Sub ExecuteOpenAllDevicesCommand(pParameters As Object)
        For iDeviceIndex = 1 To DevicesList.Items.Count - 1
            ConfigureDevice(iDeviceIndex)
        Next
        ConfigureDevice(0)
    End Sub

    Public Function CanExecuteOpenAllDevicesCommand(pParameters As Object) As Boolean
        Return mIsLabLoaded OrElse mTopologyIsRunning
    End Function
#End Region

#Region " Properties "

#End Region

#Region " Network Designer Commands "
    ''' <summary>
    ''' Adds a blank topology to the designer, when one exists, and switches to the designer
    ''' component if it is not already active.
    ''' </summary>
    Private Sub NewCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If NetDesigner IsNot Nothing Then
            NetDesigner.AddAnEmptyTopology(False)
        End If

        If ActiveComponent <> ActiveComponentType.NetworkDesigner Then
            SelectComponent(ActiveComponentType.NetworkDesigner)
        End If
    End Sub
    Private Sub NewCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub
    Private Sub EditCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub
    ''' <summary>
    ''' Apply, Clear, Add Device and Run are enabled only in the designer while the current topology
    ''' is not running, so a running topology cannot be edited.
    ''' </summary>
    Private Sub ApplyCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.NetworkDesigner And IsCurrentTopologyRunning = False
    End Sub
    ''' <summary>
    ''' Clears the designer's map. Confirmation is skipped when the DontConfirmClear user setting is
    ''' set; otherwise anything other than Yes cancels. The SettingHook handed to the box carries
    ''' the name of that setting.
    ''' </summary>
    Private Sub ExecuteClearCommand()
        If NetDesigner IsNot Nothing Then
            If Not MyUserSettings().DontConfirmClear Then
                Dim lHook As New SettingHook(Of Boolean)("DontConfirmClear")

                If NetSimMessageBox.Show(DirectCast(Me, Window), "Are you sure you want to clear the entire topology? You cannot undo this action!", "Network Designer", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, lHook) <> MessageBoxResult.Yes Then
                    Return
                End If
            End If
            NetDesigner.ClearNetMap()
        End If
    End Sub

    Private Sub ClearCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ExecuteClearCommand()
    End Sub
    Private Sub ClearCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.NetworkDesigner And IsCurrentTopologyRunning = False
    End Sub
    Private Sub AddDeviceCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If NetDesigner IsNot Nothing Then
            NetDesigner.AddDevice()
        End If
    End Sub
    Private Sub AddDeviceCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.NetworkDesigner And IsCurrentTopologyRunning = False
    End Sub
    ''' <summary>
    ''' Adds a connection for the selected device in the current designer topology. CanExecute also
    ''' requires a selected device.
    ''' </summary>
    Private Sub AddConnectionCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If NetDesigner IsNot Nothing Then
            If NetDesigner.SelectedTopology IsNot Nothing Then
                NetDesigner.SelectedTopology.NewConnectionForSelected()
            End If
        End If
    End Sub
    Private Sub AddConnectionCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.NetworkDesigner And IsTopologyDeviceSelected And IsCurrentTopologyRunning = False
    End Sub
    ''' <summary>
    ''' Deletes the selected item from the current designer topology after the same kind of
    ''' confirmation as Clear, using the DontConfirmDelete setting.
    ''' </summary>
    Private Sub DeleteCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If NetDesigner IsNot Nothing Then
            If NetDesigner.SelectedTopology IsNot Nothing Then
                If Not MyUserSettings().DontConfirmDelete Then
                    Dim lHook As New SettingHook(Of Boolean)("DontConfirmDelete")
                    If NetSimMessageBox.Show(DirectCast(Me, Window), "Are you sure you want to delete the selected item? You cannot undo this action!", "Network Designer", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, lHook) <> MessageBoxResult.Yes Then
                        Return
                    End If
                End If
                NetDesigner.SelectedTopology.DeleteSelectedChild()
            End If
        End If
    End Sub
    Private Sub DeleteCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.NetworkDesigner And IsTopologyDeviceSelected And IsCurrentTopologyRunning = False
    End Sub
    ''' <summary>
    ''' Starts the designer's selected topology as a running simulation. The checks run in this
    ''' order and each one can cancel: demo mode, IsDalnoDexRestricted, device count, and the
    ''' unsaved-lab prompt.
    ''' </summary>
    Private Sub RunCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If mSystemManager.IsDemo Then
            NetSimMessageBox.Show(DirectCast(Me, Window), "You may not run custom topologies in demo mode.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        If mSystemManager.IsDalnoDexRestricted Then
            EvaluationPrompt.Show("You may not run custom topologies in this version of NetSim.")
            Return
        End If

        ' Routers, switches and PCs are summed. Example: one router and no other devices gives 1,
        ' which is refused; a router plus a PC gives 2, which runs.
        If NetDesigner.SelectedTopology.NumberOfRouters + NetDesigner.SelectedTopology.NumberOfSwitches + NetDesigner.SelectedTopology.NumberOfPCs <= 1 Then
            NetSimMessageBox.Show(DirectCast(Me, Window), "A topology requires two or more devices to run.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        If mIsLabLoaded And mIsUnsavedChanges Then
            ' Only a Cancel answer stops the run; other answers continue with loading.
            If PromptUnsavedLab() = MessageBoxResult.Cancel Then
                Return
            End If
        End If

        ' The Sim is built from the topology and its file path before the designer is made
        ' read-only, and the same Sim then feeds both LoadLab and the network map.
        Dim lSim As Sim = GetSimFromTopology(NetDesigner.SelectedTopology, NetDesigner.SelectedTopology.TopologyFilePath)
        NetDesigner.SetSelectedTopologyReadOnly()
        LoadLab(lSim)
        NetMap.LoadTopology(NetDesigner.SelectedTopology.TopologyFilePath, lSim.Topology.Data, True)
        ' The map tab at index 0 is closed after the running topology is loaded into NetMap.
        NetMap.CloseTab(0)

        If mNetMapViewer IsNot Nothing Then
            mNetMapViewer.Show(lSim.Topology.Data)
        End If

        Try
            ' The topology bytes are decoded as ASCII for caching. A caching failure is only
            ' logged and does not stop the run.
            Caching.Helpers.RunTopology(mUser, NetDesigner.SelectedTopology.TopologyName, ASCIIEncoding.ASCII.GetString(lSim.Topology.Data))
        Catch ex As Exception
            Application.Logger.Error("Unable to cache run topology.", ex)
        End Try

        DocumentViewer1.Document = Nothing

        ' The flags are set after LoadLab. Once mTopologyIsRunning is true, the command
        ' availability checks that accept a running topology enable their commands, including Stop
        ' and the topology export.
        mIsLabLoaded = False
        mTopologyIsRunning = True

        ' The consoles are opened automatically only after the flags are set, when the user
        ' setting asks for it.
        If MyUserSettings().AutoOpenDeviceConsoles Then
            OpenAllDevicesCommand.Execute(Nothing)
        End If
    End Sub
    Private Sub RunCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.NetworkDesigner And IsCurrentTopologyRunning = False
    End Sub
    ''' <summary>
    ''' Stops a running topology. With unsaved changes the user may save (Yes), stop without saving
    ''' (No) or keep running (Cancel).
    ''' </summary>
    Private Sub StopCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If mTopologyIsRunning Then
            Dim lDoNotStop As Boolean
            If mIsUnsavedChanges Then
                Select Case NetSimMessageBox.Show(DirectCast(Me, Window), "Do you want to save your configurations before stopping?", "Selnero NetSim", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning)
                    Case MessageBoxResult.Cancel
                        lDoNotStop = True
                    Case MessageBoxResult.Yes
                        ' Yes saves the designer's selected topology and then continues to stop.
                        SaveTopologyExecuted(NetDesigner.SelectedTopology)
                End Select
            End If

            If Not lDoNotStop Then
                If mEngine IsNot Nothing Then
                    ' mEngine is checked for Nothing before it is stopped, and the UI reset below
                    ' runs either way.
                    mEngine.StopSimulator()
                End If


                ' The designer becomes editable again, the map gets a fresh empty topology, and
                ' the tab at index 0 is closed.
                NetDesigner.ClearReadOnly()
                NetMap.AddAnEmptyTopology(False)
                NetMap.CloseTab(0)

                If mNetMapViewer IsNot Nothing Then
                    mNetMapViewer.Close()
                End If

                mTopologyIsRunning = False
                ' The blank placeholder replaces the console panel, and all console tabs and
                ' device list entries are removed, so the navigation commands have nothing left to
                ' act on.
                BlankConsole.Visibility = Windows.Visibility.Visible
                ConsolePanel.Visibility = Windows.Visibility.Hidden
                Consoles.Items.Clear()
                DevicesList.Items.Clear()
            End If
        End If
    End Sub
    Private Sub StopCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.NetworkDesigner And IsCurrentTopologyRunning
    End Sub
#End Region

#Region "Custom Labs"

    ''' <summary>
    ''' Imports a .labx file as a new lab in the selected section. The IsDalnoDexRestricted check
    ''' happens before the dialog is shown.
    ''' </summary>
    Private Sub ImportLabCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lDialog As New Forms.OpenFileDialog

        If mSystemManager.IsDalnoDexRestricted Then
            EvaluationPrompt.Show("You may not import custom labs in this version of NetSim.")
            Return
        End If

        lDialog.Title = "Import Lab"
        lDialog.Filter = "Lab (*.labx)|*.labx"
        lDialog.InitialDirectory = MyUserSettings().LabFilePath

        If lDialog.ShowDialog = Forms.DialogResult.OK Then
            ' A new lab record is created for mSelectedSection. The store is saved and the custom
            ' tree is refreshed only if the import succeeds.
            Dim lLab As Lab = mCustomDM.GetNewLabForSection(mSelectedSection)
            If mCustomDM.ImportLab(lLab, lDialog.FileName) Then
                mCustomDM.Save()
                NetSimMessageBox.Show(DirectCast(Me, Window), "Lab imported successfully!", "Selnero NetSim")
                RefreshCustomTreeDataContext("")
            Else
                NetSimMessageBox.Show(DirectCast(Me, Window), "NetSim encountered an error importing the lab. Please note labs created for NetSim 8 are not compatible with later versions.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ImportLabCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' Guid.Empty means no section is selected, so the import stays disabled until one is
        ' chosen.
        e.CanExecute = mSelectedSection <> Guid.Empty
    End Sub

    ''' <summary>
    ''' Imports a .lpx file as a new lab pack under the custom root SKU. It is always enabled
    ''' because it needs no section selection.
    ''' </summary>
    Private Sub ImportLabPackCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lDialog As New Forms.OpenFileDialog

        If mSystemManager.IsDalnoDexRestricted Then
            EvaluationPrompt.Show("You may not import custom lab packs in this version of NetSim.")
            Return
        End If

        lDialog.Title = "Import Lab Pack"
        lDialog.Filter = "Lab Pack (*.lpx)|*.lpx"
        lDialog.InitialDirectory = MyUserSettings().LabFilePath

        If lDialog.ShowDialog = Forms.DialogResult.OK Then
            Dim lLabPack As LabPack = mCustomDM.GetNewLabPackForProduct(DataManagement.GetCustomRootSku)
            If mCustomDM.ImportLabPack(lLabPack, lDialog.FileName) Then
                mCustomDM.Save()
                NetSimMessageBox.Show(DirectCast(Me, Window), "Lab pack imported successfully!", "Selnero NetSim")
                RefreshCustomTreeDataContext("")
            Else
                NetSimMessageBox.Show(DirectCast(Me, Window), "NetSim encountered an error importing the lab pack. Please note lab packs created for NetSim 8 are not compatible with later versions.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ImportLabPackCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' Exports the lab identified by mSelectedLab to a .labx file. CanExecute requires that ID not
    ''' to be Guid.Empty. The export result decides which message is shown.
    ''' </summary>
    Private Sub ExportLabCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lDialog As New Forms.SaveFileDialog

        If mSystemManager.IsDalnoDexRestricted Then
            EvaluationPrompt.Show("You may not export custom labs in this version of NetSim.")
            Return
        End If

        lDialog.Title = "Export Lab"
        lDialog.Filter = "Lab (*.labx)|*.labx"
        lDialog.InitialDirectory = MyUserSettings().LabFilePath

        If lDialog.ShowDialog = Forms.DialogResult.OK Then
            Dim lLab As Lab = mCustomDM.GetLabByID(mSelectedLab)
            If mCustomDM.ExportLab(lLab, lDialog.FileName) Then
                NetSimMessageBox.Show(DirectCast(Me, Window), "Lab exported successfully!", "Selnero NetSim")
            Else
                NetSimMessageBox.Show(DirectCast(Me, Window), "Error exporting lab.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ExportLabCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mSelectedLab <> Guid.Empty
    End Sub

    ''' <summary>
    ''' Exports the lab pack identified by mSelectedLabPack to a .lpx file, with the same
    ''' restriction check and result handling as the lab export.
    ''' </summary>
    Private Sub ExportLabPackCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lDialog As New Forms.SaveFileDialog

        If mSystemManager.IsDalnoDexRestricted Then
            EvaluationPrompt.Show("You may not export custom lab packs in this version of NetSim.")
            Return
        End If

        lDialog.Title = "Export Lab Pack"
        lDialog.Filter = "Lab Pack (*.lpx)|*.lpx"
        lDialog.InitialDirectory = MyUserSettings().LabFilePath

        If lDialog.ShowDialog = Forms.DialogResult.OK Then
            Dim lLabPack As LabPack = mCustomDM.GetLabPackByID(mSelectedLabPack)
            If mCustomDM.ExportLabPack(lLabPack, lDialog.FileName) Then
                NetSimMessageBox.Show(DirectCast(Me, Window), "Lab pack exported successfully!", "Selnero NetSim")
            Else
                NetSimMessageBox.Show(DirectCast(Me, Window), "Error exporting lab pack.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ExportLabPackCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mSelectedLabPack <> Guid.Empty
    End Sub

#End Region

End Class
