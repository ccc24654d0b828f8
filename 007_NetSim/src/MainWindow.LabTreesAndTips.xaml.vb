' Wires the main window's lab selection trees, guided-tips overlay, hosts-file editor windows and
' several keyboard guards. Lab trees are built lazily from activated and available SKU lists.
' Their selection and execution events fill the lab-to-load fields that LoadLabFromSelected
' consumes. Guided tips run in a TipWindowView owned by this window, showing either all four
' series or only the series for the active component. mIsHelpOverlayEnabled is set when that
' window opens and cleared in TipWindow_Closed, and Escape or any mouse press closes the window
' while it is up. Closing the initial multi-series overlay can then show the DalnoDex evaluation
' prompts.
Imports System.Windows.Media.Animation
Imports NetSim.Data
Imports System.ComponentModel
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports NetworkDesigner
Imports System.Windows.Controls.Primitives
Imports log4net
Imports System.Windows.Media
Imports System.Windows.Input
Imports NetSim.Activation.UI
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.Controls
Imports NetSim.AutomatedRegressionTester.Engine
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Collections.ObjectModel
Imports NetSim.ViewModel
Imports NetSim.View

Partial Public Class MainWindow
	Inherits System.Windows.Window
	Implements IConsoleEventHandler, INotifyPropertyChanged, IComponentConnector, IStyleConnector, nsEngine.IUIDeviceHandler, IConfigureProxyHandler

#Region "Event Handlers"

#Region "Menu"

#Region "Tools"

#Region "Preferences"

#End Region

#End Region

#Region "Help"

#Region "Neutral Manual"

#End Region

#End Region


#End Region

#Region "Labs"

	''' <summary>
	''' Switching tabs refreshes the description pane from the newly shown tree's own remembered
	''' selection. ResetSearch then runs on every tree, including the one just selected. Marking the
	''' event handled keeps this SelectionChanged from bubbling on to enclosing selectors.
	''' </summary>
	Private Sub TreeTabControl_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles SelectLabTree.SelectionChanged
		Dim treeVm = TryCast(SelectLabTree.SelectedItem, SearchableLabTreeViewModel)
		If treeVm IsNot Nothing Then
			SetCurrentLabDescriptionForTree(treeVm.SelectedLabDescription)
		End If

		For Each tree As SearchableLabTreeViewModel In mLabTrees
			tree.ResetSearch()
		Next
		e.Handled = True
	End Sub

#End Region

#End Region

#Region "Constructors"

	''' <summary>
	''' The saved placement is applied only after the base call, so the window's source already
	''' exists when SetPlacement runs.
	''' </summary>
	Protected Overrides Sub OnSourceInitialized(ByVal e As EventArgs)
		MyBase.OnSourceInitialized(e)
		SetPlacement(Me, Settings.Default.MainWindowPlacement)
	End Sub
#End Region

#Region "Public Methods"
	''' <summary>
	''' The activation wizard is hidden while the proxy settings are shown, then reopened modally;
	''' ShowDialog blocks until the wizard closes again. ProxySettings_Click receives Nothing for
	''' both arguments, so it must not rely on them.
	''' </summary>
	Public Sub ShowProxyWindow() Implements IConfigureProxyHandler.ShowProxyWindow
		mActivationWizard.Hide()

		ProxySettings_Click(Nothing, Nothing)

		mActivationWizard.ShowDialog()
	End Sub
#End Region

