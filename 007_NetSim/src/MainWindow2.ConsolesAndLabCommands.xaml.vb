' Connects the per-device console tabs to the simulation engine and handles the window's file,
' grading, load and map commands. The engine calls AddConsole once per device to create a hidden
' tab, and later fetches that tab's text boxes through GetTextIn and GetTextOut, which hop onto
' the UI thread when needed. Keystrokes come back through TextInReceived, which forwards them to
' the engine and, while recording is on, hands each entered line to CommandExecuted for the
' recorder. Save, Save As, Save All and Open send work either to lab (.lab) or network (.bsn)
' files based on ActiveComponent and mTopologyIsRunning. The CanExecute handlers read the same
' flags to enable or disable each command.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports NetSim.AutomatedRegressionTester
Imports NetSim.AutomatedRegressionTester.View
Imports NetSim.AutomatedRegressionTester.ViewModel
Imports NetSim.Common.ExtensionMethods

Partial Public Class MainWindow2
    Inherits System.Windows.Window
    Implements INotifyPropertyChanged
    Implements IConsoleEventHandler
    Implements nsEngine.IUIDeviceHandler
    Implements NetSim.Activation.UI.Model.IConfigureProxyHandler

#Region "Variables"
    ''' <summary>
    ''' Lab data currently open; the external map viewer draws its Topology.Data when a lab is
    ''' loaded.
    ''' </summary>
    Private mCurrentLab As Data.Sim
    ''' <summary>
    ''' Set on every keystroke forwarded to a device console; the Save, Save All and Save As
    ''' handlers read it.
    ''' </summary>
    Private mIsUnsavedChanges As Boolean
    Private mSelectedLabToLoad As Guid

    ''' <summary>
    ''' Empty or Nothing means the lab has no file yet, so Save falls back to a file dialog instead
    ''' of writing silently.
    ''' </summary>
    Private mCurrentLabFilePath As String

    ''' <summary>
    ''' Both are replaced by each LaunchLabRecorder call; CommandExecuted records only while
    ''' Recorder is set and RecorderActive is True.
    ''' </summary>
    Private Recorder As RecordScriptViewModel
    Private RecorderWindow As RecordScriptView
