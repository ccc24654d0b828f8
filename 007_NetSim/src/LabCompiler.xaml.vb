' A WPF control that edits one lab pack, section or lab at a time, then commits or discards the
' edit. Edit picks one of three group boxes, fills it from the target and, for a lab, records the
' original box texts. Save and Cancel use whichever group box is visible to know what is being
' edited, so Edit must run before either. Save checks the boxes, reads only the file paths that
' changed, and writes new files into DataContext; Cancel deletes an item that was only just
' created. The drag-drop and browse handlers only set path text, and the focus handlers select the
' name text when focus first arrives.
Imports System.Windows
Imports NetSim.Data

Public Partial Class LabCompiler
    Inherits System.Windows.Controls.UserControl

    Const STOREDFILEPREFIX As String = "database://"

    ''' <summary>
    ''' Raised with no arguments from LaunchWizardButton1_Click. The second wizard button is handed
    ''' out through LaunchWizardButton instead.
    ''' </summary>
    Public Event LaunchWizardClicked()
    ''' <summary>
    ''' Uses the same name as the framework's DataContext, so it hides it. Save and Cancel use it to
    ''' create, delete and persist items, so it must be set before they run.
    ''' </summary>
    Public Property DataContext As DataManagement

    Private Sub LaunchWizardButton1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        RaiseEvent LaunchWizardClicked()
    End Sub

    ''' <summary>
    ''' Returns the named element typed only as UIElement, so callers get the element but not its
    ''' button-specific members.
    ''' </summary>
    Public Shadows ReadOnly Property LaunchWizardButton() As System.Windows.UIElement
        Get
            Return LaunchWizardButton2
        End Get
    End Property

    Public ReadOnly Property NewItemButton() As System.Windows.UIElement
        Get
            Return NewLabPack
        End Get
    End Property

    Public ReadOnly Property EditItemButton() As System.Windows.UIElement
        Get
            Return EditButton
        End Get
    End Property

    ''' <summary>
    ''' Each New button's hover text replaces the shared description; NewButton_MouseLeave puts the
    ''' prompt back.
    ''' </summary>
    Private Sub NewLab_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles NewLab.MouseEnter
        Me.NewDescription.Text = "A lab combines a network topology, device configurations, and a lab guide into " _
        & "one instructional entity. You may optionally include a description for this lab, the exams that this lab " _
        & "covers, and a set of completed configurations for grading purposes. You must first select a section from the " _
        & "tree in which to add a new lab. Labs are importable and exportable."
    End Sub

    Private Sub NewSection_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles NewSection.MouseEnter
        Me.NewDescription.Text = "A section groups similar labs that belong to the same lab pack. You must first select a lab pack " _
        & "from the tree in which to add a new section. Lab pack sections are not importable or exportable."
    End Sub

    Private Sub NewLabPack_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles NewLabPack.MouseEnter
        Me.NewDescription.Text = "A lab pack is a grouping of sections of labs. Lab packs are importable and exportable."
    End Sub

    ''' <summary>
    ''' One handler serves all three New buttons, so leaving any of them restores the same prompt.
    ''' </summary>
    Private Sub NewButton_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles NewLabPack.MouseLeave, NewSection.MouseLeave, NewLab.MouseLeave
        Me.NewDescription.Text = "Hover cursor over each button for a description."
    End Sub

    ''' <summary>
    ''' Ask the Lab Creator pane to edit a Lab, LabPack or Section.
    ''' </summary>
    ''' <param name="pEditWhat">The type of item to edit. This must be "LabPack", "Section" or "Lab".</param>
    ''' <param name="pTarget">The item to edit. This must be a Lab, LabPack or Section.</param>
    ''' <param name="pIsNew">True to indicate this object was just created for the first time.</param>
    Public Sub Edit(ByVal pEditWhat As String, ByVal pTarget As Object, Optional ByVal pIsNew As Boolean = False)
        ' Editing replaces the getting-started panel with the Save and Cancel buttons. Save and
        ' Cancel reverse this.
        Me.GettingStartedPanel.Visibility = Windows.Visibility.Collapsed
        Me.SaveButton.Visibility = Windows.Visibility.Visible
        Me.CancelButton.Visibility = Windows.Visibility.Visible
        ' Read by Cancel, which deletes the target only when this is True.
        mIsNew = pIsNew
        ' Any pEditWhat other than "LabPack" or "Section" falls into the lab branch. pTarget is
        ' converted to the field's type on assignment, so a target of the wrong type throws an
        ' InvalidCastException here.
        If pEditWhat = "LabPack" Then
            mEditLabPackTarget = pTarget
            Me.LabPackGroupBox.Visibility = Windows.Visibility.Visible
            Me.LabPackName.Text = mEditLabPackTarget.Name
            Me.FocusLabPackName()
        ElseIf pEditWhat = "Section" Then
            mEditSectionTarget = pTarget
            Me.SectionGroupBox.Visibility = Windows.Visibility.Visible
            Me.LabSectionName.Text = mEditSectionTarget.Name
            Me.FocusSectionName()
        Else
            mEditLabTarget = pTarget
            Me.LabGroupBox.Visibility = Windows.Visibility.Visible
            Me.LabName.Text = mEditLabTarget.Name
            Me.FocusLabName()
            Me.LabDescription.Text = mEditLabTarget.Description
            ' Only whether stored configurations exist is shown, never their content. A lab with
            ' no CompletedNwc gets an empty box, and Save then rejects it until a file is chosen.
            If mEditLabTarget.CompletedNwc IsNot Nothing Then
                Me.LabxCompleted.Text = String.Format("{0}Completed.bsn", STOREDFILEPREFIX)
            Else
                Me.LabxCompleted.Text = ""
            End If
            If mEditLabTarget.LabText IsNot Nothing Then
                Me.LabDocument.Text = String.Format("{0}{1}.xps", STOREDFILEPREFIX, mEditLabTarget.LabText.Name)
            Else
                Me.LabDocument.Text = ""
            End If
            ' The loading box is filled only when LoadingNwc exists and has a non-empty name;
            ' otherwise it stays empty, which Save accepts.
            If Not mEditLabTarget.LoadingNwc Is Nothing AndAlso Not String.IsNullOrEmpty(mEditLabTarget.LoadingNwc.Name) Then
                Me.LabxLoading.Text = String.Format("{0}Loading.bsn", STOREDFILEPREFIX)
            Else
                Me.LabxLoading.Text = ""
            End If

            ' Record originals so we can tell if user makes changes
            mOrigName = Me.LabName.Text
            ' Only the lab branch records originals. For packs and sections, Save copies the name
            ' without comparing it.
            mOrigCompletedText = Me.LabxCompleted.Text
            mOrigDescription = Me.LabDescription.Text
            mOrigDocumentText = Me.LabDocument.Text
            mOrigLoadingText = Me.LabxLoading.Text
        End If
    End Sub

    ''' <summary>
    ''' Snapshots of the lab boxes taken at Edit time. Every change test in Save compares the
    ''' current box text against these.
    ''' </summary>
    Private mOrigDocumentText As String
    Private mOrigLoadingText As String
    Private mOrigCompletedText As String
    Private mOrigDescription As String
    Private mOrigName As String
    ''' <summary>
    ''' True when the target was created just before Edit, so abandoning the edit must remove it.
    ''' </summary>
    Private mIsNew As Boolean
    ''' <summary>
    ''' Only the target field for the current kind is set by Edit. The other two keep whatever an
    ''' earlier edit left in them.
    ''' </summary>
    Private mEditLabPackTarget As LabPack
    Private mEditSectionTarget As Section
    Private mEditLabTarget As Lab

    ''' <summary>
    ''' Get the unix timestamp for the given input date/time.
    ''' </summary>
    Private Function GetUnixTimestamp(ByVal pDate As DateTime) As Integer
        ' Subtracts the epoch converted to local time and takes the whole seconds. For example, a
        ' local time 90 seconds after that epoch returns 90. Converting TotalSeconds to Integer
        ' rounds and overflows once past Int32.MaxValue.
        Return (pDate - (New DateTime(1970, 1, 1, 0, 0, 0, 0).ToLocalTime())).TotalSeconds
    End Function

    Public Sub Cancel()
        ' Which group box is visible decides the kind. The Else branch treats anything else as a
        ' lab.
        If Me.LabPackGroupBox.Visibility = Windows.Visibility.Visible Then
            Me.LabPackGroupBox.Visibility = Windows.Visibility.Collapsed
            ' Edits stay in the text boxes until Save, so cancelling an existing item needs no
            ' rollback. Only a just-created item is removed.
            If mIsNew Then
                Me.DataContext.DeleteLabPack(mEditLabPackTarget)
            End If
        ElseIf Me.SectionGroupBox.Visibility = Windows.Visibility.Visible Then
            Me.SectionGroupBox.Visibility = Windows.Visibility.Collapsed
            If mIsNew Then
                Me.DataContext.DeleteSection(mEditSectionTarget)
            End If
        Else
            Me.LabGroupBox.Visibility = Windows.Visibility.Collapsed
            If mIsNew Then
                Me.DataContext.DeleteLab(mEditLabTarget)
            End If
        End If
        ' Persists after every cancel, including cases where nothing was deleted.
        Me.DataContext.Save()
        Me.SaveButton.Visibility = Windows.Visibility.Collapsed
        Me.CancelButton.Visibility = Windows.Visibility.Collapsed
        Me.GettingStartedPanel.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Returns False and leaves the editor open, with Save and Cancel still visible, when a check
    ''' fails. Returns True after hiding the editor.
    ''' </summary>
    Public Function Save() As Boolean
        If Me.LabPackGroupBox.Visibility = Windows.Visibility.Visible Then
            ' A pack or section needs only a non-empty name, which is copied straight to the
            ' target.
            If String.IsNullOrEmpty(Me.LabPackName.Text) Then
                NetSimMessageBox.Show(Application.Current.MainWindow, "A lab pack title is required.", _
                            "Lab Compiler", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If
            Me.LabPackGroupBox.Visibility = Windows.Visibility.Collapsed
            mEditLabPackTarget.Name = Me.LabPackName.Text
        ElseIf Me.SectionGroupBox.Visibility = Windows.Visibility.Visible Then
            If String.IsNullOrEmpty(Me.LabSectionName.Text) Then
                NetSimMessageBox.Show(Application.Current.MainWindow, "A lab section title is required.", _
                            "Lab Compiler", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If
            Me.SectionGroupBox.Visibility = Windows.Visibility.Collapsed
            mEditSectionTarget.Name = Me.LabSectionName.Text
        Else
            ' These three checks use box text, so an existing lab passes on its stored
            ' pseudo-paths without re-selecting files.
            If String.IsNullOrEmpty(Me.LabName.Text) Then
                NetSimMessageBox.Show(Application.Current.MainWindow, "A lab title is required.", _
                            "Lab Compiler", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If
            If String.IsNullOrEmpty(Me.LabDocument.Text) Then
                NetSimMessageBox.Show(Application.Current.MainWindow, "A lab document is required to compile a lab.", _
                            "Lab Compiler", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If
            If String.IsNullOrEmpty(Me.LabxCompleted.Text) Then
                NetSimMessageBox.Show(Application.Current.MainWindow, "A completed network is required to compile a lab.", _
                            "Lab Compiler", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If

            Dim vDocument As SimFile = Nothing
            ' Reads the document only when the path changed. ReturnNewFile returning Nothing is
            ' treated as a read failure.
            If Me.LabDocument.Text <> mOrigDocumentText Then
                vDocument = Common.ReturnNewFile(Me.LabDocument.Text, FileType.LabText)
                If vDocument Is Nothing Then
                    NetSimMessageBox.Show(Application.Current.MainWindow, "NetSim was unable to read the specified lab text file.", _
                                "Lab Compiler - Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
            End If

            Dim vCompleted As Sim = Nothing
            If Me.LabxCompleted.Text <> mOrigCompletedText Then
                ' FromFile reports success through its return value and supplies the Sim through
                ' vCompleted. A file that loads but has no network configuration is rejected as
                ' well.
                If Not Sim.FromFile(vCompleted, Me.LabxCompleted.Text) Then
                    NetSimMessageBox.Show(Application.Current.MainWindow, "NetSim was unable to read the specified completed network file.", _
                                "Lab Compiler - Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                Else
                    If vCompleted.Nwc Is Nothing Then
                        NetSimMessageBox.Show(Application.Current.MainWindow, "The given Selnero Network File (.bsn) does not contain a network configuration.", _
                                              "Lab Compiler - Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If
                End If
            End If

            Dim vLoading As Sim = Nothing
            ' The loading network is optional. Clearing the box counts as a change but reads
            ' nothing, so vLoading stays Nothing.
            If Me.LabxLoading.Text <> mOrigLoadingText Then
                If Not String.IsNullOrEmpty(Me.LabxLoading.Text) Then
                    If Not Sim.FromFile(vLoading, Me.LabxLoading.Text) Then
                        NetSimMessageBox.Show(Application.Current.MainWindow, "NetSim was unable to read the specified loading network file.", _
                                              "Lab Compiler - Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If
                End If
            End If

            'strip off full pathing from the topology file name of each sim
            If Not vCompleted Is Nothing Then
                ' For example, a topology named "C:\Labs\ring.top" is stored as "ring.top".
                vCompleted.Topology.Name = System.IO.Path.GetFileName(vCompleted.Topology.Name)
            End If
            If Not vLoading Is Nothing Then
                vLoading.Topology.Name = System.IO.Path.GetFileName(vLoading.Topology.Name)
            End If

            ' Runs only when a network box changed and a loading path is set. Each side falls back
            ' to the lab's stored Topology when that side was not re-read.
            If Me.LabxLoading.Text <> mOrigLoadingText OrElse Me.LabxCompleted.Text <> mOrigCompletedText Then
                '-- Error check -- when loading topology has been changed
                If Not String.IsNullOrEmpty(Me.LabxLoading.Text) Then
                    Dim vTopologyData() As Byte = If(vCompleted Is Nothing, mEditLabTarget.Topology.Data, vCompleted.Topology.Data)
                    Dim vLoadingData() As Byte = If(vLoading Is Nothing, mEditLabTarget.Topology.Data, vLoading.Topology.Data)
                    If Not Common.ByteArraysEqual(vTopologyData, vLoadingData) Then
                        ' A loading side with no data takes the completed topology, so it is
                        ' treated as equal.
                        If vLoadingData Is Nothing Then
                            vLoadingData = vTopologyData
                        End If
                        If Not Common.ByteArraysEqual(vTopologyData, vLoadingData) Then
                            ' This message is only a warning; Save does not return and goes on to
                            ' write the lab.
                            NetSimMessageBox.Show(Application.Current.MainWindow, "The Topology may not differ in the given Completed and Loading network file.", _
                                                  "Lab Compiler", MessageBoxButton.OK, MessageBoxImage.Warning)
                        End If
                    End If
                End If
            End If

            ' Every check is done; from here each changed box is written to the lab and Save
            ' cannot fail.
            Me.LabGroupBox.Visibility = Windows.Visibility.Collapsed
            If Me.LabName.Text <> mOrigName Then
                Me.mEditLabTarget.Name = Me.LabName.Text
            End If
            If Me.LabDescription.Text <> mOrigDescription Then
                Me.mEditLabTarget.Description = Me.LabDescription.Text
            End If
            If Me.LabDocument.Text <> mOrigDocumentText Then
                ' Wraps the newly read document as a file owned by this lab's ID and replaces the
                ' lab's LabText.
                Me.mEditLabTarget.LabText = Me.DataContext.GetNewFileForLab(Me.mEditLabTarget.ID, vDocument)
            End If

            If Me.LabxCompleted.Text <> mOrigCompletedText Then
                ' Only the completed file's topology becomes the lab's Topology; the loading
                ' file's topology is never stored.
                Me.mEditLabTarget.Topology = Me.DataContext.GetNewFileForLab(Me.mEditLabTarget.ID, vCompleted.Topology)

                If Not vCompleted.Nwc Is Nothing Then
                    Dim vCompletedNwc As LabFile = Me.DataContext.GetNewFileForLab(Me.mEditLabTarget.ID, vCompleted.Nwc)
                    ' The type tags keep completed and loading files apart, since both come from
                    ' the same GetNewFileForLab calls.
                    vCompletedNwc.Type = FileType.GradingNWC
                    ' Router configurations from the completed network are tagged GradingRTR and
                    ' passed with the NWC in a single call.
                    Dim vCompletedRouterConfigs As List(Of LabFile) = Me.DataContext.GetNewFileCollectionForLab(Me.mEditLabTarget.ID, vCompleted.Rtrs)
                    For Each vFile As LabFile In vCompletedRouterConfigs
                        vFile.Type = FileType.GradingRTR
                    Next
                    Me.mEditLabTarget.SetCompletedNetworkConfigurations(vCompletedNwc, vCompletedRouterConfigs)
                End If
            End If

            ' Writes loading configurations only for a changed, non-empty path. Clearing the box
            ' leaves the lab's existing loading configurations in place.
            If Me.LabxLoading.Text <> mOrigLoadingText AndAlso Not String.IsNullOrEmpty(Me.LabxLoading.Text) Then
                Dim vLoadingNwc As LabFile = Me.DataContext.GetNewFileForLab(Me.mEditLabTarget.ID, vLoading.Nwc)
                vLoadingNwc.Type = FileType.LoadingNWC
                Dim vLoadingRouterConfigs As List(Of LabFile) = Me.DataContext.GetNewFileCollectionForLab(Me.mEditLabTarget.ID, vLoading.Rtrs)
                For Each vFile As LabFile In vLoadingRouterConfigs
                    vFile.Type = FileType.LoadingRTR
                Next
                Me.mEditLabTarget.SetLoadingNetworkConfigurations(vLoadingNwc, vLoadingRouterConfigs)
            End If
        End If
        ' Restores the getting-started view for every kind that saves successfully.
        Me.SaveButton.Visibility = Windows.Visibility.Collapsed
        Me.CancelButton.Visibility = Windows.Visibility.Collapsed
        Me.GettingStartedPanel.Visibility = Windows.Visibility.Visible
        Return True
    End Function


#Region " Focus handling "

    ' Are we allowed to focus on this control automatically?
    ' Tweaked to allow for initial focus.
    Dim mAutoFocus As Boolean

    ''' <summary>
    ''' Selects all text only on the first focus after a Focus method. The flag is then cleared, so
    ''' later clicks place the caret normally.
    ''' </summary>
    Private Sub LabName_GotKeyboardFocus(ByVal sender As Object, ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles LabPackName.GotKeyboardFocus, LabName.GotKeyboardFocus, LabSectionName.GotKeyboardFocus
        If mAutoFocus Then
            Dim vTextBox As System.Windows.Controls.TextBox = TryCast(sender, System.Windows.Controls.TextBox)
            If vTextBox IsNot Nothing Then
                vTextBox.SelectAll()
                e.Handled = True
            End If
            mAutoFocus = False
        End If
    End Sub
    ''' <summary>
    ''' Called by the Lab Creator pane to force this control to focus on the Lab Name text box.
    ''' </summary>
    Public Sub FocusLabName()
        mAutoFocus = True
        Me.LabName.Focus()
    End Sub
    ''' <summary>
    ''' Called by the Lab Creator pane to force this control to focus on the Lab Pack Name text box.
    ''' </summary>
    Public Sub FocusLabPackName()
        ' The control itself is focused before the pack name box; the other two Focus methods skip
        ' this step.
        Me.Focus()
        mAutoFocus = True
        Me.LabPackName.Focus()
    End Sub
    ''' <summary>
    ''' Called by the Lab Creator pane to force this control to focus on the Section Name text box.
    ''' </summary>
    Public Sub FocusSectionName()
        mAutoFocus = True
        Me.LabSectionName.Focus()
    End Sub
    ''' <summary>
    ''' Each name box focuses itself and selects all its text when loaded, whatever mAutoFocus
    ''' holds.
    ''' </summary>
    Private Sub LabPackName_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LabPackName.Loaded, LabSectionName.Loaded, LabName.Loaded
        Dim vTextBox As System.Windows.Controls.TextBox = TryCast(sender, System.Windows.Controls.TextBox)
        If vTextBox IsNot Nothing Then
            vTextBox.Focus()
            vTextBox.SelectAll()
        End If
    End Sub

