Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace UserAccessServices
    
    ''' <summary>
    ''' Client for the UserAccessSoap binding. Every remote operation has a blocking method that
    ''' calls Invoke, and two Async overloads that call InvokeAsync and report back through a
    ''' matching Completed event. The binding namespace is part of every SOAP action and element
    ''' name below, so it must stay identical to the one the service publishes. The XmlInclude
    ''' attributes register the License, TestInfo, Object and Certification array types with the
    ''' serializer, so those arrays can be read and written where the schema allows any type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="UserAccessSoap", [Namespace]:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(License())),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TestInfo())),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object())),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Certification())),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UserAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One callback per operation. Each is created the first time its Async method runs and
        ''' reused after that, which is why every Async method checks for Nothing before calling
        ''' InvokeAsync.
        ''' </summary>
        Private userLoginOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for the userLogin1 message name. The second userLogin overload needs a field of
        ''' its own because each callback raises only its own event, so sharing one would send its
        ''' completions to the wrong handlers.
        ''' </summary>
        Private userLogin1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' All authenticateAuthorAsync calls on this instance reuse this one delegate. Concurrent
        ''' calls are told apart only by the userState each one carries.
        ''' </summary>
        Private authenticateAuthorOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Kept apart from the runtime field below, although both operations take the same three
        ''' arguments, so that each SOAP action reports through its own event.
        ''' </summary>
        Private isAuthorizedForContentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled only by runtimeIsAuthorizedForContentAsync. A completion of
        ''' isAuthorizedForContent never reaches it.
        ''' </summary>
        Private runtimeIsAuthorizedForContentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Set on the first ActivateProductBEEAsync call to a delegate for
        ''' OnActivateProductBEEOperationCompleted, then reused for every later call of that
        ''' operation.
        ''' </summary>
        Private ActivateProductBEEOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to activateProduct, whose reply is an Integer. The BEE and NonBEE activation
        ''' calls each have their own field.
        ''' </summary>
        Private activateProductOperationCompleted As System.Threading.SendOrPostCallback
        
        Private activateProductNonBEEOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Holds the callback for UpdateMailingAddressAsync. It stays Nothing until that method has
        ''' run once.
        ''' </summary>
        Private UpdateMailingAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' subitBugReport2 and submitBugReport2 are two separate operations, so they keep two
        ''' callback fields. Merging them would route one operation's completion to the other's
        ''' event.
        ''' </summary>
        Private subitBugReport2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Paired with OnsubmitBugReport2OperationCompleted and filled only by
        ''' submitBugReport2Async.
        ''' </summary>
        Private submitBugReport2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for SubmitFeedback, the bug-report-shaped call that takes uN and pH.
        ''' </summary>
        Private SubmitFeedbackOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to submitBugReport, the three-argument operation, and not to either of the
        ''' six-argument bug-report calls.
        ''' </summary>
        Private submitBugReportOperationCompleted As System.Threading.SendOrPostCallback
        
        Private isLicenseIssuedForActivationKeyOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for deleteLicense. A False reply still arrives through it as a normal
        ''' completion.
        ''' </summary>
        Private deleteLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getUsersActivatedStandAloneProductsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' getAvailableTests sends no arguments, yet it still needs its own callback so that its
        ''' completion reaches getAvailableTestsCompleted.
        ''' </summary>
        Private getAvailableTestsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getAuthorsTestsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' getVendors also takes no arguments. Its field is filled the first time getVendorsAsync
        ''' runs with any userState.
        ''' </summary>
        Private getVendorsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getCertsTestsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getVendorsCertsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Used by getVendorsTestsAsync only. getVendorsCertsAsync takes the same vendor argument
        ''' but fills the field above.
        ''' </summary>
        Private getVendorsTestsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Last of the per-operation callbacks. An added operation needs a field here plus an
        ''' event, a blocking method, two Async overloads and an On...Completed handler, all using
        ''' the same name string.
        ''' </summary>
        Private encryptedUserLoginOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has set UseDefaultCredentials through this class, or when the
        ''' constructor starts with a non-local URL. While it is False, moving Url from a local
        ''' address to a remote one switches default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' VB requires MyBase.New as the first statement. Once it has run, the inherited Url
            ' and credential properties hold their defaults, which the shadowed setters below
            ' read.
            MyBase.New
            ' The address comes from the application setting with exactly this name. This
            ' assignment runs through the shadowed Url setter. MyBase.Url holds no address yet, so
            ' the local check on the old URL gives False and the setter leaves credentials
            ' untouched.
            Me.Url = Global.Selnero.Shared.WebRefs.My.MySettings.Default.Selnero_Shared_WebRefs_UserAccessServices_UserAccess
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowed property also sets
                ' useDefaultCredentialsSetExplicitly to True as a side effect, and the next line
                ' undoes that.
                Me.UseDefaultCredentials = true
                ' This line must come after the one above. Once the flag is back to False, a later
                ' move of Url from this local address to a remote one can still switch default
                ' credentials off. Swapping the two lines would leave the flag True.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote starting URL is treated as if the caller had chosen the credentials.
                ' For this instance, later Url changes therefore never alter
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' This property is Shadows, not Overrides. The credential check runs only when Url is set
        ''' through a UserAccess reference. Setting Url through a SoapHttpClientProtocol or
        ''' WebClientProtocol reference goes straight to the base property and skips it.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads straight from the base class. The shadowing adds behaviour only to the
                ' setter.
                Return MyBase.Url
            End Get
            Set
                ' All three parts must hold to clear the credentials. Trace: old URL
                ' localhost:8080, flag False, new URL on a remote host gives True, True, True, so
                ' credentials go off. If the new URL is also localhost above port 1023, the third
                ' part is False and credentials stay on. AndAlso stops at the first False, so
                ' value is parsed as a Uri only when the first two parts are True. No path here
                ' turns credentials back on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes MyBase directly so the explicit flag stays False. Going through
                    ' Me.UseDefaultCredentials would mark the value as explicit, and later Url
                    ' changes would then leave it alone.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored only after the check, because the check reads the old
                ' address from MyBase.Url. Storing it first would compare the new URL with itself.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like Url, this is Shadows. Only values set through a UserAccess reference are recorded
        ''' as explicit; a set made through a base-class reference leaves the flag as it was.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Returns the base value, which the constructor, the Url setter or a base-class
                ' reference may have changed.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Writes the base property first. The flag update below is what stops the Url
                ' setter from overriding this choice later.
                MyBase.UseDefaultCredentials = value
                ' After any set made here, even one that keeps the current value, Url changes no
                ' longer touch the credentials for the rest of this instance's life.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event userLoginCompleted As userLoginCompletedEventHandler
        
        '''<remarks/>
        Public Event userLogin1Completed As userLogin1CompletedEventHandler
        
        '''<remarks/>
        Public Event authenticateAuthorCompleted As authenticateAuthorCompletedEventHandler
        
        '''<remarks/>
        Public Event isAuthorizedForContentCompleted As isAuthorizedForContentCompletedEventHandler
        
        '''<remarks/>
        Public Event runtimeIsAuthorizedForContentCompleted As runtimeIsAuthorizedForContentCompletedEventHandler
        
        '''<remarks/>
        Public Event ActivateProductBEECompleted As ActivateProductBEECompletedEventHandler
        
        '''<remarks/>
        Public Event activateProductCompleted As activateProductCompletedEventHandler
        
        '''<remarks/>
        Public Event activateProductNonBEECompleted As activateProductNonBEECompletedEventHandler
        
        '''<remarks/>
        Public Event UpdateMailingAddressCompleted As UpdateMailingAddressCompletedEventHandler
        
        '''<remarks/>
        Public Event subitBugReport2Completed As subitBugReport2CompletedEventHandler
        
        '''<remarks/>
        Public Event submitBugReport2Completed As submitBugReport2CompletedEventHandler
        
        '''<remarks/>
        Public Event SubmitFeedbackCompleted As SubmitFeedbackCompletedEventHandler
        
        '''<remarks/>
        Public Event submitBugReportCompleted As submitBugReportCompletedEventHandler
        
        '''<remarks/>
        Public Event isLicenseIssuedForActivationKeyCompleted As isLicenseIssuedForActivationKeyCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteLicenseCompleted As deleteLicenseCompletedEventHandler
        
        '''<remarks/>
        Public Event getUsersActivatedStandAloneProductsCompleted As getUsersActivatedStandAloneProductsCompletedEventHandler
        
        '''<remarks/>
        Public Event getAvailableTestsCompleted As getAvailableTestsCompletedEventHandler
        
        '''<remarks/>
        Public Event getAuthorsTestsCompleted As getAuthorsTestsCompletedEventHandler
        
        '''<remarks/>
        Public Event getVendorsCompleted As getVendorsCompletedEventHandler
        
        '''<remarks/>
        Public Event getCertsTestsCompleted As getCertsTestsCompletedEventHandler
        
        '''<remarks/>
        Public Event getVendorsCertsCompleted As getVendorsCertsCompletedEventHandler
        
        '''<remarks/>
        Public Event getVendorsTestsCompleted As getVendorsTestsCompletedEventHandler
        
        '''<remarks/>
        Public Event encryptedUserLoginCompleted As encryptedUserLoginCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/userLogin", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function userLogin(ByVal userName As String, ByVal pass As String) As User
            ' Invoke looks the web method up by this name and passes the array by position. The
            ' name must match the method, and the array must list the parameters in declaration
            ' order. results(0) holds the return value. A SOAP fault from the server is thrown
            ' here as a SoapException, and a transport failure as a WebException.
            Dim results() As Object = Me.Invoke("userLogin", New Object() {userName, pass})
            ' A reference-type CType lets a Nothing result through as Nothing and throws
            ' InvalidCastException for any other type. The returned User is whatever the
            ' serializer built, with no further checks.
            Return CType(results(0),User)
        End Function
        
        '''<remarks/>
        Public Overloads Sub userLoginAsync(ByVal userName As String, ByVal pass As String)
            ' Forwards with Nothing as userState. The completed event for this call therefore
            ' carries no state of the caller's own, and the caller has no state object to hand to
            ' CancelAsync.
            Me.userLoginAsync(userName, pass, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub userLoginAsync(ByVal userName As String, ByVal pass As String, ByVal userState As Object)
            ' The Nothing check allocates the delegate once per instance. Every later
            ' userLoginAsync completion goes through the same OnuserLoginOperationCompleted.
            If (Me.userLoginOperationCompleted Is Nothing) Then
                ' AddressOf Me binds the callback to this instance, so the event is raised by the
                ' client object that started the call.
                Me.userLoginOperationCompleted = AddressOf Me.OnuserLoginOperationCompleted
            End If
            ' InvokeAsync returns at once. The callback runs later through the synchronization
            ' context captured when the call started, so in a UI application the completed event
            ' is raised on the thread that started the call. userState comes back unchanged in the
            ' event args, and it is the key CancelAsync uses to find this call.
            Me.InvokeAsync("userLogin", New Object() {userName, pass}, Me.userLoginOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each finished userLoginAsync call, whether the call succeeded, failed or
        ''' was cancelled.
        ''' </summary>
        Private Sub OnuserLoginOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the result is discarded here, including any error. Nothing
            ' is rethrown, so an async call with no subscriber fails silently.
            If (Not (Me.userLoginCompletedEvent) Is Nothing) Then
                ' arg is the InvokeCompletedEventArgs the base class hands to the callback.
                ' Results holds the return value at index 0. Error and Cancelled are passed along
                ' so a handler can check them before reading the result.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Copies the four values into new event args with the client itself as sender, so
                ' one handler can serve several UserAccess instances by checking sender.
                RaiseEvent userLoginCompleted(Me, New userLoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/UserLogin2", RequestElementName:="UserLogin2", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseElementName:="UserLogin2Response", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="userLogin1")>  _
        Public Function userLogin(ByVal uN As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte) As <System.Xml.Serialization.XmlElementAttribute("UserLogin2Result")> User
            ' This userLogin overload is told apart by the message name userLogin1, and Invoke
            ' uses that name to find it. On the wire the request element is UserLogin2 and the
            ' result is read from UserLogin2Result. Changing the name passed here without the
            ' WebMethod attribute, or the reverse, breaks the lookup.
            Dim results() As Object = Me.Invoke("userLogin1", New Object() {uN, pH})
            ' The reply arrives in UserLogin2Response, but once deserialized results(0) is cast to
            ' the same User type the other overload returns.
            Return CType(results(0),User)
        End Function
        
        '''<remarks/>
        Public Overloads Sub userLogin1Async(ByVal uN As String, ByVal pH() As Byte)
            ' Forwards with Nothing for userState, as every short Async overload in this class
            ' does.
            Me.userLogin1Async(uN, pH, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub userLogin1Async(ByVal uN As String, ByVal pH() As Byte, ByVal userState As Object)
            ' Filled only by userLogin1Async. userLoginAsync calls never touch this field.
            If (Me.userLogin1OperationCompleted Is Nothing) Then
                ' Binds to OnuserLogin1OperationCompleted, so these completions raise
                ' userLogin1Completed and not userLoginCompleted.
                Me.userLogin1OperationCompleted = AddressOf Me.OnuserLogin1OperationCompleted
            End If
            ' The userLogin1 name is used here too. Both overloads of userLogin share one
            ' Completed pattern per message name, and each has its own callback field and event.
            Me.InvokeAsync("userLogin1", New Object() {uN, pH}, Me.userLogin1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handles completions of the userLogin1 message only. Completions of the plain userLogin
        ''' message go to OnuserLoginOperationCompleted.
        ''' </summary>
        Private Sub OnuserLogin1OperationCompleted(ByVal arg As Object)
            ' userLogin1CompletedEvent is the hidden delegate field VB creates for the
            ' userLogin1Completed event. It is Nothing until a handler is added.
            If (Not (Me.userLogin1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results is handed over whole. The User at index 0 is read later through the
                ' event args, not here.
                RaiseEvent userLogin1Completed(Me, New userLogin1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/authenticateAuthor", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function authenticateAuthor(ByVal username As String, ByVal password As String) As Boolean
            ' Because the attribute sets the wrapped, literal style, the parameter names username
            ' and password become the child element names inside the authenticateAuthor request.
            ' Renaming a parameter changes the XML the server receives.
            Dim results() As Object = Me.Invoke("authenticateAuthor", New Object() {username, password})
            ' The Boolean comes from the authenticateAuthorResult element. Under Option Strict
            ' Off, CType turns a Nothing result into False instead of throwing.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub authenticateAuthorAsync(ByVal username As String, ByVal password As String)
            ' Short form. Its completion reaches authenticateAuthorCompleted with UserState set to
            ' Nothing.
            Me.authenticateAuthorAsync(username, password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub authenticateAuthorAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
            ' Created lazily as in userLoginAsync. Only this operation's handler is ever stored in
            ' this field.
            If (Me.authenticateAuthorOperationCompleted Is Nothing) Then
                Me.authenticateAuthorOperationCompleted = AddressOf Me.OnauthenticateAuthorOperationCompleted
            End If
            ' The array must list username and password in the same order as the blocking method.
            ' Swapping them would swap the element contents on the wire, not the element names.
            Me.InvokeAsync("authenticateAuthor", New Object() {username, password}, Me.authenticateAuthorOperationCompleted, userState)
        End Sub
        
        Private Sub OnauthenticateAuthorOperationCompleted(ByVal arg As Object)
            ' No handler means the Boolean result and any error are dropped here.
            If (Not (Me.authenticateAuthorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The client is passed as sender, with the untouched Results array and the call's
                ' own UserState.
                RaiseEvent authenticateAuthorCompleted(Me, New authenticateAuthorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/isAuthorizedForContent", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent(ByVal userID As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Boolean
            ' uniqueKey is sent as base64 text, where every 3 bytes become 4 characters. A 16-byte
            ' key travels as 24 characters, including padding. userID goes as a plain Integer.
            Dim results() As Object = Me.Invoke("isAuthorizedForContent", New Object() {userID, uniqueKey, sku})
            ' True or False is returned as the server sent it. Nothing about userID, uniqueKey or
            ' sku is checked on this side.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub isAuthorizedForContentAsync(ByVal userID As Integer, ByVal uniqueKey() As Byte, ByVal sku As String)
            ' Adds Nothing as a fourth argument, so this call cannot be told apart from others by
            ' its state.
            Me.isAuthorizedForContentAsync(userID, uniqueKey, sku, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub isAuthorizedForContentAsync(ByVal userID As Integer, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            ' First call only. After that the stored delegate serves every
            ' isAuthorizedForContentAsync call on this instance.
            If (Me.isAuthorizedForContentOperationCompleted Is Nothing) Then
                Me.isAuthorizedForContentOperationCompleted = AddressOf Me.OnisAuthorizedForContentOperationCompleted
            End If
            ' Three positional values: userID, uniqueKey, sku. userID is boxed into the Object
            ' array, and uniqueKey goes in as the array reference itself.
            Me.InvokeAsync("isAuthorizedForContent", New Object() {userID, uniqueKey, sku}, Me.isAuthorizedForContentOperationCompleted, userState)
        End Sub
        
        Private Sub OnisAuthorizedForContentOperationCompleted(ByVal arg As Object)
            ' Checks the event's hidden delegate field. No subscriber means no event.
            If (Not (Me.isAuthorizedForContentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Builds isAuthorizedForContentCompletedEventArgs, which is distinct from the
                ' runtime variant's args type even though both carry a Boolean.
                RaiseEvent isAuthorizedForContentCompleted(Me, New isAuthorizedForContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/runtimeIsAuthorizedFo" & _
            "rContent", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function runtimeIsAuthorizedForContent(ByVal userID As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Boolean
            ' This takes the same three inputs as isAuthorizedForContent but posts to a separate
            ' SOAP action. Swapping one call for the other changes which server operation answers.
            Dim results() As Object = Me.Invoke("runtimeIsAuthorizedForContent", New Object() {userID, uniqueKey, sku})
            ' Same cast as isAuthorizedForContent. Only the SOAP action and the result element
            ' name, runtimeIsAuthorizedForContentResult, differ.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub runtimeIsAuthorizedForContentAsync(ByVal userID As Integer, ByVal uniqueKey() As Byte, ByVal sku As String)
            ' Forwards to the four-argument overload with Nothing as state.
            Me.runtimeIsAuthorizedForContentAsync(userID, uniqueKey, sku, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub runtimeIsAuthorizedForContentAsync(ByVal userID As Integer, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            ' Kept apart from isAuthorizedForContentOperationCompleted, so each operation raises
            ' only its own event.
            If (Me.runtimeIsAuthorizedForContentOperationCompleted Is Nothing) Then
                Me.runtimeIsAuthorizedForContentOperationCompleted = AddressOf Me.OnruntimeIsAuthorizedForContentOperationCompleted
            End If
            ' The operation name string here must match the blocking method's name, or InvokeAsync
            ' cannot find the method's metadata.
            Me.InvokeAsync("runtimeIsAuthorizedForContent", New Object() {userID, uniqueKey, sku}, Me.runtimeIsAuthorizedForContentOperationCompleted, userState)
        End Sub
        
        Private Sub OnruntimeIsAuthorizedForContentOperationCompleted(ByVal arg As Object)
            ' Skips the work when no one listens for runtimeIsAuthorizedForContentCompleted.
            If (Not (Me.runtimeIsAuthorizedForContentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args carry the Boolean at Results index 0 along with Error, Cancelled
                ' and UserState.
                RaiseEvent runtimeIsAuthorizedForContentCompleted(Me, New runtimeIsAuthorizedForContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/ActivateProductBEE", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActivateProductBEE(ByVal uN As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, ByVal aK As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal bteVer() As Byte) As ActivationResult
            ' Arguments go in the order uN, pH, aK, bteVer. Both byte arrays are sent as base64.
            ' The reply is cast to ActivationResult, unlike activateProduct, which returns an
            ' Integer, and activateProductNonBEE, which returns an ActivationResponse.
            Dim results() As Object = Me.Invoke("ActivateProductBEE", New Object() {uN, pH, aK, bteVer})
            ' results(0) is already the ActivationResult the serializer built. CType only checks
            ' its type, and a Nothing reply stays Nothing.
            Return CType(results(0),ActivationResult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ActivateProductBEEAsync(ByVal uN As String, ByVal pH() As Byte, ByVal aK As String, ByVal bteVer() As Byte)
            ' Passes all four inputs through unchanged and appends Nothing as the state.
            Me.ActivateProductBEEAsync(uN, pH, aK, bteVer, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ActivateProductBEEAsync(ByVal uN As String, ByVal pH() As Byte, ByVal aK As String, ByVal bteVer() As Byte, ByVal userState As Object)
            ' Created on the first ActivateProductBEEAsync call and reused afterwards.
            If (Me.ActivateProductBEEOperationCompleted Is Nothing) Then
                Me.ActivateProductBEEOperationCompleted = AddressOf Me.OnActivateProductBEEOperationCompleted
            End If
            ' bteVer goes last, matching its position in the signature and so the last child
            ' element of the request.
            Me.InvokeAsync("ActivateProductBEE", New Object() {uN, pH, aK, bteVer}, Me.ActivateProductBEEOperationCompleted, userState)
        End Sub
        
        Private Sub OnActivateProductBEEOperationCompleted(ByVal arg As Object)
            ' With no subscriber, the ActivationResult and any error are discarded.
            If (Not (Me.ActivateProductBEECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises ActivateProductBEECompleted with this client as sender.
                RaiseEvent ActivateProductBEECompleted(Me, New ActivateProductBEECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/activateProduct", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function activateProduct(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String) As Integer
            ' Three strings in signature order: userName, userPass, activationKey.
            Dim results() As Object = Me.Invoke("activateProduct", New Object() {userName, userPass, activationKey})
            ' The Integer result is passed back as received; this class gives its values no
            ' meaning.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub activateProductAsync(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String)
            ' Short overload with Nothing as userState.
            Me.activateProductAsync(userName, userPass, activationKey, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub activateProductAsync(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal userState As Object)
            ' Only activateProductAsync fills this field.
            If (Me.activateProductOperationCompleted Is Nothing) Then
                Me.activateProductOperationCompleted = AddressOf Me.OnactivateProductOperationCompleted
            End If
            ' The same three values, in the same order, as the blocking call.
            Me.InvokeAsync("activateProduct", New Object() {userName, userPass, activationKey}, Me.activateProductOperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductOperationCompleted(ByVal arg As Object)
            ' Checks for a subscriber before building any event args.
            If (Not (Me.activateProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Integer reply travels inside Results for the handler to read.
                RaiseEvent activateProductCompleted(Me, New activateProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/activateProductNonBEE", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function activateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal oldSerialNumber As String, ByVal oldProductId As String) As ActivationResponse
            ' Five arguments in signature order. oldSerialNumber and oldProductId are plain
            ' strings, sent in that order after the activation key.
            Dim results() As Object = Me.Invoke("activateProductNonBEE", New Object() {userName, userPass, activationKey, oldSerialNumber, oldProductId})
            ' The reply is cast to ActivationResponse. Code that moves between the three
            ' activation calls must also change how it reads the result.
            Return CType(results(0),ActivationResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub activateProductNonBEEAsync(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal oldSerialNumber As String, ByVal oldProductId As String)
            ' Five values plus Nothing for the state.
            Me.activateProductNonBEEAsync(userName, userPass, activationKey, oldSerialNumber, oldProductId, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub activateProductNonBEEAsync(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal oldSerialNumber As String, ByVal oldProductId As String, ByVal userState As Object)
            ' First use creates the delegate, and every later call reuses it.
            If (Me.activateProductNonBEEOperationCompleted Is Nothing) Then
                Me.activateProductNonBEEOperationCompleted = AddressOf Me.OnactivateProductNonBEEOperationCompleted
            End If
            ' The array order must track the signature. Swapping oldSerialNumber and oldProductId
            ' here would send each value under the other's element name.
            Me.InvokeAsync("activateProductNonBEE", New Object() {userName, userPass, activationKey, oldSerialNumber, oldProductId}, Me.activateProductNonBEEOperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductNonBEEOperationCompleted(ByVal arg As Object)
            ' No subscriber means the ActivationResponse is dropped.
            If (Not (Me.activateProductNonBEECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Forwards the completion details unchanged to activateProductNonBEECompleted.
                RaiseEvent activateProductNonBEECompleted(Me, New activateProductNonBEECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/UpdateMailingAddress", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateMailingAddress(ByVal uN As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, ByVal u As User) As Integer
            ' u is serialized whole as a User element. Every member the serializer handles on User
            ' goes into the request, not only the address fields.
            Dim results() As Object = Me.Invoke("UpdateMailingAddress", New Object() {uN, pH, u})
            ' The Integer reply is returned as received. Under Option Strict Off, a Nothing result
            ' would convert to 0.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub UpdateMailingAddressAsync(ByVal uN As String, ByVal pH() As Byte, ByVal u As User)
            ' Forwards uN, pH and u, with Nothing as state.
            Me.UpdateMailingAddressAsync(uN, pH, u, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateMailingAddressAsync(ByVal uN As String, ByVal pH() As Byte, ByVal u As User, ByVal userState As Object)
            ' Lazy creation of the UpdateMailingAddress callback.
            If (Me.UpdateMailingAddressOperationCompleted Is Nothing) Then
                Me.UpdateMailingAddressOperationCompleted = AddressOf Me.OnUpdateMailingAddressOperationCompleted
            End If
            ' u goes in third position, after uN and pH, matching the blocking method.
            Me.InvokeAsync("UpdateMailingAddress", New Object() {uN, pH, u}, Me.UpdateMailingAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateMailingAddressOperationCompleted(ByVal arg As Object)
            ' Returns quietly when UpdateMailingAddressCompleted has no handler.
            If (Not (Me.UpdateMailingAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Integer result stays inside Results for the handler.
                RaiseEvent UpdateMailingAddressCompleted(Me, New UpdateMailingAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/subitBugReport2", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function subitBugReport2(ByVal userName As String, ByVal passWord As String, ByVal submissionType As Integer, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal screenShot() As Byte, ByVal description As String) As Integer
            ' subitBugReport2 and submitBugReport2 take identical parameters but post to different
            ' SOAP actions. Each name here must stay spelled exactly as in the attribute above it,
            ' or Invoke finds no matching method.
            Dim results() As Object = Me.Invoke("subitBugReport2", New Object() {userName, passWord, submissionType, sku, screenShot, description})
            ' The six values map one-to-one, in order, onto the request's child elements.
            ' screenShot goes as base64 and submissionType as a plain Integer.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub subitBugReport2Async(ByVal userName As String, ByVal passWord As String, ByVal submissionType As Integer, ByVal sku As String, ByVal screenShot() As Byte, ByVal description As String)
            ' Short overload. Nothing is passed for the state.
            Me.subitBugReport2Async(userName, passWord, submissionType, sku, screenShot, description, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub subitBugReport2Async(ByVal userName As String, ByVal passWord As String, ByVal submissionType As Integer, ByVal sku As String, ByVal screenShot() As Byte, ByVal description As String, ByVal userState As Object)
            ' Filled only by this operation's Async method.
            If (Me.subitBugReport2OperationCompleted Is Nothing) Then
                Me.subitBugReport2OperationCompleted = AddressOf Me.OnsubitBugReport2OperationCompleted
            End If
            ' The operation name passed here is subitBugReport2 and must match its blocking method
            ' exactly.
            Me.InvokeAsync("subitBugReport2", New Object() {userName, passWord, submissionType, sku, screenShot, description}, Me.subitBugReport2OperationCompleted, userState)
        End Sub
        
        Private Sub OnsubitBugReport2OperationCompleted(ByVal arg As Object)
            ' Returns without raising anything when no handler is attached.
            If (Not (Me.subitBugReport2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises subitBugReport2Completed, not submitBugReport2Completed.
                RaiseEvent subitBugReport2Completed(Me, New subitBugReport2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/submitBugReport2", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function submitBugReport2(ByVal userName As String, ByVal passWord As String, ByVal submissionType As Integer, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal screenShot() As Byte, ByVal description As String) As Integer
            ' Same six arguments in the same order as subitBugReport2. Only the method name, and
            ' so the SOAP action, differs.
            Dim results() As Object = Me.Invoke("submitBugReport2", New Object() {userName, passWord, submissionType, sku, screenShot, description})
            ' Integer reply, returned unchanged.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub submitBugReport2Async(ByVal userName As String, ByVal passWord As String, ByVal submissionType As Integer, ByVal sku As String, ByVal screenShot() As Byte, ByVal description As String)
            ' Forwards with Nothing as userState.
            Me.submitBugReport2Async(userName, passWord, submissionType, sku, screenShot, description, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub submitBugReport2Async(ByVal userName As String, ByVal passWord As String, ByVal submissionType As Integer, ByVal sku As String, ByVal screenShot() As Byte, ByVal description As String, ByVal userState As Object)
            ' Separate from subitBugReport2OperationCompleted, so the two operations never share a
            ' callback.
            If (Me.submitBugReport2OperationCompleted Is Nothing) Then
                Me.submitBugReport2OperationCompleted = AddressOf Me.OnsubmitBugReport2OperationCompleted
            End If
            ' The name string submitBugReport2 selects this operation's SOAP action.
            Me.InvokeAsync("submitBugReport2", New Object() {userName, passWord, submissionType, sku, screenShot, description}, Me.submitBugReport2OperationCompleted, userState)
        End Sub
        
        Private Sub OnsubmitBugReport2OperationCompleted(ByVal arg As Object)
            ' Checks the subscriber list of submitBugReport2Completed.
            If (Not (Me.submitBugReport2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args are built from the same four completion values as in every
                ' handler in this class.
                RaiseEvent submitBugReport2Completed(Me, New submitBugReport2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/SubmitFeedback", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubmitFeedback(ByVal uN As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, ByVal submissionType As Integer, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal screenShot() As Byte, ByVal description As String) As Integer
            ' SubmitFeedback sends the credentials as uN and the byte array pH, while the two
            ' bug-report calls send userName and passWord as strings. The screenshot grows by a
            ' third in base64, so 3 MB of image becomes 4 MB in the request.
            Dim results() As Object = Me.Invoke("SubmitFeedback", New Object() {uN, pH, submissionType, sku, screenShot, description})
            ' Integer reply, returned as received.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SubmitFeedbackAsync(ByVal uN As String, ByVal pH() As Byte, ByVal submissionType As Integer, ByVal sku As String, ByVal screenShot() As Byte, ByVal description As String)
            ' Six inputs plus Nothing for the state.
            Me.SubmitFeedbackAsync(uN, pH, submissionType, sku, screenShot, description, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SubmitFeedbackAsync(ByVal uN As String, ByVal pH() As Byte, ByVal submissionType As Integer, ByVal sku As String, ByVal screenShot() As Byte, ByVal description As String, ByVal userState As Object)
            ' Lazy creation of the SubmitFeedback callback.
            If (Me.SubmitFeedbackOperationCompleted Is Nothing) Then
                Me.SubmitFeedbackOperationCompleted = AddressOf Me.OnSubmitFeedbackOperationCompleted
            End If
            ' uN and pH fill the first two positions here, where the bug-report calls put userName
            ' and passWord.
            Me.InvokeAsync("SubmitFeedback", New Object() {uN, pH, submissionType, sku, screenShot, description}, Me.SubmitFeedbackOperationCompleted, userState)
        End Sub
        
        Private Sub OnSubmitFeedbackOperationCompleted(ByVal arg As Object)
            ' No subscriber means the result is dropped.
            If (Not (Me.SubmitFeedbackCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises SubmitFeedbackCompleted with this client as sender.
                RaiseEvent SubmitFeedbackCompleted(Me, New SubmitFeedbackCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/submitBugReport", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function submitBugReport(ByVal email As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal screenShot() As Byte, ByVal description As String) As Integer
            ' This call carries only an email address, a screenshot and a description. No
            ' credentials are part of the request.
            Dim results() As Object = Me.Invoke("submitBugReport", New Object() {email, screenShot, description})
            ' Returns the server's Integer unchanged.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub submitBugReportAsync(ByVal email As String, ByVal screenShot() As Byte, ByVal description As String)
            ' Three inputs, and Nothing as the state.
            Me.submitBugReportAsync(email, screenShot, description, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub submitBugReportAsync(ByVal email As String, ByVal screenShot() As Byte, ByVal description As String, ByVal userState As Object)
            ' Filled on the first submitBugReportAsync call.
            If (Me.submitBugReportOperationCompleted Is Nothing) Then
                Me.submitBugReportOperationCompleted = AddressOf Me.OnsubmitBugReportOperationCompleted
            End If
            ' email, screenShot and description, in signature order.
            Me.InvokeAsync("submitBugReport", New Object() {email, screenShot, description}, Me.submitBugReportOperationCompleted, userState)
        End Sub
        
        Private Sub OnsubmitBugReportOperationCompleted(ByVal arg As Object)
            ' Returns quietly without a handler.
            If (Not (Me.submitBugReportCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the completion to submitBugReportCompleted.
                RaiseEvent submitBugReportCompleted(Me, New submitBugReportCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/isLicenseIssuedForAct" & _
            "ivationKey", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isLicenseIssuedForActivationKey(ByVal activationKeyId As Integer) As Boolean
            ' The single Integer argument is wrapped in a one-element array. The answer is read
            ' from isLicenseIssuedForActivationKeyResult.
            Dim results() As Object = Me.Invoke("isLicenseIssuedForActivationKey", New Object() {activationKeyId})
            ' A Nothing result would convert to False under Option Strict Off.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub isLicenseIssuedForActivationKeyAsync(ByVal activationKeyId As Integer)
            ' Forwards the key id, with Nothing as state.
            Me.isLicenseIssuedForActivationKeyAsync(activationKeyId, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub isLicenseIssuedForActivationKeyAsync(ByVal activationKeyId As Integer, ByVal userState As Object)
            ' Lazy creation, as for every operation here.
            If (Me.isLicenseIssuedForActivationKeyOperationCompleted Is Nothing) Then
                Me.isLicenseIssuedForActivationKeyOperationCompleted = AddressOf Me.OnisLicenseIssuedForActivationKeyOperationCompleted
            End If
            ' One-element argument array, the same as in the blocking call.
            Me.InvokeAsync("isLicenseIssuedForActivationKey", New Object() {activationKeyId}, Me.isLicenseIssuedForActivationKeyOperationCompleted, userState)
        End Sub
        
        Private Sub OnisLicenseIssuedForActivationKeyOperationCompleted(ByVal arg As Object)
            ' No handler means the Boolean is dropped.
            If (Not (Me.isLicenseIssuedForActivationKeyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises isLicenseIssuedForActivationKeyCompleted.
                RaiseEvent isLicenseIssuedForActivationKeyCompleted(Me, New isLicenseIssuedForActivationKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/deleteLicense", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function deleteLicense(ByVal userName As String, ByVal password As String, ByVal activationKeyId As Integer) As Boolean
            ' A False reply is an ordinary answer from the server. A failure on the server side
            ' arrives as an exception from Invoke, not as False.
            Dim results() As Object = Me.Invoke("deleteLicense", New Object() {userName, password, activationKeyId})
            ' The Boolean from deleteLicenseResult is returned without further checks.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteLicenseAsync(ByVal userName As String, ByVal password As String, ByVal activationKeyId As Integer)
            ' Forwards with Nothing as userState.
            Me.deleteLicenseAsync(userName, password, activationKeyId, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteLicenseAsync(ByVal userName As String, ByVal password As String, ByVal activationKeyId As Integer, ByVal userState As Object)
            ' Filled by the first deleteLicenseAsync call.
            If (Me.deleteLicenseOperationCompleted Is Nothing) Then
                Me.deleteLicenseOperationCompleted = AddressOf Me.OndeleteLicenseOperationCompleted
            End If
            ' Order: userName, password, activationKeyId. The Integer is boxed into the array.
            Me.InvokeAsync("deleteLicense", New Object() {userName, password, activationKeyId}, Me.deleteLicenseOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteLicenseOperationCompleted(ByVal arg As Object)
            ' Skips raising when no one listens.
            If (Not (Me.deleteLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler receives the Boolean in Results at index 0.
                RaiseEvent deleteLicenseCompleted(Me, New deleteLicenseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/getUsersActivatedStan" & _
            "dAloneProducts", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUsersActivatedStandAloneProducts(ByVal userName As String, ByVal passWord As String) As TestInfo()
            ' The reply is cast to TestInfo(). The XmlInclude for TestInfo() on the class lets the
            ' serializer build that array type.
            Dim results() As Object = Me.Invoke("getUsersActivatedStandAloneProducts", New Object() {userName, passWord})
            ' A Nothing reply stays Nothing through the cast, so callers reading the array should
            ' handle both Nothing and an empty array.
            Return CType(results(0),TestInfo())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getUsersActivatedStandAloneProductsAsync(ByVal userName As String, ByVal passWord As String)
            ' Short overload with Nothing as state.
            Me.getUsersActivatedStandAloneProductsAsync(userName, passWord, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getUsersActivatedStandAloneProductsAsync(ByVal userName As String, ByVal passWord As String, ByVal userState As Object)
            ' Created once and reused for later calls.
            If (Me.getUsersActivatedStandAloneProductsOperationCompleted Is Nothing) Then
                Me.getUsersActivatedStandAloneProductsOperationCompleted = AddressOf Me.OngetUsersActivatedStandAloneProductsOperationCompleted
            End If
            ' The same two credentials, in the same order, as the blocking method.
            Me.InvokeAsync("getUsersActivatedStandAloneProducts", New Object() {userName, passWord}, Me.getUsersActivatedStandAloneProductsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetUsersActivatedStandAloneProductsOperationCompleted(ByVal arg As Object)
            ' No subscriber means the TestInfo array is dropped.
            If (Not (Me.getUsersActivatedStandAloneProductsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getUsersActivatedStandAloneProductsCompleted.
                RaiseEvent getUsersActivatedStandAloneProductsCompleted(Me, New getUsersActivatedStandAloneProductsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/getAvailableTests", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAvailableTests() As TestInfo()
            ' New Object(-1) {} is an empty array. -1 is the upper bound, so its length is 0 and
            ' the request carries no parameters.
            Dim results() As Object = Me.Invoke("getAvailableTests", New Object(-1) {})
            ' The same TestInfo() cast as getUsersActivatedStandAloneProducts, and Nothing passes
            ' through it unchanged.
            Return CType(results(0),TestInfo())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getAvailableTestsAsync()
            ' Forwards with Nothing as the state.
            Me.getAvailableTestsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getAvailableTestsAsync(ByVal userState As Object)
            ' Lazy creation of the getAvailableTests callback.
            If (Me.getAvailableTestsOperationCompleted Is Nothing) Then
                Me.getAvailableTestsOperationCompleted = AddressOf Me.OngetAvailableTestsOperationCompleted
            End If
            ' The same empty argument array is used for the async form; only userState
            ' distinguishes concurrent calls of this operation.
            Me.InvokeAsync("getAvailableTests", New Object(-1) {}, Me.getAvailableTestsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetAvailableTestsOperationCompleted(ByVal arg As Object)
            ' Returns without raising when no handler is attached.
            If (Not (Me.getAvailableTestsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getAvailableTestsCompleted.
                RaiseEvent getAvailableTestsCompleted(Me, New getAvailableTestsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/getAuthorsTests", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAuthorsTests(ByVal username As String, ByVal password As String) As TestInfo()
            ' username and password, in that order, become the two child elements of the request.
            Dim results() As Object = Me.Invoke("getAuthorsTests", New Object() {username, password})
            ' Cast to TestInfo(), the same as the other test-list calls.
            Return CType(results(0),TestInfo())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getAuthorsTestsAsync(ByVal username As String, ByVal password As String)
            ' Forwards with Nothing as state.
            Me.getAuthorsTestsAsync(username, password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getAuthorsTestsAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
            ' First call creates the delegate.
            If (Me.getAuthorsTestsOperationCompleted Is Nothing) Then
                Me.getAuthorsTestsOperationCompleted = AddressOf Me.OngetAuthorsTestsOperationCompleted
            End If
            ' The argument order matches the blocking method.
            Me.InvokeAsync("getAuthorsTests", New Object() {username, password}, Me.getAuthorsTestsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetAuthorsTestsOperationCompleted(ByVal arg As Object)
            ' No subscriber means the result is dropped.
            If (Not (Me.getAuthorsTestsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getAuthorsTestsCompleted with this client as sender.
                RaiseEvent getAuthorsTestsCompleted(Me, New getAuthorsTestsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/getVendors", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getVendors() As String()
            ' No arguments, sent as an empty array as in getAvailableTests.
            Dim results() As Object = Me.Invoke("getVendors", New Object(-1) {})
            ' Cast to String(). A Nothing reply passes through as Nothing.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getVendorsAsync()
            ' Forwards with Nothing as state.
            Me.getVendorsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getVendorsAsync(ByVal userState As Object)
            ' Lazy creation of the getVendors callback.
            If (Me.getVendorsOperationCompleted Is Nothing) Then
                Me.getVendorsOperationCompleted = AddressOf Me.OngetVendorsOperationCompleted
            End If
            ' An empty argument array, the same as in the blocking call.
            Me.InvokeAsync("getVendors", New Object(-1) {}, Me.getVendorsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetVendorsOperationCompleted(ByVal arg As Object)
            ' Returns quietly without a handler.
            If (Not (Me.getVendorsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getVendorsCompleted.
                RaiseEvent getVendorsCompleted(Me, New getVendorsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/getCertsTests", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCertsTests(ByVal cert As String) As TestInfo()
            ' The cert string is sent as given; this class does no trimming or checking before the
            ' call.
            Dim results() As Object = Me.Invoke("getCertsTests", New Object() {cert})
            ' The TestInfo array is returned as the serializer built it.
            Return CType(results(0),TestInfo())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getCertsTestsAsync(ByVal cert As String)
            ' Forwards cert, with Nothing as state.
            Me.getCertsTestsAsync(cert, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getCertsTestsAsync(ByVal cert As String, ByVal userState As Object)
            ' Filled on the first getCertsTestsAsync call.
            If (Me.getCertsTestsOperationCompleted Is Nothing) Then
                Me.getCertsTestsOperationCompleted = AddressOf Me.OngetCertsTestsOperationCompleted
            End If
            ' One-element array holding cert.
            Me.InvokeAsync("getCertsTests", New Object() {cert}, Me.getCertsTestsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetCertsTestsOperationCompleted(ByVal arg As Object)
            ' No subscriber means the result is dropped.
            If (Not (Me.getCertsTestsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getCertsTestsCompleted.
                RaiseEvent getCertsTestsCompleted(Me, New getCertsTestsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/getVendorsCerts", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getVendorsCerts(ByVal vendor As String) As String()
            ' vendor is the only argument, sent in a one-element array.
            Dim results() As Object = Me.Invoke("getVendorsCerts", New Object() {vendor})
            ' The reply is cast to String(), the same shape getVendors returns.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getVendorsCertsAsync(ByVal vendor As String)
            ' Forwards with Nothing as state.
            Me.getVendorsCertsAsync(vendor, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getVendorsCertsAsync(ByVal vendor As String, ByVal userState As Object)
            ' Lazy creation of the getVendorsCerts callback.
            If (Me.getVendorsCertsOperationCompleted Is Nothing) Then
                Me.getVendorsCertsOperationCompleted = AddressOf Me.OngetVendorsCertsOperationCompleted
            End If
            ' The same single argument as the blocking method.
            Me.InvokeAsync("getVendorsCerts", New Object() {vendor}, Me.getVendorsCertsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetVendorsCertsOperationCompleted(ByVal arg As Object)
            ' Returns without raising when nothing is attached.
            If (Not (Me.getVendorsCertsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getVendorsCertsCompleted.
                RaiseEvent getVendorsCertsCompleted(Me, New getVendorsCertsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/getVendorsTests", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getVendorsTests(ByVal vendor As String) As TestInfo()
            ' Takes the same vendor string as getVendorsCerts but calls a separate operation.
            Dim results() As Object = Me.Invoke("getVendorsTests", New Object() {vendor})
            ' Cast to TestInfo() rather than the String() that getVendorsCerts returns.
            Return CType(results(0),TestInfo())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getVendorsTestsAsync(ByVal vendor As String)
            ' Forwards with Nothing as state.
            Me.getVendorsTestsAsync(vendor, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getVendorsTestsAsync(ByVal vendor As String, ByVal userState As Object)
            ' First getVendorsTestsAsync call creates the delegate.
            If (Me.getVendorsTestsOperationCompleted Is Nothing) Then
                Me.getVendorsTestsOperationCompleted = AddressOf Me.OngetVendorsTestsOperationCompleted
            End If
            ' One-element array holding vendor.
            Me.InvokeAsync("getVendorsTests", New Object() {vendor}, Me.getVendorsTestsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetVendorsTestsOperationCompleted(ByVal arg As Object)
            ' No subscriber means the result is dropped.
            If (Not (Me.getVendorsTestsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises getVendorsTestsCompleted.
                RaiseEvent getVendorsTestsCompleted(Me, New getVendorsTestsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.examprep.example/StandAloneTestEngineServices/UserAccess/encryptedUserLogin", RequestNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", ResponseNamespace:="http://ws.examprep.example/StandAloneTestEngineServices/UserAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function encryptedUserLogin(ByVal userName As String, ByVal pass As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The reply is raw bytes decoded from base64. This class does not interpret them.
            Dim results() As Object = Me.Invoke("encryptedUserLogin", New Object() {userName, pass})
            ' The serializer has already turned the base64 text back into bytes. For example, 24
            ' characters decode to 18 bytes, or to 16 when the text ends in two padding
            ' characters.
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub encryptedUserLoginAsync(ByVal userName As String, ByVal pass As String)
            ' Forwards with Nothing as state.
            Me.encryptedUserLoginAsync(userName, pass, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub encryptedUserLoginAsync(ByVal userName As String, ByVal pass As String, ByVal userState As Object)
            ' Lazy creation of the encryptedUserLogin callback.
            If (Me.encryptedUserLoginOperationCompleted Is Nothing) Then
                Me.encryptedUserLoginOperationCompleted = AddressOf Me.OnencryptedUserLoginOperationCompleted
            End If
            ' userName and pass, in the same order as the blocking call.
            Me.InvokeAsync("encryptedUserLogin", New Object() {userName, pass}, Me.encryptedUserLoginOperationCompleted, userState)
        End Sub
        
        Private Sub OnencryptedUserLoginOperationCompleted(ByVal arg As Object)
            ' No handler means the returned bytes are dropped.
            If (Not (Me.encryptedUserLoginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises encryptedUserLoginCompleted with the byte array inside Results.
                RaiseEvent encryptedUserLoginCompleted(Me, New encryptedUserLoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels only the pending call started with this same userState. The completed event
            ' still fires for that call, with Cancelled set.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether the service address is a local server. True only for host name localhost
        ''' on port 1024 or higher. The result drives the automatic choice of default credentials in
        ''' the constructor and the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing, or the String.Empty instance itself, counts as not local and never reaches
            ' the Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returning early keeps Nothing away from the Uri constructor, which would throw
                ' ArgumentNullException for it.
                Return false
            End If
            ' The Uri constructor throws UriFormatException for a relative or malformed address.
            ' Such a URL therefore fails in the class constructor, or in the Url setter when
            ' assigned, before any call is made.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Port comes from the parsed Uri, so a URL without an explicit port gets its scheme's
            ' default: 80 for http, 443 for https. Both are below 1024 and so never count as
            ' local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Reached only for host localhost, in any letter case, on port 1024 or higher, for
                ' example port 8080.
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
