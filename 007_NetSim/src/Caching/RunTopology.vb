' Records that a user ran a custom topology, as an xAPI statement with the launched verb. The
' topology content travels in the activity extensions as Base64-encoded UTF-8 under a key built
' from the topology name, next to the shared version keys, while the activity id stays fixed.
' Unlike the other statements, conversion errors are caught and logged here.
Imports NetSim.Caching
Imports System.Runtime
Imports Selnero.OfflineDataCache.TinCan

Namespace Caching
Public Class RunTopology
    Inherits NetSimStatement

#Region "Serialized Properties"

    Public Property TopologyName As String

    Public Property TopologyData As String

#End Region

    Public Overrides Function ToTinCanStatement() As TinCan.Statement
        Dim agent As New TinCan.Agent() With
            {
                .name = Email,
                .mbox = TinCanMbox
            }

        Dim statement As TinCan.Statement
        Try

            Dim verb As New TinCan.Verb() With
                    {
                        .id = New Uri("http://adlnet.gov/expapi/verbs/launched"),
                        .display = New TinCan.LanguageMap() From
                        {
                            {"en-US", "launched"}
                        }
                    }

            ' The JSON object is built through JObject, so the topology name is escaped there.
            ' A missing topology name gives an empty key suffix.
            Dim extenstions As New Newtonsoft.Json.Linq.JObject()
            ' For a topology named Core Net, the key ends in /customTopology/Core_Net and its
            ' value is the Base64 text of TopologyData.
            extenstions.Add("http://selnero.example/customTopology/" & If(TopologyName, String.Empty).Replace(" ", "_"), New Newtonsoft.Json.Linq.JValue(GetEncodedTopologyData()))
            ' The version keys are added afterwards, into the same object as the topology key.
            'Add Version of NetSim
            AddActivityExtensions(extenstions)

            ' The id and type do not depend on the topology, so every run targets the same
            ' activity and only the extension key tells topologies apart.
            Dim target As New TinCan.Activity() With
                    {
                        .id = New Uri("http://selnero.example/customTopology/"),
                        .definition = New TinCan.ActivityDefinition() With
                        {
                        .type = New Uri("http://selnero.example/customTopology"),
                        .extensions = New TinCan.Extensions(extenstions)
                        }
                    }

            statement = New TinCan.Statement() With
                    {
                        .actor = agent,
                        .verb = verb,
                        .target = target,
                        .timestamp = TimeStamp
                    }
        Catch ex As Exception
            ' After logging, statement was never assigned, so the method returns Nothing for this
            ' item.
            Application.Logger.Error("Could not convert RunTopology statement.", ex)
        End Try
        Return statement
    End Function

    Private Function GetEncodedTopologyData() As String
        ' Null and empty data both give an empty string; otherwise the UTF-8 bytes are
        ' Base64-encoded, so ab becomes YWI=.
        If String.IsNullOrEmpty(TopologyData) = False Then
            Dim byteArray = Text.Encoding.UTF8.GetBytes(TopologyData)
            Return Convert.ToBase64String(byteArray)
        Else
            Return String.Empty
        End If

    End Function
End Class
End Namespace
