' Routes key presses typed in each device's console tab, and records entered lines as test
' commands while recording is on. Key presses that match none of the window's key bindings go to
' the engine. The engine creates one tab per device through AddConsole and fetches each console's
' input and output boxes through GetTextIn and GetTextOut; all three move onto the UI thread, and
' device index N is always read from tab N-1. The routed command handlers below share the flags
' mIsLabLoaded, mIsUnsavedChanges, mTopologyIsRunning and ActiveComponent: CanExecute reads them
' to enable Save, Save As, Save All, Open, Grade and Load, and the save paths prompt for a file
' only when no path is known. The wizard handler builds a new custom lab in one pass, and the lab
' view tab helpers collapse or restore the grid rows around the tabs.
Imports NetSim.Engine
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports NetSim.Data
Imports Selnero.NetworkDesigner
Imports Selnero.NetworkDesigner.TopologyManagement
Imports System.Windows.Threading
Imports NetSim.Activation.UI
Imports NetSim.Activation.UI.Model
Imports NetSim.Data.LabData
Imports NetSim.Data.LabData.Interfaces
Imports NetSim.AutomatedRegressionTester
Imports NetSim.AutomatedRegressionTester.View
Imports NetSim.AutomatedRegressionTester.ViewModel


Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IConsoleEventHandler, INotifyPropertyChanged, nsEngine.IUIDeviceHandler, IConfigureProxyHandler

#Region "Member Variables"

#End Region

