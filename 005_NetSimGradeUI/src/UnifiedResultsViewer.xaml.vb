Imports System.Text
Imports System.Windows.Controls
Imports NetSim.Grade.Result


''' <summary>
''' Interaction logic for UnifiedResultsViewer.xaml
''' </summary>
''' <remarks>Inherits from UserControl</remarks>
Partial Public Class UnifiedResultsViewer
    Inherits UserControl
    Implements IRefreshableControl

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of UnifiedResultsViewer class based on results 
    ''' for devives and default display settings 
    ''' </summary>
    ''' <param name="results">Results for devices</param>
    ''' <remarks>Takes NetSim.Grade.Result.File as parameter</remarks>
    Sub New(results As NetSim.Grade.Result.File)
        ' Uses default settings: both highlights on, MissingAndExtra mode.
        Me.New(results, New NetSim.Grade.UI.DisplayParameters)
    End Sub

    ''' <summary>
    ''' Creates a new instance of UnifiedResultsViewer class based on results 
    ''' for devices and display settings 
    ''' </summary>
    ''' <param name="results">Results for devices</param>
    ''' <param name="displaySettings">Settings for display</param>
    ''' <remarks>Takes NetSim.Grade.Result.File and DisplayParameters as parameters</remarks>
    Sub New(ByVal results As NetSim.Grade.Result.File, ByVal displaySettings As DisplayParameters)
        InitializeComponent()
        'Handle error if arguments are null
        If (results Is Nothing) Then
            ' displaySettings must not be Nothing either, because RenderOutput reads it before
            ' the constructor returns.
            Throw New ArgumentNullException("results")
        End If
        Me._Results = results
        Me._DisplaySettings = displaySettings
        'Render the output accordingly
        Me.RenderOutput()
    End Sub
#End Region

#Region "Fields"
    Private _DisplaySettings As DisplayParameters
    Private _Results As NetSim.Grade.Result.File
#End Region

#Region "Implement RefreshableControl through UnifiedPane"
    ''' <summary>
    ''' Causes the view to redisplay its information based on the user configuration
    ''' </summary>
    ''' <remarks>Takes DisplayParameters as parameter</remarks>
    Public Sub Refresh(displaySettings As DisplayParameters) Implements IRefreshableControl.Refresh
        ' Each refresh rebuilds the whole page from the stored lines.
        Me._DisplaySettings = displaySettings
        Me.RenderOutput()
    End Sub


    Private Sub RenderOutput()
        Dim colorString As String
        Dim output As New StringBuilder
        output.AppendLine("")
        output.AppendLine("<html>")

        'cooler features for the web browser control
        output.AppendLine("<body style=""margin: 3"" oncontextmenu=""return false;"">")

        ' Zero padding and spacing let consecutive highlighted rows form solid bands.
        output.AppendLine("<table width=""100%"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
        For Each resultLine In Me._Results.Lines
            ' OnlyMissing writes only missing lines, OnlyExtra only extra lines; MissingAndExtra
            ' writes every line, including unchanged ones.
            If (Me._DisplaySettings.DisplayMode = DisplayParameters.DisplayModeEnum.OnlyMissing And resultLine.Type = DiffType.Missing) OrElse (Me._DisplaySettings.DisplayMode = DisplayParameters.DisplayModeEnum.OnlyExtra And resultLine.Type = DiffType.Extra) OrElse Me._DisplaySettings.DisplayMode = DisplayParameters.DisplayModeEnum.MissingAndExtra Then
                ' set correct background color
                If Me._DisplaySettings.HighlightMissing And resultLine.Type = DiffType.Missing Then
                    ' Color.ToString gives #AARRGGBB, and the last six digits drop the alpha;
                    ' for example, LightPink #FFFFB6C1 becomes #FFB6C1.
                    colorString = "#" + Right(Me._DisplaySettings.HighlightMissingColor.ToString, 6)
                ElseIf Me._DisplaySettings.HighlightExtra And resultLine.Type = DiffType.Extra Then
                    colorString = "#" + Right(Me._DisplaySettings.HighlightExtraColor.ToString, 6)
                Else
                    colorString = "#FFFFFF"
                End If

                Dim leftPad As String
                ' HTML collapses leading whitespace, so an indented line keeps one
                ' non-breaking space; four leading spaces show as one.
                If LTrim(resultLine.Text) <> resultLine.Text Then
                    leftPad = "&nbsp;"
                Else
                    leftPad = String.Empty
                End If
                ' CRLF is stripped and the text is HTML-encoded, so "<" or "&" in device
                ' output shows literally.
                output.Append("<tr><td bgcolor=""" & colorString & """><font face=""Courier New"" size=""2"">" & leftPad & System.Net.WebUtility.HtmlEncode(LTrim(Replace(resultLine.Text, vbCrLf, String.Empty))) & "</font></td></tr>")
            End If
        Next
        output.AppendLine("</table>")
        output.AppendLine("</body>")
        output.AppendLine("</html>")

        Me.WebBrowserControl.NavigateToString(output.ToString)
    End Sub

#End Region


End Class