#Region "Private Methods"

	''' <summary>
	''' Each launch opens a separate editor for the given file, port and device index. All three
	''' editor events route back through the engine using the editor's own DeviceIndex, so one set
	''' of handlers serves any number of open editors.
	''' </summary>
	Private Sub mEngine_SelneroEditorLaunched(ByVal e As nsEngine.clsMain.SelneroEditorLaunchedEventArgs) Handles mEngine.SelneroEditorLaunched

		Dim selneroEditor = New SelneroTextEditor(e.HostFilePath, e.DevicePort, e.DeviceIndex)
		AddHandler selneroEditor.WindowClosing, New SelneroTextEditor.WindowClosingEventHandler(AddressOf SelneroEditor_CloseWindow)
		AddHandler selneroEditor.SaveContent, New SelneroTextEditor.SaveContentEventHandler(AddressOf SelneroEditor_SaveContent)
		AddHandler selneroEditor.RefreshContent, New SelneroTextEditor.RefreshContentEventHandler(AddressOf SelneroEditor_RefreshContent)
		selneroEditor.Show()
	End Sub

	''' <summary>
	''' Re-reads the hosts content for the editor's device from the engine and pushes it into that
	''' editor.
	''' </summary>
	Private Sub SelneroEditor_RefreshContent(ByVal sender As SelneroTextEditor)
		sender.RefreshContents(mEngine.GetHostsFileContent(sender.DeviceIndex))
	End Sub

	''' <summary>
	''' Writes the editor's current FileContents back through the engine for the same device index
	''' that the editor was opened with.
	''' </summary>
	Private Sub SelneroEditor_SaveContent(ByVal sender As SelneroTextEditor)
		mEngine.SaveHostsFile(sender.FileContents, sender.DeviceIndex)
	End Sub

	''' <summary>
	''' VB delegates compare equal by target and method, so these newly built delegates remove the
	''' ones attached at launch, and this window stops referencing the closed editor.
	''' </summary>
	Private Sub SelneroEditor_CloseWindow(sender As SelneroTextEditor)
		RemoveHandler sender.WindowClosing, New SelneroTextEditor.WindowClosingEventHandler(AddressOf SelneroEditor_CloseWindow)
		RemoveHandler sender.SaveContent, New SelneroTextEditor.SaveContentEventHandler(AddressOf SelneroEditor_SaveContent)
		RemoveHandler sender.RefreshContent, New SelneroTextEditor.RefreshContentEventHandler(AddressOf SelneroEditor_RefreshContent)
	End Sub

	''' <summary>
	''' Ctrl+Tab is consumed in the recent-devices list and the device tree. Because this is the
	''' tunnelling preview event, marking it handled also stops the matching KeyDown from reaching
	''' those controls.
	''' </summary>
	Private Sub RecentDevicesLB_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles RecentDevicesLB.PreviewKeyDown, DeviceTreeView.PreviewKeyDown
		If e.Key = Key.Tab And (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) Then
			e.Handled = True
		End If
	End Sub
#Region "Window"
	''' <summary>
	''' When the overlay is on and Escape is pressed, only the overlay closes. Any other key, or the
	''' overlay being off, falls through to the Labs check. Ctrl+Tab is swallowed there only when
	''' exactly one console tab is visible: three tabs with two collapsed gives a count of 1 and the
	''' key is eaten, while two visible tabs let it through.
	''' </summary>
	Private Sub MainWindow_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
		If mIsHelpOverlayEnabled And e.Key = Key.Escape Then
			DisableHelpOverlay()
		ElseIf ActiveComponent = ActiveComponentType.Labs Then
			Dim allTabs As New List(Of TabItem)
			' Only visible tabs are counted, because hidden console tabs stay in Consoles.Items.
			For Each tabItem As TabItem In Consoles.Items
				If tabItem.Visibility = Windows.Visibility.Visible Then
					allTabs.Add(tabItem)
				End If
			Next

			If e.Key = Key.Tab And (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl)) AndAlso allTabs.Count = 1 Then
				e.Handled = True
			End If
		End If
	End Sub
#End Region
#Region "Help Overlay"
	''' <summary>
	''' Evaluation prompts are skipped while the overlay is on, because the tips themselves switch
	''' components. For the initial series, TipWindow_Closed runs the prompts once the overlay
	''' closes.
	''' </summary>
	Private Sub ComponentSelect_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComponentSelect.SelectionChanged
		If mSystemManager.IsDalnoDexRestricted AndAlso Not mIsHelpOverlayEnabled Then
			HandleDalnoDexEvaluationPrompts()
		End If
	End Sub
#End Region

#Region "Custom Tabs"

	''' <summary>
	''' Index 2 prompts for Network Designer and index 3 for Lab Compiler, as the messages show.
	''' Each prompt shows at most once per window lifetime because of the mAlreadyPrompted flags,
	''' and never when the matching user setting is set.
	''' </summary>
	Private Sub HandleDalnoDexEvaluationPrompts()
		If ComponentSelect.SelectedIndex = 2 AndAlso Not mAlreadyPromptedDesigner AndAlso Not MyUserSettings.DontDisplayEvaluateDesigner Then
			Dim message = "You may only evaluate Network Designer in the current version of NetSim. You can build a topology, but you may not run it in the simulator. You must upgrade to a full version of NetSim to run custom topologies."
			UpgradeWindow.Show(message, MyUserSettings.DontDisplayEvaluateDesigner)
			mAlreadyPromptedDesigner = True
		End If

		If ComponentSelect.SelectedIndex = 3 AndAlso Not mAlreadyPromptedCompiler AndAlso Not MyUserSettings.DontDisplayEvaluateCompiler Then
			Dim message = "You may only evaluate Lab Compiler in the current version of NetSim. You can compile custom labs, but changes will not be saved after you close NetSim. You must upgrade to a full version of NetSim to save compiled labs."
			UpgradeWindow.Show(message, MyUserSettings.DontDisplayEvaluateCompiler)
			mAlreadyPromptedCompiler = True
		End If
	End Sub

