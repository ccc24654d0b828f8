' Handles part of the main window's behaviour: the lab tree tabs, the guided-tips overlay,
' keyboard and mouse shortcuts, the hosts-file editor windows and a periodic activation recheck.
' Lab trees are built lazily from the user's activated SKUs, intersected with each category's SKU
' list, and every tree reports selections back here, where they become the pending lab to load.
' Guided tips are built as tip series that point at live controls, shown in an owned tip window,
' and torn down by Escape, a click or the window's close button. The flags mIsHelpOverlayEnabled
' and mIsInitialTipService are shared by the key, mouse, selection and close handlers. Evaluation
' prompts are held back while tips are shown and run after the first full tips tour closes.
#Region " Imports "

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Timers
Imports System.Collections.ObjectModel

Imports NetworkDesigner
Imports NetSim.Activation.UI.Model
Imports NetSim.Caching

#End Region

Partial Public Class MainWindow2
    Inherits System.Windows.Window
    Implements IConsoleEventHandler
    Implements nsEngine.IUIDeviceHandler
    Implements INotifyPropertyChanged
    Implements IConfigureProxyHandler

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses anywhere in this partial class can attach to the
    ''' command bindings' events.
    ''' </summary>
    Friend WithEvents NewCommand As System.Windows.Input.CommandBinding
    Friend WithEvents SaveCommand As System.Windows.Input.CommandBinding
    Friend WithEvents SaveAsCommand As System.Windows.Input.CommandBinding
    Friend WithEvents OpenCommand As System.Windows.Input.CommandBinding
    Friend WithEvents GradeCommand As System.Windows.Input.CommandBinding
    Friend WithEvents LoadCommand As System.Windows.Input.CommandBinding
    Friend WithEvents PackageCommand As System.Windows.Input.CommandBinding
    Friend WithEvents SearchCommand As System.Windows.Input.CommandBinding

    ''' <summary>
    ''' Double-clicking the splitter toggles the left pane. A width of exactly 30 counts as
    ''' collapsed and restores a 1:3 star split. Any other width, including star widths such as 1*,
    ''' collapses the pane to 30 pixels.
    ''' </summary>
    Private Sub GridSplitter_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        If MainContentLeftColumn.Width.Value = 30D Then
            MainContentLeftColumn.Width = New GridLength(1, GridUnitType.Star)
            MainContentRightColumn.Width = New GridLength(3, GridUnitType.Star)
        Else
            MainContentLeftColumn.Width = New GridLength(30)
        End If
    End Sub

    'This method will return the appropriate data context based on the view that is completed
    Private Function GetActiveDataContext() As Data.DataManagement
        ' In the compiler the custom data is used whatever tab is selected. Elsewhere the selected
        ' tab's display name decides, so only the tab named CustomTreeName maps to mCustomDM.
        If ActiveComponent = ActiveComponentType.LabCompiler Then
            Return mCustomDM
        Else
            Dim vTree As ViewModel.SearchableLabTreeViewModel = SelectLabTree.SelectedItem

            If vTree.DisplayName = CustomTreeName Then Return mCustomDM
        End If

        Return mStandardDM
    End Function

    ''' <summary>
    ''' Runs on each tick of the authentication timer. Once activation succeeds the handler does
    ''' nothing further. Until then it refreshes the alert flag and the user record, raises a change
    ''' for IsUserAuthenticated and reloads the standard tree's data.
    ''' </summary>
    Private Sub mAuthenticationTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles mAuthenticationTimer.Elapsed
        Application.Logger.Info("Performing routing activation check")

        If mSystemManager.Activation.IsActivated Then Return

        mIsActivationAlert = mSystemManager.Activation.IsActivationError
        mUser = New User(mSystemManager.Activation.RegistrationPersonalID, mSystemManager.Activation.RegistrationCompanyID, mSystemManager.ProductVersion)
        NotifyPropertyChanged("IsUserAuthenticated")
        RefreshStandardTreeDataContext("")
    End Sub

    ''' <summary>
    ''' Compares by membership, so order is ignored: {A, B} against {B, A} has equal counts and
    ''' finds 2 items, so it returns True. Items are not paired one to one, so {A, A} against {A, B}
    ''' also finds 2 and returns True.
    ''' </summary>
    Private Function ProductSkuListsEqual(pLeftList As List(Of String), pRightList As List(Of String)) As Boolean
        If pLeftList.Count <> pRightList.Count Then Return False

        Dim vFoundItems As Integer

        For Each vProductSku In pLeftList
            If pRightList.Contains(vProductSku) Then vFoundItems += 1
        Next

        Return vFoundItems = pLeftList.Count
    End Function

    ''' <summary>
    ''' Shows the description of the newly selected tab's current item, then clears the search in
    ''' every tree so no old filter carries over between tabs.
    ''' </summary>
    Private Sub TreeTabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles SelectLabTree.SelectionChanged
        Dim vSearchableLabTree As ViewModel.SearchableLabTreeViewModel = TryCast(SelectLabTree.SelectedItem, ViewModel.SearchableLabTreeViewModel)

        If vSearchableLabTree IsNot Nothing Then
            SetCurrentLabDescriptionForTree(vSearchableLabTree.SelectedLabDescription)
        End If

        For Each vTree In mLabTrees
            vTree.ResetSearch()
        Next

        ' SelectionChanged is a bubbling routed event, so marking it handled keeps this tab change
        ' from reaching selector handlers higher in the tree.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' SourceInitialized fires once the window handle exists, which is the earliest point at which
    ''' the saved placement can be applied.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(ByVal e As EventArgs)
        MyBase.OnSourceInitialized(e)
        Common.SetPlacement(Me, My.Settings.MainWindowPlacement)
    End Sub

    ''' <summary>
    ''' The activation wizard is hidden first because WPF only allows ShowDialog on a hidden window.
    ''' The proxy dialog then runs through its click handler with no sender, and the wizard is shown
    ''' modally again afterwards.
    ''' </summary>
    Public Sub ShowProxyWindow() Implements IConfigureProxyHandler.ShowProxyWindow
        mActivationWizard.Hide()
        ProxySettings_Click(Nothing, Nothing)
        mActivationWizard.ShowDialog()
    End Sub

    ''' <summary>
    ''' This event handler is raised when the engine launches the Selnero Editor
    ''' </summary>
    Private Sub mEngine_SelneroEditorLaunched(pParams As nsEngine.clsMain.EditorLaunchEventArgs) Handles mEngine.SelneroEditorLaunched
        ' Each editor carries the device index it was opened for, so several editors can be open
        ' at once without mixing hosts files. Its handlers are removed in
        ' SelneroEditor_CloseWindow.
        Dim vSelneroEditor As New SelneroEditorWindow(pParams.FileName, pParams.Content, pParams.DeviceIndex)
        ' These three subscriptions are the ones detached in SelneroEditor_CloseWindow. Each
        ' handler reads DeviceIndex from the sending window, so one handler set serves every open
        ' editor.
        AddHandler vSelneroEditor.WindowClosing, AddressOf SelneroEditor_CloseWindow
        AddHandler vSelneroEditor.SaveContent, AddressOf SelneroEditor_SaveContent
        AddHandler vSelneroEditor.RefreshContent, AddressOf SelneroEditor_RefreshContent
        vSelneroEditor.Show()
    End Sub

    ''' <summary>
    ''' Reloads the editor from the engine's current hosts content for that editor's device,
    ''' replacing whatever the window shows.
    ''' </summary>
    Private Sub SelneroEditor_RefreshContent(sender As SelneroEditorWindow)
        sender.RefreshContents(mEngine.GetHostsFileContent(sender.DeviceIndex))
    End Sub

    ''' <summary>
    ''' Writes the editor's current text back to the engine under the device index the editor was
    ''' opened with.
    ''' </summary>
    Private Sub SelneroEditor_SaveContent(sender As SelneroEditorWindow)
        mEngine.SaveHostsFile(sender.FileContents, sender.DeviceIndex)
    End Sub

    ''' <summary>
    ''' Only unsubscribes. Closing the window itself is left to the editor.
    ''' </summary>
    Private Sub SelneroEditor_CloseWindow(sender As SelneroEditorWindow)
        RemoveHandler sender.WindowClosing, AddressOf SelneroEditor_CloseWindow
        RemoveHandler sender.SaveContent, AddressOf SelneroEditor_SaveContent
        RemoveHandler sender.RefreshContent, AddressOf SelneroEditor_RefreshContent
    End Sub

    ''' <summary>
    ''' Swallows Ctrl+Tab in the recent-devices list and the device tree, so the key chord does
    ''' nothing while either has focus.
    ''' </summary>
    Private Sub RecentDevicesLB_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles RecentDevicesLB.PreviewKeyDown, DeviceTreeView.PreviewKeyDown
        If e.Key = Key.Tab And (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Escape closes the tips overlay first. The Labs branch is then skipped, so it only runs when
    ''' no overlay is being closed.
    ''' </summary>
    Private Sub MainWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If mIsHelpOverlayEnabled And e.Key = Key.Escape Then
            DisableHelpOverlay()
        ElseIf ActiveComponent = ActiveComponentType.Labs Then
            ' Counts only visible console tabs. Hidden ones do not count as open.
            Dim vOpenTabs As New List(Of TabItem)
            For Each vTab As TabItem In Consoles.Items
                If vTab.Visibility = Visibility.Visible Then vOpenTabs.Add(vTab)
            Next

            ' With exactly one visible console, Ctrl+Tab is swallowed. With two or more it passes
            ' through to the tab control, which cycles tabs.
            If e.Key = Key.Tab And (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) AndAlso vOpenTabs.Count = 1 Then e.Handled = True
        End If
    End Sub

    Private Sub ComponentSelect_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComponentSelect.SelectionChanged
        ' Evaluation prompts are held back while the tips overlay is up. TipWindow_Closed calls
        ' them later for the initial tour.
        If mSystemManager.IsDalnoDexRestricted AndAlso Not mIsHelpOverlayEnabled Then HandleDalnoDexEvaluationPrompts()
    End Sub

    ''' <summary>
    ''' Index 2 is treated as the designer and index 3 as the compiler. Each prompt appears at most
    ''' once per window lifetime because of its mAlreadyPrompted flag, and never appears if the
    ''' matching user setting is set.
    ''' </summary>
    Private Sub HandleDalnoDexEvaluationPrompts()
        If ComponentSelect.SelectedIndex = 2 AndAlso Not mAlreadyPromptedDesigner AndAlso Not Common.MyUserSettings.DontDisplayEvaluateDesigner Then
            EvaluationPrompt.Show("You may only evaluate Network Designer in the current version of NetSim. You can build a topology, but you may not run it in the simulator. You must upgrade to a full version of NetSim to run custom topologies.", Common.MyUserSettings.DontDisplayEvaluateDesigner)
            mAlreadyPromptedDesigner = True
        End If

        If ComponentSelect.SelectedIndex = 3 AndAlso Not mAlreadyPromptedCompiler AndAlso Not Common.MyUserSettings.DontDisplayEvaluateCompiler Then
            EvaluationPrompt.Show("You may only evaluate Lab Compiler in the current version of NetSim. You can compile custom labs, but changes will not be saved after you close NetSim. You must upgrade to a full version of NetSim to save compiled labs.", Common.MyUserSettings.DontDisplayEvaluateCompiler)
            mAlreadyPromptedCompiler = True
        End If
    End Sub

