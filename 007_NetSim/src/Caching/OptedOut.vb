' Records that a user opted out of user experience caching, as an xAPI statement with the
' terminated verb. Helpers stores it and then triggers an upload of everything cached.
Imports Selnero.OfflineDataCache.TinCan
Imports System.Runtime

Namespace Caching
Public Class OptedOut
    Inherits NetSimStatement

#Region "XML Deserialize Ignore"
    Public Overrides Function ToTinCanStatement() As TinCan.Statement
        Dim agent = New TinCan.Agent() With
            {
                .name = Email,
                .mbox = TinCanMbox
            }
        Dim verb = New TinCan.Verb() With
            {
                .id = New Uri("http://adlnet.gov/expapi/verbs/terminated"),
                .display = New TinCan.LanguageMap() From {
                {"en-US", "terminated"}
            }
            }

        Dim extensions = New Newtonsoft.Json.Linq.JObject()
        'Add Version of NetSim
        AddActivityExtensions(extensions)
        Dim target As TinCan.Activity
        ' The target id and type are the same fixed value for every opt-out, so no user data
        ' enters the activity; the single-argument String.Format returns the text unchanged.
        target = New TinCan.Activity() With
                {
                    .id = New Uri(String.Format("http://selnero.example/userExperienceCaching/")),
                    .definition = New TinCan.ActivityDefinition() With
                    {
                        .type = New Uri("http://selnero.example/userExperienceCaching/"),
                        .extensions = New TinCan.Extensions(extensions)
                    }
        }

        ' Only actor, verb, target and the construction-time timestamp are set; no result is
        ' attached.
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
