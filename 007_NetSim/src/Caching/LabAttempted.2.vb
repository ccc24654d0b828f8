Imports TinCan

Namespace Caching

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' http://www.adlnet.gov/tla-initiatives/MASS
    ''' </summary>
    Public Class LabAttempted
        Inherits NetSimStatement

        ''' <summary>
        ''' Gets or sets the name of the lab.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property LabName As String

        ''' <summary>
        ''' Gets or sets the name of labpack in which the lab lives.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property LabPack As String

        ''' <summary>
        ''' Converts this object to a <see cref="Statement" />.
        ''' </summary>
        ''' <returns>The converted tincan statement.</returns>
        Public Overrides Function ToTinCanStatement() As Statement
            ' LabPack is never placed in the statement. The same lab name in two labpacks
            ' therefore yields the same activity.
            Dim actor As Agent = New Agent With {
                .name = Email,
                .mbox = TinCanMbox}

            ' The verb id comes from the ADL xAPI verb vocabulary.
            Dim verb As Verb = New Verb With {
                .id = New Uri("http://adlnet.gov/expapi/verbs/attempted"),
                .display = New LanguageMap()
            }

            verb.display.Add("en-US", "attempted")

            'Add activity extensions.
            Dim extensions = New Newtonsoft.Json.Linq.JObject
            AddActivityExtensions(extensions)

            ' Example: "Lab 1" gives ".../labActivity/Lab_1/". LabResumed and LabCompleted build
            ' the same id, so all three statements refer to one activity. A Nothing LabName throws
            ' here.
            Dim target As Activity = New Activity With {.id = New Uri(String.Format("http://selnero.com/labActivity/{0}/", LabName.Replace(" ", "_")))
            }
            target.definition = New ActivityDefinition With {
                .type = New Uri("http://selnero.com/labActivity/lab")
            }
            target.definition.extensions = New Extensions(extensions)

            Dim toReturn As Statement = New Statement With {
                .actor = actor,
                .verb = verb,
                .target = target,
                .timestamp = Me.TimeStamp
            }

            Return toReturn
        End Function
    End Class

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' http://www.adlnet.gov/tla-initiatives/MASS
    ''' </summary>
    Public Class LabResumed
        Inherits LabAttempted

        ''' <summary>
        ''' Converts this object to a <see cref="Statement" />.
        ''' </summary>
        ''' <returns>The converted tincan statement.</returns>
        Public Overrides Function ToTinCanStatement() As Statement
            ' LabResumed inherits LabName and LabPack but repeats the whole conversion. Only the
            ' verb differs, so a change to the activity id or extensions must be made in both
            ' classes.
            Dim actor As Agent = New Agent With {
                .name = Email,
                .mbox = TinCanMbox}

            Dim verb As Verb = New Verb With {
                .id = New Uri("http://adlnet.gov/expapi/verbs/resumed"),
                .display = New LanguageMap()
            }

            verb.display.Add("en-US", "resumed")

            'Add activity extensions.
            Dim extensions = New Newtonsoft.Json.Linq.JObject
            AddActivityExtensions(extensions)

            Dim target As Activity = New Activity With {.id = New Uri(String.Format("http://selnero.com/labActivity/{0}/", LabName.Replace(" ", "_")))
            }
            target.definition = New ActivityDefinition With {
                .type = New Uri("http://selnero.com/labActivity/lab")
            }
            target.definition.extensions = New Extensions(extensions)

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
