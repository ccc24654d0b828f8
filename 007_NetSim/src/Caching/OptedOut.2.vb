' Builds the xAPI statement recorded when a user opts out of caching. The actor is the user's
' email with a mailto mbox, the verb is "terminated", and the object is one fixed caching activity
' carrying the version extensions added by the base class.
Imports TinCan

Namespace Caching

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' </summary>
    Public Class OptedOut
        Inherits NetSimStatement

        ''' <summary>
        ''' Converts this object to a <see cref="Statement" />.
        ''' </summary>
        ''' <returns>The converted tincan statement.</returns>
        Public Overrides Function ToTinCanStatement() As Statement
            ' TinCanMbox formats Email into "mailto:{0}", so a Nothing email gives just "mailto:".
            Dim actor As Agent = New Agent With {
                .name = Email,
                .mbox = TinCanMbox}

            Dim verb As Verb = New Verb With {
                .id = New Uri("http://adlnet.gov/expapi/verbs/terminated"),
                .display = New LanguageMap()
            }

            verb.display.Add("en-US", "terminated")

            'Add activity extensions.
            Dim extensions = New Newtonsoft.Json.Linq.JObject
            AddActivityExtensions(extensions)

            ' The id is fixed and built from no property, so every opt-out statement targets the
            ' same activity.
            Dim target As Activity = New Activity With {.id = New Uri("http://selnero.com/userExperienceCaching/")
            }
            target.definition = New ActivityDefinition With {
                .type = New Uri("http://selnero.com/userExperienceCaching/")
            }
            target.definition.extensions = New Extensions(extensions)

            ' TimeStamp is set in UTC when the event object is constructed, so the statement keeps
            ' that time however late it is uploaded.
            Dim toReturn As Statement = New Statement With {
                .actor = actor,
                .verb = verb,
                .target = target,
                .timestamp = Me.TimeStamp
            }

            Return toReturn
        End Function
    End Class
End Namespace
