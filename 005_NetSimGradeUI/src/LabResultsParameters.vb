Imports System.Collections.ObjectModel
Imports NetSim.Grade.Result

''' <summary>
''' Displaying parameters settings
''' </summary>
''' <remarks>Inherits from DisplayParameters class</remarks>
Public Class LabResultsParameters
    Inherits DisplayParameters

#Region "Constant declarations"
    ''' <summary>
    ''' Placeholders shown in the summary tab when the caller leaves the lab name or e-mail
    ''' unset.
    ''' </summary>
    Private Const UNSPECIFIED_LAB_NAME As String = "Untitled Lab"
    Private Const UNSPECIFIED_EMAIL As String = "Unknown"
#End Region

#Region "DisplaySetting"
    ''' <summary>
    ''' Gets/sets the value to display split pane view or unified pane view
    ''' </summary>
    ''' <remarks>Represents whether to display unified pane view or split pane view</remarks>
    Public Property ResultsViewerMode As LabResultsParameters.ResultsViewerEnum

    ''' <summary>
    ''' Gets/sets the value to display summary tab
    ''' </summary>
    ''' <remarks>Represents display summery tab or not</remarks>
    Public Property SummaryTab As LabResultsParameters.EnabledState

    ''' <summary>
    ''' Gets/sets the value of user email to display in summary
    ''' </summary>
    ''' <remarks>Represents user email to enter</remarks>
    Public Property UserEmail As String

    ''' <summary>
    ''' Gets/sets the value of lab name to display in summary
    ''' </summary>
    ''' <remarks>Represents lab name to enter</remarks>
    Public Property LabName As String

    ''' <summary>
    ''' Gets/sets the value of submitted results
    ''' </summary>
    ''' <remarks>Represents the submitted results</remarks>
    Public Property Results As IList(Of NetSim.Grade.Result.File)

    ''' <summary>
    ''' Gets/sets the collection of device names
    ''' </summary>
    ''' <remarks>Represents name for each device</remarks>
    Public Property DeviceNames As IList(Of String)

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Creates a new instance of LabResultsParameters class based on results
    ''' </summary>
    ''' <param name="results">results to display</param>
    ''' <remarks>Takes a collection of NetSim.Grade.Result.File as parameter</remarks>
    Public Sub New(results As IList(Of NetSim.Grade.Result.File))
        ' results must not be Nothing, because its Count is read on the next line.
        Me.Results = results
        ' One default name per result file, in the same order, so DeviceNames(i) labels
        ' Results(i); a replacement list must be at least as long as Results.
        Me.DeviceNames = GetDefaultDeviceNames(results.Count())
        ' Defaults are the unified view with the summary tab hidden.
        Me.ResultsViewerMode = LabResultsParameters.ResultsViewerEnum.UnifiedPane
        Me.LabName = UNSPECIFIED_LAB_NAME
        Me.UserEmail = UNSPECIFIED_EMAIL
        Me.SummaryTab = LabResultsParameters.EnabledState.Disabled
    End Sub

    ''' <summary>
    ''' Builds "Device 1" to "Device n"; for example, 3 gives Device 1, Device 2, Device 3. A
    ''' count of zero or less returns an empty list.
    ''' </summary>
    Private Function GetDefaultDeviceNames(ByVal deviceCount As Integer) As IList(Of String)
        Dim deviceNames As New List(Of String)
        For count As Integer = 1 To deviceCount
            deviceNames.Add(String.Format("Device {0}", CStr(count)))
        Next
        Return deviceNames
    End Function

#End Region

#Region "Enum"
    ''' <summary>
    ''' Enumeration to set Unified pane or split pane
    ''' </summary>
    Public Enum ResultsViewerEnum
        UnifiedPane = 0
        SplitPane = 1
    End Enum

    ''' <summary>
    ''' Enumeration to diaplay summary tab
    ''' </summary>
    Public Enum EnabledState
        ''' <summary>
        ''' Enabled is the zero value, so the constructor sets Disabled explicitly to keep the
        ''' summary hidden by default.
        ''' </summary>
        Enabled = 0
        Disabled = 1
    End Enum
#End Region

End Class
