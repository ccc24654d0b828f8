Imports System.Text
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for LabResultsViewer.xaml
''' </summary>
''' <remarks>Inherits from UserControl</remarks>
Partial Public Class LabResultsViewer
    Inherits UserControl

#Region "Fields"
    ''' <summary>
    ''' True only when no file has a missing line; extra lines alone still count as a pass.
    ''' </summary>
    Private _IsCorrect As Boolean
    Private _DisplaySettings As LabResultsParameters
    ''' <summary>
    ''' One viewer per device tab, in tab order; the summary tab is not held here and is never
    ''' refreshed.
    ''' </summary>
    Private _RefreshableResults As IList(Of IRefreshableControl)
    ''' <summary>
    ''' The viewer mode the current tabs were built with; Refresh compares it to choose between
    ''' restyling and rebuilding.
    ''' </summary>
    Private _CurrentDisplayType As LabResultsParameters.ResultsViewerEnum
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Creates a new instance of LabResultsViewer based on 
    ''' given display settings
    ''' </summary>
    ''' <param name="displayParameters">settings for display</param>
    ''' <remarks>Takes LabResultsParameters as parameter</remarks>
    Sub New(ByVal displayParameters As LabResultsParameters)
        InitializeComponent()

        'Handles error when the argument passed is null
        If (displayParameters Is Nothing) Then
            ' InitializeComponent has already run, which InitializeTabs needs because it fills
            ' ResultsTabControl.
            Throw New ArgumentNullException("displayParameters")
        End If
        'Assign the passed values to the private fields
        Me._DisplaySettings = displayParameters
        'Initialize the tabs
        Me.InitializeTabs()

    End Sub
#End Region

#Region "InitializeTabs Routine"

    ''' <summary>
    ''' Routine to initialize the tab based on the lab display Parameters
    ''' </summary>
    Private Sub InitializeTabs()

        ' These are reset here because a mode change calls this method again on the same
        ' instance.
        Me._IsCorrect = True
        Me._RefreshableResults = New List(Of IRefreshableControl)
        Me._CurrentDisplayType = Me._DisplaySettings.ResultsViewerMode
        ' Starts at 0 and pairs each file with the DeviceNames entry at the same position.
        Dim deviceIndex As Integer

        'Fill the tabs
        For Each file In Me._DisplaySettings.Results
            ' Keep track whether the results are correct
            If (Processor.MissingCount(file) > 0) Then
                Me._IsCorrect = False
            End If

            ' Add new tab for device specific file
            Me.AddTab(Me._DisplaySettings.DeviceNames(deviceIndex), file)
            deviceIndex = deviceIndex + 1
        Next

        ' Add summary tab if enabled
        If Me._DisplaySettings.SummaryTab = LabResultsParameters.EnabledState.Enabled Then
            ' The summary is built after the loop so _IsCorrect covers every file.
            Me.InsertSummaryTab()
        End If
    End Sub

#End Region

#Region "Refresh routine "
    ''' <summary>
    ''' Causes the view to redisplay its information based on the user configuration
    ''' </summary>
    Public Sub Refresh()
        ' Only device viewers are refreshed; summary changes appear only after a rebuild,
        ' which happens only on a viewer-mode change.
        For Each viewer In Me._RefreshableResults
            viewer.Refresh(Me._DisplaySettings)
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the display settigs of the control
    ''' </summary>
    ''' <param name="displaySettings">represents the display settings of the control</param>
    ''' <remarks>Takes LabResultsParameter as parameter</remarks>
    Public Sub Refresh(ByVal displaySettings As LabResultsParameters)
        ' Nothing is ignored, and the previous settings stay in effect.
        If Not displaySettings Is Nothing Then
            Me._DisplaySettings = displaySettings
            'If display mode is not changed call refresh routine
            If Me._DisplaySettings.ResultsViewerMode = Me._CurrentDisplayType Then
                ' Same mode: the existing viewers restyle in place.
                Me.Refresh()
            Else
                'clear the tabs and initialize the tabs
                Me.ResultsTabControl.Items.Clear()
                ' The tabs are cleared first because InitializeTabs only adds; it also
                ' replaces the viewer list and the stored mode.
                Me.InitializeTabs()
            End If
        End If
    End Sub
#End Region

