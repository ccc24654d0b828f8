' Routes the main window's menu commands and handles device drag-and-drop. The command handlers
' edit the custom lab database (new, edit, save, cancel, delete, move up and down), refresh the
' lab trees from activated SKUs, and drive zoom, console, activation and update actions. Each
' command picks its target from the mSelectedLabPack, mSelectedSection and mSelectedLab fields,
' checked in that order, with mSelectedParent giving the owning pack or section. mIsEditingContent
' gates the commands: New and Edit set it, a successful Save or a Cancel clears it, and each
' CanExecute handler reads it. Every change to custom data is followed by mCustomDM.Save and
' RefreshCustomTreeDataContext, so the compiler tree and the custom lab tree show stored state.
Imports System.ComponentModel
Imports System.Reflection
Imports System.IO
Imports System.IO.Compression
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Selnero.IO
Imports NetSim.Data
Imports Selnero.NetworkDesigner.Miscellaneous
Imports NetSim.Activation.UI.Model
Imports nsGrade = NetSim.Grade
Imports NetSim.ViewModel

Partial Public Class MainWindow2
    Inherits Window
    Implements IConsoleEventHandler
    Implements nsEngine.IUIDeviceHandler
    Implements INotifyPropertyChanged
    Implements IConfigureProxyHandler
#Region "Fields"
    ''' <summary>
    ''' Display name used both to find the expansion tree in mLabTrees and to create it, so the
    ''' match in RefreshStandardTreeDataContext is a plain string equality on this value.
    ''' </summary>
    Private Const ExpansionTreeName As String = "McGraw-Hill Education"

    ''' <summary>
    ''' Lab the recorder is started for when a new test script is requested with the "Lab"
    ''' parameter.
    ''' </summary>
    Private mCurrentLabID As Guid
    ''' <summary>
    ''' Enables zooming in the Labs component and the console command; the designer's zoom does not
    ''' depend on it.
    ''' </summary>
    Private mIsLabLoaded As Boolean

    ''' <summary>
    ''' Owner of the selected item: read as a lab pack ID when a section is selected and as a
    ''' section ID when a lab is selected, by the delete and move handlers.
    ''' </summary>
    Private mSelectedParent As Guid
    ''' <summary>
    ''' Commands test these three IDs in the order pack, section, lab, so a set pack ID takes
    ''' precedence over the others.
    ''' </summary>
    Private mSelectedLabPack As Guid
    Private mSelectedSection As Guid
    Private mSelectedLab As Guid
    ''' <summary>
    ''' True while an item is open in the compiler editor; Edit and New are disabled and Save and
    ''' Cancel enabled while it holds.
    ''' </summary>
    Private mIsEditingContent As Boolean

    ''' <summary>
    ''' Compiler-side tree of custom content, refreshed whenever custom data is saved or an edit is
    ''' cancelled.
    ''' </summary>
    Private mCompilerTree As LabTreeViewModel

    ''' <summary>
    ''' Backing field created on first read of InspectTopologyCommand.
    ''' </summary>
    Private mInspectTopologyCommand As ICommand

    Private mNewTestScriptItem As ICommand

    ''' <summary>
    ''' Mouse-down point relative to the window root, shared by both drag sources and compared on
    ''' each move against the system drag thresholds.
    ''' </summary>
    Private mDeviceStartingPosition As Point

    ''' <summary>
    ''' Lab trees shown to the user; trees added at run time are inserted at index 2.
    ''' </summary>
    Private mLabTrees As ObservableCollection(Of SearchableLabTreeViewModel)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region 'Fields

#Region "Methods"

#Region "Install Stuff"
#End Region


