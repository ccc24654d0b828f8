Imports TinCan

Namespace Caching

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' </summary>
    Public Class LabCompleted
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
        ''' Gets or sets the result of the lab.
        ''' </summary>
        ''' <value>System.Double.</value>
        ''' <returns>Lab result.</returns>
        Public Property Result As Double

        ''' <summary>
        ''' Converts this object to a <see cref="Statement"/>.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToTinCanStatement() As Statement

            Dim LabResultJson = "FF"

            Dim actor As Agent = New Agent With {
            .name = Email,
            .mbox = TinCanMbox}

            Dim verb As Verb = New Verb With {
                .id = New Uri("http://adlnet.gov/expapi/verbs/completed"),
                .display = New LanguageMap()
            }

            verb.display.Add("en-US", "completed")

            'Add activity extensions.
            Dim extensions = New Newtonsoft.Json.Linq.JObject
            AddActivityExtensions(extensions)

            Dim target As Activity = New Activity With {.id = New Uri(String.Format("http://selnero.com/labActivity/{0}/", LabName.Replace(" ", "_")))
            }
            target.definition = New ActivityDefinition With {
                .type = New Uri("http://selnero.com/labActivity/lab")
            }
            target.definition.extensions = New Extensions(extensions)

            ' Completion is always true. Success requires Result of at least 1, so 0.8 gives
            ' success False with a scaled score of 0.8.
            Dim labResult = New Result With {
                .completion = True,
                .success = Result >= 1
            }

            ' Result is passed unchanged as the scaled score, which xAPI limits to -1 through 1.
            ' Callers must therefore supply a fraction, not a percentage.
            labResult.score = New Score With {
                .scaled = Result
            }

            Dim toReturn As Statement = New Statement With {
                .actor = actor,
                .verb = verb,
                .target = target,
                .result = labResult,
                .timestamp = Me.TimeStamp
                }

            Dim LabScoreString As New Json.StringOfJSON(LabResultJson)

            Return toReturn
        End Function
    End Class

End Namespace