#Region "Add tab and summary tab routines"
    ''' <summary>
    ''' Helper routine to add a tab to the ResultsTabControl
    ''' </summary>
    Private Sub AddTab(ByVal fileName As String, ByVal results As NetSim.Grade.Result.File)
        Dim refreshableViewer As IRefreshableControl

        ' Create some components...
        Dim tabPanel As New StackPanel
        Dim statusImage As New Image
        Dim headerLabel As New TextBlock

        ' Set image properties...
        With statusImage
            .HorizontalAlignment = Windows.HorizontalAlignment.Center
            .VerticalAlignment = Windows.VerticalAlignment.Center
            .Height = 12
            .Width = 12
            .Margin = New Thickness(0, 0, 3, 0)

            ' If an image fails to load, the tab shows text only and is still added. The pack
            ' URIs name resources built into the NetSim.Grade.UI assembly.
            Try
                ' Same rule as _IsCorrect: any missing line marks the device as failed.
                If Processor.MissingCount(results) > 0 Then
                    .Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/NetSim.Grade.UI;component/Images/cancel.png"))
                Else
                    .Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/NetSim.Grade.UI;component/Images/accept.png"))
                End If
            Catch ex As Exception
                ' Unable to load image...
            End Try
        End With

        ' Set label properties...
        headerLabel.Text = fileName

        ' Set panel properties...
        With tabPanel
            .Orientation = Controls.Orientation.Horizontal
            .HorizontalAlignment = Windows.HorizontalAlignment.Center
            .VerticalAlignment = Windows.VerticalAlignment.Center
            .Children.Add(statusImage)
            .Children.Add(headerLabel)
        End With

        ' decide which type of view we need
        If Me._DisplaySettings.ResultsViewerMode = LabResultsParameters.ResultsViewerEnum.SplitPane Then
            ' we need a split pane
            refreshableViewer = New SplitPaneResultsViewer(results, Me._DisplaySettings)
        Else
            ' we need a unified pane
            refreshableViewer = New UnifiedResultsViewer(results, Me._DisplaySettings)
        End If

        ' Keep views to refresh them when necessary!
        Me._RefreshableResults.Add(refreshableViewer)

        ' add a tab to our tab control
        Dim newTab As New TabItem
        ' The tab shows the same instance held in _RefreshableResults, so refreshing it
        ' updates what is on screen.
        newTab.Content = refreshableViewer
        newTab.Header = tabPanel
        Me.ResultsTabControl.Items.Add(newTab)
    End Sub

    ''' <summary>
    ''' Helper routine to insert a summary tab into the tab control
    ''' </summary>
    Private Sub InsertSummaryTab()
        Dim webBrowserControl As New WebBrowser
        Me.SetSummaryOutput(webBrowserControl)
        Dim summaryTab As New TabItem
        summaryTab.Header = "Summary"
        summaryTab.Content = webBrowserControl
        ' Index 0 places Summary before every device tab.
        Me.ResultsTabControl.Items.Insert(0, summaryTab)
    End Sub


    Private Sub SetSummaryOutput(ByRef webBrowserControl As WebBrowser)
        Dim output As New StringBuilder
        Dim resultsMessage As String

        If Me._IsCorrect Then
            resultsMessage = "You completed the lab successfully!"
        Else
            resultsMessage = "You missed one or more commands in the lab."
        End If

        output.AppendLine("")
        output.AppendLine("<html>")
        output.AppendLine("<body style=""margin: 3"" oncontextmenu=""return false;"">")
        ' The lab name and e-mail are caller data and are HTML-encoded; resultsMessage is one
        ' of two fixed strings and goes in as is.
        output.AppendLine(String.Format("<font face=""Verdana"" size=""2""><b>Lab Name:</b> {0}</font><br>", System.Net.WebUtility.HtmlEncode(Me._DisplaySettings.LabName)))
        output.AppendLine(String.Format("<font face=""Verdana"" size=""2""><b>User Email:</b> {0}</font><br>", System.Net.WebUtility.HtmlEncode(Me._DisplaySettings.UserEmail)))
        output.AppendLine(String.Format("<font face=""Verdana"" size=""2""><b>Results:</b> {0}</font><br>", resultsMessage))
        output.AppendLine("</body>")
        output.AppendLine("</html>")
        webBrowserControl.NavigateToString(output.ToString())
    End Sub
#End Region

End Class
