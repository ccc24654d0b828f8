' Records a user's search as an xAPI statement with the search verb, putting the search term into
' the activity id. It is the only statement here that percent-escapes the text it puts into its
' id.
Imports Selnero.OfflineDataCache.TinCan
Imports System.Runtime

Namespace Caching
Public Class Searched
    Inherits NetSimStatement

#Region "Serialized Properties"

    Public Property Term As String

#End Region


#Region "XML Deserialize Ignore"
    Public Overrides Function ToTinCanStatement() As TinCan.Statement
        Dim agent = New TinCan.Agent() With
            {
                .name = Email,
                .mbox = TinCanMbox
            }
        Dim verb = New TinCan.Verb() With
            {
                .id = New Uri("http://activitystrea.ms/schema/1.0/search"),
                .display = New TinCan.LanguageMap() From {
                {"en-US", "searched"}
            }
            }
        ' Spaces in the term are replaced and the result is percent-escaped for the id URI,
        ' and a null Term throws.
        Dim target As TinCan.Activity
        ' With the term ip route the id ends in /search/ip_route/, and a term such as a/b becomes
        ' a%2Fb, so the slash does not add a path level.
        Dim extensions = New Newtonsoft.Json.Linq.JObject()
        'Add Version of NetSim
        AddActivityExtensions(extensions)
        'Add search term
        target = New TinCan.Activity() With
                {
                    .id = New Uri(String.Format("http://selnero.example/search/{0}/", Uri.EscapeDataString(Term.Replace(" ", "_")))),
                    .definition = New TinCan.ActivityDefinition() With
                    {
                        .type = New Uri("http://selnero.example/search"),
                        .extensions = New TinCan.Extensions(extensions)
                    }
        }

        ' The timestamp is the construction time, so a statement converted later still reports
        ' when the search happened.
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
