Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace NetsimAccessLocal
    
    ''' <summary>
    ''' SOAP client for the NetsimAccess service. Each operation comes as a blocking call, a
    ''' Begin/End pair, and an ...Async call with a matching ...Completed event. The binding is
    ''' document/literal wrapped, so each call is one XML element whose name and namespace come from
    ''' the SoapDocumentMethod attribute. Overloads carry a WebMethod MessageName, and that name,
    ''' not the .NET method name, is the string passed to Invoke, BeginInvoke and InvokeAsync.
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NetsimAccessSoap", [Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimAccess")>  _
    Public Class NetsimAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached completion callback per operation. Each stays Nothing until that operation's
        ''' first ...Async call.
        ''' </summary>
        Private retrieveLicenseServerCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves only the sku overload keyed retrieveLicenseServerCommandSet1. If that overload
        ''' reused the field above, its completions would go through
        ''' OnretrieveLicenseServerCommandSetOperationCompleted and raise the parameterless
        ''' overload's event with the wrong arguments.
        ''' </summary>
        Private retrieveLicenseServerCommandSet1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Like each field in this group, it is assigned only in its own userState overload, only
        ''' while it is still Nothing, and is never cleared. One delegate therefore serves every
        ''' later call of that operation on this proxy.
        ''' </summary>
        Private retrieveDemoCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves retrieveCommandSetAsync, the four-value request that carries credentials,
        ''' uniqueKey and sku.
        ''' </summary>
        Private retrieveCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves UpdateLastUsedTimeAsync, whose completion carries a Boolean answer rather than
        ''' bytes.
        ''' </summary>
        Private UpdateLastUsedTimeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' RetrieveCommandSetLicenseFile has two overloads and so two callbacks. This one belongs
        ''' to the five-argument form sent under the unnumbered element name.
        ''' </summary>
        Private RetrieveCommandSetLicenseFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to the six-argument license-file overload that adds expirationDate. Its name
        ''' follows the Invoke key RetrieveCommandSetLicenseFile1, not the wire element, which ends
        ''' in 2.
        ''' </summary>
        Private RetrieveCommandSetLicenseFile1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to the byte-array overload of RetrieveVersionXmlFile, which goes out as the
        ''' RetrieveVersionXmlFile2 element.
        ''' </summary>
        Private RetrieveVersionXmlFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to the user-name overload of RetrieveVersionXmlFile. It is keyed
        ''' RetrieveVersionXmlFile1 even though its wire element is the unnumbered one.
        ''' </summary>
        Private RetrieveVersionXmlFile1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves RetrieveTimedLicenseFileAsync. This operation has a single overload, so no suffix
        ''' is needed.
        ''' </summary>
        Private RetrieveTimedLicenseFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The three activateProductNonBee fields are numbered after the Invoke keys. This first
        ''' one belongs to the byte-array overload, whose wire element is activateProductNonBEE_3.
        ''' </summary>
        Private activateProductNonBeeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to the four-value user-name overload, whose answer is an ActivationResponse sent
        ''' as activateProductNonBEE_2.
        ''' </summary>
        Private activateProductNonBee1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to the five-value overload that ends with sku, sent as the plain
        ''' activateProductNonBee element.
        ''' </summary>
        Private activateProductNonBee2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private isAuthorizedForContentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' isAuthorizedForContent2 is a separate service operation with its own name, not an
        ''' overload, so this field and the one above never stand in for each other.
        ''' </summary>
        Private isAuthorizedForContent2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves the three-string account check, which sends no uniqueKey.
        ''' </summary>
        Private ValidateSelneroAccountOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The three hash fields follow the three Invoke keys. This one serves the sku and md5
        ''' overload, sent as getCommandDatabaseHash3.
        ''' </summary>
        Private getCommandDatabaseHashOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves the parameterless hash overload, sent as the bare getCommandDatabaseHash element.
        ''' </summary>
        Private getCommandDatabaseHash1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves the sku-only hash overload. It is the one hash form whose key and wire name
        ''' agree.
        ''' </summary>
        Private getCommandDatabaseHash2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves the parameterless getAssemblyVersion call.
        ''' </summary>
        Private getAssemblyVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves the sku overload of getAssemblyVersion, which is sent as getAssemblyVersion2.
        ''' </summary>
        Private getAssemblyVersion1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private customerPurchasedProductOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The last of the completion callbacks. There is exactly one such field for each
        ''' operation's userState overload in the class.
        ''' </summary>
        Private IsValidNetsimProductOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on automatically for a local address.
        ''' While False, the Url setter may switch them off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the shipped address through the shadowed Url property, then decides whether the
        ''' credentials setting counts as chosen. With the shipped address the port is 80, so the
        ''' Else branch runs and the flag is True from the start.
        ''' </summary>
        Public Sub New()
            ' The base constructor sets the protocol defaults that the shadowed Url and
            ' UseDefaultCredentials members below then read and change.
            MyBase.New
            ' Runs the shadowed setter. Its reset test looks at the address held before this
            ' assignment, not at this one.
            Me.Url = "http://localhost/StandAloneTestEngineServices/NetsimAccess.asmx"
            ' Reads back the address just stored, through the shadowed getter. If the shipped
            ' address named localhost with a port of 1024 or more, such as 8080, this test would
            ' pass and default credentials would be switched on.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed property, whose setter forces the flag to True.
                ' The next line must come after it to put the flag back to False. In the other
                ' order the automatic choice would look explicit, and a later move to a non-local
                ' address would keep default credentials on.
                Me.UseDefaultCredentials = true
                ' This leaves the only state in which the Url setter can later clear the
                ' credentials: base value True and flag False.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' No address other than a local one at port 1024 or above changes the credentials.
                ' Marking them explicit stops the Url setter from ever clearing them afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the address can undo default credentials that were
        ''' switched on only because the previous address was local.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The getter has no side effects. Reading Url never touches the credentials or the
                ' flag.
                Return MyBase.Url
            End Get
            Set
                ' All three tests read state from before the assignment below. The old address
                ' must be local, no caller may have set the credentials, and the new address must
                ' not be local. If MyBase.Url were assigned first, this check would test the new
                ' address twice and the reset could never happen.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Written to MyBase rather than Me so the explicit flag stays False. Going
                    ' through Me.UseDefaultCredentials would mark the choice as the caller's.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored in every case. The reverse move, from a non-local to a local address,
                ' never turns default credentials on. Only the constructor does that.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment by a caller, True or False, is recorded
        ''' as deliberate and survives later Url changes.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Reading leaves the flag as it is. Only an assignment counts as a caller's
                ' choice.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any assignment counts, even one that repeats the value already held. Setting
                ' True while on a local address therefore still stops the Url setter from clearing
                ' it when the address later moves away.
                MyBase.UseDefaultCredentials = value
                ' From here on the Url setter leaves the credentials alone, for the life of this
                ' proxy.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Completion events for the ...Async calls. They are raised through the synchronization
        ''' context captured when InvokeAsync was called. A handler attached after the call starts
        ''' still receives it if it is attached before completion.
        ''' </summary>
        Public Event retrieveLicenseServerCommandSetCompleted As retrieveLicenseServerCommandSetCompletedEventHandler
        
        ''' <summary>
        ''' Raised only by the completion of the sku overload. The parameterless overload raises the
        ''' event above instead.
        ''' </summary>
        Public Event retrieveLicenseServerCommandSet1Completed As retrieveLicenseServerCommandSet1CompletedEventHandler
        
        Public Event retrieveDemoCommandSetCompleted As retrieveDemoCommandSetCompletedEventHandler
        
        ''' <summary>
        ''' Raised for retrieveCommandSetAsync calls. Handlers tell concurrent calls apart only by
        ''' the UserState they carry.
        ''' </summary>
        Public Event retrieveCommandSetCompleted As retrieveCommandSetCompletedEventHandler
        
        ''' <summary>
        ''' Its handlers see completions of UpdateLastUsedTimeAsync only, whatever userState each
        ''' call was given.
        ''' </summary>
        Public Event UpdateLastUsedTimeCompleted As UpdateLastUsedTimeCompletedEventHandler
        
        Public Event RetrieveCommandSetLicenseFileCompleted As RetrieveCommandSetLicenseFileCompletedEventHandler
        
        ''' <summary>
        ''' Raised only for the six-argument license-file overload. The five-argument form raises
        ''' the event above.
        ''' </summary>
        Public Event RetrieveCommandSetLicenseFile1Completed As RetrieveCommandSetLicenseFile1CompletedEventHandler
        
        Public Event RetrieveVersionXmlFileCompleted As RetrieveVersionXmlFileCompletedEventHandler
        
        Public Event RetrieveVersionXmlFile1Completed As RetrieveVersionXmlFile1CompletedEventHandler
        
        Public Event RetrieveTimedLicenseFileCompleted As RetrieveTimedLicenseFileCompletedEventHandler
        
        ''' <summary>
        ''' There are three events for the three activateProductNonBee overloads. Each is raised
        ''' only by the completion callback whose number suffix matches its own.
        ''' </summary>
        Public Event activateProductNonBeeCompleted As activateProductNonBeeCompletedEventHandler
        
        Public Event activateProductNonBee1Completed As activateProductNonBee1CompletedEventHandler
        
        Public Event activateProductNonBee2Completed As activateProductNonBee2CompletedEventHandler
        
        Public Event isAuthorizedForContentCompleted As isAuthorizedForContentCompletedEventHandler
        
        ''' <summary>
        ''' Raised only for isAuthorizedForContent2Async. It is never raised for the Boolean
        ''' operation above.
        ''' </summary>
        Public Event isAuthorizedForContent2Completed As isAuthorizedForContent2CompletedEventHandler
        
        Public Event ValidateSelneroAccountCompleted As ValidateSelneroAccountCompletedEventHandler
        
        ''' <summary>
        ''' The hash events follow the Invoke keys: no suffix for sku and md5, 1 for no arguments,
        ''' and 2 for sku alone.
        ''' </summary>
        Public Event getCommandDatabaseHashCompleted As getCommandDatabaseHashCompletedEventHandler
        
        Public Event getCommandDatabaseHash1Completed As getCommandDatabaseHash1CompletedEventHandler
        
        Public Event getCommandDatabaseHash2Completed As getCommandDatabaseHash2CompletedEventHandler
        
        Public Event getAssemblyVersionCompleted As getAssemblyVersionCompletedEventHandler
        
        ''' <summary>
        ''' Raised only for getAssemblyVersion1Async, the sku form.
        ''' </summary>
        Public Event getAssemblyVersion1Completed As getAssemblyVersion1CompletedEventHandler
        
        Public Event customerPurchasedProductCompleted As customerPurchasedProductCompletedEventHandler
        
        ''' <summary>
        ''' Raised only for IsValidNetsimProductAsync calls on this proxy.
        ''' </summary>
        Public Event IsValidNetsimProductCompleted As IsValidNetsimProductCompletedEventHandler
        
        ''' <summary>
        ''' Blocks the calling thread until the answer arrives or the base Timeout elapses. The
        ''' result is base64Binary on the wire, where every 3 bytes travel as 4 characters, so a
        ''' 16-byte payload is 24 characters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommand"& _ 
            "Set", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveLicenseServerCommandSet() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' New Object(-1) {} has upper bound -1, so no parameters are sent. The string names
            ' the proxy method and must match its .NET name or MessageName.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet", New Object(-1) {})
            ' There are no out parameters, so the return element is the only item in results.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Returns at once. The callback is not marshalled to the caller's context, and the
        ''' returned IAsyncResult must be handed to EndretrieveLicenseServerCommandSet to get the
        ''' bytes or the error.
        ''' </summary>
        Public Function BeginretrieveLicenseServerCommandSet(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' BeginInvoke resolves the same key as the blocking call, so the request on the wire
            ' is identical. asyncState is handed back on the IAsyncResult for the callback to
            ' read.
            Return Me.BeginInvoke("retrieveLicenseServerCommandSet", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Each IAsyncResult from BeginretrieveLicenseServerCommandSet should be passed here once
        ''' to collect its bytes or its error.
        ''' </summary>
        Public Function EndretrieveLicenseServerCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' EndInvoke waits if the call is still running and rethrows any SOAP fault or
            ' transport error from it.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A response with no result element leaves results(0) as Nothing, so this returns a
            ' Nothing array rather than an empty one. Callers must check for Nothing before
            ' reading Length.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Same as passing Nothing as userState, which leaves no state object to match in
        ''' CancelAsync or in the Completed arguments.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSetAsync()
            ' Delegating keeps the cached-callback logic in the userState overload alone.
            Me.retrieveLicenseServerCommandSetAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns without waiting. The answer arrives only through
        ''' retrieveLicenseServerCommandSetCompleted, and it is dropped if no handler is attached
        ''' when the call completes.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSetAsync(ByVal userState As Object)
            ' The delegate is built on the first call and cached. Later calls of this operation
            ' reuse it and are told apart only by userState.
            If (Me.retrieveLicenseServerCommandSetOperationCompleted Is Nothing) Then
                ' The delegate is bound to this proxy instance, so each proxy builds and caches
                ' its own on its first asynchronous call.
                Me.retrieveLicenseServerCommandSetOperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSetOperationCompleted
            End If
            ' A non-Nothing userState keys the pending call on this proxy. Reusing one that is
            ' still pending throws.
            Me.InvokeAsync("retrieveLicenseServerCommandSet", New Object(-1) {}, Me.retrieveLicenseServerCommandSetOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when InvokeAsync finishes. The hidden field
        ''' retrieveLicenseServerCommandSetCompletedEvent is Nothing while no handler is attached.
        ''' In that case the result, including any error, is dropped and no event arguments are
        ''' built.
        ''' </summary>
        Private Sub OnretrieveLicenseServerCommandSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveLicenseServerCommandSetCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands back InvokeCompletedEventArgs. Results holds the return value
                ' at index 0.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState are passed on unchanged so a handler can tell a
                ' failed or cancelled call apart and match it to its request.
                RaiseEvent retrieveLicenseServerCommandSetCompleted(Me, New retrieveLicenseServerCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Its MessageName, retrieveLicenseServerCommandSet1, is the key passed to Invoke. The SOAP
        ''' action and request element end in Set2, and the answer is read from
        ''' retrieveLicenseServerCommandSet2Result. Changing any one of these names alone breaks the
        ''' call.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="retrieveLicenseServerCommandSet1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommand"& _ 
            "Set2", RequestElementName:="retrieveLicenseServerCommandSet2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="retrieveLicenseServerCommandSet2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveLicenseServerCommandSet(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("retrieveLicenseServerCommandSet2Result", DataType:="base64Binary")> Byte()
            ' The MessageName is needed because the parameterless overload already holds the key
            ' retrieveLicenseServerCommandSet.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet1", New Object() {sku})
            ' The bytes come from retrieveLicenseServerCommandSet2Result and follow the same
            ' Nothing rule as the parameterless overload.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The Begin and End names carry the 1 of the key, which keeps them apart from the
        ''' parameterless pair that shares the .NET name.
        ''' </summary>
        Public Function BeginretrieveLicenseServerCommandSet1(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("retrieveLicenseServerCommandSet1", New Object() {sku}, callback, asyncState)
        End Function
        
        Public Function EndretrieveLicenseServerCommandSet1(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' Only an IAsyncResult from BeginretrieveLicenseServerCommandSet1 belongs here, since
            ' the key and result element differ from the parameterless pair.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' With userState left as Nothing, this call cannot be singled out later in CancelAsync.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet1Async(ByVal sku As String)
            Me.retrieveLicenseServerCommandSet1Async(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' This delegate is separate from the parameterless overload's, so a handler on
        ''' retrieveLicenseServerCommandSetCompleted never sees these results.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet1Async(ByVal sku As String, ByVal userState As Object)
            If (Me.retrieveLicenseServerCommandSet1OperationCompleted Is Nothing) Then
                Me.retrieveLicenseServerCommandSet1OperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSet1OperationCompleted
            End If
            ' The key and array match the blocking overload, so the sku is written into the Set2
            ' request element.
            Me.InvokeAsync("retrieveLicenseServerCommandSet1", New Object() {sku}, Me.retrieveLicenseServerCommandSet1OperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveLicenseServerCommandSet1OperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveLicenseServerCommandSet1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is handed on, so the event arguments hold the same
                ' return value that the blocking call would cast.
                RaiseEvent retrieveLicenseServerCommandSet1Completed(Me, New retrieveLicenseServerCommandSet1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only the sku is sent. No user name, password or uniqueKey travels with this call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveDemoCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveDemoCommandSet(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' No check is made on sku here. Whatever the caller passes is sent as the single child
            ' of the request element.
            Dim results() As Object = Me.Invoke("retrieveDemoCommandSet", New Object() {sku})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginretrieveDemoCommandSet(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same key and single-element array as the blocking call, so both forms send identical
            ' requests.
            Return Me.BeginInvoke("retrieveDemoCommandSet", New Object() {sku}, callback, asyncState)
        End Function
        
        Public Function EndretrieveDemoCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The demo bytes, or Nothing when the response held no result element.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveDemoCommandSetAsync(ByVal sku As String)
            Me.retrieveDemoCommandSetAsync(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Unlike most operations in the class, this array holds no credentials.
        ''' </summary>
        Public Overloads Sub retrieveDemoCommandSetAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.retrieveDemoCommandSetOperationCompleted Is Nothing) Then
                Me.retrieveDemoCommandSetOperationCompleted = AddressOf Me.OnretrieveDemoCommandSetOperationCompleted
            End If
            Me.InvokeAsync("retrieveDemoCommandSet", New Object() {sku}, Me.retrieveDemoCommandSetOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveDemoCommandSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveDemoCommandSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised on failure too, with Error set. Handlers should check Error and Cancelled
                ' before they use the result.
                RaiseEvent retrieveDemoCommandSetCompleted(Me, New retrieveDemoCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The parameter order is userName, password, uniqueKey, sku. Values are matched to request
        ''' elements by their position in the object array, so the array below must keep that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveCommandSet(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' UpdateLastUsedTime and RetrieveCommandSetLicenseFile put sku before uniqueKey, so
            ' argument lists cannot be copied between them unchanged.
            Dim results() As Object = Me.Invoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku})
            ' Both uniqueKey going out and the command set coming back are base64 text. For
            ' example, a 20-byte uniqueKey takes ceil(20 / 3) = 7 groups of 4, or 28 characters,
            ' with one padding character.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The array built here must follow the same order as the blocking call, or the service
        ''' receives the values in the wrong elements.
        ''' </summary>
        Public Function BeginretrieveCommandSet(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        Public Function EndretrieveCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' Returns the same byte array, or Nothing, that the blocking call would return for the
            ' same response.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveCommandSetAsync(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            ' Passes the four values through in the same order and adds Nothing as userState.
            Me.retrieveCommandSetAsync(userName, password, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub retrieveCommandSetAsync(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.retrieveCommandSetOperationCompleted Is Nothing) Then
                Me.retrieveCommandSetOperationCompleted = AddressOf Me.OnretrieveCommandSetOperationCompleted
            End If
            ' The password travels as ordinary element text in the request body, like the other
            ' strings in this array.
            Me.InvokeAsync("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku}, Me.retrieveCommandSetOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveCommandSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveCommandSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A handler can tell this call's completion apart from other calls of the same
                ' operation only through UserState.
                RaiseEvent retrieveCommandSetCompleted(Me, New retrieveCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A failed call raises an exception instead of returning False, so False here is an answer
        ''' from the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/UpdateLastUsedTime", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateLastUsedTime(ByVal username As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As Boolean
            ' The service may write the Boolean answer as true, false, 1 or 0. All four are valid
            ' xs:boolean forms, and each maps onto a Visual Basic Boolean.
            Dim results() As Object = Me.Invoke("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey})
            ' CType(Nothing, Boolean) gives False in Visual Basic, so an empty return element
            ' cannot be told from a False answer.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginUpdateLastUsedTime(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin sends the same four values, in the same order, as the blocking call.
            Return Me.BeginInvoke("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey}, callback, asyncState)
        End Function
        
        Public Function EndUpdateLastUsedTime(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Applies the same Boolean conversion as the blocking call to the results that
            ' EndInvoke returns.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UpdateLastUsedTimeAsync(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte)
            ' Adds Nothing as userState and changes nothing else.
            Me.UpdateLastUsedTimeAsync(username, password, sku, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' username and password are kept in the argument array until the call completes.
        ''' </summary>
        Public Overloads Sub UpdateLastUsedTimeAsync(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.UpdateLastUsedTimeOperationCompleted Is Nothing) Then
                Me.UpdateLastUsedTimeOperationCompleted = AddressOf Me.OnUpdateLastUsedTimeOperationCompleted
            End If
            Me.InvokeAsync("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey}, Me.UpdateLastUsedTimeOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateLastUsedTimeOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateLastUsedTimeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers see Cancelled and Error exactly as InvokeAsync reported them.
                RaiseEvent UpdateLastUsedTimeCompleted(Me, New UpdateLastUsedTimeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' commandSetDateTimeCreated is a String, so the proxy sends it exactly as given. Any date
        ''' format has to match what the service parses.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Five values in request order. uniqueKey is the only one sent as base64; the rest go
            ' out as element text.
            Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated})
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The argument order must match the blocking overload: userName, password, sku, uniqueKey,
        ''' commandSetDateTimeCreated.
        ''' </summary>
        Public Function BeginRetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated}, callback, asyncState)
        End Function
        
        Public Function EndRetrieveCommandSetLicenseFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the license file bytes, or Nothing when the result element was absent.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveCommandSetLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String)
            ' Forwards the five values with Nothing as userState.
            Me.RetrieveCommandSetLicenseFileAsync(userName, password, sku, uniqueKey, commandSetDateTimeCreated, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveCommandSetLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal userState As Object)
            If (Me.RetrieveCommandSetLicenseFileOperationCompleted Is Nothing) Then
                Me.RetrieveCommandSetLicenseFileOperationCompleted = AddressOf Me.OnRetrieveCommandSetLicenseFileOperationCompleted
            End If
            ' This key selects the five-argument form. The six-argument form must use
            ' RetrieveCommandSetLicenseFile1 with its own callback field.
            Me.InvokeAsync("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated}, Me.RetrieveCommandSetLicenseFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveCommandSetLicenseFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveCommandSetLicenseFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised even when the request failed. The failure travels in the Error passed
                ' here.
                RaiseEvent RetrieveCommandSetLicenseFileCompleted(Me, New RetrieveCommandSetLicenseFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The shorter overload travels as RetrieveCommandSetLicenseFile. This one is keyed
        ''' RetrieveCommandSetLicenseFile1 for Invoke but travels as RetrieveCommandSetLicenseFile2,
        ''' and its answer is read from RetrieveCommandSetLicenseFile2Result. expirationDate is a
        ''' String, so it is sent exactly as the caller formats it.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="RetrieveCommandSetLicenseFile1"), _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFi"& _ 
            "le2", RequestElementName:="RetrieveCommandSetLicenseFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveCommandSetLicenseFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveCommandSetLicenseFile2Result", DataType:="base64Binary")> Byte()
            ' Six values. expirationDate follows commandSetDateTimeCreated, and both are strings,
            ' so swapping them would still compile.
            Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate})
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' This is the six-argument form. Its End method must be EndRetrieveCommandSetLicenseFile1
        ''' to stay paired with the same key.
        ''' </summary>
        Public Function BeginRetrieveCommandSetLicenseFile1(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The bytes from RetrieveCommandSetLicenseFile2Result, or Nothing.
        ''' </summary>
        Public Function EndRetrieveCommandSetLicenseFile1(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveCommandSetLicenseFile1Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String)
            ' Forwards the six values with Nothing as userState.
            Me.RetrieveCommandSetLicenseFile1Async(userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveCommandSetLicenseFile1Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal userState As Object)
            If (Me.RetrieveCommandSetLicenseFile1OperationCompleted Is Nothing) Then
                Me.RetrieveCommandSetLicenseFile1OperationCompleted = AddressOf Me.OnRetrieveCommandSetLicenseFile1OperationCompleted
            End If
            ' Keyed RetrieveCommandSetLicenseFile1 and paired with the callback for the
            ' six-argument form.
            Me.InvokeAsync("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate}, Me.RetrieveCommandSetLicenseFile1OperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveCommandSetLicenseFile1OperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveCommandSetLicenseFile1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises the event for the six-argument form only.
                RaiseEvent RetrieveCommandSetLicenseFile1Completed(Me, New RetrieveCommandSetLicenseFile1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' No MessageName is given here, so Invoke uses RetrieveVersionXmlFile, yet the SOAP action
        ''' and elements are the ...2 ones. The user-name overload below goes out as plain
        ''' RetrieveVersionXmlFile under the key RetrieveVersionXmlFile1. The wire names are crossed
        ''' relative to the .NET overloads, so keep each attribute with its own method.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile2", RequestElementName:="RetrieveVersionXmlFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveVersionXmlFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFile2Result", DataType:="base64Binary")> Byte()
            ' ActivationData and uniqueKey are both byte arrays, so swapping them compiles without
            ' complaint. Keep the order of the signature.
            Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey})
            ' The bytes from RetrieveVersionXmlFile2Result, or Nothing if that element was
            ' missing.
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginRetrieveVersionXmlFile(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin uses the unnumbered key as well, so it also goes out as
            ' RetrieveVersionXmlFile2.
            Return Me.BeginInvoke("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey}, callback, asyncState)
        End Function
        
        Public Function EndRetrieveVersionXmlFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveVersionXmlFileAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte)
            Me.RetrieveVersionXmlFileAsync(ActivationData, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveVersionXmlFileAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveVersionXmlFileOperationCompleted Is Nothing) Then
                Me.RetrieveVersionXmlFileOperationCompleted = AddressOf Me.OnRetrieveVersionXmlFileOperationCompleted
            End If
            ' Both byte arrays go out as base64, with each 3 bytes becoming 4 characters. Two
            ' 30-byte arrays, for example, add 40 + 40 = 80 characters to the body.
            Me.InvokeAsync("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey}, Me.RetrieveVersionXmlFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveVersionXmlFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveVersionXmlFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveVersionXmlFileCompleted(Me, New RetrieveVersionXmlFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request element here is the plain RetrieveVersionXmlFile, even though Invoke is
        ''' given RetrieveVersionXmlFile1.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="RetrieveVersionXmlFile1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile", RequestElementName:="RetrieveVersionXmlFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFileResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveVersionXmlFile(ByVal userName As String, ByVal password As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFileResult", DataType:="base64Binary")> Byte()
            ' Sent as the plain RetrieveVersionXmlFile element. Here activationKey is a string,
            ' not the byte-array activation data of the other overload.
            Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginRetrieveVersionXmlFile1(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' BeginRetrieveVersionXmlFile1 is the user-name form and BeginRetrieveVersionXmlFile
            ' is the byte-array form, whatever the wire names suggest.
            Return Me.BeginInvoke("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey}, callback, asyncState)
        End Function
        
        Public Function EndRetrieveVersionXmlFile1(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveVersionXmlFile1Async(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.RetrieveVersionXmlFile1Async(userName, password, activationKey, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveVersionXmlFile1Async(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveVersionXmlFile1OperationCompleted Is Nothing) Then
                Me.RetrieveVersionXmlFile1OperationCompleted = AddressOf Me.OnRetrieveVersionXmlFile1OperationCompleted
            End If
            ' Same key and array as the blocking user-name overload.
            Me.InvokeAsync("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey}, Me.RetrieveVersionXmlFile1OperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveVersionXmlFile1OperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveVersionXmlFile1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveVersionXmlFile1Completed(Me, New RetrieveVersionXmlFile1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' sku and activationKey are both strings, and a swap would not be caught at compile time.
        ''' The array below puts sku first.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveTimedLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveTimedLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Five values, with sku third and activationKey fourth. uniqueKey comes last and is
            ' the only base64 value.
            Dim results() As Object = Me.Invoke("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginRetrieveTimedLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin keeps the same five-value order as the blocking call.
            Return Me.BeginInvoke("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey}, callback, asyncState)
        End Function
        
        Public Function EndRetrieveTimedLicenseFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The timed license bytes, or Nothing when no result element came back.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveTimedLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.RetrieveTimedLicenseFileAsync(userName, password, sku, activationKey, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveTimedLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveTimedLicenseFileOperationCompleted Is Nothing) Then
                Me.RetrieveTimedLicenseFileOperationCompleted = AddressOf Me.OnRetrieveTimedLicenseFileOperationCompleted
            End If
            ' Same array order as the blocking call. The callback field belongs to this operation
            ' alone.
            Me.InvokeAsync("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey}, Me.RetrieveTimedLicenseFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveTimedLicenseFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveTimedLicenseFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveTimedLicenseFileCompleted(Me, New RetrieveTimedLicenseFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three overloads share this .NET name. This one goes out as activateProductNonBEE_3 under
        ''' the key activateProductNonBee. The user-name overload without sku goes out as
        ''' activateProductNonBEE_2 under the key activateProductNonBee1. The overload with sku goes
        ''' out as activateProductNonBee under the key activateProductNonBee2. The element names
        ''' spell BEE in capitals where the keys use Bee.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_3", RequestElementName:="activateProductNonBEE_3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function activateProductNonBee(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_3Result", DataType:="base64Binary")> Byte()
            ' The key is activateProductNonBee with no suffix, but the wire element is
            ' activateProductNonBEE_3. Both byte arrays are sent as base64.
            Dim results() As Object = Me.Invoke("activateProductNonBee", New Object() {ActivationData, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginactivateProductNonBee(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin also uses the unsuffixed key, so it pairs with EndactivateProductNonBee.
            Return Me.BeginInvoke("activateProductNonBee", New Object() {ActivationData, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Casts the single return element. It stays Nothing if the service sent no bytes.
        ''' </summary>
        Public Function EndactivateProductNonBee(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub activateProductNonBeeAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte)
            Me.activateProductNonBeeAsync(ActivationData, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub activateProductNonBeeAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.activateProductNonBeeOperationCompleted Is Nothing) Then
                Me.activateProductNonBeeOperationCompleted = AddressOf Me.OnactivateProductNonBeeOperationCompleted
            End If
            ' Keyed as the byte-array overload, so its completion raises
            ' activateProductNonBeeCompleted only.
            Me.InvokeAsync("activateProductNonBee", New Object() {ActivationData, uniqueKey}, Me.activateProductNonBeeOperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductNonBeeOperationCompleted(ByVal arg As Object)
            If (Not (Me.activateProductNonBeeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent activateProductNonBeeCompleted(Me, New activateProductNonBeeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The answer is deserialized from activateProductNonBEE_2Result into an ActivationResponse
        ''' rather than raw bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_2", RequestElementName:="activateProductNonBEE_2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped), _
         System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBee1")>  _
        Public Function activateProductNonBee(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_2Result")> ActivationResponse
            ' Four values, userName, userPass, activationKey and uniqueKey, sent as
            ' activateProductNonBEE_2. The XML serializer reads the answer into an
            ' ActivationResponse object.
            Dim results() As Object = Me.Invoke("activateProductNonBee1", New Object() {userName, userPass, activationKey, uniqueKey})
            ' A missing result element gives Nothing, so callers have to check it before use.
            Return CType(results(0),ActivationResponse)
        End Function
        
        Public Function BeginactivateProductNonBee1(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same key and array as the blocking four-value overload. Pair it with
            ' EndactivateProductNonBee1.
            Return Me.BeginInvoke("activateProductNonBee1", New Object() {userName, userPass, activationKey, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The cast here is to ActivationResponse. A mismatched End method would fail at this cast.
        ''' </summary>
        Public Function EndactivateProductNonBee1(ByVal asyncResult As System.IAsyncResult) As ActivationResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),ActivationResponse)
        End Function
        
        Public Overloads Sub activateProductNonBee1Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            ' Forwards the four values with Nothing as userState.
            Me.activateProductNonBee1Async(userName, userPass, activationKey, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub activateProductNonBee1Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.activateProductNonBee1OperationCompleted Is Nothing) Then
                Me.activateProductNonBee1OperationCompleted = AddressOf Me.OnactivateProductNonBee1OperationCompleted
            End If
            ' This completion raises activateProductNonBee1Completed, never the byte-array
            ' overload's event.
            Me.InvokeAsync("activateProductNonBee1", New Object() {userName, userPass, activationKey, uniqueKey}, Me.activateProductNonBee1OperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductNonBee1OperationCompleted(ByVal arg As Object)
            If (Not (Me.activateProductNonBee1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent activateProductNonBee1Completed(Me, New activateProductNonBee1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The same as the overload above plus sku at the end, with sku last in the array as well.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBee", RequestElementName:="activateProductNonBee", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBeeResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBee2")>  _
        Public Function activateProductNonBee(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBeeResult")> ActivationResponse
            ' Five values with sku last. The key is activateProductNonBee2, but the wire element
            ' is the plain activateProductNonBee.
            Dim results() As Object = Me.Invoke("activateProductNonBee2", New Object() {userName, userPass, activationKey, uniqueKey, sku})
            Return CType(results(0),ActivationResponse)
        End Function
        
        Public Function BeginactivateProductNonBee2(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin keeps sku last, matching the blocking overload.
            Return Me.BeginInvoke("activateProductNonBee2", New Object() {userName, userPass, activationKey, uniqueKey, sku}, callback, asyncState)
        End Function
        
        Public Function EndactivateProductNonBee2(ByVal asyncResult As System.IAsyncResult) As ActivationResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same ActivationResponse cast as the blocking call, giving Nothing if the element was
            ' missing.
            Return CType(results(0),ActivationResponse)
        End Function
        
        Public Overloads Sub activateProductNonBee2Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.activateProductNonBee2Async(userName, userPass, activationKey, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub activateProductNonBee2Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.activateProductNonBee2OperationCompleted Is Nothing) Then
                Me.activateProductNonBee2OperationCompleted = AddressOf Me.OnactivateProductNonBee2OperationCompleted
            End If
            ' Keyed activateProductNonBee2 and paired with its own callback field.
            Me.InvokeAsync("activateProductNonBee2", New Object() {userName, userPass, activationKey, uniqueKey, sku}, Me.activateProductNonBee2OperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductNonBee2OperationCompleted(ByVal arg As Object)
            If (Not (Me.activateProductNonBee2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent activateProductNonBee2Completed(Me, New activateProductNonBee2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A failure surfaces as an exception, so False means the service refused.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Boolean
            ' The order is username, password, uniqueKey, sku, the same as retrieveCommandSet.
            Dim results() As Object = Me.Invoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginisAuthorizedForContent(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        Public Function EndisAuthorizedForContent(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Applies the same Boolean conversion as the blocking call to EndInvoke's results.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isAuthorizedForContentAsync(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.isAuthorizedForContentAsync(username, password, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub isAuthorizedForContentAsync(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.isAuthorizedForContentOperationCompleted Is Nothing) Then
                Me.isAuthorizedForContentOperationCompleted = AddressOf Me.OnisAuthorizedForContentOperationCompleted
            End If
            ' Same key and four-value order as the blocking call.
            Me.InvokeAsync("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku}, Me.isAuthorizedForContentOperationCompleted, userState)
        End Sub
        
        Private Sub OnisAuthorizedForContentOperationCompleted(ByVal arg As Object)
            If (Not (Me.isAuthorizedForContentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent isAuthorizedForContentCompleted(Me, New isAuthorizedForContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request has the same shape as isAuthorizedForContent, but the answer is an Integer
        ''' that the proxy passes through without interpretation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent2(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Integer
            ' Same four values, in the same order, as isAuthorizedForContent. Only the operation
            ' name and the return type differ.
            Dim results() As Object = Me.Invoke("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku})
            ' CType(Nothing, Integer) gives 0 in Visual Basic.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginisAuthorizedForContent2(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        Public Function EndisAuthorizedForContent2(ByVal asyncResult As System.IAsyncResult) As Integer
            ' An answer outside the 32-bit range cannot be read into an Integer, so the call fails
            ' here instead of returning a cut-down number.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub isAuthorizedForContent2Async(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.isAuthorizedForContent2Async(username, password, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub isAuthorizedForContent2Async(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.isAuthorizedForContent2OperationCompleted Is Nothing) Then
                Me.isAuthorizedForContent2OperationCompleted = AddressOf Me.OnisAuthorizedForContent2OperationCompleted
            End If
            ' Keyed isAuthorizedForContent2 and paired with its own callback, never with the
            ' Boolean operation's.
            Me.InvokeAsync("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku}, Me.isAuthorizedForContent2OperationCompleted, userState)
        End Sub
        
        Private Sub OnisAuthorizedForContent2OperationCompleted(ByVal arg As Object)
            If (Not (Me.isAuthorizedForContent2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent isAuthorizedForContent2Completed(Me, New isAuthorizedForContent2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only three strings are sent. No uniqueKey travels with this call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/ValidateSelneroAccount", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidateSelneroAccount(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String) As Integer
            ' Three strings, the third of which is ProductIdentifier rather than sku. As with the
            ' other Integer calls, a missing result element reads as 0 through CType.
            Dim results() As Object = Me.Invoke("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginValidateSelneroAccount(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier}, callback, asyncState)
        End Function
        
        Public Function EndValidateSelneroAccount(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same Integer conversion as the blocking call.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub ValidateSelneroAccountAsync(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String)
            Me.ValidateSelneroAccountAsync(userName, Password, ProductIdentifier, Nothing)
        End Sub
        
        Public Overloads Sub ValidateSelneroAccountAsync(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String, ByVal userState As Object)
            If (Me.ValidateSelneroAccountOperationCompleted Is Nothing) Then
                Me.ValidateSelneroAccountOperationCompleted = AddressOf Me.OnValidateSelneroAccountOperationCompleted
            End If
            ' Same three-value order as the blocking call.
            Me.InvokeAsync("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier}, Me.ValidateSelneroAccountOperationCompleted, userState)
        End Sub
        
        Private Sub OnValidateSelneroAccountOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidateSelneroAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidateSelneroAccountCompleted(Me, New ValidateSelneroAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' No MessageName is given here, so Invoke uses getCommandDatabaseHash while the wire
        ''' element is getCommandDatabaseHash3. md5 is written as an xs:boolean, true or false.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash3", RequestElementName:="getCommandDatabaseHash3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHash3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCommandDatabaseHash(ByVal sku As String, ByVal md5 As Boolean) As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHash3Result", DataType:="base64Binary")> Byte()
            ' This proxy keeps no cache of hashes. Each call goes to the service, even for a sku
            ' and md5 pair already asked for.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash", New Object() {sku, md5})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BegingetCommandDatabaseHash(ByVal sku As String, ByVal md5 As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin uses the unsuffixed key, so it pairs with EndgetCommandDatabaseHash.
            Return Me.BeginInvoke("getCommandDatabaseHash", New Object() {sku, md5}, callback, asyncState)
        End Function
        
        Public Function EndgetCommandDatabaseHash(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCommandDatabaseHashAsync(ByVal sku As String, ByVal md5 As Boolean)
            Me.getCommandDatabaseHashAsync(sku, md5, Nothing)
        End Sub
        
        Public Overloads Sub getCommandDatabaseHashAsync(ByVal sku As String, ByVal md5 As Boolean, ByVal userState As Object)
            If (Me.getCommandDatabaseHashOperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHashOperationCompleted = AddressOf Me.OngetCommandDatabaseHashOperationCompleted
            End If
            ' Keyed for the sku and md5 form. Its completion raises
            ' getCommandDatabaseHashCompleted only.
            Me.InvokeAsync("getCommandDatabaseHash", New Object() {sku, md5}, Me.getCommandDatabaseHashOperationCompleted, userState)
        End Sub
        
        Private Sub OngetCommandDatabaseHashOperationCompleted(ByVal arg As Object)
            If (Not (Me.getCommandDatabaseHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCommandDatabaseHashCompleted(Me, New getCommandDatabaseHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This overload is keyed getCommandDatabaseHash1 but travels as the bare
        ''' getCommandDatabaseHash element, which the two-argument overload does not use.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash1"), _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash", RequestElementName:="getCommandDatabaseHash", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHashResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCommandDatabaseHash() As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHashResult", DataType:="base64Binary")> Byte()
            ' The empty array means the request element carries no children.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash1", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BegingetCommandDatabaseHash1(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Keyed getCommandDatabaseHash1, so it pairs with EndgetCommandDatabaseHash1.
            Return Me.BeginInvoke("getCommandDatabaseHash1", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndgetCommandDatabaseHash1(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCommandDatabaseHash1Async()
            Me.getCommandDatabaseHash1Async(Nothing)
        End Sub
        
        Public Overloads Sub getCommandDatabaseHash1Async(ByVal userState As Object)
            If (Me.getCommandDatabaseHash1OperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHash1OperationCompleted = AddressOf Me.OngetCommandDatabaseHash1OperationCompleted
            End If
            ' No values are sent. Only userState tells concurrent calls of this form apart.
            Me.InvokeAsync("getCommandDatabaseHash1", New Object(-1) {}, Me.getCommandDatabaseHash1OperationCompleted, userState)
        End Sub
        
        Private Sub OngetCommandDatabaseHash1OperationCompleted(ByVal arg As Object)
            If (Not (Me.getCommandDatabaseHash1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCommandDatabaseHash1Completed(Me, New getCommandDatabaseHash1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Of the three hash overloads, only this one has the same key and wire name,
        ''' getCommandDatabaseHash2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash2")>  _
        Public Function getCommandDatabaseHash(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' sku alone, keyed getCommandDatabaseHash2. It differs from the two-argument overload,
            ' which also takes sku but adds md5.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash2", New Object() {sku})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BegingetCommandDatabaseHash2(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin for the sku-only form. Pair it with EndgetCommandDatabaseHash2.
            Return Me.BeginInvoke("getCommandDatabaseHash2", New Object() {sku}, callback, asyncState)
        End Function
        
        Public Function EndgetCommandDatabaseHash2(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCommandDatabaseHash2Async(ByVal sku As String)
            Me.getCommandDatabaseHash2Async(sku, Nothing)
        End Sub
        
        Public Overloads Sub getCommandDatabaseHash2Async(ByVal sku As String, ByVal userState As Object)
            If (Me.getCommandDatabaseHash2OperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHash2OperationCompleted = AddressOf Me.OngetCommandDatabaseHash2OperationCompleted
            End If
            ' Keyed getCommandDatabaseHash2 and paired with its own callback field.
            Me.InvokeAsync("getCommandDatabaseHash2", New Object() {sku}, Me.getCommandDatabaseHash2OperationCompleted, userState)
        End Sub
        
        Private Sub OngetCommandDatabaseHash2OperationCompleted(ByVal arg As Object)
            If (Not (Me.getCommandDatabaseHash2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCommandDatabaseHash2Completed(Me, New getCommandDatabaseHash2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The version comes back as a String. CType of Nothing to String stays Nothing, so callers
        ''' must allow for a missing value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAssemblyVersion() As String
            ' No parameters. The answer string is read from the getAssemblyVersionResult element.
            Dim results() As Object = Me.Invoke("getAssemblyVersion", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BegingetAssemblyVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin for the parameterless form. Pair it with EndgetAssemblyVersion.
            Return Me.BeginInvoke("getAssemblyVersion", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndgetAssemblyVersion(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same String cast as the blocking call, so a missing element gives Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getAssemblyVersionAsync()
            Me.getAssemblyVersionAsync(Nothing)
        End Sub
        
        Public Overloads Sub getAssemblyVersionAsync(ByVal userState As Object)
            If (Me.getAssemblyVersionOperationCompleted Is Nothing) Then
                Me.getAssemblyVersionOperationCompleted = AddressOf Me.OngetAssemblyVersionOperationCompleted
            End If
            ' Keyed for the parameterless form. The sku form uses getAssemblyVersion1.
            Me.InvokeAsync("getAssemblyVersion", New Object(-1) {}, Me.getAssemblyVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OngetAssemblyVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.getAssemblyVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getAssemblyVersionCompleted(Me, New getAssemblyVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Keyed getAssemblyVersion1 for Invoke, but sent and answered as getAssemblyVersion2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion2", RequestElementName:="getAssemblyVersion2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getAssemblyVersion2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped), _
         System.Web.Services.WebMethodAttribute(MessageName:="getAssemblyVersion1")>  _
        Public Function getAssemblyVersion(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("getAssemblyVersion2Result")> String
            ' sku is the only value. The string comes back from getAssemblyVersion2Result.
            Dim results() As Object = Me.Invoke("getAssemblyVersion1", New Object() {sku})
            Return CType(results(0),String)
        End Function
        
        Public Function BegingetAssemblyVersion1(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin for the sku form. Pair it with EndgetAssemblyVersion1.
            Return Me.BeginInvoke("getAssemblyVersion1", New Object() {sku}, callback, asyncState)
        End Function
        
        Public Function EndgetAssemblyVersion1(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getAssemblyVersion1Async(ByVal sku As String)
            Me.getAssemblyVersion1Async(sku, Nothing)
        End Sub
        
        Public Overloads Sub getAssemblyVersion1Async(ByVal sku As String, ByVal userState As Object)
            If (Me.getAssemblyVersion1OperationCompleted Is Nothing) Then
                Me.getAssemblyVersion1OperationCompleted = AddressOf Me.OngetAssemblyVersion1OperationCompleted
            End If
            ' Keyed getAssemblyVersion1 and paired with its own callback field.
            Me.InvokeAsync("getAssemblyVersion1", New Object() {sku}, Me.getAssemblyVersion1OperationCompleted, userState)
        End Sub
        
        Private Sub OngetAssemblyVersion1OperationCompleted(ByVal arg As Object)
            If (Not (Me.getAssemblyVersion1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getAssemblyVersion1Completed(Me, New getAssemblyVersion1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' productID comes first, before userName and password, unlike the other calls here that
        ''' start with the user name. All three are strings, so a wrong order would compile.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/customerPurchasedProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function customerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String) As Integer
            ' The Integer answer is passed through without interpretation, and a missing element
            ' reads as 0.
            Dim results() As Object = Me.Invoke("customerPurchasedProduct", New Object() {productID, userName, password})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BegincustomerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin keeps productID first, as in the blocking call.
            Return Me.BeginInvoke("customerPurchasedProduct", New Object() {productID, userName, password}, callback, asyncState)
        End Function
        
        Public Function EndcustomerPurchasedProduct(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub customerPurchasedProductAsync(ByVal productID As String, ByVal userName As String, ByVal password As String)
            Me.customerPurchasedProductAsync(productID, userName, password, Nothing)
        End Sub
        
        Public Overloads Sub customerPurchasedProductAsync(ByVal productID As String, ByVal userName As String, ByVal password As String, ByVal userState As Object)
            If (Me.customerPurchasedProductOperationCompleted Is Nothing) Then
                Me.customerPurchasedProductOperationCompleted = AddressOf Me.OncustomerPurchasedProductOperationCompleted
            End If
            ' Same three-value order as the blocking call, with productID first.
            Me.InvokeAsync("customerPurchasedProduct", New Object() {productID, userName, password}, Me.customerPurchasedProductOperationCompleted, userState)
        End Sub
        
        Private Sub OncustomerPurchasedProductOperationCompleted(ByVal arg As Object)
            If (Not (Me.customerPurchasedProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent customerPurchasedProductCompleted(Me, New customerPurchasedProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' version comes before sku. Both are strings, so a swap would compile and be sent
        ''' silently.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/IsValidNetsimProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsValidNetsimProduct(ByVal version As String, ByVal sku As String) As Boolean
            ' Here too a missing result element reads as False, so it looks the same as a refusal.
            Dim results() As Object = Me.Invoke("IsValidNetsimProduct", New Object() {version, sku})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginIsValidNetsimProduct(ByVal version As String, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin sends version, then sku, as the blocking call does.
            Return Me.BeginInvoke("IsValidNetsimProduct", New Object() {version, sku}, callback, asyncState)
        End Function
        
        Public Function EndIsValidNetsimProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same Boolean conversion as the blocking call.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsValidNetsimProductAsync(ByVal version As String, ByVal sku As String)
            Me.IsValidNetsimProductAsync(version, sku, Nothing)
        End Sub
        
        Public Overloads Sub IsValidNetsimProductAsync(ByVal version As String, ByVal sku As String, ByVal userState As Object)
            If (Me.IsValidNetsimProductOperationCompleted Is Nothing) Then
                Me.IsValidNetsimProductOperationCompleted = AddressOf Me.OnIsValidNetsimProductOperationCompleted
            End If
            ' Keyed IsValidNetsimProduct and paired with its own callback field.
            Me.InvokeAsync("IsValidNetsimProduct", New Object() {version, sku}, Me.IsValidNetsimProductOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsValidNetsimProductOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsValidNetsimProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsValidNetsimProductCompleted(Me, New IsValidNetsimProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base CancelAsync is protected. This public Shadows method only forwards to it. The
        ''' call to cancel is matched by the userState object given to its ...Async overload.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Only calls started through an Async overload with a non-Nothing userState can be
            ' singled out here. Calls made through a Begin method are not reached this way.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides what counts as local for both the constructor and the Url setter. Changing this
        ''' rule changes when default credentials are switched on and when they are cleared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing, or the String.Empty instance, answers False without building a Uri.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A Nothing address therefore never counts as local and never triggers the
                ' credentials reset.
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed address, and
            ' nothing here catches it. A bad value given to the Url setter therefore fails before
            ' MyBase.Url is changed.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' The host is compared to localHost without regard to case, so LOCALHOST matches but a
            ' numeric loopback host does not. For example, localhost with port 8080 gives True,
            ' localhost with no port uses the http default 80 and gives False, and so does port
            ' 1023.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Reached for any other host, and for localhost below port 1024.
            Return false
        End Function
    End Class
    
End Namespace
