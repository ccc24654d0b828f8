' Loads labs and topologies into the simulator engine, the network map and the designer, saves
' them back to files, and handles grading, console selection and designer events for the main
' window. Click and menu handlers resolve a list item and pass it to LoadLabFromSelected,
' LoadLabFromFile, LoadRecentLabItem or LoadTopologyFromFile. The lab loaders first prompt about
' unsaved work and check product locks. They then call LoadLab, which runs the engine load in a
' modal progress dialog and resets the console panes, and after that they load the topology into
' NetMap and the lab guide into the document viewers. Fields such as mCurrentLabID, mCurrentLab,
' mIsLabLoaded, mIsUnsavedChanges, mTopologyIsRunning and mCurrentLabTopologyStringWithNewGuids
' are set by the loaders and read later by saving and grading. A lab therefore has to be loaded
' before it can be saved or graded.
Imports ICSharpCode.SharpZipLib.Zip
Imports IO = System.IO
Imports log4net
Imports System.Xaml
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports NetSim.Activation.UI.Model
Imports Selnero.NetSim.ActionERT.Interop
Imports NetSim.Grade.UI
Imports NetSim.Grade
Imports nsEngine

Imports Selnero.NetworkDesigner
Imports Selnero.NetworkDesigner.TopologyManagement
Imports NetSim.Data

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements INotifyPropertyChanged, IConsoleEventHandler, IUIDeviceHandler, IConfigureProxyHandler

#Region "Methods"

    ''' <summary>
    ''' Scans SavedLabs in order and returns the first entry with a matching ID, or Nothing;
    ''' LoadRecentLabItem reads Nothing as "no saved copy of this lab exists".
    ''' </summary>
    Private Function GetRecentlySavedLabByID(ByVal pID As Guid) As SavedFileItem
        For Each lab In SavedLabs
            If lab.ID = pID Then
                Return lab
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Handles the buttons inside several list templates. It walks up from the button to the
    ''' hosting ListBox to decide which loader to call, then reads the bound item from the button's
    ''' DataContext. A button in any other list does nothing.
    ''' </summary>
    Private Sub Button_Click_1(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim parentListBox As ListBox = FindAncestor(Of ListBox)(DirectCast(sender, DependencyObject))

        If parentListBox Is SavedLabsList Then

            ' DirectCast assumes every entry in the saved-labs list is bound to a SavedFileItem;
            ' the other two branches use TryCast and skip items of another type.
            Dim item As SavedFileItem = DirectCast(DirectCast(sender, Windows.Controls.Button).DataContext, SavedFileItem)
            LoadLabFromFile(item.FullPath)

        ElseIf parentListBox Is RecentLabsList Then

            Dim item As RecentLabItem = TryCast(DirectCast(sender, Windows.Controls.Button).DataContext, RecentLabItem)
            If item IsNot Nothing Then
                LoadRecentLabItem(item)
            End If

        ElseIf parentListBox Is SavedTopologiesList Then

            Dim item As SavedFileItem = TryCast(DirectCast(sender, Windows.Controls.Button).DataContext, SavedFileItem)
            If item IsNot Nothing Then
                LoadTopologyFromFile(item.FullPath)
            End If

        End If
    End Sub

    Private Sub AddSavedTopology(ByVal pSavedTopology As SavedFileItem)
        ' Each Add helper enqueues the item and raises the matching Is* property, so any binding
        ' that depends on that collection is re-evaluated.
        SavedTopologies.Enqueue(pSavedTopology)
        NotifyPropertyChanged("IsSavedTopologies")
    End Sub

    Private Sub AddRecentLab(ByVal pRecentLab As RecentLabItem)
        RecentLabs.Enqueue(pRecentLab)
        NotifyPropertyChanged("IsRecentLabs")
    End Sub

    Private Sub AddSavedLab(ByVal pSavedlab As SavedFileItem)
        SavedLabs.Enqueue(pSavedlab)
        NotifyPropertyChanged("IsSavedLabs")
    End Sub

    Private Sub AddRecentDevice(ByVal pRecentDevice As Miscellaneous.RecentDevice)
        RecentDevices.Enqueue(pRecentDevice)
        NotifyPropertyChanged("IsRecentDevices")
    End Sub

    Private Sub RecentMIClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The menu handlers match the clicked item's Header against item names, so when two items
        ' share a name the first one in the collection is loaded.
        Dim mi As MenuItem = DirectCast(sender, MenuItem)

        For Each lab In RecentLabs
            If lab.Name = mi.Header Then
                LoadRecentLabItem(lab)
                Return
            End If
        Next
    End Sub

    Private Sub SavedMIClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim mi As MenuItem = DirectCast(sender, MenuItem)

        For Each lab In SavedLabs
            If lab.Name = mi.Header Then
                LoadLabFromFile(lab.FullPath)
                Return
            End If
        Next
    End Sub

    Private Sub SavedTopologyMIClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim mi As MenuItem = DirectCast(sender, MenuItem)

        For Each topology In SavedTopologies
            If topology.Name = mi.Header Then
                LoadTopologyFromFile(topology.FullPath)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Chooses between reopening the user's saved file for this lab and loading the lab fresh from
    ''' the standard data. Only when a saved file with the same ID exists does it use the remembered
    ''' decision or ask the user; otherwise restoreLab stays False and the standard lab is loaded.
    ''' </summary>
    Private Sub LoadRecentLabItem(ByVal pRecentLab As RecentLabItem)
        If pRecentLab Is Nothing Then
            Return
        End If

        Dim restoreLab As Boolean
        Dim recentlySavedLab = GetRecentlySavedLabByID(pRecentLab.ID)

        If recentlySavedLab IsNot Nothing Then
            If Common.MyUserSettings().RememberRestoreLabDecision = True Then
                restoreLab = Common.MyUserSettings().RestoreLabDecision

            Else
                ' Cancel returns without loading anything; any other dialog result is converted
                ' into the restore flag.
                Dim result As MessageBoxResult = CType(RestoreSavedLabDialog.Show(), MessageBoxResult)
                If result = MessageBoxResult.Cancel Then
                    Return
                Else
                    restoreLab = CBool(result)
                End If
            End If

        End If

        If restoreLab = True Then
            ' recentlySavedLab cannot be Nothing here, because restoreLab only becomes True inside
            ' the branch that found it.
            LoadLabFromFile(recentlySavedLab.FullPath)
        Else
            ' LoadLabFromSelected reads the lab ID from mSelectedLabToLoad, so both fields must be
            ' set before the call; the name is later used for the recent-lab entry.
            mSelectedLabToLoad = pRecentLab.ID
            mSelectedLabNameToLoad = pRecentLab.Name
            LoadLabFromSelected(mStandardDM)
        End If
    End Sub

