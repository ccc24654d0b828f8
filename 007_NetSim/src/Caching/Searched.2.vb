Imports TinCan

Namespace Caching

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' </summary>
    Public Class Searched
        Inherits NetSimStatement

        ''' <summary>
        ''' Gets or sets the search term.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property Term As String

        ''' <summary>
        ''' Converts this object to a <see cref="Statement"/>.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToTinCanStatement() As Statement
            Dim actor As Agent = New Agent With {
                .name = Email,
                .mbox = TinCanMbox}

            ' The verb id comes from the Activity Streams vocabulary.
            Dim verb As Verb = New Verb With {
                .id = New Uri("http://activitystrea.ms/schema/1.0/search"),
                .display = New LanguageMap()
            }

            verb.display.Add("en-US", "searched")

            'Add activity extensions.
            Dim extensions = New Newtonsoft.Json.Linq.JObject
            AddActivityExtensions(extensions)

            ' The search term, percent-escaped, becomes part of the activity id. Example: "static
            ' route" gives ".../search/static_route/". A Nothing term throws here.
            Dim target As Activity = New Activity With {.id = New Uri(String.Format("http://selnero.com/search/{0}/", Uri.EscapeDataString(Term.Replace(" ", "_"))))
            }
            target.definition = New ActivityDefinition With {
                .type = New Uri("http://selnero.com/search")
            }
            target.definition.extensions = New Extensions(extensions)

            Dim toReturn As Statement = New Statement With {
                .actor = actor,
                .verb = verb,
                .target = target,
                .timestamp = Me.TimeStamp}

            Return toReturn
        End Function
    End Class
End Namespace
