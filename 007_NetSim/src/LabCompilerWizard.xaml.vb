' A multi-step wizard window that collects a lab pack title, section and lab titles, a
' description, an XPS lab guide path and two network file paths. Back and Next move the selected
' index of the Screens control, and Next checks the current screen before advancing. On the last
' screen Next becomes Finish, which sets DialogResult to True, while Cancel closes without setting
' it, so a caller can tell the two apart before reading the read-only properties. Paths come
' either from browse dialogs or from dropping a single file with the matching extension onto each
' path text box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports Microsoft.Win32
Imports NetSim.Data

Public Class LabCompilerWizard

#Region "Handlers"

    ''' <summary>
    ''' Steps back one screen unless already on the first, and disables Back once the first screen
    ''' is reached.
    ''' </summary>
    Private Sub BackButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BackButton.Click
        If (Me.Screens.SelectedIndex <> 0) Then
            Me.Screens.SelectedIndex -= 1

            ' Stepping back always leaves the last screen, so a Finish label set by
            ' NextButton_Click reverts to Next.
            If Me.Screens.SelectedIndex <> Me.Screens.Items.Count - 1 Then
                Me.NextButton.Content = "Next >"
            End If
        End If

        ' Example: going back from index 1 lands on 0, so Back is disabled and stays so until Next
        ' advances again.
        If Me.Screens.SelectedIndex = 0 Then
            Me.BackButton.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Checks the current screen and advances, or closes with a True result when already on the
    ''' last screen; each Exit Sub leaves the index and button states as they were.
    ''' </summary>
    Private Sub NextButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles NextButton.Click
        If (Me.Screens.SelectedIndex <> Me.Screens.Items.Count - 1) Then

            ' Screens 0, 1 and 2 have required fields; any later screen advances without checks.
            Select Case Me.Screens.SelectedIndex
                Case 0
                    If String.IsNullOrEmpty(txtLabPackTitle.Text) Then
                        NetSimMessageBox.Show(Me, "A lab pack title is required.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                        Exit Sub
                    End If
                Case 1
                    If String.IsNullOrEmpty(txtSectionTitle.Text) Then
                        NetSimMessageBox.Show(Me, "A section title is required.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                        Exit Sub
                    End If

                    If String.IsNullOrEmpty(txtLabTitle.Text) Then
                        NetSimMessageBox.Show(Me, "A lab title is required.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                        Exit Sub
                    End If

                Case 2
                    If String.IsNullOrEmpty(txtLabGuide.Text) Then
                        NetSimMessageBox.Show(Me, "A lab guide is required.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                        Exit Sub
                    End If

                    If String.IsNullOrEmpty(txtCompletedTopology.Text) Then
                        NetSimMessageBox.Show(Me, "A completed network is required.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                        Exit Sub
                    End If

                    ' The completed network is fully loaded here only to confirm it can be read
                    ' and holds a network configuration; the loaded Sim is not kept.
                    Dim file As Sim

                    If Not Sim.FromFile(file, txtCompletedTopology.Text) Then
                        NetSimMessageBox.Show(Application.Current.MainWindow, "NetSim was unable to read the specified completed network file.", "Lab Compiler - Error", MessageBoxButton.OK, MessageBoxImage.Error)

                        Exit Sub
                    ElseIf file.Nwc Is Nothing Then
                        NetSimMessageBox.Show(Application.Current.MainWindow, "The given Selnero Network File (.bsn) does not contain a network configuration.", "Lab Compiler - Error", MessageBoxButton.OK, MessageBoxImage.Error)

                        Exit Sub
                    End If

            End Select

            Me.Screens.SelectedIndex += 1

            ' Example: with four screens, moving from index 2 to 3 relabels Next as Finish.
            If Me.Screens.SelectedIndex = Me.Screens.Items.Count - 1 Then
                Me.NextButton.Content = "Finish"
            End If

        Else
            ' Setting DialogResult on a window shown with ShowDialog makes ShowDialog return True.
            Me.DialogResult = True
            Me.Close()
        End If

        ' Reached after a successful advance, so Back is enabled whenever the wizard is past the
        ' first screen.
        If Me.Screens.SelectedIndex > 0 Then
            Me.BackButton.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' No DialogResult is set here, so ShowDialog returns False.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' These properties return the raw text box contents; LabDescription and LoadingTopologyPath
    ''' are not checked by any screen in NextButton_Click and may be empty.
    ''' </summary>
    Public ReadOnly Property LabPackTitle As String
        Get
            Return Me.txtLabPackTitle.Text
        End Get
    End Property

    Public ReadOnly Property SectionTitle As String
        Get
            Return Me.txtSectionTitle.Text
        End Get
    End Property

    Public ReadOnly Property LabTitle As String
        Get
            Return Me.txtLabTitle.Text
        End Get
    End Property

    Public ReadOnly Property LabDescription As String
        Get
            Return Me.txtDescription.Text
        End Get
    End Property

    Public ReadOnly Property LoadingTopologyPath As String
        Get
            Return Me.txtLoadingTopology.Text
        End Get
    End Property

    Public ReadOnly Property CompletedTopologyPath As String
        Get
            Return Me.txtCompletedTopology.Text
        End Get
    End Property

    Public ReadOnly Property LabGuidePath As String
        Get
            Return Me.txtLabGuide.Text
        End Get
    End Property

    ''' <summary>
    ''' ShowDialog returns a nullable Boolean that is True only when the user confirms a file;
    ''' cancelling leaves the existing text unchanged.
    ''' </summary>
    Private Sub btnLabDocumentBrowse_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnLabDocumentBrowse.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = "XPS Document (.xps)|*.xps"
        ofd.InitialDirectory = Common.MySavedTopologiesDirectory
        ofd.Multiselect = False

        If ofd.ShowDialog Then
            Me.txtLabGuide.Text = ofd.FileName
        End If
    End Sub

    ''' <summary>
    ''' Picks the completed network file that NextButton_Click later loads and checks on screen 2.
    ''' </summary>
    Private Sub btnLabBrowse_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnLabBrowse.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = "Network (.bsn)|*.bsn"
        ofd.InitialDirectory = Common.MySavedTopologiesDirectory
        ofd.Multiselect = False

        If ofd.ShowDialog Then
            Me.txtCompletedTopology.Text = ofd.FileName
        End If
    End Sub

    ''' <summary>
    ''' Picks the loading network file, which is taken as entered without being loaded.
    ''' </summary>
    Private Sub btnLoadingBrowse_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnLoadingBrowse.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = "Network (.bsn)|*.bsn"
        ofd.InitialDirectory = Common.MySavedTopologiesDirectory
        ofd.Multiselect = False

        If ofd.ShowDialog Then
            Me.txtLoadingTopology.Text = ofd.FileName
        End If
    End Sub

    ''' <summary>
    ''' Marking the preview event handled stops the text box's own drag handling from overriding the
    ''' effects set here.
    ''' </summary>
    Private Sub LabDocument_PreviewDragOver(sender As Object, e As System.Windows.DragEventArgs) Handles txtLabGuide.PreviewDragOver
        e.Effects = GetSingleFileDragEffects(e, ".xps")
        e.Handled = True
    End Sub

    Private Sub LabDocument_PreviewDrop(sender As Object, e As System.Windows.DragEventArgs) Handles txtLabGuide.PreviewDrop
        Dim path As String = GetSingleFileDrop(e, ".xps")

        ' An empty result means the drop did not match the single-file and extension check, so the
        ' current path is kept.
        If path <> "" Then
            txtLabGuide.Text = path
        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Same drag pattern as the lab guide, but accepting only .bsn files.
    ''' </summary>
    Private Sub LabxLoading_PreviewDragOver(sender As Object, e As System.Windows.DragEventArgs) Handles txtLoadingTopology.PreviewDragOver
        e.Effects = GetSingleFileDragEffects(e, ".bsn")
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only a qualifying .bsn drop replaces the loading network path.
    ''' </summary>
    Private Sub LabxLoading_PreviewDrop(sender As Object, e As System.Windows.DragEventArgs) Handles txtLoadingTopology.PreviewDrop
        Dim path As String = GetSingleFileDrop(e, ".bsn")

        If path <> "" Then
            txtLoadingTopology.Text = path
        End If

        e.Handled = True
    End Sub

    Private Sub LabxCompleted_PreviewDragOver(sender As Object, e As System.Windows.DragEventArgs) Handles txtCompletedTopology.PreviewDragOver
        e.Effects = GetSingleFileDragEffects(e, ".bsn")
        e.Handled = True
    End Sub

    ''' <summary>
    ''' A qualifying drop here sets the path that screen 2 validation will load.
    ''' </summary>
    Private Sub LabxCompleted_PreviewDrop(sender As Object, e As System.Windows.DragEventArgs) Handles txtCompletedTopology.PreviewDrop
        Dim path As String = GetSingleFileDrop(e, ".bsn")

        If path <> "" Then
            txtCompletedTopology.Text = path
        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Whatever link raised the event, the user manual is opened in an external XPS viewer with the
    ''' fixed value 31.
    ''' </summary>
    Private Sub Hyperlink_RequestNavigate(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs)
        Dim address As String = e.Uri.ToString

        Dim xpsv As New ExternalXpsViewer
        xpsv.Show("NetSim User Manual", Common.MyUserManualDirectory, 31)
    End Sub

#End Region

End Class
