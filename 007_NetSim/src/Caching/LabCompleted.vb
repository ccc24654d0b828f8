' Records that a user finished a lab with a score and turns it into an xAPI statement with the
' completed verb. The activity id is built from LabName the same way as for attempted and resumed
' labs, so all three point to one activity, and a result block carries the score.
Imports System.Runtime
Imports Selnero.OfflineDataCache.TinCan
Imports System.Linq
Imports System.Net.Mime.MediaTypeNames
Imports Selnero.Shared.Caching

Namespace Caching
Public Class LabCompleted
    Inherits NetSimStatement

#Region "Serialized Properties"
    ''' <summary>
    ''' Name of the completed lab
    ''' </summary>
    Public Property LabName As String

    ''' <summary>
    ''' Serialized with the statement but not used in the xAPI output.
    ''' </summary>
    Public Property LabPack As String

    ''' <summary>
    ''' The result of the completed lab
    ''' </summary>
    Public Property Result As Double
#End Region


    Public Overrides Function ToTinCanStatement() As TinCan.Statement
        Dim agent = New TinCan.Agent() With
            {
                .name = Email,
                .mbox = TinCanMbox
            }
        Dim verb = New TinCan.Verb() With
            {
                .id = New Uri("http://adlnet.gov/expapi/verbs/completed"),
                .display = New TinCan.LanguageMap() From {
                {"en-US", "completed"}
            }
            }

        'add extensions
        Dim extensions = New Newtonsoft.Json.Linq.JObject()
        'Add Version of NetSim
        AddActivityExtensions(extensions)

        Dim target = New TinCan.Activity() With
            {
                .id = New Uri(String.Format("http://selnero.example/labActivity/{0}/", LabName.Replace(" ", "_"))),
                .definition = New TinCan.ActivityDefinition() With
                {
                    .type = New Uri("http://selnero.example/labActivity/lab"),
                    .extensions = New TinCan.Extensions(extensions)
                }
            }
        ' Completion is always reported; success is true only when Result is at least 1.0, and the
        ' scaled score is Result passed through unchanged, so 0.75 gives success False with scaled
        ' 0.75.
        Dim cResult = New TinCan.Result() With
            {
                .completion = True,
                .success = Result >= 1.0,
                .score = New TinCan.Score() With
                {
                    .scaled = Result
                }
            }

        Dim statement = New TinCan.Statement() With
            {
                .actor = agent,
                .verb = verb,
                .target = target,
                .result = cResult,
                .timestamp = TimeStamp
            }

        Return statement

    End Function

End Class
End Namespace