#Region "Menu Commands"

    ''' <summary>
    ''' The item to edit is chosen by which selection field is set, not by the command parameter.
    ''' False is passed here where NewDBCommand_Executed passes True for an item it has just
    ''' created.
    ''' </summary>
    Private Sub EditDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        mIsEditingContent = True
        If mSelectedLabPack <> Guid.Empty Then
            Compiler.Edit("LabPack", mCustomDM.GetLabPackByID(mSelectedLabPack), False)
        ElseIf mSelectedSection <> Guid.Empty Then
            Compiler.Edit("Section", mCustomDM.GetSectionByID(mSelectedSection), False)
        Else
            Compiler.Edit("Lab", mCustomDM.GetLabByID(mSelectedLab), False)
        End If
    End Sub

    ''' <summary>
    ''' With a parameter, only that level's selection counts. Without one, any selection is enough.
    ''' Both cases also require no edit in progress. For example, parameter "Section" with a section
    ''' selected and no edit open gives True, but the final line still turns it False unless the
    ''' compiler component is active.
    ''' </summary>
    Private Sub EditDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Dim paramType As String = TryCast(e.Parameter, String)
        If paramType IsNot Nothing Then
            Select Case paramType
                Case "LabPack"
                    e.CanExecute = Not mIsEditingContent And mSelectedLabPack <> Guid.Empty
                Case "Section"
                    e.CanExecute = Not mIsEditingContent And mSelectedSection <> Guid.Empty
                Case "Lab"
                    e.CanExecute = Not mIsEditingContent And mSelectedLab <> Guid.Empty
                Case Else
                    e.CanExecute = False
            End Select
        Else
            e.CanExecute = Not mIsEditingContent And (mSelectedLabPack <> Guid.Empty Or
                                                      mSelectedSection <> Guid.Empty Or
                                                      mSelectedLab <> Guid.Empty)
        End If
        e.CanExecute = e.CanExecute And ActiveComponent = ActiveComponentType.LabCompiler
    End Sub

    ''' <summary>
    ''' Deletes the selected item after a Yes/No confirmation: it first detaches the item from its
    ''' parent collection and then deletes it through mCustomDM. Save and refresh happen only if
    ''' some item was selected.
    ''' </summary>
    Private Sub DeleteDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim checkForDelete As Boolean = True
        Dim msg As String = "Are you sure? This will also remove all child items and cannot be undone!"
        If (NetSimMessageBox.Show(Me, msg, "Delete", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.Yes) Then
            Dim labItem As Lab
            Dim pack As LabPack
            Dim sect As Section
            'Determine which item was selected in the TreeView
            If mSelectedLabPack <> Guid.Empty Then
                ' Lab packs hang off the custom root product, found by the custom root SKU, rather
                ' than off mSelectedParent.
                Dim customProduct As Product = mCustomDM.GetProductBySku(NetSim.Data.DataManagement.GetCustomRootSku)
                pack = mCustomDM.GetLabPackByID(mSelectedLabPack)
                customProduct.LabPacks.Remove(pack)
                mCustomDM.DeleteLabPack(pack)
            ElseIf mSelectedSection <> Guid.Empty Then
                ' For a section, mSelectedParent is the owning lab pack; for a lab (below), it is
                ' the owning section.
                pack = mCustomDM.GetLabPackByID(mSelectedParent)
                sect = mCustomDM.GetSectionByID(mSelectedSection)
                pack.Sections.Remove(sect)
                mCustomDM.DeleteSection(sect)
            ElseIf mSelectedLab <> Guid.Empty Then
                sect = mCustomDM.GetSectionByID(mSelectedParent)
                labItem = mCustomDM.GetLabByID(mSelectedLab)
                sect.Labs.Remove(labItem)
                mCustomDM.DeleteLab(labItem)
            Else
                ' Nothing selected: the confirmation was shown but nothing is saved or refreshed.
                checkForDelete = False
            End If
            If checkForDelete Then
                mCustomDM.Save()
                RefreshCustomTreeDataContext()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same selection rules as EditDBCommand_CanExecute but without the editing check, so delete
    ''' stays available while an item is open in the editor.
    ''' </summary>
    Private Sub DeleteDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Dim paramType As String = TryCast(e.Parameter, String)
        If paramType IsNot Nothing Then
            Select Case paramType
                Case "LabPack"
                    e.CanExecute = mSelectedLabPack <> Guid.Empty
                Case "Section"
                    e.CanExecute = mSelectedSection <> Guid.Empty
                Case "Lab"
                    e.CanExecute = mSelectedLab <> Guid.Empty
                Case Else
                    e.CanExecute = False
            End Select
        Else
            e.CanExecute = mSelectedLabPack <> Guid.Empty Or
                            mSelectedSection <> Guid.Empty Or
                            mSelectedLab <> Guid.Empty
        End If
        e.CanExecute = e.CanExecute And ActiveComponent = ActiveComponentType.LabCompiler
    End Sub
    ''' <summary>
    ''' Refreshes each known tree with the activated SKUs that belong to it. It then adds the
    ''' expansion, courseware and courseware V3 trees when they are absent and have activated SKUs.
    ''' Each addition is inserted at index 2, so a later insert pushes earlier ones down: if all
    ''' three are added in one call, they end up at 2, 3 and 4 as V3, courseware, expansion.
    ''' </summary>
    Private Sub RefreshStandardTreeDataContext(Optional pSearhText As String = "")
        Dim allActivatedSkus As List(Of String) = mSystemManager.Activation.GetAllActivatedSkus
        Dim coursewareV2Skus = DataManagement.GetCoursewareV2TreeSkus
        Dim coursewareV3Skus = DataManagement.GetCoursewareV3TreeSkus
        Dim expansionSkus As List(Of String) = NetSim.Data.DataManagement.GetExpansionTreeSkus
        Dim expansionActivated As Boolean = False
        Dim hasCoursewareV2 As Boolean = False
        Dim hasCoursewareV3 As Boolean = False

        ' LINQ Intersect keeps the first list's order and drops duplicates; for expansion SKUs {A,
        ' B} and activated {B, C} the result is {B}.
        Dim expansionTreeActivatedSkus As List(Of String) = expansionSkus.Intersect(allActivatedSkus).ToList
        Dim expiringStandardSkus As List(Of String) = NetSim.Data.DataManagement.GetStandardExpiringCCNATreeSkus

        Dim coursewareActivatedSkus As List(Of String) = coursewareV2Skus.Intersect(allActivatedSkus).ToList
        Dim coursewareV3ActivatedSkus As List(Of String) = coursewareV3Skus.Intersect(allActivatedSkus).ToList

        ' The flags record which trees already exist so that the insert blocks below do not add a
        ' second copy of them.
        For Each labTree In mLabTrees
            If labTree.DisplayName = StandardeTreeName Then
                labTree.Refresh(NetSimCollections.intersect(allActivatedSkus, DataManagement.GetStandardTreeSkus))
            ElseIf labTree.DisplayName = My.Resources.CoursewareMenu Then
                labTree.Refresh(NetSimCollections.intersect(allActivatedSkus, DataManagement.GetCoursewareTreeSkus))
            ElseIf labTree.DisplayName = ExpansionTreeName Then
                expansionActivated = True
                labTree.Refresh(expansionTreeActivatedSkus)
            ElseIf labTree.DisplayName = My.Resources.CoursewareMenu Then
                hasCoursewareV2 = True
                labTree.Refresh(coursewareActivatedSkus)
            ElseIf labTree.DisplayName = CoursewareV3TreeName Then
                hasCoursewareV3 = True
                labTree.Refresh(coursewareV3ActivatedSkus)
            Else
                labTree.Refresh()
            End If
        Next

        ' The new tree gets the full expansion SKU list as well as the activated subset, and its
        ' selection events are wired to the same handlers as the existing trees.
        If Not expansionActivated AndAlso expansionTreeActivatedSkus.Count > 0 Then
            'Add the expansion tree here
            Dim dp As New LabTreeDataProvider(mStandardDM, expansionTreeActivatedSkus, expansionSkus)
            mLabTrees.Insert(2, New SearchableLabTreeViewModel(ExpansionTreeName, dp))
            ' Index 2 refers to the tree just inserted, because the insert and the AddHandler
            ' calls run back to back.
            AddHandler mLabTrees(2).SelectedItemChanged, AddressOf LabItemSelected
            AddHandler mLabTrees(2).SelectedItemExecuted, AddressOf LabItemExecuted
            ' Raised after each insert so bindings on LabTrees pick up the changed collection.
            NotifyPropertyChanged("LabTrees")
        End If

        If Not hasCoursewareV2 AndAlso coursewareActivatedSkus.Count > 0 Then
            Dim dp As New LabTreeDataProvider(mStandardDM, coursewareActivatedSkus, coursewareV2Skus)
            mLabTrees.Insert(2, New SearchableLabTreeViewModel(My.Resources.CoursewareMenu, dp))
            AddHandler mLabTrees(2).SelectedItemChanged, AddressOf LabItemSelected
            AddHandler mLabTrees(2).SelectedItemExecuted, AddressOf LabItemExecuted
            NotifyPropertyChanged("LabTrees")
        End If

        ' Inserted last of the three, so it takes index 2 ahead of any tree added earlier in this
        ' call.
        If Not hasCoursewareV3 AndAlso coursewareV3ActivatedSkus.Count > 0 Then
            Dim dp As New LabTreeDataProvider(mStandardDM, coursewareV3ActivatedSkus, coursewareV3Skus)
            mLabTrees.Insert(2, New SearchableLabTreeViewModel(CoursewareV3TreeName, dp))

            AddHandler mLabTrees(2).SelectedItemChanged, AddressOf LabItemSelected
            AddHandler mLabTrees(2).SelectedItemExecuted, AddressOf LabItemExecuted
            NotifyPropertyChanged("LabTrees")
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the compiler tree and then only the first lab tree whose name matches
    ''' CustomTreeName, stopping once it is found.
    ''' </summary>
    Private Sub RefreshCustomTreeDataContext(Optional pSearhText As String = "")
        mCompilerTree.Refresh()
        For Each labTree In mLabTrees
            If labTree.DisplayName = CustomTreeName Then
                labTree.Refresh()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates a new item of the level named by the parameter under the current selection. It then
    ''' saves, refreshes, marks editing and opens the item in the compiler. Without a string
    ''' parameter nothing happens. Any failure path clears checkForSave, so nothing is saved and no
    ''' editor opens.
    ''' </summary>
    Private Sub NewDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim paramType As String = TryCast(e.Parameter, String)
        Dim checkForSave As Boolean = True
        Dim itemObj As Object = Nothing
        If paramType IsNot Nothing Then
            Select Case paramType
                Case "LabPack"
                    Try
                        itemObj = mCustomDM.GetNewLabPackForProduct(NetSim.Data.DataManagement.GetCustomRootSku)
                    Catch ex As Exception
                        ' The exception is shown to the user, and the save step below is
                        ' skipped.
                        NetSimMessageBox.Show(ex.ToString)
                        checkForSave = False
                    End Try
                Case "Section"
                    ' A new section needs a selected lab pack, and a new lab needs a selected
                    ' section; otherwise the user is told and nothing is created.
                    If mSelectedLabPack = Guid.Empty Then
                        NetSimMessageBox.Show(Me, "Please select a lab pack from the tree on the left first.",
                                      "New Section", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        checkForSave = False
                    Else
                        itemObj = mCustomDM.GetNewSectionForLabPack(mSelectedLabPack)
                    End If
                Case "Lab"
                    If mSelectedSection = Guid.Empty Then
                        NetSimMessageBox.Show(Me, "Please select a section from the tree on the left first.",
                                      "New Lab", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        checkForSave = False
                    Else
                        itemObj = mCustomDM.GetNewLabForSection(mSelectedSection)
                    End If
                Case Else
                    checkForSave = False
            End Select
            ' Saving and refreshing before Compiler.Edit means the new item is already stored and
            ' visible in the tree when the editor opens it.
            If checkForSave Then
                mCustomDM.Save()
                RefreshCustomTreeDataContext()
                mIsEditingContent = True
                Compiler.Edit(paramType, itemObj, True)
            End If
        End If
    End Sub


    ''' <summary>
    ''' New is allowed only in the compiler component and only when no item is open for editing.
    ''' </summary>
    Private Sub NewDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = Not mIsEditingContent And ActiveComponent = ActiveComponentType.LabCompiler
    End Sub

    ''' <summary>
    ''' Editing ends and data is stored only when Compiler.Save returns True; on False the editor
    ''' stays open and mIsEditingContent remains True.
    ''' </summary>
    Private Sub SaveDB_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If Compiler.Save Then
            mIsEditingContent = False
            mCustomDM.Save()
            RefreshCustomTreeDataContext()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the edit checks with the editing flag inverted, and has no active-component check.
    ''' </summary>
    Private Sub SaveDB_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Dim paramType As String = TryCast(e.Parameter, String)
        If paramType IsNot Nothing Then
            Select Case paramType
                Case "LabPack"
                    e.CanExecute = mIsEditingContent And mSelectedLabPack <> Guid.Empty
                Case "Section"
                    e.CanExecute = mIsEditingContent And mSelectedSection <> Guid.Empty
                Case "Lab"
                    e.CanExecute = mIsEditingContent And mSelectedLab <> Guid.Empty
                Case Else
                    e.CanExecute = False
            End Select
        Else
            e.CanExecute = mIsEditingContent
        End If
    End Sub

    ''' <summary>
    ''' Always clears the editing flag and discards the compiler's edit, then refreshes so the trees
    ''' show the stored data again.
    ''' </summary>
    Private Sub CancelDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        mIsEditingContent = False
        Compiler.Cancel()
        RefreshCustomTreeDataContext()
    End Sub

    Private Sub CancelDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Dim paramType As String = TryCast(e.Parameter, String)
        If paramType IsNot Nothing Then
            Select Case paramType
                Case "LabPack"
                    e.CanExecute = mIsEditingContent And mSelectedLabPack <> Guid.Empty
                Case "Section"
                    e.CanExecute = mIsEditingContent And mSelectedSection <> Guid.Empty
                Case "Lab"
                    e.CanExecute = mIsEditingContent And mSelectedLab <> Guid.Empty
                Case Else
                    e.CanExecute = False
            End Select
        Else
            e.CanExecute = mIsEditingContent
        End If
    End Sub

    Private Sub WizardCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Compiler_LaunchWizardClicked()
    End Sub

    Private Sub WizardCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.LabCompiler
    End Sub

    ''' <summary>
    ''' Same level selection as delete. A lab is fetched through its parent section with
    ''' GetLabFromSectionByID before it is moved within that section's Labs.
    ''' </summary>
    Private Sub MoveUpCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim checkForSave As Boolean = True
        Dim labItem As Data.Lab
        Dim pack As LabPack
        Dim sect As Data.Section
        Dim customProduct As Data.Product
        If mSelectedLabPack <> Guid.Empty Then
            customProduct = mCustomDM.GetProductBySku(NetSim.Data.DataManagement.GetCustomRootSku)
            pack = mCustomDM.GetLabPackByID(mSelectedLabPack)
            customProduct.LabPacks.MoveItemUp(pack)
        ElseIf mSelectedSection <> Guid.Empty Then
            pack = mCustomDM.GetLabPackByID(mSelectedParent)
            sect = mCustomDM.GetSectionByID(mSelectedSection)
            pack.Sections.MoveItemUp(sect)
        ElseIf mSelectedLab <> Guid.Empty Then
            sect = mCustomDM.GetSectionByID(mSelectedParent)
            labItem = mCustomDM.GetLabFromSectionByID(mSelectedLab, mSelectedParent)
            sect.Labs.MoveItemUp(labItem)
        Else
            checkForSave = False
        End If
        If checkForSave Then
            mCustomDM.Save()
            RefreshCustomTreeDataContext()
        End If
    End Sub

    ''' <summary>
    ''' Needs the compiler component and any selection; it does not check the editing flag.
    ''' </summary>
    Private Sub MoveUpCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.LabCompiler And
                       (mSelectedLabPack <> Guid.Empty Or
                        mSelectedSection <> Guid.Empty Or
                        mSelectedLab <> Guid.Empty)
    End Sub

    ''' <summary>
    ''' Mirror of MoveUpCommand_Executed using MoveItemDown.
    ''' </summary>
    Private Sub MoveDownCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim checkForSave As Boolean = True
        Dim labItem As Data.Lab
        Dim pack As LabPack
        Dim sect As Data.Section
        Dim customProduct As Data.Product
        If mSelectedLabPack <> Guid.Empty Then
            customProduct = mCustomDM.GetProductBySku(NetSim.Data.DataManagement.GetCustomRootSku)
            pack = mCustomDM.GetLabPackByID(mSelectedLabPack)
            customProduct.LabPacks.MoveItemDown(pack)
        ElseIf mSelectedSection <> Guid.Empty Then
            pack = mCustomDM.GetLabPackByID(mSelectedParent)
            sect = mCustomDM.GetSectionByID(mSelectedSection)
            pack.Sections.MoveItemDown(sect)
        ElseIf mSelectedLab <> Guid.Empty Then
            sect = mCustomDM.GetSectionByID(mSelectedParent)
            labItem = mCustomDM.GetLabFromSectionByID(mSelectedLab, mSelectedParent)
            sect.Labs.MoveItemDown(labItem)
        Else
            checkForSave = False
        End If
        If checkForSave Then
            mCustomDM.Save()
            RefreshCustomTreeDataContext()
        End If
    End Sub

    Private Sub MoveDownCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.LabCompiler And
                       (mSelectedLabPack <> Guid.Empty Or
                        mSelectedSection <> Guid.Empty Or
                        mSelectedLab <> Guid.Empty)
    End Sub

    Private Sub CloseCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Me.Close()
    End Sub
    Private Sub CloseCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' Opens the support URL stored in the application settings.
    ''' </summary>
    Private Sub HelpCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        LaunchExternalDoc(My.Settings.SupportUrl)
    End Sub

    Private Sub HelpCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' The zoom targets the network map in Labs and the designer in NetworkDesigner; in other
    ''' components the command does nothing.
    ''' </summary>
    Private Sub ZoomInCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If ActiveComponent = ActiveComponentType.Labs Then
            If NetMap IsNot Nothing Then
                NetMap.ZoomIn()
            End If
        ElseIf ActiveComponent = ActiveComponentType.NetworkDesigner Then
            If NetDesigner IsNot Nothing Then
                NetDesigner.ZoomIn()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Designer zoom is enabled whether or not a lab is loaded, while Labs zoom needs mIsLabLoaded.
    ''' </summary>
    Private Sub ZoomInCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (mIsLabLoaded And ActiveComponent = ActiveComponentType.Labs) Or ActiveComponent = ActiveComponentType.NetworkDesigner
    End Sub

    Private Sub ZoomOutCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If ActiveComponent = ActiveComponentType.Labs Then
            If NetMap IsNot Nothing Then
                NetMap.ZoomOut()
            End If
        ElseIf ActiveComponent = ActiveComponentType.NetworkDesigner Then
            If NetDesigner IsNot Nothing Then
                NetDesigner.ZoomOut()
            End If
        End If
    End Sub

    Private Sub ZoomOutCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (mIsLabLoaded And ActiveComponent = ActiveComponentType.Labs) Or ActiveComponent = ActiveComponentType.NetworkDesigner
    End Sub

    ''' <summary>
    ''' Console actions pass a zero-based device index to ConfigureDevice.
    ''' </summary>
    Private Sub ConsoleCommandExecuted(pDeviceID As Integer)
        ConfigureDevice(pDeviceID)
    End Sub
    ''' <summary>
    ''' Designer device IDs are one higher than the index ConfigureDevice takes; device 3 becomes
    ''' index 2. The enum value of Labs is then used directly as the tab index to switch components.
    ''' </summary>
    Private Sub NetDesigner_ConfigureDevice(deviceID As Integer)
        ConsoleCommandExecuted(deviceID - 1)
        [ComponentSelect].SelectedIndex = ActiveComponentType.Labs
    End Sub

    ''' <summary>
    ''' Home or the compiler switches to Labs. Labs opens the map's selected device. The designer
    ''' switches to Labs and opens its selected device only if one is selected.
    ''' </summary>
    Private Sub ConsoleCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If ActiveComponent = ActiveComponentType.Home Or
           ActiveComponent = ActiveComponentType.LabCompiler Then
            SelectComponent(ActiveComponentType.Labs)
        ElseIf ActiveComponent = ActiveComponentType.Labs Then
            If NetMap IsNot Nothing AndAlso
               NetMap.SelectedTopology IsNot Nothing Then
                ' SelectedDeviceID is converted to a zero-based index the same way as in
                ' NetDesigner_ConfigureDevice.
                ConsoleCommandExecuted(NetMap.SelectedTopology.SelectedDeviceID - 1)
            End If
        ElseIf ActiveComponent = ActiveComponentType.NetworkDesigner Then
            If NetDesigner IsNot Nothing AndAlso
               NetDesigner.SelectedTopology IsNot Nothing Then
                If NetDesigner.SelectedTopology.IsDeviceSelected Then
                    SelectComponent(ActiveComponentType.Labs)
                    ConsoleCommandExecuted(NetDesigner.SelectedTopology.SelectedDeviceID - 1)
                Else
                    SelectComponent(ActiveComponentType.Labs)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled whenever a lab is loaded, in any component.
    ''' </summary>
    Private Sub ConsoleCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub

    Private Sub ActivateCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        DisplayActivationWindow()
    End Sub

    Private Sub ActivateCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Activation is disabled when the application started in license server mode.
        If Application.StartupArgs.StartupMode = NetSimStartupArgs.StartupModeEnum.LicenseServer Then
            e.CanExecute = False
            Return
        End If
        e.CanExecute = True
    End Sub

    Private Sub DeactivateCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim msg As New NotImplementedException("Deactivate not finished. Need to display window and allow users to select which products to deactivate.")
        Throw msg
    End Sub

    Private Sub DeactivateCommand_CanExecute(ByVal sender As Object, ByVal e As CanExecuteRoutedEventArgs)
        ' Enabled only when mUser.Version is non-zero.
        e.CanExecute = mUser.Version <> 0
    End Sub

    Private Sub UpdateCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub
    Private Sub UpdateCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' After a Yes, it closes only if the updater file exists at Common.MyUpdaterPath;
        ' otherwise it logs an error and the window stays open.
        If NetSimMessageBox.Show("NetSim must close to update. Do you wish to continue?", "Selnero NetSim", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            Dim updatesExists As Boolean = File.Exists(Common.MyUpdaterPath)
            If updatesExists Then
                ' Flag set before Close so it is already in place when closing begins.
                mIsUpdateClosing = True
                Me.Close()
            Else
                Application.Logger.Error("Could not find updates.exe")
            End If
        End If
    End Sub

#End Region 'Menu Commands

#Region "Tabbed Components"
#End Region 'Tabbed Components

#Region "Testscript Commands"

#End Region

    ''' <summary>
    ''' Created on first read and reused afterwards.
    ''' </summary>
    Public ReadOnly Property InspectTopologyCommand As ICommand
        Get
            If mInspectTopologyCommand Is Nothing Then
                mInspectTopologyCommand = New CommandBase(AddressOf ExecuteInspectTopologyCommand)
            End If
            Return mInspectTopologyCommand
        End Get
    End Property

    ''' <summary>
    ''' Lets the user pick a .bsn file starting in the user's lab folder, then passes simData
    ''' (initially Nothing) with the file name to Sim.FromFile and shows it in an inspection window.
    ''' Cancelling the dialog does nothing.
    ''' </summary>
    Private Sub ExecuteInspectTopologyCommand(pParameters As Object)
        Dim fileDlg = New System.Windows.Forms.OpenFileDialog()
        fileDlg.Title = "Open File"
        fileDlg.Filter = "Topology File (*.bsn)|*.bsn"
        fileDlg.InitialDirectory = Common.MyUserSettings.LabFilePath
        Dim simData As Sim = Nothing
        If fileDlg.ShowDialog = Forms.DialogResult.OK Then
            Dim inspect As New InspectBsn()
            Sim.FromFile(simData, fileDlg.FileName)
            inspect.Show(simData)
        End If
    End Sub

    Public ReadOnly Property NewTestScriptCommand As ICommand
        Get
            If mNewTestScriptItem Is Nothing Then
                mNewTestScriptItem = New CommandBase(AddressOf ExecuteNewTestScriptCommand)
            End If
            Return mNewTestScriptItem
        End Get
    End Property

    ''' <summary>
    ''' Parameter "Lab" records against the current lab; any other value, including a non-string
    ''' that TryCast turns into Nothing, starts the recorder with a fresh GUID.
    ''' </summary>
    Private Sub ExecuteNewTestScriptCommand(parameters As Object)
        Dim paramString As String = TryCast(parameters, String)
        If paramString = "Lab" Then
            LaunchLabRecorder(mCurrentLabID)
        Else
            LaunchLabRecorder(System.Guid.NewGuid)
        End If
    End Sub

    Private Sub NotifyPropertyChanged(pPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pPropertyName))
    End Sub

    ''' <summary>
    ''' Conditional on DEBUG, so calls to it are dropped from release builds; the name is looked up
    ''' through TypeDescriptor.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG"), Diagnostics.DebuggerStepThrough()>
    Public Sub VerifyPropertyName(pPropertyName As String)
        ' Verify that the property name matches a real,  
        ' public, instance property on this object. 
        If TypeDescriptor.GetProperties(Me)(pPropertyName) Is Nothing Then
            Dim msg As String = "Invalid property name: " + pPropertyName
        End If
    End Sub

    ''' <summary>
    ''' Only rows whose IsDraggable column is true record the start point and capture the mouse.
    ''' Capture keeps move events coming to this item until DeviceTreeViewItem_PreviewMouseUp
    ''' releases it.
    ''' </summary>
    Private Sub DeviceTreeViewItem_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Dim treeViewItemObj As TreeViewItem = TryCast(sender, TreeViewItem)
        If treeViewItemObj IsNot Nothing Then
            Dim rowView As DataRowView = CType(treeViewItemObj.Header, DataRowView)
            Dim shouldDrag As Boolean = If(rowView IsNot Nothing AndAlso
                                           CBool(rowView.Row("IsDraggable")), True, False)
            If Not shouldDrag Then
                Return
            End If
            mDeviceStartingPosition = e.GetPosition(Nothing)
            Dim ui = TryCast(sender, UIElement)
            ui.CaptureMouse()
        End If
    End Sub

    ''' <summary>
    ''' Starts a drag once the pointer has moved at least the system threshold on either axis. For
    ''' example, with a threshold of 4, moving 3 down and 5 left qualifies through the X axis. The
    ''' draggable check is repeated on the original source, since that item can differ from the one
    ''' pressed.
    ''' </summary>
    Private Sub DeviceTreeViewItem_PreviewMouseMove(sender As Object, e As MouseEventArgs)
        If e.LeftButton <> MouseButtonState.Pressed Then
            Return
        End If
        Dim position As Point = e.GetPosition(Nothing)
        Dim dragCheck As Vector = (mDeviceStartingPosition - position)
        If (Math.Abs(dragCheck.Y) >= SystemParameters.MinimumVerticalDragDistance Or
            Math.Abs(dragCheck.X) >= SystemParameters.MinimumHorizontalDragDistance) Then
            'HACK: Drag and drop is controled in code behind
            Dim treeViewItemObj As TreeViewItem = TryCast(e.OriginalSource, TreeViewItem)
            If treeViewItemObj IsNot Nothing Then
                Dim rowView As DataRowView = CType(treeViewItemObj.Header, DataRowView)
                Dim shouldDrag As Boolean = If(rowView IsNot Nothing AndAlso
                                               CBool(rowView.Row("IsDraggable")), True, False)
                If Not shouldDrag Then
                    Return
                End If
                ' Drop targets must look for the "NewTopologyDevice" format to receive the row
                ' view.
                Dim dragData As DataObject = New DataObject("NewTopologyDevice", rowView)
                DragDrop.DoDragDrop(treeViewItemObj, dragData, DragDropEffects.Move)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a captured element releases capture and marks the event handled, so ordinary clicks
    ''' pass through.
    ''' </summary>
    Private Sub DeviceTreeViewItem_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
        Dim element As UIElement = TryCast(sender, UIElement)
        If element.IsMouseCaptured Then
            e.Handled = True
            element.ReleaseMouseCapture()
        End If
    End Sub

    ''' <summary>
    ''' Walks up the visual tree starting with current itself and returns the first element of type
    ''' T, or Nothing if the root is passed without a match.
    ''' </summary>
    Private Shared Function FindAncestor(Of T As DependencyObject)(current As DependencyObject) As T
        Do
            If TypeOf current Is T Then
                Return DirectCast(current, T)
            End If
            current = VisualTreeHelper.GetParent(current)
        Loop Until current Is Nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike the device tree, this records the start point without capturing the mouse.
    ''' </summary>
    Private Sub RecentDevices_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        mDeviceStartingPosition = e.GetPosition(Nothing)
    End Sub

    ''' <summary>
    ''' Uses strictly greater-than on the thresholds, while the device tree uses greater-or-equal,
    ''' so a move of exactly the threshold distance starts a drag there but not here. The dragged
    ''' item is the ListBoxItem above the element under the pointer.
    ''' </summary>
    Private Sub RecentDevices_PreviewMouseMove(sender As Object, e As MouseEventArgs)
        If e.LeftButton <> MouseButtonState.Pressed Then
            Return
        End If
        Dim position As Point = e.GetPosition(Nothing)
        Dim dragCheck As Vector = (mDeviceStartingPosition - position)
        If (Math.Abs(dragCheck.Y) > SystemParameters.MinimumVerticalDragDistance Or
            Math.Abs(dragCheck.X) > SystemParameters.MinimumHorizontalDragDistance) Then
            Dim sourceList As ListBox = CType(sender, ListBox)

            Dim draggedItem As ListBoxItem = FindAncestor(Of ListBoxItem)(DirectCast(e.OriginalSource, DependencyObject))
            If draggedItem IsNot Nothing Then
                Dim device As RecentDevice = DirectCast(draggedItem.Content, RecentDevice)
                If device IsNot Nothing Then
                    'Initialize the drag & drop operation
                    Dim dragData As DataObject = New DataObject("NewRecentTopologyDevice", device)
                    DragDrop.DoDragDrop(draggedItem, dragData, DragDropEffects.Move)
                End If
            End If
        End If
    End Sub

    Private Sub RecentDevicesLB_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
    End Sub


#End Region 'Methods


End Class