#Region " Lab Trees "
    ''' <summary>
    ''' The tree collection is created on first read, so binding to this property is what triggers
    ''' CreateLabTreeSource.
    ''' </summary>
    Public ReadOnly Property LabTrees As ObservableCollection(Of ViewModel.SearchableLabTreeViewModel)
        Get
            If mLabTrees Is Nothing Then CreateLabTreeSource()
            Return mLabTrees
        End Get
    End Property

    ''' <summary>
    ''' Each category's SKU list is intersected with the user's activated SKUs. For example,
    ''' activated {X, Y} and expansion {Y, Z} give an active list of {Y}, so the expansion tab is
    ''' added.
    ''' </summary>
    Private Sub CreateLabTreeSource()
        Dim vUserSkus = mSystemManager.Activation.ActivatedItemInfo
        Dim vCoursewareTreeSkus = NetSim.Data.DataManagement.GetCoursewareTreeSkus
        Dim vStandardTreeSkus = NetSim.Data.DataManagement.GetStandardTreeSkus

        Dim vExpansionPackSkus = NetSim.Data.DataManagement.GetExpansionTreeSkus
        Dim ActiveExpansionPackSkus = vUserSkus.Intersect(vExpansionPackSkus).ToList


        Dim vCoursewareSkusV2 = NetSim.Data.DataManagement.GetCoursewareV2TreeSkus
        Dim ActiveCoursewareSkusV2 = vUserSkus.Intersect(vCoursewareSkusV2).ToList

        Dim vCoursewareSkusV3 = NetSim.Data.DataManagement.GetCoursewareV3TreeSkus
        Dim ActiveCoursewareSkusV3 = vUserSkus.Intersect(vCoursewareSkusV3).ToList

        Dim vCustomSkus = NetSim.Data.DataManagement.GetCustomSkus
        Dim vExpiringStandardSkus = NetSim.Data.DataManagement.GetStandardExpiringCCNATreeSkus()



        mLabTrees = New ObservableCollection(Of ViewModel.SearchableLabTreeViewModel)
        ' The standard tree and the first courseware tree are always added. Each provider gets the
        ' owned SKUs and the full category list.
        mLabTrees.Add(New ViewModel.SearchableLabTreeViewModel(StandardeTreeName, New LabTreeDataProvider(mStandardDM, vUserSkus.Intersect(vStandardTreeSkus).ToList, vStandardTreeSkus)))
        mLabTrees.Add(New ViewModel.SearchableLabTreeViewModel("CCNA Courseware", New LabTreeDataProvider(mStandardDM, vUserSkus.Intersect(vCoursewareTreeSkus).ToList, vCoursewareTreeSkus)))

        ' The V2, V3 and expansion tabs appear only when the user owns at least one SKU of that
        ' kind. The V2 tab reuses the display name "CCNA Courseware", so two tabs can share that
        ' label.
        If ActiveCoursewareSkusV2.Count > 0 Then
            mLabTrees.Add(New ViewModel.SearchableLabTreeViewModel("CCNA Courseware", New LabTreeDataProvider(mStandardDM, ActiveCoursewareSkusV2, vCoursewareSkusV2)))
        End If

        If ActiveCoursewareSkusV3.Count > 0 Then
            mLabTrees.Add(New ViewModel.SearchableLabTreeViewModel(CoursewareV3TreeName, New LabTreeDataProvider(mStandardDM, ActiveCoursewareSkusV3, vCoursewareSkusV3)))
        End If

        If ActiveExpansionPackSkus.Count > 0 Then
            mLabTrees.Add(New ViewModel.SearchableLabTreeViewModel(ExpansionTreeName, New LabTreeDataProvider(mStandardDM, ActiveExpansionPackSkus, vExpansionPackSkus)))
        End If

        ' The custom tree is added last, and LabItemExecuted relies on this by selecting index
        ' Count - 1. Its provider takes only the custom SKU list and is backed by mCustomDM.
        mLabTrees.Add(New ViewModel.SearchableLabTreeViewModel(CustomTreeName, New LabTreeDataProvider(mCustomDM, vCustomSkus)))

        ' Every tree's selection, execution and search events are routed to the same three
        ' handlers, which tell trees apart by the sender.
        For Each vTree In mLabTrees
            AddHandler vTree.SelectedItemChanged, AddressOf LabItemSelected
            AddHandler vTree.SelectedItemExecuted, AddressOf LabItemExecuted
            AddHandler vTree.SearchExecuted, AddressOf HandleSearchExecutedForLogging
        Next
    End Sub

    ''' <summary>
    ''' Any selected item updates the description pane, but only a lab item becomes the pending lab.
    ''' Folders and sections leave the previous choice in place.
    ''' </summary>
    Private Sub LabItemSelected(sender As Object, e As ViewModel.LabItemEventArgs)
        Dim vSearchableLabTree = DirectCast(sender, ViewModel.SearchableLabTreeViewModel)

        If vSearchableLabTree IsNot Nothing AndAlso e.ItemType = ViewModel.LabItemTypeEnum.Lab Then
            mSelectedLabToLoad = e.ID
            ' Prefixes the tab name. For example, tab "CCNA Courseware" with lab "Lab 3" gives
            ' "[CCNA Courseware] Lab 3".
            mSelectedLabNameToLoad = String.Format("[{0}] {1}", vSearchableLabTree.DisplayName, e.Name)
        End If

        SetCurrentLabDescriptionForTree(e.Description)
    End Sub

    ''' <summary>
    ''' Runs when an item is activated, for example by double-clicking. A sender that is not a
    ''' LabTreeViewModel is ignored.
    ''' </summary>
    Private Sub LabItemExecuted(sender As Object, e As ViewModel.LabItemEventArgs)
        Dim vGenericLabTreeVM As ViewModel.LabTreeViewModel = TryCast(sender, ViewModel.LabTreeViewModel)

        If vGenericLabTreeVM Is Nothing Then Return

        ' Locked labs and non-lab items do nothing here. Only an unlocked lab is loaded.
        If e.ItemType = ViewModel.LabItemTypeEnum.Lab AndAlso Not e.IsLocked Then
            mSelectedLabToLoad = e.ID
            mSelectedLabNameToLoad = String.Format("[{0}] {1}", vGenericLabTreeVM.DisplayName, e.Name)

            ' In the compiler, the custom tree, which is last, is selected before loading. GetActiveDataContext
            ' still returns the custom data there.
            If ActiveComponent = ActiveComponentType.LabCompiler Then SelectLabTree.SelectedIndex = mLabTrees.Count - 1
            LoadLabFromSelected(GetActiveDataContext)
        End If
    End Sub
#End Region

#Region " Guided Tips "
    ''' <summary>
    ''' The command is created once on first read. Its can-execute check turns false while the
    ''' overlay is up, which disables any bound menu item.
    ''' </summary>
    Public ReadOnly Property ToggleHelpCommand As ICommand
        Get
            If mToggleHelpCommand Is Nothing Then
                mToggleHelpCommand = New CommandBase(Sub(param) ExecuteToggleHelpCommand(param),
                                                 Function(param) CanExecuteToggleHelpCommand(param))
            End If
            Return mToggleHelpCommand
        End Get
    End Property

    ''' <summary>
    ''' The Execute path repeats the overlay check, so a second window is never opened even if the
    ''' command is invoked directly.
    ''' </summary>
    Private Sub ExecuteToggleHelpCommand(parameters As Object)
        If Not mIsHelpOverlayEnabled Then EnableSpecificHelpOverlay()
    End Sub

    Private Function CanExecuteToggleHelpCommand(parameters As Object) As Boolean
        Return Not mIsHelpOverlayEnabled
    End Function

    ''' <summary>
    ''' Builds the four-part tour (Home, Labs, Designer, Compiler) in one tip window. Of the two
    ''' overlay builders, only this one subscribes to TipSeriesChanged, so advancing through its
    ''' series also switches the visible component. mIsInitialTipService marks this tour so that
    ''' closing it runs the deferred evaluation prompts.
    ''' </summary>
    Private Sub EnableInitialHelpOverlay()
        'Create the tipSeries from the XML and pass them to the tipWindowVM

        Dim vTipSeries As New List(Of TipSeries)

        'Update the layout to make sure correct initial elements are selected
        Me.UpdateLayout()

        'Home
        vTipSeries.Add(GetHomeTips)

        'Labs
        vTipSeries.Add(GetLabsTips)

        'Designer
        vTipSeries.Add(GetDesignerTips)

        'Compiler
        vTipSeries.Add(GetCompilerTips)

        mTipWindowVM = New ViewModel.TipWindowViewModel(vTipSeries)

        mTipWindow = New View.TipWindowView
        mTipWindow.DataContext = mTipWindowVM

        mTipWindow.Owner = Me
        mTipWindow.Show()
        AddHandler mTipWindow.Closing, AddressOf TipWindow_Closing
        AddHandler mTipWindow.Closed, AddressOf TipWindow_Closed

        AddHandler mTipWindowVM.TipSeriesChanged, AddressOf TipWindow_TipSeriesChanged

        mIsHelpOverlayEnabled = True
        mIsInitialTipService = True
    End Sub

    ''' <summary>
    ''' Shows only the tips for the current component. Any component other than Home, Labs or
    ''' Network Designer falls through to the compiler tips. This overlay does not switch components
    ''' and does not mark the initial tour.
    ''' </summary>
    Private Sub EnableSpecificHelpOverlay()
        'Create the TipSeries from the XML to pass them into the TipWindowsVM

        If ActiveComponent = ActiveComponentType.Home Then
            mTipWindowVM = New ViewModel.TipWindowViewModel(GetHomeTips)
        ElseIf ActiveComponent = ActiveComponentType.Labs Then
            mTipWindowVM = New ViewModel.TipWindowViewModel(GetLabsTips)
        ElseIf ActiveComponent = ActiveComponentType.NetworkDesigner Then
            mTipWindowVM = New ViewModel.TipWindowViewModel(GetDesignerTips)
        Else
            mTipWindowVM = New ViewModel.TipWindowViewModel(GetCompilerTips)
        End If

        mTipWindow = New View.TipWindowView
        mTipWindow.DataContext = mTipWindowVM

        mTipWindow.Owner = Me
        mTipWindow.Show()
        AddHandler mTipWindow.Closing, AddressOf TipWindow_Closing
        AddHandler mTipWindow.Closed, AddressOf TipWindow_Closed

        mIsHelpOverlayEnabled = True
    End Sub

    ''' <summary>
    ''' Runs after the tip window has closed and after Closing was not cancelled. Prompts suppressed
    ''' while the initial tour was up are shown now. Both flags are reset so the help command and
    ''' the prompts work normally again.
    ''' </summary>
    Private Sub TipWindow_Closed(sender As Object, e As EventArgs)
        mTipWindow = Nothing

        If mSystemManager.IsDalnoDexRestricted AndAlso mIsInitialTipService = True Then HandleDalnoDexEvaluationPrompts()

        mIsHelpOverlayEnabled = False
        mIsInitialTipService = False
    End Sub

    ''' <summary>
    ''' Close raises Closing first, so the confirmation there can keep the window open. When that
    ''' happens, the flags stay set.
    ''' </summary>
    Private Sub DisableHelpOverlay()
        If mTipWindow IsNot Nothing Then mTipWindow.Close()
    End Sub

    ''' <summary>
    ''' Before each series is shown, its component is selected and the layout is forced, so adorners
    ''' target controls that are on screen.
    ''' </summary>
    Private Sub TipWindow_TipSeriesChanged(sender As Object, e As ViewModel.TipSeriesChangedEventArgs)
        If e.NewTipSeries.SeriesName = "Labs" Then
            SelectComponent(ActiveComponentType.Labs)
            Me.UpdateLayout()
            ' The Labs series is rebuilt rather than reused, because GetLabsTips looks up tab
            ' panels in the visual tree. Those panels are only found once the Labs view has been
            ' laid out.
            e.NewTipSeries = GetLabsTips()
        ElseIf e.NewTipSeries.SeriesName = "Designer" Then
            SelectComponent(ActiveComponentType.NetworkDesigner)
            Me.UpdateLayout()
        ElseIf e.NewTipSeries.SeriesName = "Compiler" Then
            SelectComponent(ActiveComponentType.LabCompiler)
            Me.UpdateLayout()
        ElseIf e.NewTipSeries.SeriesName = "Home" Then
            SelectComponent(ActiveComponentType.Home)
            Me.UpdateLayout()
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation unless the user opted out. Answering No cancels the close, leaving the
    ''' overlay and its flags untouched.
    ''' </summary>
    Private Sub TipWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        If Not Common.MyUserSettings.DontAskToCloseGuidedTips Then
            Dim vMsgBoxResult As MessageBoxResult = NetSimMessageBox.Show(Me, "Are you sure you want to exit guided tips? You can open guided tips at any time by going to Help -> Guided Tips.", "Selnero Software", MessageBoxButton.YesNo, MessageBoxImage.Question,
                                                                          New SettingHook(Of Boolean)("DontAskToCloseGuidedTips"))
            If vMsgBoxResult = MessageBoxResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub

#Region "Tip Definitions"
    ''' <summary>
    ''' Tips here point at fixed named controls. Their order is the order the tour shows them in.
    ''' </summary>
    Private Function GetHomeTips() As TipSeries
        'Create the Home TipSeries
        Dim tips As New List(Of Tip)

        'Home
        tips.Add(New Tip("Component Navigator", "Use the Home, Labs, Network Designer, and Lab Compiler buttons to navigate the various components of NetSim. The Home component is currently displayed. It allows you to quickly load previously accessed labs from the list of Saved Topologies, Saved Labs, or Recent Labs.",
                          New BoundingBoxAdorner(ComponentSelect, 0, -1, 2, 2)))

        'Labs
        tips.Add(New Tip("Labs", "The Labs component allows you to select the lab you want to work through using predefined network scenarios and has a tool that allows you to grade your configurations.",
                         New BoundingBoxAdorner(LabsLBItem)))

        'Designer
        tips.Add(New Tip("Network Designer", "The Network Designer component allows you to create your own network using the devices and connections included with NetSim. A Demo lab titled ""Topology Demo"" is available to show you the steps to create a custom topology.",
                         New BoundingBoxAdorner(DesignerLBItem)))

        'Compiler
        tips.Add(New Tip("Lab Compiler", "The Lab Compiler component allows you to create your own custom lab to share with other students, classmates, or friends using your own topologies, configurations, and lab documentation.",
                         New BoundingBoxAdorner(CompilerLBItem)))

        Dim vTipSeries As New TipSeries("Home", tips)

        Return vTipSeries
    End Function

    Private Function GetLabsTips() As TipSeries
        'Create the Labs TipSeries
        Dim tips As New List(Of Tip)
        ' Tab panels and text boxes are searched in the live visual tree, so these lists are empty
        ' if the views have not been laid out yet.
        Dim contentProviders As List(Of TabPanel) = FindVisualChildren(Of TabPanel)(SelectLabTree)
        Dim relatedTopologyView As List(Of TabPanel) = FindVisualChildren(Of TabPanel)(LabView)
        Dim labSearchBox As List(Of System.Windows.Controls.TextBox) = FindVisualChildren(Of System.Windows.Controls.TextBox)(SelectLabTree)
        Dim popOutWindow As New List(Of BoundingBoxAdorner)
        ' The pop-out tip highlights two buttons together by passing a list of adorners.
        popOutWindow.Add(New BoundingBoxAdorner(PopoutInstructionsButton, -1, -1, 2, 2))
        popOutWindow.Add(New BoundingBoxAdorner(PopoutNetMapButton, -1, -1, 2, 2))

        ' The two tab-panel tips are only added when a panel was found, and the first panel found
        ' is used. Any exception is swallowed, so the series keeps the tips added before the
        ' failure.
        Try
            'Labs
            tips.Add(New Tip("Lab Tree", "The lab tree displays all content for the current tab. Double-clicking on a lab’s title will load the lab, display the lab document, populate the NetMap tab with the lab topology, and enable console access to the lab devices.",
                             New BoundingBoxAdorner(SelectLabTree, -2, -2, 3, 3)))
            'ContentProviders if it is there
            If contentProviders.Count > 0 Then
                tips.Add(New Tip("Content Providers", "You can use these options to switch between lab trees. Each option contains labs from various providers. Labs are unlocked when a valid activation key is entered in the Activation dialog, which can be accessed by clicking Help > Activate keys.",
                             New BoundingBoxAdorner(contentProviders(0), -2, -2, 3, 3)))
            End If
            'BottomPanel
            tips.Add(New Tip("Bottom Panel", "After you load a lab, the consoles used to configure the IOS for each device appear here. By default, only the first device console is displayed; however, you can configure NetSim to display all device consoles when a lab loads by enabling ""Open all device consoles when lab loads"" in Edit > Preferences.",
                             New BoundingBoxAdorner(BlankConsole, -1, -2, 3, 3)))
            'TopPanel
            tips.Add(New Tip("Top Panel", "The topology and instructions for the currently loaded lab are displayed in this panel.",
                             New BoundingBoxAdorner(LabView, -1, -2, 3, 2)))
            'RelatedTopolgoyView should exsits if there is a netmap
            If relatedTopologyView.Count > 0 Then
                tips.Add(New Tip("Switch Panels", "You can switch between the instructions and topology using these two tabs...",
                             New BoundingBoxAdorner(relatedTopologyView(0), -1, -2, 3, 3)))
            End If
            'PopotWindowTips
            tips.Add(New Tip("Pop-Out Panels", "... or pop either tab out into a separate window with these buttons.",
                             popOutWindow))
            'GradeLabButton
            tips.Add(New Tip("Grade Lab", "You can grade your lab after completion by clicking here. The grading feature will display missing and extra commands for each device in the lab topology.",
                             New BoundingBoxAdorner(GradeLabButton, 1, -1, 2, 2)))
        Catch ex As Exception
        End Try

        Dim vTipSeries As New TipSeries("Labs", tips)

        Return vTipSeries
    End Function

    ''' <summary>
    ''' Every Designer tip points at a named control, so this series always has the same five tips.
    ''' </summary>
    Private Function GetDesignerTips() As TipSeries
        'Create the Network Designer TipSeries

        Dim tips As New List(Of Tip)

        'Topology Canvas
        tips.Add(New Tip("Topology Canvas", "This is the topology canvas. Drag items from the left and drop them here to begin building a topology. Additional options are available by right-clicking on a device displayed in the topology canvas.",
                         New BoundingBoxAdorner(NetDesigner, -1, -2, 2, 2)))

        'Docked ToolbarButtons
        tips.Add(New Tip("Network Designer Toolbar", "You can use these buttons to add new devices, add connections, delete old devices, or clear the entire topology. You must select a device before you can add a connection.",
                         New BoundingBoxAdorner(NewDeviceButton, 0, -1, 89, 2)))

        'RecentDevices
        tips.Add(New Tip("Recent Devices", "The Recent Devices panel displays the most recent devices you have configured including rack, slot, and port settings.",
                         New BoundingBoxAdorner(RecentDevicesText, -13, 16, 3, 107)))

        'AvailableDevices
        tips.Add(New Tip("Available Devices", "The Available Devices panel displays all the hardware devices NetSim supports. You can drag any selected device from the list onto the topology canvas to add them to your custom topology.",
                         New BoundingBoxAdorner(DeviceTreeView, 0, -1, 3, 2)))

        'PowerButtons
        tips.Add(New Tip("Power Buttons", "You can issue commands to configure your custom topology by using the Play and Stop buttons, which power on or power off all devices. Powering on all devices will automatically switch you to the labs component, where you can enter commands on each device console.",
                         New BoundingBoxAdorner(RunButton, 0, -1, 32, 2)))

        Dim vTipSeries As New TipSeries("Designer", tips)

        Return vTipSeries
    End Function

    Private Function GetCompilerTips() As TipSeries
        'Create the Lab Compiler TipSeries
        Dim tips As New List(Of Tip)

        ' The new and edit buttons inside the compiler control are grouped into one tip with two
        ' adorners.
        Dim ButtonList As New List(Of BoundingBoxAdorner)
        ButtonList.Add(New BoundingBoxAdorner(Compiler.NewItemButton, -2, -2, 2, 68))
        ButtonList.Add(New BoundingBoxAdorner(Compiler.EditItemButton, -2, -2, 132, 2))

        tips.Add(New Tip("Custom Lab Tree", "This panel displays all the custom labs and lab packs you have created as well as any lab packs you may have imported from other sources such as your instructor or friends.",
                         New BoundingBoxAdorner(CompilerLabTree, -2, -2, 3, 2)))

        tips.Add(New Tip("Lab Tree Buttons", "Use these buttons to create, edit, or delete lab packs, sections, and labs. Items created will appear in the Custom Lab tree to the left.",
                         ButtonList))

        tips.Add(New Tip("Sort Buttons", "After selecting an item in the custom lab tree, you can use these buttons to move an item up or down in the tree to further organize your list of custom labs.",
                         New BoundingBoxAdorner(MoveUpButton, 0, -1, 31, 2)))


        tips.Add(New Tip("Guided Wizard", "You can also launch a wizard that will guide you through the whole process here.",
                         New BoundingBoxAdorner(Compiler.LaunchWizardButton, -2, -2, 2, 2)))

        Dim vTipSeries As New TipSeries("Compiler", tips)

        Return vTipSeries

    End Function
#End Region

    ''' <summary>
    ''' Preview events tunnel before the target control sees the click. While tips are open, any
    ''' click first starts closing the overlay, and it is marked handled so it does not also act on
    ''' the control underneath.
    ''' </summary>
    Private Sub MainWindow_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDown
        If mIsHelpOverlayEnabled AndAlso mTipWindow IsNot Nothing Then
            DisableHelpOverlay()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Searches depth first in child order and collects every descendant of type T. When a child
    ''' matches, its own subtree is not searched, so a T nested inside another T is not returned. A
    ''' parent with no visual children gives an empty list.
    ''' </summary>
    Public Shared Function FindVisualChildren(Of T As DependencyObject)(ByVal parent As DependencyObject) As IEnumerable(Of T)
        Dim vDepObjChildCount As Integer = VisualTreeHelper.GetChildrenCount(parent)

        Dim vAllDepObjChildren As New List(Of T)

        For i As Integer = 0 To vDepObjChildCount - 1
            Dim vDepObjChild = VisualTreeHelper.GetChild(parent, i)

            Dim vCastChild = TryCast(vDepObjChild, T)

            If vCastChild Is Nothing Then
                ' Non-matching children are searched recursively, so matches deeper down keep
                ' their depth-first order. Callers that use index (0) get the first match in that
                ' order.
                vAllDepObjChildren.AddRange(FindVisualChildren(Of T)(vDepObjChild))
            Else
                vAllDepObjChildren.Add(vCastChild)
            End If
        Next


        Return vAllDepObjChildren
    End Function
#End Region

    ''' <summary>
    ''' Failures while caching search terms are logged and swallowed, so a logging error never
    ''' reaches the tree that raised the search event.
    ''' </summary>
    Private Sub HandleSearchExecutedForLogging(sender As Object, e As SearchExecutedEventArgs)
        Try
            Helpers.Searched(mUser, e.Terms)
        Catch ex As Exception
            Application.Logger.Error("Error caching search terms.", ex)
        End Try
    End Sub
End Class
