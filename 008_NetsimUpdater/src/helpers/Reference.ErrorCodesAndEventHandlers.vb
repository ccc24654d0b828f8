' Defines the error codes the update service reports for file-access requests, plus one completion
' delegate per asynchronous operation in this namespace. The enum is mapped by XML serialization
' under the stated namespace, which writes and reads members by name, so the member names must
' match the service's schema. The delegates only fix the sender and the matching event-args type
' passed to completion handlers.
Namespace helpers

''' <summary>
''' Values 0 to 6 are explicit. A service reply carrying a name outside this list cannot be
''' deserialized into the enum, so a new service code needs a member here before it can be received.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers")> _
Public Enum FileAccessErrorCodes As Integer
    ''' <summary>
    ''' Zero is the default of any unset FileAccessErrorCodes variable. An uninitialised code
    ''' therefore reads as a bad username or password rather than as no error.
    ''' </summary>
    INVALID_USERNAME_PASSWORD = 0
    NO_LICENSE_FOR_PRODUCT = 1
    MACHINE_NOT_AUTHORIZED_FOR_PRODUCT = 2
    PROGRAM_UPDATE_NEEDED = 3
    FILE_NOT_FOUND = 4
    ''' <summary>
    ''' This value sits among the error codes, so not every value of this enum denotes a failure.
    ''' Code branching on the enum has to treat it separately.
    ''' </summary>
    NO_UPDATE_NEEDED = 5
    UNSPECIFIED_ERROR = 6
End Enum

''' <summary>
''' Each delegate from here on pairs one operation with its own event-args type, so handler and args
''' names must come from the same operation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getApplicationPackageSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getApplicationPackageSOAPMessageSizeCompletedEventArgs)

''' <summary>
''' getApplicationUpdateErrorCodeAsInteger and getApplicationUpdateErrorCode are separate
''' operations. Each has its own args type, so a handler for one cannot be attached to the other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getApplicationUpdateErrorCodeAsIntegerCompletedEventHandler(ByVal sender As Object, ByVal e As getApplicationUpdateErrorCodeAsIntegerCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getApplicationUpdateErrorCodeCompletedEventHandler(ByVal sender As Object, ByVal e As getApplicationUpdateErrorCodeCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getApplicationUpdateSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getApplicationUpdateSOAPMessageSizeCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getForumURLByVendorCompletedEventHandler(ByVal sender As Object, ByVal e As getForumURLByVendorCompletedEventArgs)

''' <summary>
''' This delegate is a different type from the getApplicationPackageSOAPMessageSize one above, even
''' though the two operation names differ only by the prefix.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventArgs)

''' <summary>
''' The compressed and uncompressed test-size operations (here and below, for both Retrieve and
''' Update) each have their own handler type and are not interchangeable.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getRetrieveCompressedTestSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getRetrieveCompressedTestSOAPMessageSizeCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getRetrieveTestSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getRetrieveTestSOAPMessageSizeCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getShoppingCartLinkForOldProductIDCompletedEventHandler(ByVal sender As Object, ByVal e As getShoppingCartLinkForOldProductIDCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getSupportFilesSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getSupportFilesSOAPMessageSizeCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getUpdateCompressedTestSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getUpdateCompressedTestSOAPMessageSizeCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getUpdateTestSOAPMessageSizeCompletedEventHandler(ByVal sender As Object, ByVal e As getUpdateTestSOAPMessageSizeCompletedEventArgs)

''' <summary>
''' getWhatsNewAll and getWhatsNew are two operations with two handler types, so choose by the
''' operation actually called.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getWhatsNewAllCompletedEventHandler(ByVal sender As Object, ByVal e As getWhatsNewAllCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub getWhatsNewCompletedEventHandler(ByVal sender As Object, ByVal e As getWhatsNewCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub isApplicationUpdateRequiredCompletedEventHandler(ByVal sender As Object, ByVal e As isApplicationUpdateRequiredCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub isPlatformUpdateNeededCompletedEventHandler(ByVal sender As Object, ByVal e As isPlatformUpdateNeededCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub testProxySettingsCompletedEventHandler(ByVal sender As Object, ByVal e As testProxySettingsCompletedEventArgs)

End Namespace
