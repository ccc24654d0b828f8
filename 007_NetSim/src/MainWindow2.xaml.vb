' Code-behind logic for the main window that loads, saves and switches between labs and
' topologies, and keeps the recent and saved lists that feed the start page and ribbon menus.
' Start-page buttons, ribbon menu items and list clicks all end in LoadLabFromSelected (a lab from
' a database), LoadLabFromFile (a saved lab file) or LoadTopologyFromFile (a designer tab). Both
' lab loaders run LoadLab to rebuild the engine and consoles, then load the topology map, the lab
' guide and the current-lab fields. SaveLabToFile reads those fields back. The unsaved-changes
' flag, the running-topology flag and the current-lab fields are shared across these paths. The
' device list and the console tabs are kept on the same index so that selecting either one
' configures the same device.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Imports NetSim.Data
Imports NetSim.ViewModel

Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.Miscellaneous

Partial Public Class MainWindow2
    Inherits Window

    ''' <summary>
    ''' Linear search of SavedLabs that returns the first entry with the given ID, or Nothing when
    ''' none match; LoadRecentLabItem uses a non-Nothing result to decide whether a saved copy can
    ''' be restored.
    ''' </summary>
    Private Function GetRecentlySavedLabByID(ByVal pID As Guid) As SavedFileItem
        For Each lab In SavedLabs
            If lab.ID = pID Then
                Return lab
            End If
        Next
        Return Nothing
    End Function

    Private Sub Button_Click_1(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' One handler serves the item buttons of three list boxes; the list box that contains the
        ' clicked button decides whether its data item is loaded as a saved lab, a recent lab or a
        ' saved topology.
        Dim lbx = FindAncestor(Of ListBox)(sender)

        If lbx Is SavedLabsList Then
            Dim saved = CType(CType(sender, Button).DataContext, SavedFileItem)
            LoadLabFromFile(saved.FullPath)

        ElseIf lbx Is RecentLabsList Then
            Dim recent = TryCast(CType(sender, Button).DataContext, RecentLabItem)

            If recent IsNot Nothing Then
                LoadRecentLabItem(recent)
            End If
        ElseIf lbx Is SavedTopologiesList Then
            Dim saved = TryCast(CType(sender, Button).DataContext, SavedFileItem)

            If saved IsNot Nothing Then
                LoadTopologyFromFile(saved.FullPath)
            End If
        End If
    End Sub

#Region "Recent and Saved Labs/Topologies Functions"
    Private Sub AddSavedTopology(ByVal pSavedTopology As SavedFileItem)
        ' Each Add method enqueues the item and then raises a change notification for the matching
        ' Is... property, so bindings that depend on whether the list has items are re-read.
        SavedTopologies.Enqueue(pSavedTopology)
        NotifyPropertyChanged("IsSavedTopologies")
    End Sub

    ''' <summary>
    ''' Adds a newly loaded lab from the current database to the list of recently loaded labs.
    ''' </summary>
    ''' <param name="pRecentLab">The lab that was just loaded into NetSim.</param>
    ''' <remarks></remarks>
    Private Sub AddRecentLab(ByVal pRecentLab As RecentLabItem)
        RecentLabs.Enqueue(pRecentLab)
        NotifyPropertyChanged("IsRecentLabs")
    End Sub

    ''' <summary>
    ''' Adds the specified savedlabs to the list of savedlabs
    ''' </summary>
    ''' <param name="pSavedlab"></param>
    ''' <remarks></remarks>
    Private Sub AddSavedLab(ByVal pSavedlab As SavedFileItem)
        SavedLabs.Enqueue(pSavedlab)
        NotifyPropertyChanged("IsSavedLabs")
    End Sub

    Private Sub AddRecentDevice(ByVal pRecentDevice As RecentDevice)
        RecentDevices.Enqueue(pRecentDevice)
        NotifyPropertyChanged("IsRecentDevices")
    End Sub

    ''' <summary>
    ''' Handles when the user clicks on the recently loaded lab in the ribbon.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RecentMIClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim mi = CType(sender, MenuItem)
        ' Matches on the display name shown as the menu header, not on an ID, so if two recent
        ' labs share a name the first one in queue order is loaded.
        For Each lab As RecentLabItem In RecentLabs
            If lab.Name = mi.Header Then
                LoadRecentLabItem(lab)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles when the user clicks on the lab loaded in the ribbon.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SavedMIClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim mi = CType(sender, MenuItem)

        ' As with recent labs, the first saved lab whose name equals the header wins, and its file
        ' path is handed to LoadLabFromFile.
        For Each lab As SavedFileItem In SavedLabs
            If lab.Name = mi.Header Then
                LoadLabFromFile(lab.FullPath)
                Exit For
            End If
        Next
    End Sub

    Private Sub SavedTopologyMIClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)

        ' Topologies are matched by name too; LoadTopologyFromFile then switches to an already
        ' open tab when one has the same path.
        For Each topology As SavedFileItem In SavedTopologies
            If topology.Name = mi.Header Then
                LoadTopologyFromFile(topology.FullPath)
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "Handlers"

#Region "Device and Console Events"
    ''' <summary>
    ''' Handles when a savedLab is clicked on from the Recent Lab
    ''' </summary>
    ''' <param name="pRecentLab"></param>
    ''' <remarks>Will either load the Saved lab if it exists or the last loaded configurations from the current database</remarks>
    Private Sub LoadRecentLabItem(ByVal pRecentLab As RecentLabItem)

        If pRecentLab Is Nothing Then
            Return
        End If

        ' Defaults to False and is set only when a saved copy exists, so a recent lab that has no
        ' saved file is always reloaded fresh from the standard database.
        Dim restore As Boolean

        Dim saved = GetRecentlySavedLabByID(pRecentLab.ID)

        If saved IsNot Nothing Then
            ' A remembered decision from user settings skips the dialog; otherwise the dialog
            ' result is used, and Cancel stops the load before anything changes.
            If Common.MyUserSettings.RememberRestoreLabDecision Then
                restore = Common.MyUserSettings.RestoreLabDecision
            Else
                Dim ans = CType(CInt(RestoreSavedLabDialog.Show()), MessageBoxResult)

                If ans = MessageBoxResult.Cancel Then
                    Return
                Else
                    restore = CBool(ans)
                End If
            End If
        End If

        If restore Then
            LoadLabFromFile(saved.FullPath)
        Else
            ' The fresh-load path goes through the selection fields, because LoadLabFromSelected
            ' reads the ID from mSelectedLabToLoad and later uses the name field for the
            ' recent-lab entry.
            mSelectedLabToLoad = pRecentLab.ID
            mSelectedLabNameToLoad = pRecentLab.Name
            LoadLabFromSelected(mStandardDM)
        End If

    End Sub

