' Runs the main window's lifetime and menu actions. On load it may show the activation wizard or a
' demo prompt, then opens any lab or file named on the command line, then either checks for
' updates or, in license-server mode, downloads activated content. On close it asks about saving
' each topology and the loaded lab, then writes the recent and saved lists, user settings and
' cache data, and may start the updater. The activation window and wizard rebuild mUser from their
' Closed handlers and download content when the product SKUs change. The mIsDeactivationClosing
' and mIsUpdateClosing flags, set elsewhere or in the wizard handler, decide which prompts and
' saves the close path runs.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml
Imports System.Xml.Serialization
Imports CytaFen
Imports CytaFen.Activation
Imports Selnero.NetworkDesigner
Imports Selnero.NetworkDesigner.Miscellaneous
Imports Selnero.NetworkDesigner.Networking
Imports Selnero.NetworkDesigner.TopologyManagement
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.View
Imports NetSim.Activation.UI.ViewModel
Imports NetSim.Activation.UI.Updates.Model
Imports NetSim.Caching
Imports NetSim.Data
Imports NetSim.Grade
Imports NetsimUpdater
Imports nsEngine.Activation

Partial Public Class MainWindow2
    Inherits Window


    ''' <summary>
    ''' Cancelling happens only through lCancelClose: a No to the exit prompt or a Cancel on any
    ''' save prompt sets e.Cancel. Every other path falls through to the persistence block.
    ''' </summary>
    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' ActivationWizardClosed sets this flag just before calling Me.Close. Returning here skips
        ' every prompt and also skips all the saving below, so nothing is written to disk on that
        ' exit.
        If mIsDeactivationClosing Then
            Exit Sub
        End If

        Dim lCancelClose As Boolean = False

        ' The exit confirmation is skipped when closing for an update or when DontConfirmClose is
        ' set. The SettingHook passes the DontConfirmClose setting name to the message box. Any
        ' answer other than Yes cancels the close.
        If Not mIsUpdateClosing AndAlso Not Common.MyUserSettings.DontConfirmClose AndAlso
            NetSimMessageBox.Show(Me, "Are you sure you want to exit?", "Selnero NetSim", MessageBoxButton.YesNo, MessageBoxImage.Warning, New SettingHook(Of Boolean)("DontConfirmClose")) <> MessageBoxResult.Yes Then
            'Close canceled due to user choice
            lCancelClose = True
        End If

        If Not lCancelClose Then
            ' Prompt the user to save each topology in the factory
            Dim lDoCancel As Boolean = False
            Dim lResult As MessageBoxResult
            For Each lTopology As Topology In NetDesigner.Topologies
                ' A topology is offered for saving when it has changes, or when it is read-only
                ' while a topology is running. Yes saves it at once, so topologies saved before a
                ' later Cancel stay saved even though the window stays open.
                If lTopology.HasChanges OrElse (lTopology.IsReadOnly AndAlso mTopologyIsRunning) Then
                    lResult = NetSimMessageBox.Show(
                        Me,
                        String.Concat("Do you want to save """, lTopology.TopologyName, """ before exiting?"),
                        "Selnero NetSim",
                        MessageBoxButton.YesNoCancel,
                        MessageBoxImage.Exclamation
                    )
                    If lResult = MessageBoxResult.Cancel Then
                        lCancelClose = True
                        Exit For
                    ElseIf lResult = MessageBoxResult.Yes Then
                        SaveTopologyExecuted(lTopology)
                    End If
                End If
            Next

            ' The lab prompt appears only if no earlier prompt was cancelled and a loaded lab has
            ' unsaved changes.
            If Not lCancelClose AndAlso mIsLabLoaded AndAlso mIsUnsavedChanges Then
                lResult = NetSimMessageBox.Show(
                    Me,
                    "Do you want to save lab """ & mCurrentLabName & """ before exiting?",
                    "Selnero NetSim",
                    MessageBoxButton.YesNoCancel,
                    MessageBoxImage.Exclamation
                )
                If lResult = MessageBoxResult.Cancel Then
                    lCancelClose = True
                ElseIf lResult = MessageBoxResult.Yes Then
                    SaveLabExecuted()
                End If
            End If
        End If

        If lCancelClose Then
            e.Cancel = True
        Else
            ' This block runs only when the close goes ahead. The four list files are written
            ' first, then restricted lab packs, window placement, optional cache upload and user
            ' settings. None of these calls is wrapped in a Try here, so an exception from one of
            ' them stops the ones after it.
            SaveRecentLabs()
            SaveSavedLabs()
            SaveRecentDevices()
            SaveSavedTopologies()
            If mSystemManager.IsBelsaDexHillRestricted Then
                mCustomDM.TruncateLabPacks()
                mCustomDM.Save()
            End If
            My.Settings.MainWindowPlacement = Common.GetPlacement(Me)
            If Common.MyUserSettings().DataCachingEnabled Then
                NetSimCacher.GetInstance().Upload(mUser)
            End If
            Common.MyUserSettings.Save()
            ' mIsUpdateClosing also suppressed the exit confirmation above. If the updater fails
            ' to start, the error is only logged and the window still closes.
            If mIsUpdateClosing Then
                Try
                    Process.Start(Common.MyUpdaterPath)
                Catch ex As Exception
                    Application.Logger.Error(ex.ToString)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Oem3 key toggles the menu bar only while AutoHideMenu is on. With that setting off, the
    ''' key does nothing here.
    ''' </summary>
    Private Sub MockWindow6_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If (e.Key = Input.Key.Oem3) Then
            If (Common.MyUserSettings.AutoHideMenu) Then
                If (MainMenuBar.Visibility = Visibility.Visible) Then
                    MainMenuBar.Visibility = Visibility.Collapsed
                Else
                    MainMenuBar.Visibility = Visibility.Visible
                End If
            End If
        End If
    End Sub


    Private Sub CollapseNavigationPane()
        ' Uses a fixed pixel width, so the pane stays 30 pixels wide whatever the window size.
        MainContentLeftColumn.Width = New GridLength(30, GridUnitType.Pixel)
    End Sub

    Private Sub About_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lAboutWindow As New About(mSystemManager)
        lAboutWindow.Owner = Me
        ' ShowDialog blocks until the About window closes, so the handler is attached only while
        ' the dialog is open and is detached right after.
        AddHandler lAboutWindow.ShowSulaRequested, AddressOf ShowLicenseAgreement
        lAboutWindow.ShowDialog()
        RemoveHandler lAboutWindow.ShowSulaRequested, AddressOf ShowLicenseAgreement
    End Sub

    Private Sub ReleaseNotes_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim lReleaseNotes As New ReleaseNotesWindow
        lReleaseNotes.Owner = Me
        lReleaseNotes.ShowDialog()
    End Sub

    Private Sub ShowLicenseAgreement()
        Dim lSula As New LicenseAgreement(LicenseAgreement.LicenseType.Sula)
        lSula.ShowDialog()
    End Sub

    Private Sub PackageLogFiles_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' If the logs directory does not exist, the method returns silently with no dialog or
        ' message.
        If Not Directory.Exists(Common.MyLogsDirectory) Then
            Return
        End If

        ' The default name carries a year-to-minute stamp, so two packages made in the same minute
        ' get the same suggested name.
        Dim lSaveFileDialog As New Forms.SaveFileDialog With
        {
            .Title = "Save Log Files",
            .Filter = "All Files (*.*)|*.*",
            .FileName = String.Format("NetSimLogs_{0}.zip", Date.Now.ToString("yyyyMMddHHmm")),
            .InitialDirectory = Common.MyUserNetSimDocumentsDirectory
        }
        If lSaveFileDialog.ShowDialog = Forms.DialogResult.OK Then
            ' Archive errors are not caught here. The success message appears only after
            ' CreateFromDirectory returns.
            Common.GetArchiver.CreateFromDirectory(Common.MyLogsDirectory, lSaveFileDialog.FileName)
            NetSimMessageBox.Show(Me,
                                            String.Format("Log files archived to '{0}' successfully.", lSaveFileDialog.FileName),
                                            "Package Log Files",
                                            MessageBoxButton.OK)
        End If
    End Sub

    Private Sub SubmitTicket_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        LaunchExternalDoc(My.Settings.SupportTicketUrl)
    End Sub

    ''' <summary>
    ''' The proxy settings are read back after the dialog closes, whatever button closed it.
    ''' </summary>
    Private Sub ProxySettings_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim lSettings As New SettingsWindow
        lSettings.Owner = Me
        lSettings.ShowDialog("ProxySettings")
        Dim lProxyMethod As ProxyMethodEnum
        ' Manual leaves WebRequest.DefaultWebProxy as it was and only hands the values to
        ' mSystemManager. Auto switches the process-wide default to the system proxy with the
        ' logged-on user's credentials. Any other value, including an empty one, clears the
        ' default proxy.
        Select Case Common.MyUserSettings.ProxyConnection
            Case "Manual"
                lProxyMethod = ProxyMethodEnum.Manual
            Case "Auto"
                lProxyMethod = ProxyMethodEnum.Automatic
                WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy
                WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultNetworkCredentials
            Case Else
                lProxyMethod = ProxyMethodEnum.None
                WebRequest.DefaultWebProxy = Nothing
        End Select

        mSystemManager.SetProxy(lProxyMethod, Common.MyUserSettings().ProxyAddress, Common.MyUserSettings().ProxyPort, Common.MyUserSettings().ProxyUsername, Common.MyUserSettings().ProxyPassword, Common.MyUserSettings().ProxyDomain)
    End Sub

    Private Sub PreferencesCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lSettings As New SettingsWindow
        ' The caching flag is captured before the dialog opens so that only a change from enabled
        ' to disabled is detected.
        Dim vInitialCachingSetting As Boolean = Common.MyUserSettings.DataCachingEnabled

        lSettings.Owner = Me
        lSettings.ShowDialog()
        If vInitialCachingSetting <> Common.MyUserSettings.DataCachingEnabled AndAlso
            Not Common.MyUserSettings.DataCachingEnabled Then
            ' One OptedOut record is sent, with both Email and Username filled from mUser.Email.
            ' Turning caching back on sends nothing.
            NetSimCacher.GetInstance.UploadSingle(mUser, New OptedOut() With {.Email = mUser.Email, .Username = mUser.Email})
        End If
    End Sub

    Private Sub PreferencesCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    Private Sub SelectComponent(pComponent As ActiveComponentType)
        ' Relies on the enum's integer value matching the item order of ComponentSelect.
        ComponentSelect.SelectedIndex = pComponent
    End Sub

    Private Sub SettingsButton2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SettingsButton2.Click
        Dim lConsoleSettings As New SettingsWindow
        lConsoleSettings.Owner = Me
        lConsoleSettings.ShowDialog("Console")
    End Sub

    ''' <summary>
    ''' The steps run in this order because each ShowDialog blocks. Activation dialogs finish before
    ''' the command-line lab or file loads, and both finish before the update or content check.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim vIsLabServer As Boolean = False

        If mDisplayActivationWizard Then
            DisplayActivationWizard()
        ElseIf mDisplayContinueDemoPrompt Then
            ' In license-server mode the demo prompt is never shown. vIsLabServer is true both
            ' there and when the user chooses to stay in demo mode.
            If Application.StartupArgs.StartupMode = NetSimStartupArgs.StartupModeEnum.LicenseServer Then
                vIsLabServer = True
            ElseIf NetSimMessageBox.Show(Me, "Do you want to continue using NetSim in demo mode?", "Selnero NetSim", MessageBoxButton.YesNo, MessageBoxImage.None) = MessageBoxResult.No Then
                ' Answering No opens the activation window. vIsLabServer stays false, but since
                ' the wizard was not shown, the update check below still runs.
                DisplayActivationWindow()
            Else 'continue as demo
                vIsLabServer = True
            End If
        End If

        If Application.StartupArgs.IsLabToLoad Then
            LaunchLabFromCommandLineArgument(Application.StartupArgs.LabToLoadID)
        ElseIf Application.StartupArgs.IsFileToLoad Then
            LaunchFileFromCommandLineArgument(Application.StartupArgs.FileToLoad)
        End If

        If Application.StartupArgs.StartupMode <> NetSimStartupArgs.StartupModeEnum.LicenseServer Then
            ' Outside license-server mode, updates are checked when the wizard was not shown, or
            ' when continuing in demo. ActivationWizardClosed starts its own check after a
            ' finished wizard.
            If vIsLabServer OrElse Not mDisplayActivationWizard Then
                If Common.MyUserSettings.CheckForUpdates Then
                    CheckForUpdates()
                End If
            End If
        Else
            Application.Logger.Debug("checking if display activation window is false")
            ' In license-server mode content is downloaded only if the wizard was not shown and
            ' the server can be reached. Any exception is logged at two levels and does not stop
            ' the load.
            If Not mDisplayActivationWizard Then
                Try
                    Application.Logger.Debug("checking if able to connect to selnero servers")
                    If mSystemManager.Activation.IsAbleToConnect() Then
                        DownloadActivatedContent()
                    Else
                        Application.Logger.Debug("License Server client is not connected to the Internet.")
                    End If
                Catch ex As Exception
                    Application.Logger.Info("License Server Client unable to check for new lab content: " & ex.Message)
                    Application.Logger.Debug(ex.ToString)
                End Try
            End If
        End If

        Dim vIsFirstRunForCurrentVersion As Boolean
        ' When the wizard or demo prompt was shown, ApplicationVersion is not updated, so the
        ' release notes can still appear on a later run.
        If Not (mDisplayActivationWizard OrElse mDisplayContinueDemoPrompt) Then
            'Check if this is the first run for this version
            Dim vCurrentVersion As String =
                    String.Format("{0}.{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)

            If Not Common.MyUserSettings.ApplicationVersion = vCurrentVersion Then
                vIsFirstRunForCurrentVersion = True
                Common.MyUserSettings.ApplicationVersion = vCurrentVersion
            End If

            If vIsFirstRunForCurrentVersion AndAlso Common.MyUserSettings.DisplayReleaseNotes Then
                Dim lRelNotesWindow As New ReleaseNotesWindow
                lRelNotesWindow.Owner = Me
                lRelNotesWindow.ShowDialog()
            End If
        End If
        ' The flag is set when the wizard is closed without finishing. In that case the help
        ' overlay is not shown on a window that is already closing.
        If Not mIsDeactivationClosing AndAlso Not Common.MyUserSettings.DisableTips Then
            EnableInitialHelpOverlay()
        End If
    End Sub

    Private Function GetSkusToUpdate() As List(Of String)
        ' Returns the activated SKUs followed by any minimum SKUs not already in that list. For
        ' example, activated {A, B} and minimum {B, C} give {A, B, C}. Duplicates from the minimum
        ' list are skipped by the Contains test.
        Dim lSkusToUpdate As List(Of String) = DataManagement.GetMinimumProductSkus()
        Dim lCurrentActivatedSkus As List(Of String) = mSystemManager.Activation.GetActivatedSkus()
        For Each lSku As String In lSkusToUpdate
            If Not lCurrentActivatedSkus.Contains(lSku) Then
                lCurrentActivatedSkus.Add(lSku)
            End If
        Next
        Return lCurrentActivatedSkus
    End Function

    Private Sub CheckForUpdates()
        ' Each call replaces mUpdateCheckWorker with a new worker. CheckForUpdatesFinished reads
        ' the result from whatever worker the field holds when it runs.
        mUpdateCheckWorker = New UpdateCheckWorker(mSystemManager.ProductVersion, GetSkusToUpdate(), mUser)
        AddHandler mUpdateCheckWorker.Complete, AddressOf CheckForUpdatesFinished
        mUpdateCheckWorker.Start()
    End Sub

    ''' <summary>
    ''' Detaches itself so a worker's Complete event is handled once. It then exposes the result
    ''' through the IsUpdateAvailable change notification.
    ''' </summary>
    Private Sub CheckForUpdatesFinished()
        RemoveHandler mUpdateCheckWorker.Complete, AddressOf CheckForUpdatesFinished
        mIsUpdateAvailable = mUpdateCheckWorker.IsUpdate
        NotifyPropertyChanged("IsUpdateAvailable")
        Application.Logger.Debug("Check for updates worker returned: " & mIsUpdateAvailable.ToString())
    End Sub

    Private Sub DisplayActivationWindow()
        mActivationWindow = New ActivateWindowView(Me)
        mActivationWindowVM = New ActivateWindowViewModel(mSystemManager.Activation, Me)
        ' The SKU list is captured before the dialog opens so ActivationWindowClosed can tell
        ' whether activation changed it.
        mPreviousProductSkus = mSystemManager.Activation.GetProductSkus()
        AddHandler mActivationWindow.Closed, AddressOf ActivationWindowClosed
        mActivationWindow.DataContext = mActivationWindowVM
        mActivationWindow.Owner = Me
        mActivationWindow.ShowDialog()
    End Sub

    Private Sub ActivationWindowClosed(sender As Object, e As EventArgs)
        RemoveHandler mActivationWindow.Closed, AddressOf ActivationWindowClosed
        Dim vIsFirstAuth As Boolean

        ' The user is rebuilt only when the product version changed. A previous version of
        ' Unspecified marks this as the first authentication, which alone triggers parser
        ' reinitialisation.
        If mUser.Version <> mSystemManager.ProductVersion Then
            If mUser.Version = ProductVersionType.Unspecified Then
                vIsFirstAuth = True
            End If
            mUser = New User(mSystemManager.Activation.GetActivatedUserName(), mSystemManager.Activation.GetActivatedUserEmail(), mSystemManager.ProductVersion)
            NotifyPropertyChanged("IsUserAuthenticated")
            CheckForUpdates()
            If vIsFirstAuth Then
                ReinitializeParser()
            End If
        End If

        ' Content is downloaded only when the SKU list differs from the snapshot taken in
        ' DisplayActivationWindow.
        If Not ProductSkuListsEqual(mSystemManager.Activation.GetProductSkus(), mPreviousProductSkus) Then
            DownloadActivatedContent()
        End If
    End Sub

    Private Sub DisplayActivationWizard()
        mActivationWizard = New MainWindow()
        mActivationWizardVM = New MainWindowViewModel(mSystemManager.Activation, Me)
        AddHandler mActivationWizard.Closed, AddressOf ActivationWizardClosed
        mActivationWizard.DataContext = mActivationWizardVM
        mActivationWizard.Owner = Me
        mActivationWizard.ShowDialog()
    End Sub

    ''' <summary>
    ''' Runs inside the ShowDialog called from MainWindow_Loaded, so whatever it sets is visible to
    ''' the rest of that load.
    ''' </summary>
    Private Sub ActivationWizardClosed(sender As Object, e As EventArgs)
        RemoveHandler mActivationWizard.Closed, AddressOf ActivationWizardClosed
        If mActivationWizardVM.IsFinished Then
            mUser = New User(mSystemManager.Activation.GetActivatedUserName(), mSystemManager.Activation.GetActivatedUserEmail(), mSystemManager.ProductVersion)
            NotifyPropertyChanged("IsUserAuthenticated")
            Common.MyUserSettings().IsFirstRun = False ' Need to set firstRun setting to false when the activation wizard is closed with the finished button/true value
            ' Online activation downloads content, which also refreshes the tree. Offline
            ' activation only refreshes the tree. Demo mode skips parser reinitialisation.
            If Not mActivationWizardVM.IsOfflineActivation Then
                DownloadActivatedContent()
            Else
                RefreshStandardTreeDataContext("")
            End If
            If Not mSystemManager.IsDemo Then
                ReinitializeParser()
            End If
            If Common.MyUserSettings.CheckForUpdates Then
                CheckForUpdates()
            End If
        Else ' Previously, closing the activation window at any step would put NetSim in demo-mode, which we no longer want to do, so instead we exit NetSim.
            NetSimMessageBox.Show(Me, "NetSim will now close", "Selnero NetSim", MessageBoxButton.OK)
            ' The flag must be set before Close so MainWindow_Closing returns without prompting or
            ' saving. MainWindow_Loaded also checks it and skips the help overlay.
            mIsDeactivationClosing = True
            Me.Close()
        End If
    End Sub

    Private Sub DownloadActivatedContent()
        Dim lConnString As String = Common.MyStandardDBConnectionString
        Dim lProxy As Proxy = mSystemManager.GetProxy()
        Dim lDownloader As New LabDownloader(lConnString, GetSkusToUpdate)
        ' The proxy is applied only for Manual. The port is appended as "address:port", so address
        ' H with port P becomes "H:P". If the downloader refuses the proxy, this is only logged
        ' and the download goes ahead without it.
        If lProxy.Method = ProxyMethodEnum.Manual Then
            If Not String.IsNullOrEmpty(lProxy.Port) Then
                lProxy.Address = String.Concat(lProxy.Address, ":", lProxy.Port)
            End If
            Dim lNsProxy As New NetsimUpdater.nsProxy(lProxy.Address, lProxy.UserName, lProxy.UserPass, lProxy.Domain)
            If Not lDownloader.SetProxy(lNsProxy) Then
                Application.Logger.Debug("could not set proxy")
            End If
        End If
        ' The progress window runs the download modally and stays topmost. The tree is refreshed
        ' after it closes, whether or not the download succeeded.
        Dim lProgressWindow As New ProgressBar(lDownloader)
        lProgressWindow.Owner = Me
        lProgressWindow.Topmost = True
        lProgressWindow.ShowDialog()
        RefreshStandardTreeDataContext("")
    End Sub

    Private Sub ReinitializeParser()
        Dim lParseLoader As New ParserLoader(mSystemManager)
        ' The parser is loaded behind a modal progress window, so the main window waits until it
        ' finishes.
        Dim lProgressWindow As New ProgressBar(lParseLoader)
        lProgressWindow.Owner = Me
        lProgressWindow.ShowDialog()
    End Sub

    Private Sub NetSim8ImportWizardMI_Click(sender As Object, e As RoutedEventArgs)
        Dim lProgressWindow As NetSim8Importer = New NetSim8Importer()
        Dim vImportError As Boolean = False

        lProgressWindow.Owner = Me
        ' Nothing is imported unless the wizard dialog returns True.
        If lProgressWindow.ShowDialog Then
            Dim lTopologySimFile As SimFile = Common.ReturnNewFile(lProgressWindow.TopologyLocation, FileType.Topology)
            Dim lTopolSimFile As Data.Sim = New Data.Sim(lTopologySimFile)
            If Not String.IsNullOrEmpty(lProgressWindow.NetworkConfigLocation) Then
                Dim lNetworkConfigSimFile As SimFile = Common.ReturnNewFile(lProgressWindow.NetworkConfigLocation, FileType.NetworkConfiguration)
                Dim lDeviceConfigurations As List(Of SimFile) = New List(Of SimFile)
                Dim lDeviceCount As Integer = Common.ReturnNetworkConfigurationDeviceCount(lProgressWindow.NetworkConfigLocation)
                Dim lRtrIndex As Integer
                Dim lRtrFilePath As String
                Dim lRtrSimFile As SimFile

                ' Device files are looked for beside the network configuration, named after its
                ' base name plus a 1-based counter. For a configuration "lab.net" with 3 devices,
                ' the files are lab1.rtr, lab2.rtr and lab3.rtr, with Ordinal values 0, 1 and 2.
                For lCtr As Integer = 1 To lDeviceCount
                    lRtrFilePath = Path.GetDirectoryName(lProgressWindow.NetworkConfigLocation) & "\" & Path.GetFileNameWithoutExtension(lProgressWindow.NetworkConfigLocation) & lCtr & ".rtr"
                    If File.Exists(lRtrFilePath) Then
                        lRtrSimFile = Common.ReturnNewFile(lRtrFilePath, FileType.DeviceConfiguration)
                        lRtrIndex = lCtr - 1
                        lRtrSimFile.Ordinal = lRtrIndex
                        lDeviceConfigurations.Add(lRtrSimFile)
                    Else
                        ' The first missing device file stops the search. The devices already
                        ' found are still attached and the topology is still written.
                        vImportError = True
                        Exit For
                    End If
                Next
                Call lTopolSimFile.SetNetworkConfigurations(lNetworkConfigSimFile, lDeviceConfigurations)

            End If
            ' The non-short-circuit And means ToFile always runs. A missing device file or a
            ' failed save both lead to the same error message.
            If (Sim.ToFile(lTopolSimFile, lProgressWindow.SaveTopologyLocation) And (Not vImportError)) Then
                NetSimMessageBox.Show(Me, "Files imported and converted successfully!", "Legacy File Conversion Wizard", MessageBoxButton.OK)
            Else
                NetSimMessageBox.Show(Me, "Error saving the topology to the specified location.", "Legacy File Conversion Wizard", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Both menu items share this handler and are told apart by name. Work is done only when
    ''' CliMode actually changes to "Window" or "Telnet".
    ''' </summary>
    Private Sub CliModeMI_Click(sender As Object, e As RoutedEventArgs) Handles BeginnerModeMI.Click, AdvancedModeMI.Click
        Dim lMenuItem As MenuItem = TryCast(sender, MenuItem)
        If (lMenuItem IsNot Nothing) Then
            If (lMenuItem.Name = BeginnerModeMI.Name) Then
                If (Common.MyUserSettings().CliMode <> "Window") Then
                    Common.MyUserSettings().CliMode = "Window"
                    NotifyPropertyChanged("IsBeginnerMode")
                    ' Without an engine or a loaded lab, only the setting and the IsBeginnerMode
                    ' notification change. The console panels stay as they are.
                    If (mEngine IsNot Nothing) Then
                        If (mIsLabLoaded) Then
                            mEngine.StandardInterfaceClicked()
                            Consoles.Visibility = Windows.Visibility.Visible
                            BlankConsole.Visibility = Windows.Visibility.Hidden
                        End If
                    End If
                End If
            Else
                If (Common.MyUserSettings().CliMode <> "Telnet") Then
                    Common.MyUserSettings().CliMode = "Telnet"
                    NotifyPropertyChanged("IsBeginnerMode")
                    If (mEngine IsNot Nothing) Then
                        If (mIsLabLoaded) Then
                            mEngine.TelnetInterfaceClicked()
                            ' Telnet session numbers are 1-based while SelectedIndex is 0-based.
                            ' With no device selected, SelectedIndex is -1 and session 0 is
                            ' requested.
                            mEngine.Open_Telnet_Session(DevicesList.SelectedIndex + 1)
                            BlankConsole.Visibility = Windows.Visibility.Visible
                            Consoles.Visibility = Windows.Visibility.Hidden
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ActivationAlertButton_Click(sender As Object, e As RoutedEventArgs)
        NetSimMessageBox.Show(Me, "One or more activation keys failed to authenticate. Please check that the key(s) is entered correctly or call customer support for more help.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        ' The warning is shown first, then the same activation window used elsewhere, with its SKU
        ' comparison on close.
        DisplayActivationWindow()
    End Sub

#Region "External Document Windows"

    Public Sub DocumentLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Try
            ' Any failure to open the link is swallowed with no message or log entry.
            Process.Start(e.Uri.AbsoluteUri)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Net Map"

    Private Sub mNetMapViewer_Closed(sender As Object, e As EventArgs) Handles mNetMapViewer.Closed
        ' Restores the NetMap tab and drops the reference so a fresh viewer is created next time.
        UnHideLabViewTab(LabViewTab.NetMap)
        mNetMapViewer = Nothing
    End Sub

    Private Sub mNetMapViewer_ConfigureDevice(ByVal deviceID As Integer) Handles mNetMapViewer.ConfigureDevice
        ' The map reports 1-based device IDs while ConfigureDevice takes a 0-based index, so
        ' device 3 maps to index 2.
        ConfigureDevice(deviceID - 1)
    End Sub

#End Region

#Region "News Feed"

    Private Sub LoadNewsFeed(Optional ByVal pNewsFeed As XmlNodeList = Nothing)
        ' IIf evaluates both arguments, so NewsLoader.GetNewsFeed is called even when a feed is
        ' passed in. Its result is then discarded.
        newsItemsControl.ItemsSource = IIf(pNewsFeed Is Nothing, NewsLoader.GetNewsFeed(mUser), pNewsFeed)
    End Sub

    Private Sub newsLinkTextBlock_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim lTextBlock As TextBlock = TryCast(sender, TextBlock)
        ' The TextBlock's Tag is expected to hold the XmlElement whose InnerText is the link.
        Dim element As XmlElement = TryCast(lTextBlock.Tag, XmlElement)

        'Next fire the corresponding action
        Dim link As String = element.InnerText
        Dim lLinkUri As Uri = Nothing
        ' Only absolute http or https links are opened. Anything else, such as a relative path or
        ' a file: URI, is logged and ignored.
        If Not Uri.TryCreate(link, UriKind.Absolute, lLinkUri) OrElse
            Not (lLinkUri.Scheme = Uri.UriSchemeHttp OrElse lLinkUri.Scheme = Uri.UriSchemeHttps) Then
            Application.Logger.Debug("News link ignored, not a web address: " & link)
            Return
        End If
        Try
            LaunchExternalDoc(lLinkUri.AbsoluteUri)
        Catch ex As Exception
            ' Launch errors for news links go to the application's exception handler.
            ' SubmitTicket_Click calls LaunchExternalDoc with no such guard.
            Application.HandleException(Me, ex)
        End Try
    End Sub

    Private Sub LaunchExternalDoc(pPath As String)
        Dim rInfo As New ProcessStartInfo(pPath)
        ' Shell execute lets the operating system's default handler open the path, so a URL opens
        ' in the browser.
        rInfo.UseShellExecute = True
        Process.Start(rInfo)
    End Sub

    ''' <summary>
    ''' Also handles the main window's own Closed event, so the document tab is restored and the
    ''' viewer reference cleared when the window closes.
    ''' </summary>
    Private Sub mViewer_Closed(sender As Object, e As EventArgs) Handles mXpsViewer.Closed, Me.Closed
        UnHideLabViewTab(LabViewTab.LabDocument)
        mXpsViewer = Nothing
    End Sub

#End Region

#Region "Recent and Saved Labs, topologies, and devices"
    ''' <summary>
    ''' These backing fields are set only through the Read methods, which either load from XML or
    ''' take a passed collection.
    ''' </summary>
    Private _RecentLabs As LimitedObservableCollection(Of RecentLabItem), _RecentDevices As LimitedObservableCollection(Of RecentDevice)
    Private _SavedLabs, _SavedTopologies As LimitedObservableCollection(Of SavedFileItem)

    ''' <summary>
    ''' None of these setters raises a change notification, so replacing a collection does not by
    ''' itself update bindings.
    ''' </summary>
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
        Set(value As LimitedObservableCollection(Of RecentDevice))
            _RecentDevices = value
        End Set
    End Property

    Public Property SavedTopologies As LimitedObservableCollection(Of SavedFileItem)
        Get
            Return _SavedTopologies
        End Get
        Set(value As LimitedObservableCollection(Of SavedFileItem))
            _SavedTopologies = value
        End Set
    End Property

    ''' <summary>
    ''' These flags are derived from Count each time they are read. They are never raised from this
    ''' code.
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

    Private Sub SaveRecentLabs()
        Dim rSaveLocation As String = Common.MyRecentLabsDirectory
        ' The path from MyRecentLabsDirectory is opened as a file, and StreamWriter overwrites any
        ' existing content. The serializer uses the runtime type of the collection.
        Using lFileWriter As New IO.StreamWriter(rSaveLocation)
            Dim x As New Serialization.XmlSerializer(RecentLabs.GetType)
            x.Serialize(lFileWriter, RecentLabs)
            lFileWriter.Close()
        End Using
    End Sub

    Private Sub ReadRecentLabs(Optional ByVal pRecentLabs As LimitedObservableCollection(Of RecentLabItem) = Nothing)
        ' Passing Nothing reloads the list from its XML file. Otherwise the given collection is
        ' used as is.
        If pRecentLabs Is Nothing Then
            RecentLabs = RecentLabItem.ReturnRecentLabItemsFromXmlFile(Common.MyRecentLabsDirectory)
        Else
            RecentLabs = pRecentLabs
        End If
    End Sub

    Private Sub SaveSavedTopologies()
        Dim rSaveLocation As String = Common.MySavedTopologiesDirectory
        ' Same pattern as SaveRecentLabs, for the saved-topologies file.
        Using lFileWriter As New IO.StreamWriter(rSaveLocation)
            Dim x As New Serialization.XmlSerializer(SavedTopologies.GetType)
            x.Serialize(lFileWriter, SavedTopologies)
            lFileWriter.Close()
        End Using
    End Sub

    Private Sub ReadSavedTopologies(Optional ByVal pRecentTopologies As LimitedObservableCollection(Of SavedFileItem) = Nothing)
        ' Passing Nothing reloads from the saved-topologies file. Otherwise the given collection
        ' replaces the current one.
        If pRecentTopologies Is Nothing Then
            SavedTopologies = SavedFileItem.ReturnSavedFileItemsFromXmlFile(Common.MySavedTopologiesDirectory)
        Else
            SavedTopologies = pRecentTopologies
        End If
    End Sub

    Private Sub SaveSavedLabs()
        Dim rSaveLocation As String = Common.MySavedLabsDirectory
        ' Same pattern as SaveRecentLabs, for the saved-labs file.
        Using lFileWriter As New IO.StreamWriter(rSaveLocation)
            Dim x As New Serialization.XmlSerializer(SavedLabs.GetType)
            x.Serialize(lFileWriter, SavedLabs)
            lFileWriter.Close()
        End Using
    End Sub

    Private Sub ReadSavedLabs(Optional ByVal pSavedLabs As LimitedObservableCollection(Of SavedFileItem) = Nothing)
        ' Passing Nothing reloads from the saved-labs file. Otherwise the given collection
        ' replaces the current one.
        If pSavedLabs Is Nothing Then
            SavedLabs = SavedFileItem.ReturnSavedFileItemsFromXmlFile(Common.MySavedLabsDirectory)
        Else
            SavedLabs = pSavedLabs
        End If
    End Sub

    Private Sub SaveRecentDevices()
        Dim rSaveLocation As String = Common.MyRecentDevicesDirectory
        ' Same pattern as SaveRecentLabs, for the recent-devices file.
        Using lFileWriter As New IO.StreamWriter(rSaveLocation)
            Dim x As New Serialization.XmlSerializer(RecentDevices.GetType)
            x.Serialize(lFileWriter, RecentDevices)
            lFileWriter.Close()
        End Using
    End Sub

    Private Sub ReadRecentDevies(Optional ByVal pRecentDevices As LimitedObservableCollection(Of RecentDevice) = Nothing)
        ' Unlike the other readers, this one loads through Common instead of the item type.
        If pRecentDevices Is Nothing Then
            RecentDevices = Common.ReturnRecentDevicesFromXmlFile(Common.MyRecentDevicesDirectory)
        Else
            RecentDevices = pRecentDevices
        End If
    End Sub

    Private Sub LabsList_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles SavedTopologiesList.PreviewKeyDown, SavedLabsList.PreviewKeyDown, RecentLabsList.PreviewKeyDown
        ' Marking every preview key as handled stops all keyboard input to these three lists,
        ' arrow-key navigation included.
        e.Handled = True
    End Sub

#End Region


End Class