#Region "Methods"
#Region "Command Execution"

    ''' <summary>
    ''' Builds a custom lab from the wizard's answers in parent-to-child order: pack, then section,
    ''' then lab. Each level is saved before its child is requested through the parent's ID. Nothing
    ''' is created when the wizard is cancelled or closed, because GetValueOrDefault turns a missing
    ''' dialog result into False.
    ''' </summary>
    Private Sub Compiler_LaunchWizardClicked() Handles Compiler.LaunchWizardClicked
        Dim lvNewWizard As New LabCompilerWizard
        lvNewWizard.Owner = Me

        If lvNewWizard.ShowDialog.GetValueOrDefault = True Then
            Dim lvNewPack = mCustomDM.GetNewLabPackForProduct(DataManagement.GetCustomRootSku)
            lvNewPack.Name = lvNewWizard.LabPackTitle
            mCustomDM.Save()

            Dim lvNewSec = mCustomDM.GetNewSectionForLabPack(lvNewPack.ID)
            lvNewSec.Name = lvNewWizard.SectionTitle
            mCustomDM.Save()

            Dim lvNewLab = mCustomDM.GetNewLabForSection(lvNewSec.ID)
            mCustomDM.Save()
            lvNewLab.Name = lvNewWizard.LabTitle
            lvNewLab.Description = lvNewWizard.LabDescription
            ' The lab guide file goes through ReturnNewFile as lab text and is attached to the new
            ' lab as its LabText.
            lvNewLab.LabText = mCustomDM.GetNewFileForLab(lvNewLab.ID, ReturnNewFile(lvNewWizard.LabGuidePath, FileType.LabText))

            ' Sim.FromFile fills lvCompletedTopoSim through its first argument rather than
            ' returning it, so the variable starts unassigned here.
            Dim lvCompletedTopoSim As Sim
            Sim.FromFile(lvCompletedTopoSim, lvNewWizard.CompletedTopologyPath)
            lvNewLab.Topology = mCustomDM.GetNewFileForLab(lvNewLab.ID, lvCompletedTopoSim.Topology)

            ' Completed configurations are recorded only when the completed file carries an Nwc.
            ' In that case the Nwc file is given Type 40 and every router file built from Rtrs is
            ' given Type 60, and both are handed to the lab together.
            If lvCompletedTopoSim.Nwc IsNot Nothing Then
                Dim lvCompletedNwc = mCustomDM.GetNewFileForLab(lvNewLab.ID, lvCompletedTopoSim.Nwc)
                lvCompletedNwc.Type = 40
                Dim lvCompletedRouters As List(Of LabFile) = mCustomDM.GetNewFileCollectionForLab(lvNewLab.ID, lvCompletedTopoSim.Rtrs)
                For Each rtr In lvCompletedRouters
                    rtr.Type = 60
                Next
                lvNewLab.SetCompletedNetworkConfigurations(lvCompletedNwc, lvCompletedRouters)
            End If

            ' An empty loading path skips this block, and the lab then holds only the completed
            ' configurations. The same variable is cleared and refilled from the loading file.
            ' Unlike the completed set, these files keep whatever Type GetNewFileForLab gives
            ' them.
            If lvNewWizard.LoadingTopologyPath.Length > 0 Then
                lvCompletedTopoSim = Nothing
                Sim.FromFile(lvCompletedTopoSim, lvNewWizard.LoadingTopologyPath)
                If lvCompletedTopoSim.Nwc IsNot Nothing Then
                    lvNewLab.SetLoadingNetworkConfigurations(mCustomDM.GetNewFileForLab(lvNewLab.ID, lvCompletedTopoSim.Nwc), mCustomDM.GetNewFileCollectionForLab(lvNewLab.ID, lvCompletedTopoSim.Rtrs))
                End If
            End If

            ' The final Save stores everything set after the lab itself was saved: name,
            ' description, guide, topology and configuration files. Only after that is the custom
            ' tree rebuilt.
            mCustomDM.Save()
            RefreshCustomTreeDataContext("")
        End If

    End Sub

    ''' <summary>
    ''' Shows the script recorder as a modeless window bound to a new view model for the given ID.
    ''' Each call replaces both the Recorder and RecorderWindow fields, and CommandExecuted appends
    ''' to whichever Recorder is current.
    ''' </summary>
    Public Sub LaunchLabRecorder(id As Guid)
        Recorder = New RecordScriptViewModel(id)
        RecorderWindow = New RecordScriptView
        RecorderWindow.DataContext = Recorder
        RecorderWindow.Show()
    End Sub
#End Region
#Region "Events"
#Region "AutomatedTest"

    ''' <summary>
    ''' Turns the line just entered on console pIndex into a recorded command, only while
    ''' RecorderActive is set and a recorder exists. pIndex is 1-based, so device 1 is read from tab
    ''' 0. Before the command is classified by its first word, the prompt or password text is
    ''' stripped, then a leading "do ".
    ''' </summary>
    Public Sub CommandExecuted(pIndex As Integer)
        If RecorderActive AndAlso Recorder IsNot Nothing Then
            Dim pConsole As Console = CType(Me.Consoles.Items(pIndex - 1), TabItem).Content
            Dim lvCommand As String = pConsole.TextIn.Text
            Dim lvPrompt As String = mEngine.GetPromptForDevice(pIndex)
            ' For a line beginning with "Password:", the command becomes the value
            ' GetPasswordEntered returns for the device instead of the visible text.
            If lvCommand.StartsWith("Password:") Then
                lvCommand = mEngine.GetPasswordEntered(pIndex)
            ElseIf lvCommand.StartsWith(lvPrompt) Then
                lvCommand = lvCommand.Substring(lvPrompt.Length)
            End If

            ' The match ignores case, so "DO show run" becomes "show run" and is then classified
            ' as a show command.
            If lvCommand.StartsWith("do ", StringComparison.OrdinalIgnoreCase) Then
                lvCommand = lvCommand.Substring(3)
            End If

            Dim newCommand As BaseCommand
            If lvCommand.StartsWith("show", StringComparison.OrdinalIgnoreCase) Then
                newCommand = New ShowCommand(pIndex, If(lvCommand.Length > 5, lvCommand.Substring(5), String.Empty))
            ElseIf lvCommand.StartsWith("ping", StringComparison.OrdinalIgnoreCase) Then
                newCommand = New PingCommand(pIndex, If(lvCommand.Length > 5, lvCommand.Substring(5), String.Empty))
            Else
                newCommand = New SimpleCommand(pIndex, lvCommand)
            End If

            Recorder.AddNewCommand(newCommand, True)

        End If
    End Sub
#End Region
#Region "IConsoleEventHandler"

    ''' <summary>
    ''' Passes the pasted text straight on to PasteConfiguration with the same 1-based device index.
    ''' </summary>
    Public Sub PasteConfig(pIndex As Integer, pText As String) Implements IConsoleEventHandler.PasteConfig
        Me.PasteConfiguration(pIndex, pText)
    End Sub

    ''' <summary>
    ''' Decides, for each key press in a console, whether the key belongs to the window or to the
    ''' device. Nothing happens until mEngine exists.
    ''' </summary>
    Public Sub TextInReceived(pIndex As Integer, sender As Object, e As KeyEventArgs) Implements IConsoleEventHandler.TextInReceived
        Dim lvIsBinding As Boolean
        If mEngine IsNot Nothing Then
            ' Ctrl+F11 only switches recording on, and nothing here switches it off; that F11
            ' press then still goes to the device. Ctrl+N is never treated as a binding. Any other
            ' Ctrl combination counts as a binding when some window KeyBinding uses the same key.
            ' F1 to F10 without Ctrl are always kept for the window.
            If Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl) Then
                If e.Key = Key.F11 Then
                    RecorderActive = True
                ElseIf e.Key <> Key.N Then
                    lvIsBinding = IsInputBinding(e.Key)
                End If
            ElseIf e.Key = Key.F1 OrElse e.Key = Key.F2 OrElse e.Key = Key.F3 OrElse e.Key = Key.F4 OrElse e.Key = Key.F5 OrElse
                   e.Key = Key.F6 OrElse e.Key = Key.F7 OrElse e.Key = Key.F8 OrElse e.Key = Key.F9 OrElse e.Key = Key.F10 Then
                lvIsBinding = True
            End If

            ' Keys that are not bindings are sent to the engine as an ASCII code and marked
            ' handled. Every such key, even Ctrl+N or F11, sets mIsUnsavedChanges. CommandExecuted
            ' runs before DeviceKeyPress, so it reads TextIn before the engine gets the Enter key.
            If Not lvIsBinding Then
                If RecorderActive AndAlso e.Key = Key.Return Then
                    CommandExecuted(pIndex)
                End If
                mEngine.DeviceKeyPress(pIndex, Common.GetAscii(e))
                e.Handled = True
                mIsUnsavedChanges = True
            ElseIf e.Key = Key.Tab And (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) Then
                Dim lvVisibleDevices As New List(Of Integer)
                For Each lvItem As TabItem In Consoles.Items
                    If lvItem.Visibility = Visibility.Visible Then
                        Dim lvConsole As Console = lvItem.Content
                        lvVisibleDevices.Add(lvConsole.DeviceIndex - 1)
                    End If
                Next
                If lvVisibleDevices.Count = 1 Then
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares the Key alone and ignores the binding's modifiers. A binding on Ctrl+S therefore
    ''' makes any S press counted as a binding when it arrives here.
    ''' </summary>
    Private Function IsInputBinding(pKey As Key) As Boolean
        For Each lvBinding As KeyBinding In Me.InputBindings
            If lvBinding.Key = pKey Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region
