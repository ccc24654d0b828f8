' Drives single-user startup. Run shows the splash, settles activation from the stored email and
' password, creates the User, then starts seven background operations at once. Each operation's
' Complete goes to OperationComplete, which counts down. On the last one it gathers the news feed
' and the recent and saved lists into StartupData, opens the main window and closes the splash.
' mNewsLoader and mRecentLoader are kept in fields because their results are read only at that
' final step.
Imports System.ComponentModel
Imports System.IO
Imports NetSimData

Public Class SUStartupProcess
    Implements IStartupProcess

    ''' <summary>
    ''' Number of started operations that have not yet raised Complete. The main window opens when
    ''' it reaches 0.
    ''' </summary>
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
        Application.Logger.Info("License Mode: Single User")
        mSplash = New SplashWindow()
        mSplash.SetSplashImageSource(New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/Images/splash2017.png")))

        mSplash.Show()

        mSystemManager = New nsEngine.SystemManager()

        Dim interop As Licensing.ActivationManager = mSystemManager.ActivationManager

        If String.IsNullOrEmpty(interop.GetUserEmail) Then
            Application.Logger.Info("User email not found")
        Else
            Application.Logger.Info(String.Format("User email found; EMail='{0}'", interop.GetUserEmail))
        End If
        If String.IsNullOrEmpty(interop.GetUserPwd) Then
            Application.Logger.Info("User password not found")
        Else
            Application.Logger.Info("User password found")
        End If

        Try
            If Not Directory.Exists(Common.MyUserNetSimDocumentsDirectory()) Then
                Directory.CreateDirectory(Common.MyUserNetSimDocumentsDirectory())
            End If
        Catch ex As Exception
            Application.Logger.Info("Could not create user directory: " & ex.Message)
        End Try

        ' The wizard flag is set on first run, and on later runs when either credential is
        ' missing.
        If Common.MyUserSettings().IsFirstRun = True Then
            mActivationWizardFlag = True
        Else
            If (String.IsNullOrEmpty(interop.GetUserEmail) Or String.IsNullOrEmpty(interop.GetUserPwd)) Then
                mActivationWizardFlag = True
            End If
        End If
        ' Activation is checked only when both credentials are present. A demo result is still
        ' switched to demo mode through Deactivate and sets the continue-demo prompt flag. Missing
        ' credentials go straight to Deactivate.
        If (Not String.IsNullOrEmpty(interop.GetUserEmail) And Not String.IsNullOrEmpty(interop.GetUserPwd)) Then
            mSystemManager.CheckActivation()
            If (mSystemManager.IsDemo) Then
                mSystemManager.Deactivate()

                Application.Logger.Info(String.Format("Application deactivatedto demo mode"))
                mContinueDemoPromptFlag = True

            Else
                Application.Logger.Info(String.Format("Application activated in non-demo mode"))
            End If
        Else
            mSystemManager.Deactivate()
            Application.Logger.Info(String.Format("Application deactivated  to demo mode"))
        End If
        mUser = New User(interop.GetUserEmail(), interop.GetUserPwd(), mSystemManager.ProductVersion)


        mSplash.UpdateProgress("Initializing command database")

        'Instantiate the cacher
        Caching.NetSimCacher.GetInstance()

        ' When the user has turned data caching off, an OptedOut record is handed to the cacher,
        ' with the email used as both Email and Username.
        If Not Common.MyUserSettings.DataCachingEnabled Then
            Caching.NetSimCacher.GetInstance.UploadSingle(mUser, New Caching.OptedOut() With {.Email = mUser.Email, .Username = mUser.Email})
        End If

        mNewsLoader = New NewsLoader(mUser)
        mRecentLoader = New RecentLoader()

        mProcesses.Add(mNewsLoader)
        mProcesses.Add(mRecentLoader)
        mProcesses.Add(New ParserLoader(mSystemManager))
        mProcesses.Add(New FileAssociationWorker())
        mProcesses.Add(New UrlProtocolWorker())
        mProcesses.Add(New FontFetchWorker())
        mProcesses.Add(New SampleCopier())

        ' The count is set, and each handler attached, before the matching Start. An operation
        ' that finishes at once therefore still counts down from the full total and is not missed.
        mRunningProcessesCount = mProcesses.Count
        For Each pProc As IThreadedOperation In mProcesses
            AddHandler pProc.Complete, AddressOf OperationComplete
            pProc.Start()
        Next
    End Sub

    Private Sub OperationComplete()
        mRunningProcessesCount -= 1

        If mRunningProcessesCount = 0 Then
            Dim SingleUserData As New MainWindow.StartupData() With {
                .ActivationWizardFlag = False,
                .ContinueDemoPromptFlag = False,
                .SystemManager = mSystemManager,
                .User = mUser,
                .NewsFeed = mNewsLoader.NewsList,
                .RecentLabs = mRecentLoader.RecentLabs,
                .SavedLabs = mRecentLoader.SavedLabs,
                .RecentDevices = mRecentLoader.RecentDevices,
                .SavedTopologies = mRecentLoader.SavedTopologies}
            Dim cSingleton = MainWindow.GetSingleton(SingleUserData)
            ' The splash closes only after the main window has been created from the startup data.
            mSplash.Close()
            cSingleton.Show()
        End If
    End Sub
End Class
