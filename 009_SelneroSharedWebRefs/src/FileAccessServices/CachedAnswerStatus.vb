' Two-way choice, exchanged as XML, between keeping the answer value already set and fetching a
' new one.
Option Strict On
Option Explicit On

#Region "Module Imports"
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

#End Region

Namespace FileAccessServices
    ''' <summary>
    ''' Members travel by name, so these spellings must match the service's schema exactly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>
    Public Enum CachedAnswerStatus

        '''<remarks/>
        UseCurrentlySetAnswerValue

        '''<remarks/>
        GetNewAnswerValue

    End Enum
End Namespace
