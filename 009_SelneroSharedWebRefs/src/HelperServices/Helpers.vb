Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace HelperServices
    
    ''' <summary>
    ''' SOAP client for the HelpersSoap binding. Every operation comes in four pieces: a synchronous
    ''' function built on Invoke, two Async overloads (with and without userState), a private
    ''' completion callback, and a public Completed event. All of them pass the same operation name
    ''' and arguments in the same order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="HelpersSoap", [Namespace]:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers")>  _
    Public Class Helpers
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached completion callback per operation. Each stays Nothing until that operation's
        ''' first async call.
        ''' </summary>
        Private getShoppingCartLinkForOldProductIDOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Each of these fields belongs to exactly one operation and is read only by that
        ''' operation's Async overload. Renaming an operation therefore means renaming its field,
        ''' the Nothing check, the AddressOf target and the private callback together. If any one of
        ''' them is missed, the build fails or the wrong event is raised.
        ''' </summary>
        Private getUpdateTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getUpdateCompressedTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private isApplicationUpdateRequiredOperationCompleted As System.Threading.SendOrPostCallback
        
        Private isPlatformUpdateNeededOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getRetrieveTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getRetrieveCompressedTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationPackageSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private testProxySettingsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationUpdateErrorCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationUpdateErrorCodeAsIntegerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getWhatsNewAllOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getWhatsNewOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationUpdateSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getSupportFilesSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the last per-operation callback field. An operation added to this class needs
        ''' its own field here, paired with its own event, its own pair of Async overloads and its
        ''' own private completion method.
        ''' </summary>
        Private getForumURLByVendorOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials came from a caller (True) or from the
        ''' constructor's localhost rule (False). Only the False state lets a Url change turn
        ''' credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from application settings. Assigning Url afterwards redirects every
        ''' later call made on this instance.
        ''' </summary>
        Public Sub New()
            ' The base constructor must run before the Url assignment below. That assignment reads
            ' and writes base properties through the shadowing members, and those need an
            ' initialized SoapHttpClientProtocol underneath.
            MyBase.New
            ' This assigns through the shadowing Url property while the flag still has its default
            ' False. The credential choice that follows depends only on this settings value.
            Me.Url = Global.Selnero.Shared.WebRefs.My.MySettings.Default.Selnero_Shared_WebRefs_HelperServices_Helpers
            ' A settings URL that names localhost on a high port gets the current user's default
            ' credentials. The flag is left False to mark this as automatic, so a later switch to
            ' a remote Url can undo it. Any other URL sets the flag True, which means the Url
            ' setter will never reset credentials for this instance.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through Me goes through the shadowing setter, which sets the flag True
                ' as a side effect. That is why the next line must follow this one. If the two
                ' were swapped, the flag would end up True and credentials would stay on even
                ' after a later move to a remote Url.
                Me.UseDefaultCredentials = true
                ' Example: the settings value has host localhost and port 4455. The local check
                ' returns True, credentials go on, and the flag ends False. A later Url with a
                ' remote host then passes all three tests in the Url setter, and credentials go
                ' off again.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote or low-port settings URL leaves UseDefaultCredentials at the base
                ' default, which is False. The True flag only stops the Url setter from touching
                ' credentials later. A caller who wants default credentials for a remote endpoint
                ' has to set them explicitly.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that a move away from a local endpoint can also drop credentials
        ''' that were turned on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads go straight to the base, so the value returned is simply the last one
                ' stored, whichever path stored it.
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold before credentials are dropped. Example: moving
                ' from localhost:8080 to a remote host with the flag False turns credentials off.
                ' Moving from localhost:8080 to localhost:9090 changes nothing, because the new
                ' URL is still local. AndAlso evaluates left to right, so the new value is parsed
                ' only when the first two tests pass. A malformed value throws here only in that
                ' case and leaves Url unchanged.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes to MyBase rather than Me on purpose. Going through the shadowing
                    ' property below would record this automatic reset as a caller's explicit
                    ' choice.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The old URL was already read above, before this assignment replaces it. Because
                ' Url is Shadows rather than Overrides, code that holds this object through a
                ' SoapHttpClientProtocol reference sets the base Url directly and skips the
                ' credential check.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that a caller chose the value. Reading it
        ''' returns the base value as is.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Like Url, this member is Shadows. A read or write through a base-typed reference
                ' reaches the base property directly, and such a write does not set the explicit
                ' flag.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base value is written first, then the flag. Only the constructor ever writes
                ' False to the flag, and it finishes before any caller can reach this setter. Once
                ' a caller assigns here, the flag stays True for the life of the instance.
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, even one that repeats the current value.
                ' After that, changing Url never touches credentials on this instance again.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' The Completed events are raised through the synchronization context captured when the
        ''' Async call started. When that call was made on a UI thread, handlers run on that thread.
        ''' </summary>
        Public Event getShoppingCartLinkForOldProductIDCompleted As getShoppingCartLinkForOldProductIDCompletedEventHandler
        
        ''' <summary>
        ''' A Completed event is raised only if a handler is attached when the call finishes. A
        ''' handler attached afterwards never sees that result, so attach handlers before calling
        ''' the matching Async method.
        ''' </summary>
        Public Event getUpdateTestSOAPMessageSizeCompleted As getUpdateTestSOAPMessageSizeCompletedEventHandler
        
        Public Event getUpdateCompressedTestSOAPMessageSizeCompleted As getUpdateCompressedTestSOAPMessageSizeCompletedEventHandler
        
        Public Event isApplicationUpdateRequiredCompleted As isApplicationUpdateRequiredCompletedEventHandler
        
        Public Event isPlatformUpdateNeededCompleted As isPlatformUpdateNeededCompletedEventHandler
        
        Public Event getRetrieveTestSOAPMessageSizeCompleted As getRetrieveTestSOAPMessageSizeCompletedEventHandler
        
        Public Event getRetrieveCompressedTestSOAPMessageSizeCompleted As getRetrieveCompressedTestSOAPMessageSizeCompletedEventHandler
        
        Public Event getApplicationPackageSOAPMessageSizeCompleted As getApplicationPackageSOAPMessageSizeCompletedEventHandler
        
        Public Event getNetsimx7ApplicationPackageSOAPMessageSizeCompleted As getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventHandler
        
        Public Event testProxySettingsCompleted As testProxySettingsCompletedEventHandler
        
        Public Event getApplicationUpdateErrorCodeCompleted As getApplicationUpdateErrorCodeCompletedEventHandler
        
        Public Event getApplicationUpdateErrorCodeAsIntegerCompleted As getApplicationUpdateErrorCodeAsIntegerCompletedEventHandler
        
        Public Event getWhatsNewAllCompleted As getWhatsNewAllCompletedEventHandler
        
        Public Event getWhatsNewCompleted As getWhatsNewCompletedEventHandler
        
        Public Event getApplicationUpdateSOAPMessageSizeCompleted As getApplicationUpdateSOAPMessageSizeCompletedEventHandler
        
        Public Event getSupportFilesSOAPMessageSizeCompleted As getSupportFilesSOAPMessageSizeCompletedEventHandler
        
        ''' <summary>
        ''' Every event here follows the same pattern. Its handler delegate and event-args types are
        ''' named after the operation, and its private completion method builds those arguments from
        ''' the InvokeCompletedEventArgs it receives.
        ''' </summary>
        Public Event getForumURLByVendorCompleted As getForumURLByVendorCompletedEventHandler
        
        ''' <summary>
        ''' The action URI is split across two lines only to shorten them. Once joined, it is the
        ''' binding namespace, a slash, and the operation name. Literal use with the Wrapped style
        ''' sends one request element, named after the operation in that namespace, with one child
        ''' element per parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getShoppingCartLink"& _ 
            "ForOldProductID", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getShoppingCartLinkForOldProductID(ByVal oldProductId As String) As String
            ' The string passed to Invoke must match the name of the method that carries the
            ' SoapDocumentMethodAttribute. Invoke looks the method up by that name to find its
            ' parameter and return mapping. Renaming the function without changing this string
            ' breaks the call.
            Dim results() As Object = Me.Invoke("getShoppingCartLinkForOldProductID", New Object() {oldProductId})
            ' Invoke returns one array slot for each value in the response. This operation has
            ' only a return value, so it sits at index zero. CType then turns that Object into the
            ' declared String result.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Callers who do not need to tell calls apart can use this overload. It supplies no
        ''' userState of its own.
        ''' </summary>
        Public Overloads Sub getShoppingCartLinkForOldProductIDAsync(ByVal oldProductId As String)
            ' Forwarding here keeps the delegate caching and the InvokeAsync call in one place for
            ' each operation. Only the fuller overload touches the callback field.
            Me.getShoppingCartLinkForOldProductIDAsync(oldProductId, Nothing)
        End Sub
        
        Public Overloads Sub getShoppingCartLinkForOldProductIDAsync(ByVal oldProductId As String, ByVal userState As Object)
            ' The callback delegate is created on the first async call and then reused for every
            ' later call of this operation on the same instance.
            If (Me.getShoppingCartLinkForOldProductIDOperationCompleted Is Nothing) Then
                ' AddressOf binds the delegate to this instance. Completions of calls started on
                ' this proxy are therefore routed to this proxy's own event, never to another
                ' instance's handlers.
                Me.getShoppingCartLinkForOldProductIDOperationCompleted = AddressOf Me.OngetShoppingCartLinkForOldProductIDOperationCompleted
            End If
            ' Arguments are passed by position and must follow the order of the synchronous
            ' method's parameters. A userState other than Nothing must be unique among calls still
            ' pending on this instance. Nothing may be used any number of times, but such calls
            ' cannot be singled out by CancelAsync.
            Me.InvokeAsync("getShoppingCartLinkForOldProductID", New Object() {oldProductId}, Me.getShoppingCartLinkForOldProductIDOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync calls this through a SendOrPostCallback, whose single parameter is typed
        ''' Object. The argument is the InvokeCompletedEventArgs that describes the finished call.
        ''' </summary>
        Private Sub OngetShoppingCartLinkForOldProductIDOperationCompleted(ByVal arg As Object)
            ' This reads the hidden backing field that Visual Basic creates for the Completed
            ' event. When no handler is attached, the result is dropped without building event
            ' arguments.
            If (Not (Me.getShoppingCartLinkForOldProductIDCompletedEvent) Is Nothing) Then
                ' This method is private and is reached only through the delegate cached above.
                ' Every argument it receives therefore comes from InvokeAsync, and the cast to
                ' InvokeCompletedEventArgs matches what it is given.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are forwarded unchanged. A failed call
                ' therefore reaches handlers through the event arguments, not as an exception
                ' thrown from this callback.
                RaiseEvent getShoppingCartLinkForOldProductIDCompleted(Me, New getShoppingCartLinkForOldProductIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Byte-array parameters in this operation and the later ones carry XmlElementAttribute
        ''' with DataType base64Binary. Each array therefore travels as a single base64 text element
        ''' named after its parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getUpdateTestSOAPMess"& _ 
            "ageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUpdateTestSOAPMessageSize(ByVal userName As String, ByVal password As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String) As Long
            ' Invoke pairs the array entries with the method's parameters by position, and with
            ' the Wrapped style each element is named after its parameter. Swapping userName and
            ' password in this array would send each value under the other's element name. The
            ' compiler would not catch it, because both are String.
            Dim results() As Object = Me.Invoke("getUpdateTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate})
            ' The size arrives as a 64-bit Long. A SOAP fault from the service is thrown by Invoke
            ' as a SoapException, so this cast is never reached in that case.
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getUpdateTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String)
            ' Passes Nothing as userState. Calls started through this overload can overlap freely,
            ' but CancelAsync cannot target one of them alone.
            Me.getUpdateTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, lastUpdate, Nothing)
        End Sub
        
        ''' <summary>
        ''' The argument order here, userName, password, keyToEncryptWith, SKU, lastUpdate, must
        ''' match the synchronous function exactly. The same operation name is used to look up the
        ''' parameter mapping in both paths.
        ''' </summary>
        Public Overloads Sub getUpdateTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal userState As Object)
            If (Me.getUpdateTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getUpdateTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetUpdateTestSOAPMessageSizeOperationCompleted
            End If
            ' This returns as soon as the request is queued. The size arrives later, only through
            ' getUpdateTestSOAPMessageSizeCompleted. A SOAP fault shows up there as the Error
            ' property instead of being thrown to the caller.
            Me.InvokeAsync("getUpdateTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate}, Me.getUpdateTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetUpdateTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            ' Handlers receive the whole Results array together with the error and cancel state.
            ' This method does not convert the result to Long itself.
            If (Not (Me.getUpdateTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getUpdateTestSOAPMessageSizeCompleted(Me, New getUpdateTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getUpdateCompressedTes"& _ 
            "tSOAPMessageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUpdateCompressedTestSOAPMessageSize(ByVal userName As String, ByVal password As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String) As Long
            ' Same parameters and order as getUpdateTestSOAPMessageSize, but a separate operation
            ' name on the service. A mix-up between the two is not caught here, because both
            ' return a Long.
            Dim results() As Object = Me.Invoke("getUpdateCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate})
            ' CType converts the first result slot to Long. If the slot holds a value that cannot
            ' be converted, this raises InvalidCastException here, separate from any fault that
            ' Invoke raises.
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getUpdateCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String)
            Me.getUpdateCompressedTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, lastUpdate, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same five parameters and order as the Update overload. Only the operation name passed to
        ''' InvokeAsync and the event that eventually fires differ.
        ''' </summary>
        Public Overloads Sub getUpdateCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal userState As Object)
            If (Me.getUpdateCompressedTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getUpdateCompressedTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetUpdateCompressedTestSOAPMessageSizeOperationCompleted
            End If
            ' This argument array must stay in step with the synchronous function's array. A
            ' parameter added to one has to be added to the other at the same position.
            Me.InvokeAsync("getUpdateCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate}, Me.getUpdateCompressedTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetUpdateCompressedTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getUpdateCompressedTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getUpdateCompressedTestSOAPMessageSizeCompleted(Me, New getUpdateCompressedTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/isApplicationUpdateRe"& _ 
            "quired", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isApplicationUpdateRequired(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal u() As Byte) As Boolean
            ' The single byte array is sent as one base64 element. A service result that is not
            ' convertible to Boolean makes the CType below throw InvalidCastException rather than
            ' return False.
            Dim results() As Object = Me.Invoke("isApplicationUpdateRequired", New Object() {u})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isApplicationUpdateRequiredAsync(ByVal u() As Byte)
            Me.isApplicationUpdateRequiredAsync(u, Nothing)
        End Sub
        
        Public Overloads Sub isApplicationUpdateRequiredAsync(ByVal u() As Byte, ByVal userState As Object)
            If (Me.isApplicationUpdateRequiredOperationCompleted Is Nothing) Then
                Me.isApplicationUpdateRequiredOperationCompleted = AddressOf Me.OnisApplicationUpdateRequiredOperationCompleted
            End If
            ' The one-element array wraps the byte array itself, so the array is not split into
            ' separate arguments.
            Me.InvokeAsync("isApplicationUpdateRequired", New Object() {u}, Me.isApplicationUpdateRequiredOperationCompleted, userState)
        End Sub
        
        Private Sub OnisApplicationUpdateRequiredOperationCompleted(ByVal arg As Object)
            If (Not (Me.isApplicationUpdateRequiredCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent isApplicationUpdateRequiredCompleted(Me, New isApplicationUpdateRequiredCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/isPlatformUpdateNeeded"& _ 
            "", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isPlatformUpdateNeeded(ByVal fileName As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte) As Boolean
            ' The string comes first and the byte array second, matching the parameter order in
            ' the signature. Reordering them here would misalign values and element names.
            Dim results() As Object = Me.Invoke("isPlatformUpdateNeeded", New Object() {fileName, usersHash})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isPlatformUpdateNeededAsync(ByVal fileName As String, ByVal usersHash() As Byte)
            Me.isPlatformUpdateNeededAsync(fileName, usersHash, Nothing)
        End Sub
        
        Public Overloads Sub isPlatformUpdateNeededAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal userState As Object)
            If (Me.isPlatformUpdateNeededOperationCompleted Is Nothing) Then
                Me.isPlatformUpdateNeededOperationCompleted = AddressOf Me.OnisPlatformUpdateNeededOperationCompleted
            End If
            ' Only the operation name and the two-element argument list set this call apart from
            ' the other async calls on this instance. Several of them may be pending at once, each
            ' with its own userState.
            Me.InvokeAsync("isPlatformUpdateNeeded", New Object() {fileName, usersHash}, Me.isPlatformUpdateNeededOperationCompleted, userState)
        End Sub
        
        Private Sub OnisPlatformUpdateNeededOperationCompleted(ByVal arg As Object)
            If (Not (Me.isPlatformUpdateNeededCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent isPlatformUpdateNeededCompleted(Me, New isPlatformUpdateNeededCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getRetrieveTestSOAPMe"& _ 
            "ssageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getRetrieveTestSOAPMessageSize(ByVal userName As String, ByVal password As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String) As Long
            ' Takes the same first four parameters as the Update variant but has no lastUpdate
            ' parameter.
            Dim results() As Object = Me.Invoke("getRetrieveTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU})
            ' The Long result has the same meaning and range as in the Update variant. Only the
            ' request differs, carrying four elements instead of five.
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getRetrieveTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String)
            Me.getRetrieveTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, Nothing)
        End Sub
        
        Public Overloads Sub getRetrieveTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.getRetrieveTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getRetrieveTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetRetrieveTestSOAPMessageSizeOperationCompleted
            End If
            ' The four-element array must match the synchronous getRetrieveTestSOAPMessageSize. If
            ' lastUpdate were added here alone, the two paths would disagree.
            Me.InvokeAsync("getRetrieveTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU}, Me.getRetrieveTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetRetrieveTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getRetrieveTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getRetrieveTestSOAPMessageSizeCompleted(Me, New getRetrieveTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getRetrieveCompressedT"& _ 
            "estSOAPMessageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getRetrieveCompressedTestSOAPMessageSize(ByVal userName As String, ByVal password As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String) As Long
            ' This takes the same four arguments as getRetrieveTestSOAPMessageSize. Only the
            ' operation name separates the compressed variant, and both results are Long, so
            ' mixing up the two names is not caught at compile time.
            Dim results() As Object = Me.Invoke("getRetrieveCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU})
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getRetrieveCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String)
            Me.getRetrieveCompressedTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, Nothing)
        End Sub
        
        Public Overloads Sub getRetrieveCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.getRetrieveCompressedTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getRetrieveCompressedTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetRetrieveCompressedTestSOAPMessageSizeOperationCompleted
            End If
            Me.InvokeAsync("getRetrieveCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU}, Me.getRetrieveCompressedTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetRetrieveCompressedTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getRetrieveCompressedTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getRetrieveCompressedTestSOAPMessageSizeCompleted(Me, New getRetrieveCompressedTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getApplicationPackageSO"& _ 
            "APMessageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationPackageSOAPMessageSize(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal fromBeta As Boolean) As Long
            ' updateManifest is sent as base64 and fromBeta as an XML boolean element, in that
            ' order. The Boolean goes into the Object array boxed and is written from that boxed
            ' value.
            Dim results() As Object = Me.Invoke("getApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta})
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationPackageSOAPMessageSizeAsync(updateManifest, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationPackageSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getApplicationPackageSOAPMessageSizeOperationCompleted = AddressOf Me.OngetApplicationPackageSOAPMessageSizeOperationCompleted
            End If
            ' A caller that starts both package-size operations concurrently should give each its
            ' own userState. Otherwise CancelAsync cannot cancel one without the other.
            Me.InvokeAsync("getApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta}, Me.getApplicationPackageSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationPackageSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationPackageSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationPackageSOAPMessageSizeCompleted(Me, New getApplicationPackageSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getNetsimx7ApplicationPa"& _ 
            "ckageSOAPMessageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getNetsimx7ApplicationPackageSOAPMessageSize(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal fromBeta As Boolean) As Long
            ' The signature matches getApplicationPackageSOAPMessageSize exactly. The two differ
            ' only in the operation name given to Invoke and in the action URI of the attribute.
            Dim results() As Object = Me.Invoke("getNetsimx7ApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta})
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getNetsimx7ApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean)
            Me.getNetsimx7ApplicationPackageSOAPMessageSizeAsync(updateManifest, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getNetsimx7ApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted = AddressOf Me.OngetNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted
            End If
            ' Uses the same two-element argument layout as the synchronous
            ' getNetsimx7ApplicationPackageSOAPMessageSize. The result reaches
            ' getNetsimx7ApplicationPackageSOAPMessageSizeCompleted.
            Me.InvokeAsync("getNetsimx7ApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta}, Me.getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getNetsimx7ApplicationPackageSOAPMessageSizeCompleted(Me, New getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/testProxySettings", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function testProxySettings() As Boolean
            ' New Object(-1) {} is a zero-length array, because an upper bound of -1 gives no
            ' elements. It matches an operation that takes no parameters.
            Dim results() As Object = Me.Invoke("testProxySettings", New Object(-1) {})
            ' Reaching this line means Invoke got a response and deserialized it. A network or
            ' proxy failure surfaces as an exception from Invoke, not as a False return. False
            ' therefore means that the service itself answered False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub testProxySettingsAsync()
            Me.testProxySettingsAsync(Nothing)
        End Sub
        
        Public Overloads Sub testProxySettingsAsync(ByVal userState As Object)
            If (Me.testProxySettingsOperationCompleted Is Nothing) Then
                Me.testProxySettingsOperationCompleted = AddressOf Me.OntestProxySettingsOperationCompleted
            End If
            ' The async path allocates its own empty argument array on each call. The service
            ' still receives a request element with no children.
            Me.InvokeAsync("testProxySettings", New Object(-1) {}, Me.testProxySettingsOperationCompleted, userState)
        End Sub
        
        Private Sub OntestProxySettingsOperationCompleted(ByVal arg As Object)
            If (Not (Me.testProxySettingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent testProxySettingsCompleted(Me, New testProxySettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getApplicationUpdateEr"& _ 
            "rorCode", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationUpdateErrorCode(ByVal fileName As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean) As FileAccessErrorCodes
            Dim results() As Object = Me.Invoke("getApplicationUpdateErrorCode", New Object() {fileName, usersHash, fromBeta})
            ' CType converts the first result slot to FileAccessErrorCodes. Callers that catch
            ' exceptions from this method see faults from Invoke and failed conversions as
            ' separate exception types.
            Return CType(results(0),FileAccessErrorCodes)
        End Function
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationUpdateErrorCodeAsync(fileName, usersHash, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationUpdateErrorCodeOperationCompleted Is Nothing) Then
                Me.getApplicationUpdateErrorCodeOperationCompleted = AddressOf Me.OngetApplicationUpdateErrorCodeOperationCompleted
            End If
            Me.InvokeAsync("getApplicationUpdateErrorCode", New Object() {fileName, usersHash, fromBeta}, Me.getApplicationUpdateErrorCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationUpdateErrorCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationUpdateErrorCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationUpdateErrorCodeCompleted(Me, New getApplicationUpdateErrorCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getApplicationUpdateEr"& _ 
            "rorCodeAsInteger", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationUpdateErrorCodeAsInteger(ByVal fileName As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean) As Integer
            ' Same three arguments and order as getApplicationUpdateErrorCode. Only the declared
            ' result type differs: Integer here, FileAccessErrorCodes there.
            Dim results() As Object = Me.Invoke("getApplicationUpdateErrorCodeAsInteger", New Object() {fileName, usersHash, fromBeta})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsIntegerAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationUpdateErrorCodeAsIntegerAsync(fileName, usersHash, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsIntegerAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationUpdateErrorCodeAsIntegerOperationCompleted Is Nothing) Then
                Me.getApplicationUpdateErrorCodeAsIntegerOperationCompleted = AddressOf Me.OngetApplicationUpdateErrorCodeAsIntegerOperationCompleted
            End If
            ' With the fileName, usersHash, fromBeta triple shared by several operations, a caller
            ' can reuse one set of inputs across these async calls. Each call still needs a
            ' distinct userState if it is to be cancelled on its own.
            Me.InvokeAsync("getApplicationUpdateErrorCodeAsInteger", New Object() {fileName, usersHash, fromBeta}, Me.getApplicationUpdateErrorCodeAsIntegerOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationUpdateErrorCodeAsIntegerOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationUpdateErrorCodeAsIntegerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationUpdateErrorCodeAsIntegerCompleted(Me, New getApplicationUpdateErrorCodeAsIntegerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getWhatsNewAll", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getWhatsNewAll() As WhatsNewItem()
            Dim results() As Object = Me.Invoke("getWhatsNewAll", New Object(-1) {})
            ' For an array type, CType is a reference conversion. The runtime checks that the
            ' object really is a WhatsNewItem array, and no elements are converted one by one.
            Return CType(results(0),WhatsNewItem())
        End Function
        
        Public Overloads Sub getWhatsNewAllAsync()
            Me.getWhatsNewAllAsync(Nothing)
        End Sub
        
        Public Overloads Sub getWhatsNewAllAsync(ByVal userState As Object)
            If (Me.getWhatsNewAllOperationCompleted Is Nothing) Then
                Me.getWhatsNewAllOperationCompleted = AddressOf Me.OngetWhatsNewAllOperationCompleted
            End If
            ' No arguments are sent, so every call made with the same endpoint settings issues an
            ' identical request.
            Me.InvokeAsync("getWhatsNewAll", New Object(-1) {}, Me.getWhatsNewAllOperationCompleted, userState)
        End Sub
        
        Private Sub OngetWhatsNewAllOperationCompleted(ByVal arg As Object)
            If (Not (Me.getWhatsNewAllCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getWhatsNewAllCompleted(Me, New getWhatsNewAllCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getWhatsNew", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getWhatsNew() As WhatsNewItem()
            ' getWhatsNew takes the same empty argument list and returns the same result type as
            ' getWhatsNewAll. Only the operation name string tells the two apart, so swapping the
            ' two strings would compile without error.
            Dim results() As Object = Me.Invoke("getWhatsNew", New Object(-1) {})
            Return CType(results(0),WhatsNewItem())
        End Function
        
        Public Overloads Sub getWhatsNewAsync()
            Me.getWhatsNewAsync(Nothing)
        End Sub
        
        Public Overloads Sub getWhatsNewAsync(ByVal userState As Object)
            If (Me.getWhatsNewOperationCompleted Is Nothing) Then
                Me.getWhatsNewOperationCompleted = AddressOf Me.OngetWhatsNewOperationCompleted
            End If
            Me.InvokeAsync("getWhatsNew", New Object(-1) {}, Me.getWhatsNewOperationCompleted, userState)
        End Sub
        
        Private Sub OngetWhatsNewOperationCompleted(ByVal arg As Object)
            If (Not (Me.getWhatsNewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getWhatsNewCompleted(Me, New getWhatsNewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getApplicationUpdateSO"& _ 
            "APMessageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationUpdateSOAPMessageSize(ByVal fileName As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean) As Long
            ' The fileName, usersHash, fromBeta triple is passed in the same order as in the
            ' error-code operations. The result is a Long size rather than a code.
            Dim results() As Object = Me.Invoke("getApplicationUpdateSOAPMessageSize", New Object() {fileName, usersHash, fromBeta})
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getApplicationUpdateSOAPMessageSizeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationUpdateSOAPMessageSizeAsync(fileName, usersHash, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationUpdateSOAPMessageSizeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationUpdateSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getApplicationUpdateSOAPMessageSizeOperationCompleted = AddressOf Me.OngetApplicationUpdateSOAPMessageSizeOperationCompleted
            End If
            ' Like the other size operations, the Long value reaches handlers inside the Results
            ' array of the Completed event arguments.
            Me.InvokeAsync("getApplicationUpdateSOAPMessageSize", New Object() {fileName, usersHash, fromBeta}, Me.getApplicationUpdateSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationUpdateSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationUpdateSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationUpdateSOAPMessageSizeCompleted(Me, New getApplicationUpdateSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getSupportFilesSOAPMes"& _ 
            "sageSize", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getSupportFilesSOAPMessageSize(ByVal userName As String, ByVal password As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal SKU As String) As Long
            ' The third argument is updateManifest, not keyToEncryptWith, even though both are
            ' base64 byte arrays. Because the Wrapped style names each element after its
            ' parameter, renaming that parameter would change the element name in the request.
            Dim results() As Object = Me.Invoke("getSupportFilesSOAPMessageSize", New Object() {userName, password, updateManifest, SKU})
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getSupportFilesSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal updateManifest() As Byte, ByVal SKU As String)
            Me.getSupportFilesSOAPMessageSizeAsync(userName, password, updateManifest, SKU, Nothing)
        End Sub
        
        Public Overloads Sub getSupportFilesSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal updateManifest() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.getSupportFilesSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getSupportFilesSOAPMessageSizeOperationCompleted = AddressOf Me.OngetSupportFilesSOAPMessageSizeOperationCompleted
            End If
            ' The order userName, password, updateManifest, SKU must match the synchronous
            ' function. Any mismatch in the argument list shifts values under the wrong element
            ' names.
            Me.InvokeAsync("getSupportFilesSOAPMessageSize", New Object() {userName, password, updateManifest, SKU}, Me.getSupportFilesSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetSupportFilesSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getSupportFilesSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getSupportFilesSOAPMessageSizeCompleted(Me, New getSupportFilesSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers/getForumURLByVendor", RequestNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://svc.quizmaker.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getForumURLByVendor(ByVal Vendor As String) As String
            Dim results() As Object = Me.Invoke("getForumURLByVendor", New Object() {Vendor})
            ' CType turns the single result slot into the returned String. This and
            ' getShoppingCartLinkForOldProductID are the only operations here with a String
            ' result.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getForumURLByVendorAsync(ByVal Vendor As String)
            Me.getForumURLByVendorAsync(Vendor, Nothing)
        End Sub
        
        Public Overloads Sub getForumURLByVendorAsync(ByVal Vendor As String, ByVal userState As Object)
            If (Me.getForumURLByVendorOperationCompleted Is Nothing) Then
                Me.getForumURLByVendorOperationCompleted = AddressOf Me.OngetForumURLByVendorOperationCompleted
            End If
            ' Takes a single argument, like getShoppingCartLinkForOldProductIDAsync. The outcome
            ' arrives through getForumURLByVendorCompleted on the synchronization context captured
            ' when this call was made.
            Me.InvokeAsync("getForumURLByVendor", New Object() {Vendor}, Me.getForumURLByVendorOperationCompleted, userState)
        End Sub
        
        Private Sub OngetForumURLByVendorOperationCompleted(ByVal arg As Object)
            If (Not (Me.getForumURLByVendorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getForumURLByVendorCompleted(Me, New getForumURLByVendorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Exposes the base CancelAsync as a public member of this type. It cancels only a pending
        ''' call that was started with the same userState object. That call's Completed event still
        ''' fires, with Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The body only forwards to the base. Because this member is Shadows, a base-typed
            ' reference reaches the base method directly, with the same effect.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as local for the credential rules above. Nothing returns
        ''' False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL is treated as not local. The constructor then does not switch
            ' credentials on, and the Url setter does not count the endpoint as local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException here. The exception reaches
            ' whoever is setting Url, including the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' True here is what lets the constructor switch credentials on automatically, and
                ' what lets the Url setter switch them off again later.
                Return true
            End If
            ' Any other absolute URL, including a remote host on a high port, is treated as not
            ' local.
            Return false
        End Function
    End Class
End Namespace
