' Runs a modal preferences window that copies the stored user settings into its controls, lets the
' user edit them with live previews, and writes them back only when OK is pressed. The constructor
' fills the font lists, calls LoadSettings to read from the shared default settings object, then
' renders two grading previews built from fixed sample configurations. Property setters for the
' console and grade options keep a backing field and restyle the sample text or color swatches at
' once. SaveSettings reads those properties and the controls back into the settings object before
' btnOk_Click persists it. A tree of page names and a tab control are kept in step through
' SetSelectedSettingsPageByName, which both ShowDialog overloads and tree selection use.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports Updates.Core
Imports System.Text
Imports System.Windows.Shapes
Imports WinForms = System.Windows.Forms

Partial Public Class Preferences

    ''' <summary>
    ''' Backing store for the console options; SaveSettings reads them through the properties below,
    ''' whose setters are their only writers.
    ''' </summary>
    Private mConsoleForecolor As Color
    Private mConsoleBackcolor As Color
    Private mConsoleFont As FontFamily
    Private mConsoleFontSize As Integer
    Private mConsoleFontWeight As FontWeight

    ''' <summary>
    ''' The previews read these fields directly, and the rectangle handlers pass them ByRef to the
    ''' color picker before reassigning them through the properties to repaint the swatches.
    ''' </summary>
    Private mGradeExtraColor As Color
    Private mGradeMissingColor As Color

    ''' <summary>
    ''' Set in LoadSettings to the shared default settings instance. Nothing in this window writes
    ''' to it except SaveSettings, so closing without OK leaves it unchanged.
    ''' </summary>
    Private mUserSettings As Settings

    Public ReadOnly Property UserSettings() As Settings
        Get
            Return Me.mUserSettings
        End Get
    End Property

    ''' <summary>
    ''' Each setter stores the value and restyles the sample console text at once, giving a live
    ''' preview without touching the stored settings.
    ''' </summary>
    Public Property ConsoleForeColor() As Color
        Get
            Return Me.mConsoleForecolor
        End Get
        Set(ByVal value As Color)
            Me.mConsoleForecolor = value
            Me.txtSample.Foreground = New SolidColorBrush(value)
        End Set
    End Property

    Public Property ConsoleBackColor() As Color
        Get
            Return Me.mConsoleBackcolor
        End Get
        Set(ByVal value As Color)
            Me.mConsoleBackcolor = value
            Me.txtSample.Background = New SolidColorBrush(value)
        End Set
    End Property

    ''' <summary>
    ''' Setting SelectedItem raises the combo's SelectionChanged, whose handler calls this setter
    ''' again; it settles because selecting the already selected item raises no further change.
    ''' </summary>
    Public Property ConsoleFont() As FontFamily
        Get
            Return Me.mConsoleFont
        End Get
        Set(ByVal value As FontFamily)
            Me.mConsoleFont = value
            Me.cbConsoleFont.SelectedItem = value
            Me.txtSample.FontFamily = value
        End Set
    End Property

    Public Property ConsoleFontSize() As Integer
        Get
            Return Me.mConsoleFontSize
        End Get
        Set(ByVal value As Integer)
            Me.mConsoleFontSize = value
            Me.cbConsoleFontSize.SelectedItem = value
            Me.txtSample.FontSize = value
        End Set
    End Property

    Public Property ConsoleFontWeight() As FontWeight
        Get
            Return Me.mConsoleFontWeight
        End Get
        Set(ByVal value As FontWeight)
            Me.mConsoleFontWeight = value
            Me.cbConsoleFontWeight.SelectedItem = value
            Me.txtSample.FontWeight = value
        End Set
    End Property

    ''' <summary>
    ''' Only the swatch is repainted here; callers that change this color also call LoadSampleGrade
    ''' and LoadSampleSplitGrade to rebuild the previews.
    ''' </summary>
    Public Property GradeMissingColor() As Color
        Get
            Return Me.mGradeMissingColor
        End Get
        Set(ByVal value As Color)
            Me.mGradeMissingColor = value
            MissingRect.Fill = New SolidColorBrush(value)
        End Set
    End Property

    Public Property GradeExtraColor() As Color
        Get
            Return Me.mGradeExtraColor
        End Get
        Set(ByVal value As Color)
            Me.mGradeExtraColor = value
            ExtraRect.Fill = New SolidColorBrush(value)
        End Set
    End Property

    ''' <summary>
    ''' Relies on the constructor having already filled the font combos, since assigning
    ''' SelectedItem can only select a value present in their item lists.
    ''' </summary>
    Public Sub LoadSettings()
        Me.mUserSettings = Settings.Default

        ' Load user settings here
        ' Console tab settings
        Me.ConsoleFont = Me.mUserSettings.ConsoleFont
        Me.ConsoleForeColor = Me.mUserSettings.ConsoleForecolor
        Me.ConsoleBackColor = Me.mUserSettings.ConsoleBackcolor
        Me.ConsoleFontSize = Me.mUserSettings.ConsoleFontSize
        Me.ConsoleFontWeight = Me.mUserSettings.ConsoleFontWeight
        Me.UseFixedWidthFonts.IsChecked = Me.mUserSettings.FixedWidthFonts

        'grader settings
        Me.GradeMissingColor = Me.mUserSettings.GradeMissingColor
        Me.GradeExtraColor = Me.mUserSettings.GradeExtraColor
        Me.GradeShowOnlyMissing.IsChecked = Me.mUserSettings.GradeShowOnlyMissing
        Me.GradeHighlightExtra.IsChecked = Me.mUserSettings.GradeHighlightExtra
        Me.GradeHighlightMissing.IsChecked = Me.mUserSettings.GradeHighlightMissing
        ' The stored viewer kind maps to index 0 for the unified pane and 1 for anything else, the
        ' reverse of the mapping in SaveSettings.
        If Me.mUserSettings.GradeResultsViewer = LabResultsParameters.ResultsViewerEnum.UnifiedPane Then
            Me.LabResultsViewerType.SelectedIndex = 0
        Else
            Me.LabResultsViewerType.SelectedIndex = 1
        End If
        ' Called directly because the SelectionChanged handler is attached only after LoadSettings
        ' in the constructor, so the index change above does not update the visible options by
        ' itself.
        Me.ToggleLabResultsView()

        ' User Experience tab settings
        Me.AutoCollapseTree.IsChecked = Me.mUserSettings.AutoCollapseTree
        Me.AutoCollapseNavigation.IsChecked = Me.mUserSettings.AutoCollapseNavigation
        Me.AutoHideMenu.IsChecked = Me.mUserSettings.AutoHideMenu
        Me.HideStatusBar.IsChecked = Me.mUserSettings.HideStatusBar
        Me.HideToolbar.IsChecked = Me.mUserSettings.HideToolbar
        Me.LoadNewsFeed.IsChecked = Me.mUserSettings.LoadNewsFeed
        Me.CheckForUpdates.IsChecked = Me.mUserSettings.CheckForUpdates

        ' Startup setting
        Me.DefaultUserDocumentPath.Text = Me.mUserSettings.LabFilePath

        ' Dialogs tab settings
        Me.AutoCloseProgress.IsChecked = Me.mUserSettings.AutoCloseProgress
        Me.AutoLoadExternalViewer.IsChecked = Me.mUserSettings.AutoLoadExternalViewer
        Me.AutoOpenConsoles.IsChecked = Me.mUserSettings.AutoOpenConsoles

        'Privacy Settings
        'Data Caching enabled
        Me.DataCachingEnabled.IsChecked = Me.mUserSettings.DataCachingEnabled
        ' The stored flags are negatives, so they are inverted for display: DontConfirmClose =
        ' False shows ConfirmClose as checked. SaveSettings inverts them back.
        Me.ConfirmClose.IsChecked = Not (Me.mUserSettings.DontConfirmClose)
        Me.NotifySavePath.IsChecked = Not (Me.mUserSettings.DontNotifyLabSavePath)
        Me.RememberRestoreLab.IsChecked = Me.mUserSettings.RememberRestoreLabDecision

        ' Proxy settings
        Me.UserSolutionsEnabled.IsChecked = Me.mUserSettings.UserSolutionsEnabled
        ' Only the exact strings "Auto" and "Manual" select indices 1 and 2; "Direct" or any other
        ' stored value falls to index 0.
        If Me.mUserSettings.ProxyConnection = "Auto" Then
            Me.comProxySettings.SelectedIndex = 1
        ElseIf Me.mUserSettings.ProxyConnection = "Manual" Then
            Me.comProxySettings.SelectedIndex = 2
        Else
            Me.comProxySettings.SelectedIndex = 0
        End If

        Me.txtAddress.Text = Me.mUserSettings.ProxyAddress.ToLower.Replace("http://", "")
        Me.txtDomain.Text = Me.mUserSettings.ProxyDomain
        Me.txtPassword.Text = Me.mUserSettings.ProxyPassword
        Me.txtPort.Text = Me.mUserSettings.ProxyPort
        Me.txtUsername.Text = Me.mUserSettings.ProxyUsername

        ' Load LabsToShow settings.
        Common.SelectStringItem(Me.LabsToShow, Me.mUserSettings.RecentLabsToShow)

        ' Both combos are selected by matching stored text, and SaveSettings stores the selected
        ' ComboBoxItem's Content as text, so the values round-trip as the item captions.
        Common.SelectStringItem(Me.StartupScreen, Me.mUserSettings.StartupView)
    End Sub

    ''' <summary>
    ''' Copies controls and properties into the settings object in memory only; persisting is left
    ''' to the caller, as btnOk_Click does with Save.
    ''' </summary>
    Public Sub SaveSettings()
        Me.mUserSettings.ConsoleFont = Me.ConsoleFont
        Me.mUserSettings.ConsoleForecolor = Me.ConsoleForeColor
        Me.mUserSettings.ConsoleBackcolor = Me.ConsoleBackColor
        Me.mUserSettings.ConsoleFontSize = Me.ConsoleFontSize
        Me.mUserSettings.ConsoleFontWeight = Me.ConsoleFontWeight
        Me.mUserSettings.FixedWidthFonts = Me.UseFixedWidthFonts.IsChecked

        'grader settings

        Me.mUserSettings.GradeMissingColor = Me.GradeMissingColor
        Me.mUserSettings.GradeExtraColor = Me.GradeExtraColor

        Me.mUserSettings.GradeShowOnlyMissing = Me.GradeShowOnlyMissing.IsChecked
        Me.mUserSettings.GradeHighlightExtra = Me.GradeHighlightExtra.IsChecked
        Me.mUserSettings.GradeHighlightMissing = Me.GradeHighlightMissing.IsChecked
        ' Index 0 stores the unified pane and any other index the split pane, the inverse of
        ' LoadSettings.
        If Me.LabResultsViewerType.SelectedIndex = 0 Then
            Me.mUserSettings.GradeResultsViewer = LabResultsParameters.ResultsViewerEnum.UnifiedPane
        Else
            Me.mUserSettings.GradeResultsViewer = LabResultsParameters.ResultsViewerEnum.SplitPane
        End If

        Me.mUserSettings.AutoCollapseTree = Me.AutoCollapseTree.IsChecked
        Me.mUserSettings.AutoCollapseNavigation = Me.AutoCollapseNavigation.IsChecked
        Me.mUserSettings.AutoHideMenu = Me.AutoHideMenu.IsChecked
        Me.mUserSettings.HideStatusBar = Me.HideStatusBar.IsChecked
        Me.mUserSettings.HideToolbar = Me.HideToolbar.IsChecked
        Me.mUserSettings.LoadNewsFeed = Me.LoadNewsFeed.IsChecked
        Me.mUserSettings.CheckForUpdates = Me.CheckForUpdates.IsChecked

        ' A path that does not name an existing folder is ignored, so the previously stored
        ' LabFilePath is kept and no message is shown.
        If Directory.Exists(Me.DefaultUserDocumentPath.Text) Then
            Me.mUserSettings.LabFilePath = Me.DefaultUserDocumentPath.Text
        End If

        Me.mUserSettings.AutoCloseProgress = Me.AutoCloseProgress.IsChecked
        Me.mUserSettings.AutoLoadExternalViewer = Me.AutoLoadExternalViewer.IsChecked
        Me.mUserSettings.AutoOpenConsoles = Me.AutoOpenConsoles.IsChecked

        'Privacy Settings
        'Data Caching
        Me.mUserSettings.DontConfirmClose = Not Me.ConfirmClose.IsChecked
        Me.mUserSettings.DontNotifyLabSavePath = Not Me.NotifySavePath.IsChecked
        Me.mUserSettings.RememberRestoreLabDecision = Me.RememberRestoreLab.IsChecked
        Me.mUserSettings.DataCachingEnabled = Me.DataCachingEnabled.IsChecked

        ' Proxy settings
        Me.mUserSettings.UserSolutionsEnabled = Me.UserSolutionsEnabled.IsChecked
        ' Indices 1 and 2 store "Auto" and "Manual"; index 0 and any other index store "Direct",
        ' which LoadSettings maps back to 0.
        If Me.comProxySettings.SelectedIndex = 1 Then
            Me.mUserSettings.ProxyConnection = "Auto"
        ElseIf Me.comProxySettings.SelectedIndex = 2 Then
            Me.mUserSettings.ProxyConnection = "Manual"
        Else
            Me.mUserSettings.ProxyConnection = "Direct"
        End If

        If Not Me.txtAddress.Text.StartsWith("http://") Then
            Me.mUserSettings.ProxyAddress = "http://" + Me.txtAddress.Text
        Else
            Me.mUserSettings.ProxyAddress = Me.txtAddress.Text
        End If

        Me.mUserSettings.ProxyDomain = Me.txtDomain.Text
        Me.mUserSettings.ProxyPassword = Me.txtPassword.Text
        Me.mUserSettings.ProxyPort = Me.txtPort.Text
        Me.mUserSettings.ProxyUsername = Me.txtUsername.Text
        ' SelectedValue is cast to ComboBoxItem, so each combo is expected to hold ComboBoxItem
        ' entries with one of them selected; the item's Content text is what gets stored.
        Me.mUserSettings.RecentLabsToShow = CType(Me.LabsToShow.SelectedValue, ComboBoxItem).Content.ToString()
        Me.mUserSettings.StartupView = CType(Me.StartupScreen.SelectedValue, ComboBoxItem).Content.ToString()

    End Sub

    ''' <summary>
    ''' Overloads hides the base ShowDialog, so this version returns no dialog result; the OK button
    ''' saves the settings itself. With no page named, the Console page opens.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        Me.SetSelectedSettingsPageByName("Console")
        MyBase.ShowDialog()
    End Sub

    Public Overloads Sub ShowDialog(ByVal pSettingsWindow As String)
        Me.SetSelectedSettingsPageByName(pSettingsWindow)
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Tree items are matched by their element Name, not their header, and that name goes to the
    ''' same page selector the ShowDialog overloads use.
    ''' </summary>
    Private Sub TreeView_SelectedItemChanged(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Object))
        Dim treeView As TreeView = CType(sender, TreeView)
        Dim selectedItem As TreeViewItem = CType(treeView.SelectedItem, TreeViewItem)

        Me.SetSelectedSettingsPageByName(selectedItem.Name)
    End Sub

    ''' <summary>
    ''' Maps a page name to a tab index, then finds and focuses the matching tree item. Several
    ''' names share a tab, such as Console and Appearance at 0 and UserExperience and Startup at 2.
    ''' An unknown name leaves the current tab unchanged.
    ''' </summary>
    Private Sub SetSelectedSettingsPageByName(ByVal pPage As String)
        Select Case pPage
            Case "Console"
                Me.SettingsTabControl.SelectedIndex = 0
            Case "Appearance"
                Me.SettingsTabControl.SelectedIndex = 0
            Case "LabGrader"
                Me.SettingsTabControl.SelectedIndex = 1
            Case "UserExperience"
                Me.SettingsTabControl.SelectedIndex = 2
            Case "Startup"
                Me.SettingsTabControl.SelectedIndex = 2
            Case "General"
                Me.SettingsTabControl.SelectedIndex = 3
            Case "Dialogs"
                Me.SettingsTabControl.SelectedIndex = 4
            Case "ProxySettings"
                Me.SettingsTabControl.SelectedIndex = 5
            Case "PrivacySettings"
                Me.SettingsTabControl.SelectedIndex = 6
            Case "Restore"
                Me.SettingsTabControl.SelectedIndex = 7
            Case Else
        End Select

        ' Any exception in the search, such as a child that is not a TreeViewItem failing the
        ' cast, is swallowed, and the tab chosen above stays selected.
        Try

            ' Breadth-first search: the list acts as a queue seeded with the top-level items, and
            ' each non-matching item has its children appended before it is removed from the
            ' front. Headers are compared with spaces removed, so "Proxy Settings" matches
            ' "ProxySettings".
            Dim items As New List(Of TreeViewItem)
            For Each item As TreeViewItem In Me.SettingsTree.Items
                items.Add(item)
            Next
            While items.Count > 0
                Dim item As TreeViewItem = items(0)
                If Replace(CStr(item.Header), " ", "") = pPage Then
                    item.Focus()
                    Exit While
                Else
                    If item.Items.Count > 0 Then
                        For Each childItem As TreeViewItem In item.Items
                            items.Add(childItem)
                        Next
                    End If
                    items.RemoveAt(0)
                End If
            End While
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Closing without SaveSettings discards every edit, because controls and properties are copied
    ''' to the settings object only on OK.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, _
                             ByVal e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, _
                             ByVal e As System.Windows.RoutedEventArgs) Handles btnOk.Click
        ' SaveSettings must run before Save, which persists whatever the settings object holds at
        ' that moment.
        Me.SaveSettings()
        Me.mUserSettings.Save()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Order matters. The font, size and weight lists are filled before LoadSettings so the stored
    ''' values can be selected, and LoadSettings runs before the sample grades so they use the
    ''' loaded colors and check states. The first font list follows the stored fixed-width flag.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Load the comboBox with the available fonts
        If Common.MyUserSettings.FixedWidthFonts Then
            Me.cbConsoleFont.ItemsSource = Common.UsableFixedWidthFonts()
        Else
            Me.cbConsoleFont.ItemsSource = Common.UsableFonts()
        End If
        Me.cbConsoleFontSize.ItemsSource = Common.UsableFontSizes()
        Me.cbConsoleFontWeight.ItemsSource = Common.UsableFontWeights()
        Me.txtSample.Text = GetSampleConsoleText()
        Me.LoadSettings()
        Me.LoadSampleGrade()
        Me.LoadSampleSplitGrade()
        ' Attached last so the index set during LoadSettings does not fire it; later changes
        ' switch the preview panes.
        AddHandler LabResultsViewerType.SelectionChanged, AddressOf LabResultsViewerType_SelectionChanged
    End Sub


#Region " Preferences.View "

#Region " Handlers "

    Private Sub cbConsoleFont_SelectionChanged(ByVal sender As Object, _
                                                ByVal e As SelectionChangedEventArgs) Handles cbConsoleFont.SelectionChanged
        ' An empty selection, which can follow replacing ItemsSource in the fixed-width check box
        ' handlers, is answered by selecting Courier New rather than leaving the font unset.
        If Not Me.cbConsoleFont.SelectedItem Is Nothing Then
            Me.ConsoleFont = CType(Me.cbConsoleFont.SelectedItem, FontFamily)
        Else
            Me.cbConsoleFont.SelectedItem = New FontFamily("Courier New")
        End If
    End Sub

    Private Sub cbConsoleFontSize_SelectionChanged(ByVal sender As Object, _
                                                   ByVal e As SelectionChangedEventArgs) Handles cbConsoleFontSize.SelectionChanged
        Me.ConsoleFontSize = Me.cbConsoleFontSize.SelectedItem
    End Sub

    Private Sub cbConsoleFontWeight_SelectionChanged(ByVal sender As Object, _
                                                   ByVal e As SelectionChangedEventArgs) Handles cbConsoleFontWeight.SelectionChanged
        Me.ConsoleFontWeight = Me.cbConsoleFontWeight.SelectedItem
    End Sub


    ''' <summary>
    ''' The property is passed ByRef, so Visual Basic copies the picked color back through the
    ''' setter after the call, which repaints the sample; a cancelled dialog writes back the
    ''' unchanged color.
    ''' </summary>
    Private Sub btnForeColor_Click(ByVal sender As System.Object, _
                             ByVal e As System.Windows.RoutedEventArgs) Handles btnForeColor.Click
        Me.OpenColorPickerForColor(Me.ConsoleForeColor)
    End Sub

    Private Sub btnBackColor_Click(ByVal sender As System.Object, _
                             ByVal e As System.Windows.RoutedEventArgs) Handles btnBackColor.Click
        Me.OpenColorPickerForColor(Me.ConsoleBackColor)
    End Sub

    ''' <summary>
    ''' Index 0 is the unified view. Its highlight and filter options affect only the HTML preview,
    ''' so they are shown with it and collapsed when the split panel, which uses only the two
    ''' colors, is chosen.
    ''' </summary>
    Private Sub ToggleLabResultsView()
        If Me.LabResultsViewerType.SelectedIndex = 0 Then
            Me.GradeHighlightExtra.Visibility = System.Windows.Visibility.Visible
            Me.GradeHighlightMissing.Visibility = System.Windows.Visibility.Visible
            Me.GradeShowOnlyMissing.Visibility = System.Windows.Visibility.Visible
            Me.SplitGradeSamplePanel.Visibility = System.Windows.Visibility.Collapsed
            Me.wbGradeSample.Visibility = System.Windows.Visibility.Visible
        Else
            Me.GradeHighlightExtra.Visibility = System.Windows.Visibility.Collapsed
            Me.GradeHighlightMissing.Visibility = System.Windows.Visibility.Collapsed
            Me.GradeShowOnlyMissing.Visibility = System.Windows.Visibility.Collapsed
            Me.wbGradeSample.Visibility = System.Windows.Visibility.Collapsed
            Me.SplitGradeSamplePanel.Visibility = System.Windows.Visibility.Visible
        End If
    End Sub
    Private Sub LabResultsViewerType_SelectionChanged(ByVal sender As Object, _
                                                ByVal e As SelectionChangedEventArgs)
        ToggleLabResultsView()
    End Sub


    ''' <summary>
    ''' Converts between the WPF and System.Drawing color types around a Windows Forms color dialog.
    ''' pColor is assigned only when the user presses OK, so cancelling leaves the caller's variable
    ''' as it was.
    ''' </summary>
    Private Sub OpenColorPickerForColor(ByRef pColor As Color)
        Dim dlg As New WinForms.ColorDialog
        dlg.ShowHelp = True
        dlg.Color = Common.ToSystemDrawingColor(pColor)

        If dlg.ShowDialog() = WinForms.DialogResult.OK Then
            pColor = Common.ToMediaColor(dlg.Color)
        End If
    End Sub

    ''' <summary>
    ''' The IsLoaded guard skips rebuilds while the constructor and LoadSettings set these check
    ''' boxes before the window has loaded; afterwards each toggle re-renders the HTML preview.
    ''' </summary>
    Private Sub GradeOptionChanged(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.RoutedEventArgs) _
                                    Handles GradeShowOnlyMissing.Unchecked, GradeShowOnlyMissing.Checked, _
                                            GradeHighlightMissing.Unchecked, GradeHighlightMissing.Checked, _
                                            GradeHighlightExtra.Unchecked, GradeHighlightExtra.Checked
        If (Me.IsLoaded) Then
            Me.LoadSampleGrade()
        End If
    End Sub

    Private mSampleSubject As List(Of String())
    ''' <summary>
    ''' Built once and cached. The single configuration is wrapped as a one-element list of line
    ''' arrays, matching the List(Of String()) that Grade accepts.
    ''' </summary>
    Private Function GetSampleSubject() As List(Of String())
        If (Me.mSampleSubject Is Nothing) Then
            Dim list As New List(Of String)
            list.Add("hostname Router1")
            list.Add("!")
            list.Add("interface FastEthernet0/0")
            list.Add(" description This command wasn't necessary")
            list.Add(" ip address 192.168.1.1 255.255.255.0")
            list.Add("!")
            list.Add("line con 0")
            list.Add("line aux 0")
            list.Add("line vty 0 4")
            list.Add("!")
            list.Add("end")

            Me.mSampleSubject = New List(Of String())
            Me.mSampleSubject.Add(list.ToArray())
        End If
        Return mSampleSubject
    End Function

    Private mSampleSolution As List(Of String())
    ''' <summary>
    ''' The solution lacks the subject's description line and has login and password lines under
    ''' line con 0, so the preview has both extra and missing lines to color.
    ''' </summary>
    Private Function GetSampleSolutions() As List(Of String())
        If (Me.mSampleSolution Is Nothing) Then
            Dim list As New List(Of String)
            list.Add("hostname Router1")
            list.Add("!")
            list.Add("interface FastEthernet0/0")
            list.Add(" ip address 192.168.1.1 255.255.255.0")
            list.Add("!")
            list.Add("line con 0")
            list.Add(" login")
            list.Add(" password admin")
            list.Add("line aux 0")
            list.Add("line vty 0 4")
            list.Add("!")
            list.Add("end")

            Me.mSampleSolution = New List(Of String())
            Me.mSampleSolution.Add(list.ToArray())
        End If
        Return mSampleSolution
    End Function

    ''' <summary>
    ''' Grades afresh and builds a new split viewer on each call so the current grade colors take
    ''' effect; only the first result file is displayed.
    ''' </summary>
    Private Sub LoadSampleSplitGrade()

        Dim solution As List(Of String()) = Me.GetSampleSolutions()
        Dim subject As List(Of String()) = Me.GetSampleSubject()

        Dim proc As New NetSim.Grade.Processor

        Dim diffList As List(Of Grade.Result.File) = proc.Grade(solution, subject)

        Dim display As New Grade.UI.DisplayParameters
        display.HighlightExtraColor = Me.mGradeExtraColor
        display.HighlightMissingColor = Me.mGradeMissingColor
        Dim view As New Grade.UI.SplitPaneResultsViewer(diffList.Item(0), display)
        Me.SplitGradeSample.Content = view
    End Sub

    ''' <summary>
    ''' The sample is graded afresh each time, so the changes SetGradeOutput makes to line text are
    ''' not carried into the next render.
    ''' </summary>
    Private Sub LoadSampleGrade()

        Dim solution As List(Of String()) = Me.GetSampleSolutions()
        Dim subject As List(Of String()) = Me.GetSampleSubject()

        Dim proc As New NetSim.Grade.Processor

        Dim diffList As List(Of Grade.Result.File) = proc.Grade(solution, subject)

        Me.SetGradeOutput(Me.wbGradeSample, diffList)

    End Sub

    ''' <summary>
    ''' Renders the first result file as an HTML table with one row per line, setting each row's
    ''' background from the line type and the preview options.
    ''' </summary>
    Private Sub SetGradeOutput(ByRef pWebBrowserControl As WebBrowser, ByVal pResults As List(Of Grade.Result.File))
        Dim bgColor As String
        Dim html As New StringBuilder
        html.AppendLine("")
        html.AppendLine("<html>")
        html.AppendLine("<body style=""margin: 3"" oncontextmenu=""return false;"">")
        html.AppendLine("<table width=""100%"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
        For Each line As Grade.Result.Line In pResults(0).Lines
            ' With ShowOnlyMissing checked, only Missing lines are emitted; otherwise every line
            ' is.
            If (Me.GradeShowOnlyMissing.IsChecked AndAlso line.Type = Grade.DiffType.Missing) OrElse _
                (Not (Me.GradeShowOnlyMissing.IsChecked)) Then

                ' Missing is tested first, and a line is colored only if the highlight box for its
                ' type is checked, else it is white. Color.ToString gives #AARRGGBB, and taking
                ' the right six characters drops the alpha: #FF00FF00 becomes #00FF00.
                If Me.GradeHighlightMissing.IsChecked AndAlso line.Type = Grade.DiffType.Missing Then
                    bgColor = "#" & Right(Me.mGradeMissingColor.ToString, 6)
                ElseIf Me.GradeHighlightExtra.IsChecked AndAlso line.Type = Grade.DiffType.Extra Then
                    bgColor = "#" & Right(Me.mGradeExtraColor.ToString, 6)
                Else
                    bgColor = "#FFFFFF"
                End If
                ' HTML collapses leading whitespace, so an indented line keeps one visible
                ' space: " ip address" becomes "&nbsp;ip address". This changes the line
                ' object itself, but the results are rebuilt on every call.
                If (LTrim(line.Text) <> line.Text) Then
                    line.Text = "&nbsp;" & LTrim(line.Text)
                End If
                ' I had to remove all the return and carriage returns from the
                ' text because they were sucking in the additional background colors
                ' until the next difference had been reached and no new color set was
                ' found. This is because they are not there in DOS. This completely solved
                ' the issue.
                html.Append("<tr><td bgcolor=""" & bgColor & """><font face=""Courier New"" size=""2"">" & Replace(line.Text, vbCrLf, "") & "</font></td></tr>")
            End If
        Next
        html.AppendLine("</table>")
        html.AppendLine("</body>")
        html.AppendLine("</html>")
        ' NavigateToString replaces the whole browser content with this page on every call.
        pWebBrowserControl.NavigateToString(html.ToString)
    End Sub

    ''' <summary>
    ''' The field is passed ByRef so the picker writes it directly. Reassigning it through the
    ''' property then repaints the swatch, and both previews are rebuilt with the new color.
    ''' </summary>
    Private Sub ExtraRectangle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.OpenColorPickerForColor(Me.mGradeExtraColor)
        Me.GradeExtraColor = Me.mGradeExtraColor
        LoadSampleGrade()
        LoadSampleSplitGrade()
    End Sub

    Private Sub MissingRectangle_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.OpenColorPickerForColor(Me.mGradeMissingColor)
        Me.GradeMissingColor = Me.mGradeMissingColor
        LoadSampleGrade()
        LoadSampleSplitGrade()
    End Sub

    ''' <summary>
    ''' Only resets controls; nothing is stored until OK runs SaveSettings.
    ''' </summary>
    Private Sub RestoreDialogs_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RestoreDialogs.Click
        Me.ConfirmClose.IsChecked = True
        Me.NotifySavePath.IsChecked = True
        Me.AutoCloseProgress.IsChecked = False
        Me.AutoLoadExternalViewer.IsChecked = False
        Me.RememberRestoreLab.IsChecked = False
    End Sub

    ''' <summary>
    ''' Resets controls to fixed defaults without storing them. The grade colors differ: they return
    ''' to the values last stored in the settings object, not to fixed colors. The integers 1 and 0
    ''' assigned to IsChecked convert to True and False.
    ''' </summary>
    Private Sub RestoreSettings_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RestoreSettings.Click
        Me.ConsoleFont = New FontFamily("Courier New")
        Me.ConsoleForeColor = Colors.White
        Me.ConsoleBackColor = Colors.Black
        Me.ConsoleFontSize = 12
        Me.ConsoleFontWeight = FontWeights.Normal
        Me.UseFixedWidthFonts.IsChecked = 1

        'Grade Settings
        Me.GradeMissingColor = Me.mUserSettings.GradeMissingColor
        Me.GradeExtraColor = Me.mUserSettings.GradeExtraColor
        ' The previews are rebuilt before the check boxes below change. Those changes then raise
        ' GradeOptionChanged, which re-renders the HTML preview while the window is loaded.
        LoadSampleGrade()
        LoadSampleSplitGrade()
        Me.GradeShowOnlyMissing.IsChecked = 0
        Me.GradeHighlightExtra.IsChecked = 1
        Me.GradeHighlightMissing.IsChecked = 1
        ' Index 0 selects the unified viewer; the attached SelectionChanged handler then updates
        ' which options and preview are visible.
        Me.LabResultsViewerType.SelectedIndex = 0

        'User Experience
        Me.AutoCollapseTree.IsChecked = 1
        Me.AutoCollapseNavigation.IsChecked = 0
        Me.AutoHideMenu.IsChecked = 0
        Me.HideStatusBar.IsChecked = 0
        Me.HideToolbar.IsChecked = 0
        Me.LoadNewsFeed.IsChecked = 1
        Me.CheckForUpdates.IsChecked = 1

        'startup settings
        Me.AutoLoadExternalViewer.IsChecked = 0
        Me.AutoOpenConsoles.IsChecked = 0

        ' Privacy settings
        Me.DataCachingEnabled.IsChecked = 1
        'Proxy settings
        Me.comProxySettings.SelectedIndex = 0
        Me.txtAddress.Text = ""
        Me.txtDomain.Text = ""
        Me.txtPassword.Text = ""
        Me.txtPort.Text = ""
        Me.txtUsername.Text = ""
        Common.SelectStringItem(Me.LabsToShow, "5")
        Common.SelectStringItem(Me.StartupScreen, "Home")
    End Sub

    ''' <summary>
    ''' Swapping the font list can clear the combo's selection, which cbConsoleFont_SelectionChanged
    ''' answers by selecting Courier New.
    ''' </summary>
    Private Sub CheckBox_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.cbConsoleFont.ItemsSource = Common.UsableFixedWidthFonts()
    End Sub

    Private Sub CheckBox_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.cbConsoleFont.ItemsSource = Common.UsableFonts()
    End Sub

    ''' <summary>
    ''' Fixed text for the console preview. Its column-aligned rows line up only in a fixed-width
    ''' font.
    ''' </summary>
    Private Function GetSampleConsoleText() As String
        Dim newText As String

        newText = "Welcome to the Selnero NetSim!" + vbCrLf + vbCrLf
        newText = newText + "Router>en" + vbCrLf
        newText = newText + "Router#show ip interface brief" + vbCrLf
        newText = newText + "Interface              IP-Address      OK? Method Status                Protocol" + vbCrLf
        newText = newText + "Serial0/0              unassigned      YES unset  down                  down" + vbCrLf
        newText = newText + "Serial0/1              unassigned      YES unset  down                  down" + vbCrLf
        newText = newText + "FastEthernet0/1        unassigned      YES unset  up                    up" + vbCrLf
        newText = newText + "FastEthernet0/2        unassigned      YES unset  up                    up"

        Return newText
    End Function


#End Region

#End Region

#Region "Test Connection"
    ''' <summary>
    ''' Tests the values currently typed rather than the stored settings, and reports only success
    ''' or failure.
    ''' </summary>
    Private Sub btnTestProxy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnTestProxy.Click
        If TestWebProxy() Then
            MessageBox.Show("Proxy test was successful")
        Else
            MessageBox.Show("Proxy test failed")
        End If
    End Sub

    Private Function TestWebProxy() As Boolean
        Dim address As String = Me.txtAddress.Text
        If Not address.StartsWith("http://") Then address = "http://" & address
        Dim username As String = Me.txtUsername.Text
        Dim password As String = Me.txtPassword.Text
        Dim domain As String = Me.txtDomain.Text
        Dim port As String = Me.txtPort.Text

        If Not String.IsNullOrEmpty(port) Then
            address = address & ":" & port
        End If

        Dim act As New CytaFen.Activation
        Return act.TestProxy(address, username, password, domain)
    End Function


#End Region

#Region " About View "

#Region " Handlers "

    ''' <summary>
    ''' The dialog starts at the stored path rather than the text box value, and a choice only fills
    ''' the text box; SaveSettings later keeps it only if the folder exists.
    ''' </summary>
    Private Sub BrowseFolder_Click(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.RoutedEventArgs)
        Dim fbDialog = New WinForms.FolderBrowserDialog()
        fbDialog.SelectedPath = Me.mUserSettings.LabFilePath

        If fbDialog.ShowDialog() = WinForms.DialogResult.OK Then
            Me.DefaultUserDocumentPath.Text = fbDialog.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Passes the link's URI to Process.Start, which opens it with the system's default handler.
    ''' </summary>
    Private Sub Hyperlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Process.Start(e.Uri.ToString())
    End Sub

#End Region

#End Region

End Class
