Option Explicit On
Option Strict On

Namespace UserAccessServices
    ''' <summary>
    ''' The user record that userLogin returns and UpdateMailingAddress sends. No caller reads a
    ''' member of it, so it carries only its XML type name.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")> _
    Public Class User
    End Class

    ''' <summary>
    ''' The level of an ActivationResult. No caller reads a member of it.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")> _
    Public Class Level
    End Class
End Namespace
