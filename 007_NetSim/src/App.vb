Imports System
Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Startup goes through SingleInstanceManager, so a second launch passes its arguments to the
''' running copy instead of opening another window.
''' </summary>
Public Class EntryPoint

    ''' <summary>
    ''' WPF requires the UI thread to run in a single-threaded apartment.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main(ByVal args() As String)
        Dim lInstance As New SingleInstanceManager
        lInstance.Run(args)
    End Sub

End Class

Public Class SingleInstanceManager
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    'Reference to the Application object
    Private App As Application

    Public Sub New()
        'Set whether the application is single instance or not
        Me.IsSingleInstance = True
    End Sub

    ''' <summary>
    ''' App.Run blocks until the WPF application exits. Returning False stops the base class from
    ''' starting its own Windows Forms message loop.
    ''' </summary>
    Protected Overrides Function OnStartup(ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
        'Instanciate the Application
        App = New Application()
        'Run the application
        App.Run()
        'End this instance of the process
        Return False
    End Function

    ''' <summary>
    ''' Runs in the first instance whenever the program is launched again. The new command line is
    ''' forwarded to the WPF application.
    ''' </summary>
    Protected Overrides Sub OnStartupNextInstance(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs)
        MyBase.OnStartupNextInstance(eventArgs)
        ' App is assigned only in OnStartup, so this depends on OnStartup having already run.
        App.OnStartupNextInstance(eventArgs)
    End Sub


End Class

Class Application
    Inherits System.Windows.Application

#Region "Members"
    Friend Shared ReadOnly Property Logger As log4net.ILog
        Get
            Return mLog
        End Get
    End Property
    Private Shared mLog As log4net.ILog

    Public Shared ReadOnly Property IsAdministrator
        Get
            Return mIsAdministrator
        End Get
    End Property
    Private Shared mIsAdministrator As Boolean

    Public Shared ReadOnly Property StartupArgs As NetSimStartupArgs
        Get
            Return mStartupArgs
        End Get
    End Property
    Private Shared mStartupArgs As NetSimStartupArgs

#End Region

#Region "Methods"

    ''' <summary>
    ''' Logging is configured first so that later failures can be logged. Startup arguments are
    ''' parsed before the startup process is chosen and run.
    ''' </summary>
    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)
        MyBase.OnStartup(e)

        Try
            'Configure the log4net system
            log4net.Config.XmlConfigurator.Configure()
            mLog = log4net.LogManager.GetLogger("NetSim.UI.Logger")
            mLog.Info(String.Format("% % % Application Loaded ({0}) % % %", My.Application.Info.Version))

            mIsAdministrator = UserAndGroup.IsMember( _
                UserAndGroup.CurrentUser(), "Administrators", My.Computer.Name)
            mLog.Info(String.Format("'{0}' is an Administrator on '{1}' ?: {2}", UserAndGroup.CurrentUser(), My.Computer.Name, mIsAdministrator))

            mStartupArgs = New NetSimStartupArgs(e.Args)

            ' The application's resources (HiddenTabControl, which the pop-out map viewer reads)
            Resources.MergedDictionaries.Add(New ResourceDictionary With {.Source = New Uri("/NetSim;component/applicationresources.xaml", UriKind.Relative)})

            'We're ready to show the user what's going on. Let the Startup Process take over now.
            Dim lStartupProcess As IStartupProcess = StartupProcessFactory.FactoryGetStartupProcess()
            lStartupProcess.Run()

        Catch ex As System.UnauthorizedAccessException
            HandleException(Me, ex)
            If mLog IsNot Nothing Then
                mLog.Error(ex.ToString)
            End If
        Catch ex As Exception
            HandleException(Me, ex)
            If mLog IsNot Nothing Then
                mLog.Error(ex.ToString)
            End If
            Me.Shutdown()
        End Try

    End Sub

    ''' <summary>
    ''' The new command line is evaluated against the existing arguments. A lab is loaded if one was
    ''' given, otherwise a file.
    ''' </summary>
    Public Sub OnStartupNextInstance(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs)
        Try

            'Evaluate startup arguments
            If eventArgs IsNot Nothing AndAlso eventArgs.CommandLine IsNot Nothing Then
                mStartupArgs.EvaluateStartupArguments(eventArgs.CommandLine.ToArray())
            End If

            'Bring the main window to the foreground
            MainWindow.Activate()

            'Load previously set-up lab or netfile, if necessary
            Dim lLauncher As Global.NetSim.MainWindow = Global.NetSim.MainWindow.GetSingleton
            ' A lab GUID takes precedence over a file path.
            If mStartupArgs.IsLabToLoad Then
                lLauncher.LaunchLabFromCommandLineArgument(mStartupArgs.LabToLoadID)
            ElseIf mStartupArgs.IsFileToLoad Then
                lLauncher.LaunchFileFromCommandLineArgument(mStartupArgs.FileToLoad)
            End If

        Catch ex As Exception
            If mLog IsNot Nothing Then
                mLog.Error(ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handled is not set here, so WPF's default handling still follows the message box.
    ''' </summary>
    Public Sub UnhandledExceptionHandler(ByVal sender As Object, ByVal e As Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        HandleException(sender, e.Exception)
    End Sub

    ''' <summary>
    ''' Logs the exception, then shows a modal box with its type, message, sender and time. sender
    ''' must not be Nothing, because ToString is called on it.
    ''' </summary>
    Public Shared Sub HandleException(ByVal sender As Object, ByVal ex As Exception)
        If mLog IsNot Nothing Then
            mLog.Error(ex.ToString)
        End If
        NetSimMessageBox.Show( _
            String.Format("An exception of type {0} has occurred. {1} Details: {2} {1} {3} invoked the exception at {4}.", ex.[GetType]().ToString(), Environment.NewLine, ex.Message.ToString(), sender.[ToString](), DateTime.Now), _
            ex.[GetType]().ToString(), _
            MessageBoxButton.OK, _
            MessageBoxImage.Error, _
            MessageBoxResult.OK)
    End Sub

    Private Sub App_Exit(sender As Object, e As ExitEventArgs) Handles Me.[Exit]
        'Save user preferences
        My.Settings.Save()
        mLog.Info("Application exited normally")
    End Sub

    ''' <summary>
    ''' Pushes a nested frame that a Background-priority callback ends. Everything queued at higher
    ''' priority runs before this returns.
    ''' </summary>
    Public Shared Sub DoEvents()
        ' Start a new DispatcherFrame which we'll push to process its messages
        Dim lExitFrame As New System.Windows.Threading.DispatcherFrame

        ' Begin invoking this DispatcherFrame with background priority, meaning it'll only
        ' proceed once all other events have been processed
        Dim lDispatcherOperation As System.Windows.Threading.DispatcherOperation = System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke( _
            System.Windows.Threading.DispatcherPriority.Background, exitFrameCallback, lExitFrame)

        ' Push the event queue to be processed
        System.Windows.Threading.Dispatcher.PushFrame(lExitFrame)

        ' At this point, all other events queued before the exitFrameCallback invocation
        ' above will have been processed. If it's not yet complete, abort it because
        ' continuing to process it would lead to unwanted reentrancy.
        If lDispatcherOperation.Status <> System.Windows.Threading.DispatcherOperationStatus.Completed Then lDispatcherOperation.Abort()
    End Sub

    ''' <summary>
    ''' Kept as a shared delegate so DoEvents does not create a new one on each call.
    ''' </summary>
    Private Shared exitFrameCallback As New Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrame)
    Private Shared Function ExitFrame(ByVal state As Object) As Object
        ' state is always the frame passed in by DoEvents. Setting Continue to False makes
        ' PushFrame return.
        Dim f As Windows.Threading.DispatcherFrame = TryCast(state, Windows.Threading.DispatcherFrame)
        f.Continue = False
        Return Nothing
    End Function

#End Region

End Class
