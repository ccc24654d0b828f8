Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Helpers
    
    ''' <summary>
    ''' Proxy for the Helpers SOAP service. Each operation is offered four ways: a blocking call, a
    ''' Begin/End pair built on IAsyncResult, and a pair of Async overloads that report through a
    ''' matching Completed event. The binding name and namespace here must match the binding the
    ''' service publishes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="HelpersSoap", [Namespace]:="http://webservices.example/StandAloneTestEngineServices/Helpers")>  _
    Public Class Helpers
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached completion delegate per operation. Each is created on the first Async call of
        ''' that operation and reused for every later call, so it is never rebuilt per call.
        ''' </summary>
        Private getShoppingCartLinkForOldProductIDOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Stays Nothing until the first getUpdateTestSOAPMessageSizeAsync call, which points it at
        ''' OngetUpdateTestSOAPMessageSizeOperationCompleted. The blocking method and the Begin/End
        ''' pair never read or write it, so a proxy used only through those keeps it Nothing for its
        ''' whole life.
        ''' </summary>
        Private getUpdateTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Written and read only by getUpdateCompressedTestSOAPMessageSizeAsync. It has to stay
        ''' apart from the uncompressed field. If the two operations shared one field, whichever
        ''' handler was cached first would receive both operations' completions and raise the wrong
        ''' event.
        ''' </summary>
        Private getUpdateCompressedTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Cached for isApplicationUpdateRequiredAsync. The handler it holds raises
        ''' isApplicationUpdateRequiredCompleted, whose args carry the Boolean answer together with
        ''' Error and Cancelled.
        ''' </summary>
        Private isApplicationUpdateRequiredOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by isPlatformUpdateNeededAsync on first use. It routes that operation's
        ''' completion to OnisPlatformUpdateNeededOperationCompleted.
        ''' </summary>
        Private isPlatformUpdateNeededOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to getRetrieveTestSOAPMessageSizeAsync alone. The compressed variant below has
        ''' its own field, even though both operations take the same four values.
        ''' </summary>
        Private getRetrieveTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Used only by getRetrieveCompressedTestSOAPMessageSizeAsync, which fills it on its first
        ''' call.
        ''' </summary>
        Private getRetrieveCompressedTestSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Not shared with the package-size operation that follows, although the two take identical
        ''' inputs. Each Async method reads and writes only the field named after it.
        ''' </summary>
        Private getApplicationPackageSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Holds the completion for testProxySettingsAsync. Like every field here, it is filled
        ''' lazily and then reused for as long as the proxy instance lives.
        ''' </summary>
        Private testProxySettingsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationUpdateErrorCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Kept apart from the field above so that the Integer-returning operation raises
        ''' getApplicationUpdateErrorCodeAsIntegerCompleted rather than the FileAccessErrorCodes
        ''' event.
        ''' </summary>
        Private getApplicationUpdateErrorCodeAsIntegerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getWhatsNewAllOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The two What's-new operations keep separate delegates. Their Completed events therefore
        ''' stay apart, even though both deliver WhatsNewItem arrays.
        ''' </summary>
        Private getWhatsNewOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Cached by getApplicationUpdateSOAPMessageSizeAsync. It is separate from the error-code
        ''' fields, although those operations take the same three inputs.
        ''' </summary>
        Private getApplicationUpdateSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Cached by getSupportFilesSOAPMessageSizeAsync on its first call and reused afterwards.
        ''' </summary>
        Private getSupportFilesSOAPMessageSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Last of the cached delegates. getForumURLByVendorAsync fills it on first use, and every
        ''' later call of that method passes the same instance to InvokeAsync.
        ''' </summary>
        Private getForumURLByVendorOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials, or when the starting address
        ''' was not local. While it is False, the Url setter may switch default credentials off by
        ''' itself.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from application settings. Assigning it through Me.Url runs the
        ''' shadowing setter below.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so the inherited Url and UseDefaultCredentials
            ' exist before the shadowing setter reads them in the next statement.
            MyBase.New
            ' Going through Me.Url rather than MyBase.Url runs the setter's check against the
            ' earlier base address. Because the flag is still False here, that check can at most
            ' write False to default credentials. A malformed setting is not caught on this line:
            ' it surfaces as a UriFormatException when the If below parses it. A blank setting is
            ' never parsed and counts as not local.
            Me.Url = My.MySettings.Default.CytaFen_Helpers_Helpers
            ' A localhost endpoint on port 1024 or above gets the logged-on user's credentials
            ' automatically. The flag stays False so that a later move to a non-local address
            ' takes them back off.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowing property also sets the flag to True, so the next
                ' line must put it back to False. If the two lines were swapped, the flag would
                ' stay True and the Url setter would never take the credentials off again.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint, credentials stay as the base class sets them. The flag
                ' is marked so that the Url setter never alters UseDefaultCredentials for this
                ' instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that moving the proxy from a local endpoint to a remote one also
        ''' drops the default credentials the constructor turned on.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads straight from the base class; the shadow adds behaviour only on
                ' assignment. Shadows hides the base member rather than overriding it. Code that
                ' holds this proxy as SoapHttpClientProtocol and sets Url through that type
                ' therefore skips the credential check below.
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url must be read before it is overwritten below. All three conditions
                ' must hold: the old address is local, the caller never set credentials, and the
                ' new address is not local. Example: moving from localhost:8080 to a remote host
                ' clears default credentials, while moving from a remote host to localhost:8080
                ' changes nothing. Moving back to a local address later does not turn them on
                ' again, because only the constructor does that.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly. Going through Me.UseDefaultCredentials
                    ' would mark the choice as explicit and stop the automatic handling.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Every assignment reaches this line, including one that repeats the current
                ' address. Example: starting at localhost:8080 with the flag False, assigning
                ' localhost:9000 keeps default credentials on. IsLocalFileSystemWebService still
                ' returns True for the new value, so the If above is skipped.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller made a choice. After any
        ''' assignment, even one that repeats the current value, the Url setter leaves credentials
        ''' alone.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' The value may have been changed by the constructor or by the Url setter, and
                ' neither of them marks the flag. Reading it therefore says nothing about whether
                ' the caller chose it.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base value is written before the flag, and both steps happen on every
                ' assignment. Assigning False counts as an explicit choice just as assigning True
                ' does.
                MyBase.UseDefaultCredentials = value
                ' Nothing after the constructor sets the flag back to False. From here on, the
                ' middle condition in the Url setter fails for this instance, and credentials
                ' change only when the caller assigns them.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Events raised by the Async overloads. The base class posts completion through the
        ''' SynchronizationContext that was current when the Async method was called, so a call
        ''' started on a UI thread reports back on that thread.
        ''' </summary>
        Public Event getShoppingCartLinkForOldProductIDCompleted As getShoppingCartLinkForOldProductIDCompletedEventHandler
        
        ''' <summary>
        ''' Raised from OngetUpdateTestSOAPMessageSizeOperationCompleted, and only when a handler is
        ''' attached at the moment the call finishes. A handler added later never sees that result.
        ''' </summary>
        Public Event getUpdateTestSOAPMessageSizeCompleted As getUpdateTestSOAPMessageSizeCompletedEventHandler
        
        Public Event getUpdateCompressedTestSOAPMessageSizeCompleted As getUpdateCompressedTestSOAPMessageSizeCompletedEventHandler
        
        ''' <summary>
        ''' One event serves both isApplicationUpdateRequiredAsync overloads. Only the UserState in
        ''' the args shows which call finished.
        ''' </summary>
        Public Event isApplicationUpdateRequiredCompleted As isApplicationUpdateRequiredCompletedEventHandler
        
        Public Event isPlatformUpdateNeededCompleted As isPlatformUpdateNeededCompletedEventHandler
        
        ''' <summary>
        ''' Raised only for getRetrieveTestSOAPMessageSizeAsync. Its compressed counterpart has its
        ''' own event below.
        ''' </summary>
        Public Event getRetrieveTestSOAPMessageSizeCompleted As getRetrieveTestSOAPMessageSizeCompletedEventHandler
        
        Public Event getRetrieveCompressedTestSOAPMessageSizeCompleted As getRetrieveCompressedTestSOAPMessageSizeCompletedEventHandler
        
        Public Event getApplicationPackageSOAPMessageSizeCompleted As getApplicationPackageSOAPMessageSizeCompletedEventHandler
        
        Public Event getNetsimx7ApplicationPackageSOAPMessageSizeCompleted As getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventHandler
        
        ''' <summary>
        ''' Handlers for testProxySettingsAsync learn the outcome here. A transport failure arrives
        ''' in the args' Error, not as an exception on the thread that started the call.
        ''' </summary>
        Public Event testProxySettingsCompleted As testProxySettingsCompletedEventHandler
        
        ''' <summary>
        ''' Carries the FileAccessErrorCodes result of getApplicationUpdateErrorCodeAsync inside its
        ''' args, alongside Error and Cancelled.
        ''' </summary>
        Public Event getApplicationUpdateErrorCodeCompleted As getApplicationUpdateErrorCodeCompletedEventHandler
        
        Public Event getApplicationUpdateErrorCodeAsIntegerCompleted As getApplicationUpdateErrorCodeAsIntegerCompletedEventHandler
        
        ''' <summary>
        ''' Raised for getWhatsNewAllAsync. The array inside its results can be Nothing, exactly as
        ''' with the blocking getWhatsNewAll.
        ''' </summary>
        Public Event getWhatsNewAllCompleted As getWhatsNewAllCompletedEventHandler
        
        Public Event getWhatsNewCompleted As getWhatsNewCompletedEventHandler
        
        ''' <summary>
        ''' Raised for getApplicationUpdateSOAPMessageSizeAsync, with the Long size held in the
        ''' results its args wrap.
        ''' </summary>
        Public Event getApplicationUpdateSOAPMessageSizeCompleted As getApplicationUpdateSOAPMessageSizeCompletedEventHandler
        
        Public Event getSupportFilesSOAPMessageSizeCompleted As getSupportFilesSOAPMessageSizeCompletedEventHandler
        
        ''' <summary>
        ''' Last of the Completed events. Each one is raised from exactly one private
        ''' On...OperationCompleted method, and only the Async overloads lead there. Begin/End
        ''' callers get their AsyncCallback instead.
        ''' </summary>
        Public Event getForumURLByVendorCompleted As getForumURLByVendorCompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action is split over two lines only by string concatenation, and the joined
        ''' text must equal the action the service expects. In wrapped literal style each parameter
        ''' name becomes a child element name, so renaming oldProductId changes the request on the
        ''' wire. The blocking call waits for the response; a SOAP fault comes back as a thrown
        ''' SoapException.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getShoppingCartLinkFo"& _ 
            "rOldProductID", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getShoppingCartLinkForOldProductID(ByVal oldProductId As String) As String
            ' The name passed to Invoke must be this method's own name. The base class looks it up
            ' to find the SoapDocumentMethod attribute and parameter metadata, so renaming the
            ' method without the string fails at run time. Values must be listed in declaration
            ' order.
            Dim results() As Object = Me.Invoke("getShoppingCartLinkForOldProductID", New Object() {oldProductId})
            ' The operation has no ByRef parameters, so results holds only the return value at
            ' index zero.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Begin uses the same name string and serializes with the metadata of the synchronous
        ''' method above, so the two must stay in step.
        ''' </summary>
        Public Function BegingetShoppingCartLinkForOldProductID(ByVal oldProductId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns at once. The IAsyncResult it hands back is the token
            ' EndgetShoppingCartLinkForOldProductID needs. callback runs when the response
            ' arrives, and asyncState is kept for that callback rather than sent to the service.
            Return Me.BeginInvoke("getShoppingCartLinkForOldProductID", New Object() {oldProductId}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke rethrows any failure from the call. It must receive the IAsyncResult returned
        ''' by the matching Begin call.
        ''' </summary>
        Public Function EndgetShoppingCartLinkForOldProductID(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits if the call has not finished yet. It then gives back the same
            ' results array layout that Invoke returns in the blocking method, with the return
            ' value at index zero.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Mirrors the cast in the blocking method, so both paths hand the caller either a
            ' String or Nothing.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as userState. The Completed event's UserState is then Nothing, and
        ''' handlers cannot tell concurrent calls of this overload apart.
        ''' </summary>
        Public Overloads Sub getShoppingCartLinkForOldProductIDAsync(ByVal oldProductId As String)
            Me.getShoppingCartLinkForOldProductIDAsync(oldProductId, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState comes back unchanged in the Completed event and is the key CancelAsync uses.
        ''' Giving each outstanding call its own object keeps their results apart.
        ''' </summary>
        Public Overloads Sub getShoppingCartLinkForOldProductIDAsync(ByVal oldProductId As String, ByVal userState As Object)
            ' Checked on every Async call. Only the first call of this operation finds Nothing and
            ' builds the delegate; later calls go straight to InvokeAsync.
            If (Me.getShoppingCartLinkForOldProductIDOperationCompleted Is Nothing) Then
                ' AddressOf binds to this instance, so the completion always returns to the proxy
                ' that started the call and raises that proxy's event.
                Me.getShoppingCartLinkForOldProductIDOperationCompleted = AddressOf Me.OngetShoppingCartLinkForOldProductIDOperationCompleted
            End If
            ' Returns without waiting for the response. The cached callback is posted when the
            ' call ends, whether it succeeded, faulted or was cancelled. userState is stored with
            ' the pending call so CancelAsync can find it.
            Me.InvokeAsync("getShoppingCartLinkForOldProductID", New Object() {oldProductId}, Me.getShoppingCartLinkForOldProductIDOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Private, so callers see completion only through the event. This method is the single
        ''' point that turns the base class's completion into
        ''' getShoppingCartLinkForOldProductIDCompleted.
        ''' </summary>
        Private Sub OngetShoppingCartLinkForOldProductIDOperationCompleted(ByVal arg As Object)
            ' VB keeps the subscribers in the hidden ...Event field. When nobody has subscribed,
            ' the completion is dropped without building event args.
            If (Not (Me.getShoppingCartLinkForOldProductIDCompletedEvent) Is Nothing) Then
                ' InvokeAsync always hands InvokeCompletedEventArgs to this SendOrPostCallback, so
                ' this cast holds.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are forwarded unchanged. Handlers should
                ' check Error and Cancelled before reading a result.
                RaiseEvent getShoppingCartLinkForOldProductIDCompleted(Me, New getShoppingCartLinkForOldProductIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' keyToEncryptWith travels as base64 text because of the DataType on this parameter. The
        ''' Begin and Async overloads omit the attribute but serialize using this method's metadata.
        ''' The size is a Long, so values above Integer's 2,147,483,647 arrive intact. Parameter
        ''' names such as SKU and lastUpdate become element names, so their spelling and casing are
        ''' part of the contract.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getUpdateTestSOAPMessa"& _ 
            "geSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUpdateTestSOAPMessageSize(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String) As Long
            ' The five values must match the five parameters in count and order, because Invoke
            ' pairs them with this method's parameter list by position. Listing SKU before
            ' keyToEncryptWith would put a String where base64 bytes are expected and break
            ' serialization.
            Dim results() As Object = Me.Invoke("getUpdateTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate})
            ' A boxed Long comes back for the size. If results(0) were Nothing, CType would yield
            ' 0, which a caller cannot tell apart from a real size of 0.
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetUpdateTestSOAPMessageSize(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' callback and asyncState stay on the client side; only the five request values go
            ' into the message. Match each Begin with EndgetUpdateTestSOAPMessageSize so that any
            ' failure is observed.
            Return Me.BeginInvoke("getUpdateTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate}, callback, asyncState)
        End Function
        
        Public Function EndgetUpdateTestSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            ' A SoapException for a fault, or a WebException for a transport failure, surfaces
            ' from EndInvoke here rather than from the Begin call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getUpdateTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String)
            ' Only adds Nothing as userState; the five request values pass through in the same
            ' order.
            Me.getUpdateTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, lastUpdate, Nothing)
        End Sub
        
        Public Overloads Sub getUpdateTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal userState As Object)
            If (Me.getUpdateTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getUpdateTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetUpdateTestSOAPMessageSizeOperationCompleted
            End If
            ' Uses the same name string as Invoke and BeginInvoke above. If the three drifted
            ' apart, the Async path would resolve different metadata from the blocking path, with
            ' no compile error to show it.
            Me.InvokeAsync("getUpdateTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate}, Me.getUpdateTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetUpdateTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getUpdateTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                ' SendOrPostCallback takes its argument As Object, so this cast restores the
                ' InvokeCompletedEventArgs that InvokeAsync supplied.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Me is passed as sender, so one handler attached to several proxies can tell them
                ' apart by that argument.
                RaiseEvent getUpdateTestSOAPMessageSizeCompleted(Me, New getUpdateTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same inputs and Long result as getUpdateTestSOAPMessageSize, but under a separate action
        ''' and operation name. The two strings must not be swapped.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getUpdateCompressedTes"& _ 
            "tSOAPMessageSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUpdateCompressedTestSOAPMessageSize(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String) As Long
            ' Same five values in the same order as getUpdateTestSOAPMessageSize. Only the name
            ' string differs, and it selects the metadata and with it the action and wrapper
            ' element that are sent.
            Dim results() As Object = Me.Invoke("getUpdateCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate})
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetUpdateCompressedTestSOAPMessageSize(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Shares only the argument list with the uncompressed Begin call; the name string
            ' keeps the two operations distinct.
            Return Me.BeginInvoke("getUpdateCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate}, callback, asyncState)
        End Function
        
        Public Function EndgetUpdateCompressedTestSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same Long cast as the blocking method, so a missing result reads as 0 here too.
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getUpdateCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String)
            Me.getUpdateCompressedTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, lastUpdate, Nothing)
        End Sub
        
        Public Overloads Sub getUpdateCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal userState As Object)
            If (Me.getUpdateCompressedTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getUpdateCompressedTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetUpdateCompressedTestSOAPMessageSizeOperationCompleted
            End If
            ' The delegate cached above sends the completion to
            ' OngetUpdateCompressedTestSOAPMessageSizeOperationCompleted, which raises only the
            ' compressed event.
            Me.InvokeAsync("getUpdateCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU, lastUpdate}, Me.getUpdateCompressedTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetUpdateCompressedTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getUpdateCompressedTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getUpdateCompressedTestSOAPMessageSizeCompleted(Me, New getUpdateCompressedTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the manifest bytes as base64 and returns a single Boolean. No user credentials are
        ''' part of this request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/isApplicationUpdateRequ"& _ 
            "ired", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isApplicationUpdateRequired(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte) As Boolean
            ' The manifest array is the one request value and sits at index zero of the argument
            ' array.
            Dim results() As Object = Me.Invoke("isApplicationUpdateRequired", New Object() {updateManifest})
            ' A missing result would convert to False, which looks the same as a False answer from
            ' the service.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginisApplicationUpdateRequired(ByVal updateManifest() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Builds the same one-element argument array as the blocking call. The IAsyncResult it
            ' returns must later go to EndisApplicationUpdateRequired.
            Return Me.BeginInvoke("isApplicationUpdateRequired", New Object() {updateManifest}, callback, asyncState)
        End Function
        
        Public Function EndisApplicationUpdateRequired(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same Boolean cast as the blocking call, so both paths read a missing result as
            ' False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isApplicationUpdateRequiredAsync(ByVal updateManifest() As Byte)
            Me.isApplicationUpdateRequiredAsync(updateManifest, Nothing)
        End Sub
        
        Public Overloads Sub isApplicationUpdateRequiredAsync(ByVal updateManifest() As Byte, ByVal userState As Object)
            If (Me.isApplicationUpdateRequiredOperationCompleted Is Nothing) Then
                Me.isApplicationUpdateRequiredOperationCompleted = AddressOf Me.OnisApplicationUpdateRequiredOperationCompleted
            End If
            ' Uses the same name string as the blocking call, so the manifest is serialized as
            ' base64 here too, through that method's metadata.
            Me.InvokeAsync("isApplicationUpdateRequired", New Object() {updateManifest}, Me.isApplicationUpdateRequiredOperationCompleted, userState)
        End Sub
        
        Private Sub OnisApplicationUpdateRequiredOperationCompleted(ByVal arg As Object)
            If (Not (Me.isApplicationUpdateRequiredCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args wrap the whole Results array, with the Boolean answer at index zero of
                ' it.
                RaiseEvent isApplicationUpdateRequiredCompleted(Me, New isApplicationUpdateRequiredCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends a file name together with the caller's hash bytes, in that order, and returns a
        ''' Boolean. The element names fileName and usersHash are part of the contract.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/isPlatformUpdateNeede"& _ 
            "d", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isPlatformUpdateNeeded(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte) As Boolean
            ' The array order mirrors the declaration: fileName first, usersHash second. Swapping
            ' them would pair a String with the base64 element and fail.
            Dim results() As Object = Me.Invoke("isPlatformUpdateNeeded", New Object() {fileName, usersHash})
            ' A missing result reads as False here, the same as a False answer from the service.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginisPlatformUpdateNeeded(ByVal fileName As String, ByVal usersHash() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Passes fileName and usersHash in the same positions as the blocking call.
            Return Me.BeginInvoke("isPlatformUpdateNeeded", New Object() {fileName, usersHash}, callback, asyncState)
        End Function
        
        Public Function EndisPlatformUpdateNeeded(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isPlatformUpdateNeededAsync(ByVal fileName As String, ByVal usersHash() As Byte)
            Me.isPlatformUpdateNeededAsync(fileName, usersHash, Nothing)
        End Sub
        
        Public Overloads Sub isPlatformUpdateNeededAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal userState As Object)
            If (Me.isPlatformUpdateNeededOperationCompleted Is Nothing) Then
                Me.isPlatformUpdateNeededOperationCompleted = AddressOf Me.OnisPlatformUpdateNeededOperationCompleted
            End If
            ' The Async path sends exactly the same two values. Only the way the Boolean is
            ' delivered differs: it arrives through isPlatformUpdateNeededCompleted.
            Me.InvokeAsync("isPlatformUpdateNeeded", New Object() {fileName, usersHash}, Me.isPlatformUpdateNeededOperationCompleted, userState)
        End Sub
        
        Private Sub OnisPlatformUpdateNeededOperationCompleted(ByVal arg As Object)
            If (Not (Me.isPlatformUpdateNeededCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent isPlatformUpdateNeededCompleted(Me, New isPlatformUpdateNeededCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Like the update-test size query but without lastUpdate: four values, in the order
        ''' userName, password, keyToEncryptWith, SKU.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getRetrieveTestSOAPMes"& _ 
            "sageSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getRetrieveTestSOAPMessageSize(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String) As Long
            ' Four values, matching the four parameters. There is no lastUpdate slot, so a fifth
            ' value would not match this operation's metadata.
            Dim results() As Object = Me.Invoke("getRetrieveTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU})
            ' The size comes back as a Long, and an empty result converts to 0.
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetRetrieveTestSOAPMessageSize(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Uses the same four-value array as the blocking call. Because values are matched by
            ' position, the order userName, password, keyToEncryptWith, SKU must be kept.
            Return Me.BeginInvoke("getRetrieveTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU}, callback, asyncState)
        End Function
        
        Public Function EndgetRetrieveTestSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getRetrieveTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String)
            Me.getRetrieveTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, Nothing)
        End Sub
        
        Public Overloads Sub getRetrieveTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.getRetrieveTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getRetrieveTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetRetrieveTestSOAPMessageSizeOperationCompleted
            End If
            ' Async variant of the same four-value request. The result reaches
            ' getRetrieveTestSOAPMessageSizeCompleted instead of being returned.
            Me.InvokeAsync("getRetrieveTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU}, Me.getRetrieveTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetRetrieveTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getRetrieveTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getRetrieveTestSOAPMessageSizeCompleted(Me, New getRetrieveTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same four inputs as getRetrieveTestSOAPMessageSize under its own action. The Long result
        ''' keeps sizes above 2 GB intact.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getRetrieveCompressedTe"& _ 
            "stSOAPMessageSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getRetrieveCompressedTestSOAPMessageSize(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String) As Long
            ' Same four values as getRetrieveTestSOAPMessageSize; the name string alone routes the
            ' request to the compressed operation.
            Dim results() As Object = Me.Invoke("getRetrieveCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU})
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetRetrieveCompressedTestSOAPMessageSize(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getRetrieveCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU}, callback, asyncState)
        End Function
        
        Public Function EndgetRetrieveCompressedTestSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same Long cast as the blocking call, so a missing result reads as 0.
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getRetrieveCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String)
            Me.getRetrieveCompressedTestSOAPMessageSizeAsync(userName, password, keyToEncryptWith, SKU, Nothing)
        End Sub
        
        Public Overloads Sub getRetrieveCompressedTestSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.getRetrieveCompressedTestSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getRetrieveCompressedTestSOAPMessageSizeOperationCompleted = AddressOf Me.OngetRetrieveCompressedTestSOAPMessageSizeOperationCompleted
            End If
            ' Caches its own delegate field, so completions of this operation never raise the
            ' uncompressed retrieve event.
            Me.InvokeAsync("getRetrieveCompressedTestSOAPMessageSize", New Object() {userName, password, keyToEncryptWith, SKU}, Me.getRetrieveCompressedTestSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetRetrieveCompressedTestSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getRetrieveCompressedTestSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getRetrieveCompressedTestSOAPMessageSizeCompleted(Me, New getRetrieveCompressedTestSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the manifest as base64 plus the fromBeta flag. A Boolean travels as xsd:boolean
        ''' text, so the service sees "true" or "false".
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getApplicationPackage"& _ 
            "SOAPMessageSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationPackageSOAPMessageSize(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal fromBeta As Boolean) As Long
            ' Two values in declaration order: the manifest as base64, then the fromBeta flag as
            ' xsd:boolean text.
            Dim results() As Object = Me.Invoke("getApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta})
            ' A missing result reads as 0 after the Long cast.
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetApplicationPackageSOAPMessageSize(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The flag is boxed into the array, and Begin sends the same two elements as the
            ' blocking call.
            Return Me.BeginInvoke("getApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta}, callback, asyncState)
        End Function
        
        Public Function EndgetApplicationPackageSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationPackageSOAPMessageSizeAsync(updateManifest, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationPackageSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getApplicationPackageSOAPMessageSizeOperationCompleted = AddressOf Me.OngetApplicationPackageSOAPMessageSizeOperationCompleted
            End If
            ' The Async overload sends the same two values and reports through
            ' getApplicationPackageSOAPMessageSizeCompleted.
            Me.InvokeAsync("getApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta}, Me.getApplicationPackageSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationPackageSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationPackageSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationPackageSOAPMessageSizeCompleted(Me, New getApplicationPackageSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same inputs and result type as getApplicationPackageSOAPMessageSize. Only the operation
        ''' name and action differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getNetsimx7Applicatio"& _ 
            "nPackageSOAPMessageSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getNetsimx7ApplicationPackageSOAPMessageSize(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal fromBeta As Boolean) As Long
            ' Same array as getApplicationPackageSOAPMessageSize. A wrong name string here would
            ' still compile and run, but it would call the other operation.
            Dim results() As Object = Me.Invoke("getNetsimx7ApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta})
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetNetsimx7ApplicationPackageSOAPMessageSize(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same two values as the blocking call, sent under this operation's name.
            Return Me.BeginInvoke("getNetsimx7ApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta}, callback, asyncState)
        End Function
        
        Public Function EndgetNetsimx7ApplicationPackageSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getNetsimx7ApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean)
            Me.getNetsimx7ApplicationPackageSOAPMessageSizeAsync(updateManifest, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getNetsimx7ApplicationPackageSOAPMessageSizeAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted = AddressOf Me.OngetNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted
            End If
            ' Has its own cached delegate, so its completion never raises the other package-size
            ' event.
            Me.InvokeAsync("getNetsimx7ApplicationPackageSOAPMessageSize", New Object() {updateManifest, fromBeta}, Me.getNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetNetsimx7ApplicationPackageSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getNetsimx7ApplicationPackageSOAPMessageSizeCompleted(Me, New getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless operation. The empty request still carries the wrapper element named after
        ''' the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/testProxySettings", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function testProxySettings() As Boolean
            ' New Object(-1) {} is an array of length zero, matching the operation's zero
            ' parameters.
            Dim results() As Object = Me.Invoke("testProxySettings", New Object(-1) {})
            ' Even a parameterless operation returns one result element, so results(0) holds the
            ' Boolean. A missing value reads as False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BegintestProxySettings(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' A new empty argument array is built on every call, so nothing is shared between
            ' requests.
            Return Me.BeginInvoke("testProxySettings", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndtestProxySettings(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same Boolean cast as the blocking call.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub testProxySettingsAsync()
            ' Forwards with Nothing as userState, so the Completed event carries Nothing as its
            ' UserState.
            Me.testProxySettingsAsync(Nothing)
        End Sub
        
        Public Overloads Sub testProxySettingsAsync(ByVal userState As Object)
            If (Me.testProxySettingsOperationCompleted Is Nothing) Then
                Me.testProxySettingsOperationCompleted = AddressOf Me.OntestProxySettingsOperationCompleted
            End If
            ' Again an empty argument array: only the wrapper element goes out, and the result
            ' arrives through testProxySettingsCompleted.
            Me.InvokeAsync("testProxySettings", New Object(-1) {}, Me.testProxySettingsOperationCompleted, userState)
        End Sub
        
        Private Sub OntestProxySettingsOperationCompleted(ByVal arg As Object)
            If (Not (Me.testProxySettingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent testProxySettingsCompleted(Me, New testProxySettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same three inputs as getApplicationUpdateErrorCodeAsInteger, but the response is
        ''' deserialized into FileAccessErrorCodes rather than a plain number.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getApplicationUpdate"& _ 
            "ErrorCode", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationUpdateErrorCode(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean) As FileAccessErrorCodes
            ' Three values in declaration order: fileName, usersHash as base64, then fromBeta.
            Dim results() As Object = Me.Invoke("getApplicationUpdateErrorCode", New Object() {fileName, usersHash, fromBeta})
            ' The serializer builds the FileAccessErrorCodes value from the response; this line
            ' only casts it back from Object.
            Return CType(results(0),FileAccessErrorCodes)
        End Function
        
        Public Function BegingetApplicationUpdateErrorCode(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getApplicationUpdateErrorCode", New Object() {fileName, usersHash, fromBeta}, callback, asyncState)
        End Function
        
        Public Function EndgetApplicationUpdateErrorCode(ByVal asyncResult As System.IAsyncResult) As FileAccessErrorCodes
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same cast on the asynchronous path, so both paths return the same type.
            Return CType(results(0),FileAccessErrorCodes)
        End Function
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationUpdateErrorCodeAsync(fileName, usersHash, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationUpdateErrorCodeOperationCompleted Is Nothing) Then
                Me.getApplicationUpdateErrorCodeOperationCompleted = AddressOf Me.OngetApplicationUpdateErrorCodeOperationCompleted
            End If
            ' Same three values as the blocking call; completion goes through
            ' getApplicationUpdateErrorCodeCompleted.
            Me.InvokeAsync("getApplicationUpdateErrorCode", New Object() {fileName, usersHash, fromBeta}, Me.getApplicationUpdateErrorCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationUpdateErrorCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationUpdateErrorCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationUpdateErrorCodeCompleted(Me, New getApplicationUpdateErrorCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same query as getApplicationUpdateErrorCode with an Integer result. Each of the two is
        ''' its own operation on the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getApplicationUpdate"& _ 
            "ErrorCodeAsInteger", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationUpdateErrorCodeAsInteger(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean) As Integer
            ' Sends the same three values as getApplicationUpdateErrorCode, but the name string
            ' selects this operation and its Integer result.
            Dim results() As Object = Me.Invoke("getApplicationUpdateErrorCodeAsInteger", New Object() {fileName, usersHash, fromBeta})
            ' A missing result would read as 0 after the Integer cast.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BegingetApplicationUpdateErrorCodeAsInteger(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getApplicationUpdateErrorCodeAsInteger", New Object() {fileName, usersHash, fromBeta}, callback, asyncState)
        End Function
        
        Public Function EndgetApplicationUpdateErrorCodeAsInteger(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsIntegerAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationUpdateErrorCodeAsIntegerAsync(fileName, usersHash, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationUpdateErrorCodeAsIntegerAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationUpdateErrorCodeAsIntegerOperationCompleted Is Nothing) Then
                Me.getApplicationUpdateErrorCodeAsIntegerOperationCompleted = AddressOf Me.OngetApplicationUpdateErrorCodeAsIntegerOperationCompleted
            End If
            ' Its own name string and delegate keep the Integer variant's completion separate from
            ' the FileAccessErrorCodes one.
            Me.InvokeAsync("getApplicationUpdateErrorCodeAsInteger", New Object() {fileName, usersHash, fromBeta}, Me.getApplicationUpdateErrorCodeAsIntegerOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationUpdateErrorCodeAsIntegerOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationUpdateErrorCodeAsIntegerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationUpdateErrorCodeAsIntegerCompleted(Me, New getApplicationUpdateErrorCodeAsIntegerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns an array of WhatsNewItem. CType passes Nothing through, so a response without
        ''' the array reaches the caller as Nothing, and callers must check before looping.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getWhatsNewAll", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getWhatsNewAll() As WhatsNewItem()
            ' An empty argument array, so the request is only the wrapper element for
            ' getWhatsNewAll.
            Dim results() As Object = Me.Invoke("getWhatsNewAll", New Object(-1) {})
            Return CType(results(0),WhatsNewItem())
        End Function
        
        Public Function BegingetWhatsNewAll(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same empty request as the blocking call.
            Return Me.BeginInvoke("getWhatsNewAll", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndgetWhatsNewAll(ByVal asyncResult As System.IAsyncResult) As WhatsNewItem()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same cast as the blocking method, so this path can also return Nothing where an
            ' array is expected.
            Return CType(results(0),WhatsNewItem())
        End Function
        
        Public Overloads Sub getWhatsNewAllAsync()
            Me.getWhatsNewAllAsync(Nothing)
        End Sub
        
        Public Overloads Sub getWhatsNewAllAsync(ByVal userState As Object)
            If (Me.getWhatsNewAllOperationCompleted Is Nothing) Then
                Me.getWhatsNewAllOperationCompleted = AddressOf Me.OngetWhatsNewAllOperationCompleted
            End If
            Me.InvokeAsync("getWhatsNewAll", New Object(-1) {}, Me.getWhatsNewAllOperationCompleted, userState)
        End Sub
        
        Private Sub OngetWhatsNewAllOperationCompleted(ByVal arg As Object)
            If (Not (Me.getWhatsNewAllCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getWhatsNewAllCompleted(Me, New getWhatsNewAllCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless like getWhatsNewAll and returns the same item type, under a separate
        ''' operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getWhatsNew", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getWhatsNew() As WhatsNewItem()
            ' The name string is getWhatsNew, not getWhatsNewAll. Both operations are
            ' parameterless and share a return type, so swapping the strings would still compile
            ' and cast cleanly while calling the other operation.
            Dim results() As Object = Me.Invoke("getWhatsNew", New Object(-1) {})
            Return CType(results(0),WhatsNewItem())
        End Function
        
        Public Function BegingetWhatsNew(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getWhatsNew", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndgetWhatsNew(ByVal asyncResult As System.IAsyncResult) As WhatsNewItem()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same array cast as the blocking call, so check for Nothing before looping.
            Return CType(results(0),WhatsNewItem())
        End Function
        
        Public Overloads Sub getWhatsNewAsync()
            Me.getWhatsNewAsync(Nothing)
        End Sub
        
        Public Overloads Sub getWhatsNewAsync(ByVal userState As Object)
            If (Me.getWhatsNewOperationCompleted Is Nothing) Then
                Me.getWhatsNewOperationCompleted = AddressOf Me.OngetWhatsNewOperationCompleted
            End If
            ' Sends the empty request for getWhatsNew; the array comes back through
            ' getWhatsNewCompleted.
            Me.InvokeAsync("getWhatsNew", New Object(-1) {}, Me.getWhatsNewOperationCompleted, userState)
        End Sub
        
        Private Sub OngetWhatsNewOperationCompleted(ByVal arg As Object)
            If (Not (Me.getWhatsNewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getWhatsNewCompleted(Me, New getWhatsNewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same inputs as getApplicationUpdateErrorCode (file name, hash bytes, fromBeta), but
        ''' returns a size as Long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getApplicationUpdate"& _ 
            "SOAPMessageSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationUpdateSOAPMessageSize(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean) As Long
            ' Three values in declaration order, the same layout as getApplicationUpdateErrorCode,
            ' sent under this operation's name.
            Dim results() As Object = Me.Invoke("getApplicationUpdateSOAPMessageSize", New Object() {fileName, usersHash, fromBeta})
            ' A missing result reads as 0 after the Long cast.
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetApplicationUpdateSOAPMessageSize(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three values as the blocking call.
            Return Me.BeginInvoke("getApplicationUpdateSOAPMessageSize", New Object() {fileName, usersHash, fromBeta}, callback, asyncState)
        End Function
        
        Public Function EndgetApplicationUpdateSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getApplicationUpdateSOAPMessageSizeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationUpdateSOAPMessageSizeAsync(fileName, usersHash, fromBeta, Nothing)
        End Sub
        
        Public Overloads Sub getApplicationUpdateSOAPMessageSizeAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationUpdateSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getApplicationUpdateSOAPMessageSizeOperationCompleted = AddressOf Me.OngetApplicationUpdateSOAPMessageSizeOperationCompleted
            End If
            ' Completion raises getApplicationUpdateSOAPMessageSizeCompleted through the delegate
            ' cached above.
            Me.InvokeAsync("getApplicationUpdateSOAPMessageSize", New Object() {fileName, usersHash, fromBeta}, Me.getApplicationUpdateSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationUpdateSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationUpdateSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationUpdateSOAPMessageSizeCompleted(Me, New getApplicationUpdateSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The byte array here is named updateManifest, not keyToEncryptWith. Because element names
        ''' follow parameter names, that name must stay as it is.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getSupportFilesSOAPMe"& _ 
            "ssageSize", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getSupportFilesSOAPMessageSize(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal SKU As String) As Long
            ' updateManifest fills the third slot, where the retrieve size queries send
            ' keyToEncryptWith. Its position matches the parameter list, while its element name
            ' follows the parameter name.
            Dim results() As Object = Me.Invoke("getSupportFilesSOAPMessageSize", New Object() {userName, password, updateManifest, SKU})
            ' The Long cast turns a missing result into 0.
            Return CType(results(0),Long)
        End Function
        
        Public Function BegingetSupportFilesSOAPMessageSize(ByVal userName As String, ByVal password As String, ByVal updateManifest() As Byte, ByVal SKU As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same four values in the same order as the blocking call.
            Return Me.BeginInvoke("getSupportFilesSOAPMessageSize", New Object() {userName, password, updateManifest, SKU}, callback, asyncState)
        End Function
        
        Public Function EndgetSupportFilesSOAPMessageSize(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub getSupportFilesSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal updateManifest() As Byte, ByVal SKU As String)
            Me.getSupportFilesSOAPMessageSizeAsync(userName, password, updateManifest, SKU, Nothing)
        End Sub
        
        Public Overloads Sub getSupportFilesSOAPMessageSizeAsync(ByVal userName As String, ByVal password As String, ByVal updateManifest() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.getSupportFilesSOAPMessageSizeOperationCompleted Is Nothing) Then
                Me.getSupportFilesSOAPMessageSizeOperationCompleted = AddressOf Me.OngetSupportFilesSOAPMessageSizeOperationCompleted
            End If
            ' Same four-value request; the size arrives through
            ' getSupportFilesSOAPMessageSizeCompleted.
            Me.InvokeAsync("getSupportFilesSOAPMessageSize", New Object() {userName, password, updateManifest, SKU}, Me.getSupportFilesSOAPMessageSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetSupportFilesSOAPMessageSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.getSupportFilesSOAPMessageSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getSupportFilesSOAPMessageSizeCompleted(Me, New getSupportFilesSOAPMessageSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The single parameter is named Vendor with a capital V. In wrapped literal style that
        ''' exact name becomes the request element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.example/StandAloneTestEngineServices/Helpers/getForumURLByVendor", RequestNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", ResponseNamespace:="http://webservices.example/StandAloneTestEngineServices/Helpers", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getForumURLByVendor(ByVal Vendor As String) As String
            ' One value in, one String out.
            Dim results() As Object = Me.Invoke("getForumURLByVendor", New Object() {Vendor})
            ' The String cast lets Nothing pass through, so a caller can receive Nothing for the
            ' URL.
            Return CType(results(0),String)
        End Function
        
        Public Function BegingetForumURLByVendor(ByVal Vendor As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same single value as the blocking call.
            Return Me.BeginInvoke("getForumURLByVendor", New Object() {Vendor}, callback, asyncState)
        End Function
        
        Public Function EndgetForumURLByVendor(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getForumURLByVendorAsync(ByVal Vendor As String)
            Me.getForumURLByVendorAsync(Vendor, Nothing)
        End Sub
        
        Public Overloads Sub getForumURLByVendorAsync(ByVal Vendor As String, ByVal userState As Object)
            If (Me.getForumURLByVendorOperationCompleted Is Nothing) Then
                Me.getForumURLByVendorOperationCompleted = AddressOf Me.OngetForumURLByVendorOperationCompleted
            End If
            ' Sends the Vendor value and reports the String through getForumURLByVendorCompleted.
            Me.InvokeAsync("getForumURLByVendor", New Object() {Vendor}, Me.getForumURLByVendorOperationCompleted, userState)
        End Sub
        
        Private Sub OngetForumURLByVendorOperationCompleted(ByVal arg As Object)
            If (Not (Me.getForumURLByVendorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getForumURLByVendorCompleted(Me, New getForumURLByVendorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels only the pending Async call started with an equal userState. That call's
        ''' Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The behaviour is the base class's; the Shadows wrapper adds nothing. Calling
            ' CancelAsync through a SoapHttpClientProtocol reference therefore has the same
            ' effect.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Used by both the constructor and the Url setter to decide whether default credentials
        ''' are handled automatically. It reads only the URL text and makes no network call.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or empty returns False before any parsing happens.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Because a blank address counts as not local, the constructor marks the flag
                ' explicit when the setting is blank. The setter never clears credentials when the
                ' old address was blank.
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed address. A bad
            ' endpoint in settings therefore surfaces as an exception from the constructor or the
            ' Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must hold: the port is 1024 or higher, and the host equals localhost in
            ' any letter case. Examples: localhost on port 8080 is local. An http address on
            ' localhost with no port gets the default 80 from Uri and is not local. A numeric
            ' loopback address on port 8080 is not local either, because only the host name is
            ' compared.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Every other address, including remote hosts on high ports, falls through to False.
            Return false
        End Function
    End Class
    
End Namespace
