' Error codes a file access helper service can return, covering credential, license and machine
' authorization failures, update states, missing files and unspecified errors, exchanged as XML.
Option Strict On
Option Explicit On

#Region "Module Imports"

Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

#End Region

Namespace HelperServices
    ''' <summary>
    ''' This XML namespace differs from that of the other service enums; XmlSerializer matches
    ''' namespace and member name together, so neither may change on one side alone.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"), _
   System.SerializableAttribute(), _
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.tests.us/StandAloneTestEngineServices/Helpers")> _
    Public Enum FileAccessErrorCodes

        '''<remarks/>
        INVALID_USERNAME_PASSWORD

        '''<remarks/>
        NO_LICENSE_FOR_PRODUCT

        '''<remarks/>
        MACHINE_NOT_AUTHORIZED_FOR_PRODUCT

        '''<remarks/>
        PROGRAM_UPDATE_NEEDED

        '''<remarks/>
        FILE_NOT_FOUND

        '''<remarks/>
        NO_UPDATE_NEEDED

        '''<remarks/>
        UNSPECIFIED_ERROR
    End Enum
End Namespace
