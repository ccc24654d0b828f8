' Common base for every cached usage statement: it carries user identity and a UTC timestamp,
' registers each concrete subclass for XML serialization and supplies the helpers subclasses use
' to build xAPI actors and activity extensions.
Imports Selnero.OfflineDataCache.TinCan
Imports System.Xml.Serialization

Namespace Caching
''' <summary>
''' XmlInclude lets XmlSerializer handle the derived types through a NetSimStatement reference; a
''' subclass not listed here cannot be serialized that way.
''' </summary>
<XmlInclude(GetType(ApplicationEvent))>
<XmlInclude(GetType(DocumentConsumed))>
<XmlInclude(GetType(LabResumed))>
<XmlInclude(GetType(LabAttempted))>
<XmlInclude(GetType(Searched))>
<XmlInclude(GetType(RunTopology))>
<XmlInclude(GetType(LabCompleted))>
<XmlInclude(GetType(OptedOut))>
Public MustInherit Class NetSimStatement
    Implements ITinCanable


    Public Property Username As String
    Public Property Email As String
    ''' <summary>
    ''' The date/time in UTC time that the statement occurred.
    ''' </summary>
    Public Property TimeStamp As DateTime

    Public Sub New()
        ' XmlSerializer runs this constructor before applying stored values, so a deserialized
        ' statement keeps its recorded time.
        TimeStamp = DateTime.UtcNow
    End Sub

    Protected ReadOnly Property TinCanMbox As String
        Get
            Return $"mailto:{Email}"
        End Get
    End Property

    ''' <summary>
    ''' JObject.Add throws on a duplicate key, so each extensions object can receive these three
    ''' keys once; the OS pair is written as major.minor, such as 10.0.
    ''' </summary>
    Protected Sub AddActivityExtensions(extensions As Newtonsoft.Json.Linq.JObject)
        'Add the Software Version
        extensions.Add("http://selnero.example/extensions/NetSim/SoftwareVersion", Newtonsoft.Json.Linq.JToken.Parse($"""{My.Application.Info.Version}"""))
        'Add the OS version
        extensions.Add("http://selnero.example/extensions/WindowsVersion", Newtonsoft.Json.Linq.JToken.Parse($"""{Environment.OSVersion}"""))
        'Add the major/minor version of the OS
        extensions.Add("http://selnero.example/extensions/WindowsMajorMinorVersion", Newtonsoft.Json.Linq.JToken.Parse($"""{Environment.OSVersion.Version.Major}.{Environment.OSVersion.Version.Minor}"""))
    End Sub

    Public MustOverride Function ToTinCanStatement() As TinCan.Statement Implements ITinCanable.ToTinCanStatement

End Class

End Namespace
