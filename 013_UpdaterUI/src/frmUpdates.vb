' A step-by-step updater form that moves the user from proxy and activation settings, through an
' update check and an update list, to downloading and then exiting the application. The
' constructor creates one application updater, one command set updater and one lab updater, and
' gives them their paths, manifest URL and connection string. It passes the same three instances
' to every step control, so all steps share them. It also pre-fills the proxy and credential
' controls from productinfo.xml and from the main executable's user settings. Each click of Next
' calls ChangeControlState, which records the new step, shows that step's control and starts its
' work. Events from the checking and download controls advance the step or re-enable the button.
Imports log4net
Imports CytaFen
Imports NetsimUpdater

Public Class frmUpdates
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(frmUpdates))
    ''' <summary>
    ''' The three updaters are created once in the constructor and never replaced, so the Proxy
    ''' setter and every step control operate on the same instances.
    ''' </summary>
    Private WithEvents _nsau As nsApplicationUpdater
    Private _nslu As nsLabUpdater
    Private _nscu As nsCommandSetUpdater

    'UpdaterState
    Private Enum UpdaterStateEnum
        proxy
        checkingForUpdates
        listingUpdates
        downloadingUpdates
        finished
    End Enum
    ''' <summary>
    ''' Set by ChangeControlState. On a failed connectivity check or a required new installer it is
    ''' put back to proxy without redrawing the screen, so the next click on Next runs the check
    ''' again.
    ''' </summary>
    Private Property UpdaterState As UpdaterStateEnum

    Private _instantiatedControls As List(Of Control)

    Private _proxy As nsProxy
    Private _pathToAppDataFolder As String
    Private _selneroSharedDirectory As String
    Private _activationCredentials As New nsActivationCredentials
    ''' <summary>
    ''' Setting this pushes the value to whichever updaters exist and to the activation object.
    ''' Setting Nothing clears the activation object's proxy instead of leaving the previous one
    ''' active.
    ''' </summary>
    Public Property Proxy As nsProxy
        Get
            Return _proxy
        End Get
        Set(ByVal value As nsProxy)
            _proxy = value
            ' set the proxy on our updaters
            If Not _nsau Is Nothing Then
                _nsau.Proxy = Me._proxy
            End If
            If Not _nscu Is Nothing Then
                _nscu.Proxy = Me._proxy
            End If
            If Not _nslu Is Nothing Then
                _nslu.Proxy = Me._proxy
            End If
            If Not _proxy Is Nothing Then
                ' Set_Proxy reports failure by returning False. That is only logged, so the
                ' updaters keep the new proxy even when the activation object rejects it.
                If Not _act.Set_Proxy(_proxy.ProxyHost.ToString, _proxy.ProxyUsername, _
                                          _proxy.ProxyPassword, _proxy.ProxyDomain, "") Then
                    log.Info("Unable to set proxy for CytaFen activation object.")
                End If
            Else
                _act.Clear_Proxy()
            End If
        End Set
    End Property

    Private _proxyInfo As New nsProxyFormInfo

    ''' <summary>
    ''' Besides receiving the proxy, this object answers the connectivity test that gates the
    ''' checkingForUpdates step.
    ''' </summary>
    Private _act As New CytaFen.Activation
    Public Sub New()
        MyBase.New()
        log.Debug("Logging initialized")

        ' Updaters are built before anything else in the constructor so the step-control wiring
        ' below and the Proxy setter find non-null instances.
        _nsau = New nsApplicationUpdater
        _nscu = New nsCommandSetUpdater
        _nslu = New nsLabUpdater
        ' Icon(Type, String) loads the icon as an embedded resource scoped to this type's
        ' namespace, so the resource must stay next to this class.
        Me.Icon = New System.Drawing.Icon(Me.GetType(), "NetSim_XP_64x64.ico")
        InitializeComponent()
        _activationCredentials = New nsActivationCredentials
        Dim sqlCeConnectionString As String
        Dim sqlCeConnectionStringCustom As String
        Dim companyFolderName = "Selnero Software"
        Dim companyName = My.Application.Info.CompanyName
        Dim commonAppDataPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData.Replace(companyName, _
            companyFolderName)
        ' Shared data lives in a fixed vendor folder under CommonApplicationData. For example,
        ' when CommonApplicationData is C:\ProgramData this yields C:\ProgramData followed by the
        ' separator and the folder name.
        _pathToAppDataFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & System.IO.Path.DirectorySeparatorChar & "Selnero Software"
        ' The shared directory depends on the major version. With major version 10 it becomes
        ' CommonApplicationData\Selnero Software\Selnero NetSim 10.
        _selneroSharedDirectory = _pathToAppDataFolder & System.IO.Path.DirectorySeparatorChar & "Selnero NetSim " & My.Application.Info.Version.Major

        ' Both database files are expected in the version-specific shared directory computed just
        ' above.
        Dim netsimDataSdf As String = _selneroSharedDirectory & "\NetsimData.sdf"
        Dim netsimDataCustomSdf As String = _selneroSharedDirectory & "\NetsimDataCustom.sdf"

        ' Connection string for the encrypted data file, opened read-write. It is handed to the
        ' lab updater further down.
        sqlCeConnectionString = "persist security info=True;datasource=" & netsimDataSdf & ";password=<NETSIM_DATA_PASSWORD>;enlist=;encryption mode=platform default;encrypt database=True;max buffer size=640;max database size=4000;mode=read write;default lock timeout=30000;default lock escalation=100;flush interval=10;autoshrink threshold=60;temp file directory=;temp file max size=2000;locale identifier=;casesensitive=;"
        sqlCeConnectionStringCustom = "persist security info=True;datasource=" & netsimDataCustomSdf & ";password=<NETSIM_DATA_CUSTOM_PASSWORD>;enlist=;encryption mode=platform default;encrypt database=True;max buffer size=640;max database size=4000;mode=read write;default lock timeout=30000;default lock escalation=100;flush interval=10;autoshrink threshold=60;temp file directory=;temp file max size=2000;locale identifier=;casesensitive=;"

        ' Credentials from productinfo.xml only pre-fill the credentials control. What finally
        ' reaches the command set updater is whatever the text boxes hold when
        ' SetCommandSetCredentials runs.
        _activationCredentials = _nscu.GetCredentialsFromFile(_selneroSharedDirectory & System.IO.Path.DirectorySeparatorChar & "productinfo.xml")

        ' Proxy settings come from the main executable's user settings and are used only to
        ' pre-fill the proxy control. SetProxyForUpdaters later rebuilds the proxy from the
        ' control.
        _proxyInfo = Me.GetProxyInfoFromConfigFile(Application.StartupPath & "\NetSim.exe")

        _nslu.SqlCeConnectionString = sqlCeConnectionString
        _nsau.CommonAppDataEnvironmentVariable = My.Settings.nsAppDataEnvironmentVariable
        _nsau.BinEnvironmentVariable = My.Settings.nsProgramFilesEnvironmentVariable
        _nsau.CommonAppDataPath = _pathToAppDataFolder
        _nsau.ApplicationPath = Application.StartupPath
        ' A built-in manifest URL is assigned first. It is kept when reading the ManifestURL
        ' setting throws, and the failure is only logged.
        _nsau.ManifestURL = "http://updates.example/netsim10services/NETSIM10_CURRENT_DISTRIB/UpdateManifest.xml"
        Try
            _nsau.ManifestURL = My.Settings.ManifestURL
        Catch ex As Exception
            log.Info("unable to set Manifest URL from config file")
            log.Debug(ex.ToString)
        End Try

        ' The command set updater and the lab updater both read the same encrypted version file in
        ' the shared directory.
        _nscu.PathToCommandSet = _selneroSharedDirectory & "\mscon43.dll"
        _nscu.PathToVersionXMLFile = _selneroSharedDirectory & "\version.xml.enc"

        _nslu.PathToVersionXml = _selneroSharedDirectory & "\version.xml.enc"


        ' Every step control gets the same updaters and the same anchor and location (0, 6), so
        ' they overlap and only the one currently shown is visible.
        With ctrlCheckingForUpdates
            .ApplicationUpdater = _nsau
            .LabUpdater = _nslu
            .CommandUpdater = _nscu
            .Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                        Or System.Windows.Forms.AnchorStyles.Left))
            .Location = New System.Drawing.Point(0, 6)
        End With




        With ctrlListUpdates
            .ApplicationUpdater = _nsau
            .LabUpdater = _nslu
            .CommandUpdater = _nscu
            .Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                        Or System.Windows.Forms.AnchorStyles.Left))
            .Location = New System.Drawing.Point(0, 6)
        End With

        With ctrlDownloadUpdates
            .ApplicationUpdater = _nsau
            .LabUpdater = _nslu
            .CommandUpdater = _nscu
            .Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                        Or System.Windows.Forms.AnchorStyles.Left))
            .Location = New System.Drawing.Point(0, 6)
        End With
        With ctrlActivationCredentials
            ' Edit checkboxes start unchecked, so pre-filled values are presented but not yet in
            ' edit mode.
            .chkEditCredentials.CheckState = CheckState.Unchecked
            .txtCredentialUsername.Text = _activationCredentials.Username
            .txtCredentialPassword.Text = _activationCredentials.Password
            .txtCredentialActivationKey.Text = _activationCredentials.ActivationKey
        End With
        With ctrlProxy
            .chkEditProxy.CheckState = CheckState.Unchecked
            .txtHttpProxyAddress.Text = _proxyInfo.Address
            ' The port is joined to the address with a colon. For example, Address "proxy.local"
            ' with Port "8080" shows "proxy.local:8080", and an empty port leaves the address
            ' alone.
            If Not String.IsNullOrEmpty(_proxyInfo.Port) Then
                .txtHttpProxyAddress.Text = .txtHttpProxyAddress.Text & ":" & _proxyInfo.Port
            End If
            .txtHttpProxyUsername.Text = _proxyInfo.Username
            .txtHttpProxyPassword.Text = _proxyInfo.Password
            .txtHttpProxyDomain.Text = _proxyInfo.Domain
            ' A Method that matches none of the three cases leaves the radio buttons as the
            ' designer set them.
            Select Case _proxyInfo.Method
                Case Activation.ProxyMethodEnum.Auto
                    .radAutoProxy.Checked = True
                Case Activation.ProxyMethodEnum.Manual
                    .radManualProxy.Checked = True
                Case Activation.ProxyMethodEnum.Direct
                    .radDirectConnection.Checked = True
            End Select
        End With



        ' Always start on the proxy and credentials screen.
        Me.ChangeControlState(UpdaterStateEnum.proxy)


    End Sub
    ''' <summary>
    ''' Each click moves forward one step. During the checking step the button is disabled, so that
    ''' step normally ends through the CheckForUpdatesComplete event rather than a click.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Select Case Me.UpdaterState
            Case UpdaterStateEnum.proxy
                Me.ChangeControlState(UpdaterStateEnum.checkingForUpdates)
            Case UpdaterStateEnum.checkingForUpdates
                Me.ChangeControlState(UpdaterStateEnum.listingUpdates)
            Case UpdaterStateEnum.listingUpdates
                ' UpdatesAvailable is read again here, after ChangeControlState filled the list,
                ' to choose between downloading and exiting.
                If ctrlListUpdates.UpdatesAvailable Then
                    Me.ChangeControlState(UpdaterStateEnum.downloadingUpdates)
                Else
                    Me.ChangeControlState(UpdaterStateEnum.finished)
                End If
            Case UpdaterStateEnum.downloadingUpdates
                Me.ChangeControlState(UpdaterStateEnum.finished)
        End Select
    End Sub
    ''' <summary>
    ''' Completion of the asynchronous check moves straight to the list step. The message argument
    ''' is not used.
    ''' </summary>
    Private Sub ctrlCheckingForUpdates_CheckForUpdatesComplete(ByVal message As String) Handles ctrlCheckingForUpdates.CheckForUpdatesComplete
        Me.ChangeControlState(UpdaterStateEnum.listingUpdates)
    End Sub

    ''' <summary>
    ''' Creates the proxy and credential controls if they do not exist yet, hides any other step
    ''' controls and shows the start screen.
    ''' </summary>
    Private Sub ShowStartScreen()
        If ctrlProxy Is Nothing Then
            ctrlProxy = New ProxyControl
            ctrlProxy.Anchor = ((AnchorStyles.Top _
                    Or AnchorStyles.Left))


        End If
        If ctrlActivationCredentials Is Nothing Then
            ctrlActivationCredentials = New ActivationCredentials
        End If

        If Not Me.ctrlCheckingForUpdates Is Nothing Then
            Me.ctrlCheckingForUpdates.Hide()
        End If
        If Not Me.ctrlDownloadUpdates Is Nothing Then
            Me.ctrlDownloadUpdates.Hide()
        End If
        If Not Me.ctrlListUpdates Is Nothing Then
            Me.ctrlListUpdates.Hide()
        End If
        ctrlProxy.Show()
        ctrlActivationCredentials.Show()


    End Sub

    ''' <summary>
    ''' Creates the checking control on first use with the shared updaters, shows it and hides the
    ''' controls of the other steps.
    ''' </summary>
    Private Sub ShowCheckingForUpdatesControl()
        If Me.ctrlCheckingForUpdates Is Nothing Then
            Me.ctrlCheckingForUpdates = New CheckingForUpdates(_nsau, _nslu, _nscu)
            With Me.ctrlCheckingForUpdates
                .Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                            Or System.Windows.Forms.AnchorStyles.Left))
            End With
        End If
        Me.ctrlCheckingForUpdates.Show()
        If Not Me.ctrlProxy Is Nothing Then
            Me.ctrlProxy.Hide()
        End If
        If Not Me.ctrlActivationCredentials Is Nothing Then
            Me.ctrlActivationCredentials.Hide()
        End If
        If Not Me.ctrlDownloadUpdates Is Nothing Then
            Me.ctrlDownloadUpdates.Hide()
        End If
        If Not Me.ctrlListUpdates Is Nothing Then
            Me.ctrlListUpdates.Hide()
        End If

    End Sub


    ''' <summary>
    ''' Creates the list control on first use with the shared updaters, then hides the other step
    ''' controls before showing the list.
    ''' </summary>
    Private Sub ShowListUpdatesControl()

        If Me.ctrlListUpdates Is Nothing Then
            Me.ctrlListUpdates = New ListUpdates(_nsau, _nslu, _nscu)
            With Me.ctrlListUpdates
                .Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                            Or System.Windows.Forms.AnchorStyles.Left))
            End With
        End If
        If Not Me.ctrlProxy Is Nothing Then
            Me.ctrlCheckingForUpdates.Hide()
        End If
        If Not Me.ctrlDownloadUpdates Is Nothing Then
            Me.ctrlDownloadUpdates.Hide()
        End If
        If Not Me.ctrlCheckingForUpdates Is Nothing Then
            Me.ctrlCheckingForUpdates.Hide()
        End If
        Me.ctrlListUpdates.Show()
    End Sub

    ''' <summary>
    ''' Creates the download control on first use with the shared updaters, then hides the other
    ''' step controls before showing it.
    ''' </summary>
    Private Sub ShowDownloadUpdatesControl()
        If Me.ctrlDownloadUpdates Is Nothing Then
            Me.ctrlDownloadUpdates = New DownloadUpdates(_nsau, _nslu, _nscu)
            With Me.ctrlDownloadUpdates
                .Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                            Or System.Windows.Forms.AnchorStyles.Left))
            End With
        End If


        If Not Me.ctrlProxy Is Nothing Then
            Me.ctrlCheckingForUpdates.Hide()
        End If
        If Not Me.ctrlListUpdates Is Nothing Then
            Me.ctrlListUpdates.Hide()
        End If
        If Not Me.ctrlCheckingForUpdates Is Nothing Then
            Me.ctrlCheckingForUpdates.Hide()
        End If

        Me.ctrlDownloadUpdates.Show()
    End Sub
    ''' <summary>
    ''' The state is stored before acting on it, so a branch that bails out can overwrite it, as the
    ''' checkingForUpdates branch does.
    ''' </summary>
    Private Sub ChangeControlState(ByVal state As UpdaterStateEnum)
        UpdaterState = state
        Select Case UpdaterState
            Case UpdaterStateEnum.proxy
                ' show the screen with all controls
                ShowStartScreen()
                Me.btnNext.Text = "Check for Updates"
            Case UpdaterStateEnum.checkingForUpdates
                ' The user's proxy choice is applied first so that Can_Check_For_Updates and the
                ' later update calls go through it.
                SetProxyForUpdaters()
                ' When the server cannot be reached the user is warned and stays on the start
                ' screen.
                If Not _act.Can_Check_For_Updates Then
                    MessageBox.Show("There was a problem connecting to the update server.  " & _
                                    "Please check your Internet and proxy settings and try again.", _
                                    "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.UpdaterState = UpdaterStateEnum.proxy
                    Exit Sub
                End If

                ' The installer version from settings is compared by the application updater.
                ' Whether or not the user opens the download page, the step stays at proxy and the
                ' check goes no further.
                Dim installerVersion As Long = My.Settings.InstallerVersionNumber
                If Me._nsau.RequireNewInstaller(installerVersion) Then
                    Me.UpdaterState = UpdaterStateEnum.proxy
                    If MessageBox.Show("These updates require a new installer from downloads.example.  " & _
                                                            "Would you like to visit the download page now?", _
                                                            "New Installer Required", MessageBoxButtons.YesNo, _
                                                             MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                        System.Diagnostics.Process.Start("http://downloads.example/download.html")
                    End If
                    Me.UpdaterState = UpdaterStateEnum.proxy
                    Exit Sub
                End If


                ' we can change our activation credentials
                SetCommandSetCredentials()
                ' we can check for version info
                ShowCheckingForUpdatesControl()
                ' Next stays disabled while the asynchronous check runs. The listing step
                ' re-enables it.
                Me.btnNext.Enabled = False
                Me.ctrlCheckingForUpdates.CheckForUpdates_Async()
            Case UpdaterStateEnum.listingUpdates
                ShowListUpdatesControl()
                Me.btnNext.Enabled = True
                ' The list is filled before UpdatesAvailable is read, and the button label follows
                ' from it: "Download Updates" or "Exit".
                Me.ctrlListUpdates.ListAvailableUpdates()
                If Me.ctrlListUpdates.UpdatesAvailable Then
                    Me.btnNext.Text = "Download Updates"
                Else
                    Me.btnNext.Text = "Exit"
                End If
            Case UpdaterStateEnum.downloadingUpdates
                ShowDownloadUpdatesControl()
                Me.btnNext.Text = "Exit"
                Me.btnNext.Enabled = False
                ' The wait cursor and the disabled button stay until the download control raises
                ' ChangeExitButtonState.
                Me.Cursor = Cursors.WaitCursor
                Me.ctrlDownloadUpdates.DownloadApplicationUpdates()
            ' Application.Exit ends the whole application, not just this form.
            Case UpdaterStateEnum.finished
                ' close this form
                Application.Exit()
        End Select
    End Sub
    ''' <summary>
    ''' Builds a fresh credentials object from the trimmed text boxes and gives it only to the
    ''' command set updater. Logging records the username and whether a key is present, never the
    ''' key or password.
    ''' </summary>
    Private Sub SetCommandSetCredentials()
        Dim ac As New nsActivationCredentials
        ac.Username = Me.ctrlActivationCredentials.txtCredentialUsername.Text.Trim
        ac.Password = Me.ctrlActivationCredentials.txtCredentialPassword.Text.Trim
        ac.ActivationKey = Me.ctrlActivationCredentials.txtCredentialActivationKey.Text.Trim
        log.Debug("ac.username = " & ac.Username)
        log.Debug("ac.activationKey = " & If(String.IsNullOrEmpty(ac.ActivationKey), "(empty)", "(set)"))
        log.Debug("ver " & System.Windows.Forms.Application.ProductVersion)

        _nscu.ActivationCredentials = ac
    End Sub

    ''' <summary>
    ''' Reads the proxy control and sets the Proxy property. Auto and Direct both clear it to
    ''' Nothing. If no radio button is checked, Proxy keeps its previous value.
    ''' </summary>
    Private Sub SetProxyForUpdaters()
        Dim proxyServer As String = ctrlProxy.txtHttpProxyAddress.Text.Trim
        If Not proxyServer.StartsWith("http://") Then proxyServer = "http://" & proxyServer
        Dim proxyUsername As String = ctrlProxy.txtHttpProxyUsername.Text.Trim
        Dim proxyPassword As String = ctrlProxy.txtHttpProxyPassword.Text.Trim.ToString
        Dim proxyDomain As String = ctrlProxy.txtHttpProxyDomain.Text

        If ctrlProxy.radAutoProxy.Checked = True Then
            Me.Proxy = Nothing
        ElseIf ctrlProxy.radDirectConnection.Checked = True Then
            Me.Proxy = Nothing
        ElseIf ctrlProxy.radManualProxy.Checked = True Then
            ' Manual mode builds a new proxy object from the text boxes on every check, so a
            ' corrected address or credentials are used on the retry.
            Me.Proxy = New nsProxy(proxyServer, proxyUsername, proxyPassword, proxyDomain)
        End If
    End Sub

    ''' <summary>
    ''' Reads proxy settings from the userSettings group, section NetSim.Settings, of the given
    ''' executable's config. It starts from an empty nsProxyFormInfo and returns it unchanged if the
    ''' file cannot be opened or the section is absent.
    ''' </summary>
    Private Function GetProxyInfoFromConfigFile(ByVal pathToExe As String) As nsProxyFormInfo
        ' set up our return value
        Dim rProxyInfo As New nsProxyFormInfo
        Dim config As System.Configuration.Configuration
        Try
            config = System.Configuration.ConfigurationManager.OpenExeConfiguration(pathToExe)
        Catch ex As Exception
            log.Info("unable to open configuation file for " & pathToExe)
            log.Debug(ex.ToString)
            Return rProxyInfo
        End Try

        ' A missing userSettings group leaves settings as Nothing, which skips the loop below.
        Dim g As System.Configuration.ConfigurationSectionGroup = _
            config.SectionGroups("userSettings")
        Dim settings As System.Configuration.ClientSettingsSection = Nothing
        If Not g Is Nothing Then
            settings = DirectCast(g.Sections("NetSim.Settings"), _
                       System.Configuration.ClientSettingsSection)
        End If

        If Not config Is Nothing AndAlso Not settings Is Nothing Then
            ' loop through all the settings in the section

            For Each se As System.Configuration.SettingElement In settings.Settings
                ' Settings are matched by exact name and any other names are ignored.
                ' ProxyConnection changes Method only for the exact texts Direct, Auto or Manual.
                Select Case se.Name
                    Case "ProxyConnection"
                        If se.Value.ValueXml.InnerText = "Direct" Then
                            rProxyInfo.Method = Activation.ProxyMethodEnum.Direct
                        ElseIf se.Value.ValueXml.InnerText = "Auto" Then
                            rProxyInfo.Method = Activation.ProxyMethodEnum.Auto
                        ElseIf se.Value.ValueXml.InnerText = "Manual" Then
                            rProxyInfo.Method = Activation.ProxyMethodEnum.Manual
                        End If
                    Case "ProxyAddress"
                        rProxyInfo.Address = se.Value.ValueXml.InnerText
                    Case "ProxyPassword"
                        rProxyInfo.Password = se.Value.ValueXml.InnerText
                    Case "ProxyDomain"
                        rProxyInfo.Domain = se.Value.ValueXml.InnerText
                    Case "ProxyPort"
                        rProxyInfo.Port = se.Value.ValueXml.InnerText
                    Case Else
                        ' do nothing
                End Select
            Next
        End If
        Return rProxyInfo
    End Function

    ''' <summary>
    ''' The download control decides when Next, now labelled Exit, becomes usable again. This
    ''' handler also restores the cursor set to waiting in the download step.
    ''' </summary>
    Private Sub ctrlDownloadUpdates_ChangeExitButtonState(ByVal enabled As Boolean) Handles ctrlDownloadUpdates.ChangeExitButtonState
        Me.btnNext.Enabled = enabled
        Me.Cursor = Cursors.Default
    End Sub

End Class
