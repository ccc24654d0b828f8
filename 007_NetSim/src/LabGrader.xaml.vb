' Shows the result of grading a lab in a modal window. GradeLab takes the reference configurations
' either from a .nwc file the user picks or from the list passed in. It grades the learner's
' configurations with Grade.Processor and builds a LabResultsParameters from the results and the
' user's grading preferences. It records a completion percentage, hosts a LabResultsViewer and
' only then calls ShowDialog, so the Loaded handler can read mIsCorrect. The settings button and
' the two legend rectangles all run one flow: open Preferences, reapply the settings, refresh the
' viewer and repaint the legend.
#Region "Imports"

Imports System.Resources.Tools
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Controls.Primitives
Imports System.Xml.Serialization
Imports System.Configuration
Imports System.Windows.Threading
Imports NetSim.Grade.UI
Imports System.Windows.Media.Animation
Imports NetSim.Grade

#End Region 'Imports

Partial Public Class LabGrader

#Region "Fields"

#Region "mIsCorrect as Boolean"

    ''' <summary>
    ''' Set by GradeLab before ShowDialog and read by the Loaded handler; it is True only when no
    ''' graded file reports a missing line.
    ''' </summary>
    Private mIsCorrect As Boolean

#End Region 'mIsCorrect as Boolean

#Region "mDisplaySettings as LabResultsParameters"

    ''' <summary>
    ''' The object controlling how results should be displayed (missing only, extra only, collapse, etc.).
    ''' </summary>
    Private mDisplaySettings As NetSim.Grade.UI.LabResultsParameters

#End Region 'mDisplaySettings as LabResultsParameters

#Region "mResultsViewer as LabResultsViewer"

    ''' <summary>
    ''' Created in GradeLab just before the window is shown; SettingsButtonClicked calls Refresh on
    ''' it.
    ''' </summary>
    Private mResultsViewer As LabResultsViewer

#End Region 'mResultsViewer as LabResultsViewer

#End Region 'Fields

#Region "Methods"

#Region "Public"

#Region "PromptForLabSolutions() as List(Of String())"

    ''' <summary>
    ''' Prompts the user to find and select a ".nwc" solution file, then 
    ''' returns the contents of the ".rtr" files containing the solutions
    ''' for each device, if the user didn't cancel the dialog.
    ''' </summary>
    ''' <returns>The contents of the files containing solutions for each device, or an empty list if the user cancelled the dialog.</returns>
    Public Function PromptForLabSolutions(pDeviceCount As Integer) As List(Of String())
        Dim openFileDisplay As New System.Windows.Forms.OpenFileDialog()
        Dim loadedSolutions As New List(Of String())

        With openFileDisplay
            .Title = "Grade Lab"
            .Filter = "Network Configuration (*.nwc)|*.nwc"
        End With

        ' When the user cancels, the list stays empty, and GradeLab takes an empty list as a
        ' signal to stop without grading.
        If openFileDisplay.ShowDialog() = Forms.DialogResult.OK Then
            For i As Integer = 1 To pDeviceCount
                ' The solution files sit beside the chosen file and are numbered from 1, so
                ' picking C:\labs\lab.nwc with a count of 2 reads C:\labs\lab1.rtr and then
                ' C:\labs\lab2.rtr.
                Dim filename As String = IO.Path.GetDirectoryName(openFileDisplay.FileName) & IO.Path.DirectorySeparatorChar & IO.Path.GetFileNameWithoutExtension(openFileDisplay.FileName) & i & ".rtr"
                ' Each file becomes an array of its CRLF-separated lines, added in device order so
                ' that index i matches subject i.
                loadedSolutions.Add(Split(IO.File.ReadAllText(filename), ControlChars.CrLf))
            Next
        End If

        Return loadedSolutions
    End Function 'PromptForLabSolutions() as List(Of String())

#End Region 'PromptForLabSolutions() as List(Of String())

#End Region 'Public

#End Region 'Methods 

#Region "Public"

#Region "GradeLab(pUser as User, pDeviceNames as List(Of String), pSolutionRtrs as List(Of String()), pSubjectRtrs as List(Of String()))"

    Public Sub GradeLab(pLabName As String,
                        pLabGuid As Guid,
                        pUser As User,
                        pDeviceNames As List(Of String),
                        pSolutionRtrs As List(Of String()),
                        pSubjectRtrs As List(Of String()))
        Dim solutions As List(Of String())

        ' A prompted solution set is sized to the number of subject configurations, so both lists
        ' have the same length.
        If Common.PromptForSolutions Then
            solutions = PromptForLabSolutions(pSubjectRtrs.Count)

            ' An empty list, from a cancelled dialog or from zero subjects, ends grading before
            ' anything is recorded or shown.
            If solutions.Count = 0 Then Exit Sub
        Else
            solutions = pSolutionRtrs
        End If

        Dim results As List(Of Grade.Result.File)

        Try
            With New Grade.Processor()
                results = .Grade(solutions, pSubjectRtrs)
            End With 'New Grade.Processor()
        Catch pException As System.ArgumentException
            NetSimMessageBox.Show(Application.Current.MainWindow, "The current lab is missing completed configurations to grade against.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End Try

        mDisplaySettings = New LabResultsParameters(results)
        mDisplaySettings.LabName = pLabName
        mDisplaySettings.UserEmail = pUser.Email
        mDisplaySettings.DeviceNames = pDeviceNames
        mDisplaySettings.SummaryTab = LabResultsParameters.EnabledState.Enabled

        ' Overlays the user's highlight, colour and viewer-mode preferences on the freshly built
        ' parameters.
        InitializeDisplaySettings()

        Dim missingCount As Integer = 0
        Dim totalLinesGraded As Integer = 0
        For Each file In results
            missingCount += NetSim.Grade.Processor.MissingCount(file)
            totalLinesGraded += file.Lines.Count
        Next
        ' The lab counts as correct only when the missing lines across every device add up to
        ' zero; extra lines do not affect this.
        mIsCorrect = missingCount = 0

        'check this as a safeguard against divide-by-zero errors
        Dim percentage As Double = 1
        ' With zero graded lines the score stays at 1 (full marks) instead of dividing by zero.
        If totalLinesGraded > 0 Then
            ' For example, 40 graded lines with 6 missing give 34 / 40 = 0.85; Math.Max keeps the
            ' score from going below 0 if the missing count is ever larger than the total.
            percentage = Math.Max(0, CDbl(totalLinesGraded - missingCount) / CDbl(totalLinesGraded))
        End If
        ' The completion record is keyed by the lab's GUID as a string and always stores the
        ' status "Undetermined" together with the percentage.
        Caching.Helpers.LabCompleted(pUser, pLabGuid.ToString(), "Undetermined", percentage)

        mResultsViewer = New LabResultsViewer(mDisplaySettings)
        ResultsViewer.Content = mResultsViewer

        ' Modal; the Loaded handler runs during this call and shows the pass or fail message over
        ' the results.
        ShowDialog()
    End Sub 'GradeLab(pUser as User, pDeviceNames as List(Of String), pSolutionRtrs as List(Of String()), pSubjectRtrs as List(Of String()))

#End Region 'GradeLab(pUser as User, pDeviceNames as List(Of String), pSolutionRtrs as List(Of String()), pSubjectRtrs as List(Of String()))

#End Region 'Public

#Region "Private"

#Region "InitializeDisplaySettings()"

    ''' <summary>
    ''' Runs both before the viewer is built and again after the preferences window closes.
    ''' DisplayMode is only assigned when "show only missing" is on; otherwise it keeps whatever
    ''' value it already had.
    ''' </summary>
    Private Sub InitializeDisplaySettings()
        mDisplaySettings.HighlightMissing = Common.MyUserSettings.GradeHighlightMissing
        mDisplaySettings.HighlightExtra = Common.MyUserSettings.GradeHighlightExtra
        mDisplaySettings.HighlightMissingColor = Common.MyUserSettings.GradeMissingColor
        mDisplaySettings.HighlightExtraColor = Common.MyUserSettings.GradeExtraColor
        mDisplaySettings.ResultsViewerMode = Common.MyUserSettings.GradeResultsViewer

        If Common.MyUserSettings.GradeShowOnlyMissing Then
            mDisplaySettings.DisplayMode = DisplayParameters.DisplayModeEnum.OnlyMissing
        End If
    End Sub 'InitializeDisplaySettings()

