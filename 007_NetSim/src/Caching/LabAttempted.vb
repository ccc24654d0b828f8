' Records that a user started a lab and turns it into an xAPI statement with the attempted verb.
' LabName and LabPack are the serialized data; LabResumed inherits both and reuses the same
' activity layout with a different verb.
Imports Selnero.OfflineDataCache.TinCan
Imports System.Runtime

Namespace Caching
Public Class LabAttempted
    Inherits NetSimStatement

#Region "Serialized Properties"
    ''' <summary>
    ''' Name of the attempted lab
    ''' </summary>
    Public Property LabName As String

    ''' <summary>
    ''' Stored and serialized with the statement but not placed in the xAPI output; only LabName
    ''' reaches the activity id.
    ''' </summary>
    Public Property LabPack As String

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
                .id = New Uri("http://adlnet.gov/expapi/verbs/attempted"),
                .display = New TinCan.LanguageMap() From {
                {"en-US", "attempted"}
            }
            }
        ' The activity id comes from LabName with spaces replaced by underscores, so Lab 1 yields
        ' an id ending in /labActivity/Lab_1/; a null LabName throws.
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