#Region "NetSim.Engine.IHandleUIDevice"
    ''' <summary>
    ''' May be called off the UI thread. In that case it calls itself again through
    ''' Dispatcher.Invoke, which waits, so the tab exists once the engine's call returns. Tabs are
    ''' appended in call order, so the Items(pDeviceIndex - 1) lookups elsewhere find the right tab
    ''' only when devices are added in order 1, 2, 3 and so on.
    ''' </summary>
    Private Sub AddConsole(pDeviceIndex As Integer, pDeviceName As String) Implements nsEngine.IUIDeviceHandler.AddConsole
        If (Dispatcher.Thread.ManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId) Then

            Dim newConsole As New Console
            newConsole.DeviceIndex = pDeviceIndex
            ' Callback is this window, which implements IConsoleEventHandler, so PasteConfig and
            ' TextInReceived receive this console's DeviceIndex.
            newConsole.Callback = Me

            Dim lvHeader As New TextBlock
            lvHeader.Text = pDeviceName

            Dim lvNewItem As New System.Windows.Controls.TabItem
            lvNewItem.Header = lvHeader
            lvNewItem.Content = newConsole
            ' New consoles start collapsed, like a closed tab; ConfigureDevice shows them.
            lvNewItem.Visibility = Windows.Visibility.Collapsed
            lvNewItem.DataContext = Me

            Consoles.Items.Add(lvNewItem)

            ' The devices list shows the name and the 1-based index, for example "R1 [Device #1]".
            DevicesList.Items.Add(pDeviceName & " [Device #" & pDeviceIndex & "]")
        Else
            Dispatcher.Invoke(New Action(Of Integer, String)(AddressOf AddConsole), pDeviceIndex, pDeviceName)
        End If
    End Sub

    ''' <summary>
    ''' GetTextIn and GetTextOut share one signature, so this single delegate type serves both when
    ''' marshalling through Dispatcher.Invoke.
    ''' </summary>
    Private Delegate Function TestGetTextout(pDeviceIndex As Integer) As nsEngine.ThreadSafeTextbox

    ''' <summary>
    ''' Returns the input box of the console for 1-based device pDeviceIndex, so device 1 is read
    ''' from tab 0. From another thread, the call waits while the UI thread fetches the box and
    ''' returns it as the Invoke result.
    ''' </summary>
    Public Function GetTextIn(ByVal pDeviceIndex As Integer) As nsEngine.ThreadSafeTextbox Implements nsEngine.IUIDeviceHandler.GetTextIn
        If Dispatcher.Thread.ManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId Then
            Dim lvTabItem As TabItem = Consoles.Items(pDeviceIndex - 1)
            Dim lvConsole As Console = lvTabItem.Content
            Return lvConsole.TextIn
        Else
            Return Dispatcher.Invoke(New TestGetTextout(AddressOf GetTextIn), pDeviceIndex)
        End If
    End Function

    ''' <summary>
    ''' Same thread check and index mapping as GetTextIn, but returns the console's output box.
    ''' </summary>
    Public Function GetTextOut(ByVal pDeviceIndex As Integer) As nsEngine.ThreadSafeTextbox Implements nsEngine.IUIDeviceHandler.GetTextOut
        If Dispatcher.Thread.ManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId Then
            Dim lvTabItem As TabItem = Consoles.Items(pDeviceIndex - 1)
            Dim lvConsole As Console = lvTabItem.Content
            Return lvConsole.TextOut
        Else
            Return Dispatcher.Invoke(New TestGetTextout(AddressOf GetTextOut), pDeviceIndex)
        End If
    End Function