#End Region

#Region "Startup Page Event Handlers"

    Private Sub OpenManualButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        'The user manual opens in the Selnero XPS Viewer.
        Dim mXps As New ExternalXpsViewer
        mXps.Show("NetSim User Manual", Common.MyUserManualDirectory, 0)

        Try
            ' Recording that the manual was opened is wrapped in a try block, so a caching failure
            ' is only logged and does not affect the viewer that is already shown.
            Caching.Helpers.OpenedUserGuide(mUser)
        Catch ex As Exception
            Application.Logger.Error("Error cachign open user manual.", ex)
        End Try
    End Sub

    Private Sub GetStartedButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

    Private Sub WatchVideoButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        LaunchExternalDoc(My.Settings.NetSimVideoDemo)
    End Sub

    Private Sub ExitButton2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Close()
    End Sub

    Private Sub DemoButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Uses the same path as picking a lab from the tree: set both selection fields, then load
        ' from the standard database.
        mSelectedLabToLoad = Guid.Parse("f274d4b0-8322-4d79-a974-4b920ca620c1") 'Guid that represents the demo lab.
        mSelectedLabNameToLoad = "Configuration Demo 1"
        LoadLabFromSelected(mStandardDM)
    End Sub

    Private Sub LabButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        SelectComponent(ActiveComponentType.Labs)
        NetSimMessageBox.Show("Double-click on a lab title from the tree on the left to load a lab.", "Selnero NetSim", MessageBoxButton.OK)
    End Sub

    Private Sub CreateTopologyButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Switches components by tab position, so these indexes must follow the order of the tabs
        ' in ComponentSelect.
        ComponentSelect.SelectedIndex = 2
    End Sub

    Private Sub CompileLabButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ComponentSelect.SelectedIndex = 3
    End Sub

#End Region

#End Region