#Region "Top Bar Buttons"

    Private Sub OpenManualButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The manual opens first and the open is recorded afterwards; a failure while recording is
        ' only logged and leaves the viewer open.
        Dim newViewer As New ExternalXpsViewer
        newViewer.Show("NetSim User Manual", Common.MyUserManualDirectory(), 0)

        Try
            Caching.Helpers.OpenedUserGuide(mUser)
        Catch ex As Exception
            Application.Logger.Error("Error cachign open user manual.", ex)
        End Try

    End Sub


    Private Sub GetStartedButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

    Private Sub WatchVideoButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        LaunchExternalDoc(My.Settings.NetSimVideoDemo)
    End Sub

    Private Sub ExitButton2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub DemoButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Loads one fixed lab by ID from the standard data, through the same path as a lab chosen
        ' in the tree.
        mSelectedLabToLoad = Guid.Parse("f274d4b0-8322-4d79-a974-4b920ca620c1")
        mSelectedLabNameToLoad = "Configuration Demo 1"
        LoadLabFromSelected(mStandardDM)
    End Sub

    Private Sub LabButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SelectComponent(ActiveComponentType.Labs)

        NetSimMessageBox.Show("Double-click on a lab title from the tree on the left to load a lab.", "Selnero NetSim", MessageBoxButton.OK)
    End Sub
    Private Sub CreateTopologyButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ComponentSelect.SelectedIndex = 2
    End Sub

    Private Sub CompileLabButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ComponentSelect.SelectedIndex = 3
    End Sub
#End Region