#End Region

#Region "Lab Trees"

	''' <summary>
	''' Built on first read; later reads return the same collection, so handlers attached in
	''' CreateLabTreeSource are added only once.
	''' </summary>
	Public ReadOnly Property LabTrees As ObservableCollection(Of SearchableLabTreeViewModel)
		Get
			If mLabTrees Is Nothing Then
				CreateLabTreeSource()
			End If
			Return mLabTrees
		End Get
	End Property

	''' <summary>
	''' Trees are added in a fixed order: Standard and CCNA Courseware always, then V2, V3 and
	''' Expansion only if at least one of their SKUs is activated, then Custom last. For example,
	''' activated {A, B} and V2 set {B, C} give the intersection {B}, so a V2 tree is added with
	''' activated {B} out of {B, C}. The Custom tree uses mCustomDM and the custom SKU list only,
	''' with no activation filter.
	''' </summary>
	Private Sub CreateLabTreeSource()
		Dim activatedSkus As List(Of String) = mSystemManager.GetActivatedSkus()
		Dim standardSkus As List(Of String) = DataManagement.GetStandardTreeSkus()
		Dim customSkus As List(Of String) = DataManagement.GetCustomSkus()
		Dim coursewareSkus As List(Of String) = DataManagement.GetCoursewareTreeSkus()
		Dim expansionSkus As List(Of String) = DataManagement.GetExpansionTreeSkus()
		DataManagement.GetStandardExpiringCCNATreeSkus()
		Dim coursewareV2Skus As List(Of String) = DataManagement.GetCoursewareV2TreeSkus()
		Dim coursewareV3Skus As List(Of String) = DataManagement.GetCoursewareV3TreeSkus()
		' Intersect keeps the order of activatedSkus and drops duplicates.
		Dim activatedExpansionSkus As List(Of String) = activatedSkus.Intersect(expansionSkus).ToList()
		Dim activatedCoursewareV2Skus As List(Of String) = activatedSkus.Intersect(coursewareV2Skus).ToList()
		Dim activatedCoursewareV3Skus As List(Of String) = activatedSkus.Intersect(coursewareV3Skus).ToList()

		mLabTrees = New ObservableCollection(Of SearchableLabTreeViewModel)()
		mLabTrees.Add(New SearchableLabTreeViewModel(StandardeTreeName, New LabTreeDataProvider(mStandardDM, activatedSkus.Intersect(standardSkus).ToList(), standardSkus)))
		mLabTrees.Add(New SearchableLabTreeViewModel("CCNA Courseware", New LabTreeDataProvider(mStandardDM, activatedSkus.Intersect(coursewareSkus).ToList(), coursewareSkus)))
		If activatedCoursewareV2Skus.Count > 0 Then
			mLabTrees.Add(New SearchableLabTreeViewModel(CoursewareV2TreeName, New LabTreeDataProvider(mStandardDM, activatedCoursewareV2Skus, coursewareV2Skus)))
		End If
		If activatedCoursewareV3Skus.Count > 0 Then
			mLabTrees.Add(New SearchableLabTreeViewModel(CoursewareV3TreeName, New LabTreeDataProvider(mStandardDM, activatedCoursewareV3Skus, coursewareV3Skus)))
		End If
		If activatedExpansionSkus.Count > 0 Then
			mLabTrees.Add(New SearchableLabTreeViewModel(ExpansionTreeName, New LabTreeDataProvider(mStandardDM, activatedExpansionSkus, expansionSkus)))
		End If
		mLabTrees.Add(New SearchableLabTreeViewModel(CustomTreeName, New LabTreeDataProvider(mCustomDM, customSkus)))

		' Every tree feeds the same three handlers, so the handlers rely on sender to tell the
		' trees apart.
		For Each tree As SearchableLabTreeViewModel In mLabTrees
			AddHandler tree.SelectedItemChanged, AddressOf LabItemSelected
			AddHandler tree.SelectedItemExecuted, AddressOf LabItemExecuted
			AddHandler tree.SearchExecuted, AddressOf HandleSearchExecutedForLogging
		Next
	End Sub

	''' <summary>
	''' Only lab items update the lab to load; the name is prefixed with the tree, so tree "CCNA
	''' Courseware" and lab "VLANs" give "[CCNA Courseware] VLANs". The description pane is updated
	''' for every item type, including non-lab nodes.
	''' </summary>
	Private Sub LabItemSelected(sender As Object, e As LabItemEventArgs)
		Dim tree = DirectCast(sender, SearchableLabTreeViewModel)
		If tree IsNot Nothing AndAlso e.ItemType = LabItemTypeEnum.Lab Then
			mSelectedLabToLoad = e.ID
			mSelectedLabNameToLoad = String.Format("[{0}] {1}", tree.DisplayName, e.Name)
		End If
		SetCurrentLabDescriptionForTree(e.Description)
	End Sub

	''' <summary>
	''' Unlike selection, execution also rejects locked labs, and it immediately loads the lab into
	''' the active data context.
	''' </summary>
	Private Sub LabItemExecuted(sender As Object, e As LabItemEventArgs)
		Dim tree = TryCast(sender, LabTreeViewModel)
		If tree IsNot Nothing AndAlso e.ItemType = LabItemTypeEnum.Lab AndAlso Not e.IsLocked Then
			mSelectedLabToLoad = e.ID
			mSelectedLabNameToLoad = String.Format("[{0}] {1}", tree.DisplayName, e.Name)
			' From the Lab Compiler, the visible tree is switched before loading.
			If ActiveComponent = ActiveComponentType.LabCompiler Then
				' The last index always holds the custom tree, because that tree is added
				' last in CreateLabTreeSource.
				SelectLabTree.SelectedIndex = mLabTrees.Count - 1
			End If
			LoadLabFromSelected(GetActiveDataContext())
		End If
	End Sub

