Imports System.Xml.Serialization
Imports TinCan
Imports Newtonsoft.Json.Linq

Namespace Caching

    ''' <summary>
    ''' Every concrete subclass must be listed so XmlSerializer can read and write cached items
    ''' typed as the abstract base. A new statement type not added here cannot be serialized.
    ''' </summary>
    <XmlInclude(GetType(RunTopology))>
    <XmlInclude(GetType(OptedOut))>
    <XmlInclude(GetType(Searched))>
    <XmlInclude(GetType(LabCompleted))>
    <XmlInclude(GetType(LabResumed))>
    <XmlInclude(GetType(ApplicationEvent))>
    <XmlInclude(GetType(LabAttempted))>
    <XmlInclude(GetType(DocumentConsumed))>
    Public MustInherit Class NetSimStatement
        Implements Selnero.OfflineDataCache.TinCan.ITinCanable

#Region "Constructors"
        ''' <summary>
        ''' Taken in UTC when the action happens, not when it is uploaded. On deserialization the
        ''' stored value replaces this one, because the serializer sets the property after
        ''' construction.
        ''' </summary>
        Public Sub New()
            TimeStamp = DateTime.UtcNow
        End Sub
#End Region

#Region "TinCanable"

        ''' <summary>
        ''' Gets or sets the user name.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property Username As String

        ''' <summary>
        ''' Gets or sets the user email.
        ''' </summary>
        ''' <value>System.String.</value>
        ''' <returns>Email or null if logged in as a guest</returns>
        Public Property Email As String

        ''' <summary>
        ''' Gets or sets the time stamp.
        ''' </summary>
        ''' <value>System.DateTime.</value>
        ''' <returns>The time when this event was fired.</returns>
        Public Property TimeStamp As DateTime

        ''' <summary>
        ''' Gets the user mbox.
        ''' </summary>
        ''' <value>System.String.</value>
        ''' <returns>Mbox identifier.</returns>
        Protected ReadOnly Property TinCanMbox As String
            Get
                Return String.Format("mailto:{0}", Me.Email)
            End Get
        End Property

        ''' <summary>
        ''' Converts this object to a <see cref="Statement"/>.
        ''' </summary>
        ''' <returns></returns>
        Public MustOverride Function ToTinCanStatement() As Statement Implements Selnero.OfflineDataCache.TinCan.ITinCanable.ToTinCanStatement

        ''' <summary>
        ''' Adds activity extensions.
        ''' </summary>
        ''' <param name="extensions">The extensions JObject to manipulate.</param>
        Protected Sub AddActivityExtensions(extensions As JObject)
            ' Each value is wrapped in quotes before parsing so it becomes a JSON string token.
            ' For OS version 6.1.7601 the major.minor value is "6.1". JObject.Add throws if a key
            ' already exists, so the passed object must not already hold these keys.
            Dim softwareVersion = My.Application.Info.Version.ToString
            extensions.Add("http://selnero.com/extensions/NetSim/SoftwareVersion", JToken.Parse(String.Format("""{0}""", softwareVersion)))
            extensions.Add("http://selnero.com/extensions/WindowsVersion", JToken.Parse(String.Format("""{0}""", Environment.OSVersion)))
            extensions.Add("http://selnero.com/extensions/WindowsMajorMinorVersion", JToken.Parse(String.Format("""{0}.{1}""", Environment.OSVersion.Version.Major, Environment.OSVersion.Version.Minor)))
        End Sub

#End Region

    End Class

#Region "Subclasses"

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' </summary>
    Public Class DocumentConsumed
        Inherits NetSimStatement

        ''' <summary>
        ''' Gets or sets the document name.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property DocumentName As String

        ''' <summary>
        ''' Converts this object to a <see cref="Statement" />.
        ''' </summary>
        ''' <returns>The converted tincan statement.</returns>
        Public Overrides Function ToTinCanStatement() As Statement
            ' The agent's name and mbox both come from Email.
            Dim actor As Agent = New Agent With {
                .name = Email,
                .mbox = TinCanMbox}

            Dim verb As Verb = New Verb With {
                .id = New Uri("http://activitystrea.ms/schema/1.0/consume"),
                .display = New LanguageMap()
            }

            verb.display.Add("en-US", "consumed")

            'Add activity extensions.
            Dim extensions = New JObject
            AddActivityExtensions(extensions)

            ' Spaces become underscores so the name fits in the URI path. Example: "User Guide"
            ' gives ".../document/User_Guide/". A Nothing DocumentName throws here.
            Dim target As Activity = New Activity With {.id = New Uri(String.Format("http://selnero.com/document/{0}/", DocumentName.Replace(" ", "_")))
            }
            target.definition = New ActivityDefinition With {
                .type = New Uri("http://selnero.com/document")
            }
            target.definition.extensions = New TinCan.Extensions(extensions)

            Dim toReturn As Statement = New Statement With {
                .actor = actor,
                .verb = verb,
                .target = target,
                .timestamp = Me.TimeStamp
            }

            Return toReturn
        End Function

    End Class

#End Region


End Namespace
