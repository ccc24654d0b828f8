' Handlers and lazily built command objects for the main window, covering console navigation,
' pasting and importing device configurations, exporting configurations and topologies, designing
' and running topologies, and importing, exporting and editing custom labs. Each action comes as
' an Executed/CanExecute pair or as a CommandBase pairing an execute method with an optional
' can-execute method. The flags mIsLabLoaded, mTopologyIsRunning, mIsEditingContent and the
' selected lab, section and pack GUIDs are shared state, and the CanExecute methods read them to
' enable or disable each action. Run sets mTopologyIsRunning, Stop clears it, and the console
' commands act on whatever Run or a lab load left in Consoles and DevicesList.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup.Primitives
Imports System.Windows
Imports NetSim.Data
Imports System.Text
Imports Selnero.NetworkDesigner.TopologyManagement
Imports NetSim.Activation.UI
Imports NetSim.Caching
Imports NetSim.Grade.UI
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports TinCan
Imports NetSim.Tracking
Imports NetSim.Engine
Imports NetSim.Data.SelneroCache
Imports NetSim.Activation
Imports NetSim.AutomatedRegressionTester.Engine

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IConsoleEventHandler, INotifyPropertyChanged, nsEngine.IUIDeviceHandler, NetSim.Activation.UI.Model.IConfigureProxyHandler

    Private Sub LaunchExternalViewerCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' The viewer is created only once while mXpsViewer is Nothing, so repeated launches do
        ' nothing until that field is cleared again.
        If mXpsViewer Is Nothing Then
            mXpsViewer = New ExternalXpsViewer()
            mXpsViewer.Show(mCurrentLabName, mCurrentLabGuide.Data, 0)
            ' After the guide moves to the external window, the lab view switches to tab index 1
            ' and the built-in document tab is hidden so the guide is not shown twice.
            If LabView.SelectedIndex <> 1 Then
                LabView.SelectedIndex = 1
            End If
            HideLabViewTab(LabViewTab.LabDocument)
        End If
    End Sub

    Private Sub LaunchExternalViewerCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub

    Private Sub MoveOneDeviceCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' Any exception here is logged, and the current selection stays as it was.
        Try
            ' The parameter is expected to be "Back" or "Forward". Any other value leaves the
            ' selection unchanged.
            Dim direction As String
            direction = CStr(e.Parameter)

            If direction = "Back" OrElse
                direction = "Forward" Then
                'Determine current sequence
                Dim tabSequence As List(Of Integer)
                ' The list holds the zero-based device indexes of visible tabs in tab order. For
                ' example, if visible consoles are devices 1, 3 and 4, it becomes [0, 2, 3].
                tabSequence = New List(Of Integer)
                For Each item As TabItem In Consoles.Items
                    If item.Visibility = Visibility.Visible Then
                        Dim tempConsole As Console = DirectCast(item.Content, Console)
                        tabSequence.Add(tempConsole.DeviceIndex - 1)
                    End If
                Next

                ' With one visible tab or none there is nowhere to move, so nothing happens.
                If tabSequence.Count > 1 Then
                    Dim currentTabIndex As Integer
                    currentTabIndex = tabSequence.IndexOf(Consoles.SelectedIndex)
                    If direction = "Back" Then
                        ' Moving back from the first entry wraps to the last. With [0, 2, 3] and
                        ' the current entry at position 0, device index 3 is configured.
                        If (currentTabIndex = 0) Then
                            ConfigureDevice(tabSequence(tabSequence.Count - 1)) 'Go to the end of the list
                        Else
                            ConfigureDevice(tabSequence(currentTabIndex - 1))
                        End If
                    Else    'Forward
                        ' Moving forward from the last entry wraps to the first. With [0, 2, 3]
                        ' and the current entry at position 2, device index 0 is configured.
                        If (currentTabIndex = tabSequence.Count - 1) Then
                            ConfigureDevice(tabSequence(0)) 'Go to the first item in the list
                        Else
                            ConfigureDevice(tabSequence(currentTabIndex + 1))
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            Application.Logger.Error("Unable to move to the adjacent device.", ex)
        End Try
    End Sub

    Private Sub MoveOneDeviceCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Navigation is allowed while either a lab is loaded or a designer topology is running,
        ' the two states that fill the console tabs.
        e.CanExecute = mIsLabLoaded Or mTopologyIsRunning
    End Sub

    Private Sub JumpToDeviceCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' The parameter is a one-based device number, so "3" configures device index 2.
        ' Non-numeric parameters are ignored.
        If IsNumeric(e.Parameter) Then
            Dim deviceNumber As Integer
            deviceNumber = CInt(e.Parameter)
            ConfigureDevice(deviceNumber - 1)
        End If
    End Sub

    Private Sub JumpToDeviceCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded Or mTopologyIsRunning
    End Sub

    Private Sub ExpandDevicesCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        DevicesList.IsDropDownOpen = True
    End Sub

    Private Sub ExpandDevicesCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' The device drop-down opens only in the Labs component with the consoles toggle checked.
        e.CanExecute = ((mIsLabLoaded Or mTopologyIsRunning) And ActiveComponent = ActiveComponentType.Labs) AndAlso ConsolesToggleButton.IsChecked
    End Sub

    ''' <summary>
    ''' Replays text as key presses to one device through the engine, one character at a time.
    ''' </summary>
    Private Sub PasteConfiguration(pDeviceID As Integer, pConfigurations As String)
        For Each character As Char In pConfigurations.ToCharArray
            Select Case character
                ' CR becomes an Enter key press and LF is dropped, so a CRLF pair yields a single
                ' Enter. For example, "a" CR LF "b" sends 'a', Enter, 'b'.
                Case vbCr
                    mEngine.DeviceKeyPress(pDeviceID, Forms.Keys.Enter)
                Case vbLf
                    'Do Nothing, because we send a carriage return with every CR
                Case Else
                    ' Other characters are sent as the code returned by Asc.
                    mEngine.DeviceKeyPress(pDeviceID, Asc(character))
            End Select
        Next
    End Sub

    Private Sub PasteRouterConfigCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim inputDialog As PasteConfiguration
        inputDialog = New PasteConfiguration()
        inputDialog.Owner = Me
        ' ShowDialog returns a nullable Boolean. Only an OK result sends the text.
        If inputDialog.ShowDialog Then      'Only send the configs if we get an "OK" from the dialog box
            Dim currentConsole As Console = TryCast(DirectCast(Consoles.SelectedItem, TabItem).Content, Console)
            If currentConsole IsNot Nothing Then
                ' A CRLF is appended so the last pasted line is also submitted with Enter.
                PasteConfiguration(currentConsole.DeviceIndex, inputDialog.Configurations + vbCrLf)
            End If
        End If
    End Sub

    Private Sub PasteRouterConfigCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = ((mIsLabLoaded Or mTopologyIsRunning) = True) And ActiveComponent = ActiveComponentType.Labs
    End Sub

#Region "SDM Command Definition"

    ''' <summary>
    ''' Built on first access and cached in mSdmCommand, so bindings always receive the same
    ''' instance.
    ''' </summary>
    Public ReadOnly Property SdmCommand As System.Windows.Input.ICommand
        Get
            If mSdmCommand Is Nothing Then
                mSdmCommand = New CommandBase(AddressOf Me.ExecuteSdmCommand, AddressOf Me.CanExecuteSdmCommand)
            End If
            Return (mSdmCommand)
        End Get
    End Property

    Private Sub ExecuteSdmCommand(ByVal pParameters As Object)
        Dim launcher As SdmLauncher
        launcher = New SdmLauncher()
        If launcher.ShowDialog Then
            Dim deviceIndex As Integer
            ' The engine uses one-based device indexes, hence SelectedIndex + 1. The deviceIndex
            ' variable is passed to the check and then used as the launch target.
            If mEngine.IsValidSdmDestination(Consoles.SelectedIndex + 1, launcher.Address, deviceIndex) Then
                'Launch SDM Window
                mEngine.LaunchSDM(deviceIndex, launcher.Address, "")
            Else
                NetSimMessageBox.Show(Me, "Please enter a valid IP address or hostname.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Function CanExecuteSdmCommand(ByVal pParameters As Object) As Boolean
        Dim mCanExecute As Boolean
        mCanExecute = False
        If Consoles IsNot Nothing AndAlso Consoles.Items.Count > 0 Then
            ' The command is enabled only when the current lab ID matches one of these two fixed
            ' IDs. For those labs the engine decides per device whether the selected console
            ' qualifies.
            If mCurrentLabID.ToString = "eabe281e-f297-4745-b366-9e9b568a5d0a" OrElse mCurrentLabID.ToString = "1675ae29-515c-49a0-8bfd-4882f47777bd" Then
                Return mEngine.IsDeviceAPC(Consoles.SelectedIndex + 1)
            End If
        End If
        ' False unless consoles exist and the lab ID matched above.
        Return mCanExecute
    End Function

#End Region

#Region "Import Configs Command Definition"
    Public ReadOnly Property ImportConfigsCommand As ICommand
        Get
            If mImportConfigsCommand Is Nothing Then
                mImportConfigsCommand = New CommandBase(AddressOf Me.ExecuteImportConfigsCommand, AddressOf Me.CanExecuteImportConfigsCommand)
            End If
            Return mImportConfigsCommand
        End Get
    End Property

    Public Function CanExecuteImportConfigsCommand(pParameters As Object) As Boolean
        ' The same condition enables export: the Labs component must be active and a lab loaded or
        ' a topology running.
        Return ActiveComponent = ActiveComponentType.Labs And (mIsLabLoaded = True Or mTopologyIsRunning)
    End Function

    Public Sub ExecuteImportConfigsCommand(pParameters As Object)
        Dim myOpenFileDialog As New Forms.OpenFileDialog
        myOpenFileDialog.Title = "Import Configurations"
        myOpenFileDialog.Filter = "Network Configuration (*.nwc)|*.nwc"
        myOpenFileDialog.InitialDirectory = MyUserSettings.LabFilePath

        If myOpenFileDialog.ShowDialog = Forms.DialogResult.OK Then
            Dim progress As ProgressBar
            ' The ConfigLoader for the chosen file is handed to a progress window, and ShowDialog
            ' keeps the call modal until that window closes.
            progress = New ProgressBar(New ConfigLoader(mEngine, myOpenFileDialog.FileName))
            progress.ShowDialog()
        End If
    End Sub
#End Region

#Region "Export Configs Command Definition"
    Public ReadOnly Property ExportConfigsCommand As ICommand
        Get
            If mExportConfigsCommand Is Nothing Then
                mExportConfigsCommand = New CommandBase(AddressOf Me.ExecuteExportConfigsCommand, AddressOf Me.CanExecuteExportConfigsCommand)
            End If
            Return mExportConfigsCommand
        End Get
    End Property

    Public Function CanExecuteExportConfigsCommand(pParameters As Object) As Boolean
        Return ActiveComponent = ActiveComponentType.Labs And (mIsLabLoaded = True Or mTopologyIsRunning)
    End Function

    Public Sub ExecuteExportConfigsCommand(pParameters As Object)
        Dim myOpenFileDialog As New Forms.SaveFileDialog()
        myOpenFileDialog.Title = "Export Configurations"
        myOpenFileDialog.Filter = "Network Configuration (*.nwc)|*.nwc"
        myOpenFileDialog.InitialDirectory = MyUserSettings.LabFilePath

        If myOpenFileDialog.ShowDialog = Forms.DialogResult.OK Then
            ' The engine writes all device configurations to the chosen path, and the success
            ' message follows unconditionally once the call returns.
            mEngine.Save_Entire_Config(myOpenFileDialog.FileName)
            NetSimMessageBox.Show(Me, "Network configurations exported successfully!", "Selnero NetSim")
        End If
    End Sub
#End Region

#Region "Export Topology Command Definition"
    Public ReadOnly Property ExportTopologyCommand As ICommand
        Get
            If mExportTopology Is Nothing Then
                mExportTopology = New CommandBase(AddressOf Me.ExecuteExportTopologyCommand, AddressOf Me.CanExecuteExportTopologyCommand)
            End If
            Return mExportTopology
        End Get
    End Property

    Public Function CanExecuteExportTopologyCommand(pParameters As Object) As Boolean
        ' Export is possible only while a topology is running, since it writes NetMap's selected
        ' topology.
        Return mTopologyIsRunning
    End Function

    Public Sub ExecuteExportTopologyCommand(pParameters As Object)
        Dim myOpenFileDialog As New Forms.SaveFileDialog()
        myOpenFileDialog.Title = "Export Topology"
        myOpenFileDialog.Filter = "Topology (*.top)|*.top"
        myOpenFileDialog.InitialDirectory = MyUserSettings.LabFilePath

        If myOpenFileDialog.ShowDialog = Forms.DialogResult.OK Then
            ' NetMap's selected topology writes itself through its own FileManager.
            NetMap.SelectedTopology.FileManager.WriteTopologyToDisk(myOpenFileDialog.FileName, NetMap.SelectedTopology)
            NetSimMessageBox.Show(Me, "Topology exported successfully!", "Selnero NetSim")
        End If
    End Sub
#End Region

    Public ReadOnly Property CloseTabCommand As ICommand
        Get
            If mCloseTabCommand Is Nothing Then
                ' Created without a can-execute method, so the command is always enabled.
                mCloseTabCommand = New CommandBase(AddressOf Me.ExecuteCloseTabCommand)
            End If
            Return mCloseTabCommand
        End Get
    End Property

    Public Sub ExecuteCloseTabCommand(pParameters As Object)
        Dim tabItems As List(Of TabItem)
        ' The visible tabs are collected before the target is hidden, so the closed tab is still
        ' in the list when choosing a neighbour.
        tabItems = New List(Of TabItem)
        For Each item As TabItem In Consoles.Items
            If item.Visibility = Visibility.Visible Then
                tabItems.Add(item)
            End If
        Next

        ' Closing is refused when only one tab is visible, which keeps at least one console
        ' showing.
        If tabItems.Count = 1 Then
            NetSimMessageBox.Show(Me, "At least one tab must remain open.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            Dim tab As TabItem
            ' The parameter is expected to be the TabItem to close.
            tab = pParameters
            tab.Visibility = Visibility.Collapsed
            If Consoles.SelectedItem Is pParameters Then
                'Need to go to another tab
                Dim newConsole As Console
                ' Selection moves right of the closed tab, or left when it was the last visible
                ' one. With visible tabs [A, B, C], closing C selects B, and closing A selects B.
                ' Because the list has at least two entries here, Count - 2 stays in range.
                If tabItems(tabItems.Count - 1) Is pParameters Then
                    'Remove last item
                    newConsole = DirectCast(tabItems(tabItems.Count - 2).Content, Console)
                Else
                    newConsole = DirectCast(tabItems(tabItems.IndexOf(tab) + 1).Content, Console)
                End If
                ' DeviceIndex is one-based while ConfigureDevice takes a zero-based index.
                ConfigureDevice(newConsole.DeviceIndex - 1)
            End If
        End If
    End Sub

    Public ReadOnly Property OpenAllDevicesCommand As ICommand
        Get
            If mOpenAllDevicesCommand Is Nothing Then
                mOpenAllDevicesCommand = New CommandBase(AddressOf Me.ExecuteOpenAllDevicesCommand, AddressOf Me.CanExecuteOpenAllDevicesCommand)
            End If
            Return mOpenAllDevicesCommand
        End Get
    End Property

    Public Sub ExecuteOpenAllDevicesCommand(pParameters As Object)
        ' Devices 1 to Count - 1 are configured first and device 0 last, so device 0 is the final
        ' one ConfigureDevice handles, the same call used for navigation above.
        For index As Integer = 1 To (DevicesList.Items.Count - 1)
            ConfigureDevice(index)
        Next
        ConfigureDevice(0)
    End Sub

    Public Function CanExecuteOpenAllDevicesCommand(pParameters As Object) As Boolean
        If mIsLabLoaded = False AndAlso mTopologyIsRunning = False Then Return False
        Return True
    End Function

#Region "Network Designer (Designer) Commands"
    'NewCommand, EditCommand, ApplyCommand, ClearCommand, AddDeviceCommand, AddConnectionCommand; DeleteCommand, RunCommand, StopCommand

    Private Sub NewCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' A new empty topology is added to the designer, and the view switches to the designer if
        ' it is not already showing.
        If NetDesigner IsNot Nothing Then
            NetDesigner.AddAnEmptyTopology(False)
        End If
        If ActiveComponent <> ActiveComponentType.NetworkDesigner Then
            SelectComponent(ActiveComponentType.NetworkDesigner)
        End If
    End Sub

    Private Sub NewCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    Private Sub EditCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub

    Private Sub ApplyCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Designer edits are blocked while the current topology is running, because Run marks it
        ' read-only.
        e.CanExecute = (ActiveComponent = ActiveComponentType.NetworkDesigner And Not IsCurrentTopologyRunning)
    End Sub

    Private Sub ExecuteClearCommand()
        If NetDesigner IsNot Nothing Then
            ' The prompt is skipped when the user has turned off clear confirmation. Anything
            ' other than Yes cancels. The SettingHook is keyed by the same setting name checked
            ' here.
            If Not MyUserSettings.DontConfirmClear Then
                If NetSimMessageBox.Show(Me, "Are you sure you want to clear the entire topology? You cannot undo this action!", "Network Designer", MessageBoxButton.YesNo, MessageBoxImage.Warning,
                    New SettingHook(Of Boolean)("DontConfirmClear")) <> MessageBoxResult.Yes Then Exit Sub
            End If
            NetDesigner.ClearNetMap()
        End If
    End Sub


    Private Sub ClearCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ExecuteClearCommand()
    End Sub

    Private Sub ClearCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Clear has the same gate as Apply: designer active and its topology not running.
        e.CanExecute = (ActiveComponent = ActiveComponentType.NetworkDesigner And Not IsCurrentTopologyRunning)
    End Sub

    Private Sub AddDeviceCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If NetDesigner IsNot Nothing Then
            NetDesigner.AddDevice()
        End If
    End Sub

    Private Sub AddDeviceCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (ActiveComponent = ActiveComponentType.NetworkDesigner And Not IsCurrentTopologyRunning)
    End Sub

    Private Sub AddConnectionCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' Both the designer and a selected topology are required, since the new connection is made
        ' for the topology's selected item.
        If NetDesigner IsNot Nothing AndAlso
            NetDesigner.SelectedTopology IsNot Nothing Then
            NetDesigner.SelectedTopology.NewConnectionForSelected()
        End If
    End Sub

    Private Sub AddConnectionCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' A device must also be selected in the topology, as the connection starts from it.
        e.CanExecute = (ActiveComponent = ActiveComponentType.NetworkDesigner And Me.IsTopologyDeviceSelected And Not IsCurrentTopologyRunning)
    End Sub

    Private Sub DeleteCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If NetDesigner IsNot Nothing AndAlso
            NetDesigner.SelectedTopology IsNot Nothing Then
            ' Confirmation works as in Clear, with its own skip setting, DontConfirmDelete.
            If Not MyUserSettings.DontConfirmDelete Then
                If NetSimMessageBox.Show(Me, "Are you sure you want to delete the selected item? You cannot undo this action!", "Network Designer", MessageBoxButton.YesNo, MessageBoxImage.Warning,
                     New SettingHook(Of Boolean)("DontConfirmDelete")) <> MessageBoxResult.Yes Then Exit Sub
            End If
            NetDesigner.SelectedTopology.DeleteSelectedChild()
        End If
    End Sub

    Private Sub DeleteCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (ActiveComponent = ActiveComponentType.NetworkDesigner And Me.IsTopologyDeviceSelected And Not IsCurrentTopologyRunning)
    End Sub

    Private Sub RunCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' Run checks its gates in order: demo mode, the restriction flag, device count, then
        ' unsaved lab changes. Each one can end the run before anything is loaded.
        If mSystemManager.IsDemo Then
            NetSimMessageBox.Show(Me, "You may not run custom topologies in demo mode.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        If mSystemManager.IsDalnoDexRestricted Then
            UpgradeWindow.Show("You may not run custom topologies in this version of NetSim.")
            Exit Sub
        End If

        ' Routers, switches and PCs are summed. A topology with one router and nothing else totals
        ' 1 and is refused.
        If NetDesigner.SelectedTopology.NumberOfRouters + NetDesigner.SelectedTopology.NumberOfSwitches + NetDesigner.SelectedTopology.NumberOfPCs <= 1 Then
            NetSimMessageBox.Show(Me, "A topology requires two or more devices to run.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If

        If mIsLabLoaded And mIsUnsavedChanges Then  'Prompt User for unsaved LAB changes 
            ' Only Cancel aborts. The other answers from PromptUnsavedLab let the run continue.
            If PromptUnsavedLab() = MessageBoxResult.Cancel Then Exit Sub 'If User selects cancel, nothing happens.
        End If

        Dim netmapSim As Sim

        ' The designer topology is turned into a Sim and marked read-only before loading, so it
        ' cannot be edited while running. Stop undoes this with ClearReadOnly.
        netmapSim = GetSimFromTopology(NetDesigner.SelectedTopology, NetDesigner.SelectedTopology.TopologyFilePath)
        NetDesigner.SetSelectedTopologyReadOnly()
        LoadLab(netmapSim)
        ' NetMap loads the running topology's data, then its tab 0 is closed. Stop repeats the
        ' add-then-close-tab-0 step when resetting NetMap.
        NetMap.LoadTopology(NetDesigner.SelectedTopology.TopologyFilePath, netmapSim.Topology.Data, True)
        NetMap.CloseTab(0)

        If mNetMapViewer IsNot Nothing Then
            mNetMapViewer.Show(netmapSim.Topology.Data)
        End If

        ' Logging the run is best effort. A failure is only logged and does not stop the run. The
        ' topology bytes are decoded as ASCII text for the log.
        Try
            'Log the topology run
            NetSim.Caching.Helpers.RunTopology(mUser, NetDesigner.SelectedTopology.TopologyName, System.Text.ASCIIEncoding.ASCII.GetString(netmapSim.Topology.Data))
        Catch ex As System.Exception
            Application.Logger.Error("Unable to cache run topology.", ex)
        End Try

        DocumentViewer1.Document = Nothing

        ' These flags are set after LoadLab, so the window ends in the topology-running state, not
        ' the lab-loaded one. The console commands and StopCommand read these flags.
        mIsLabLoaded = False
        mTopologyIsRunning = True
        If MyUserSettings.AutoOpenConsoles Then
            ' The console-opening command is executed directly, so its own can-execute check is
            ' not consulted. mTopologyIsRunning is already True at this point.
            OpenAllDevicesCommand.Execute(Nothing)
        End If
    End Sub

    Private Sub RunCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (ActiveComponent = ActiveComponentType.NetworkDesigner And Not IsCurrentTopologyRunning)
    End Sub

#End Region

#Region "Topology Designer Section"

    Private Sub StopCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        'Prompt for saving unsaved designer changes to the lab

        Dim cancelOperation As Boolean

        ' Stop does nothing unless a topology is running. With unsaved changes, Yes saves first,
        ' No stops without saving and Cancel keeps it running.
        If mTopologyIsRunning Then
            If mIsUnsavedChanges Then
                Dim result = NetSimMessageBox.Show(Me, "Do you want to save your configurations before stopping?", "Selnero NetSim", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation)
                If result = MessageBoxResult.Cancel Then    'User does not want to stop
                    cancelOperation = True
                ElseIf result = MessageBoxResult.Yes Then
                    SaveTopologyExecuted(NetDesigner.SelectedTopology)
                End If
            End If

            If Not cancelOperation Then
                If mEngine IsNot Nothing Then
                    ' The engine is stopped before the designer's read-only flag is cleared and
                    ' the NetMap and console UI are reset.
                    mEngine.StopSimulator()
                End If


                NetDesigner.ClearReadOnly()

                NetMap.AddAnEmptyTopology(False)

                NetMap.CloseTab(0)

                If mNetMapViewer IsNot Nothing Then
                    mNetMapViewer.Close()
                End If

                ' Clearing the flag and emptying Consoles and DevicesList disables the console
                ' navigation commands, which depend on mIsLabLoaded or mTopologyIsRunning.
                mTopologyIsRunning = False
                BlankConsole.Visibility = Visibility.Visible
                ConsolePanel.Visibility = Visibility.Hidden
                Consoles.Items.Clear()
                DevicesList.Items.Clear()
            End If
        End If
    End Sub

    Private Sub StopCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (ActiveComponent = ActiveComponentType.NetworkDesigner And IsCurrentTopologyRunning)
    End Sub

#End Region

#Region "LabCompiler tab"

#Region "LabCompiler Menu"

    Private Sub ImportLabCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim myOpenFileDialog As New Forms.OpenFileDialog
        Dim newLab As NetSim.Data.Lab
        If mSystemManager.IsDalnoDexRestricted Then
            UpgradeWindow.Show("You may not import custom labs in this version of NetSim.")
            Exit Sub
        End If
        myOpenFileDialog.Title = "Import Lab"
        myOpenFileDialog.Filter = "Lab (*.labx)|*.labx"
        myOpenFileDialog.InitialDirectory = MyUserSettings.LabFilePath
        If myOpenFileDialog.ShowDialog = Forms.DialogResult.OK Then
            ' A new lab record is created under the selected section and then filled from the
            ' file. The data manager is saved only when the import succeeds, and the tree is then
            ' refreshed.
            newLab = mCustomDM.GetNewLabForSection(mSelectedSection)
            If mCustomDM.ImportLab(newLab, myOpenFileDialog.FileName) Then
                mCustomDM.Save()
                NetSimMessageBox.Show(Me, "Lab imported successfully!", "Selnero NetSim")
                Me.RefreshCustomTreeDataContext("")
            Else
                NetSimMessageBox.Show(Me, "NetSim encountered an error importing the lab. Please note labs created for NetSim 8 are not compatible with later versions.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ImportLabCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Importing a lab needs a selected section to hold the new lab.
        e.CanExecute = mSelectedSection <> Guid.Empty
    End Sub

    Private Sub ImportLabPackCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim myOpenFileDialog As New Forms.OpenFileDialog
        Dim newLabPack As NetSim.Data.LabPack
        If mSystemManager.IsDalnoDexRestricted Then
            UpgradeWindow.Show("You may not import custom lab packs in this version of NetSim.")
            Exit Sub
        End If
        myOpenFileDialog.Title = "Import Lab Pack"
        myOpenFileDialog.Filter = "Lab Pack (*.lpx)|*.lpx"
        myOpenFileDialog.InitialDirectory = MyUserSettings.LabFilePath
        If myOpenFileDialog.ShowDialog = Forms.DialogResult.OK Then
            ' Imported lab packs always go under the custom root SKU, so no selection is needed
            ' and the command is always enabled.
            newLabPack = mCustomDM.GetNewLabPackForProduct(DataManagement.GetCustomRootSku)
            If mCustomDM.ImportLabPack(newLabPack, myOpenFileDialog.FileName) Then
                mCustomDM.Save()
                NetSimMessageBox.Show(Me, "Lab pack imported successfully!", "Selnero NetSim")
                Me.RefreshCustomTreeDataContext("")
            Else
                NetSimMessageBox.Show(Me, "NetSim encountered an error importing the lab pack. Please note lab packs created for NetSim 8 are not compatible with later versions.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ImportLabPackCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    Private Sub ExportLabCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim myOpenFileDialog As New Forms.SaveFileDialog
        Dim selectedLab As NetSim.Data.Lab
        If mSystemManager.IsDalnoDexRestricted Then
            UpgradeWindow.Show("You may not export custom labs in this version of NetSim.")
            Exit Sub
        End If
        myOpenFileDialog.Title = "Export Lab"
        myOpenFileDialog.Filter = "Lab (*.labx)|*.labx"
        myOpenFileDialog.InitialDirectory = MyUserSettings.LabFilePath
        If myOpenFileDialog.ShowDialog = Forms.DialogResult.OK Then
            ' The lab to export is looked up by the selected lab ID, which
            ' ExportLabCommand_CanExecute requires to be set.
            selectedLab = mCustomDM.GetLabByID(mSelectedLab)
            If mCustomDM.ExportLab(selectedLab, myOpenFileDialog.FileName) Then
                NetSimMessageBox.Show(Me, "Lab exported successfully!", "Selnero NetSim")
            Else
                NetSimMessageBox.Show(Me, "Error exporting lab.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ExportLabCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mSelectedLab <> Guid.Empty
    End Sub

    Private Sub ExportLabPackCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim myOpenFileDialog As New Forms.SaveFileDialog
        Dim selectedLabPack As NetSim.Data.LabPack
        If mSystemManager.IsDalnoDexRestricted Then
            UpgradeWindow.Show("You may not export custom lab packs in this version of NetSim.")
            Exit Sub
        End If
        myOpenFileDialog.Title = "Export Lab Pack"
        myOpenFileDialog.Filter = "Lab Pack (*.lpx)|*.lpx"
        myOpenFileDialog.InitialDirectory = MyUserSettings.LabFilePath
        If myOpenFileDialog.ShowDialog = Forms.DialogResult.OK Then
            ' The pack to export is looked up by mSelectedLabPack, which the can-execute check
            ' requires to be set.
            selectedLabPack = mCustomDM.GetLabPackByID(mSelectedLabPack)
            If mCustomDM.ExportLabPack(selectedLabPack, myOpenFileDialog.FileName) Then
                NetSimMessageBox.Show(Me, "Lab pack exported successfully!", "Selnero NetSim")
            Else
                NetSimMessageBox.Show(Me, "Error exporting lab pack.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ExportLabPackCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mSelectedLabPack <> Guid.Empty
    End Sub

    Private Sub EditDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' Setting this flag disables the command through EditDBCommand_CanExecute for as long as
        ' it stays True.
        mIsEditingContent = True

        ' When several selections are set, a lab pack wins over a section and a section over a
        ' lab.
        If mSelectedLabPack <> Guid.Empty Then
            Compiler.Edit("LabPack", mCustomDM.GetLabPackByID(mSelectedLabPack), False)
        ElseIf mSelectedSection <> Guid.Empty Then
            Compiler.Edit("Section", mCustomDM.GetSectionByID(mSelectedSection), False)
        Else
            Compiler.Edit("Lab", mCustomDM.GetLabByID(mSelectedLab), False)
        End If
    End Sub

    Private Sub EditDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Dim str As String
        str = TryCast(e.Parameter, String)

        ' A string parameter names which kind of item the caller wants to edit, and only that
        ' kind's selection is checked. Unknown names disable the command.
        If str IsNot Nothing Then   'Parameter is provided
            Select Case str
                Case "LabPack"
                    e.CanExecute = Not (mIsEditingContent) And mSelectedLabPack <> Guid.Empty
                Case "Section"
                    e.CanExecute = Not (mIsEditingContent) And mSelectedSection <> Guid.Empty
                Case "Lab"
                    e.CanExecute = Not (mIsEditingContent) And mSelectedLab <> Guid.Empty
                Case Else
                    e.CanExecute = False
            End Select
        Else    'No parameter is provided
            ' With no parameter, any one selection is enough, matching the fallback order in
            ' EditDBCommand_Executed.
            e.CanExecute = Not (mIsEditingContent) And (mSelectedLabPack <> Guid.Empty Or mSelectedSection <> Guid.Empty Or mSelectedLab <> Guid.Empty)
        End If
        ' Whatever the parameter, editing is allowed only while the lab compiler component is
        ' active.
        e.CanExecute = e.CanExecute And ActiveComponent = MainWindow.ActiveComponentType.LabCompiler
    End Sub

#End Region

#End Region

End Class
