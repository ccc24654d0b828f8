Imports System.Text
Imports TinCan

Namespace Caching

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' </summary>
    Public Class RunTopology
        Inherits NetSimStatement

        ''' <summary>
        ''' Gets or sets the name of the lab.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property TopologyName As String

        ''' <summary>
        ''' Gets or sets the topology data for this lab attempt.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property TopologyData As String

        ''' <summary>
        ''' Converts this object to a <see cref="Statement"/>.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToTinCanStatement() As Statement
            ' On any exception the error is logged and Nothing is returned instead of a statement.
            Try
                Dim actor As Agent = New Agent With {
                    .name = Email,
                    .mbox = TinCanMbox}

                Dim verb As Verb = New Verb With {
                    .id = New Uri("http://adlnet.gov/expapi/verbs/launched"),
                    .display = New LanguageMap()
                }
                verb.display.Add("en-US", "launched")

                'create the topology data json.
                Dim topologyJson = String.Format("{{{0}: ""{1}""}}", Newtonsoft.Json.JsonConvert.ToString("http://selnero.com/customTopology/" & Me.TopologyName.Replace(" ", "_")), GetEncodedTopologyData())
                Dim innerJson = Newtonsoft.Json.Linq.JObject.Parse(topologyJson)

                'Add activity extensions.
                Dim extensions = innerJson
                ' The version extensions go into the same object, so the topology key must not
                ' match one of their keys.
                AddActivityExtensions(extensions)
                ' The activity id is fixed. The topology name appears only in the extension key.
                Dim target As Activity = New Activity With {.id = New Uri("http://selnero.com/customTopology/")
                }
                target.definition = New ActivityDefinition With {
                    .type = New Uri("http://selnero.com/customTopology")
                }
                target.definition.extensions = New Extensions(extensions)

                Dim toReturn As Statement = New Statement With {
                    .actor = actor,
                    .verb = verb,
                    .target = target,
                    .timestamp = Me.TimeStamp
                }


                Return toReturn
            Catch ex As Exception
                Application.Logger.Error("Could not convert RunTopology statement.", ex)
            End Try
        End Function

        ''' <summary>
        ''' Encodes the topology data as a base64 string.
        ''' </summary>
        ''' <returns>The base64 string or String.Empty.</returns>
        Private Function GetEncodedTopologyData() As String
            ' Nothing or an empty TopologyData gives an empty string. Example: "ab" gives "YWI=".
            ' Base64 output contains no quotes, so it can be placed inside the JSON string above.
            Dim toReturn As String = String.Empty

            If Not String.IsNullOrEmpty(Me.TopologyData) Then
                'obfuscate the topology data.
                toReturn = Convert.ToBase64String(Encoding.UTF8.GetBytes(Me.TopologyData))
            End If

            Return toReturn
        End Function
    End Class

End Namespace
