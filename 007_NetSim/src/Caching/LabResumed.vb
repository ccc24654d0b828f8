' Records that a user came back to a suspended lab, as an xAPI statement with the resumed verb. It
' inherits LabName and LabPack from LabAttempted, so the cached XML has the same fields, and it
' overrides the conversion only to change the verb.
Imports Selnero.OfflineDataCache.TinCan
Imports System.Runtime

Namespace Caching
Public Class LabResumed
    Inherits LabAttempted

#Region "XML Deserialize Ignore"
    Public Overrides Function ToTinCanStatement() As TinCan.Statement
        Dim agent = New TinCan.Agent() With
            {
                .name = Email,
                .mbox = TinCanMbox
            }
        Dim verb = New TinCan.Verb() With
            {
                .id = New Uri("http://adlnet.gov/expapi/verbs/resumed"),
                .display = New TinCan.LanguageMap() From {
                {"en-US", "resumed"}
            }
            }
        ' The id matches the one LabAttempted builds for the same LabName, so attempted and
        ' resumed statements target one activity.
        Dim target As TinCan.Activity
        Dim extensions = New Newtonsoft.Json.Linq.JObject()
        'Add Version of NetSim
        AddActivityExtensions(extensions)
        'Add lab name
        target = New TinCan.Activity() With
                {
                    .id = New Uri(String.Format("http://selnero.example/labActivity/{0}/", LabName.Replace(" ", "_"))),
                    .definition = New TinCan.ActivityDefinition() With
                    {
                        .type = New Uri("http://selnero.example/labActivity/lab"),
                        .extensions = New TinCan.Extensions(extensions)
                    }
        }

        Return New TinCan.Statement() With
            {
                .actor = agent,
                .verb = verb,
                .target = target,
                .timestamp = TimeStamp
            }

    End Function

#End Region


End Class
End Namespace
