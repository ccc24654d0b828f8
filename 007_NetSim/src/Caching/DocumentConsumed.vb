' Records that a user opened a document and turns it into an xAPI statement with the consume verb.
' The document name becomes part of the activity id, and the shared version extensions from the
' base class are attached to the activity definition.
Imports Selnero.OfflineDataCache.TinCan
Imports System.Runtime

Namespace Caching
Public Class DocumentConsumed
    Inherits NetSimStatement

#Region "Serialized Properties"
    Public Property DocumentName As String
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
                .id = New Uri("http://activitystrea.ms/schema/1.0/consume"),
                .display = New TinCan.LanguageMap() From {
                {"en-US", "consumed"}
            }
            }
        ' Spaces become underscores, so the UserGuide name that Helpers passes gives an id ending
        ' in /document/UserGuide/; a null DocumentName throws here.
        Dim target As TinCan.Activity
        Dim extensions = New Newtonsoft.Json.Linq.JObject()
        'Add Version of NetSim
        AddActivityExtensions(extensions)
        'Add the target document name
        target = New TinCan.Activity() With
                {
                    .id = New Uri(String.Format("http://selnero.example/document/{0}/", DocumentName.Replace(" ", "_"))),
                    .definition = New TinCan.ActivityDefinition() With
                    {
                        .type = New Uri("http://selnero.example/document"),
                        .extensions = New TinCan.Extensions(extensions)
                    }
        }

        ' The timestamp is the UTC time captured when the statement object was constructed, not
        ' the time of conversion.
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