#End Region

#Region "Guided Tips"

	''' <summary>
	''' Created once on first read. CanExecute is false while the overlay is shown, so the command
	''' stays unavailable until TipWindow_Closed clears the flag.
	''' </summary>
	Public ReadOnly Property ToggleHelpCommand As ICommand
		Get
			If mToggleHelpCommand Is Nothing Then
				mToggleHelpCommand = New CommandBase(AddressOf ExecuteToggleHelpCommand, AddressOf CanExecuteToggleHelpCommand)
			End If
			Return mToggleHelpCommand
		End Get
	End Property

	Private Sub ExecuteToggleHelpCommand(parameters As Object)
		If Not mIsHelpOverlayEnabled Then
			EnableSpecificHelpOverlay()
		End If
	End Sub

	Private Function CanExecuteToggleHelpCommand(parameters As Object) As Boolean
		Return Not mIsHelpOverlayEnabled
	End Function

	''' <summary>
	''' UpdateLayout runs before any tips are built so the adorned controls and the tab panels
	''' searched in GetLabsTips are already laid out. The series go in the order Home, Labs,
	''' Designer, Compiler. Only this overlay subscribes to TipSeriesChanged, since only it spans
	''' several components. mIsInitialTipService marks it so that closing triggers the evaluation
	''' prompts.
	''' </summary>
	Private Sub EnableInitialHelpOverlay()
		Dim tipSeries As New List(Of TipSeries)
		Me.UpdateLayout()
		tipSeries.Add(GetHomeTips())
		tipSeries.Add(GetLabsTips())
		tipSeries.Add(GetDesignerTips())
		tipSeries.Add(GetCompilerTips())
		mTipWindowVM = New TipWindowViewModel(tipSeries)
		mTipWindow = New TipWindowView()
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
	''' Shows one series chosen by ActiveComponent; any component other than Home, Labs or
	''' NetworkDesigner falls to the compiler tips. No TipSeriesChanged handler is attached, so the
	''' active component is not switched.
	''' </summary>
	Private Sub EnableSpecificHelpOverlay()
		If ActiveComponent = ActiveComponentType.Home Then
			mTipWindowVM = New TipWindowViewModel(GetHomeTips())
		ElseIf ActiveComponent = ActiveComponentType.Labs Then
			mTipWindowVM = New TipWindowViewModel(GetLabsTips())
		ElseIf ActiveComponent = ActiveComponentType.NetworkDesigner Then
			mTipWindowVM = New TipWindowViewModel(GetDesignerTips())
		Else
			mTipWindowVM = New TipWindowViewModel(GetCompilerTips())
		End If
		mTipWindow = New TipWindowView()
		mTipWindow.DataContext = mTipWindowVM
		mTipWindow.Owner = Me
		mTipWindow.Show()
		AddHandler mTipWindow.Closing, AddressOf TipWindow_Closing
		AddHandler mTipWindow.Closed, AddressOf TipWindow_Closed
		mIsHelpOverlayEnabled = True
	End Sub

	''' <summary>
	''' mIsInitialTipService is checked before it is reset, so the prompts follow only the initial
	''' overlay. Clearing mIsHelpOverlayEnabled last re-enables ToggleHelpCommand and the normal
	''' Escape and mouse handling.
	''' </summary>
	Private Sub TipWindow_Closed(sender As Object, e As EventArgs)
		mTipWindow = Nothing
		If mSystemManager.IsDalnoDexRestricted AndAlso mIsInitialTipService Then
			HandleDalnoDexEvaluationPrompts()
		End If
		mIsHelpOverlayEnabled = False
		mIsInitialTipService = False
	End Sub

	''' <summary>
	''' Close raises Closing first, so the user's confirmation in TipWindow_Closing can cancel it
	''' and leave the overlay up.
	''' </summary>
	Private Sub DisableHelpOverlay()
		If mTipWindow IsNot Nothing Then
			mTipWindow.Close()
		End If
	End Sub

	''' <summary>
	''' Each series switches to its component and forces a layout so its adorners target visible,
	''' measured controls. The Labs series is rebuilt after the switch and stored back in the event
	''' args, because GetLabsTips looks up tab panels in the visual tree of the now-visible Labs
	''' view.
	''' </summary>
	Private Sub TipWindow_TipSeriesChanged(sender As Object, e As TipSeriesChangedEventArgs)
		If e.NewTipSeries.SeriesName = "Labs" Then
			SelectComponent(ActiveComponentType.Labs)
			Me.UpdateLayout()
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
	''' Asks for confirmation unless DontAskToCloseGuidedTips is set; answering No cancels the close
	''' and keeps the overlay. The SettingHook passes that same setting name to the message box.
	''' </summary>
	Private Sub TipWindow_Closing(sender As Object, e As CancelEventArgs)
		If Not MyUserSettings.DontAskToCloseGuidedTips Then
			If NetSimMessageBox.Show(Me, "Are you sure you want to exit guided tips? You can open guided tips at any time by going to Help -> Guided Tips.", "Example Training", MessageBoxButton.YesNo, MessageBoxImage.Question, New SettingHook(Of Boolean)("DontAskToCloseGuidedTips")) = MessageBoxResult.No Then
				e.Cancel = True
			End If
		End If
	End Sub

	''' <summary>
	''' Each tip pairs a title and text with an adorner drawn around one control of the Home view.
	''' </summary>
	Private Function GetHomeTips() As TipSeries
		Dim tips As New List(Of Tip)
		tips.Add(New Tip("Component Navigator", "Use the Home, Labs, Network Designer, and Lab Compiler buttons to navigate the various components of NetSim. The Home component is currently displayed. It allows you to quickly load previously accessed labs from the list of Saved Topologies, Saved Labs, or Recent Labs.", New BoundingBoxAdorner(ComponentSelect, 0, -1, 2, 2)))
		tips.Add(New Tip("Labs", "The Labs component allows you to select the lab you want to work through using predefined network scenarios and has a tool that allows you to grade your configurations.", New BoundingBoxAdorner(LabsLBItem)))
		tips.Add(New Tip("Network Designer", "The Network Designer component allows you to create your own network using the devices and connections included with NetSim. A Demo lab titled ""Topology Demo"" is available to show you the steps to create a custom topology.", New BoundingBoxAdorner(DesignerLBItem)))
		tips.Add(New Tip("Lab Compiler", "The Lab Compiler component allows you to create your own custom lab to share with other students, classmates, or friends using your own topologies, configurations, and lab documentation.", New BoundingBoxAdorner(CompilerLBItem)))
		Return New TipSeries("Home", tips)
	End Function

	''' <summary>
	''' The tab strips are found by searching the visual tree, and the tips that need them are added
	''' only when a panel was found. If the tree's TabPanel has not been generated yet, the Content
	''' Providers tip is left out. The pop-out tip takes a list of two adorners so that both buttons
	''' are outlined together.
	''' </summary>
	Private Function GetLabsTips() As TipSeries
		Dim tips As New List(Of Tip)
		Dim treeTabPanels As List(Of TabPanel) = FindVisualChildren(Of TabPanel)(SelectLabTree)
		Dim viewTabPanels As List(Of TabPanel) = FindVisualChildren(Of TabPanel)(LabView)
		Dim popoutAdorners As New List(Of BoundingBoxAdorner)
		popoutAdorners.Add(New BoundingBoxAdorner(PopoutInstructionsButton, -1, -1, 2, 2))
		popoutAdorners.Add(New BoundingBoxAdorner(PopoutNetMapButton, -1, -1, 2, 2))
		' If building any tip throws, the series is still returned with the tips added before the
		' failure.
		Try
			tips.Add(New Tip("Lab Tree", "The lab tree displays all content for the current tab. Double-clicking on a lab’s title will load the lab, display the lab document, populate the NetMap tab with the lab topology, and enable console access to the lab devices.", New BoundingBoxAdorner(SelectLabTree, -2, -2, 3, 3)))
			If treeTabPanels.Count > 0 Then
				tips.Add(New Tip("Content Providers", "You can use these options to switch between lab trees. Each option contains labs from various providers. Labs are unlocked when a valid activation key is entered in the Activation dialog, which can be accessed by clicking Help > Activate keys.", New BoundingBoxAdorner(treeTabPanels(0), -2, -2, 3, 3)))
			End If
			tips.Add(New Tip("Bottom Panel", "After you load a lab, the consoles used to configure the IOS for each device appear here. By default, only the first device console is displayed; however, you can configure NetSim to display all device consoles when a lab loads by enabling ""Open all device consoles when lab loads"" in Edit > Preferences.", New BoundingBoxAdorner(BlankConsole, -1, -2, 3, 3)))
			tips.Add(New Tip("Top Panel", "The topology and instructions for the currently loaded lab are displayed in this panel.", New BoundingBoxAdorner(LabView, -1, -2, 3, 2)))
			If viewTabPanels.Count > 0 Then
				tips.Add(New Tip("Switch Panels", "You can switch between the instructions and topology using these two tabs...", New BoundingBoxAdorner(viewTabPanels(0), -1, -2, 3, 3)))
			End If
			tips.Add(New Tip("Pop-Out Panels", "... or pop either tab out into a separate window with these buttons.", popoutAdorners))
			tips.Add(New Tip("Grade Lab", "You can grade your lab after completion by clicking here. The grading feature will display missing and extra commands for each device in the lab topology.", New BoundingBoxAdorner(GradeLabButton, 1, -1, 2, 2)))
		Catch ex As Exception
		End Try
		Return New TipSeries("Labs", tips)
	End Function

	''' <summary>
	''' The adorners outline the Designer canvas, toolbar, device lists and power buttons in the
	''' order a user would build a topology.
	''' </summary>
	Private Function GetDesignerTips() As TipSeries
		Dim tips As New List(Of Tip)
		tips.Add(New Tip("Topology Canvas", "This is the topology canvas. Drag items from the left and drop them here to begin building a topology. Additional options are available by right-clicking on a device displayed in the topology canvas.", New BoundingBoxAdorner(NetDesigner, -1, -2, 2, 2)))
		tips.Add(New Tip("Network Designer Toolbar", "You can use these buttons to add new devices, add connections, delete old devices, or clear the entire topology. You must select a device before you can add a connection.", New BoundingBoxAdorner(NewDeviceButton, 0, -1, 89, 2)))
		tips.Add(New Tip("Recent Devices", "The Recent Devices panel displays the most recent devices you have configured including rack, slot, and port settings.", New BoundingBoxAdorner(RecentDevicesText, -13, 16, 3, 107)))
		tips.Add(New Tip("Available Devices", "The Available Devices panel displays all the hardware devices NetSim supports. You can drag any selected device from the list onto the topology canvas to add them to your custom topology.", New BoundingBoxAdorner(DeviceTreeView, 0, -1, 3, 2)))
		tips.Add(New Tip("Power Buttons", "You can issue commands to configure your custom topology by using the Play and Stop buttons, which power on or power off all devices. Powering on all devices will automatically switch you to the labs component, where you can enter commands on each device console.", New BoundingBoxAdorner(RunButton, 0, -1, 32, 2)))
		Return New TipSeries("Designer", tips)
	End Function

	''' <summary>
	''' The button tip outlines two controls of the Compiler view at once, so it uses a list of
	''' adorners like the pop-out tip.
	''' </summary>
	Private Function GetCompilerTips() As TipSeries
		Dim tips As New List(Of Tip)
		Dim buttonAdorners As New List(Of BoundingBoxAdorner)
		buttonAdorners.Add(New BoundingBoxAdorner(Compiler.NewItemButton, -2, -2, 2, 68))
		buttonAdorners.Add(New BoundingBoxAdorner(Compiler.EditItemButton, -2, -2, 132, 2))
		tips.Add(New Tip("Custom Lab Tree", "This panel displays all the custom labs and lab packs you have created as well as any lab packs you may have imported from other sources such as your instructor or friends.", New BoundingBoxAdorner(CompilerLabTree, -2, -2, 3, 2)))
		tips.Add(New Tip("Lab Tree Buttons", "Use these buttons to create, edit, or delete lab packs, sections, and labs. Items created will appear in the Custom Lab tree to the left.", buttonAdorners))
		tips.Add(New Tip("Sort Buttons", "After selecting an item in the custom lab tree, you can use these buttons to move an item up or down in the tree to further organize your list of custom labs.", New BoundingBoxAdorner(MoveUpButton, 0, -1, 31, 2)))
		tips.Add(New Tip("Guided Wizard", "You can also launch a wizard that will guide you through the whole process here.", New BoundingBoxAdorner(Compiler.LaunchWizardButton, -2, -2, 2, 2)))
		Return New TipSeries("Compiler", tips)
	End Function

	''' <summary>
	''' Any mouse press in the main window while the overlay is up closes the tip window and
	''' consumes the click, so the click never reaches the control beneath. If the close is
	''' cancelled, the click is still consumed.
	''' </summary>
	Private Sub MainWindow_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDown
		If mIsHelpOverlayEnabled AndAlso mTipWindow IsNot Nothing Then
			DisableHelpOverlay()
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Depth-first search in visual order, so index 0 is the first match found. The search stops
	''' descending at a match, so a T nested inside another T is not returned. A parent with no
	''' children yields an empty list.
	''' </summary>
	Public Shared Function FindVisualChildren(Of T As DependencyObject)(parent As DependencyObject) As IEnumerable(Of T)
		Dim childCount As Integer = VisualTreeHelper.GetChildrenCount(parent)
		Dim children As New List(Of T)
		For index As Integer = 0 To childCount - 1
			Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, index)
			Dim typedChild As T = TryCast(child, T)
			If typedChild Is Nothing Then
				children.AddRange(FindVisualChildren(Of T)(child))
			Else
				children.Add(typedChild)
			End If
		Next
		Return children
	End Function

	''' <summary>
	''' Errors while caching the search terms are logged and swallowed, so the search itself is
	''' never interrupted by this handler.
	''' </summary>
	Private Sub HandleSearchExecutedForLogging(sender As Object, e As SearchExecutedEventArgs)
		Try
			Caching.Helpers.Searched(mUser, e.Terms)
		Catch ex As Exception
			Application.Logger.Error("Error caching search terms.", ex)
		End Try
	End Sub

#End Region

#End Region

End Class
