Imports NetSim.Engine

Partial Public Class MainWindow2
    Inherits Global.System.Windows.Window
    Implements IConsoleEventHandler, nsEngine.IUIDeviceHandler, Global.System.ComponentModel.INotifyPropertyChanged, Global.NetSim.Activation.UI.Model.IConfigureProxyHandler, Global.System.Windows.Markup.IComponentConnector, Global.System.Windows.Markup.IStyleConnector

    ''' <summary>
    ''' Every WithEvents field stays Nothing until InitializeComponent loads the layout. Assigning
    ''' the field attaches any Handles-clause handlers, and replacing it detaches them from the old
    ''' instance. Code that runs before loading must not touch these controls.
    ''' </summary>
    Friend WithEvents ClearCommand As Global.System.Windows.Input.CommandBinding

    Friend WithEvents CloseCommand As Global.System.Windows.Input.CommandBinding

    Friend WithEvents HelpCommand As Global.System.Windows.Input.CommandBinding

    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    Friend WithEvents Overlay As Global.System.Windows.Controls.Grid

    Friend WithEvents MainStatusBar As Global.System.Windows.Controls.Primitives.StatusBar

    Friend WithEvents ActivationAlertButton As Global.System.Windows.Controls.Button

    Friend WithEvents MainMenuBar As Global.System.Windows.Controls.Menu

    Friend WithEvents TestScriptMenuItem As Global.System.Windows.Controls.MenuItem

    Friend WithEvents SavedTopologyMI As Global.System.Windows.Controls.MenuItem

    Friend WithEvents SavedMI As Global.System.Windows.Controls.MenuItem

    Friend WithEvents RecentMI As Global.System.Windows.Controls.MenuItem

    Friend WithEvents BeginnerModeMI As Global.System.Windows.Controls.MenuItem

    Friend WithEvents AdvancedModeMI As Global.System.Windows.Controls.MenuItem

    Friend WithEvents MenuItem1 As Global.System.Windows.Controls.MenuItem

    Friend WithEvents GradeLabButton As Global.System.Windows.Controls.Button

    Friend WithEvents NewDeviceButton As Global.System.Windows.Controls.Button

    Friend WithEvents ClearTopologyButton As Global.System.Windows.Controls.Button

    Friend WithEvents RunButton As Global.System.Windows.Controls.Button

    Friend WithEvents MoveUpButton As Global.System.Windows.Controls.Button

    ''' <summary>
    ''' The three column definitions are separate fields, so code can resize the left or right side
    ''' independently of the splitter column between them.
    ''' </summary>
    Friend WithEvents MainContentLeftColumn As Global.System.Windows.Controls.ColumnDefinition

    Friend WithEvents MainContentSplitterColumn As Global.System.Windows.Controls.ColumnDefinition

    Friend WithEvents MainContentRightColumn As Global.System.Windows.Controls.ColumnDefinition

    Friend WithEvents LabsLBItem As Global.System.Windows.Controls.ListBoxItem

    Friend WithEvents DesignerLBItem As Global.System.Windows.Controls.ListBoxItem

    Friend WithEvents CompilerLBItem As Global.System.Windows.Controls.ListBoxItem

    Friend WithEvents SavedTopologiesList As Global.System.Windows.Controls.ListBox

    Friend WithEvents SavedLabsList As Global.System.Windows.Controls.ListBox

    Friend WithEvents RecentLabsList As Global.System.Windows.Controls.ListBox

    Friend WithEvents SelectLabTree As Global.System.Windows.Controls.ComboBox

    Friend WithEvents RecentDevicesText As Global.System.Windows.Controls.TextBlock

    Friend WithEvents RecentDevicesLB As Global.System.Windows.Controls.ListBox

    Friend WithEvents DeviceTreeView As Global.System.Windows.Controls.TreeView

    Friend WithEvents CompilerLabTree As Global.System.Windows.Controls.ContentControl

    Friend WithEvents ComponentPanel As Global.System.Windows.Controls.TabControl

    Friend WithEvents HomeComponentTab As Global.System.Windows.Controls.TabItem

    Friend WithEvents LabButton As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock1 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents DemoButton As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock2 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents CreateTopologyButton As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock4 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents CompileLabButton As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock6 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents GetStartedButton As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock8 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents OpenManualButton As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock10 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents WatchVideoButton As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock12 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ExitButton2 As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlock14 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents newsItemsControl As Global.System.Windows.Controls.ItemsControl

    Friend WithEvents txbDefaultNews As Global.System.Windows.Controls.TextBox

    Friend WithEvents LabComponentTab As Global.System.Windows.Controls.TabItem

    Friend WithEvents PopoutInstructionsButton As Global.System.Windows.Controls.Button

    Friend WithEvents PopoutNetMapButton As Global.System.Windows.Controls.Button

    Friend WithEvents txtSelneroText As Global.System.Windows.Controls.TextBlock

    Friend WithEvents SettingsButton2 As Global.System.Windows.Controls.Button

    Friend WithEvents LaunchSdmButton As Global.System.Windows.Controls.Button

    Friend WithEvents DesignerComponentTab As Global.System.Windows.Controls.TabItem

    Friend WithEvents CompilerComponentTab As Global.System.Windows.Controls.TabItem

    ''' <summary>
    ''' This flag makes InitializeComponent load the layout at most once per instance. A second call
    ''' returns without reloading, so it cannot reset the controls or attach their handlers twice.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/NetSim;component/windows/mainwindow.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Markup can name a handler method by string, and this builds the delegate for it. The name
    ''' must match an instance method on this window whose signature fits delegateType. If it does
    ''' not, Delegate.CreateDelegate throws ArgumentException while the layout loads, not at build
    ''' time.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Function _CreateDelegate(ByVal delegateType As Global.System.Type, ByVal handler As String) As Global.System.Delegate
        ' The delegate targets Me, so any event source holding it keeps this window reachable
        ' until the handler is removed.
        Return Global.System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
