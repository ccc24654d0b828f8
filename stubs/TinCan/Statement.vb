' Stands in for the TinCan xAPI library's statement model (Statement, Agent, Verb, LanguageMap,
' Activity, ActivityDefinition, Extensions, Result, Score): the members the cachers call, written
' out as xAPI 1.0.3 JSON through Newtonsoft.Json.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class Statement
    Private Shared ReadOnly JsonSettings As New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore, .DateTimeZoneHandling = DateTimeZoneHandling.Utc}

    Public Property actor As Agent
    Public Property verb As Verb
    <JsonProperty("object")>
    Public Property target As Activity
    Public Property result As Result
    Public Property timestamp As DateTime?

    Public Function ToJSON(Optional pretty As Boolean = False) As String
        Return JsonConvert.SerializeObject(Me, If(pretty, Formatting.Indented, Formatting.None), JsonSettings)
    End Function
End Class

Public Class Agent
    Public ReadOnly Property objectType As String = "Agent"
    Public Property name As String
    Public Property mbox As String
End Class

Public Class Verb
    Public Property id As Uri
    Public Property display As LanguageMap
End Class

''' <summary>Language tag to text, e.g. "en-US" to "searched".</summary>
Public Class LanguageMap
    Inherits Dictionary(Of String, String)
End Class

Public Class Activity
    Public ReadOnly Property objectType As String = "Activity"
    Public Property id As Uri
    Public Property definition As ActivityDefinition
End Class

Public Class ActivityDefinition
    Public Property type As Uri
    Public Property extensions As Extensions
End Class

''' <summary>Extension IRIs to values; written as the JSON object it holds.</summary>
Public Class Extensions
    Inherits JObject

    Public Sub New(extensions As JObject)
        MyBase.New(extensions)
    End Sub
End Class

Public Class Result
    Public Property completion As Boolean?
    Public Property success As Boolean?
    Public Property score As Score
End Class

Public Class Score
    Public Property scaled As Double?
End Class