#Region "Lab/Device Loading"

    ''' <summary>
    ''' Loads the lab whose ID is in mSelectedLabToLoad from the given data source, which is either
    ''' the standard or the custom data. The steps run in order: the unsaved-changes prompt, the
    ''' lock check against activated SKUs, the refusal of custom labs in restricted mode, the engine
    ''' load, and then the guide, topology and consoles. Every early return leaves the current-lab
    ''' fields as they were.
    ''' </summary>
    Private Sub LoadLabFromSelected(ByRef pContext As DataManagement)
        Dim labToLoad As Guid = mSelectedLabToLoad

        ' PromptUnsavedLab can save the lab first; only a Cancel result stops the load, so a No
        ' answer or a completed save both continue.
        If mIsLabLoaded = True And mIsUnsavedChanges = True Then
            Dim choice = PromptUnsavedLab()
            If choice = MessageBoxResult.Cancel Then
                Return
            End If
        End If

        If pContext.IsLabLocked(mSystemManager.GetActivatedSkus(), labToLoad) = True Then
            Application.Logger.Error("User attempted to load a standard lab without sufficient product privileges. Aborting...")
            Return
        End If

        If mSystemManager.IsDalnoDexRestricted = True Then

            ' A non-empty name from the custom data means the ID belongs to a custom lab, and
            ' restricted mode refuses to load custom labs.
            If Not String.IsNullOrEmpty(mCustomDM.GetLabNameByID(labToLoad)) Then
                UpgradeWindow.Show("You may not load custom labs in this version of NetSim.")
                Return
            End If

        End If

        Application.Logger.InfoFormat("Loading selected lab; LabID='{0}'", labToLoad.ToString())

        ' LoadLab returns False only when the sim or the engine is Nothing; in that case nothing
        ' below runs and the current-lab fields keep their old values.
        If Not LoadLab(pContext.GetSimByLabID(labToLoad)) Then Return

        ' The minimum-product warning applies only to labs from the standard data.
        If pContext IsNot mCustomDM Then
            CheckMinimumLabRequirements(labToLoad)
        End If

        mCurrentLabID = labToLoad
        mCurrentLabName = pContext.GetLabNameByID(labToLoad)
        ' An empty path marks the loaded lab as not backed by a saved file.
        mCurrentLabFilePath = ""

        ' Loading lab standard built-in lab
        Caching.Helpers.LabAttempted(mUser, labToLoad.ToString(), "Undetermined")
        mCurrentLabGuide = pContext.GetLabGuideByID(labToLoad)

        ' The guide opens at page 0 in the embedded viewer. An external viewer that is already
        ' open is refreshed, and a new one is launched only when the user setting asks for it.
        DocumentViewer1.LoadXPSDocument(mCurrentLabGuide.Data, 0)

        If mXpsViewer IsNot Nothing Then
            mXpsViewer.Show(pContext.GetLabNameByID(labToLoad), mCurrentLabGuide.Data, 0)
        Else
            If Common.MyUserSettings().AutoLoadExternalViewer Then
                LaunchExternalViewerCommand.Execute(Nothing, Nothing)
            End If
        End If

        ' The engine's device GUIDs are passed to the map loader; whether the resulting topology
        ' used new GUIDs is checked through NewGuidsUsed below.
        NetMap.LoadTopology(pContext.GetSimByLabID(labToLoad).Topology.Data, True, mEngine.GetDeviceGuids())
        NetMap.CloseTab(0)


        If mNetMapViewer IsNot Nothing Then
            mNetMapViewer.Show(pContext.GetSimByLabID(labToLoad).Topology.Data)
        End If

        If Common.MyUserSettings().AutoOpenConsoles Then
            OpenAllDevicesCommand.Execute(Nothing)
        End If

        ' In the event we declared new GUIDs for devices, save the GUIDs
        If NetMap.SelectedTopology.NewGuidsUsed Then

            ' The rewritten topology text is kept so that SaveLabToFile writes the topology with
            ' these same GUIDs instead of the lab's original topology.
            mCurrentLabTopologyStringWithNewGuids = NetMap.SelectedTopology.FileManager.WriteTopologyToString(NetMap.SelectedTopology)

        End If


        ' Loading a lab ends any running designer topology: the flag is cleared, the designer is
        ' made editable again and the binding is refreshed.
        If IsCurrentTopologyRunning Then
            mTopologyIsRunning = False
            NetDesigner.ClearReadOnly()
            NotifyPropertyChanged("IsCurrentTopologyRunning")
        End If


        ' Only labs from the standard data enter the recent list, under mSelectedLabNameToLoad
        ' rather than the name held in the data source.
        If pContext IsNot mCustomDM Then
            AddRecentLab(New RecentLabItem(labToLoad, mSelectedLabNameToLoad))
        End If
    End Sub

    ''' <summary>
    ''' Loads a saved lab file. It returns False on a cancelled prompt, a missing or unreadable
    ''' file, a failed lock or restriction check, a failed engine load, or a database lab whose
    ''' guide cannot be found, and True otherwise.
    ''' </summary>
    Private Function LoadLabFromFile(ByVal pFilePath As String) As Boolean
        If mIsLabLoaded = True And mIsUnsavedChanges = True Then
            Dim choice = PromptUnsavedLab()
            If choice = MessageBoxResult.Cancel Then
                Return False
            End If
        End If

        If Not IO.File.Exists(pFilePath) Then
            NetSimMessageBox.Show(Me, "The specified file no longer exists.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End If

        Dim lab_obj_opt As Sim = Nothing
        ' Sim.FromFile fills lab_obj_opt through its ByRef argument and reports success; when it
        ' fails, control reaches the final Return False.
        Dim tryLoadFile As Boolean = Sim.FromFile(lab_obj_opt, pFilePath)

        If tryLoadFile Then
            Dim lab_obj As Sim = lab_obj_opt

            ' Only files marked as database labs with a non-empty lab ID go through the lock and
            ' restriction checks; other files skip them.
            If lab_obj.IsDBLab = True Then
                If lab_obj.DBLabID <> Guid.Empty Then
                    If mStandardDM.IsLabLocked(mSystemManager.GetActivatedSkus(), lab_obj.DBLabID) = True Then
                        Application.Logger.Error("User attempted to load a standard lab without sufficient product privileges. Aborting...")
                        Return False
                    End If

                    If mSystemManager.IsDalnoDexRestricted = True Then

                        If Not String.IsNullOrEmpty(mCustomDM.GetLabNameByID(lab_obj.DBLabID)) Then
                            UpgradeWindow.Show("You may not load custom labs in this version of NetSim.")
                            Return False
                        End If
                    End If
                End If
            End If

            Application.Logger.InfoFormat("Loading lab from file; Path='{0}'", pFilePath)

            Dim loadResult = LoadLab(lab_obj)
            If loadResult = False Then
                Return loadResult
            End If

            ' The topology and any new-GUID text are set up before the guide lookup below, so a
            ' guide failure returns False with the engine and map already holding this lab.
            NetMap.LoadTopology(lab_obj.Topology.Data, True, mEngine.GetDeviceGuids())
            NetMap.CloseTab(0)

            If mNetMapViewer IsNot Nothing Then
                mNetMapViewer.Show(lab_obj.Topology.Data)
            End If


            If NetMap.SelectedTopology.NewGuidsUsed Then

                mCurrentLabTopologyStringWithNewGuids = NetMap.SelectedTopology.FileManager.WriteTopologyToString(NetMap.SelectedTopology)

            End If

            ' The display name defaults to the file name without its extension, for example
            ' Lab1.dat gives Lab1, and the file path is remembered for later saves.
            mCurrentLabName = IO.Path.GetFileNameWithoutExtension(pFilePath)
            mCurrentLabFilePath = pFilePath
            If lab_obj.IsDBLab = True AndAlso lab_obj.DBLabID <> Guid.Empty Then
                mCurrentLabID = lab_obj.DBLabID
                Dim labName As String = mCurrentLabName
                ' labName starts as the file-derived name and is replaced by the standard name,
                ' then the custom name, if either is found. If a lookup throws, the Catch logs the
                ' error and labName keeps its last value. The name is used only as the external
                ' viewer's title.
                Try

                    ' Attempt to get the lab name from an active database
                    labName = mStandardDM.GetLabNameByID(lab_obj.DBLabID)
                    If String.IsNullOrEmpty(labName) Then
                        labName = mCustomDM.GetLabNameByID(lab_obj.DBLabID)
                    End If

                    ' Really shouldn't run into a case where we need to use this
                    If String.IsNullOrEmpty(labName) Then
                        labName = mCurrentLabName
                    End If
                    ' A lab opened from a saved file is recorded as resumed; LoadLabFromSelected
                    ' records a new attempt instead.
                    Caching.Helpers.LabResumed(mUser, mCurrentLabID.ToString(), "Undetermined")
                Catch ex As Exception
                    Application.Logger.Error("Could not cache lab resume.", ex)
                End Try


                ' The database that holds the guide also decides the SKU check: only standard labs
                ' get CheckMinimumLabRequirements. A lab found in neither database, or a lookup
                ' error, makes the method return False.
                Try

                    ' Loading user-save database lab, look in standard db first.
                    If Not String.IsNullOrEmpty(mStandardDM.GetLabNameByID(lab_obj.DBLabID)) Then
                        mCurrentLabGuide = mStandardDM.GetLabGuideByID(lab_obj.DBLabID)
                        CheckMinimumLabRequirements(lab_obj.DBLabID)

                    ElseIf Not String.IsNullOrEmpty(mCustomDM.GetLabNameByID(lab_obj.DBLabID)) Then
                        mCurrentLabGuide = mCustomDM.GetLabGuideByID(lab_obj.DBLabID)

                    Else
                        Application.Logger.ErrorFormat("Could not find lab in standard or custom database with GUID '{0}'.", lab_obj.DBLabID.ToString())
                        mCurrentLabGuide = Nothing
                        Return False
                    End If
                Catch ex As Exception
                    Application.Logger.Error("There was an error fetching the lab document from the database.", ex)
                    Return False
                End Try


                DocumentViewer1.LoadXPSDocument(mCurrentLabGuide.Data, 0)
                ' Unlike LoadLabFromSelected, the viewer jumps to the page that SaveLabToFile
                ' stored in the file.
                DocumentViewer1.GoToPage(lab_obj.LabPage)

                If mXpsViewer IsNot Nothing Then
                    mXpsViewer.Show(labName, mCurrentLabGuide.Data, 0)
                Else
                    If Common.MyUserSettings().AutoLoadExternalViewer Then
                        LaunchExternalViewerCommand.Execute(Nothing, Nothing)
                    End If
                End If
            Else
                ' A file not tied to a database lab clears the guide and sets the lab ID to
                ' Guid.Empty, which GradeLab and SaveLabToFile then use.
                mCurrentLabGuide = Nothing
                mCurrentLabID = Guid.Empty
            End If

            If Common.MyUserSettings().AutoOpenConsoles Then
                OpenAllDevicesCommand.Execute(Nothing)
            End If

            If IsCurrentTopologyRunning Then
                mTopologyIsRunning = False
                NetDesigner.ClearReadOnly()
                NotifyPropertyChanged("IsCurrentTopologyRunning")
            End If

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' If a designer tab already has exactly this path, that tab is selected instead of opening a
    ''' second copy. The comparison is plain string equality, so the same file written as a
    ''' different path string is opened again.
    ''' </summary>
    Private Function LoadTopologyFromFile(ByVal pFilePath As String) As Boolean
        For index As Integer = 0 To NetDesigner.Topologies.Count - 1
            If NetDesigner.Topologies(index).TopologyFilePath = pFilePath Then
                NetDesigner.SetSelectedTab(index)
                SelectComponent(ActiveComponentType.NetworkDesigner)
                Return True
            End If
        Next

        If Not IO.File.Exists(pFilePath) Then
            NetSimMessageBox.Show(Me, "The specified file no longer exists.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End If

        Dim obj As Sim = Nothing
        Dim loadFile As Boolean = Sim.FromFile(obj, pFilePath)
        Dim loadedSim As Sim

        If loadFile Then
            loadedSim = obj
            NetDesigner.LoadTopology(pFilePath, loadedSim.Topology.Data, False)
            ' The loaded Sim is kept on the topology so that GetSimFromTopology can reuse its
            ' saved network and device configurations when the topology is saved.
            NetDesigner.SelectedTopology.TopFile = loadedSim

            SelectComponent(ActiveComponentType.NetworkDesigner)

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Yes returns whatever SaveLabExecuted returns, so the caller stops only if that result is
    ''' Cancel. Cancel passes through, and any other answer becomes No, which lets the load continue
    ''' without saving.
    ''' </summary>
    Private Function PromptUnsavedLab() As MessageBoxResult
        ' Ask the user if they want to save changes
        Dim result = NetSimMessageBox.Show(Me, "The current lab loaded into the simulator has unsaved changes. Do you want to save those changes before loading another lab?", "Load Lab", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning)

        If result = MessageBoxResult.Yes Then
            Return SaveLabExecuted()

        ElseIf result = MessageBoxResult.Cancel Then
            Return MessageBoxResult.Cancel

        End If

        Return MessageBoxResult.No
    End Function


    ''' <summary>
    ''' Loads a Sim into the engine through a LabLoader shown in a modal progress dialog, so the
    ''' window waits until the dialog closes. The console lists are cleared first, so consoles from
    ''' the previous lab do not remain. The method returns True whenever pLab and the engine exist.
    ''' </summary>
    Private Function LoadLab(ByVal pLab As NetSim.Data.Sim) As Boolean
        If pLab Is Nothing Then
            Return False
        End If

        If mEngine Is Nothing Then
            Return False
        End If

        BlankConsole.Visibility = Windows.Visibility.Visible
        ConsolePanel.Visibility = Windows.Visibility.Hidden

        Consoles.Items.Clear()
        DevicesList.Items.Clear()

        Dim progressBar As New ProgressBar(New LabLoader(mEngine, pLab))
        progressBar.Owner = Me
        progressBar.ShowDialog()

        ' Beginner mode shows the embedded console tabs. Otherwise the engine's telnet interface
        ' is triggered and the embedded tab strip is hidden.
        If IsBeginnerMode Then
            ConsolePanel.Visibility = Windows.Visibility.Visible
            BlankConsole.Visibility = Windows.Visibility.Hidden
        Else
            mEngine.TelnetInterfaceClicked()
            ConsolePanel.Visibility = Windows.Visibility.Visible
            Consoles.Visibility = Windows.Visibility.Hidden
        End If

        mIsLabLoaded = True

        mCurrentLab = pLab
        ' A fresh load clears the unsaved flag. SaveLabToFile needs mIsLabLoaded and mCurrentLab,
        ' which are set here.
        mIsUnsavedChanges = False

        ' When the list has items, selecting index 0 raises DevicesList_SelectionChanged, which
        ' configures the first device.
        DevicesList.SelectedIndex = 0
        SelectComponent(ActiveComponentType.Labs)

        If Common.MyUserSettings().AutoCollapseNavigation Then
            CollapseNavigationPane()
        End If

        Try
            ' Focusing the first console tab throws when no tabs exist; the error is only logged
            ' and the load still counts as a success.
            Consoles.Items.Item(0).Focus()

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try

        Return True
    End Function

#End Region

#Region "Grading"
    ''' <summary>
    ''' Fetches the completed device files for the current lab ID from the active data source and
    ''' falls back to the custom data when that list is empty. These expected files, together with
    ''' the engine's running device names and configs, are converted and passed to a LabGrader owned
    ''' by this window.
    ''' </summary>
    Private Sub GradeLab()
        Dim router_files As List(Of LabFile) = GetActiveDataContext().GetLabCompletedRtrsByID(mCurrentLabID)

        Dim runningConfigs As List(Of String) = mEngine.GetRunningConfigs()

        If router_files.Count = 0 Then
            'Handle lab's that are saved in the Custom database
            router_files = mCustomDM.GetLabCompletedRtrsByID(mCurrentLabID)
        End If

        Dim scoreDisplay As New LabGrader With {
            .Owner = Me
        }

        scoreDisplay.GradeLab(mCurrentLabName, mCurrentLabID, mUser, mEngine.GetRunningDeviceNames(), Common.GetConvertedDataList(router_files), Common.GetConvertedDataList(runningConfigs))
    End Sub
#End Region

    Private Sub SetCurrentLabDescriptionForTree(ByVal description As String)
        ' Raising CurrentDescription makes bindings read the new description right after the field
        ' changes.
        mCurrentLabDescription = description
        NotifyPropertyChanged("CurrentDescription")

    End Sub

#End Region

#Region "File Save/Load"
    ''' <summary>
    ''' Builds a Sim from the loaded lab. The network config and the running device configs come
    ''' from the engine. The topology is the GUID-rewritten text captured at load, or the lab's
    ''' original topology if no new GUIDs were used. Returns False when no lab is loaded or the
    ''' write fails.
    ''' </summary>
    Private Function SaveLabToFile(ByVal pFilePath As String) As Boolean
        If mIsLabLoaded Then
            Dim networkConfig As New SimFile("Configuration", mEngine.GetNetworkConfig(clsMain.NetworkConfigVersionType.DeviceGuidToIpMappings), FileType.LoadingNWC, Common.GetUnixTimestamp(Now))

            Dim runningConfigs As List(Of String) = mEngine.GetRunningConfigs()
            Dim runningUnixDeviceConfigFiles As List(Of SimFile) = Common.GetConvertedFileList(runningConfigs)
            Dim newSimFile As Sim
            If NetMap.SelectedTopology.NewGuidsUsed Then
                ' This topology SimFile is named with the full path, while GetSimFromTopology uses
                ' only the file name.
                newSimFile = New Sim(New SimFile(pFilePath, mCurrentLabTopologyStringWithNewGuids, FileType.Topology, 0))
            Else
                newSimFile = New Sim(mCurrentLab.Topology)

            End If
            newSimFile.SetNetworkConfigurations(networkConfig, runningUnixDeviceConfigFiles)

            ' Marking the file as a database lab with the current ID and viewer page is what lets
            ' LoadLabFromFile find the guide and reopen it at the same page. A lab loaded from a
            ' non-database file saves Guid.Empty here.
            newSimFile.IsDBLab = True
            newSimFile.DBLabID = mCurrentLabID
            newSimFile.LabPage = DocumentViewer1.MasterPageNumber


            If Sim.ToFile(newSimFile, pFilePath) Then
                ' The unsaved flag is cleared only after a successful write.
                mIsUnsavedChanges = False
                Return True
            Else
                Return False

            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Serializes a designer topology under the file's name and attaches configurations from one of
    ''' two sources. A read-only topology while a topology is running takes live configs from the
    ''' engine. Otherwise the configs are copied from the Sim remembered in TopFile. With neither,
    ''' only the topology is saved.
    ''' </summary>
    Private Function GetSimFromTopology(ByRef pTopology As Topology, ByVal pFilePath As String) As Sim
        Dim pFileName As String = IO.Path.GetFileName(pFilePath)

        Dim tfile As SimFile = New SimFile(pFileName, pTopology.FileManager.WriteTopologyToString(pTopology), FileType.Topology, 0)
        Dim newSim As Sim = New Sim(tfile)

        Dim nwc As SimFile
        Dim rtrs As List(Of SimFile)

        If pTopology.IsReadOnly And mTopologyIsRunning Then

            nwc = New SimFile("Configuration", mEngine.GetNetworkConfig(clsMain.NetworkConfigVersionType.DeviceGuidToIpMappings), FileType.LoadingNWC, Common.GetUnixTimestamp(Now))
            Dim runningConfigs As List(Of String) = mEngine.GetRunningConfigs()
            rtrs = Common.GetConvertedFileList(runningConfigs)
            newSim.SetNetworkConfigurations(nwc, rtrs)


        ElseIf pTopology.TopFile IsNot Nothing Then
            Dim top As Sim = TryCast(pTopology.TopFile, Sim)

            If top IsNot Nothing Then
                nwc = top.Nwc
                ' The device-file list is copied into a new list, so the new Sim does not share
                ' the list object with the old TopFile.
                rtrs = New List(Of SimFile)(top.Rtrs)

                newSim.SetNetworkConfigurations(nwc, rtrs)

            End If

        End If

        Return newSim

    End Function

    Private Function SaveTopologyToFile(ByRef pTopology As Topology, ByVal pFilePath As String) As Boolean
        ' A failed write leaves the changes flag and TopFile unchanged.
        Dim newSim As Sim = GetSimFromTopology(pTopology, pFilePath)

        ' Saving a running topology clears the lab's unsaved flag once the write succeeds.
        If Sim.ToFile(newSim, pFilePath) Then
            If mTopologyIsRunning And pTopology.IsReadOnly Then
                mIsUnsavedChanges = False

            End If
            pTopology.ClearHasChangesFlag()
            ' Replacing TopFile with the Sim just written lets the next save of a stopped topology
            ' reuse these configurations.
            pTopology.TopFile = newSim
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#Region "Consoles"
    ''' <summary>
    ''' The inequality check stops this handler and the ConfigureDevice path from setting each
    ''' other's index back and forth.
    ''' </summary>
    Private Sub Consoles_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Consoles.SelectionChanged
        If (DevicesList.SelectedIndex <> Consoles.SelectedIndex) Then
            DevicesList.SelectedIndex = Consoles.SelectedIndex
        End If
    End Sub

    Private Sub DevicesList_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs) Handles DevicesList.SelectionChanged
        ' A cleared list leaves SelectedItem as Nothing, so no device is configured.
        If DevicesList.SelectedItem IsNot Nothing Then
            ' We need to use SelectedIndex because SelectedItem can sometimes be ambiguous, e.g.
            ' a ListBox with two items whose Content the same string.
            Dim deviceIndex = DevicesList.SelectedIndex
            ConfigureDevice(deviceIndex)
        End If
    End Sub

    ''' <summary>
    ''' Out-of-range indexes, including -1 from an empty selection, are ignored.
    ''' </summary>
    Private Sub ConfigureDevice(ByVal pIndex As Integer)
        If pIndex < 0 Or pIndex >= Consoles.Items.Count Then
            Return
        End If

        If IsBeginnerMode Then
            ' When the device list is not on pIndex, setting it raises
            ' DevicesList_SelectionChanged, which calls back into this method with the list
            ' already on pIndex; returning here avoids doing the work twice.
            If DevicesList.SelectedIndex <> pIndex Then
                DevicesList.SelectedIndex = pIndex
                Return
            End If

            Dim consoleTab As TabItem = DirectCast(Consoles.Items(pIndex), TabItem)
            If consoleTab.Visibility = Windows.Visibility.Collapsed Then
                consoleTab.Visibility = Windows.Visibility.Visible
            End If

            Consoles.SelectedIndex = pIndex
        Else
            ' Telnet session numbers are one-based, so index 0 opens session 1.
            mEngine.Open_Telnet_Session(pIndex + 1)
        End If
    End Sub

#End Region

#Region "Network Configuration"
    Private Sub CheckMinimumLabRequirements(ByVal pLabID As Guid)
        ' Check if the current variables hold the required SKUs for this lab

        If Not IsMinimumSkuMet(pLabID) Then
            ' IT is not
            NetSimMessageBox.Show(Me, "You do not have the minimum NetSim product to complete this lab. One or more commands may not work as expected. Please verify you have entered all NetSim activation keys in Help -> Activate Keys.", "Product Requirement Check Failed", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub
    ''' <summary>
    ''' Checks tiers in a fixed order. If the lab's SKUs contain any of the first three codes, the
    ''' SKU for the CCNP version must be activated. If not, any of the next two requires the CCNA
    ''' SKU, and then either of the last two requires the CCENT SKU. A list that holds none of these
    ''' returns True, and an empty list returns False. For example, a list with both a 2001xx and a
    ''' 1001xx code checks only the CCNA SKU.
    ''' </summary>
    Private Function IsMinimumSkuMet(ByVal pLabID As Guid) As Boolean
        Dim pMinimumSku As List(Of String) = mStandardDM.GetAssociatedSkusForLab(pLabID)
        If pMinimumSku.Count > 0 Then
            If Not pMinimumSku.Contains("CIS-NS-LP-CW-300101-01") AndAlso
             Not pMinimumSku.Contains("CIS-NS-LP-CW-300115-01") AndAlso
             Not pMinimumSku.Contains("CIS-NS-LP-CW-300135-01") Then

                If Not pMinimumSku.Contains("CIS-NS-LP-CW-200101-01") AndAlso
                   Not pMinimumSku.Contains("CIS-NS-LP-CW-200105-01") Then

                    If Not pMinimumSku.Contains("CIS-NS-LP-CW-100101-01") AndAlso
                       Not pMinimumSku.Contains("CIS-NS-LP-CW-100105-01") Then

                        Return True

                    Else
                        Return mSystemManager.GetActivatedSkus().Contains(Licensing.ActivationManager.GetSkuForVersion(nsEngine.Activation.ProductVersionType.CCENT))

                    End If

                Else
                    Return mSystemManager.GetActivatedSkus().Contains(Licensing.ActivationManager.GetSkuForVersion(nsEngine.Activation.ProductVersionType.CCNA))

                End If

            Else
                Return mSystemManager.GetActivatedSkus().Contains(Licensing.ActivationManager.GetSkuForVersion(nsEngine.Activation.ProductVersionType.CCNP))

            End If

        Else
            Return False
        End If

    End Function
#End Region
#Region "Network Designer"
    Private Sub NetDesigner_DeviceAdded(ByVal pData As Selnero.DeviceSelection, ByVal pName As String, ByVal pDeviceType As String) Handles NetDesigner.DeviceAdded
        ' Every device added in the designer becomes a recent device with ID 0, carrying its name,
        ' type and selection data.
        Dim newDevice As New Miscellaneous.RecentDevice
        newDevice.ID = 0
        newDevice.Name = pName
        newDevice.DeviceType = pDeviceType
        newDevice.DeviceData = pData

        AddRecentDevice(newDevice)
    End Sub
    Private Sub NetDesigner_ClearDeviceClicked() Handles NetDesigner.ClearDeviceClicked
        ExecuteClearCommand()
    End Sub
    Private Sub NetDesigner_CurrentTopologyChanged() Handles NetDesigner.CurrentTopologyChanged
        NotifyPropertyChanged("IsCurrentTopologyRunning")
    End Sub
    Private Sub NetDesigner_CloseTopologyClicked(ByRef pTopology As Topology) Handles NetDesigner.CloseTopologyClicked
        ' Cancel keeps the tab open. Yes saves through SaveTopologyExecuted and then closes the
        ' tab, and No closes it without saving.
        If pTopology.HasChanges Then
            Dim result = NetSimMessageBox.Show(Me, String.Format("Do you want to save ""{0}"" before closing?", pTopology.TopologyName), "Selnero NetSim", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning)

            If result = MessageBoxResult.Cancel Then
                Return
            ElseIf result = MessageBoxResult.Yes Then
                ' saving file
                SaveTopologyExecuted(pTopology)
            End If
        End If

        ' The tab is found by reference identity, not by name or path.
        For index As Integer = 0 To NetDesigner.Topologies.Count - 1
            If NetDesigner.Topologies(index) Is pTopology Then
                NetDesigner.CloseTab(index)
                Exit For
            End If
        Next
    End Sub
    Private Sub NetDesigner_HasChangesChanged() Handles NetDesigner.HasChangesChanged
        ' Command availability is re-evaluated so that commands depending on the topology's change
        ' state update their enabled state.
        ForceCanExecuteReevaluation()
    End Sub
#End Region

    Public ReadOnly Property CompilerTree As ViewModel.LabTreeViewModel
        Get
            ' Created on first read. The handlers are attached only once, because later reads
            ' return the cached instance. The tree uses the custom data and the custom SKUs.
            If mCompilerTree Is Nothing Then
                Dim provider = New LabTreeDataProvider(mCustomDM, DataManagement.GetCustomSkus())
                mCompilerTree = New ViewModel.LabTreeViewModel("Compiler", provider)
                AddHandler mCompilerTree.SelectedItemChanged, AddressOf Me.CustomItemSelected
                AddHandler mCompilerTree.SelectedItemExecuted, AddressOf Me.LabItemExecuted
            End If

            Return mCompilerTree
        End Get

    End Property

    ''' <summary>
    ''' All three selection IDs are cleared first, so at most one holds the selected ID. The parent
    ''' ID is recorded for every item type.
    ''' </summary>
    Private Sub CustomItemSelected(sender As Object, e As ViewModel.LabItemEventArgs)
        mSelectedLabPack = Guid.Empty
        mSelectedSection = Guid.Empty
        mSelectedLab = Guid.Empty
        mSelectedParent = e.ParentID
        Select Case e.ItemType
            Case ViewModel.LabItemTypeEnum.LabPack
                mSelectedLabPack = e.ID
            Case ViewModel.LabItemTypeEnum.Section
                mSelectedSection = e.ID
            Case ViewModel.LabItemTypeEnum.Lab
                mSelectedLab = e.ID
        End Select

        SetCurrentLabDescriptionForTree(e.Description)

    End Sub

End Class