#End Region
#Region "INotifyPropertyChanged"

    ''' <summary>
    ''' CommandManager.InvalidateRequerySuggested makes WPF run the CanExecute handlers below again,
    ''' so buttons pick up changed flags such as mIsUnsavedChanges.
    ''' </summary>
    Private Sub ForceCanExecuteReevaluation()
        CommandManager.InvalidateRequerySuggested()
    End Sub

    ''' <summary>
    ''' Saves the current lab. A .lab file dialog opens only when mCurrentLabFilePath is empty, and
    ''' the chosen path is kept so later saves skip the dialog. Closing the dialog returns Cancel
    ''' before anything is written. Yes is returned only after a successful save whose confirmation
    ''' is shown.
    ''' </summary>
    Private Function SaveLabExecuted() As MessageBoxResult
        'Hack this together for now so we're not spending forever
        If String.IsNullOrEmpty(mCurrentLabFilePath) Then
            Dim lvDialog As New Forms.SaveFileDialog
            lvDialog.Title = "Save"
            lvDialog.Filter = "Lab Files (*.lab)|*.lab"
            lvDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
            If lvDialog.ShowDialog = Forms.DialogResult.OK Then
                mCurrentLabFilePath = lvDialog.FileName
            Else
                Return MessageBoxResult.Cancel
            End If
        End If
        Try
            ' On success, the recent-lab list gets the file name without its extension as its
            ' label ("ospf.lab" becomes "ospf") along with mCurrentLabID. The confirmation box
            ' carries a hook on DontNotifyLabSavePath, so ticking its checkbox silences later save
            ' notices.
            If SaveLabToFile(mCurrentLabFilePath) Then
                AddSavedLab(New SavedFileItem(mCurrentLabFilePath, System.IO.Path.GetFileNameWithoutExtension(mCurrentLabFilePath), mCurrentLabID))
                If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                    Dim msg = "Lab saved to """ & mCurrentLabFilePath & """ successfully!"
                    NetSimMessageBox.Show(Me, msg, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
                    Return MessageBoxResult.Yes
                End If
            Else
                NetSimMessageBox.Show(Me, "NetSim encountered an error saving your lab.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

        Catch ex As DirectoryNotFoundException
            ' A missing directory gets its own message. Any other exception shows its full text,
            ' so the save failure never propagates to the caller.
            NetSimMessageBox.Show(Me, "NetSim could not find the directory specified.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
        Catch ex As Exception
            NetSimMessageBox.Show(Me, "NetSim encountered an error saving your lab: " & vbCrLf & ex.ToString, "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Network counterpart of SaveLabExecuted. When the topology has no path, the dialog suggests
    ''' TopologyName, UpdateHeader records the chosen file, and the save then reads that file back
    ''' through TopologyFilePath. Saved networks enter the recent list with Guid.Empty instead of a
    ''' lab ID. Cancel is returned when the dialog is closed, and SaveAll stops on it.
    ''' </summary>
    Private Function SaveTopologyExecuted(ByRef pTopology As Topology) As MessageBoxResult
        'Hack this together for now so we're not spending forever
        If String.IsNullOrEmpty(pTopology.TopologyFilePath) Then
            Dim lvDialog As New Forms.SaveFileDialog
            lvDialog.Title = "Save"
            lvDialog.Filter = "Network (*.bsn)|*.bsn"
            lvDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
            lvDialog.FileName = pTopology.TopologyName
            If lvDialog.ShowDialog = Forms.DialogResult.OK Then
                pTopology.UpdateHeader(lvDialog.FileName)
            Else
                Return MessageBoxResult.Cancel
            End If
        End If
        Try
            If SaveTopologyToFile(pTopology, pTopology.TopologyFilePath) Then
                AddSavedTopology(New SavedFileItem(pTopology.TopologyFilePath, System.IO.Path.GetFileNameWithoutExtension(pTopology.TopologyFilePath), Guid.Empty))
                If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                    Dim msg = "Network saved to """ & pTopology.TopologyFilePath & """ successfully!"
                    NetSimMessageBox.Show(Me, msg, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
                    Return MessageBoxResult.Yes
                End If
            Else
                NetSimMessageBox.Show(Me, "NetSim encountered an error saving the Network.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

        Catch ex As DirectoryNotFoundException
            NetSimMessageBox.Show(Me, "NetSim could not find the directory specified.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
        Catch ex As Exception
            NetSimMessageBox.Show(Me, "NetSim encountered an error saving the Network: " & vbCrLf & ex.ToString, "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' While a topology is running, Save writes the selected network even in the Labs view; the lab
    ''' is saved only when none runs. No is returned when neither case applies.
    ''' </summary>
    Private Function SaveCommandExecuted() As MessageBoxResult
        If ActiveComponent = ActiveComponentType.NetworkDesigner OrElse (ActiveComponent = ActiveComponentType.Labs AndAlso mTopologyIsRunning) Then
            Return SaveTopologyExecuted(NetDesigner.SelectedTopology)
        ElseIf ActiveComponent = ActiveComponentType.Labs Then
            Return SaveLabExecuted()
        End If
        Return MessageBoxResult.No
    End Function

    Private Sub SaveCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        SaveCommandExecuted()
    End Sub

    Private Sub SaveCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)

        ' Enabled in three cases: a loaded lab with unsaved changes in the Labs view; a selected
        ' topology with changes in the designer; or, in any view, a running topology with either
        ' kind of change. Each NetDesigner access is guarded by AndAlso null checks.
        e.CanExecute = (ActiveComponent = ActiveComponentType.Labs And mIsLabLoaded And mIsUnsavedChanges) Or
                              (ActiveComponent = ActiveComponentType.NetworkDesigner And (NetDesigner IsNot Nothing AndAlso
                                                                                         NetDesigner.SelectedTopology IsNot Nothing AndAlso NetDesigner.SelectedTopology.HasChanges)) Or
                              (mTopologyIsRunning AndAlso (mIsUnsavedChanges OrElse (NetDesigner IsNot Nothing AndAlso NetDesigner.SelectedTopology IsNot Nothing AndAlso NetDesigner.SelectedTopology.HasChanges)))
    End Sub

    Private Sub SaveAsCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)


        ' Always prompts, even when a path is known. For networks, UpdateHeader runs before the
        ' write, so the topology carries the new path even when SaveTopologyToFile returns False.
        If ActiveComponent = ActiveComponentType.NetworkDesigner Or (ActiveComponent = ActiveComponentType.Labs AndAlso mTopologyIsRunning) Then
            If NetDesigner.SelectedTopology Is Nothing Then Return
            Dim lvDialog As New Forms.SaveFileDialog

            lvDialog.Title = "Save As"
            lvDialog.Filter = "Network (*.bsn)|*.bsn"
            lvDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
            lvDialog.FileName = NetDesigner.SelectedTopology.TopologyName
            If lvDialog.ShowDialog() = Forms.DialogResult.OK Then
                NetDesigner.SelectedTopology.UpdateHeader(lvDialog.FileName)
                If SaveTopologyToFile(NetDesigner.SelectedTopology, lvDialog.FileName) Then
                    AddSavedTopology(New SavedFileItem(lvDialog.FileName, Path.GetFileNameWithoutExtension(lvDialog.FileName), Guid.Empty))
                    If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                        Dim msg = "Network saved to """ & lvDialog.FileName & """ successfully!"
                        NetSimMessageBox.Show(Me, msg, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
                    End If
                Else
                    NetSimMessageBox.Show(Me, "NetSim encountered an error saving the network.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        ElseIf ActiveComponent = ActiveComponentType.Labs Then
        Dim lvDialog As New Forms.SaveFileDialog

        lvDialog.Title = "Save As"
        lvDialog.Filter = "Lab Files (*.lab)|*.lab"
            lvDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
            If lvDialog.ShowDialog() = Forms.DialogResult.OK Then

                ' mCurrentLabFilePath is replaced before writing, so later plain Saves target the
                ' new file.
                mCurrentLabFilePath = lvDialog.FileName
                If SaveLabToFile(mCurrentLabFilePath) Then
                    AddSavedLab(New SavedFileItem(mCurrentLabFilePath,
                                                  Path.GetFileNameWithoutExtension(mCurrentLabFilePath), mCurrentLabID))
                    If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                        Dim msg = "Lab saved to """ & mCurrentLabFilePath & """ successfully!"
                        NetSimMessageBox.Show(Me, msg, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
                    End If
                Else
                    NetSimMessageBox.Show(Me, "NetSim encountered an error saving your lab.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        End If
    End Sub

    Private Sub SaveAsCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Enabled in the designer even with no topology selected; in that case the Executed
        ' handler returns at once.
        e.CanExecute = (ActiveComponent = ActiveComponentType.Labs And mIsLabLoaded) Or (ActiveComponent = ActiveComponentType.NetworkDesigner) Or (ActiveComponent = ActiveComponentType.Labs And mTopologyIsRunning)
    End Sub

    Private Sub SaveAllCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' Topologies without a file path open one dialog each, in the order of
        ' NetDesigner.Topologies. The read-only topology is included whenever a topology runs,
        ' even without changes. The lab comes last and only when it is loaded with unsaved
        ' changes, so its result is not checked.
        For Each topo In NetDesigner.Topologies
            'Cancel during the save process stops the other topologies and the lab from saving
            If (topo.HasChanges OrElse (topo.IsReadOnly AndAlso mTopologyIsRunning)) AndAlso SaveTopologyExecuted(topo) = MessageBoxResult.Cancel Then
                Return
            End If
        Next
        If mIsLabLoaded And mIsUnsavedChanges Then
            SaveLabExecuted()
        End If
    End Sub

    Private Sub SaveAllCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Uses the designer-wide HasChanges rather than that of the selected topology, but still
        ' needs a topology to be selected.
        e.CanExecute = (mIsUnsavedChanges And mIsLabLoaded) OrElse (NetDesigner IsNot Nothing AndAlso
                                                                    NetDesigner.SelectedTopology IsNot Nothing AndAlso NetDesigner.HasChanges) OrElse (mIsUnsavedChanges And mTopologyIsRunning)
    End Sub

    Private Sub OpenCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' One dialog offers both file kinds, and the loader is chosen from the extension of the
        ' picked file alone.
        Dim lvOpenDialog As New Forms.OpenFileDialog
        lvOpenDialog.Title = "Open File"
        lvOpenDialog.Filter = "NetSim Files (*.lab, *.bsn)|*.lab;*.bsn"
        lvOpenDialog.InitialDirectory = Common.MyUserSettings().LabFilePath

        If lvOpenDialog.ShowDialog = Forms.DialogResult.OK Then
            Dim lvExtension = Path.GetExtension(lvOpenDialog.FileName)
            ' A ".lab" extension in any letter case picks the lab loader; every other file is
            ' opened as a network.
            If String.Equals(lvExtension, ".lab", StringComparison.OrdinalIgnoreCase) Then
                If Not LoadLabFromFile(lvOpenDialog.FileName) Then
                    NetSimMessageBox.Show(Me, "NetSim encountered an error opening the lab.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            Else
                If Not LoadTopologyFromFile(lvOpenDialog.FileName) Then
                    NetSimMessageBox.Show(Me, "NetSim encountered an error opening the network.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        End If
    End Sub

    Private Sub OpenCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True 'Always can Execute this
    End Sub

    Private Sub GradeCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Me.GradeLab()
    End Sub

    Private Sub GradeCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Grading needs all four: grading enabled in user settings, a loaded lab, no running
        ' topology, and the Labs view.
        e.CanExecute = Common.MyUserSettings().GradingEnabled AndAlso (mIsLabLoaded And Not mTopologyIsRunning) AndAlso ActiveComponent = ActiveComponentType.Labs
    End Sub

    Private Sub LoadCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' The lab is chosen from mSelectedLabToLoad together with whichever data context
        ' GetActiveDataContext returns.
        LoadLabFromSelected(GetActiveDataContext())
    End Sub

    Private Sub LoadCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Guid.Empty means no lab is selected, so Load stays disabled until one is.
        e.CanExecute = (mSelectedLabToLoad <> Guid.Empty)
    End Sub

    Private Sub PackageCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)

    End Sub

    Private Sub PackageCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub


    Private Sub SearchCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
    End Sub

    Private Sub SearchCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (ActiveComponent = ActiveComponentType.Labs)
    End Sub

#End Region

    Private Sub NetMap_ConfigureDevice(deviceID As Integer) Handles NetMap.ConfigureDeviceClicked
        ' NetMap device numbers are 1-based and ConfigureDevice takes a 0-based index, e.g. device 3
        ' becomes 2.
        ConfigureDevice(deviceID - 1)
    End Sub


    ''' <summary>
    ''' The external map can be opened for a loaded lab or for a running topology.
    ''' </summary>
    Private Sub LaunchExternalNetMapViewerCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded Or mTopologyIsRunning
    End Sub

    ''' <summary>
    ''' Opens the external viewer only once; while mNetMapViewer is set, later invocations do
    ''' nothing. A loaded lab wins over a running topology. Otherwise the first read-only topology
    ''' in the designer is turned into a Sim from its file path, and only that one is shown.
    ''' </summary>
    Private Sub LaunchExternalNetMapViewerCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If mNetMapViewer Is Nothing Then
            mNetMapViewer = New ExternalNetMapViewer

            If mIsLabLoaded Then
                mNetMapViewer.Show(mCurrentLab.Topology.Data)
            ElseIf mTopologyIsRunning Then
                For Each topo In NetDesigner.Topologies
                    If topo.IsReadOnly Then
                        Dim lvSim = GetSimFromTopology(topo, topo.TopologyFilePath)
                        mNetMapViewer.Show(lvSim.Topology.Data)
                        Exit For
                    End If
                Next
            End If

            'Hide NetMap Tab
            If LabView.SelectedIndex <> 0 Then
                LabView.SelectedIndex = 0
            End If
            HideLabViewTab(LabViewTab.NetMap)
        End If

    End Sub

    ''' <summary>
    ''' The LabViewTab value is used directly as an index into LabView.Items, so the enum order must
    ''' match the tab order. When hiding leaves no visible tab, rows 0 and 1 shrink to zero and row
    ''' 2 takes the whole height.
    ''' </summary>
    Private Sub HideLabViewTab(pTabToHide As LabViewTab)
        Dim lvItem As TabItem = LabView.Items(pTabToHide)
        If lvItem.Visibility <> Visibility.Collapsed Then lvItem.Visibility = Visibility.Collapsed

        Dim lvVisibleCount = 0
        For Each item As TabItem In LabView.Items
            If item.Visibility = Visibility.Visible Then
                lvVisibleCount += 1
            End If
        Next
        If lvVisibleCount = 0 Then
            LabGrid.RowDefinitions(0).Height = New GridLength(0)
            LabGrid.RowDefinitions(1).Height = New GridLength(0)
            LabGrid.RowDefinitions(2).Height = New GridLength(1, GridUnitType.Star)
        End If
    End Sub

    ''' <summary>
    ''' Counts the visible tabs before showing the requested one, because counting afterwards could
    ''' never find zero. When none were visible, the split layout set aside by HideLabViewTab is
    ''' restored: rows 0 and 2 share the free space half and half around an 18-unit row 1.
    ''' </summary>
    Private Sub UnHideLabViewTab(pTabToUnide As LabViewTab)
        Dim lvVisibleCount = 0

        For Each item As TabItem In LabView.Items
            If item.Visibility = Visibility.Visible Then
                lvVisibleCount += 1
            End If
        Next

        If lvVisibleCount = 0 Then
            LabGrid.RowDefinitions(0).Height = New GridLength(0.5, GridUnitType.Star)
            LabGrid.RowDefinitions(1).Height = New GridLength(18)
            LabGrid.RowDefinitions(2).Height = New GridLength(0.5, GridUnitType.Star)
        End If
        Dim lvItem As TabItem = LabView.Items(pTabToUnide)
        If lvItem.Visibility <> Visibility.Visible Then lvItem.Visibility = Visibility.Visible
    End Sub
#End Region
#End Region
End Class
