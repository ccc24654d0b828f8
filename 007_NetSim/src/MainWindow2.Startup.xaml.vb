' Builds and starts the main window from a StartupData bundle, and creates only one instance of
' it. The constructor loads the recent and saved lists, keeps the system manager, opens two SQLite
' data stores and builds the XAML tree. Initialize then sets up activation state, an hourly timer,
' the user, the news feed, the engine callback and the startup view. The command-line entry points
' send a lab ID or a file path to the loaders, and read-only properties report user, topology and
' section state to bindings.
Imports System.ComponentModel
Imports System.IO
Imports System.Management
Imports System.Timers
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports CytaFen
Imports Selnero.NetworkDesigner.Miscellaneous
Imports NetSim.AutomatedRegressionTester.View
Imports NetSim.AutomatedRegressionTester.ViewModel
Imports NetSim.Compilers
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.View
Imports NetSim.Activation.UI.ViewModel
Imports NetSim.Data
Imports NetSim.ViewModel
Imports NetSim.View
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Selnero.Shared
Imports nsEngine
Imports NetSim.Grade

'''<summary>
'''The main window. It provides the HOME, LABS, DESIGNER and COMPILER sections.
''' </summary>
Partial Public Class MainWindow2
    Inherits Window
    Implements IConsoleEventHandler
    Implements INotifyPropertyChanged
    Implements IConfigureProxyHandler
    Implements IUIDeviceHandler

#Region "Singleton Methods"
    ''' <summary>
    ''' Each is a shared RoutedCommand with no input gestures, so it does nothing until a
    ''' CommandBinding handles it; all windows share the same instances.
    ''' </summary>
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
    ''' Set only by the GetSingleton overload that takes StartupData, and never cleared here.
    ''' </summary>
    Private Shared mSingleInstance As MainWindow2

    ''' <summary>
    ''' Throws when no instance exists yet, so GetSingleton(pStartupData) must run first. The
    ''' message names SystemManager, but the only check is whether the instance is Nothing.
    ''' </summary>
    Public Shared Function GetSingleton() As MainWindow2
        If mSingleInstance Is Nothing Then Throw New Exception("MainWindow requires valid SystemManager to initialize")
        Return mSingleInstance
    End Function

    ''' <summary>
    ''' Only the first call builds the window; later calls ignore pStartupData and return the
    ''' existing instance.
    ''' </summary>
    Public Shared Function GetSingleton(pStartupData As StartupData) As MainWindow2
        If mSingleInstance Is Nothing Then mSingleInstance = New MainWindow2(pStartupData)
        Return mSingleInstance
    End Function
#End Region

    Private Const StandardeTreeName As String = "Standard"
    Private Const CustomTreeName As String = "Custom"
    Private Const CoursewareTreeName As String = "CCNA Courseware"
    Private Const ExpansionTreeName As String = "Example Publishing"
    Private Const CoursewareV2TreeName As String = "CCNA Courseware"
    Private Const CoursewareV3TreeName As String = "CCNP Courseware"
    Private Const JUST_VIEWER As Boolean = False

    Private WithEvents mSystemManager As SystemManager
    Private WithEvents mEngine As clsMain
    Private mUser As User

    Private mStandardDM As DataManagement
    Private mCustomDM As DataManagement
    Private mDisplayActivationWizard As Boolean
    Private mDisplayContinueDemoPrompt As Boolean

    Private mIsDeactivationClosing As Boolean
    Private mIsUpdateClosing As Boolean
    Private mIsActivationAlert As Boolean
    Private mIsUpdateAvailable As Boolean
    ''' <summary>
    ''' Initialize creates it and starts it with a one-hour interval that repeats.
    ''' </summary>
    Private WithEvents mAuthenticationTimer As System.Timers.Timer
    Private mRecorderActive As Boolean


    Private mCurrentLabDescription As String
    Private mUpdateCheckWorker As UpdateCheckWorker

    'Activation
    Private mActivationWindow As ActivateWindowView
    Private mActivationWindowVM As ActivateWindowViewModel
    Private mPreviousProductSkus As List(Of String)
    Private mActivationWizard As NetSim.Activation.UI.View.MainWindow
    Private mActivationWizardVM As NetSim.Activation.UI.ViewModel.MainWindowViewModel
    Private WithEvents mXpsViewer As ExternalXpsViewer
    Private WithEvents mNetMapViewer As ExternalNetMapViewer

    Friend WithEvents MainWindow As MainWindow2
    Friend WithEvents ComponentSelect As System.Windows.Controls.ListBox
    Friend WithEvents LabGrid As System.Windows.Controls.Grid
    Friend WithEvents NetMap As Selnero.NetMap
    Friend WithEvents ConsolesToggleButton As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents NetDesigner As Selnero.NetMap
    Friend WithEvents Compiler As LabCompiler

    ''' <summary>
    ''' Rejects Guid.Empty. The display name gets a "[Standard] " prefix on the name looked up in
    ''' the standard store, so a lab named "Basic Routing" becomes "[Standard] Basic Routing", and
    ''' the lab always loads from mStandardDM.
    ''' </summary>
    Public Sub LaunchLabFromCommandLineArgument(ByVal pLabID As Guid)
        If pLabID = Guid.Empty Then Throw New ArgumentException("Lab ID not valid.", NameOf(pLabID))

        mSelectedLabToLoad = pLabID
        mSelectedLabNameToLoad = "[Standard] " & mStandardDM.GetLabNameByID(pLabID)
        LoadLabFromSelected(mStandardDM)
    End Sub

    ''' <summary>
    ''' Throws when the file does not exist. The extension is matched without regard to case, so
    ''' "Lab1.LAB" goes to LoadLabFromFile. ".bsn" loads a topology, ".top" is ignored silently, and
    ''' any other extension, including none, logs a warning with only the file name.
    ''' </summary>
    Public Sub LaunchFileFromCommandLineArgument(ByVal pFilePath As String)
        If Not System.IO.File.Exists(pFilePath) Then Throw New ArgumentException("File path not valid.", NameOf(pFilePath))

        If String.Equals(Path.GetExtension(pFilePath), ".bsn", StringComparison.OrdinalIgnoreCase) Then
            LoadTopologyFromFile(pFilePath)
        ElseIf String.Equals(Path.GetExtension(pFilePath), ".lab", StringComparison.OrdinalIgnoreCase) Then
            LoadLabFromFile(pFilePath)
        ElseIf Not (String.Equals(Path.GetExtension(pFilePath), ".top", StringComparison.OrdinalIgnoreCase)) Then
            Application.Logger.Warn(String.Format("Launched with unknown file type; '{0}'", Path.GetFileName(pFilePath)))
        End If
    End Sub

    ''' <summary>
    ''' The setter raises PropertyChanged on every assignment, even when the value is unchanged.
    ''' </summary>
    Public Property RecorderActive As Boolean
        Get
            Return mRecorderActive
        End Get
        Set(ByVal value As Boolean)
            mRecorderActive = value
            NotifyPropertyChanged("RecorderActive")
        End Set
    End Property

    ''' <summary>
    ''' False while no user is set; otherwise the user's own activation check decides.
    ''' </summary>
    Public ReadOnly Property IsUserAuthenticated As Boolean
        Get
            If mUser IsNot Nothing Then
                Return mUser.IsActivated()
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Set and notified only in Initialize, when the activation check reports that the validation
    ''' date is past its day limit.
    ''' </summary>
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

    ''' <summary>
    ''' A topology counts as running when it is read-only. The result is false if either the
    ''' designer or its selected topology is missing.
    ''' </summary>
    Public ReadOnly Property IsCurrentTopologyRunning As Boolean
        Get
            If NetDesigner IsNot Nothing AndAlso NetDesigner.SelectedTopology IsNot Nothing Then
                Return NetDesigner.SelectedTopology.IsReadOnly
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property IsTopologyDeviceSelected As Boolean
        Get
            If NetDesigner IsNot Nothing AndAlso NetDesigner.SelectedTopology IsNot Nothing Then
                Return NetDesigner.SelectedTopology.IsDeviceSelected
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Maps the section list index to a section: 0 Home, 1 Labs, 2 Designer, 3 Compiler. Any other
    ''' index (such as -1 for no selection) or a missing list returns Nothing, which becomes the
    ''' enum's zero value rather than a separate "none".
    ''' </summary>
    Public ReadOnly Property ActiveComponent As ActiveComponentType
        Get
            If ComponentSelect IsNot Nothing Then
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
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property CurrentDescription As String
        Get
            Return mCurrentLabDescription
        End Get
    End Property

    ''' <summary>
    ''' True only when the CLI mode setting equals "Window". A plain "=" compares case-sensitively
    ''' unless Option Compare Text is in effect.
    ''' </summary>
    Public ReadOnly Property IsBeginnerMode As Boolean
        Get
            Return MyUserSettings.CliMode = "Window"
        End Get
    End Property

    ''' <summary>
    ''' Private, so creation goes through GetSingleton. The data stores and mSystemManager are set
    ''' before InitializeComponent, and Initialize runs after it, because Initialize uses both the
    ''' named controls and these fields (for example, Compiler.DataContext = mCustomDM).
    ''' </summary>
    Private Sub New(pStartupData As StartupData)
        ReadRecentLabs(pStartupData.RecentLabs)
        ReadSavedLabs(pStartupData.SavedLabs)
        ReadRecentDevies(pStartupData.RecentDevices)
        ReadSavedTopologies(pStartupData.SavedTopologies)
        mSystemManager = pStartupData.SystemManager

        mStandardDM = New DataManagement(MyStandardDBConnectionString, DataManagement.RDBMS_Enum.SQLite)
        mCustomDM = New DataManagement(MyCustomDBConnectionString, DataManagement.RDBMS_Enum.SQLite)

        InitializeComponent()
        Initialize(pStartupData)
    End Sub

    ''' <summary>
    ''' Copies the two startup prompt flags and sets the activation alert. It starts the timer,
    ''' stores the user, loads news, hooks the engine and applies saved settings, in that order.
    ''' </summary>
    Private Sub Initialize(pStartupData As StartupData)
        mDisplayActivationWizard = pStartupData.ActivationWizardFlag
        mDisplayContinueDemoPrompt = pStartupData.ContinueDemoPromptFlag

        ' Changes only the alert flag; a result of false leaves mIsActivationAlert at its default
        ' False.
        If mSystemManager.Activation.IsValidationDateGreaterThanDays() Then
            mIsActivationAlert = True
            NotifyPropertyChanged("IsActivationAlert")
        End If

        mAuthenticationTimer = New System.Timers.Timer
        mAuthenticationTimer.AutoReset = True
        ' 1 * 3600 * 1000 = 3,600,000 ms, which is one hour.
        mAuthenticationTimer.Interval = 1 * 3600 * 1000
        mAuthenticationTimer.Start()
        mUser = pStartupData.User
        ' Notified after mUser is assigned so that bindings read the new user's activation state.
        NotifyPropertyChanged("IsUserAuthenticated")

        LoadNewsFeed(pStartupData.NewsFeed)

        ' The engine reports device events back to this window, which implements IUIDeviceHandler.
        ' The manager receives an adapter over this window's Dispatcher as its global
        ' synchronizing object.
        mEngine = mSystemManager.GetNetSimInstance
        mEngine.DeviceCallback = Me
        mSystemManager.SetGlobalSynchronizingObject(New DispatcherWinFormsCompatAdapter(Me.Dispatcher))

        ' An empty or Nothing lab path falls back to the user's documents directory for the
        ' program.
        If String.IsNullOrEmpty(MyUserSettings.LabFilePath) Then
            MyUserSettings.LabFilePath = MyUserNetSimDocumentsDirectory()
        End If

        ' Selects the section list item that matches the saved startup view text; this sets the
        ' index that ActiveComponent reads.
        Common.SelectStringItem(ComponentSelect, MyUserSettings.StartupView)

        ' The NetMap tab strip takes the HiddenTabControl style from this window's resources,
        ' which must define that key.
        NetMap.TopologyTabControl.Style = Me.Resources("HiddenTabControl")
        Compiler.DataContext = mCustomDM
        ' Registered as the application's main window, so closing it shuts the application down.
        Application.Current.MainWindow = Me
        Application.Current.ShutdownMode = Windows.ShutdownMode.OnMainWindowClose
    End Sub

    ''' <summary>
    ''' When checked, row 0 takes all the star space and row 2 collapses to zero height. When
    ''' unchecked, rows 0 and 2 each take 0.5 star, an even split. Row 1 is never changed.
    ''' </summary>
    Private Sub ConsolesToggleButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ConsolesToggleButton.Click
        If ConsolesToggleButton.IsChecked Then
            LabGrid.RowDefinitions(0).Height = New GridLength(1, GridUnitType.Star)
            LabGrid.RowDefinitions(2).Height = New GridLength(0)
        Else
            LabGrid.RowDefinitions(0).Height = New GridLength(0.5, GridUnitType.Star)
            LabGrid.RowDefinitions(2).Height = New GridLength(0.5, GridUnitType.Star)
        End If
    End Sub

End Class