#End Region

#Region " Drag-drop handling "

    Private Sub LabDocument_PreviewDragOver(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles LabDocument.PreviewDragOver
        ' Marking the preview drag events handled keeps the TextBox's own text drag-and-drop from
        ' taking over. The effects allow only a single file with the given extension.
        e.Effects = Common.GetSingleFileDragEffects(e, ".xps")
        e.Handled = True
    End Sub

    Private Sub LabDocument_PreviewDrop(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles LabDocument.PreviewDrop
        ' An empty result means the drop was refused, and the box keeps its text.
        Dim vName As String = Common.GetSingleFileDrop(e, ".xps")
        If vName <> "" Then
            Me.LabDocument.Text = vName
        End If
        e.Handled = True
    End Sub

    Private Sub LabxLoading_PreviewDragOver(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles LabxLoading.PreviewDragOver
        ' Both network boxes accept only single .bsn files, like the document box does for .xps.
        e.Effects = Common.GetSingleFileDragEffects(e, ".bsn")
        e.Handled = True
    End Sub

    Private Sub LabxLoading_PreviewDrop(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles LabxLoading.PreviewDrop
        ' A dropped path becomes box text that differs from the recorded original, so Save will
        ' read it.
        Dim vName As String = Common.GetSingleFileDrop(e, ".bsn")
        If vName <> "" Then
            Me.LabxLoading.Text = vName
        End If
        e.Handled = True
    End Sub

    Private Sub LabxCompleted_PreviewDragOver(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles LabxCompleted.PreviewDragOver
        e.Effects = Common.GetSingleFileDragEffects(e, ".bsn")
        e.Handled = True
    End Sub

    Private Sub LabxCompleted_PreviewDrop(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs) Handles LabxCompleted.PreviewDrop
        ' Dropping a new completed network here makes Save replace the lab's topology and grading
        ' files.
        Dim vName As String = Common.GetSingleFileDrop(e, ".bsn")
        If vName <> "" Then
            Me.LabxCompleted.Text = vName
        End If
        e.Handled = True
    End Sub

#End Region

#Region " File browse handling "

    Private Sub LabDocumentBrowse_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LabDocumentBrowse.Click
        ' Uses the Windows Forms open dialog starting in the saved topologies directory.
        ' Cancelling the dialog leaves the box unchanged.
        Dim vDialog As New Forms.OpenFileDialog
        vDialog.InitialDirectory = Common.MySavedTopologiesDirectory
        vDialog.Filter = "XPS Document (*.xps)|*.xps"
        vDialog.Multiselect = False
        If vDialog.ShowDialog() = Forms.DialogResult.OK Then
            Me.LabDocument.Text = vDialog.FileName
        End If
    End Sub

    Private Sub LabxCompletedBrowse_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LabxCompletedBrowse.Click
        ' Setting a chosen path makes Save read it as a completed network.
        Dim vDialog As New Forms.OpenFileDialog
        vDialog.InitialDirectory = Common.MySavedTopologiesDirectory
        vDialog.Filter = "Network (*.bsn)|*.bsn"
        vDialog.Multiselect = False
        If vDialog.ShowDialog() = Forms.DialogResult.OK Then
            Me.LabxCompleted.Text = vDialog.FileName
        End If
    End Sub

    Private Sub LabxLoadingBrowse_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LabxLoadingBrowse.Click
        ' Setting a chosen path makes Save read it as a loading network and compare its topology.
        Dim vDialog As New Forms.OpenFileDialog
        vDialog.InitialDirectory = Common.MySavedTopologiesDirectory
        vDialog.Filter = "Network (*.bsn)|*.bsn"
        vDialog.Multiselect = False
        If vDialog.ShowDialog() = Forms.DialogResult.OK Then
            Me.LabxLoading.Text = vDialog.FileName
        End If
    End Sub

#End Region

#Region " Default-button handling "

    ''' <summary>
    ''' Enter in the pack or section name box runs SaveButton's command; the lab name box is not
    ''' wired here. SaveButton must have a Command set for this to work.
    ''' </summary>
    Private Sub Name_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles LabPackName.KeyDown, LabSectionName.KeyDown
        If e.Key = Input.Key.Enter Then
            ' Pressing name textbox default-presses Save
            SaveButton.Command.Execute(Nothing)
        End If
    End Sub

#End Region

End Class
