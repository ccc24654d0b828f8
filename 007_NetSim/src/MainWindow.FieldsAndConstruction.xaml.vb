Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports Selnero.GraphMath
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.View
Imports NetSim.Activation.UI.ViewModel
Imports NetSim.AutomatedRegressionTester.Engine
Imports NetSim.AutomatedRegressionTester.UI
Imports NetSim.AutomatedRegressionTester.View
Imports NetSim.AutomatedRegressionTester.ViewModel
Imports nsEngine
Imports NetSim.Data
Imports NetSim.View
Imports NetSim.ViewModel

Partial Public Class MainWindow
    Inherits Window
    Implements IConsoleEventHandler
    Implements INotifyPropertyChanged
    Implements nsEngine.IUIDeviceHandler
    Implements IConfigureProxyHandler

    Private Const StandardeTreeName As String = "Standard"
    Private Const CustomTreeName As String = "Custom"
    Private Const CoursewareTreeName As String = "CCNA Courseware"
    Private Const ExpansionTreeName As String = "McGraw-Hill Education"
    Private Const CoursewareV2TreeName As String = "CCNA Courseware V2"
    Private Const CoursewareV3TreeName As String = "CCNP Courseware"

    ' ReSharper disable once RedundantAssignment
    Private Const JUST_VIEWER As Boolean = False

    'Singleton to avoid having two instances of the main app running
    Private Shared mSingleInstance As MainWindow
    Public Shared LoadLabCommand As New RoutedCommand
    Public Shared GradeLabCommand As New RoutedCommand
    Public Shared PackageLabCommand As New RoutedCommand
    Public Shared LaunchExternalViewerCommand As New RoutedCommand
    Public Shared LaunchExternalNetMapViewerCommand As New RoutedCommand
    Public Shared PasteRouterConfigCommand As New RoutedCommand
    Public Shared SaveAllCommand As New RoutedCommand
    Public Shared ExpandDevicesCommand As New RoutedCommand
    Public Shared MoveOneDeviceCommand As New RoutedCommand
    Public Shared JumpToDeviceCommand As New RoutedCommand
    Public Shared ClearNetMapCommand As New RoutedCommand
    Public Shared AddDeviceCommand As New RoutedCommand
    Public Shared AddConnectionCommand As New RoutedCommand
    Public Shared RunCommand As New RoutedCommand
    Public Shared ImportLabCommand As New RoutedCommand
    Public Shared ImportLabPackCommand As New RoutedCommand
    Public Shared ExportLabCommand As New RoutedCommand
    Public Shared ExportLabPackCommand As New RoutedCommand
    Public Shared EditDBCommand As New RoutedCommand
    Public Shared DeleteDBCommand As New RoutedCommand
    Public Shared NewDBCommand As New RoutedCommand
    Public Shared SaveDBCommand As New RoutedCommand
    Public Shared CancelDBCommand As New RoutedCommand
    Public Shared WizardCommand As New RoutedCommand
    Public Shared MoveUpCommand As New RoutedCommand
    Public Shared MoveDownCommand As New RoutedCommand
    Public Shared ConsoleCommand As New RoutedCommand
    Public Shared ActivateCommand As New RoutedCommand
    Public Shared DeactivateCommand As New RoutedCommand
    Public Shared UpgradeCommand As New RoutedCommand
    Public Shared UpdateCommand As New RoutedCommand

    ''' <summary>
    ''' This overload never creates the window. It throws until the StartupData overload has run
    ''' once.
    ''' </summary>
    Public Shared Function GetSingleton() As MainWindow
        If mSingleInstance Is Nothing Then
            Throw New Exception("MainWindow requires valid SystemManager to initialize")
        End If

        Return mSingleInstance
    End Function

    ''' <summary>
    ''' Only the first call builds the window. Later calls return the existing instance and ignore
    ''' pStartupData.
    ''' </summary>
    Public Shared Function GetSingleton(pStartupData As StartupData) As MainWindow
        If mSingleInstance Is Nothing Then
            mSingleInstance = New MainWindow(pStartupData)
        End If

        Return mSingleInstance
    End Function

    ''' <summary>
    ''' Order matters here. mSystemManager and both data managers must be set before Initialize,
    ''' which reads mSystemManager.ActivationManager and assigns mCustomDM to the Compiler.
    ''' InitializeComponent must also run before Initialize, which touches ComponentSelect, NetMap
    ''' and Compiler.
    ''' </summary>
    Private Sub New(pStartupData As StartupData)

        'Read configuration data from the StartupData object
        ReadRecentLabs(pStartupData.RecentLabs)
        ReadSavedLabs(pStartupData.SavedLabs)
        ReadRecentDevies(pStartupData.RecentDevices)
        ReadSavedTopologies(pStartupData.SavedTopologies)

        mSystemManager = pStartupData.SystemManager
        mStandardDM = New NetSim.Data.DataManagement(Common.MyStandardDBConnectionString)
        mCustomDM = New NetSim.Data.DataManagement(Common.MyCustomDBConnectionString)

        '' This call is required by the Windows Form/Presentation Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Initialize(pStartupData)

    End Sub

    Private WithEvents mSystemManager As SystemManager
    Private WithEvents mEngine As clsMain
    Private mStandardDM As DataManagement
    Private mCustomDM As DataManagement

    Private Sub Initialize(pStartupData As StartupData)
        ' Add any initialization after the InitializeComponent() call.
        mDisplayActivationWizard = pStartupData.ActivationWizardFlag
        mDisplayContinueDemoPrompt = pStartupData.ContinueDemoPromptFlag

        'Verify license status
        If mSystemManager.ActivationManager.HasProducts() Then
            mIsActivationAlert = True
            ' Raised only when the license is invalid. The field otherwise keeps its default of
            ' False.
            NotifyPropertyChanged("IsActivationAlert")
        End If

        'Set up a timer to periodically re-authenticate user account. Again, once per hour
        mAuthenticationTimer = New System.Timers.Timer
        mAuthenticationTimer.AutoReset = True
        ' Interval is in milliseconds: 3.6 × 10^6 = 3,600,000 ms, which is one hour. With
        ' AutoReset on, Elapsed fires every hour until the timer is stopped. No
        ' SynchronizingObject is set, so Elapsed is raised on a thread-pool thread, not the UI
        ' thread.
        mAuthenticationTimer.Interval = 3.6 * 10 ^ 6
        mAuthenticationTimer.Start()

        'Set up user account reference
        mUser = pStartupData.User
        ' Raised after mUser is assigned, so bindings read the new user's state.
        NotifyPropertyChanged("IsUserAuthenticated")

        LoadNewsFeed(pStartupData.NewsFeed)

        'assume full textbox was populated so make sure picture isn't over it
        CheckNewsFeed()

        'Run core Engine
        mEngine = mSystemManager.GetNetSimInstance()
        ' The engine calls back into this window through IUIDeviceHandler.
        mEngine.DeviceCallback = Me
        ' The synchronizing object wraps this window's Dispatcher, which belongs to the thread
        ' that created the window.
        mSystemManager.SetGlobalSynchronizingObject(New DispatcherWinFormsCompatAdapter(Me.Dispatcher))

        'Ensure the last used lab file path exists in the user settings
        If String.IsNullOrEmpty(Common.MyUserSettings.LabFilePath) Then
            ' An empty or missing lab path falls back to the user's NetSim documents directory, so
            ' file dialogs always have a starting folder.
            Common.MyUserSettings.LabFilePath = Common.MyUserNetSimDocumentsDirectory
        End If

        ' The startup view comes from user settings. This selection drives ActiveComponent.
        Common.SelectStringItem(ComponentSelect, Common.MyUserSettings.StartupView)

        NetMap.TopologyTabControl.Style = Me.Resources("HiddenTabControl")
        Me.Compiler.DataContext = Me.mCustomDM

        'Locking to the dispatcher causes the application to hang for a noticeable amount of time if the
        'application is already open whenever the application starts. When the NetSim app starts, currently
        'the splash screen notes a specific thread as application owner. However, this is overruled by the
        'first thread to make a UI call, for instance when a window is created. Since the application owner
        'is set may times throughout the execution of the application, each window that is created changes
        'the thread that owns the application. Becuase of this, I'm setting an application owner here. I would
        'normally set the application owner upon startup as the UI thread that is being guarded. Now, however
        'since this is the FIRST window created, there need not be any respectable thread protection since the
        'UI is now willingly accessible to the public. Because of this, I have added a line here in order to
        'maintain an appropritate level of thread protection throught the remaining execution of the application.
        Application.Current.MainWindow = Me
        ' Closing this window ends the application even while the popout XPS or NetMap viewers are
        ' still open.
        Application.Current.ShutdownMode = ShutdownMode.OnMainWindowClose
    End Sub

    Public Sub LaunchLabFromCommandLineArgument(ByVal pLabID As Guid)
        If pLabID = Guid.Empty Then
            Throw New ArgumentException("Lab ID not valid.", "pLabID")
        End If

        ' LoadLabFromSelected receives only the data manager. The lab ID and display name are
        ' handed over through these two fields, so they are set first.
        mSelectedLabToLoad = pLabID
        ' Only the standard database is searched for the ID. The display name is built as
        ' "[Standard] " plus the stored lab name.
        mSelectedLabNameToLoad = "[Standard] " & mStandardDM.GetLabNameByID(pLabID)
        LoadLabFromSelected(mStandardDM)
    End Sub

    Public Sub LaunchFileFromCommandLineArgument(ByVal pFilePath As String)
        ' File.Exists returns False for a null, empty or malformed path, so those inputs also
        ' raise this ArgumentException.
        If Not IO.File.Exists(pFilePath) Then
            Throw New ArgumentException("File path not valid.", "pFilePath")
        End If

        ' Extensions are compared without regard to case, so "Lab.LAB" or "Net.BSN" opens like its
        ' lower-case form.
        If String.Equals(IO.Path.GetExtension(pFilePath), ".bsn", StringComparison.OrdinalIgnoreCase) Then
            LoadTopologyFromFile(pFilePath)
        ElseIf String.Equals(IO.Path.GetExtension(pFilePath), ".lab", StringComparison.OrdinalIgnoreCase) Then
            LoadLabFromFile(pFilePath)
        Else
            ' A .top file is ignored without a warning. Any other extension only logs and returns;
            ' it does not throw.
            If String.Equals(IO.Path.GetExtension(pFilePath), ".top", StringComparison.OrdinalIgnoreCase) Then Exit Sub
            Application.Logger.Warn($"Launched with unknown file type; '{IO.Path.GetFileName(pFilePath)}'")
        End If
    End Sub

    Private mUser As User
    Private mDisplayActivationWizard As Boolean
    Private mDisplayContinueDemoPrompt As Boolean
    Private mIsDeactivationClosing As Boolean
    Private mIsUpdateClosing As Boolean
    Private mIsActivationAlert As Boolean
    Private mIsUpdateAvailable As Boolean
    Private WithEvents mAuthenticationTimer As System.Timers.Timer
    Private mRecorderActive As Boolean

    Private mUpdateCheckWorker As UpdateCheckWorker
    Private mActivationWindow As ActivateWindowView
    Private mActivationWindowVM As ActivateWindowViewModel
    Private mPreviousProductSkus As List(Of String)
    Private mActivationWizard As NetSim.Activation.UI.View.MainWindow
    Private mActivationWizardVM As NetSim.Activation.UI.ViewModel.MainWindowViewModel

    Private mCurrentLabID As Guid
    Private mCurrentLab As Sim
    Private mIsLabLoaded As Boolean
    Private mIsUnsavedChanges As Boolean
    Private mSelectedLabToLoad As Guid
    Private mSelectedLabNameToLoad As String
    Private mCurrentLabFilePath As String
    Private mCurrentLabName As String
    Private mCurrentLabGuide As LabFile
    Private mCurrentLabTopologyStringWithNewGuids As String
    Private mSelectedParent As Guid
    Private mSelectedLabPack As Guid
    Private mSelectedSection As Guid
    Private mSelectedLab As Guid
    Private mIsEditingContent As Boolean

    ''Accessor to the Lab compiler root device
    Private mCompilerTree As LabTreeViewModel

    Private Recorder As RecordScriptViewModel
    Private RecorderWindow As RecordScriptView

    ''Command to execute the splitting function in the stage code for creating remote devices
    Private mSdmCommand As ICommand
    Private mImportConfigsCommand As ICommand
    Private mExportConfigsCommand As ICommand
    Private mExportTopology As ICommand
    Private mCloseTabCommand As ICommand
    Private mOpenAllDevicesCommand As ICommand
    Private mTopologyIsRunning As Boolean

    Private mInspectTopologyCommand As ICommand
    Private mNewTestScriptItem As ICommand

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private mDeviceStartingPosition As Windows.Point
    Private mAlreadyPromptedDesigner As Boolean
    Private mAlreadyPromptedCompiler As Boolean

    ''Delegate accessor to an instance of the Lab compiler tree
    Private mLabTrees As ObservableCollection(Of SearchableLabTreeViewModel)

    Private mIsHelpOverlayEnabled As Boolean
    Private mToggleHelpCommand As ICommand

    Private mTipWindow As TipWindowView
    Private mTipWindowVM As TipWindowViewModel
    Private mIsInitialTipService As Boolean

    Public Property RecorderActive As Boolean
        Get
            Return mRecorderActive
        End Get
        Set(value As Boolean)
            mRecorderActive = value
            NotifyPropertyChanged("RecorderActive")
        End Set
    End Property

    Public ReadOnly Property IsUserAuthenticated() As Boolean
        Get
            ' Returning Nothing from a Boolean property yields False, so no user means not
            ' authenticated.
            If mUser Is Nothing = False Then
                Return mUser.IsActivated
            Else : Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property IsActivationAlert As Boolean
        Get
            Return mIsActivationAlert
        End Get
    End Property

    Public ReadOnly Property IsUpdateAvailable As Boolean
        Get
            Return mIsUpdateAvailable
        End Get
    End Property

    Public ReadOnly Property IsCurrentTopologyRunning As Boolean
        Get
            'Note: Use a common one for now as both will func the same in both their respective componenets.
            If (NetDesigner Is Nothing = False) AndAlso (NetDesigner.SelectedTopology Is Nothing = False) Then
                Return NetDesigner.SelectedTopology.IsReadOnly
            Else : Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property IsTopologyDeviceSelected As Boolean
        Get
            'Note: Use a common one for now as both will func the same in both their respective componenets.
            If (NetDesigner Is Nothing = False) AndAlso (NetDesigner.SelectedTopology Is Nothing = False) Then
                Return NetDesigner.SelectedTopology.IsDeviceSelected
            Else : Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Enumerates all possible components able to display.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ActiveComponentType
        Home
        Labs
        NetworkDesigner
        LabCompiler
    End Enum

    ''' <summary>
    ''' Returns the component type displayed based on the selection box index.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ActiveComponent() As ActiveComponentType
        Get
            ' Falls back to the enum default Home when ComponentSelect is not yet created or
            ' SelectedIndex is -1 or above 3. The enum order must match the item order of
            ' ComponentSelect.
            If ComponentSelect Is Nothing = False Then
                Select Case ComponentSelect.SelectedIndex
                    Case 0
                        Return ActiveComponentType.Home
                    Case 1
                        Return ActiveComponentType.Labs
                    Case 2
                        Return ActiveComponentType.NetworkDesigner
                    Case 3
                        Return ActiveComponentType.LabCompiler
                End Select
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentDescription As String
        Get
            Return mCurrentLabDescription
        End Get
    End Property

    Private mCurrentLabDescription As String

    Public ReadOnly Property IsBeginnerMode As Boolean
        Get
            ' The exact, case-sensitive value "Window" selects beginner mode. Any other value
            ' counts as advanced.
            Return Common.MyUserSettings.CliMode = "Window"
        End Get
    End Property

    Private Sub ConsolesToggleButton_Click(sender As Object, e As RoutedEventArgs) Handles ConsolesToggleButton.Click
        ' IsChecked is nullable; an indeterminate state is not True, so it takes the balanced
        ' branch. Only rows 0 and 2 are resized.
        If ConsolesToggleButton.IsChecked Then
            'Focus on device workspace, reduce/hide console workspace
            LabGrid.RowDefinitions(0).Height = New GridLength(1, GridUnitType.Star)
            LabGrid.RowDefinitions(2).Height = New GridLength(0)
        Else
            'Balance the device and consoles workspaces
            LabGrid.RowDefinitions(0).Height = New GridLength(0.5, GridUnitType.Star)
            LabGrid.RowDefinitions(2).Height = New GridLength(0.5, GridUnitType.Star)
        End If
    End Sub

End Class
