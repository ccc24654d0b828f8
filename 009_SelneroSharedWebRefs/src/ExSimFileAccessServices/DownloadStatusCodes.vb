' Status codes a package download can report, exchanged as XML in the service's namespace so both
' sides read the same values.
Option Explicit On
Option Strict On

Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

Namespace ExSimFileAccessServices
    ''' <summary>
    ''' XmlSerializer writes members by name, so renaming one breaks the exchange; Unknown is
    ''' declared first and so is the default value zero.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18060"), _
   System.SerializableAttribute(), _
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.selnero.com/ExSimFileAccess/")> _
    Public Enum DownloadStatusCodes

        '''<remarks/>
        Unknown

        '''<remarks/>
        Success

        '''<remarks/>
        INVALID_USERNAME_PASSWORD

        '''<remarks/>
        NO_LICENSE_FOR_PRODUCT

        '''<remarks/>
        MACHINE_NOT_AUTHORIZED_FOR_PRODUCT

        '''<remarks/>
        UNSPECIFIED_ERROR

        '''<remarks/>
        INVALID_COMPRESSION

        '''<remarks/>
        NO_FILES_REQUIRED
    End Enum
End Namespace
