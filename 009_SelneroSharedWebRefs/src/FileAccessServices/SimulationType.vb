' Kinds of simulation that service messages can name, serialized as XML in the service's
' namespace.
Option Strict On
Option Explicit On

#Region "Module Imports"
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

#End Region

Namespace FileAccessServices
    ''' <summary>
    ''' XmlSerializer matches members by name, not number, so renaming one breaks agreement with the
    ''' service schema.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>
    Public Enum SimulationType

        '''<remarks/>
        NetSimXv7

        '''<remarks/>
        NetSimSDM

        '''<remarks/>
        CustomSim

    End Enum
End Namespace
