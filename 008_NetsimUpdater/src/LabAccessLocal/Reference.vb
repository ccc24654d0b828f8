' A SOAP client for a remote service whose calls list SKUs and lab packs, download a lab pack as
' bytes, fetch a lab pack hash, and read database descriptions and records. Each blocking method
' passes its operation name and arguments to Invoke and casts the first returned element to the
' declared type. Each Async method lazily stores one completion callback per operation, starts the
' call with InvokeAsync, and on completion wraps the library's InvokeCompletedEventArgs in a typed
' event-args class before raising that operation's event. The typed Result properties rethrow any
' error or cancellation before reading the value. The constructor takes the endpoint from
' application settings, and the shadowed Url and UseDefaultCredentials properties share a flag so
' that credentials switched on automatically for a localhost endpoint are dropped when the
' endpoint moves elsewhere.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace LabAccessLocal
    
    ''' <summary>
    ''' The binding attribute supplies the SOAP binding name and XML namespace that every operation
    ''' below sends and expects, so a change here must match the service description on the server
    ''' side.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LabAccessSoap", [Namespace]:="http://services.selnero.com/netsim9services/")>  _
    Public Class LabAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached completion delegate per asynchronous operation; each starts as Nothing and is
        ''' created on the first Async call for that operation, then reused for every later call.
        ''' </summary>
        Private RetrieveEcommerceSkusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveLabPacksOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveLabPackListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveLabPackOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLabPackHashOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDBDescriptionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDBDescription1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDBRecordsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True when the caller has set UseDefaultCredentials, or when the constructor saw a
        ''' non-local endpoint; false only when the constructor switched credentials on by itself
        ''' for a localhost endpoint, which lets the Url setter undo that choice later.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor runs first, so the base Url is still unset when the settings
            ' value is assigned on the next line.
            MyBase.New
            ' This assignment goes through the shadowed Url setter; because the base Url is not
            ' yet a localhost address, the setter's check fails and the value is simply stored.
            Me.Url = My.MySettings.Default.Updates_Core_LabAccessLocal_LabAccess
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Setting the shadowed property also sets the flag to true, which is why the next
                ' line must reset it; swapping the two lines would leave the credentials marked as
                ' explicit.
                Me.UseDefaultCredentials = true
                ' Marks the default credentials as implicit, so a later move of Url to a non-local
                ' address turns them off again.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the flag is set true, so later Url changes never touch
                ' the credentials setting the caller chooses.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Because this property shadows rather than overrides, the credential logic in the setter
        ''' only runs when the object is used through a LabAccess reference; code holding a
        ''' SoapHttpClientProtocol reference writes the base Url directly.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set(ByVal value As String)
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays false; going through the
                    ' shadowed setter would mark the credentials as explicit.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The check reads the old base Url above, so it must run before this line stores
                ' the new value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that every caller-made change is recorded as explicit,
        ''' whatever value is assigned.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set(ByVal value As Boolean)
                MyBase.UseDefaultCredentials = value
                ' Once set, nothing in this class resets the flag to false, so from then on Url
                ' changes leave the credentials as the caller set them.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event RetrieveEcommerceSkusCompleted As RetrieveEcommerceSkusCompletedEventHandler
        
        '''<remarks/>
        Public Event RetrieveLabPacksCompleted As RetrieveLabPacksCompletedEventHandler
        
        '''<remarks/>
        Public Event RetrieveLabPackListCompleted As RetrieveLabPackListCompletedEventHandler
        
        '''<remarks/>
        Public Event RetrieveLabPackCompleted As RetrieveLabPackCompletedEventHandler
        
        '''<remarks/>
        Public Event GetLabPackHashCompleted As GetLabPackHashCompletedEventHandler
        
        '''<remarks/>
        Public Event GetDBDescriptionCompleted As GetDBDescriptionCompletedEventHandler
        
        '''<remarks/>
        Public Event GetDBDescription1Completed As GetDBDescription1CompletedEventHandler
        
        '''<remarks/>
        Public Event GetDBRecordsCompleted As GetDBRecordsCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveEcommerceSkus", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveEcommerceSkus() As String()
            ' Invoke looks up the SOAP metadata by this method's name, sends a request with no
            ' parameters (New Object(-1) {} is a zero-length array) and returns the decoded
            ' response parts, of which element 0 is the return value; a SOAP fault surfaces as an
            ' exception from Invoke.
            Dim results() As Object = Me.Invoke("RetrieveEcommerceSkus", New Object(-1) {})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub RetrieveEcommerceSkusAsync()
            ' Delegates with a Nothing user state, so completion handlers cannot tell this call
            ' from others started the same way.
            Me.RetrieveEcommerceSkusAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RetrieveEcommerceSkusAsync(ByVal userState As Object)
            ' The delegate is built only once per instance; later calls reuse the cached one.
            If (Me.RetrieveEcommerceSkusOperationCompleted Is Nothing) Then
                Me.RetrieveEcommerceSkusOperationCompleted = AddressOf Me.OnRetrieveEcommerceSkusOperationCompleted
            End If
            ' InvokeAsync returns at once; when the response arrives, the cached callback is
            ' invoked with an InvokeCompletedEventArgs carrying the results, any error, the
            ' cancelled flag and the userState passed here.
            Me.InvokeAsync("RetrieveEcommerceSkus", New Object(-1) {}, Me.RetrieveEcommerceSkusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler shared by every RetrieveEcommerceSkus asynchronous call on this
        ''' instance; it converts the library's completion data into the typed event arguments.
        ''' </summary>
        Private Sub OnRetrieveEcommerceSkusOperationCompleted(ByVal arg As Object)
            ' RetrieveEcommerceSkusCompletedEvent is the hidden delegate field Visual Basic
            ' creates for the event; when no handler is attached, the result is discarded without
            ' building event arguments.
            If (Not (Me.RetrieveEcommerceSkusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array is passed through unread, so a failed or cancelled call still
                ' raises the event and the error only surfaces when a handler reads Result.
                RaiseEvent RetrieveEcommerceSkusCompleted(Me, New RetrieveEcommerceSkusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveLabPacks", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPacks(ByVal sku As String) As String()
            ' The single SKU string becomes the one wrapped request parameter; the response's
            ' string array is returned as element 0.
            Dim results() As Object = Me.Invoke("RetrieveLabPacks", New Object() {sku})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub RetrieveLabPacksAsync(ByVal sku As String)
            ' Same as the two-argument overload with no user state.
            Me.RetrieveLabPacksAsync(sku, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RetrieveLabPacksAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.RetrieveLabPacksOperationCompleted Is Nothing) Then
                Me.RetrieveLabPacksOperationCompleted = AddressOf Me.OnRetrieveLabPacksOperationCompleted
            End If
            ' The argument array order must match the parameters of the blocking RetrieveLabPacks
            ' method, since both share the same SOAP metadata.
            Me.InvokeAsync("RetrieveLabPacks", New Object() {sku}, Me.RetrieveLabPacksOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveLabPacksOperationCompleted(ByVal arg As Object)
            ' Skips the event when nobody is subscribed to RetrieveLabPacksCompleted.
            If (Not (Me.RetrieveLabPacksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPacksCompleted(Me, New RetrieveLabPacksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveLabPacks2", RequestElementName:="RetrieveLabPacks2", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseElementName:="RetrieveLabPacks2Response", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPackList(ByVal EcommerceSKU As String) As <System.Xml.Serialization.XmlArrayAttribute("RetrieveLabPacks2Result")> String()
            ' Invoke is given the method name, not the wire name: the attribute above maps it to
            ' the RetrieveLabPacks2 request element and action, and the returned array is read
            ' from the RetrieveLabPacks2Result element.
            Dim results() As Object = Me.Invoke("RetrieveLabPackList", New Object() {EcommerceSKU})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub RetrieveLabPackListAsync(ByVal EcommerceSKU As String)
            ' Passes Nothing as the user state to the full overload.
            Me.RetrieveLabPackListAsync(EcommerceSKU, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RetrieveLabPackListAsync(ByVal EcommerceSKU As String, ByVal userState As Object)
            If (Me.RetrieveLabPackListOperationCompleted Is Nothing) Then
                Me.RetrieveLabPackListOperationCompleted = AddressOf Me.OnRetrieveLabPackListOperationCompleted
            End If
            ' Uses the same method name as the blocking call so that the RetrieveLabPacks2 wire
            ' mapping also applies to asynchronous calls.
            Me.InvokeAsync("RetrieveLabPackList", New Object() {EcommerceSKU}, Me.RetrieveLabPackListOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveLabPackListOperationCompleted(ByVal arg As Object)
            ' Builds the typed arguments only if RetrieveLabPackListCompleted has handlers.
            If (Not (Me.RetrieveLabPackListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPackListCompleted(Me, New RetrieveLabPackListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveLabPack", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPack(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The five values are sent in parameter order; the user name and password travel as
            ' ordinary element values in the request body rather than through the protocol's
            ' Credentials property, uniqueKey is sent base64-encoded, and the base64 response is
            ' decoded back into the byte array returned here.
            Dim results() As Object = Me.Invoke("RetrieveLabPack", New Object() {labPackSku, userName, password, sku, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub RetrieveLabPackAsync(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte)
            ' Forwards all five request values plus a Nothing user state.
            Me.RetrieveLabPackAsync(labPackSku, userName, password, sku, uniqueKey, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RetrieveLabPackAsync(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveLabPackOperationCompleted Is Nothing) Then
                Me.RetrieveLabPackOperationCompleted = AddressOf Me.OnRetrieveLabPackOperationCompleted
            End If
            ' Argument order here must match the blocking RetrieveLabPack signature exactly, since
            ' the same metadata maps array positions to request elements.
            Me.InvokeAsync("RetrieveLabPack", New Object() {labPackSku, userName, password, sku, uniqueKey}, Me.RetrieveLabPackOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveLabPackOperationCompleted(ByVal arg As Object)
            ' No event arguments are built unless RetrieveLabPackCompleted has a subscriber.
            If (Not (Me.RetrieveLabPackCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The decoded byte array stays inside invokeArgs.Results until a handler reads
                ' RetrieveLabPackCompletedEventArgs.Result.
                RaiseEvent RetrieveLabPackCompleted(Me, New RetrieveLabPackCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetLabPackHash", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLabPackHash(ByVal labSku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The response element is declared as base64Binary, so the returned value arrives
            ' already decoded into bytes.
            Dim results() As Object = Me.Invoke("GetLabPackHash", New Object() {labSku})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetLabPackHashAsync(ByVal labSku As String)
            ' Starts the hash request without a user state.
            Me.GetLabPackHashAsync(labSku, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetLabPackHashAsync(ByVal labSku As String, ByVal userState As Object)
            If (Me.GetLabPackHashOperationCompleted Is Nothing) Then
                Me.GetLabPackHashOperationCompleted = AddressOf Me.OnGetLabPackHashOperationCompleted
            End If
            ' A single-element argument array carrying the lab SKU, matching the blocking
            ' GetLabPackHash call.
            Me.InvokeAsync("GetLabPackHash", New Object() {labSku}, Me.GetLabPackHashOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLabPackHashOperationCompleted(ByVal arg As Object)
            ' Raises GetLabPackHashCompleted only when handlers exist.
            If (Not (Me.GetLabPackHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLabPackHashCompleted(Me, New GetLabPackHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBDescription", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBDescription() As String
            ' Calls the parameterless GetDBDescription operation; element 0 of the response is the
            ' description string.
            Dim results() As Object = Me.Invoke("GetDBDescription", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetDBDescriptionAsync()
            ' Forwards to the overload below with no user state.
            Me.GetDBDescriptionAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetDBDescriptionAsync(ByVal userState As Object)
            If (Me.GetDBDescriptionOperationCompleted Is Nothing) Then
                Me.GetDBDescriptionOperationCompleted = AddressOf Me.OnGetDBDescriptionOperationCompleted
            End If
            ' An empty argument array, as for the blocking call.
            Me.InvokeAsync("GetDBDescription", New Object(-1) {}, Me.GetDBDescriptionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDBDescriptionOperationCompleted(ByVal arg As Object)
            ' Raises GetDBDescriptionCompleted only when a handler is attached.
            If (Not (Me.GetDBDescriptionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBDescriptionCompleted(Me, New GetDBDescriptionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.WebMethodAttribute(MessageName:="GetDBDescription1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBDescription_2", RequestElementName:="GetDBDescription_2", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseElementName:="GetDBDescription_2Response", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBDescription(ByVal activatedProducts As String) As <System.Xml.Serialization.XmlElementAttribute("GetDBDescription_2Result")> String
            ' This overload is told apart from the parameterless one by its message name: Invoke
            ' is passed "GetDBDescription1", which the WebMethod attribute binds to this method,
            ' while the request goes out as GetDBDescription_2 and the string is read from
            ' GetDBDescription_2Result.
            Dim results() As Object = Me.Invoke("GetDBDescription1", New Object() {activatedProducts})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetDBDescription1Async(ByVal activatedProducts As String)
            ' The asynchronous pair carries the 1 suffix because it must name a separate event and
            ' callback from the parameterless GetDBDescription operation.
            Me.GetDBDescription1Async(activatedProducts, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetDBDescription1Async(ByVal activatedProducts As String, ByVal userState As Object)
            If (Me.GetDBDescription1OperationCompleted Is Nothing) Then
                Me.GetDBDescription1OperationCompleted = AddressOf Me.OnGetDBDescription1OperationCompleted
            End If
            ' Must use "GetDBDescription1" so the asynchronous call picks the overload with the
            ' activatedProducts parameter rather than the parameterless operation.
            Me.InvokeAsync("GetDBDescription1", New Object() {activatedProducts}, Me.GetDBDescription1OperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDBDescription1OperationCompleted(ByVal arg As Object)
            ' Raises GetDBDescription1Completed only if it has subscribers.
            If (Not (Me.GetDBDescription1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBDescription1Completed(Me, New GetDBDescription1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBRecords", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBRecords(ByVal serializedListOfRecords As String) As String
            ' The request carries one string parameter and the reply is one string; any structure
            ' inside either string is left to the caller.
            Dim results() As Object = Me.Invoke("GetDBRecords", New Object() {serializedListOfRecords})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetDBRecordsAsync(ByVal serializedListOfRecords As String)
            ' Starts the records request with no user state.
            Me.GetDBRecordsAsync(serializedListOfRecords, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetDBRecordsAsync(ByVal serializedListOfRecords As String, ByVal userState As Object)
            If (Me.GetDBRecordsOperationCompleted Is Nothing) Then
                Me.GetDBRecordsOperationCompleted = AddressOf Me.OnGetDBRecordsOperationCompleted
            End If
            ' One-element argument array, in the same shape as the blocking GetDBRecords call.
            Me.InvokeAsync("GetDBRecords", New Object() {serializedListOfRecords}, Me.GetDBRecordsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDBRecordsOperationCompleted(ByVal arg As Object)
            ' Skips event creation when GetDBRecordsCompleted has no handlers.
            If (Not (Me.GetDBRecordsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBRecordsCompleted(Me, New GetDBRecordsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call started with this userState; its completion
            ' event is then raised with Cancelled set, and reading Result throws.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as a local development service: a localhost host on
        ''' port 1024 or above. The constructor and the Url setter both rely on it to choose default
        ''' credentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or an empty address is treated as not local, which is what lets the first
            ' Url assignment in the constructor pass through the setter unchanged.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw UriFormatException,
            ' which then escapes from the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RetrieveEcommerceSkusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the decoded response parts for one completed RetrieveEcommerceSkus call; element 0
        ''' is the string array.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend so that only code in this assembly, such as the completion handler, creates these
        ''' arguments; the error, cancelled flag and user state are kept by the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' Throws if the call failed or was cancelled, so handlers must check Error or
                ' Cancelled first or be ready to catch; the results array is only read when the
                ' call succeeded.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RetrieveLabPacksCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response parts from RetrieveLabPacks; element 0 holds the returned string array.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the array reference as given; the cast to String() waits until Result is
            ' read.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' Rethrows the recorded error or reports cancellation before the results are
                ' touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RetrieveLabPackListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response parts of the RetrieveLabPacks2 reply, as produced for RetrieveLabPackList.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' Throws on failure or cancellation; otherwise element 0 is cast to the string
                ' array read from RetrieveLabPacks2Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RetrieveLabPackCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response parts for a RetrieveLabPack call; element 0 is the decoded lab pack bytes.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' A failed download surfaces here when a handler reads Result, not when the event
                ' is raised.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLabPackHashCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the GetLabPackHash response; element 0 is the decoded hash bytes.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Guards the read so a faulted or cancelled call throws instead of returning a
                ' missing value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDBDescriptionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response parts of the parameterless GetDBDescription call.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows the call's error or signals cancellation before returning element 0 as
                ' a string.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDBDescription1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response parts of the activatedProducts overload, read from GetDBDescription_2Result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Same guard as the other Result properties: nothing is read from results unless
                ' the call succeeded.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDBRecordsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the GetDBRecords reply; element 0 is the returned string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws for a failed or cancelled records request; on success the string is
                ' returned exactly as the response decoded it.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