#End Region

    Friend WithEvents LabView As System.Windows.Controls.TabControl

    Friend WithEvents DevicesList As System.Windows.Controls.ComboBox

    ''' <summary>
    ''' One TabItem per device, stored at position device index minus one, so lookups elsewhere
    ''' subtract 1 from the 1-based index.
    ''' </summary>
    Friend WithEvents Consoles As System.Windows.Controls.TabControl

    ''' <summary>
    ''' Builds a new lab pack, section and lab in the custom data store from the wizard's answers,
    ''' then refreshes the custom tree.
    ''' </summary>
    Private Sub Compiler_LaunchWizardClicked()
        Dim wizard As New LabCompilerWizard
        wizard.Owner = Me
        If (wizard.ShowDialog()) Then
            'Create a new lab pack
            Dim newLabPack = mCustomDM.GetNewLabPackForProduct(Data.DataManagement.GetCustomRootSku())
            newLabPack.Name = wizard.LabPackTitle
            ' Saved before the section is created so the pack's ID is ready for
            ' GetNewSectionForLabPack.
            mCustomDM.Save()

            'Create a new section in the labPack
            Dim newSection = mCustomDM.GetNewSectionForLabPack(newLabPack.ID)
            newSection.Name = wizard.SectionTitle
            ' Same reason: the section must be saved before its ID is handed to
            ' GetNewLabForSection.
            mCustomDM.Save()

            ' Create new lab in the section, 
            ' populate with the needed information gathered from wizard
            Dim newLab = mCustomDM.GetNewLabForSection(newSection.ID)
            mCustomDM.Save()    'Save to get the IDs to work
            newLab.Name = wizard.LabTitle
            newLab.Description = wizard.LabDescription
            newLab.LabText = mCustomDM.GetNewFileForLab(newLab.ID, Common.ReturnNewFile(wizard.LabGuidePath, Data.FileType.LabText))

            Dim completedSim As Data.Sim = Nothing
            ' FromFile fills completedSim through its first argument, so the Nothing assigned
            ' above is replaced by the loaded sim.
            Data.Sim.FromFile(completedSim, wizard.CompletedTopologyPath)

            newLab.Topology = mCustomDM.GetNewFileForLab(newLab.ID, completedSim.Topology)

            ' Completed configurations are attached only when the completed sim has an Nwc; its
            ' router files are retyped so they are stored as completed-solution files.
            If (completedSim.Nwc IsNot Nothing) Then
                Dim completedSolutionNWC = mCustomDM.GetNewFileForLab(newLab.ID, completedSim.Nwc)
                completedSolutionNWC.Type = Data.FileType.CompletedNwc
                Dim completedSolutionRTRs = CType(mCustomDM.GetNewFileCollectionForLab(newLab.ID, completedSim.Rtrs), List(Of Data.LabFile))
                For Each rtr As Data.LabFile In completedSolutionRTRs
                    rtr.Type = Data.FileType.CompletedRtr
                Next
                newLab.SetCompletedNetworkConfigurations(completedSolutionNWC, completedSolutionRTRs)
            End If

            ' The loading topology is optional; with an empty path the lab keeps only the
            ' completed configurations. Its files keep the type GetNewFileForLab gives them and
            ' are not retyped.
            If (wizard.LoadingTopologyPath.Length > 0) Then
                completedSim = Nothing
                Data.Sim.FromFile(completedSim, wizard.LoadingTopologyPath)
                If (completedSim.Nwc IsNot Nothing) Then
                    newLab.SetLoadingNetworkConfigurations(mCustomDM.GetNewFileForLab(newLab.ID, completedSim.Nwc), mCustomDM.GetNewFileCollectionForLab(newLab.ID, completedSim.Rtrs))
                End If
            End If

            ' Final save commits the name, description, guide and configuration files assigned
            ' after the earlier saves.
            mCustomDM.Save()
            RefreshCustomTreeDataContext("")
        End If
    End Sub


    ''' <summary>
    ''' Opens a non-modal recorder window whose view model is built for the given ID; any earlier
    ''' recorder reference is dropped.
    ''' </summary>
    Public Sub LaunchLabRecorder(ByVal id As Guid)
        Recorder = New RecordScriptViewModel(id)
        RecorderWindow = New RecordScriptView()
        RecorderWindow.DataContext = Recorder
        RecorderWindow.Show()
    End Sub

    ''' <summary>
    ''' Turns the line just entered on console pIndex (1-based) into a recorder command. Example:
    ''' with prompt "R1#", the text "R1#do show ip route" loses the prompt, then the "do " prefix,
    ''' leaving "show ip route", which becomes a ShowCommand with argument "ip route".
    ''' </summary>
    Public Sub CommandExecuted(ByVal pIndex As Integer) Implements IConsoleEventHandler.Executed
        If (RecorderActive AndAlso Recorder IsNot Nothing) Then
            Dim deviceConsole As Console = CType(CType(Me.Consoles.Items(pIndex - 1), System.Windows.Controls.TabItem).Content, Console)
            Dim commandLine As String = deviceConsole.TextIn.Text
            Dim prompt As String = mEngine.GetPromptForDevice(pIndex)
            ' At a password prompt the visible text is only the prompt, so the password comes from
            ' the engine instead.
            If commandLine.StartsWith("Password:") Then
                commandLine = mEngine.GetPasswordEntered(pIndex)
            ElseIf (commandLine.StartsWith(prompt)) Then
                commandLine = commandLine.Substring(prompt.Length)
            End If
            If commandLine.StartsWith("do ", StringComparison.OrdinalIgnoreCase) Then
                commandLine = commandLine.Substring(3)
            End If

            Dim myCommand As BaseCommand
            If commandLine.StartsWith("show", StringComparison.OrdinalIgnoreCase) Then
                ' Math.Min keeps a bare "show" (length 4) from throwing: Substring(4) yields an
                ' empty argument instead of Substring(5) failing.
                myCommand = New ShowCommand(pIndex, commandLine.Substring(Math.Min(5, commandLine.Length)))
            ElseIf commandLine.StartsWith("ping", StringComparison.OrdinalIgnoreCase) Then
                myCommand = New PingCommand(pIndex, commandLine.Substring(Math.Min(5, commandLine.Length)))
            Else
                ' Anything that is not show or ping is recorded as the whole line.
                myCommand = New SimpleCommand(pIndex, commandLine)
            End If

            Recorder.AddNewCommand(myCommand, True)


        End If
    End Sub

    Public Sub PasteConfig(ByVal pIndex As Integer, ByVal pText As String) Implements IConsoleEventHandler.PasteConfig
        Me.PasteConfiguration(pIndex, pText)
    End Sub

    ''' <summary>
    ''' Decides for each key on console pIndex whether it goes to the device or is left for window
    ''' shortcuts. Nothing happens at all while mEngine is Nothing, and the event stays unhandled.
    ''' </summary>
    Public Sub TextInReceived(ByVal pIndex As Integer, ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Implements IConsoleEventHandler.TextInReceived

        Dim tFlag As Boolean
        If mEngine IsNot Nothing Then
            If (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) Then
                If e.Key = Key.F11 Then
                    ' Ctrl+F11 switches recording on; the key itself is not sent to the device,
                    ' since tFlag stays False but is then re-set below only for other keys.
                    RecorderActive = True
                ElseIf e.Key = Key.N Then
                    'process as normal keystroke
                Else
                    ' Other Ctrl combinations are kept from the device only when the window has a
                    ' KeyBinding for that key, so the window's command can run.
                    tFlag = IsInputBinding(e.Key)
                End If
            ElseIf (e.Key = Key.F1 OrElse e.Key = Key.F2 OrElse e.Key = Key.F3 OrElse e.Key = Key.F4 OrElse e.Key = Key.F5 OrElse e.Key = Key.F6 OrElse
                    e.Key = Key.F7 OrElse e.Key = Key.F8 OrElse e.Key = Key.F9 OrElse e.Key = Key.F10) Then
                ' F1 to F10 without Ctrl are never sent to the device.
                tFlag = True
            End If

            If Not tFlag Then
                'Open loop recording.
                If RecorderActive AndAlso e.Key = Key.Enter Then
                    ' Runs before DeviceKeyPress so the recorder reads the input line as it stands
                    ' before the engine receives the Enter.
                    CommandExecuted(pIndex)
                End If
                mEngine.DeviceKeyPress(pIndex, Common.GetAscii(e))

                ' Marked handled so the text box does not also process the key; the engine alone
                ' drives console text.
                e.Handled = True
                mIsUnsavedChanges = True
            ElseIf e.Key = Key.Tab And (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) Then
                ' IE 6 and firefox handle control+tab as "next tab". ORE then handles asks the next tab to select the next tab within it, causing strange behavior.
                ' the following code block handles this gracefully.
                Dim visibleTabs As New List(Of Integer)
                ' Reached only when Ctrl+Tab matched a window input binding, because otherwise
                ' tFlag is False and the key went to the device above. Only the count of visible
                ' tabs is used.
                For Each tab As TabItem In Me.Consoles.Items
                    If tab.Visibility = Windows.Visibility.Visible Then
                        Dim c As Console = CType(tab.Content, Console)
                        visibleTabs.Add(c.DeviceIndex - 1)
                    End If
                Next
                If visibleTabs.Count = 1 Then
                    ' If there is only one visible tab, then any CTL+TAB event should be handled. 
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches on the key alone; modifiers on the binding are not compared, so a Ctrl+S binding
    ''' also matches S pressed with another modifier.
    ''' </summary>
    Private Function IsInputBinding(ByVal pKey As Key) As Boolean
        For Each bind As KeyBinding In Me.InputBindings
            If bind.Key = pKey Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Called by the engine, possibly off the UI thread; in that case Dispatcher.Invoke re-enters
    ''' this method synchronously on the UI thread. Devices must be added in ascending order from 1,
    ''' since the tab for device n is found later at position n minus 1.
    ''' </summary>
    Private Sub AddConsole(pDeviceIndex As Integer, pDeviceName As String) Implements nsEngine.IUIDeviceHandler.AddConsole
        If Dispatcher.Thread.ManagedThreadId = Thread.CurrentThread.ManagedThreadId Then
            Dim deviceConsole As New Console
            deviceConsole.DeviceIndex = pDeviceIndex
            deviceConsole.Callback = Me
            Dim tabName = New TextBlock() With {.Text = pDeviceName}
            ' New tabs start collapsed; other code decides when a device's console is shown.
            Dim consoleTab As New TabItem With {.Header = tabName, .Content = deviceConsole, .Visibility = Windows.Visibility.Collapsed}
            consoleTab.DataContext = Me
            Consoles.Items.Add(consoleTab) 'We are 1 based, not zero based.
            ' Produces entries such as "R1 [Device #1]" in the device list.
            DevicesList.Items.Add(pDeviceName & " [Device #" & pDeviceIndex & "]")
        Else
            Dispatcher.Invoke(New Action(Of Integer, String)(AddressOf AddConsole), New Object() {pDeviceIndex, pDeviceName})
        End If
    End Sub

    ''' <summary>
    ''' One signature shared by GetTextIn and GetTextOut so either can be sent through
    ''' Dispatcher.Invoke.
    ''' </summary>
    Private Delegate Function TestGetTextout(pDeviceIndex As Integer) As nsEngine.ThreadSafeTextbox

    ''' <summary>
    ''' Returns the console's input box for a 1-based device index, marshalling to the UI thread the
    ''' same way AddConsole does; Invoke's Object result is cast back to the engine's textbox type.
    ''' </summary>
    Public Function GetTextIn(pDeviceIndex As Integer) As nsEngine.ThreadSafeTextbox Implements nsEngine.IUIDeviceHandler.GetTextIn
        If Dispatcher.Thread.ManagedThreadId = Thread.CurrentThread.ManagedThreadId Then
            Dim deviceConsole As Console = CType(CType(Me.Consoles.Items(pDeviceIndex - 1), TabItem).Content, Console)
            Return CType(deviceConsole.TextIn, nsEngine.ThreadSafeTextbox)
        Else
            Return CType(Dispatcher.Invoke(New TestGetTextout(AddressOf GetTextIn), New Object() {pDeviceIndex}), nsEngine.ThreadSafeTextbox)
        End If
    End Function


    Public Function GetTextOut(pDeviceIndex As Integer) As nsEngine.ThreadSafeTextbox Implements nsEngine.IUIDeviceHandler.GetTextOut
        If Dispatcher.Thread.ManagedThreadId = Thread.CurrentThread.ManagedThreadId Then
            Dim deviceConsole As Console = CType(CType(Me.Consoles.Items(pDeviceIndex - 1), TabItem).Content, Console)
            Return CType(deviceConsole.TextOut, nsEngine.ThreadSafeTextbox)
        Else
            Return CType(Dispatcher.Invoke(New TestGetTextout(AddressOf GetTextOut), New Object() {pDeviceIndex}), nsEngine.ThreadSafeTextbox)
        End If
    End Function
    ''' <summary>
    ''' CanExecute handlers here read plain fields that raise no change notification, so WPF must be
    ''' told to re-query them.
    ''' </summary>
    Private Sub ForceCanExecuteReevaluation()
        CommandManager.InvalidateRequerySuggested()
    End Sub

    ''' <summary>
    ''' Saves the current lab, asking for a path only when none is known. Yes is returned only after
    ''' the success message is shown; callers such as SaveAllCommand_Executed act only on Cancel.
    ''' </summary>
    Private Function SaveLabExecuted() As MessageBoxResult

        If String.IsNullOrEmpty(mCurrentLabFilePath) Then
            'User hasn't saved this lab before, it is not in the documents folder, launch dialog
            Dim saveDialog As New System.Windows.Forms.SaveFileDialog
            saveDialog.Title = "Save"
            saveDialog.Filter = "Lab Files (*.lab)|*.lab"
            saveDialog.InitialDirectory = Common.MyUserSettings().LabFilePath


            If saveDialog.ShowDialog <> Forms.DialogResult.OK Then
                ' Cancelling leaves mCurrentLabFilePath empty, so the next Save prompts again.
                Return MessageBoxResult.Cancel
            Else
                ' The path is kept even if the write below fails, so later saves go to it without
                ' asking.
                mCurrentLabFilePath = saveDialog.FileName
            End If
        End If

        Try
            If SaveLabToFile(mCurrentLabFilePath) Then
                ' The recent list shows the bare file name, e.g. "C:\Labs\ospf.lab" appears as
                ' "ospf".
                AddSavedLab(New SavedFileItem(mCurrentLabFilePath, Path.GetFileNameWithoutExtension(mCurrentLabFilePath), mCurrentLabID))
                If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                    Dim message As String = "Lab saved to """ & mCurrentLabFilePath & """ successfully!"
                    ' The SettingHook ties the dialog's check box to DontNotifyLabSavePath, which
                    ' also silences the network-save messages.
                    NetSimMessageBox.Show(Me, message, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
                    Return MessageBoxResult.Yes
                End If
            Else
                NetSimMessageBox.Show(Me, "NetSim encountered an error saving your lab.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Catch ex As DirectoryNotFoundException
            NetSimMessageBox.Show(Me, "NetSim could not find the directory specified.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
        Catch ex As Exception
            NetSimMessageBox.Show(Me, "NetSim encountered an error saving your lab: " & vbCrLf & ex.ToString, "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Network counterpart of SaveLabExecuted; the save uses pTopology.TopologyFilePath, not the
    ''' dialog's file name, so UpdateHeader must run first when a dialog was shown.
    ''' </summary>
    Private Function SaveTopologyExecuted(ByRef pTopology As Selnero.NetworkDesigner.TopologyManagement.Topology) As MessageBoxResult

        If String.IsNullOrEmpty(pTopology.TopologyFilePath) Then
            'User hasn't saved this lab before, it is not in the documents folder, launch dialog
            Dim saveDialog As New System.Windows.Forms.SaveFileDialog
            saveDialog.Title = "Save"
            saveDialog.Filter = "Network (*.bsn)|*.bsn"
            saveDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
            saveDialog.FileName = pTopology.TopologyName

            If saveDialog.ShowDialog <> Forms.DialogResult.OK Then
                Return MessageBoxResult.Cancel
            Else
                pTopology.UpdateHeader(saveDialog.FileName)
            End If
        End If

        Try
            If SaveTopologyToFile(pTopology, pTopology.TopologyFilePath) Then
                ' Network entries carry Guid.Empty where lab entries carry the lab ID.
                AddSavedTopology(New SavedFileItem(pTopology.TopologyFilePath, Path.GetFileNameWithoutExtension(pTopology.TopologyFilePath), Guid.Empty))
                If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                    Dim message As String = "Network saved to """ & pTopology.TopologyFilePath & """ successfully!"
                    NetSimMessageBox.Show(Me, message, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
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

    Private Function SaveCommandExecuted() As MessageBoxResult
        ' AndAlso binds tighter than OrElse, so this reads NetworkDesigner OrElse (Labs AndAlso
        ' running): a running topology in the lab view is saved as a network, not as a lab.
        If Me.ActiveComponent = ActiveComponentType.NetworkDesigner OrElse Me.ActiveComponent = ActiveComponentType.Labs AndAlso mTopologyIsRunning Then
            Return SaveTopologyExecuted(Me.NetDesigner.SelectedTopology)
        ElseIf Me.ActiveComponent = ActiveComponentType.Labs Then
            Return SaveLabExecuted()
        End If
        ' No is returned when neither view applies, and nothing is saved.
        Return MessageBoxResult.No
    End Function

    Private Sub SaveCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        SaveCommandExecuted()
    End Sub

    Private Sub SaveCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' And binds tighter than Or, giving three cases: a loaded lab with unsaved changes in the
        ' lab view; a changed selected topology in the designer; or a running topology with
        ' unsaved console changes or a changed selected topology.
        e.CanExecute = (Me.ActiveComponent = ActiveComponentType.Labs And mIsLabLoaded And mIsUnsavedChanges) _
            Or (Me.ActiveComponent = ActiveComponentType.NetworkDesigner) And ((Me.NetDesigner IsNot Nothing) AndAlso (Me.NetDesigner.SelectedTopology IsNot Nothing) AndAlso Me.NetDesigner.SelectedTopology.HasChanges) _
            Or (mTopologyIsRunning AndAlso (mIsUnsavedChanges OrElse ((Me.NetDesigner IsNot Nothing) AndAlso (Me.NetDesigner.SelectedTopology IsNot Nothing) AndAlso Me.NetDesigner.SelectedTopology.HasChanges)))
    End Sub

    Private Sub SaveAsCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        ' Same routing as SaveCommandExecuted, but the dialog is always shown, even when a path
        ' already exists.
        If (Me.ActiveComponent = ActiveComponentType.NetworkDesigner) Or (Me.ActiveComponent = ActiveComponentType.Labs AndAlso mTopologyIsRunning) Then
            If Me.NetDesigner Is Nothing OrElse Me.NetDesigner.SelectedTopology Is Nothing Then
                Return
            End If
            Dim saveDialog As New System.Windows.Forms.SaveFileDialog
            saveDialog.Title = "Save As"
            saveDialog.Filter = "Network (*.bsn)|*.bsn"
            saveDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
            saveDialog.FileName = NetDesigner.SelectedTopology.TopologyName

            If saveDialog.ShowDialog = Forms.DialogResult.OK Then
                ' The header is renamed before writing, so the topology keeps the new name and
                ' path even if the write fails.
                NetDesigner.SelectedTopology.UpdateHeader(saveDialog.FileName)

                If (SaveTopologyToFile(NetDesigner.SelectedTopology, saveDialog.FileName)) Then
                    AddSavedTopology(New SavedFileItem(saveDialog.FileName, Path.GetFileNameWithoutExtension(saveDialog.FileName), Guid.Empty))
                    If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                        Dim message As String = "Network saved to """ & saveDialog.FileName & """ successfully!"
                        NetSimMessageBox.Show(Me, message, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
                    End If
                Else
                    NetSimMessageBox.Show(Me, "NetSim encountered an error saving the network.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        ElseIf Me.ActiveComponent = ActiveComponentType.Labs Then

            Dim saveDialog As New System.Windows.Forms.SaveFileDialog
            saveDialog.Title = "Save As"
            saveDialog.Filter = "Lab Files (*.lab)|*.lab"
            saveDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
            If saveDialog.ShowDialog = Forms.DialogResult.OK Then
                ' As in Save, the new path becomes the lab's path before the write is attempted.
                mCurrentLabFilePath = saveDialog.FileName
                If SaveLabToFile(mCurrentLabFilePath) Then
                    AddSavedLab(New SavedFileItem(mCurrentLabFilePath, Path.GetFileNameWithoutExtension(mCurrentLabFilePath), mCurrentLabID))
                    If Not Common.MyUserSettings().DontNotifyLabSavePath Then
                        Dim message As String = "Lab saved to """ & mCurrentLabFilePath & """ successfully!"
                        NetSimMessageBox.Show(Me, message, "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None, New SettingHook(Of Boolean)("DontNotifyLabSavePath"), "Don't show me this message again.")
                    End If
                Else
                    NetSimMessageBox.Show(Me, "NetSim encountered an error saving your lab.", "Error Saving", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        End If
    End Sub

    Private Sub SaveAsCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' In the designer the command is always enabled; the Executed handler returns early when
        ' no topology is selected.
        e.CanExecute = (Me.ActiveComponent = ActiveComponentType.Labs And mIsLabLoaded) Or (Me.ActiveComponent = ActiveComponentType.NetworkDesigner) Or ((Me.ActiveComponent = ActiveComponentType.Labs) And mTopologyIsRunning)
    End Sub

    ''' <summary>
    ''' Saves every changed open network, plus read-only ones while a topology is running, then the
    ''' lab. Cancelling any save dialog stops the loop and also skips the lab save.
    ''' </summary>
    Private Sub SaveAllCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        For Each openTopology In Me.NetDesigner.Topologies
            If (openTopology.HasChanges) OrElse openTopology.IsReadOnly AndAlso mTopologyIsRunning Then
                If SaveTopologyExecuted(openTopology) = MessageBoxResult.Cancel Then
                    Return
                End If
            End If
        Next

        If (mIsLabLoaded And mIsUnsavedChanges) Then
            SaveLabExecuted()
        End If
    End Sub

    Private Sub SaveAllCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' Unlike Save, this checks NetDesigner.HasChanges rather than the selected topology, so
        ' changes in any open network enable it.
        e.CanExecute = (mIsUnsavedChanges And mIsLabLoaded) OrElse (Me.NetDesigner IsNot Nothing AndAlso Me.NetDesigner.SelectedTopology IsNot Nothing AndAlso Me.NetDesigner.HasChanges) OrElse (mIsUnsavedChanges And mTopologyIsRunning)
    End Sub

    Private Sub OpenCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim openDialog As New System.Windows.Forms.OpenFileDialog
        openDialog.Title = "Open File"
        openDialog.Filter = "NetSim Files (*.lab, *.bsn)|*.lab;*.bsn"
        openDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
        ' Load failures are reported through the Boolean results below, not by exceptions.
        If openDialog.ShowDialog = Forms.DialogResult.OK Then
            ' The comparison ignores case; any other extension goes to the network loader.
            If String.Equals(Path.GetExtension(openDialog.FileName), ".lab", StringComparison.OrdinalIgnoreCase) Then
                If Not LoadLabFromFile(openDialog.FileName) Then
                    NetSimMessageBox.Show(Me, "NetSim encountered an error opening the lab.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            Else
                If Not LoadTopologyFromFile(openDialog.FileName) Then
                    NetSimMessageBox.Show(Me, "NetSim encountered an error opening the network.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        End If
    End Sub

    Private Sub OpenCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    Private Sub GradeCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        GradeLab()
    End Sub

    Private Sub GradeCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' Grading needs the setting enabled, a loaded lab, no running topology and the lab view
        ' active.
        e.CanExecute = Common.MyUserSettings().GradingEnabled AndAlso (mIsLabLoaded And Not mTopologyIsRunning) AndAlso Me.ActiveComponent = ActiveComponentType.Labs
    End Sub

    Private Sub LoadCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        LoadLabFromSelected(GetActiveDataContext)
    End Sub

    Private Sub LoadCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mSelectedLabToLoad <> Guid.Empty
    End Sub

    Private Sub PackageCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

    End Sub

    Private Sub PackageCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub

    Private Sub SearchCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

    End Sub

    Private Sub SearchCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = Me.ActiveComponent = ActiveComponentType.Labs
    End Sub

    ''' <summary>
    ''' The map reports 1-based device IDs while ConfigureDevice takes a 0-based index, e.g. device
    ''' 3 becomes index 2.
    ''' </summary>
    Private Sub NetMap_ConfigureDevice(deviceID As Integer)
        ConfigureDevice(deviceID - 1)
    End Sub

    ''' <summary>
    ''' True while a designer topology is being simulated; several CanExecute handlers and the save
    ''' routing read it.
    ''' </summary>
    Private mTopologyIsRunning As Boolean

    Private Sub LaunchExternalNetMapViewerCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded Or mTopologyIsRunning
    End Sub

    ''' <summary>
    ''' Does nothing while a viewer already exists. A loaded lab takes priority; otherwise Show is
    ''' called once for each read-only open topology, each converted to sim data first.
    ''' </summary>
    Private Sub LaunchExternalNetMapViewerCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If (mNetMapViewer Is Nothing) Then
            mNetMapViewer = New ExternalNetMapViewer
            If (mIsLabLoaded) Then
                mNetMapViewer.Show(mCurrentLab.Topology.Data)
            Else
                If (mTopologyIsRunning) Then
                    For Each runningTopology In NetDesigner.Topologies
                        If (runningTopology.IsReadOnly) Then
                            Dim simData = GetSimFromTopology(runningTopology, runningTopology.TopologyFilePath)
                            mNetMapViewer.Show(simData.Topology.Data)
                        End If
                    Next
                End If
            End If

            ' Selection moves to the first tab before the NetMap tab is collapsed.
            If (Me.LabView.SelectedIndex <> 0) Then
                Me.LabView.SelectedIndex = 0
            End If
            HideLabViewTab(LabViewTab.NetMap)
        End If
    End Sub

    ''' <summary>
    ''' The enum value is used directly as a position in LabView.Items, so its values must match the
    ''' tab order.
    ''' </summary>
    Private Sub HideLabViewTab(pTabToHide As LabViewTab)
        Dim tab = CType(Me.LabView.Items(pTabToHide), TabItem)

        If (tab.Visibility <> Visibility.Collapsed) Then
            tab.Visibility = Visibility.Collapsed
        End If

        'Now find visible tabs
        Dim visibleTabCount = 0
        ' The count includes the tab just collapsed, so it reflects the state after hiding.
        For Each item As TabItem In Me.LabView.Items
            If (item.Visibility = Visibility.Visible) Then
                visibleTabCount += 1
            End If
        Next

        If (visibleTabCount = 0) Then
            'Hide Tabs, Grid Splitter, and Topology
            Me.LabGrid.RowDefinitions(0).Height = New GridLength(0D)
            Me.LabGrid.RowDefinitions(1).Height = New GridLength(0D)
            ' Star sizing hands all remaining height to the third row once the other two are zero.
            Me.LabGrid.RowDefinitions(2).Height = New GridLength(1D, GridUnitType.Star)
        End If

    End Sub

End Class
