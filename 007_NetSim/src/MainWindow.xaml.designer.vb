#Region "Imports"

Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms.Screen
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows.Xps.Packaging
Imports Selnero.OfflineDataCache
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.View
Imports NetSim.Common
Imports NetSim.Common.Controls
Imports NetSim.Common.IO
Imports NetSim.Common.Updates
Imports NetSim.Components
Imports NetSim.Data
Imports NetSim.Data.Configuration
Imports NetSim.Documents
Imports NetSim.Engine
Imports NetSim.Engine.SelneroNetsim
Imports NetSim.Engine.SelneroNetsim.Debugging
Imports NetSim.Engine.Service.SelneroNetsimService.Contracts
Imports NetSim.Engine.Service.SelneroNetsimService.Utils
Imports NetSim.Grade.Components
Imports NetSim.Grade.Components.Assessments
Imports NetSim.Grade.Components.Crowdsource.Model
Imports NetSim.Grade.Components.WebServiceProxy
Imports NetSim.Log
Imports NetSim.Scorm
Imports NetSim.Sdn
Imports NetSim.UI
Imports NetSim.Upgrade
Imports NetSim.Windows
Imports NetSim.Windows.Menu
Imports nsEngine

#End Region

Partial Public Class MainWindow
    Inherits Global.System.Windows.Window
    Implements IConsoleEventHandler, INotifyPropertyChanged, nsEngine.IUIDeviceHandler, IConfigureProxyHandler, Global.System.Windows.Markup.IComponentConnector, Global.System.Windows.Markup.IStyleConnector

    ''' <summary>
    ''' Each WithEvents field is filled from the markup element with the same x:Name when
    ''' InitializeComponent loads the XAML. Before that call it is Nothing, so code that runs
    ''' earlier must not touch these fields. Renaming a field or its element without the other
    ''' breaks the link. Handles clauses follow the field, so reassigning it moves the event wiring
    ''' to the new object.
    ''' </summary>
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

    Friend WithEvents MainContentLeftColumn As Global.System.Windows.Controls.ColumnDefinition

    Friend WithEvents MainContentSplitterColumn As Global.System.Windows.Controls.ColumnDefinition

    Friend WithEvents MainContentRightColumn As Global.System.Windows.Controls.ColumnDefinition

    Friend WithEvents ComponentSelect As Global.System.Windows.Controls.ListBox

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

    Friend WithEvents LabGrid As Global.System.Windows.Controls.Grid

    Friend WithEvents LabView As Global.System.Windows.Controls.TabControl

    Friend WithEvents PopoutInstructionsButton As Global.System.Windows.Controls.Button

    ''' <summary>
    ''' Despite its name, this is typed as LabTextViewer rather than the stock DocumentViewer, so
    ''' only members of that type are available.
    ''' </summary>
    Friend WithEvents DocumentViewer1 As LabTextViewer

    Friend WithEvents PopoutNetMapButton As Global.System.Windows.Controls.Button

    ''' <summary>
    ''' NetMap and NetDesigner share the Selnero.NetMap type but are separate instances. Code must
    ''' pick the lab map or the designer surface explicitly.
    ''' </summary>
    Friend WithEvents NetMap As Global.Selnero.NetMap

    ''' <summary>
    ''' IsChecked on a ToggleButton is a Nullable(Of Boolean). Compare it with True instead of using
    ''' it directly as a condition.
    ''' </summary>
    Friend WithEvents ConsolesToggleButton As Global.System.Windows.Controls.Primitives.ToggleButton

    Friend WithEvents BlankConsole As Global.System.Windows.Controls.Border

    Friend WithEvents txtSelneroText As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ConsolePanel As Global.System.Windows.Controls.DockPanel

    Friend WithEvents SettingsButton2 As Global.System.Windows.Controls.Button

    Friend WithEvents LaunchSdmButton As Global.System.Windows.Controls.Button

    Friend WithEvents DevicesList As Global.System.Windows.Controls.ComboBox

    Friend WithEvents Consoles As Global.System.Windows.Controls.TabControl

    Friend WithEvents DesignerComponentTab As Global.System.Windows.Controls.TabItem

    Friend WithEvents NetDesigner As Global.Selnero.NetMap

    Friend WithEvents CompilerComponentTab As Global.System.Windows.Controls.TabItem

    ''' <summary>
    ''' The compiler tab's content is this LabCompiler instance. It is reached through this field,
    ''' not by searching the tab's children.
    ''' </summary>
    Friend WithEvents Compiler As LabCompiler

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/NetSim;component/windows/mainwindow.xaml", Global.System.UriKind.Relative)

        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Takes a delegate type and a handler method name, and always returns a delegate bound to this
    ''' window instance.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Function _CreateDelegate(ByVal delegateType As Global.System.Type, ByVal handler As String) As Global.System.Delegate
        ' The handler is looked up by name on this window at run time, so renaming a method that
        ' the markup names still compiles but fails here. Delegate.CreateDelegate throws
        ' ArgumentException when no instance method with that name and a matching signature
        ' exists, and the name match is case-sensitive.
        Return Global.System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
