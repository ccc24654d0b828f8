' Implements a SOAP client for a remote file-access service. Each remote operation has a blocking
' method, which sends its arguments through Invoke and casts element 0 of the result array to the
' return type. It also has a pair of asynchronous methods that start InvokeAsync with a
' per-operation callback; when the call finishes, that callback raises the matching Completed
' event. The constructor, the Url setter and the UseDefaultCredentials setter share one flag.
' Through that flag, default credentials are switched on automatically for a localhost endpoint on
' a port of 1024 or higher, and switched off again when the endpoint moves away from such an
' address, unless the caller set credentials themselves.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ExSimFileAccessServices
    
    ''' <summary>
    ''' The binding name and namespace must match the service description, because every operation's
    ''' SOAP action and request and response elements sit in that namespace. The
    ''' SoapHttpClientProtocol base class does the XML serialization and HTTP transport, and it
    ''' tracks pending asynchronous calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ExSimFileAccessSoap", [Namespace]:="http://services.example/ExSimFileAccess/")>  _
    Public Class ExSimFileAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks are cached one per operation. Each is null until the first
        ''' asynchronous call of its operation creates it, and it is then reused by every later call
        ''' on this instance.
        ''' </summary>
        Private TestingEquOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestAsBytesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestAsBytesWithCompressedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestAsObjsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestExamDownloadPackageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestSupportFilesDownloadPackageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestNSXDownloadPackageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CleanupPackageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequestApplicationUpdateDownloadPackageOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Is False only while default credentials were switched on by the constructor for a local
        ''' endpoint. Is True once the caller assigns UseDefaultCredentials, or when the starting
        ''' endpoint was not local. While it is True, the Url setter leaves credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint address comes from application settings, so changing the service location
        ''' needs no code change.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowing Url setter below rather than straight to
            ' the base property.
            Me.Url = My.MySettings.Default.Selnero_Shared_WebRefs_ExSimFileAccessServices_ExSimFileAccess
            ' A local endpoint turns default credentials on. The public property setter called on
            ' the next line also sets the flag to True, so the flag must be reset to False
            ' afterwards. If these two steps ran in the other order, the flag would stay True and
            ' a later move to a remote URL would keep the credentials.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote starting endpoint counts as an explicit choice, so later Url changes
                ' never alter credentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' The base property is hidden with Shadows rather than overridden, so this logic runs only
        ''' when the object is used through this class's type. Code holding a base-class reference
        ''' reaches the base property directly and skips it.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False; the public setter
                    ' would mark the choice as explicit.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored only after the check, because the check has to read
                ' the old address from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even of the current value, counts as the caller's own choice. It stops
        ''' the Url setter from changing credentials later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event fires once for each finished asynchronous call of its operation, whether the
        ''' call succeeded, failed or was cancelled; the outcome travels in the event arguments.
        ''' </summary>
        Public Event TestingEquCompleted As TestingEquCompletedEventHandler
        
        Public Event TestAsBytesCompleted As TestAsBytesCompletedEventHandler
        
        Public Event TestAsBytesWithCompressedCompleted As TestAsBytesWithCompressedCompletedEventHandler
        
        Public Event TestAsObjsCompleted As TestAsObjsCompletedEventHandler
        
        Public Event RequestExamDownloadPackageCompleted As RequestExamDownloadPackageCompletedEventHandler
        
        Public Event RequestSupportFilesDownloadPackageCompleted As RequestSupportFilesDownloadPackageCompletedEventHandler
        
        Public Event RequestNSXDownloadPackageCompleted As RequestNSXDownloadPackageCompletedEventHandler
        
        Public Event CleanupPackageCompleted As CleanupPackageCompletedEventHandler
        
        Public Event RequestApplicationUpdateDownloadPackageCompleted As RequestApplicationUpdateDownloadPackageCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped style: the request is one element named after the operation,
        ''' with one child per parameter, and the response is wrapped the same way. A SOAP fault
        ''' returned by the service surfaces as an exception from Invoke instead of a result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/TestingEqu", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestingEqu() As Boolean
            ' New Object(-1) {} is a zero-length array, because this operation takes no
            ' parameters.
            Dim results() As Object = Me.Invoke("TestingEqu", New Object(-1) {})
            ' Option Strict Off lets the cast compile without an explicit conversion check. If the
            ' response carries no value, converting Nothing to Boolean gives False.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Convenience overload that starts the call with no user state object.
        ''' </summary>
        Public Overloads Sub TestingEquAsync()
            Me.TestingEquAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState given here comes back in the Completed event arguments, and it is the key
        ''' that CancelAsync uses to find this call. The method returns as soon as the request is
        ''' started.
        ''' </summary>
        Public Overloads Sub TestingEquAsync(ByVal userState As Object)
            If (Me.TestingEquOperationCompleted Is Nothing) Then
                Me.TestingEquOperationCompleted = AddressOf Me.OnTestingEquOperationCompleted
            End If
            Me.InvokeAsync("TestingEqu", New Object(-1) {}, Me.TestingEquOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The base class posts this through the SendOrPostCallback, so it runs on the
        ''' synchronization context captured when InvokeAsync was called, for example a UI thread.
        ''' TestingEquCompletedEvent is the hidden delegate field Visual Basic creates for the
        ''' event. When it is Nothing, nobody is subscribed and no event arguments are built.
        ''' </summary>
        Private Sub OnTestingEquOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestingEquCompletedEvent) Is Nothing) Then
                ' The argument is always the InvokeCompletedEventArgs supplied by the base class,
                ' so the cast is expected to succeed.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw results array, error, cancellation flag and user state are passed
                ' through unchanged; any typed result is read from the results array inside the
                ' event-argument class.
                RaiseEvent TestingEquCompleted(Me, New TestingEquCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XmlElement attribute with base64Binary makes the byte array travel as base64 text
        ''' inside one XML element, not as an array of numeric elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/TestAsBytes", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestAsBytes(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal clientManifestBytes() As Byte) As DownloadPackageInfo
            ' A null array is passed to the serializer as is; the proxy does no checking of its
            ' own.
            Dim results() As Object = Me.Invoke("TestAsBytes", New Object() {clientManifestBytes})
            Return CType(results(0),DownloadPackageInfo)
        End Function
        
        ''' <summary>
        ''' Same as the two-argument overload, with Nothing as user state.
        ''' </summary>
        Public Overloads Sub TestAsBytesAsync(ByVal clientManifestBytes() As Byte)
            Me.TestAsBytesAsync(clientManifestBytes, Nothing)
        End Sub
        
        ''' <summary>
        ''' The manifest bytes go into the request when it is built, so changing the array after
        ''' this call may race with serialization.
        ''' </summary>
        Public Overloads Sub TestAsBytesAsync(ByVal clientManifestBytes() As Byte, ByVal userState As Object)
            If (Me.TestAsBytesOperationCompleted Is Nothing) Then
                Me.TestAsBytesOperationCompleted = AddressOf Me.OnTestAsBytesOperationCompleted
            End If
            Me.InvokeAsync("TestAsBytes", New Object() {clientManifestBytes}, Me.TestAsBytesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion path for TestAsBytes. It only wraps the base-class results for subscribers.
        ''' </summary>
        Private Sub OnTestAsBytesOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestAsBytesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestAsBytesCompleted(Me, New TestAsBytesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The proxy does not compress anything. The caller must supply bytes that are already
        ''' compressed in whatever format the service expects, and the proxy only base64-encodes
        ''' them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/TestAsBytesWithCompressed", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestAsBytesWithCompressed(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal compressedClientManifestBytes() As Byte) As DownloadPackageInfo
            ' The argument array has a single element, matching the single declared parameter.
            Dim results() As Object = Me.Invoke("TestAsBytesWithCompressed", New Object() {compressedClientManifestBytes})
            Return CType(results(0),DownloadPackageInfo)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing user state.
        ''' </summary>
        Public Overloads Sub TestAsBytesWithCompressedAsync(ByVal compressedClientManifestBytes() As Byte)
            Me.TestAsBytesWithCompressedAsync(compressedClientManifestBytes, Nothing)
        End Sub
        
        ''' <summary>
        ''' Shares the lazy-callback pattern: the first call creates the delegate and later calls
        ''' reuse it.
        ''' </summary>
        Public Overloads Sub TestAsBytesWithCompressedAsync(ByVal compressedClientManifestBytes() As Byte, ByVal userState As Object)
            If (Me.TestAsBytesWithCompressedOperationCompleted Is Nothing) Then
                Me.TestAsBytesWithCompressedOperationCompleted = AddressOf Me.OnTestAsBytesWithCompressedOperationCompleted
            End If
            Me.InvokeAsync("TestAsBytesWithCompressed", New Object() {compressedClientManifestBytes}, Me.TestAsBytesWithCompressedOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises TestAsBytesWithCompressedCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnTestAsBytesWithCompressedOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestAsBytesWithCompressedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestAsBytesWithCompressedCompleted(Me, New TestAsBytesWithCompressedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The manifest parameter has no base64 attribute, so the XmlSerializer writes each array
        ''' element as structured XML.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/TestAsObjs", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestAsObjs(ByVal clientManifest() As SelneroFileInfo) As DownloadPackageInfo
            ' Each SelneroFileInfo element is serialized as XML, unlike the byte-array test
            ' calls.
            Dim results() As Object = Me.Invoke("TestAsObjs", New Object() {clientManifest})
            ' The returned DownloadPackageInfo is rebuilt from the response XML by the
            ' XmlSerializer.
            Return CType(results(0),DownloadPackageInfo)
        End Function
        
        ''' <summary>
        ''' Forwards with no user state.
        ''' </summary>
        Public Overloads Sub TestAsObjsAsync(ByVal clientManifest() As SelneroFileInfo)
            Me.TestAsObjsAsync(clientManifest, Nothing)
        End Sub
        
        ''' <summary>
        ''' The manifest array reference is held until the request is serialized.
        ''' </summary>
        Public Overloads Sub TestAsObjsAsync(ByVal clientManifest() As SelneroFileInfo, ByVal userState As Object)
            If (Me.TestAsObjsOperationCompleted Is Nothing) Then
                Me.TestAsObjsOperationCompleted = AddressOf Me.OnTestAsObjsOperationCompleted
            End If
            Me.InvokeAsync("TestAsObjs", New Object() {clientManifest}, Me.TestAsObjsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for TestAsObjs.
        ''' </summary>
        Private Sub OnTestAsObjsOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestAsObjsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestAsObjsCompleted(Me, New TestAsObjsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The four arguments are matched by position to this method's parameters. The order in the
        ''' object array must therefore match the signature exactly, or values end up serialized
        ''' under the wrong element names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/RequestExamDownloadPackage", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequestExamDownloadPackage(ByVal clientCreds As SelneroCredentials, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal asDemo As Boolean) As DownloadPackageInfo
            ' clientCreds, sku, uniqueKey and asDemo are sent in declared order; uniqueKey is
            ' base64-encoded.
            Dim results() As Object = Me.Invoke("RequestExamDownloadPackage", New Object() {clientCreds, sku, uniqueKey, asDemo})
            Return CType(results(0),DownloadPackageInfo)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RequestExamDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal asDemo As Boolean)
            Me.RequestExamDownloadPackageAsync(clientCreds, sku, uniqueKey, asDemo, Nothing)
        End Sub
        
        ''' <summary>
        ''' The synchronous and asynchronous forms must build the same argument array, because both
        ''' are matched to the parameters of RequestExamDownloadPackage.
        ''' </summary>
        Public Overloads Sub RequestExamDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal asDemo As Boolean, ByVal userState As Object)
            If (Me.RequestExamDownloadPackageOperationCompleted Is Nothing) Then
                Me.RequestExamDownloadPackageOperationCompleted = AddressOf Me.OnRequestExamDownloadPackageOperationCompleted
            End If
            Me.InvokeAsync("RequestExamDownloadPackage", New Object() {clientCreds, sku, uniqueKey, asDemo}, Me.RequestExamDownloadPackageOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the finished call's outcome in RequestExamDownloadPackageCompletedEventArgs for
        ''' subscribers.
        ''' </summary>
        Private Sub OnRequestExamDownloadPackageOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestExamDownloadPackageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequestExamDownloadPackageCompleted(Me, New RequestExamDownloadPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same kind of credentials and sku as the exam request, but sends a compressed
        ''' manifest instead of a key.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/RequestSupportFilesDownloadPackage", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequestSupportFilesDownloadPackage(ByVal clientCreds As SelneroCredentials, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal compressedClientManifestBytes() As Byte) As DownloadPackageInfo
            ' Three arguments, in signature order.
            Dim results() As Object = Me.Invoke("RequestSupportFilesDownloadPackage", New Object() {clientCreds, sku, compressedClientManifestBytes})
            Return CType(results(0),DownloadPackageInfo)
        End Function
        
        ''' <summary>
        ''' Forwards with no user state.
        ''' </summary>
        Public Overloads Sub RequestSupportFilesDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal sku As String, ByVal compressedClientManifestBytes() As Byte)
            Me.RequestSupportFilesDownloadPackageAsync(clientCreds, sku, compressedClientManifestBytes, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the call and returns immediately; the result arrives through
        ''' RequestSupportFilesDownloadPackageCompleted.
        ''' </summary>
        Public Overloads Sub RequestSupportFilesDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal sku As String, ByVal compressedClientManifestBytes() As Byte, ByVal userState As Object)
            If (Me.RequestSupportFilesDownloadPackageOperationCompleted Is Nothing) Then
                Me.RequestSupportFilesDownloadPackageOperationCompleted = AddressOf Me.OnRequestSupportFilesDownloadPackageOperationCompleted
            End If
            Me.InvokeAsync("RequestSupportFilesDownloadPackage", New Object() {clientCreds, sku, compressedClientManifestBytes}, Me.RequestSupportFilesDownloadPackageOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Does nothing when no handler is attached.
        ''' </summary>
        Private Sub OnRequestSupportFilesDownloadPackageOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestSupportFilesDownloadPackageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequestSupportFilesDownloadPackageCompleted(Me, New RequestSupportFilesDownloadPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same as the exam request but without the demo flag. uniqueKey is sent as base64.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/RequestNSXDownloadPackage", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequestNSXDownloadPackage(ByVal clientCreds As SelneroCredentials, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As DownloadPackageInfo
            ' Argument order is clientCreds, sku, uniqueKey.
            Dim results() As Object = Me.Invoke("RequestNSXDownloadPackage", New Object() {clientCreds, sku, uniqueKey})
            Return CType(results(0),DownloadPackageInfo)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RequestNSXDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal sku As String, ByVal uniqueKey() As Byte)
            Me.RequestNSXDownloadPackageAsync(clientCreds, sku, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback delegate is created on first use.
        ''' </summary>
        Public Overloads Sub RequestNSXDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RequestNSXDownloadPackageOperationCompleted Is Nothing) Then
                Me.RequestNSXDownloadPackageOperationCompleted = AddressOf Me.OnRequestNSXDownloadPackageOperationCompleted
            End If
            Me.InvokeAsync("RequestNSXDownloadPackage", New Object() {clientCreds, sku, uniqueKey}, Me.RequestNSXDownloadPackageOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RequestNSXDownloadPackageCompleted with the wrapped results.
        ''' </summary>
        Private Sub OnRequestNSXDownloadPackageOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestNSXDownloadPackageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequestNSXDownloadPackageCompleted(Me, New RequestNSXDownloadPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Inside this method the url parameter hides the class's Url property, because Visual
        ''' Basic names are case-insensitive. The value is sent to the service as an argument; the
        ''' endpoint address is not changed.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/CleanupPackage", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CleanupPackage(ByVal clientCreds As SelneroCredentials, ByVal url As String, ByVal hash As String) As Boolean
            ' The boolean result is element 0 of the response array.
            Dim results() As Object = Me.Invoke("CleanupPackage", New Object() {clientCreds, url, hash})
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Forwards with no user state.
        ''' </summary>
        Public Overloads Sub CleanupPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal url As String, ByVal hash As String)
            Me.CleanupPackageAsync(clientCreds, url, hash, Nothing)
        End Sub
        
        ''' <summary>
        ''' The url here is again the SOAP argument, not the endpoint.
        ''' </summary>
        Public Overloads Sub CleanupPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal url As String, ByVal hash As String, ByVal userState As Object)
            If (Me.CleanupPackageOperationCompleted Is Nothing) Then
                Me.CleanupPackageOperationCompleted = AddressOf Me.OnCleanupPackageOperationCompleted
            End If
            Me.InvokeAsync("CleanupPackage", New Object() {clientCreds, url, hash}, Me.CleanupPackageOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CleanupPackageCompleted when subscribed.
        ''' </summary>
        Private Sub OnCleanupPackageOperationCompleted(ByVal arg As Object)
            If (Not (Me.CleanupPackageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CleanupPackageCompleted(Me, New CleanupPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' fromBeta is sent as an XML boolean, and the compressed manifest as base64.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/ExSimFileAccess/RequestApplicationUpdateDownloadPackage", RequestNamespace:="http://services.example/ExSimFileAccess/", ResponseNamespace:="http://services.example/ExSimFileAccess/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequestApplicationUpdateDownloadPackage(ByVal clientCreds As SelneroCredentials, ByVal fromBeta As Boolean, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal compressedClientManifestBytes() As Byte) As DownloadPackageInfo
            ' Argument order is clientCreds, fromBeta, compressedClientManifestBytes.
            Dim results() As Object = Me.Invoke("RequestApplicationUpdateDownloadPackage", New Object() {clientCreds, fromBeta, compressedClientManifestBytes})
            Return CType(results(0),DownloadPackageInfo)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RequestApplicationUpdateDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal fromBeta As Boolean, ByVal compressedClientManifestBytes() As Byte)
            Me.RequestApplicationUpdateDownloadPackageAsync(clientCreds, fromBeta, compressedClientManifestBytes, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses the same lazy-callback pattern as the other operations.
        ''' </summary>
        Public Overloads Sub RequestApplicationUpdateDownloadPackageAsync(ByVal clientCreds As SelneroCredentials, ByVal fromBeta As Boolean, ByVal compressedClientManifestBytes() As Byte, ByVal userState As Object)
            If (Me.RequestApplicationUpdateDownloadPackageOperationCompleted Is Nothing) Then
                Me.RequestApplicationUpdateDownloadPackageOperationCompleted = AddressOf Me.OnRequestApplicationUpdateDownloadPackageOperationCompleted
            End If
            Me.InvokeAsync("RequestApplicationUpdateDownloadPackage", New Object() {clientCreds, fromBeta, compressedClientManifestBytes}, Me.RequestApplicationUpdateDownloadPackageOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the completion for RequestApplicationUpdateDownloadPackageCompleted subscribers.
        ''' </summary>
        Private Sub OnRequestApplicationUpdateDownloadPackageOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequestApplicationUpdateDownloadPackageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequestApplicationUpdateDownloadPackageCompleted(Me, New RequestApplicationUpdateDownloadPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending call started with this userState. Its Completed event still fires,
        ''' with Cancelled set to True. Calls started without a user state share the key Nothing.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null URL is treated as not local, which lets the Url setter handle a base URL that
            ' was never set.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri requires an absolute address. A relative or malformed string throws
            ' UriFormatException, which propagates to the constructor or the Url setter that made
            ' the call.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' When the URL names no port, Uri.Port reports the scheme's default, 80 for http, so a
            ' plain localhost URL fails this test.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
