' Drives startup in license-server client mode. It shows a splash, builds the system manager with
' the /LIC switch, asks for the license agreement when the product version is nonzero, and checks
' activation. It then starts several threaded operations at once. Each operation's Complete event
' decrements a shared counter, and the call that brings it to zero gathers the loaders' results
' into the main window's startup data. That call sizes the main window for the screen under the
' splash, shows it and closes the splash.
Option Explicit On
Option Strict On

Imports System.Windows

Public Class LSStartupProcess
    Implements IStartupProcess


    Private mRunningProcessesCount As Integer
    Private mProcesses As New List(Of IThreadedOperation)
    Private mSystemManager As nsEngine.SystemManager
    Private mSplash As SplashWindow
    Private mUser As User
    Private mActivationWizardFlag As Boolean
    Private mContinueDemoPromptFlag As Boolean
    Private mNewsLoader As NewsLoader
    Private mRecentLoader As RecentLoader

    Public Sub Run() Implements IStartupProcess.Run

        Application.Logger.Info("License Mode: LS Client")

        mSplash = New SplashWindow
        mSplash.SetSplashImageSource(New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/Images/splash2017.png")))
        mSplash.UpdateProgress("Loading License Server client")
        mSystemManager = New nsEngine.SystemManager("/LIC")

        If (mSystemManager.ProductVersion <> 0) Then
            Dim lLicneseAgreement As New LicenseAgreement(LicenseAgreement.LicenseType.Aua)
            lLicneseAgreement.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
            If lLicneseAgreement.ShowDialog() <> True Then
                NetSimMessageBox.Show("NetSim will now close", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.None)
                ' Declining the agreement kills the process instead of returning, so nothing after
                ' this line runs.
                Process.GetCurrentProcess.Kill()
            End If
        End If

        mSplash.Show()

        ' ActivationModule is just a second reference to the same system manager.
        Dim ActivationModule = mSystemManager

        'create netsim user directory if it doesnt exist
        Try
            If (Not IO.Directory.Exists(Common.MyUserNetSimDocumentsDirectory)) Then
                IO.Directory.CreateDirectory(Common.MyUserNetSimDocumentsDirectory)
            End If
        Catch ex As Exception
            Application.Logger.Info("Could not create user directory: " & ex.Message)
        End Try

        ' Nothing here sets this flag back to True, so the main window always receives False.
        mActivationWizardFlag = False

        ActivationModule.CheckActivation()

        If (mSystemManager.IsDemo) Then
            Application.Logger.Info(String.Format("Application deactivated to demo mode"))
            mContinueDemoPromptFlag = True
        Else
            Application.Logger.Info(String.Format("Application activated in non-demo mode"))
        End If

        mUser = New User

        mSplash.UpdateProgress("Initializing command database")
        Caching.NetSimCacher.GetInstance()

        mNewsLoader = New NewsLoader(mUser)
        mRecentLoader = New RecentLoader

        mProcesses.Add(mNewsLoader)
        mProcesses.Add(mRecentLoader)
        mProcesses.Add(New ParserLoader(mSystemManager))
        mProcesses.Add(New FileAssociationWorker())
        mProcesses.Add(New UrlProtocolWorker())
        mProcesses.Add(New FontFetchWorker)
        mProcesses.Add(New SampleCopier)

        ' The counter is set to the full count before the first Start, so no early completion can
        ' bring it to zero while operations are still being added.
        mRunningProcessesCount = mProcesses.Count

        For Each operation In mProcesses
            AddHandler operation.Complete, AddressOf OperationComplete
            operation.Start()
        Next
    End Sub

    Private Sub OperationComplete()
        mRunningProcessesCount -= 1

        ' With seven operations, the seventh Complete takes the count from 1 to 0, and only that
        ' call builds the main window.
        If (mRunningProcessesCount = 0) Then 'all processes finished
            Dim Data As MainWindow.StartupData
            Data.ActivationWizardFlag = mActivationWizardFlag
            Data.ContinueDemoPromptFlag = mContinueDemoPromptFlag
            Data.SystemManager = mSystemManager
            Data.User = mUser
            Data.NewsFeed = mNewsLoader.NewsList
            Data.RecentLabs = mRecentLoader.RecentLabs
            Data.SavedLabs = mRecentLoader.SavedLabs
            Data.RecentDevices = mRecentLoader.RecentDevices
            Data.SavedTopologies = mRecentLoader.SavedTopologies

            Dim lMainWindow As MainWindow = MainWindow.GetSingleton(Data)

            'Configure the main window's size and display position based on the current screen resolution.
            Try
                ' The splash window's handle selects the screen, so the main window is sized for
                ' the monitor the splash appeared on.
                Dim helper As New Interop.WindowInteropHelper(mSplash)
                Dim lScreen As Forms.Screen = Forms.Screen.FromHandle(helper.Handle)
                ' Example: on a 1024x768 screen both limits fail, so the window becomes 924x668
                ' unless its minimum size is larger.
                If lScreen.Bounds.Width < 1124 OrElse lScreen.Bounds.Height < 868 Then
                    lMainWindow.Width = Math.Max(lMainWindow.MinWidth, (lScreen.Bounds.Width - 100))
                    lMainWindow.Height = Math.Max(lMainWindow.MinHeight, (lScreen.Bounds.Height - 100))
                End If

                ' A 1280x1024 screen or larger keeps the window's own state. A 1280x800 screen is
                ' maximized because its height is under 1024.
                If lScreen.Bounds.Width < 1280 OrElse lScreen.Bounds.Height < 1024 Then
                    'Force maximize mode
                    lMainWindow.WindowState = System.Windows.WindowState.Maximized
                End If
            Catch ex As Exception
                Application.Logger.Error("Could not determine best startup display for user's screen resolution.", ex)
            End Try

            lMainWindow.Show()
            ' The splash closes only after the main window has been shown.
            mSplash.Close()

        End If
    End Sub

End Class
