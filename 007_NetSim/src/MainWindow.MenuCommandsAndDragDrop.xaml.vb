Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports ICSharpCode.SharpZipLib.Zip
Imports nsEngine

Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports NetSim.Data
Imports System.Windows.Controls
Imports NetSim.Activation.UI
Imports NetSim.Activation
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.Database
Imports NetSim.UI.Activation
Imports Selnero.NetworkDesigner.Miscellaneous
Imports System.Windows.Documents
Imports NetSim.ViewModel
Imports Selnero.MapObjects.MapElements
Imports Selnero.Shared
Imports NetSim.AutomatedRegressionTester.Engine
Imports NetSim.AutomatedRegressionTester


Partial Public Class MainWindow
    Inherits Window
    Implements IConsoleEventHandler, INotifyPropertyChanged, nsEngine.IUIDeviceHandler, IConfigureProxyHandler

#Region " Private Functions "

    ''' <summary>
    ''' Runs when a user clicks Delete. Deletes the selected lab pack, section or lab 
    ''' from the custom database and then refreshes the custom tree.
    ''' </summary>
    Private Sub DeleteDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lItemDeleted As Boolean = True
        If NetSimMessageBox.Show(Me, "Are you sure? This will also remove all child items and cannot be undone!", "Delete", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.Yes Then
            ' Only one level is acted on. If more than one selection ID is set, the lab pack wins
            ' over the section, and the section wins over the lab.
            If mSelectedLabPack <> Guid.Empty Then
                ' A lab pack hangs off the custom root product, so it is detached from that
                ' product's collection before the data manager deletes it.
                Dim lProduct = mCustomDM.GetProductBySku(DataManagement.GetCustomRootSku)

                Dim lLabPack = mCustomDM.GetLabPackByID(mSelectedLabPack)

                lProduct.LabPacks.Remove(lLabPack)
                mCustomDM.DeleteLabPack(lLabPack)
            ElseIf mSelectedSection <> Guid.Empty Then
                ' mSelectedParent must hold the ID of the owning lab pack here. For a lab it must
                ' hold the owning section.
                Dim lLabPack = mCustomDM.GetLabPackByID(mSelectedParent)
                Dim lSection = mCustomDM.GetSectionByID(mSelectedSection)

                lLabPack.Sections.Remove(lSection)
                mCustomDM.DeleteSection(lSection)
            ElseIf mSelectedLab <> Guid.Empty Then
                Dim lSection = mCustomDM.GetSectionByID(mSelectedParent)
                Dim lLab = mCustomDM.GetLabFromSectionByID(mSelectedLab, mSelectedParent)

                lSection.Labs.Remove(lLab)
                mCustomDM.DeleteLab(lLab)
            Else
                lItemDeleted = False
            End If
            ' One Save covers whichever branch ran. If the user answers No, or nothing is
            ' selected, nothing is saved and the tree is not refreshed.
            If lItemDeleted Then
                mCustomDM.Save()
                RefreshCustomTreeDataContext()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Allows a user to click delete. The command parameter determines if the 
    ''' CanExecute is true or false.
    ''' </summary>
    Private Sub DeleteDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        'NOTE: For the delete command the CommandParameter is which level that is being deleted.
        If TypeOf (e.Parameter) Is String Then
            Select Case DirectCast(e.Parameter, String)
                Case "LabPack"
                    ' The command parameter names the tree level. An unrecognised string disables
                    ' the command.
                    e.CanExecute = mSelectedLabPack <> Guid.Empty
                Case "Section"
                    e.CanExecute = mSelectedSection <> Guid.Empty
                Case "Lab"
                    e.CanExecute = mSelectedLab <> Guid.Empty
                Case Else
                    e.CanExecute = False
            End Select
        Else
            ' With no parameter, any selected level enables the command.
            e.CanExecute = mSelectedLabPack <> Guid.Empty Or _
                           mSelectedSection <> Guid.Empty Or _
                           mSelectedLab <> Guid.Empty
        End If
        ' Whatever the parameter, delete is only enabled while the lab compiler is the active
        ' component.
        e.CanExecute = e.CanExecute And ActiveComponent = ActiveComponentType.LabCompiler
    End Sub

    ''' <summary>
    ''' Resets the delegate and refreshes all the items in the standard tree list.
    ''' </summary>
    Private Sub RefreshStandardTreeDataContext(Optional pSearhText As String = "")
        Dim lAccessibleSkus = mSystemManager.GetActivatedSkus()
        Dim lExpansionTreeSkus As List(Of String) = DataManagement.GetExpansionTreeSkus()
        Dim lIsExpansionTreeFound As Boolean = False
        Dim lIsCcnaCoursewareTreeFound As Boolean = False
        ' Each tree gets only the SKUs the user can access. For example, accessible {A, B, C} and
        ' expansion {B, D} give {B}.
        Dim lUserExpansionTreeSkus = lAccessibleSkus.Intersect(lExpansionTreeSkus).ToList()
        Dim lCcnaStandardExpiringTreeSkus As List(Of String) = DataManagement.GetStandardExpiringCCNATreeSkus()
        Dim lCcnaCoursewareV2TreeSkus As List(Of String) = DataManagement.GetCoursewareV2TreeSkus()
        Dim lCcnaCoursewareV3TreeSkus As List(Of String) = DataManagement.GetCoursewareV3TreeSkus()
        Dim lUserCoursewareTree = lAccessibleSkus.Intersect(lCcnaCoursewareV2TreeSkus).ToList
        Dim lUserCoursewareV3Tree = lAccessibleSkus.Intersect(lCcnaCoursewareV3TreeSkus).ToList
        ' Advance to the next node
        For Each lTree In mLabTrees
            ' Trees are matched by display name, and only the first matching branch runs for each
            ' tree.
            If lTree.DisplayName = StandardeTreeName Then
                lTree.Refresh(lAccessibleSkus.Intersect(DataManagement.GetStandardTreeSkus()).ToList())
            ElseIf lTree.DisplayName = "CCNA Courseware" Then
                lTree.Refresh(lAccessibleSkus.Intersect(DataManagement.GetCoursewareTreeSkus()).ToList())
            ElseIf lTree.DisplayName = ExpansionTreeName Then
                lIsExpansionTreeFound = True
                lTree.Refresh(lUserExpansionTreeSkus)
            ElseIf lTree.DisplayName = CoursewareV2TreeName Then
                lIsCcnaCoursewareTreeFound = True
                lTree.Refresh(lUserCoursewareTree)
            ElseIf lTree.DisplayName = CoursewareV3TreeName Then
                lTree.Refresh(lUserCoursewareV3Tree)
            Else
                lTree.Refresh()
            End If
        Next

        'Expansion packs are not required, so if not found and they have a license then show the tree
        If lIsExpansionTreeFound = False AndAlso lUserExpansionTreeSkus.Count > 0 Then
            ' Insert at index 2 needs at least two trees already in mLabTrees, or it throws
            ' ArgumentOutOfRangeException.
            mLabTrees.Insert(2, New SearchableLabTreeViewModel(ExpansionTreeName, New LabTreeDataProvider(mStandardDM, lUserExpansionTreeSkus, lExpansionTreeSkus)))
            ' The handlers are attached through index 2 right after the insert, so they go to the
            ' tree just created.
            AddHandler mLabTrees(2).SelectedItemChanged, AddressOf LabItemSelected
            AddHandler mLabTrees(2).SelectedItemExecuted, AddressOf LabItemExecuted
            ' Raised so that bindings on LabTrees pick up the inserted tree.
            NotifyPropertyChanged("LabTrees")
        End If

        'CCNA Courseware expiring trees are not required, so if not found and they have a license then show the tree
        If lIsCcnaCoursewareTreeFound = False AndAlso lUserCoursewareTree.Count > 0 Then
            ' This also inserts at index 2. When both optional trees are added in one pass, this
            ' one ends up ahead of the expansion tree.
            mLabTrees.Insert(2, New SearchableLabTreeViewModel(CoursewareV2TreeName, New LabTreeDataProvider(mStandardDM, lUserCoursewareTree, lCcnaCoursewareV2TreeSkus)))
            AddHandler mLabTrees(2).SelectedItemChanged, AddressOf LabItemSelected
            AddHandler mLabTrees(2).SelectedItemExecuted, AddressOf LabItemExecuted
            NotifyPropertyChanged("LabTrees")
        End If
    End Sub

    ''' <summary>
    ''' Refreshes all the items in the custom tree.
    ''' </summary>
    Private Sub RefreshCustomTreeDataContext(Optional pSearhText As String = "")
        mCompilerTree.Refresh()

        ' Advance to the next node
        For Each node In mLabTrees
            ' Only the first tree named as the custom tree is refreshed; the loop stops there.
            If node.DisplayName = CustomTreeName Then ' is this Custom?
                node.Refresh()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' If the user selects new, a new item (labpack, section, lab) is created and 
    ''' put in edit mode.
    ''' </summary>
    Private Sub NewDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lContinue As Boolean = True

        ' Holds whichever new item was created (lab pack, section or lab) and is handed to the
        ' compiler for editing.
        Dim lLabPack As Object

        ' A parameter that is not a string does nothing.
        If TypeOf (e.Parameter) Is String Then
            Select Case DirectCast(e.Parameter, String)
                Case "LabPack"
                    Try
                        lLabPack = mCustomDM.GetNewLabPackForProduct(DataManagement.GetCustomRootSku)
                    Catch ex As Exception
                        NetSimMessageBox.Show(ex.ToString())
                        lContinue = False
                    End Try
                Case "Section"
                    ' A new section needs a selected lab pack as its parent, and a new lab needs a
                    ' selected section.
                    If mSelectedLabPack = Guid.Empty Then
                        NetSimMessageBox.Show(Me, "Please select a lab pack from the tree on the left first.", "New Section", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        lContinue = False
                    Else
                        lLabPack = mCustomDM.GetNewSectionForLabPack(mSelectedLabPack)
                    End If
                Case "Lab"
                    If mSelectedSection = Guid.Empty Then
                        NetSimMessageBox.Show(Me, "Please select a section from the tree on the left first.", "New Lab", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        lContinue = False
                    Else
                        lLabPack = mCustomDM.GetNewLabForSection(mSelectedSection)
                    End If
                Case Else
                    lContinue = False
            End Select
            ' The new item is saved and the tree refreshed before editing starts, so the item is
            ' already stored and visible.
            If lContinue Then
                mCustomDM.Save()
                RefreshCustomTreeDataContext()
                ' While this flag is set, New is disabled and Save and Cancel become available.
                mIsEditingContent = True
                Compiler.Edit(DirectCast(e.Parameter, String), lLabPack, True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks to see if the active component is the lab compiler.
    ''' </summary>
    Private Sub NewDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = Not mIsEditingContent And ActiveComponent = ActiveComponentType.LabCompiler
    End Sub

    ''' <summary>
    ''' The user clicks save on the lab compiler, and saves the value to the database.
    ''' </summary>
    Private Sub SaveDB_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' The edit flag is cleared only when the compiler reports a successful save. A failed save
        ' leaves the user in edit mode.
        If Compiler.Save() Then
            mIsEditingContent = False
            mCustomDM.Save()
            RefreshCustomTreeDataContext()

        End If
    End Sub

    ''' <summary>
    ''' Checks to see which level is trying to be saved. Can only be one level at a time.
    ''' </summary>
    Private Sub SaveDB_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        If TypeOf (e.Parameter) Is String Then
            Select Case DirectCast(e.Parameter, String)
                Case "LabPack"
                    ' Saving a level needs both an edit in progress and a selection at that level.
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
    ''' Cancels anything currently being edited. Resets to what it was before the edit. 
    ''' </summary>
    Private Sub CancelDBCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' The flag is cleared before the compiler cancels, so the commands switch back to
        ' non-editing state whatever Cancel does.
        mIsEditingContent = False
        Compiler.Cancel()
        RefreshCustomTreeDataContext()
    End Sub

    ''' <summary>
    ''' Checks to see if the level that will be canceled is able to cancel.
    ''' </summary>
    Private Sub CancelDBCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        If TypeOf (e.Parameter) Is String Then
            Select Case DirectCast(e.Parameter, String)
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
    ''' Calls a function in the LabCompiler
    ''' </summary>
    Private Sub WizardCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Compiler_LaunchWizardClicked()
    End Sub

    ''' <summary>
    ''' Checks to see that the user is on the custom lab compiler tree
    ''' </summary>
    Private Sub WizardCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.LabCompiler
    End Sub

    ''' <summary>
    ''' Moves an item within the custom lab tree up one.
    ''' </summary>
    Private Sub MoveUpCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lContinue As Boolean = True
        If mSelectedLabPack <> Guid.Empty Then
            Dim lProduct = mCustomDM.GetProductBySku(DataManagement.GetCustomRootSku)
            Dim lLabPack = mCustomDM.GetLabPackByID(mSelectedLabPack)
            lProduct.LabPacks.MoveItemUp(lLabPack)
        ElseIf mSelectedSection <> Guid.Empty Then
            Dim lLabPack = mCustomDM.GetLabPackByID(mSelectedParent)
            Dim lSection = mCustomDM.GetSectionByID(mSelectedSection)
            lLabPack.Sections.MoveItemUp(lSection)
        ElseIf mSelectedLab <> Guid.Empty Then
            ' The lab is looked up within its parent section, as Delete does.
            Dim mSection = mCustomDM.GetSectionByID(mSelectedParent)
            Dim lLab = mCustomDM.GetLabFromSectionByID(mSelectedLab, mSelectedParent)
            mSection.Labs.MoveItemUp(lLab)
        Else
            lContinue = False
        End If
        ' Save and refresh run only when an item was moved.
        If lContinue Then
            mCustomDM.Save()
            RefreshCustomTreeDataContext()
        End If
    End Sub

    ''' <summary>
    ''' Checks to see if the LabPack, Section or Lab items in the custom tree can move up.
    ''' </summary>
    Private Sub MoveUpCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.LabCompiler _
            And (mSelectedLabPack <> Guid.Empty Or _
            mSelectedSection <> Guid.Empty Or _
            mSelectedLab <> Guid.Empty)

    End Sub

    ''' <summary>
    ''' Moves an item down within the custom tree. 
    ''' </summary>
    Private Sub MoveDownCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lContinue As Boolean = True
        If mSelectedLabPack <> Guid.Empty Then
            Dim lProduct = mCustomDM.GetProductBySku(DataManagement.GetCustomRootSku)
            Dim lLabPack = mCustomDM.GetLabPackByID(mSelectedLabPack)
            lProduct.LabPacks.MoveItemDown(lLabPack)
        ElseIf mSelectedSection <> Guid.Empty Then
            Dim lLabPack = mCustomDM.GetLabPackByID(mSelectedParent)
            Dim lSection = mCustomDM.GetSectionByID(mSelectedSection)
            lLabPack.Sections.MoveItemDown(lSection)
        ElseIf mSelectedLab <> Guid.Empty Then
            Dim mSection = mCustomDM.GetSectionByID(mSelectedParent)
            Dim lLab = mCustomDM.GetLabFromSectionByID(mSelectedLab, mSelectedParent)
            mSection.Labs.MoveItemDown(lLab)
        Else
            lContinue = False
        End If
        If lContinue Then
            mCustomDM.Save()
            RefreshCustomTreeDataContext()
        End If
    End Sub

    ''' <summary>
    ''' Checks to see which level (LabPack, Section, Lab) can be moved down within the
    ''' custom tree.
    ''' </summary>
    Private Sub MoveDownCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = ActiveComponent = ActiveComponentType.LabCompiler _
            And (mSelectedLabPack <> Guid.Empty Or _
            mSelectedSection <> Guid.Empty Or _
            mSelectedLab <> Guid.Empty)


    End Sub

    ''' <summary>
    ''' Closes the program.
    ''' </summary>
    Private Sub CloseCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Always allow the user to close. 
    ''' </summary>
    Private Sub CloseCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub


    ''' <summary>
    ''' Launches the selnero NetSim help url in an external window.
    ''' </summary>
    Private Sub HelpCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        LaunchExternalDoc(My.Settings.SupportUrl)
    End Sub

    ''' <summary>
    ''' Always lets the user access the help commands from the nav bar tab.
    ''' </summary>
    Private Sub HelpCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' Allows the user to zoom in on the NetSim main menu.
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
    ''' Checks that the user is looking at map tree and a lab is loaded or checks that 
    ''' the user is looking at the design tree.
    ''' </summary>
    Private Sub ZoomInCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' And binds tighter than Or. The Labs view needs a loaded lab, but the network designer
        ' enables zoom on its own.
        e.CanExecute = mIsLabLoaded And ActiveComponent = ActiveComponentType.Labs Or _
                       ActiveComponent = ActiveComponentType.NetworkDesigner
    End Sub

    ''' <summary>
    ''' Zooms the NetSim main menu out.
    ''' </summary>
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

    ''' <summary>
    ''' Checks to make sure the zoom out on the main NetSim window is allowed.
    ''' </summary>
    Private Sub ZoomOutCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded And ActiveComponent = ActiveComponentType.Labs Or _
                       ActiveComponent = ActiveComponentType.NetworkDesigner

    End Sub

    ''' <summary>
    ''' Configures a device by connecting and checking if the console connection has 
    ''' been initialized.
    ''' </summary>
    Private Sub ConsoleCommandExecuted(pDeviceID As Integer)

        ConfigureDevice(pDeviceID)
    End Sub

    ''' <summary>
    ''' Configures and selects a specific device.
    ''' </summary>
    Private Sub NetDesigner_ConfigureDevice(deviceID As Integer) Handles NetDesigner.ConfigureDeviceClicked
        ' deviceID is the device's number in the simulator, from 1; ConfigureDevice takes it
        ' from 0. For example, device 3 is configured as 2.
        ConsoleCommandExecuted(deviceID - 1)
        ' Switches the component selector to its second entry once the device has been configured.
        ComponentSelect.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Starts a new console command with the selected topology and device ID.
    ''' </summary>
    Private Sub ConsoleCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' From Home or the lab compiler, this only switches to the Labs view and opens no console.
        If ActiveComponent = ActiveComponentType.Home Or _
           ActiveComponent = ActiveComponentType.LabCompiler Then

            SelectComponent(ActiveComponentType.Labs)

        ElseIf ActiveComponent = ActiveComponentType.Labs Then
            If NetMap IsNot Nothing Then
                If NetMap.SelectedTopology IsNot Nothing Then
                    ConsoleCommandExecuted(NetMap.SelectedTopology.SelectedDeviceID - 1)
                End If
            End If

        ElseIf ActiveComponent = ActiveComponentType.NetworkDesigner Then
            If NetDesigner IsNot Nothing Then
                If NetDesigner.SelectedTopology IsNot Nothing Then
                    ' With no device selected, the command still switches to the Labs view.
                    If NetDesigner.SelectedTopology.IsDeviceSelected Then
                        SelectComponent(ActiveComponentType.Labs)
                        ConsoleCommandExecuted(NetDesigner.SelectedTopology.GetDeviceNumber(NetDesigner.SelectedTopology.SelectedDeviceID) - 1)
                        'DO NOT PUT CODE HERE AS IT WILL FIRE MULTIPLE TIMES
                    Else
                        SelectComponent(ActiveComponentType.Labs)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ConsoleCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = mIsLabLoaded
    End Sub

    ''' <summary>
    ''' When a user in NetSim selects activate, displays the activation window
    ''' </summary>
    Private Sub ActivateCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        DisplayActivationWindow()
    End Sub

    ''' <summary>
    ''' When a user in NetSim selects activate, usually displays the activation window.
    ''' If the launch condition is 'running in license server mode' it will not quit NetSim 
    ''' and display the activation window
    ''' </summary>
    Private Sub ActivateCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Activation is unavailable when the program was started in licence server mode.
        If Application.StartupArgs.StartupMode = NetSimStartupArgs.StartupModeEnum.LicenseServer Then
            e.CanExecute = False
        Else
            e.CanExecute = True
        End If
    End Sub

    ''' <summary>
    ''' [Not finished]
    ''' Deactivates the products the user has authenticated on.
    ''' </summary>
    Private Sub DeactivateCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Throw New NotImplementedException("Deactivate not finished. Need to display window and allow users to select which products to deactivate.")
    End Sub

    ''' <summary>
    ''' Checks if the current user is authenticated. If they are they can deactivate.
    ''' </summary>
    Private Sub DeactivateCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Deactivation needs a product version other than None.
        e.CanExecute = mUser.Version <> nsEngine.Activation.ProductVersionType.None
    End Sub

    Private Sub UpdateCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' When a user clicks update in NetSim start initiating the updates program and 
    ''' close NetSim
    ''' </summary>
    Private Sub UpdateCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        If NetSimMessageBox.Show("NetSim must close to update. Do you wish to continue?", "Selnero NetSim", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            ' The window closes only when the updater file exists. Otherwise the error is logged
            ' and the program stays open.
            If IO.File.Exists(Common.MyUpdaterPath) Then
                ' The flag is set before Close so it is already true while the closing handlers
                ' run.
                mIsUpdateClosing = True
                Me.Close()
            Else
                Application.Logger.Error("Could not find updates.exe")
            End If
        End If
    End Sub

    Public ReadOnly Property InspectTopologyCommand As ICommand
        Get
            ' Created on first use. Later calls return the same command instance.
            If mInspectTopologyCommand Is Nothing Then
                mInspectTopologyCommand = New CommandBase(AddressOf ExecuteInspectTopologyCommand)
            End If
            Return mInspectTopologyCommand
        End Get
    End Property

    ''' <summary>
    ''' When the user selects "Inspect Topology" an open file dialog opens, and the user
    ''' can select a topology to inspect. 
    ''' </summary>
    Private Sub ExecuteInspectTopologyCommand(ByVal pParameters As Object)
        Dim lOpenDialog As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        lOpenDialog.Title = "Open File"
        lOpenDialog.Filter = "Topology File (*.bsn)|*.bsn"

        lOpenDialog.InitialDirectory = Common.MyUserSettings.LabFilePath
        If lOpenDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim inspect As New InspectBsn()
            Dim lSim As Sim
            Sim.FromFile(lSim, lOpenDialog.FileName)
            inspect.Show(lSim)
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
    ''' Launches the lab recorder.
    ''' </summary>
    Private Sub ExecuteNewTestScriptCommand(parameters As Object)
        Dim lLabId As Guid
        ' The "Lab" parameter records against the currently loaded lab. Any other parameter gets a
        ' fresh ID.
        If TypeOf parameters Is String AndAlso DirectCast(parameters, String) = "Lab" Then
            lLabId = mCurrentLabID
        Else
            lLabId = Guid.NewGuid()
        End If

        LaunchLabRecorder(lLabId)
    End Sub

#End Region

#Region " Public Interface "

    Private Sub NotifyPropertyChanged(pPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pPropertyName))
    End Sub

    ''' <summary>
    ''' Because of Conditional("DEBUG"), calls to this method are removed from builds without the
    ''' DEBUG symbol.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    <System.Diagnostics.Conditional("DEBUG")> _
    Public Sub VerifyPropertyName(pPropertyName As String)
        If System.ComponentModel.TypeDescriptor.GetProperties(Me)(pPropertyName) Is Nothing Then
            Dim msg = "Invalid property name: " & pPropertyName
        End If
    End Sub

#End Region

#Region " Drag & Drop Events "

#Region "MapObjects Tool Drag & Drop Events"

    ''' <summary>
    ''' Triggered when a tree node (e.g. router) is clicked.
    ''' </summary>
    ''' <remarks>
    ''' Used by Drag & Drop logic to initiate the drag if the user drags the mouse.
    ''' </remarks>
    Private Sub DeviceTreeViewItem_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Dim lTreeViewItem As TreeViewItem = TryCast(sender, TreeViewItem)

        If lTreeViewItem IsNot Nothing Then
            ' Only tree items whose header row is flagged IsDraggable can start a drag.
            Dim lDataRowView As DataRowView = DirectCast(lTreeViewItem.Header, DataRowView)

            If lDataRowView Is Nothing OrElse Not lDataRowView.Row("IsDraggable") Then
                Return
            End If

            'The primary mouse button was clicked and held.
            'Record the position in case the user drags.
            mDeviceStartingPosition = e.GetPosition(Nothing)

            Dim lElement = DirectCast(sender, UIElement)
            ' Mouse capture keeps mouse events coming to this item after the pointer leaves it.
            ' PreviewMouseUp releases the capture.
            lElement.CaptureMouse()
        End If

    End Sub

    ''' <summary>
    ''' Triggered when the mouse is moved.
    ''' </summary>
    ''' <remarks>
    ''' If the user is holding the primary mouse button and is moving, a drag 
    ''' is initiated.
    ''' </remarks>
    Private Sub DeviceTreeViewItem_PreviewMouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        'The primary mouse button must be pressed.
        If e.LeftButton = MouseButtonState.Pressed Then

            'The distance the mouse has moved from the original position must be larger than the Windows drag threshold.
            Dim lCurrentPosition = e.GetPosition(Nothing)
            ' The vector is start minus current. For example, start (100,100) and current (103,98)
            ' give (-3,2). With both thresholds at 4 that is below both, so no drag starts.
            Dim lXDifference = mDeviceStartingPosition - lCurrentPosition
            ' A drag starts as soon as either axis reaches its threshold.
            If Math.Abs(lXDifference.Y) < SystemParameters.MinimumVerticalDragDistance AndAlso _
               Math.Abs(lXDifference.X) < SystemParameters.MinimumHorizontalDragDistance Then
                Return
            End If

            Dim lTreeViewItem = TryCast(e.OriginalSource, TreeViewItem)

            If lTreeViewItem IsNot Nothing Then
                Dim lDeviceDataRowView = DirectCast(lTreeViewItem.Header, DataRowView)

                If lDeviceDataRowView Is Nothing OrElse Not lDeviceDataRowView.Row("IsDraggable") Then
                    Return
                End If

                'Create a new data object so that we can transfer the drag data.
                Dim lDataObject As New DataObject("NewTopologyDevice", lDeviceDataRowView)
                ' DoDragDrop does not return until the drop finishes or is cancelled.
                DragDrop.DoDragDrop(lTreeViewItem, lDataObject, DragDropEffects.Move)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Triggered when the primary mouse button is released.
    ''' </summary>
    Private Sub DeviceTreeViewItem_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
        Dim lElement = DirectCast(sender, UIElement)

        If lElement.IsMouseCaptured Then
            ' Marked handled so the release is not processed further once capture is dropped.
            e.Handled = True

            lElement.ReleaseMouseCapture()
        End If
    End Sub

    ''' <summary>
    ''' Traverses the visual tree to find the ancestor of the given type T.
    ''' </summary>
    Private Shared Function FindAncestor(Of T As DependencyObject)(ByVal current As DependencyObject) As T
        ' The starting element is tested first, so it can match itself. Reaching the root without
        ' a match returns Nothing.
        Do
            If TypeOf (current) Is T Then
                Return CType(current, T)
            End If
            current = VisualTreeHelper.GetParent(current)
        Loop While current IsNot Nothing

        Return Nothing
    End Function

#End Region

#Region "Network Designer Recent Devices Drag & Drop Events"

    ''' <summary>
    ''' Unlike the device tree, this does not capture the mouse.
    ''' </summary>
    Private Sub RecentDevices_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        'The primary mouse button was clicked and held.
        'Record the position in case the user drags.
        mDeviceStartingPosition = e.GetPosition(Nothing)
    End Sub

    Private Sub RecentDevices_PreviewMouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        'The primary mouse button must be pressed.
        If e.LeftButton = MouseButtonState.Pressed Then

            'The distance the mouse has moved from the original position must be larger than the Windows drag threshold.
            Dim lCurrentPosition As Point = e.GetPosition(Nothing)
            Dim lXDifference As Vector = mDeviceStartingPosition - lCurrentPosition
            ' This uses strict greater-than. Movement exactly equal to a threshold starts a drag
            ' in the device tree but not here.
            If Math.Abs(lXDifference.Y) > System.Windows.SystemParameters.MinimumVerticalDragDistance OrElse Math.Abs(lXDifference.X) > SystemParameters.MinimumHorizontalDragDistance Then

                ' The original source is usually an element inside the list item, so the search
                ' walks up to the ListBoxItem.
                Dim listBoxItem = FindAncestor(Of ListBoxItem)(DirectCast(e.OriginalSource, DependencyObject))

                If listBoxItem IsNot Nothing Then
                    Dim recentDevice = DirectCast(listBoxItem.Content, RecentDevice)

                    ' Items whose content is Nothing are not dragged.
                    If recentDevice IsNot Nothing Then
                        'Create a new data object so that we can transfer the drag data.
                        Dim dataObject As New DataObject("NewRecentTopologyDevice", recentDevice)
                        DragDrop.DoDragDrop(listBoxItem, dataObject, DragDropEffects.Move)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub RecentDevicesLB_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
    End Sub

#End Region

    ''' <summary>
    ''' Handles the double click on the left side bar of the program. Expands or shrinks the side bar.
    ''' </summary>
    Private Sub GridSplitter_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        ' A width of 30 is the collapsed state. Double-clicking restores a 1:3 star split. Any
        ' other width collapses to 30.
        If MainContentLeftColumn.Width.Value = 30 Then
            MainContentLeftColumn.Width = New GridLength(1, GridUnitType.Star)
            MainContentRightColumn.Width = New GridLength(3, GridUnitType.Star)
        Else
            MainContentLeftColumn.Width = New GridLength(30)
        End If
    End Sub

#End Region

    Private Function GetActiveDataContext() As DataManagement
        ' The lab compiler always works on the custom data. Other views use the custom data only
        ' when the custom tree is the selected one.
        If ActiveComponent = ActiveComponentType.LabCompiler Then
            Return mCustomDM
        Else
            ' We are showing the standard view, so find out which tree is selected
            Dim lSelectedNode = DirectCast(SelectLabTree.SelectedItem, SearchableLabTreeViewModel)
            If lSelectedNode.DisplayName = CustomTreeName Then
                Return mCustomDM
            Else
                Return mStandardDM
            End If

        End If

    End Function

    Private Sub mAuthenticationTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mAuthenticationTimer.Elapsed
        'Perform the license check while NetSim is running.
        'This may trigger if the user is away for a long length of time or if their license changes.
        Application.Logger.Info("Performing routing activation check")
        ' Nothing happens while activation is still valid. The user state and the trees are
        ' rebuilt only once activation is lost.
        If Not mSystemManager.CheckActivation() Then
            ' The expiry state and the user are updated before notifying, so bindings read the new
            ' values.
            mIsActivationAlert = mSystemManager.ActivationManager.OfflineStatus = nsEngine.Activation.OfflineType.OfflineGraceExpired
            mUser = New User(mSystemManager.ActivationManager.GetUserEmail(), mSystemManager.ActivationManager.GetUserPwd(), mSystemManager.ProductVersion)
            NotifyPropertyChanged("IsUserAuthenticated")
            ' Rebuilding the trees removes content whose SKUs are no longer accessible.
            RefreshStandardTreeDataContext()
            Return
        End If

    End Sub

    Private Function ProductSkuListsEqual(ByVal pLeftList As List(Of String), ByVal pRightList As List(Of String)) As Boolean
        ' Lists of different length are never equal. Order is ignored, so {"A","B"} and {"B","A"}
        ' compare equal.
        If Not pLeftList.Count = pRightList.Count Then Return False

        Dim tmpCount As Integer = 0
        For Each tmpSku In pLeftList
            If pRightList.Contains(tmpSku) Then tmpCount += 1
        Next

        If tmpCount = pLeftList.Count Then
            Return True
        End If
        Return False
    End Function

End Class