#Region "Private Methods"
#Region "Lab Editor Functions"

    Private Sub LoadLabFromSelected(ByRef pContext As DataManagement)
        ' The ID is copied once, and every later step in this method reads this local rather than
        ' the field.
        Dim TempLabToLoad = mSelectedLabToLoad

        ' When a loaded lab has unsaved changes the user is asked first; only Cancel stops the
        ' load, while Yes saves and No discards.
        If (mIsLabLoaded And mIsUnsavedChanges) Then
            If (PromptUnsavedLab() = MessageBoxResult.Cancel) Then
                Return
            End If
        End If

        ' Locked labs are refused before any state changes, so a refused load leaves the current
        ' lab fully in place.
        If pContext.IsLabLocked(mSystemManager.Activation.GetNonExemptedKeys(), TempLabToLoad) Then
            Application.Logger.Error("User attempted to load a standard lab without sufficient product privileges. Aborting...")
            Return
        End If

        ' A non-empty name from the custom database marks the ID as a custom lab, which this
        ' restriction blocks.
        If mSystemManager.IsDalnoDexRestricted AndAlso Not String.IsNullOrEmpty(mCustomDM.GetLabNameByID(TempLabToLoad)) Then
            'CAW-492
            EvaluationPrompt.Show("You may not load custom labs in this version of NetSim.")
            Return
        End If

        Application.Logger.InfoFormat("Loading selected lab; LabID='{0}'", TempLabToLoad.ToString())

        LoadLab(pContext.GetSimByLabID(TempLabToLoad))

        ' Minimum-product checks run only for labs from a context other than the custom database,
        ' as they do in LoadLabFromFile.
        If Not pContext Is mCustomDM Then
            CheckMinimumLabRequirements(TempLabToLoad)
        End If

        mCurrentLabID = TempLabToLoad
        mCurrentLabName = pContext.GetLabNameByID(TempLabToLoad)
        ' An empty path marks the current lab as coming from a database rather than a file.
        mCurrentLabFilePath = ""
        Caching.Helpers.LabAttempted(mUser, TempLabToLoad.ToString(), "Undetermined")
        mCurrentLabGuide = pContext.GetLabGuideByID(TempLabToLoad)
        ' The guide is shown in the embedded viewer, and also in the external viewer when one is
        ' already open; otherwise the external viewer is launched only if the user setting asks
        ' for it.
        DocumentViewer1.LoadXPSDocument(mCurrentLabGuide.Data, 0)

        'make sure it isn't used by other processes.
        If mXpsViewer IsNot Nothing Then
            mXpsViewer.Show(pContext.GetLabNameByID(TempLabToLoad), mCurrentLabGuide.Data, 0)
        Else
            If Common.MyUserSettings.AutoLoadExternalViewer Then
                LaunchExternalViewerCommand.Execute(Nothing, Nothing)
            End If
        End If

        ' The engine's device GUIDs are passed in with the lab topology; when the map reports
        ' NewGuidsUsed, the rewritten topology text is kept so SaveLabToFile can save it instead
        ' of the original topology.
        NetMap.LoadTopology(pContext.GetSimByLabID(TempLabToLoad).Topology.Data, True, mEngine.GetDeviceGuids())

        NetMap.CloseTab(0)

        If mNetMapViewer IsNot Nothing Then
            mNetMapViewer.Show(pContext.GetSimByLabID(TempLabToLoad).Topology.Data)
        End If

        If Common.MyUserSettings.AutoOpenDeviceConsoles Then
            OpenAllDevicesCommand.Execute(Nothing)
        End If

        If NetMap.SelectedTopology.NewGuidsUsed Then
            mCurrentLabTopologyStringWithNewGuids = NetMap.SelectedTopology.FileManager.WriteTopologyToString(NetMap.SelectedTopology)
        End If

        ' Loading a lab stops any designer topology marked as running: the flag is cleared,
        ' read-only mode is lifted and bindings are notified.
        If IsCurrentTopologyRunning Then
            mTopologyIsRunning = False
            NetDesigner.ClearReadOnly()
            NotifyPropertyChanged("IsCurrentTopologyRunning")
        End If

        If Not pContext Is mCustomDM Then
            ' Only labs from a context other than the custom database go into the recent list,
            ' under the name from mSelectedLabNameToLoad.
            AddRecentLab(New RecentLabItem(TempLabToLoad, mSelectedLabNameToLoad))
        End If

    End Sub

    Private Function LoadLabFromFile(ByVal pFilePath As String) As Boolean
        ' Returns True only once the lab, its topology and, for a lab linked to a database, its
        ' guide have all been loaded; each early exit returns False.
        If (mIsLabLoaded And mIsUnsavedChanges) Then
            If (PromptUnsavedLab() = MessageBoxResult.Cancel) Then
                Return False
            End If
        End If

        If Not File.Exists(pFilePath) Then
            NetSimMessageBox.Show(Me, "The specified file no longer exists.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End If

        'This begins the processs of loading previously saved files
        Dim Lab As Sim = Nothing
        ' Sim.FromFile fills Lab through its ByRef argument and returns whether parsing worked; a
        ' False result skips every step below.
        If Sim.FromFile(Lab, pFilePath) Then
            'Ensure the user has sufficient activation keys
            If Lab.IsDBLab AndAlso Lab.DBLabID <> Guid.Empty Then
                If mStandardDM.IsLabLocked(mSystemManager.Activation.GetNonExemptedKeys(), Lab.DBLabID) Then
                    Application.Logger.Error("User attempted to load a standard lab without sufficient product privileges. Aborting...")
                    Return False
                End If

                If mSystemManager.IsDalnoDexRestricted AndAlso Not String.IsNullOrEmpty(mCustomDM.GetLabNameByID(Lab.DBLabID)) Then
                    'CAW-492
                    EvaluationPrompt.Show("You may not load custom labs in this version of NetSim.")
                    Return False
                End If
            End If

            Application.Logger.InfoFormat("Loading lab from file; Path='{0}'", pFilePath)

            If Not LoadLab(Lab) Then
                Return False
            End If

            NetMap.LoadTopology(Lab.Topology.Data, True, mEngine.GetDeviceGuids())

            NetMap.CloseTab(0)

            If mNetMapViewer IsNot Nothing Then
                mNetMapViewer.Show(Lab.Topology.Data)
            End If

            If NetMap.SelectedTopology.NewGuidsUsed Then
                mCurrentLabTopologyStringWithNewGuids = NetMap.SelectedTopology.FileManager.WriteTopologyToString(NetMap.SelectedTopology)
            End If

            ' For file loads the lab name starts as the file name without extension, for example
            ' "Router Lab.sim" gives "Router Lab".
            mCurrentLabName = Path.GetFileNameWithoutExtension(pFilePath)
            mCurrentLabFilePath = pFilePath

            'load the coresponding xps document, if possible.
            If Lab.IsDBLab AndAlso Lab.DBLabID <> Guid.Empty Then
                mCurrentLabID = Lab.DBLabID

                'The lab's name comes from the standard database, else the custom one, else stays as it was.
                Dim LabName As String = mCurrentLabName
                Try
                    LabName = mStandardDM.GetLabNameByID(Lab.DBLabID)

                    If String.IsNullOrEmpty(LabName) Then
                        LabName = mCustomDM.GetLabNameByID(Lab.DBLabID)
                    End If

                    If String.IsNullOrEmpty(LabName) Then
                        LabName = mCurrentLabName
                    End If

                    Caching.Helpers.LabResumed(mUser, mCurrentLabID.ToString(), "Undetermined")
                Catch ex As Exception
                    Application.Logger.Error("Could not cache lab resume.", ex)
                End Try

                'CAW-96 begin
                Try
                    ' The guide comes from whichever database knows the ID, and the
                    ' minimum-product check runs only for standard labs; an ID known to neither
                    ' database returns False with no guide set.
                    If Not String.IsNullOrEmpty(mStandardDM.GetLabNameByID(Lab.DBLabID)) Then
                        mCurrentLabGuide = mStandardDM.GetLabGuideByID(Lab.DBLabID)

                        CheckMinimumLabRequirements(Lab.DBLabID)
                    ElseIf Not String.IsNullOrEmpty(mCustomDM.GetLabNameByID(Lab.DBLabID)) Then
                        mCurrentLabGuide = mCustomDM.GetLabGuideByID(Lab.DBLabID)
                    Else
                        Application.Logger.ErrorFormat("Could not find lab in standard or custom database with GUID '{0}'.", Lab.DBLabID.ToString())
                        mCurrentLabGuide = Nothing
                        Return False
                    End If
                Catch ex As Exception
                    Application.Logger.Error("There was an error fetching the lab document from the database.", ex)
                    Return False
                End Try

                DocumentViewer1.LoadXPSDocument(mCurrentLabGuide.Data, 0)
                ' Restores the guide page stored in the file, which SaveLabToFile writes from the
                ' viewer's current page.
                DocumentViewer1.GoToPage(Lab.LabPage)
                'end CAW-96

                'make sure it isn't used by other processes.
                If mXpsViewer IsNot Nothing Then
                    mXpsViewer.Show(LabName, mCurrentLabGuide.Data, 0)
                Else
                    If Common.MyUserSettings.AutoLoadExternalViewer Then
                        LaunchExternalViewerCommand.Execute(Nothing, Nothing)
                    End If
                End If
            Else
                ' Without a database link there is no guide, and the ID is reset to Guid.Empty so
                ' later grading or saving does not reuse the previous lab's ID.
                mCurrentLabGuide = Nothing
                mCurrentLabID = Guid.Empty
            End If

            If Common.MyUserSettings.AutoOpenDeviceConsoles Then
                OpenAllDevicesCommand.Execute(Nothing)
            End If

            If IsCurrentTopologyRunning Then
                mTopologyIsRunning = False
                NetDesigner.ClearReadOnly()
                NotifyPropertyChanged("IsCurrentTopologyRunning")
            End If

            Return True
        Else
            Return False
        End If
    End Function

    Private Function LoadTopologyFromFile(ByVal pFilePath As String) As Boolean

        ' If a designer tab already has this path, that tab is selected and the file is not read
        ' again.
        For i As Integer = 0 To NetDesigner.Topologies.Count - 1
            If NetDesigner.Topologies(i).TopologyFilePath = pFilePath Then
                NetDesigner.SetSelectedTab(i)
                SelectComponent(ActiveComponentType.NetworkDesigner)
                Return True
            End If
        Next

        If Not File.Exists(pFilePath) Then
            NetSimMessageBox.Show(Me, "The specified file no longer exists.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End If

        Dim mSaveTopology As Sim = Nothing

        If Sim.FromFile(mSaveTopology, pFilePath) Then
            ' The parsed Sim is attached as TopFile so that GetSimFromTopology can carry its
            ' stored configurations into later saves of this tab.
            NetDesigner.LoadTopology(pFilePath, mSaveTopology.Topology.Data, False)
            NetDesigner.SelectedTopology.TopFile = mSaveTopology

            SelectComponent(ActiveComponentType.NetworkDesigner)

            Return True
        Else
            Return False
        End If
    End Function

    Private Function PromptUnsavedLab() As MessageBoxResult
        ' Yes returns whatever SaveLabExecuted returns, Cancel returns Cancel and anything else
        ' returns No; callers stop only on Cancel.
        Dim ans = NetSimMessageBox.Show(Me,
            "The current lab loaded into the simulator has unsaved changes. Do you want to save those changes before loading another lab?",
            "Load Lab", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation)

        If ans = MessageBoxResult.Yes Then
            Return SaveLabExecuted()
        ElseIf ans = MessageBoxResult.Cancel Then
            Return MessageBoxResult.Cancel
        End If

        Return MessageBoxResult.No
    End Function

    Private Function LoadLab(ByVal pLab As Sim) As Boolean
        ' Nothing in the engine or the lab gives False before any UI is touched.
        If pLab Is Nothing OrElse mEngine Is Nothing Then
            Return False
        End If

        'edit 20120108
        'hide the console pane, and wait for lab loading to finish
        'then, decide which console to display based on the mode is beginner or advanced
        BlankConsole.Visibility = Visibility.Visible
        ConsolePanel.Visibility = Visibility.Hidden

        ' Both lists are cleared before loading so that the LabLoader run inside the progress
        ' dialog can refill consoles and devices in matching order.
        Consoles.Items.Clear()
        DevicesList.Items.Clear()

        'populate the console and device information lists
        Dim pb = New ProgressBar(New LabLoader(mEngine, pLab))
        pb.Owner = Me
        ' ShowDialog blocks until the loader finishes, so the code below sees the fully populated
        ' lists.
        pb.ShowDialog()

        If IsBeginnerMode() Then
            ConsolePanel.Visibility = Visibility.Visible
            BlankConsole.Visibility = Visibility.Hidden
        Else
            ' Advanced mode shows the panel but hides the console tabs and uses telnet windows
            ' instead, as ConfigureDevice does for each device.
            mEngine.TelnetInterfaceClicked()
            ConsolePanel.Visibility = Visibility.Visible
            Consoles.Visibility = Visibility.Hidden
        End If

        mIsLabLoaded = True
        mCurrentLab = pLab

        ' A fresh load has no edits yet, so the unsaved-changes prompt will not appear until
        ' something changes.
        mIsUnsavedChanges = False


        ' Selecting index 0 fires DevicesList_SelectionChanged, which configures the first device.
        DevicesList.SelectedIndex = 0
        SelectComponent(ActiveComponentType.Labs)

        If (Common.MyUserSettings.AutoCollapseNavigation) Then
            CollapseNavigationPane()
        End If

        Try
            ' Consoles may have no items, in which case indexing throws; the error is logged and
            ' the load still counts as successful.
            Consoles.Items(0).Focus()
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try

        Return True
    End Function

    Private Sub GradeLab()
        ' Completed configurations come from the active data context first; when that yields none,
        ' the custom database is tried with the same lab ID.
        Dim completedRtrs As List(Of LabFile) = GetActiveDataContext().GetLabCompletedRtrsByID(mCurrentLabID)
        Dim runningConfigs = mEngine.GetRunningConfigs()

        If completedRtrs.Count = 0 Then
            'if this was a standard lab without completed configs,
            'check the custom lab database for completed configs
            completedRtrs = mCustomDM.GetLabCompletedRtrsByID(mCurrentLabID)
        End If

        Dim grader As New LabGrader
        grader.Owner = Me
        ' The grader compares the expected completed configurations with the engine's current
        ' running configurations, both converted to the same list form.
        grader.GradeLab(mCurrentLabName,
                        mCurrentLabID,
                        mUser,
                        mEngine.GetRunningDeviceNames(),
                        Common.GetConvertedDataList(completedRtrs), Common.GetConvertedDataList(runningConfigs))
    End Sub

    Private Sub SetCurrentLabDescriptionForTree(description As String)

        ' Stores the text and notifies the CurrentDescription binding so the description panel
        ' refreshes.
        mCurrentLabDescription = description
        NotifyPropertyChanged("CurrentDescription")

    End Sub

    Private Function SaveLabToFile(ByVal pFilePath As String) As Boolean
        ' With no lab loaded nothing is written and the result is False.
        If mIsLabLoaded Then
            Dim nwc = New SimFile("Configuration", mEngine.GetNetworkConfig(nsEngine.clsMain.NetworkConfigVersionType.Current), FileType.Unknown, Common.GetUnixTimestamp(Now))
            Dim runningConfigs = mEngine.GetRunningConfigs()
            Dim rtrs = Common.GetConvertedFileList(runningConfigs)

            Dim LabToSave As Sim

            ' When the map had to assign new GUIDs, the topology text captured at load time is
            ' saved, so the file's topology matches the device GUIDs in the saved running
            ' configurations.
            If NetMap.SelectedTopology.NewGuidsUsed Then
                LabToSave = New Sim(New SimFile(pFilePath, mCurrentLabTopologyStringWithNewGuids, FileType.Topology, 0))
            Else
                LabToSave = New Sim(mCurrentLab.Topology)
            End If

            LabToSave.SetNetworkConfigurations(nwc, rtrs)
            ' The file is always marked as a database lab with the current ID; for a file-only lab
            ' that ID is Guid.Empty, which the load path treats as having no database link.
            LabToSave.IsDBLab = True
            LabToSave.DBLabID = mCurrentLabID
            LabToSave.LabPage = DocumentViewer1.MasterPageNumber

            If Sim.ToFile(LabToSave, pFilePath) Then
                ' The unsaved flag is cleared only after a successful write; a failed write keeps
                ' the prompt active.
                mIsUnsavedChanges = False
                Return True
            End If

            Return False
        End If

        Return False
    End Function

    Private Function GetSimFromTopology(ByRef pTopology As Topology, ByVal pFilePath As String) As Sim
        Dim FileName As String = Path.GetFileName(pFilePath)
        Dim topologySimFile As New SimFile(FileName, pTopology.FileManager.WriteTopologyToString(pTopology), FileType.Topology, 0)
        Dim mNewSim As New Sim(topologySimFile)
        ' A running read-only topology takes the engine's live network and running configurations;
        ' otherwise the configurations from the Sim attached to the tab are copied; with neither,
        ' only the topology is saved.
        If pTopology.IsReadOnly And mTopologyIsRunning Then
            Dim nwc = New SimFile("Configuration", mEngine.GetNetworkConfig(nsEngine.clsMain.NetworkConfigVersionType.Current), FileType.Unknown, Common.GetUnixTimestamp(Now))
            Dim runningConfigs = mEngine.GetRunningConfigs()
            Dim rtrs = Common.GetConvertedFileList(runningConfigs)
            mNewSim.SetNetworkConfigurations(nwc, rtrs)

        ElseIf pTopology.TopFile IsNot Nothing Then
            Dim simFromTop As Sim = TryCast(pTopology.TopFile, Sim)

            If simFromTop IsNot Nothing Then
                Dim nwc As SimFile = simFromTop.Nwc
                Dim rtrs As List(Of SimFile) = simFromTop.Rtrs.ToList()
                mNewSim.SetNetworkConfigurations(nwc, rtrs)
            End If
        End If

        Return mNewSim
    End Function

    Private Function SaveTopologyToFile(ByRef pTopology As Topology, ByVal pFilePath As String) As Boolean
        Dim mNewSim As Sim = GetSimFromTopology(pTopology, pFilePath)

        ' Saving the running topology also counts as saving the lab state. This flag is
        ' cleared only once the write succeeds.
        If Sim.ToFile(mNewSim, pFilePath) Then
            If mTopologyIsRunning And pTopology.IsReadOnly Then
                mIsUnsavedChanges = False
            End If

            ' After the write the tab's change flag is cleared and the new Sim becomes TopFile, so
            ' the next save reuses its configurations.
            pTopology.ClearHasChangesFlag()
            pTopology.TopFile = mNewSim
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Device and Console Management"
#Region "Device and Console Events"

    Private Sub Consoles_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles Consoles.SelectionChanged
        ' The inequality check stops the two selection handlers from setting each other back and
        ' forth without end.
        If DevicesList.SelectedIndex <> Consoles.SelectedIndex Then
            DevicesList.SelectedIndex = Consoles.SelectedIndex
        End If
    End Sub

    Private Sub DevicesList_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles DevicesList.SelectionChanged
        If DevicesList.SelectedItem IsNot Nothing Then
            Dim id As Integer = DevicesList.SelectedIndex
            ConfigureDevice(id)
        End If
    End Sub
#End Region

#Region "Module Functions"
    Private Sub ConfigureDevice(ByVal pIndex As Integer)
        ' Indexes outside the console list are ignored; SelectionChanged passes -1 when selection
        ' is cleared.
        If pIndex < 0 Or pIndex >= Consoles.Items.Count Then
            Exit Sub 'out of range
        End If

        If IsBeginnerMode() = True Then
            'open Console in beginner mode
            '1. aligning the console list with the console (this is done in BeginnerModeConsole.xaml, no code change required here)
            '2. Console list is read-only
            If DevicesList.SelectedIndex <> pIndex Then
                DevicesList.SelectedIndex = pIndex 'use device list selection event to handle the rest
            Else
                Dim ti As TabItem = CType(Consoles.Items(pIndex), TabItem)
                'bring the console to top
                If ti.Visibility = Visibility.Collapsed Then
                    ti.Visibility = Visibility.Visible 'if was closed before, make it visible
                End If
                Consoles.SelectedIndex = pIndex
            End If
        Else
            'open telnet window
            'this is the default mode
            'note that the telnet session index is the same as the console item index, although they are different types
            'changes are needed if this mapping is to change in the future
            mEngine.Open_Telnet_Session(pIndex + 1)
        End If
    End Sub
#End Region
#End Region

#Region "Window State Functions"

    Private Sub CheckMinimumLabRequirements(ByVal pLabID As Guid)
        ' Only a warning: the lab stays loaded even when the product check fails.
        If Not IsMinimumSkuMet(pLabID) Then
            NetSimMessageBox.Show(Me, "You do not have the minimum NetSim product to complete this lab. " &
                                  "One or more commands may not work as expected. Please verify you have entered " &
                                  "all NetSim activation keys in Help -> Activate Keys.",
                                  "Product Requirement Check Failed",
                                  MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    Private Function IsMinimumSkuMet(ByVal pLabID As Guid) As Boolean
        ' When the lab has no associated SKUs at all, the result is False.
        Dim skus = mStandardDM.GetAssociatedSkusForLab(pLabID)

        If skus.Count > 0 Then
            ' Checks run in order and the first match decides: the first group of SKUs needs the
            ' first product version's key, the second group needs the second, and a lab with
            ' neither of the two SKUs checked next passes.
            If skus.Contains("CIS-NS-LP-CW-300101-01") OrElse skus.Contains("CIS-NS-LP-CW-300115-01") OrElse skus.Contains("CIS-NS-LP-CW-300135-01") Then
                Return (mSystemManager.Activation.GetNonExemptedKeys().Contains(ActivationKeys.ProductKeyCatalog.RetrieveProductVersion(nsEngine.Activation.ProductVersionType.CCIE)))
            ElseIf skus.Contains("CIS-NS-LP-CW-200101-01") OrElse (skus.Contains("CIS-NS-LP-CW-200105-01")) Then
                Return (mSystemManager.Activation.GetNonExemptedKeys().Contains(ActivationKeys.ProductKeyCatalog.RetrieveProductVersion(nsEngine.Activation.ProductVersionType.CCNP)))
            ElseIf (Not skus.Contains("CIS-NS-LP-CW-100101-01")) AndAlso (Not skus.Contains("CIS-NS-LP-CW-100105-01")) Then
                'No SKU requirement is configured for this lab. Always allow
                Return True
            End If

            ' Reached when one of those two SKUs is present; for example, a list holding only
            ' "CIS-NS-LP-CW-100101-01" skips the first two groups and needs the third product
            ' version's key.
            Return (mSystemManager.Activation.GetNonExemptedKeys().Contains(ActivationKeys.ProductKeyCatalog.RetrieveProductVersion(nsEngine.Activation.ProductVersionType.CCENT)))
        End If

        Return False
    End Function

#End Region

#Region "Designer Functions"

    Private Sub NetDesigner_DeviceAdded(ByVal pData As Selnero.DeviceSelection, ByVal pName As String,
                                        ByVal pDeviceType As String)
        Dim newDevice As New RecentDevice

        ' New entries always get ID 0; the designer's device data is kept so the recent list can
        ' offer the same device again.
        newDevice.ID = 0
        newDevice.Name = pName
        newDevice.DeviceType = pDeviceType
        newDevice.DeviceData = pData

        AddRecentDevice(newDevice)
    End Sub

    Private Sub NetDesigner_ClearDeviceClicked() Handles NetDesigner.ClearDeviceClicked
        ExecuteClearCommand()
    End Sub

    ''' <summary>
    ''' Only re-raises the running-state property, since that state depends on which designer tab is
    ''' current.
    ''' </summary>
    Private Sub NetDesigner_CurrentTopologyChanged()
        NotifyPropertyChanged("IsCurrentTopologyRunning")
    End Sub


    Private Sub NetDesigner_CloseTopologyClicked(ByRef pTopology As Topology) Handles NetDesigner.CloseTopologyClicked

        If pTopology.HasChanges Then

            ' Asked only when the tab has changes: Cancel keeps the tab open, Yes saves it and No
            ' closes it without saving.
            Dim ans As MessageBoxResult =
                NetSimMessageBox.Show(Me, "Do you want to save " &
                                          ControlChars.Quote & pTopology.TopologyName &
                                          ControlChars.Quote & " before closing?",
                                      "Selnero NetSim", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning)

            'should select "CANCEL" return.
            If ans = MessageBoxResult.Cancel Then
                Return
            End If

            If ans = MessageBoxResult.Yes Then
                SaveTopologyExecuted(pTopology)
            End If
        End If

        For i As Integer = 0 To NetDesigner.Topologies.Count - 1
            ' The tab is found by reference, not by name, so two tabs with the same name cannot be
            ' confused.
            If NetDesigner.Topologies(i) Is pTopology Then
                NetDesigner.CloseTab(i)
                Exit For
            End If
        Next

    End Sub

    Private Sub NetDesigner_HasChangesChanged() Handles NetDesigner.HasChangesChanged
        ' Changes can enable or disable save commands, so command availability is re-checked at
        ' once.
        ForceCanExecuteReevaluation()
    End Sub

#Region "Lab Compiler Tree"
    Public ReadOnly Property CompilerTree As LabTreeViewModel
        Get
            ' Created lazily on first read; since that happens only once, the two handlers are
            ' attached only once.
            If mCompilerTree Is Nothing Then
                Dim labSource As New LabTreeDataProvider(mCustomDM, DataManagement.GetCustomSkus())
                mCompilerTree = New LabTreeViewModel("Compiler", labSource)
                AddHandler mCompilerTree.SelectedItemChanged, AddressOf CustomItemSelected
                AddHandler mCompilerTree.SelectedItemExecuted, AddressOf LabItemExecuted
            End If

            Return mCompilerTree
        End Get
    End Property

    Private Sub CustomItemSelected(ByVal sender As Object, ByVal e As LabItemEventArgs)
        ' All three IDs are reset first, so after each selection only the one matching the item
        ' type is non-empty.
        mSelectedLabPack = Guid.Empty
        mSelectedSection = Guid.Empty
        mSelectedLab = Guid.Empty

        mSelectedParent = e.ParentID

        Select Case e.ItemType
            Case LabItemTypeEnum.LabPack
                mSelectedLabPack = e.ID

            Case LabItemTypeEnum.Section
                mSelectedSection = e.ID

            Case LabItemTypeEnum.Lab
                mSelectedLab = e.ID

        End Select

        SetCurrentLabDescriptionForTree(e.Description)
    End Sub
#End Region

#End Region

#End Region

End Class