#End Region 'InitializeDisplaySettings()

#Region "SettingsButtonClicked()"

    ''' <summary>
    ''' Preferences is shown modally, so the settings are reread only after it closes. The viewer is
    ''' then refreshed with the updated parameters, and the legend rectangles are repainted to match
    ''' the new colours.
    ''' </summary>
    Private Sub SettingsButtonClicked()
        Dim SettingsWindow As New Preferences()
        SettingsWindow.Owner = Me
        SettingsWindow.ShowDialog("LabGrader")

        InitializeDisplaySettings()
        mResultsViewer.Refresh(mDisplaySettings)
        MissingRect.Fill = New SolidColorBrush(Common.MyUserSettings.GradeMissingColor)
        ExtraRect.Fill = New SolidColorBrush(Common.MyUserSettings.GradeExtraColor)
    End Sub 'SettingsButtonClicked()

#End Region 'SettingsButtonClicked()

#Region "Control Event Handlers"

    Private Sub SettingsButton_Click(sender As Object, e As RoutedEventArgs) Handles SettingsButton.Click
        SettingsButtonClicked()
    End Sub

    ''' <summary>
    ''' Clicking either legend rectangle opens the same preferences flow as the settings button.
    ''' </summary>
    Private Sub MissingRectangle_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        SettingsButtonClicked()
    End Sub

    Private Sub ExtraRectangle_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        SettingsButtonClicked()
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As RoutedEventArgs) Handles CloseButton.Click
        Close()
    End Sub

#End Region 'Control Event Handlers


    Private Sub LabGrader_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The message depends only on missing lines, as decided in GradeLab.
        If mIsCorrect = True Then
            NetSimMessageBox.Show(Me, "You completed the lab successfully! Click OK to view the results for the individual devices.", "Lab Results", System.Windows.MessageBoxButton.OK)
        Else
            NetSimMessageBox.Show(Me, "You missed one or more commands in the lab. Click OK to view the results for the individual devices.", "Lab Results", System.Windows.MessageBoxButton.OK)
        End If
    End Sub


#End Region 'Private

#Region "Constructor"

    ''' <exclude />
    Public Sub New()
        InitializeComponent()

        ' Paints the legend swatches from the saved colours; SettingsButtonClicked repaints them
        ' after the preferences change.
        MissingRect.Fill = New SolidColorBrush(Common.MyUserSettings.GradeMissingColor)
        ExtraRect.Fill = New SolidColorBrush(Common.MyUserSettings.GradeExtraColor)
    End Sub

#End Region 'Constructor

End Class
