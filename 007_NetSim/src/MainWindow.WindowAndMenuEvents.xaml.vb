' Runs the main window's start-up and shut-down and its menu and dialog commands. On load it runs
' activation through the wizard, the activation window or a continue-demo prompt, opens any lab or
' file named at start-up, and starts an update check or, in license-server mode, a content
' download. It may also show release notes. The Closed handlers of the activation windows rebuild
' mUser, re-run the update check and parser loader, and download content when the activated SKUs
' change. On closing it confirms exit and offers to save changes, then writes the recent and saved
' lists to XML along with placement and settings.
Imports NetSim.Activation.UI
Imports Selnero.NetworkDesigner.Miscellaneous
Imports nsEngine.Activation
Imports System.ComponentModel


Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Selnero.NetworkDesigner.TopologyManagement
Imports NetSim.DocViewer
Imports NetSim.Data
Imports NetSim.AutomatedRegressionTester
Imports NetSim.Caching
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CytaFen.Activation
Imports System.Windows.Controls.Primitives
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "MainWindow Events"

    ''' <summary>
    ''' Every exit prompt runs before anything is written. A Cancel from any prompt sets e.Cancel
    ''' and nothing is saved. Lists, placement and settings are saved only when all prompts pass,
    ''' and on an update-driven close the updater is then launched.
    ''' </summary>
    Private Sub MainWindow_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim cancelClose As Boolean = False

        ' A close caused by an unfinished activation skips all prompts and all saving.
        ' ActivationWizardClosed sets this flag just before calling Close.
        If mIsDeactivationClosing Then Return

        ' An update-driven close skips the exit confirmation but still offers the save prompts
        ' below.
        If Not mIsUpdateClosing Then
            ' The confirmation appears only while DontConfirmClose is False, and the SettingHook
            ' passes that setting's name to the dialog. Any answer other than Yes cancels the
            ' close.
            If Not Common.MyUserSettings.DontConfirmClose AndAlso NetSimMessageBox.Show(Me, "Are you sure you want to exit?", "Selnero NetSim", MessageBoxButton.YesNo, MessageBoxImage.Warning, New SettingHook(Of Boolean)("DontConfirmClose")) <> MessageBoxResult.Yes Then
                cancelClose = True
            End If
        End If


        'Prompt to save any unsaved topologies
        If Not cancelClose Then
            Dim result As MessageBoxResult

            For Each top As Topology In NetDesigner.Topologies
                ' While a topology is running, a read-only topology is offered for saving even
                ' when it has no changes.
                If top.HasChanges OrElse (top.IsReadOnly AndAlso mTopologyIsRunning) Then
                    result = NetSimMessageBox.Show(Me, "Do you want to save " & Chr(34) & top.TopologyName & Chr(34) & " before exiting?" _
                                                   , "Selnero NetSim" _
                                                   , MessageBoxButton.YesNoCancel _
                                                   , MessageBoxImage.Exclamation)
                    ' Yes saves this topology and moves to the next one, and No skips it. Cancel
                    ' leaves the loop at once, so later topologies are not asked about.
                    If result = MessageBoxResult.Yes Then
                        SaveTopologyExecuted(top)
                    ElseIf result = MessageBoxResult.Cancel Then
                        cancelClose = True
                        Exit For
                    End If
                End If

            Next
        End If

        'Prompt to save current lab if it has unsaved changes.
        If Not cancelClose AndAlso mIsLabLoaded AndAlso mIsUnsavedChanges Then
            ' This is reached only if no topology prompt was cancelled. Yes saves the lab through
            ' SaveLabExecuted and Cancel stops the close.
            Dim result As MessageBoxResult = NetSimMessageBox.Show(Me, String.Format("Do you want to save lab ""{0}"" before exiting?", mCurrentLabName), "Selnero NetSim", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation)
            If result = MessageBoxResult.Yes Then
                SaveLabExecuted()
            ElseIf result = MessageBoxResult.Cancel Then
                cancelClose = True
            End If
        End If

        ' Setting e.Cancel keeps the window open. The Else branch is the only place this handler
        ' writes anything to disk.
        If cancelClose Then
            e.Cancel = True
        Else
            ' Each Save call overwrites its XML file with the current contents of the matching
            ' collection, so the four lists must have been read in before the window closes.
            SaveRecentLabs()
            SaveSavedLabs()


            SaveRecentDevices()
            SaveSavedTopologies()


            ' In restricted mode the lab packs are truncated before the custom data manager is
            ' saved.
            If mSystemManager.IsDalnoDexRestricted Then
                mCustomDM.TruncateLabPacks()
                mCustomDM.Save()
            End If

            ' Window placement is stored in My.Settings, separately from the user settings saved
            ' below.
            My.Settings.MainWindowPlacement = Common.GetPlacement(Me)

            ' Cached data is uploaded only while caching is on. Turning caching off is handled in
            ' PreferencesCommand_Executed.
            If Common.MyUserSettings().DataCachingEnabled = True Then
                NetSimCacher.GetInstance().Upload(mUser)
            End If

            Common.MyUserSettings.Save()


            ' After an update-driven close the updater is started. If it fails to start, the error
            ' is only logged, so the window still closes.
            If mIsUpdateClosing Then
                Try
                    Process.Start(Common.MyUpdaterPath())
                Catch ex As Exception
                    Application.Logger.Error(ex.ToString())
                End Try
            End If
        End If
    End Sub

    Private Sub MockWindow6_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        ' Oem3 is the backquote/tilde key on a US layout. It toggles the menu bar between Visible
        ' and Collapsed, but only while AutoHideMenu is on.
        If e.Key = Key.Oem3 Then
            If Common.MyUserSettings().AutoHideMenu Then
                If MainMenuBar.Visibility = Windows.Visibility.Visible Then
                    MainMenuBar.Visibility = Windows.Visibility.Collapsed
                Else
                    MainMenuBar.Visibility = Windows.Visibility.Visible
                End If
            End If
        End If
    End Sub

    Private Sub CollapseNavigationPane()
        ' Narrows the left column to a fixed 30-pixel strip instead of hiding it.
        MainContentLeftColumn.Width = New GridLength(30, GridUnitType.Pixel)
    End Sub

    Private Sub About_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim aboutWindow As New About(mSystemManager)
        aboutWindow.Owner = Me
        ' The handler is attached only while the modal About dialog is open and removed after
        ' ShowDialog returns, so it is not left attached to that dialog instance.
        AddHandler aboutWindow.ShowSulaRequested, AddressOf ShowLicenseAgreement
        aboutWindow.ShowDialog()
        RemoveHandler aboutWindow.ShowSulaRequested, AddressOf ShowLicenseAgreement
    End Sub
    Private Sub ReleaseNotes_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim releaseNotesWindow As New ReleaseNotesWindow
        releaseNotesWindow.Owner = Me
        releaseNotesWindow.ShowDialog()
    End Sub
    Private Sub ShowLicenseAgreement()
        ' Shows the license agreement modally when the About dialog raises ShowSulaRequested.
        Dim license As New LicenseAgreement(LicenseAgreement.LicenseType.Sula)
        license.ShowDialog()
    End Sub

    Private Sub PackageLogFiles_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Nothing happens when the logs directory does not exist.
        If Directory.Exists(Common.MyLogsDirectory) Then

            Dim archiveDialog As New System.Windows.Forms.SaveFileDialog
            archiveDialog.Title = "Save Log Files"
            archiveDialog.Filter = "All Files (*.*)|*.*"
            ' The default name ends in ".zip" and carries a timestamp to the minute.
            archiveDialog.FileName = String.Format("NetSimLogs_{0}.zip", DateTime.Now.ToString("yyyyMMddHHmm"))
            archiveDialog.InitialDirectory = Common.MyUserNetSimDocumentsDirectory
            ' The archive is written only when the user confirms. Because the filter allows any
            ' file, the chosen name need not keep the .zip ending.
            If archiveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The whole logs directory is packed into the chosen file, and the success message
                ' follows once the call returns.
                Common.GetArchiver().CreateFromDirectory(Common.MyLogsDirectory, archiveDialog.FileName)
                NetSimMessageBox.Show(Me, String.Format("Log files archived to '{0}' successfully.", archiveDialog.FileName), "Package Log Files", MessageBoxButton.OK, MessageBoxImage.None)
            End If

        End If
    End Sub

    Private Sub SubmitTicket_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Opens the support URL from application settings through the shell.
        LaunchExternalDoc(My.Settings.SupportTicketUrl)
    End Sub

    Private Sub ProxySettings_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Opens preferences on its ProxySettings page. Whatever the user saved there is read back
        ' from user settings after the modal dialog returns.
        Dim proxySettingsWindow As New Preferences
        proxySettingsWindow.Owner = Me
        proxySettingsWindow.ShowDialog("ProxySettings")

        'Update the system manager proxy settings
        Dim method As ProxyMethodEnum

        ' Maps the stored ProxyConnection text onto ProxyMethodEnum. Only "Manual" and "Auto"
        ' match exactly; every other value is treated as Direct.
        Select Case Common.MyUserSettings().ProxyConnection
            Case "Manual"
                method = ProxyMethodEnum.Manual
            Case "Auto"
                method = ProxyMethodEnum.Auto

                ' Auto makes the process-wide default proxy the system proxy with the logged-on
                ' user's credentials, so later WebRequest calls follow the system settings.
                System.Net.WebRequest.DefaultWebProxy = System.Net.WebRequest.GetSystemWebProxy
                System.Net.WebRequest.DefaultWebProxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            Case Else 'Direct
                ' Direct clears the process default proxy. Manual leaves the process default
                ' untouched and passes its details only to the system manager.
                method = ProxyMethodEnum.Direct
                System.Net.WebRequest.DefaultWebProxy = Nothing
        End Select

        ' The system manager receives every stored proxy field whatever the method, so Auto and
        ' Direct also pass along the address and credentials.
        mSystemManager.SetProxy(method, Common.MyUserSettings().ProxyAddress, Common.MyUserSettings().ProxyPort, Common.MyUserSettings().ProxyUsername, Common.MyUserSettings().ProxyPassword, Common.MyUserSettings().ProxyDomain)

    End Sub

    Private Sub PreferencesCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        ' The caching flag is captured before the dialog opens so that a change can be detected
        ' after it closes.
        Dim oldCachingValue As Boolean = Common.MyUserSettings().DataCachingEnabled
        Dim preferencesDlg As New Preferences
        preferencesDlg.Owner = Me

        preferencesDlg.ShowDialog()

        ' Only a switch from enabled to disabled sends a single OptedOut record. Enabling sends
        ' nothing here; uploads then happen on close.
        If Not oldCachingValue = Common.MyUserSettings().DataCachingEnabled Then
            If Common.MyUserSettings().DataCachingEnabled = False Then
                ' Both Email and Username of the record are filled from the user's email address.
                NetSimCacher.GetInstance().UploadSingle(mUser, New OptedOut With {.Email = mUser.Email, .Username = mUser.Email})
            End If
        End If
    End Sub

    Private Sub PreferencesCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' Preferences can be opened at any time.
        e.CanExecute = True
    End Sub

#End Region

#Region "Command Launched from the Entry Pane"

    Private Sub SelectComponent(ByVal pComponent As ActiveComponentType)
        ' The enum's numeric value is used directly as the list index, so the enum order must
        ' match the item order in ComponentSelect.
        ComponentSelect.SelectedIndex = pComponent
    End Sub

#End Region




    Private Sub SettingsButton2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SettingsButton2.Click
        Dim showSettings As New Preferences
        showSettings.Owner = Me
        ' Opens preferences directly on its Console page.
        showSettings.ShowDialog("Console")
    End Sub


    ''' <summary>
    ''' Activation runs first, because its outcome decides whether the update check runs and whether
    ''' release notes are shown.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim showReleaseNotes As Boolean = False
        Dim isContinueDemoSelected As Boolean = False

        ' The activation wizard and the continue-demo prompt are exclusive, and the wizard is
        ' shown modally.
        If mDisplayActivationWizard Then
            DisplayActivationWizard()
        Else

            If mDisplayContinueDemoPrompt Then
                If Application.StartupArgs.StartupMode = NetSimStartupArgs.StartupModeEnum.LicenseServer Then
                    'We are running NetSim as a license server client and the demo period has expired
                    'Don't attempt to display the continue demo prompt.
                    'This is being done so that NetSim won't hang while trying to launch a UI element
                    isContinueDemoSelected = True
                ElseIf NetSimMessageBox.Show(Me, "Do you want to continue using NetSim in demo mode?", "Selnero NetSim", MessageBoxButton.YesNo, MessageBoxImage.None) = Windows.MessageBoxResult.No Then
                    ' No opens the activation window. Yes keeps demo mode and allows the update
                    ' check below.
                    DisplayActivationWindow()
                Else
                    isContinueDemoSelected = True
                End If
            End If

        End If

        ' A lab ID from the start-up arguments takes precedence over a file path, so at most one
        ' of them is loaded.
        If Application.StartupArgs.IsLabToLoad Then
            LaunchLabFromCommandLineArgument(Application.StartupArgs.LabToLoadID)

        ElseIf (Application.StartupArgs.IsFileToLoad) Then
            LaunchFileFromCommandLineArgument(Application.StartupArgs.FileToLoad)
        End If

        'Don't check for updates if we are in License Server mode
        If Not Application.StartupArgs.StartupMode = NetSimStartupArgs.StartupModeEnum.LicenseServer AndAlso (isContinueDemoSelected OrElse Not mDisplayActivationWizard) AndAlso Common.MyUserSettings.CheckForUpdates Then
            'don't run updates check if user already went through activation wizard
            CheckForUpdates()
        ElseIf Application.StartupArgs.StartupMode = NetSimStartupArgs.StartupModeEnum.LicenseServer Then
            'Are running in License Server Mode
            Application.Logger.Debug("checking if display activation window is false")
            ' Even in license-server mode, when no activation is pending, content is downloaded if
            ' the servers can be reached. Any exception is logged and start-up continues.
            If Not mDisplayActivationWizard Then
                'It's possible we are running off of a license server, but don't know it.
                'Let's try connecting to the Selnero License Servers and at least do basic updates checking.
                Try
                    Application.Logger.Debug("checking if able to connect to selnero servers")
                    If mSystemManager.Activation.ableToConnectToSelneroServers Then
                        DownloadActivatedContent()
                    Else
                        Application.Logger.Debug("License Server client is not connected to the Internet.")
                    End If
                Catch ex As Exception
                    Application.Logger.Info(String.Format("License Server Client unable to check for new lab content: {0}", ex.Message))
                    Application.Logger.Debug(ex.ToString())
                End Try
            End If

        End If

        'don't show release notes if login button is showing
        If Not mDisplayActivationWizard AndAlso Not mDisplayContinueDemoPrompt Then
            ' Only the major and minor numbers count, so 9.2.1 and 9.2.5 both give "9.2" and do
            ' not show the notes again, while a move to 9.3 does.
            Dim versionStr As String = String.Format("{0}.{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
            If Not Common.MyUserSettings().ApplicationVersion = versionStr Then
                showReleaseNotes = True
                ' The stored version is updated even when DisplayReleaseNotes is off, so a version
                ' the user has already run never shows its notes later.
                Common.MyUserSettings().ApplicationVersion = versionStr
            End If
            If showReleaseNotes AndAlso Common.MyUserSettings.DisplayReleaseNotes Then
                Dim releaseNotesWindow As New ReleaseNotesWindow
                releaseNotesWindow.Owner = Me
                releaseNotesWindow.ShowDialog()
            End If
        End If

        ' The help overlay is skipped when the wizard has already started closing the window.
        If Not mIsDeactivationClosing AndAlso Not Common.MyUserSettings().DisableTips Then
            EnableInitialHelpOverlay()
        End If


    End Sub

    ''' <summary>
    ''' Appends the minimum product SKUs to the activated SKUs and skips duplicates. For example,
    ''' activated {A, B} plus minimum {B, C} gives {A, B, C}, with the activated order kept.
    ''' </summary>
    Private Function GetSkusToUpdate() As List(Of String)
        Dim identifierList As List(Of String) = NetSim.Data.DataManagement.GetMinimumProductSkus
        Dim productSkus As List(Of String) = mSystemManager.GetActivatedSkus()

        For Each item In identifierList
            If Not productSkus.Contains(item) Then
                productSkus.Add(item)
            End If
        Next

        Return productSkus
    End Function

    Private Sub CheckForUpdates()
        'Start checking for updates in the background
        mUpdateCheckWorker = New UpdateCheckWorker(mSystemManager.ProductVersion, GetSkusToUpdate(), mUser)
        AddHandler mUpdateCheckWorker.Complete, AddressOf CheckForUpdatesFinished
        mUpdateCheckWorker.Start()
    End Sub

    Private Sub CheckForUpdatesFinished()

        ' The handler is detached first, so the finished worker no longer calls into this window.
        RemoveHandler mUpdateCheckWorker.Complete, AddressOf CheckForUpdatesFinished

        mIsUpdateAvailable = mUpdateCheckWorker.IsUpdate
        ' Raising the notification lets bindings on IsUpdateAvailable pick up the worker's result.
        NotifyPropertyChanged("IsUpdateAvailable")

        Application.Logger.Debug("Check for updates worker returned: " & mIsUpdateAvailable.ToString)

    End Sub
    Private Sub DisplayActivationWindow()
        mActivationWindow = New NetSim.Activation.UI.View.ActivateWindowView(Me)
        mActivationWindowVM = New NetSim.Activation.UI.ViewModel.ActivateWindowViewModel(mSystemManager, Me)

        'capture the previous list of product identifiers
        mPreviousProductSkus = mSystemManager.GetActivatedSkus()

        ' The Closed handler compares the SKUs after activation with the snapshot above to decide
        ' whether to download content.
        AddHandler mActivationWindow.Closed, AddressOf ActivationWindowClosed
        mActivationWindow.DataContext = mActivationWindowVM

        '''SHOW WINDOW HERE
        mActivationWindow.Owner = Me

        ' The activation window is modal, so its Closed handler runs before the caller continues.
        mActivationWindow.ShowDialog()
    End Sub

    Private Sub ActivationWindowClosed(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler mActivationWindow.Closed, AddressOf ActivationWindowClosed

        Dim mVersionChanged As Boolean

        'Check if user authentication changed
        If Not mUser.Version = mSystemManager.ProductVersion Then
            ' mVersionChanged is set only when the old version was Standard and the product
            ' version now differs, and only that case re-runs the parser loader.
            If mUser.Version = nsEngine.Activation.ProductVersionType.Standard Then
                mVersionChanged = True
            End If
            ' Any version change rebuilds mUser from the activation manager's stored credentials,
            ' then notifies bindings and starts a new update check.
            mUser = New User(mSystemManager.ActivationManager.GetUserEmail(), mSystemManager.ActivationManager.GetUserPwd(), mSystemManager.ProductVersion)
            NotifyPropertyChanged("IsUserAuthenticated")
            CheckForUpdates()
            If mVersionChanged Then
                'The activation wizard can get launched on install after the Parser Loader has already loaded parser nodes
                'since it is a possibility, rerun the Parser Loader to possibly add more parser nodes for the new user's version
                ReinitializeParser()
            End If
        End If

        ' Compares the activated SKUs now with the snapshot taken before the window opened.
        If Not ProductSkuListsEqual(mSystemManager.GetActivatedSkus, mPreviousProductSkus) Then
            'New Sku product identifiers have been added - download new content that may be available
            DownloadActivatedContent()
        End If
    End Sub

    Private Sub DisplayActivationWizard()
        mActivationWizard = New NetSim.Activation.UI.View.MainWindow
        mActivationWizardVM = New NetSim.Activation.UI.ViewModel.MainWindowViewModel(mSystemManager, Me)
        AddHandler mActivationWizard.Closed, AddressOf ActivationWizardClosed
        mActivationWizard.DataContext = mActivationWizardVM

        mActivationWizard.Owner = Me
        ' The wizard is modal, and ActivationWizardClosed does all the follow-up work.
        mActivationWizard.ShowDialog()
    End Sub

    Private Sub ActivationWizardClosed(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler mActivationWizard.Closed, AddressOf ActivationWizardClosed

        ' IsFinished separates a completed activation from a wizard closed without activating.
        If mActivationWizardVM.IsFinished Then
            'Re-initialize the user object
            mUser = New User(mSystemManager.ActivationManager.GetUserEmail(), mSystemManager.ActivationManager.GetUserPwd(), mSystemManager.ProductVersion)
            NotifyPropertyChanged("IsUserAuthenticated")

            ' IsFirstRun is cleared only after a finished activation.
            Common.MyUserSettings.IsFirstRun = False
            ' An online activation downloads content, which then refreshes the tree. An offline
            ' activation only refreshes the tree from what is already stored locally.
            If Not mActivationWizardVM.IsOfflineActivation Then
                DownloadActivatedContent()
            Else
                RefreshStandardTreeDataContext("")
            End If


            ' Here the parser loader re-runs for any non-demo activation, not only on the version
            ' change checked in ActivationWindowClosed.
            If Not mSystemManager.IsDemo Then
                ReinitializeParser()

                'The activation wizard can get launched on install after the Parser Loader has already loaded parser nodes
                'since it is a possibility, rerun the Parser Loader to possibly add more parser nodes for the new user's version

            End If

            If Common.MyUserSettings().CheckForUpdates Then
                'don't run updates check if user already went through activation wizard
                CheckForUpdates()
            End If
        Else
            'The user has selected to not use a product key and not activate NetSim
            'Close the application
            NetSimMessageBox.Show(Me, "NetSim will now close", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None)
            ' Setting this flag before Close makes MainWindow_Closing return at once, without the
            ' exit prompt or saving, and stops Loaded from enabling the help overlay.
            mIsDeactivationClosing = True
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Downloads lab content for the activated and minimum SKUs into the standard database behind a
    ''' modal progress window, then refreshes the tree to show new labs.
    ''' </summary>
    Private Sub DownloadActivatedContent()
        Dim cstring As String = Common.MyStandardDBConnectionString

        Dim proxy As CytaFen.Proxy = mSystemManager.GetProxy()

        Dim worker As New LabDownloader(cstring, GetSkusToUpdate)

        ' Only a manual proxy is handed to the downloader; for other methods no proxy is set on
        ' it.
        If proxy.Method = CytaFen.Activation.ProxyMethodEnum.Manual Then

            If Not String.IsNullOrEmpty(proxy.Port) Then
                ' The port is appended to the address, so host "proxyhost" with port 8080 becomes
                ' "proxyhost:8080". The address is left as it is when there is no port.
                proxy.Address = proxy.Address & ":" & proxy.Port
            End If

            Dim x As New NetsimUpdater.nsProxy(proxy.Address, proxy.UserName, proxy.UserPass, proxy.Domain)

            'HotFix for Proxy-Server fail
            If worker.SetProxy(x) = False Then
                Application.Logger.Debug("could not set proxy")
            End If

        End If

        ' ShowDialog blocks here until the progress window closes, so the tree is refreshed only
        ' after that.
        Dim progressDialog As New ProgressBar(worker)
        progressDialog.Owner = Me
        progressDialog.Topmost = True
        progressDialog.ShowDialog()

        'Refresh the standard tree view to include any new labs
        RefreshStandardTreeDataContext("")

    End Sub

    Private Sub ReinitializeParser()
        ' Runs the parser loader for the system manager behind a modal progress window owned by
        ' this one.
        Dim parserWorker As New ParserLoader(mSystemManager)
        Dim parserLoaderProgress As New ProgressBar(parserWorker)
        parserLoaderProgress.Owner = Me
        'don't set ShowInTaskBar, buggy
        parserLoaderProgress.ShowDialog()
    End Sub

    Private Sub NetSim8ImportWizardMI_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim importWizard As New NetSim8Importer
        Dim rtrFileCount As Integer
        Dim missingFiles As Boolean = False
        importWizard.Owner = Me

        ' ShowDialog returns a nullable Boolean. Only True goes on; False or no result imports
        ' nothing.
        If importWizard.ShowDialog() Then

            'Create a new topology
            Dim newTopology As SimFile = Common.ReturnNewFile(importWizard.TopologyLocation, FileType.Topology)

            Dim newSim As New Sim(newTopology)

            'Read the network configurations for the topology
            If Not String.IsNullOrEmpty(importWizard.NetworkConfigLocation) Then
                Dim networkConfig As SimFile = Common.ReturnNewFile(importWizard.NetworkConfigLocation, FileType.LoadingNWC)
                Dim rtrFiles As List(Of SimFile) = New List(Of SimFile)


                ' The device count read from the network config file sets how many numbered .rtr
                ' files are expected.
                rtrFileCount = Common.ReturnNetworkConfigurationDeviceCount(importWizard.NetworkConfigLocation)

                ' Each device file sits beside the config file and is named with the config's base
                ' name plus the index, so "Lab.netsim" with i = 2 gives "Lab2.rtr". The first
                ' missing file sets missingFiles and ends the loop, keeping the files found so
                ' far.
                For i As Integer = 1 To rtrFileCount
                    'ex:  C:\Selnero NetSim 8.0 User Files\Completed Networks\Network Config 1, 5, and 6\Network Config -1, 5, and 6.netsim
                    'ex2: C:\Selnero NetSim 8.0 User Files\Completed Networks\Network Config 1, 5, and 6\Network Config -1, 5, and 61.rtr
                    Dim newFile As String = Path.GetDirectoryName(importWizard.NetworkConfigLocation) & "\" & Path.GetFileNameWithoutExtension(importWizard.NetworkConfigLocation) & i & ".rtr"
                    If File.Exists(newFile) Then
                        Dim fileToAdd As SimFile = Common.ReturnNewFile(newFile, FileType.LoadingRTR)
                        ' Ordinals start at zero while file numbers start at 1, so Lab1.rtr gets
                        ' ordinal 0.
                        fileToAdd.Ordinal = i - 1
                        rtrFiles.Add(fileToAdd)
                    Else
                        missingFiles = True
                        Exit For
                    End If
                Next
                ' The configurations are attached even when files are missing; the check below
                ' reports that case.
                newSim.SetNetworkConfigurations(networkConfig, rtrFiles)
            End If

            ' Success needs both a saved file and no missing device files; otherwise the error
            ' message is shown. And evaluates both operands, so ToFile runs in either case.
            If Sim.ToFile(newSim, importWizard.SaveTopologyLocation) And Not missingFiles Then

                NetSimMessageBox.Show(Me, "Files imported and converted successfully!", "Legacy File Conversion Wizard", MessageBoxButton.OK)
            Else
                NetSimMessageBox.Show(Me, "Error saving the topology to the specified location.", "Legacy File Conversion Wizard", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both CLI mode menu items. The sender's name picks Beginner ("Window") or Advanced
    ''' ("Telnet"), and nothing happens when that mode is already set.
    ''' </summary>
    Private Sub CliModeMI_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BeginnerModeMI.Click, AdvancedModeMI.Click
        Dim lMenuItem As MenuItem = TryCast(sender, MenuItem)

        If (lMenuItem IsNot Nothing) Then

            If (lMenuItem.Name = BeginnerModeMI.Name) Then

                If (Common.MyUserSettings().CliMode <> "Window") Then

                    Common.MyUserSettings().CliMode = "Window"
                    NotifyPropertyChanged("IsBeginnerMode")

                    ' The live console is switched only when an engine exists and a lab is loaded;
                    ' otherwise only the setting changes.
                    If (mEngine IsNot Nothing AndAlso mIsLabLoaded) Then

                        mEngine.StandardInterfaceClicked()
                        Consoles.Visibility = Windows.Visibility.Visible
                        BlankConsole.Visibility = Windows.Visibility.Hidden
                    End If

                End If

            ElseIf (Common.MyUserSettings().CliMode <> "Telnet") Then

                Common.MyUserSettings().CliMode = "Telnet"
                NotifyPropertyChanged("IsBeginnerMode")

                If (mEngine IsNot Nothing AndAlso mIsLabLoaded) Then

                    mEngine.TelnetInterfaceClicked()
                    ' The device list index starts at zero and the engine's device numbers start
                    ' at 1, so index 0 opens device 1.
                    mEngine.Open_Telnet_Session(DevicesList.SelectedIndex + 1)
                    ' Telnet mode shows the blank console in place of the built-in console panel.
                    BlankConsole.Visibility = Windows.Visibility.Visible
                    Consoles.Visibility = Windows.Visibility.Hidden

                End If

            End If

        End If
    End Sub

    Private Sub ActivationAlertButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        NetSimMessageBox.Show(Me, "One or more activation keys failed to authenticate. Please check that the key(s) is entered correctly or call customer support for more help.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Warning)
        ' After the warning, the activation window opens so that keys can be entered again.
        DisplayActivationWindow()
    End Sub

    ''' <summary>
    ''' WithEvents lets mViewer_Closed handle this viewer's Closed event while the field holds a
    ''' viewer.
    ''' </summary>
    Private WithEvents mXpsViewer As ExternalXpsViewer


    ''' <summary>
    ''' Opens the link through the shell, and any failure to start it is ignored.
    ''' </summary>
    Public Sub DocumentLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Try
            Process.Start(e.Uri.AbsoluteUri)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' WithEvents wires this viewer's Closed and ConfigureDevice events to the handlers below.
    ''' </summary>
    Private WithEvents mNetMapViewer As ExternalNetMapViewer


    Private Sub mNetMapViewer_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mNetMapViewer.Closed
        ' Restores the NetMap tab and clears the field, and clearing a WithEvents field also
        ' detaches its handlers.
        UnHideLabViewTab(LabViewTab.NetMap)
        mNetMapViewer = Nothing
    End Sub

    Private Sub mNetMapViewer_ConfigureDevice(ByVal deviceID As Integer) Handles mNetMapViewer.ConfigureDevice
        ' The viewer reports device IDs starting at 1 while ConfigureDevice takes an index
        ' starting at 0, so ID 3 configures index 2.
        ConfigureDevice(deviceID - 1)
    End Sub

    Private Sub LoadNewsFeed(Optional ByVal pNewsFeed As XmlNodeList = Nothing)
        ' Uses the feed passed in, or fetches one for mUser when none is given.
        newsItemsControl.ItemsSource = IIf(pNewsFeed Is Nothing, NewsLoader.GetNewsFeed(mUser), pNewsFeed)
    End Sub

    ''' <summary>
    ''' The default news text shows only while the feed has no items to show over it.
    ''' </summary>
    Private Sub CheckNewsFeed()
        txbDefaultNews.Visibility = If(newsItemsControl.HasItems, Visibility.Collapsed, Visibility.Visible)
    End Sub


    Private Sub newsLinkTextBlock_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' The link's Tag holds the news item's XmlElement, and its inner text is the link target.
        Dim textblock As TextBlock = TryCast(sender, TextBlock)
        Dim el As XmlElement = TryCast(textblock.Tag, XmlElement)
        Dim href As String = el.InnerText
        Dim newsUri As Uri = Nothing

        Try
            ' Only absolute http or https links are opened. Anything else, such as a file path or
            ' a mailto link, is logged and ignored.
            If Uri.TryCreate(href, UriKind.Absolute, newsUri) AndAlso _
               (newsUri.Scheme = Uri.UriSchemeHttp OrElse newsUri.Scheme = Uri.UriSchemeHttps) Then
                LaunchExternalDoc(newsUri.AbsoluteUri)
            Else
                Application.Logger.Debug("News link is not a web address: " & href)
            End If
        Catch ex As Exception
            ' Errors while opening the link go to the application's exception handler instead of
            ' escaping the mouse event.
            Application.HandleException(Me, ex)
        End Try
    End Sub

    Private Sub LaunchExternalDoc(ByVal pPath As String)
        ' With UseShellExecute the shell opens the path with its registered handler, so a URL
        ' opens in the default browser.
        Dim lDocViewStartInfo As New ProcessStartInfo(pPath)
        lDocViewStartInfo.UseShellExecute = True
        Process.Start(lDocViewStartInfo)
    End Sub

    ''' <summary>
    ''' Also runs when this window closes. In both cases it restores the LabDocument tab and clears
    ''' the field, which detaches the viewer's handlers.
    ''' </summary>
    Private Sub mViewer_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mXpsViewer.Closed, Me.Closed
        UnHideLabViewTab(LabViewTab.LabDocument)
        mXpsViewer = Nothing
    End Sub

    ''' <summary>
    ''' Backing fields for the recent and saved lists. Each is filled by its Read method and written
    ''' out by its Save method when the window closes.
    ''' </summary>
    Private _RecentLabs As LimitedObservableCollection(Of RecentLabItem), _RecentDevices As LimitedObservableCollection(Of RecentDevice)
    ''' <summary>
    ''' Saved labs and saved topologies share the SavedFileItem item type but are stored in separate
    ''' files.
    ''' </summary>
    Private _SavedLabs, _SavedTopologies As LimitedObservableCollection(Of SavedFileItem)

    Public Property RecentLabs As LimitedObservableCollection(Of RecentLabItem)
        Get
            Return _RecentLabs
        End Get
        Set(value As LimitedObservableCollection(Of RecentLabItem))
            _RecentLabs = value
        End Set
    End Property

    Public Property SavedLabs As LimitedObservableCollection(Of SavedFileItem)
        Get
            Return _SavedLabs
        End Get
        Set(value As LimitedObservableCollection(Of SavedFileItem))
            _SavedLabs = value
        End Set
    End Property


    Public Property RecentDevices As LimitedObservableCollection(Of RecentDevice)
        Get
            Return _RecentDevices
        End Get
        Set(ByVal value As LimitedObservableCollection(Of RecentDevice))
            _RecentDevices = value
        End Set
    End Property

    Public Property SavedTopologies As LimitedObservableCollection(Of SavedFileItem)
        Get
            Return _SavedTopologies
        End Get
        Set(ByVal value As LimitedObservableCollection(Of SavedFileItem))
            _SavedTopologies = value
        End Set
    End Property

    ''' <summary>
    ''' True when the list has any entries, so the list must already have been read in.
    ''' </summary>
    Public ReadOnly Property IsRecentLabs As Boolean
        Get
            Return RecentLabs.Count > 0
        End Get
    End Property

    Public ReadOnly Property IsSavedLabs As Boolean
        Get
            Return SavedLabs.Count > 0
        End Get
    End Property


    Public ReadOnly Property IsRecentDevices As Boolean
        Get
            Return RecentDevices.Count > 0
        End Get
    End Property

    Public ReadOnly Property IsSavedTopologies As Boolean
        Get
            Return SavedTopologies.Count > 0
        End Get
    End Property


    ''' <summary>
    ''' Overwrites the recent labs file with the collection serialized under its runtime type.
    ''' Despite the variable's name, the path is written as a file.
    ''' </summary>
    Private Sub SaveRecentLabs()
        Dim DirPath As String = Common.MyRecentLabsDirectory()
        Using writer As StreamWriter = New StreamWriter(DirPath)
            Dim serializer As XmlSerializer = New XmlSerializer(RecentLabs.GetType)
            serializer.Serialize(writer, RecentLabs)
            writer.Close()
        End Using
    End Sub

    ''' <summary>
    ''' With no argument the list is loaded from its XML file; a collection passed in replaces the
    ''' list as it is.
    ''' </summary>
    Private Sub ReadRecentLabs(Optional ByVal pRecentLabs As LimitedObservableCollection(Of RecentLabItem) = Nothing)
        If pRecentLabs Is Nothing Then
            RecentLabs = RecentLabItem.ReturnRecentLabItemsFromXmlFile(Common.MyRecentLabsDirectory)
        Else
            RecentLabs = pRecentLabs
        End If

    End Sub

    ''' <summary>
    ''' Writes the saved topologies the same way as SaveRecentLabs, to their own file.
    ''' </summary>
    Private Sub SaveSavedTopologies()
        Dim DirPath As String = Common.MySavedTopologiesDirectory()
        Using writer As StreamWriter = New StreamWriter(DirPath)
            Dim serializer As XmlSerializer = New XmlSerializer(SavedTopologies.GetType)
            serializer.Serialize(writer, SavedTopologies)
            writer.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Loads saved topologies from their XML file unless a collection is passed in.
    ''' </summary>
    Private Sub ReadSavedTopologies(Optional ByVal pRecentTopologies As LimitedObservableCollection(Of SavedFileItem) = Nothing)
        If pRecentTopologies Is Nothing Then
            SavedTopologies = SavedFileItem.ReturnSavedFileItemsFromXmlFile(Common.MySavedTopologiesDirectory)
        Else
            SavedTopologies = pRecentTopologies
        End If

    End Sub

    ''' <summary>
    ''' Writes the saved labs list to its own XML file under its runtime type.
    ''' </summary>
    Private Sub SaveSavedLabs()
        Dim DirPath As String = Common.MySavedLabsDirectory()
        Using writer As StreamWriter = New StreamWriter(DirPath)
            Dim serializer As XmlSerializer = New XmlSerializer(SavedLabs.GetType)
            serializer.Serialize(writer, SavedLabs)
            writer.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Loads saved labs from their XML file unless a collection is passed in.
    ''' </summary>
    Private Sub ReadSavedLabs(Optional ByVal pSavedLabs As LimitedObservableCollection(Of SavedFileItem) = Nothing)
        If pSavedLabs Is Nothing Then
            SavedLabs = SavedFileItem.ReturnSavedFileItemsFromXmlFile(Common.MySavedLabsDirectory)
        Else
            SavedLabs = pSavedLabs
        End If
    End Sub

    ''' <summary>
    ''' Writes the recent devices list to its XML file under its runtime type.
    ''' </summary>
    Private Sub SaveRecentDevices()
        Dim dirPath As String = Common.MyRecentDevicesDirectory()
        Using writer As StreamWriter = New StreamWriter(dirPath)
            Dim serializer As XmlSerializer = New XmlSerializer(RecentDevices.GetType)
            serializer.Serialize(writer, RecentDevices)
            writer.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Loads recent devices from their XML file unless a collection is passed in.
    ''' </summary>
    Private Sub ReadRecentDevies(Optional ByVal pRecentDevices As LimitedObservableCollection(Of RecentDevice) = Nothing)
        If pRecentDevices Is Nothing Then
            RecentDevices = Common.ReturnRecentDevicesFromXmlFile(Common.MyRecentDevicesDirectory)
        Else
            RecentDevices = pRecentDevices
        End If
    End Sub
    ''' <summary>
    ''' Marks every key press in these three lists as handled before the lists see it, so their
    ''' built-in keyboard navigation and selection never run.
    ''' </summary>
    Private Sub LabsList_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles SavedTopologiesList.PreviewKeyDown, RecentLabsList.PreviewKeyDown, SavedLabsList.PreviewKeyDown
        e.Handled = True
        'See OnDeviceListPreviewKeyDown
    End Sub


End Class
