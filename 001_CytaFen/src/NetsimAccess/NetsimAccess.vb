Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace NetsimAccess
    
    ''' <summary>
    ''' Client proxy for the NetsimAccess SOAP service. Every operation has four forms: a blocking
    ''' call, a Begin/End pair, and an event-based Async call with its Completed event. The
    ''' WebServiceBinding name and namespace set the XML namespace of every request and response, so
    ''' they must match what the service publishes. DebuggerStepThrough makes the debugger step over
    ''' these members, and DesignerCategory("code") makes the class open in the code view.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NetsimAccessSoap", [Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimAccess")>  _
    Public Class NetsimAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each completion delegate is created on first use by its Async method and then reused for
        ''' every later call of that operation. One field exists per message name, including the
        ''' numbered overloads.
        ''' </summary>
        Private retrieveLicenseServerCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Holds OnretrieveLicenseServerCommandSet1OperationCompleted once
        ''' retrieveLicenseServerCommandSet1Async first runs. The sku-only overload therefore
        ''' reports through its own event and never through the event of the parameterless
        ''' operation.
        ''' </summary>
        Private retrieveLicenseServerCommandSet1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by retrieveLicenseServerCommandSet2Async, the form that takes sku, corpCode and
        ''' uniqueKey. It leads only to retrieveLicenseServerCommandSet2Completed.
        ''' </summary>
        Private retrieveLicenseServerCommandSet2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by retrieveDemoCommandSetAsync. It stays Nothing until that method first runs on
        ''' this instance.
        ''' </summary>
        Private retrieveDemoCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by retrieveCommandSetAsync for the four-argument form, whose wire element is the
        ''' capitalised RetrieveCommandSet.
        ''' </summary>
        Private retrieveCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by retrieveCommandSet1Async for the five-argument form that adds userUniqueKey.
        ''' </summary>
        Private retrieveCommandSet1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by UpdateLastUsedTimeAsync. The completion it leads to carries a Boolean result.
        ''' </summary>
        Private UpdateLastUsedTimeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by RetrieveCommandSetLicenseFileAsync for the five-argument license file request.
        ''' </summary>
        Private RetrieveCommandSetLicenseFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by RetrieveCommandSetLicenseFile1Async for the form that adds expirationDate.
        ''' </summary>
        Private RetrieveCommandSetLicenseFile1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by RetrieveCommandSetLicenseFile2Async for the seven-argument form that carries
        ''' userUniqueKey.
        ''' </summary>
        Private RetrieveCommandSetLicenseFile2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by RetrieveVersionXmlFileAsync for the form that sends ActivationData and
        ''' uniqueKey.
        ''' </summary>
        Private RetrieveVersionXmlFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by RetrieveVersionXmlFile1Async for the account-based form that takes
        ''' activationKey.
        ''' </summary>
        Private RetrieveVersionXmlFile1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by RetrieveTimedLicenseFileAsync. Its completion carries a Byte array.
        ''' </summary>
        Private RetrieveTimedLicenseFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by activateProductNonBEEAsync. This is the activation form whose result is a Byte
        ''' array, not an ActivationResponse.
        ''' </summary>
        Private activateProductNonBEEOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by activateProductNonBEE1Async. Its completion carries an ActivationResponse.
        ''' </summary>
        Private activateProductNonBEE1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by activateProductNonBEE2Async, the activation form that also sends sku.
        ''' </summary>
        Private activateProductNonBEE2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by isAuthorizedForContentAsync. Its completion carries a Boolean.
        ''' </summary>
        Private isAuthorizedForContentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by isAuthorizedForContent2Async. It is kept apart from the field above because
        ''' this operation returns an Integer and raises a different event.
        ''' </summary>
        Private isAuthorizedForContent2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by the Async form of the account check that takes userName, Password and
        ''' ProductIdentifier.
        ''' </summary>
        Private ValidateSelneroAccountOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by getCommandDatabaseHashAsync for the form that takes sku and md5.
        ''' </summary>
        Private getCommandDatabaseHashOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by getCommandDatabaseHash1Async for the form with no arguments.
        ''' </summary>
        Private getCommandDatabaseHash1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by getCommandDatabaseHash2Async for the sku-only form.
        ''' </summary>
        Private getCommandDatabaseHash2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by getAssemblyVersionAsync. Its completion carries a String.
        ''' </summary>
        Private getAssemblyVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by getAssemblyVersion1Async for the form that takes sku.
        ''' </summary>
        Private getAssemblyVersion1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by customerPurchasedProductAsync. Its completion carries an Integer.
        ''' </summary>
        Private customerPurchasedProductOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by the Async form of the check that takes version and sku. Its completion carries
        ''' a Boolean.
        ''' </summary>
        Private IsValidNetsimProductOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by getUsersActivatedStandAloneProductsAsync. Its completion carries a Byte array.
        ''' </summary>
        Private getUsersActivatedStandAloneProductsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is True once a caller has set UseDefaultCredentials, or when the starting address
        ''' was not local. While it is False, moving Url away from a local address turns default
        ''' credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The service address comes from the application settings entry
        ''' CytaFen_NetsimAccess_NetsimAccess, so changing the endpoint needs no code change here.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so the inherited Url and credentials hold their
            ' defaults before this constructor changes them.
            MyBase.New
            ' This assignment goes through the Shadows Url setter of this class. That setter
            ' checks the base address held before the assignment, so this first assignment changes
            ' credentials only if that earlier address already counted as local. Otherwise it just
            ' stores the configured address.
            Me.Url = My.MySettings.Default.CytaFen_NetsimAccess_NetsimAccess
            ' For a local address, the Windows identity of the process is sent by default. The
            ' flag stays False so that a later move to a remote address undoes this.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the Shadows UseDefaultCredentials setter, which also sets
                ' useDefaultCredentialsSetExplicitly to True as a side effect.
                Me.UseDefaultCredentials = true
                ' This must come after the assignment above, because that setter has just marked
                ' the flag explicit. Without this reset, a later move of Url to a remote address
                ' would leave default credentials switched on.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local starting address, the credentials keep the base class default.
                ' The flag is marked explicit, so later Url changes never touch
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property rather than overriding it. The credentials check below
        ''' therefore runs only when the object is used through this class; code that holds it as
        ''' SoapHttpClientProtocol reaches the base Url directly and skips the check. Trace: the
        ''' proxy starts at host localhost on port 8080 with no explicit credentials, and Url is
        ''' then set to a remote host. The old address is local, the flag is False and the new
        ''' address is not local, so default credentials go off.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The getter adds nothing. Reads see exactly what the base class holds, including
                ' values the setter below writes through MyBase.
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url is read before the assignment below, so this compares the old address
                ' with the new one. Default credentials are switched off only when the address
                ' moves from a local one to a non-local one and no caller has set
                ' UseDefaultCredentials itself.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly so the automatic change is not
                    ' counted as explicit. Going through Me.UseDefaultCredentials would set the
                    ' flag and stop later Url changes from adjusting the setting.
                    MyBase.UseDefaultCredentials = false
                End If
                ' This must stay after the check above. If the two were swapped, the check would
                ' compare the new URL with itself and never reset the credentials.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is also Shadows. An assignment made through a base-class reference sets the base
        ''' property without marking the flag, so a later Url change from a local to a remote
        ''' address may still switch the setting off.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' This reads straight from the base, so it also reflects the automatic change the
                ' Url setter makes.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The value is stored on the base before the flag is raised. True makes the base
                ' send the default credentials of the process.
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, even one that repeats the current value.
                ' After that, Url changes never alter the credentials setting.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' The Completed events are raised only by the Async methods. They run on the
        ''' synchronization context that was current when the Async call started, so a call made
        ''' from a UI thread reports back on that thread.
        ''' </summary>
        Public Event retrieveLicenseServerCommandSetCompleted As retrieveLicenseServerCommandSetCompletedEventHandler
        
        ''' <summary>
        ''' Handlers receive retrieveLicenseServerCommandSet1CompletedEventArgs built from the
        ''' Results of the sku-only call. Blocking and Begin/End calls of that overload never raise
        ''' it.
        ''' </summary>
        Public Event retrieveLicenseServerCommandSet1Completed As retrieveLicenseServerCommandSet1CompletedEventHandler
        
        ''' <summary>
        ''' Raised for retrieveLicenseServerCommandSet2Async calls. On success, the Results it wraps
        ''' hold the bytes read from retrieveLicenseServerCommandSet3Result.
        ''' </summary>
        Public Event retrieveLicenseServerCommandSet2Completed As retrieveLicenseServerCommandSet2CompletedEventHandler
        
        ''' <summary>
        ''' Raised for retrieveDemoCommandSetAsync calls, with the demo command set bytes in the
        ''' wrapped Results on success.
        ''' </summary>
        Public Event retrieveDemoCommandSetCompleted As retrieveDemoCommandSetCompletedEventHandler
        
        ''' <summary>
        ''' Raised for the four-argument retrieveCommandSetAsync. On success, the wrapped Results
        ''' hold the RetrieveCommandSetResult bytes.
        ''' </summary>
        Public Event retrieveCommandSetCompleted As retrieveCommandSetCompletedEventHandler
        
        ''' <summary>
        ''' Raised for retrieveCommandSet1Async. On success, the wrapped Results hold the
        ''' RetrieveCommandSet2Result bytes.
        ''' </summary>
        Public Event retrieveCommandSet1Completed As retrieveCommandSet1CompletedEventHandler
        
        ''' <summary>
        ''' Raised for UpdateLastUsedTimeAsync. On success, the wrapped Results hold a boxed
        ''' Boolean.
        ''' </summary>
        Public Event UpdateLastUsedTimeCompleted As UpdateLastUsedTimeCompletedEventHandler
        
        ''' <summary>
        ''' Raised for the five-argument RetrieveCommandSetLicenseFileAsync.
        ''' </summary>
        Public Event RetrieveCommandSetLicenseFileCompleted As RetrieveCommandSetLicenseFileCompletedEventHandler
        
        ''' <summary>
        ''' Raised for RetrieveCommandSetLicenseFile1Async, the form with expirationDate.
        ''' </summary>
        Public Event RetrieveCommandSetLicenseFile1Completed As RetrieveCommandSetLicenseFile1CompletedEventHandler
        
        ''' <summary>
        ''' Raised for RetrieveCommandSetLicenseFile2Async, the seven-argument form.
        ''' </summary>
        Public Event RetrieveCommandSetLicenseFile2Completed As RetrieveCommandSetLicenseFile2CompletedEventHandler
        
        ''' <summary>
        ''' Raised for RetrieveVersionXmlFileAsync, the form that sends ActivationData.
        ''' </summary>
        Public Event RetrieveVersionXmlFileCompleted As RetrieveVersionXmlFileCompletedEventHandler
        
        ''' <summary>
        ''' Raised for RetrieveVersionXmlFile1Async, the account-based form.
        ''' </summary>
        Public Event RetrieveVersionXmlFile1Completed As RetrieveVersionXmlFile1CompletedEventHandler
        
        ''' <summary>
        ''' Raised for RetrieveTimedLicenseFileAsync, with the license bytes in the wrapped Results
        ''' on success.
        ''' </summary>
        Public Event RetrieveTimedLicenseFileCompleted As RetrieveTimedLicenseFileCompletedEventHandler
        
        ''' <summary>
        ''' Raised for activateProductNonBEEAsync. On success, the wrapped Results hold bytes, not
        ''' an ActivationResponse.
        ''' </summary>
        Public Event activateProductNonBEECompleted As activateProductNonBEECompletedEventHandler
        
        ''' <summary>
        ''' Raised for activateProductNonBEE1Async. On success, the wrapped Results hold an
        ''' ActivationResponse.
        ''' </summary>
        Public Event activateProductNonBEE1Completed As activateProductNonBEE1CompletedEventHandler
        
        ''' <summary>
        ''' Raised for activateProductNonBEE2Async, the activation form that also sends sku.
        ''' </summary>
        Public Event activateProductNonBEE2Completed As activateProductNonBEE2CompletedEventHandler
        
        ''' <summary>
        ''' Raised for isAuthorizedForContentAsync. On success, the wrapped Results hold a boxed
        ''' Boolean.
        ''' </summary>
        Public Event isAuthorizedForContentCompleted As isAuthorizedForContentCompletedEventHandler
        
        ''' <summary>
        ''' Raised for isAuthorizedForContent2Async. On success, the wrapped Results hold a boxed
        ''' Integer.
        ''' </summary>
        Public Event isAuthorizedForContent2Completed As isAuthorizedForContent2CompletedEventHandler
        
        ''' <summary>
        ''' Raised for the Async account check. On success, the wrapped Results hold a boxed
        ''' Integer.
        ''' </summary>
        Public Event ValidateSelneroAccountCompleted As ValidateSelneroAccountCompletedEventHandler
        
        ''' <summary>
        ''' Raised for getCommandDatabaseHashAsync, the form that takes sku and md5.
        ''' </summary>
        Public Event getCommandDatabaseHashCompleted As getCommandDatabaseHashCompletedEventHandler
        
        ''' <summary>
        ''' Raised for getCommandDatabaseHash1Async, the form with no arguments.
        ''' </summary>
        Public Event getCommandDatabaseHash1Completed As getCommandDatabaseHash1CompletedEventHandler
        
        ''' <summary>
        ''' Raised for getCommandDatabaseHash2Async, the sku-only form.
        ''' </summary>
        Public Event getCommandDatabaseHash2Completed As getCommandDatabaseHash2CompletedEventHandler
        
        ''' <summary>
        ''' Raised for getAssemblyVersionAsync. On success, the wrapped Results hold a String or
        ''' Nothing.
        ''' </summary>
        Public Event getAssemblyVersionCompleted As getAssemblyVersionCompletedEventHandler
        
        ''' <summary>
        ''' Raised for getAssemblyVersion1Async, the form that takes sku.
        ''' </summary>
        Public Event getAssemblyVersion1Completed As getAssemblyVersion1CompletedEventHandler
        
        ''' <summary>
        ''' Raised for customerPurchasedProductAsync. On success, the wrapped Results hold a boxed
        ''' Integer.
        ''' </summary>
        Public Event customerPurchasedProductCompleted As customerPurchasedProductCompletedEventHandler
        
        ''' <summary>
        ''' Raised for the Async check that takes version and sku. On success, the wrapped Results
        ''' hold a boxed Boolean.
        ''' </summary>
        Public Event IsValidNetsimProductCompleted As IsValidNetsimProductCompletedEventHandler
        
        ''' <summary>
        ''' Raised for getUsersActivatedStandAloneProductsAsync. On success, the wrapped Results
        ''' hold a Byte array.
        ''' </summary>
        Public Event getUsersActivatedStandAloneProductsCompleted As getUsersActivatedStandAloneProductsCompletedEventHandler
        
        ''' <summary>
        ''' The parameter names of every blocking method become the XML element names in the wrapped
        ''' request. Renaming one, or even changing its letter case, sends an element the service
        ''' does not bind.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function retrieveLicenseServerCommandSet() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' New Object(-1) {} is an empty array because this operation takes no parameters. The
            ' array passed to Invoke must match the method's parameter list in count and order.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet", New Object(-1) {})
            ' results(0) holds the decoded return element. A base64Binary result arrives as a Byte
            ' array. If the response carries no value, this returns Nothing, so test for it before
            ' reading bytes.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The IAsyncResult returned here must be passed to EndretrieveLicenseServerCommandSet on
        ''' this same instance. Server faults surface when End is called.
        ''' </summary>
        Public Function BeginretrieveLicenseServerCommandSet(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This uses the same message name and empty argument array as the blocking call. The
            ' callback is invoked on the thread that finishes the request and is not posted to a
            ' synchronization context as the Completed event is. asyncState comes back as the
            ' AsyncState of the returned IAsyncResult.
            Return Me.BeginInvoke("retrieveLicenseServerCommandSet", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' If the response has not arrived yet, this waits until it does.
        ''' </summary>
        Public Function EndretrieveLicenseServerCommandSet(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Any SOAP fault or transport error from the request is rethrown here. Errors from the
            ' Begin/End pair are therefore caught around End, not around Begin.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' With no out parameters, the array has a single item: the decoded return value, or
            ' Nothing.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' With Nothing as userState, this call cannot be singled out later by CancelAsync.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSetAsync()
            ' This forwards to the two-argument overload, so the delegate setup and the
            ' InvokeAsync call exist only once for this operation.
            Me.retrieveLicenseServerCommandSetAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Two Async calls that are outstanding at the same time need different userState objects,
        ''' because the base class keys pending calls by userState and rejects one already in use.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSetAsync(ByVal userState As Object)
            ' This is True only before the first Async call of this operation on this instance.
            ' Later calls skip the assignment and reuse the same delegate.
            If (Me.retrieveLicenseServerCommandSetOperationCompleted Is Nothing) Then
                ' The delegate is bound to this instance, so completions raise the event on the
                ' proxy that started the call.
                Me.retrieveLicenseServerCommandSetOperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSetOperationCompleted
            End If
            ' This returns without waiting. The base sends the request and then posts the cached
            ' delegate, with an InvokeCompletedEventArgs, to the synchronization context captured
            ' at this point. That is how the event reaches the starting thread.
            Me.InvokeAsync("retrieveLicenseServerCommandSet", New Object(-1) {}, Me.retrieveLicenseServerCommandSetOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' If no handler is attached, the result is dropped silently, including any error. Errors
        ''' and cancellation are never thrown here; they travel in the Error and Cancelled values of
        ''' the event arguments.
        ''' </summary>
        Private Sub OnretrieveLicenseServerCommandSetOperationCompleted(ByVal arg As Object)
            ' retrieveLicenseServerCommandSetCompletedEvent is the hidden delegate field VB
            ' creates for the event. Not binds more loosely than Is, so this reads as Not (field
            ' Is Nothing) and is True once any handler is attached.
            If (Not (Me.retrieveLicenseServerCommandSetCompletedEvent) Is Nothing) Then
                ' SendOrPostCallback takes an Object, so the completion data of the base must be
                ' cast back before its parts can be read.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Me is the sender, so one handler attached to several proxies can tell which one
                ' finished. The four completion values are passed on unchanged.
                RaiseEvent retrieveLicenseServerCommandSetCompleted(Me, New retrieveLicenseServerCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The public name is overloaded, but the base class finds each operation by its
        ''' MessageName. "retrieveLicenseServerCommandSet1" must therefore read the same here and in
        ''' Invoke, BeginInvoke and InvokeAsync. On the wire, this overload sends the element
        ''' retrieveLicenseServerCommandSet2 and expects retrieveLicenseServerCommandSet2Result
        ''' back.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="retrieveLicenseServerCommandSet1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet2", RequestElementName:="retrieveLicenseServerCommandSet2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="retrieveLicenseServerCommandSet2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function retrieveLicenseServerCommandSet(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("retrieveLicenseServerCommandSet2Result", DataType:="base64Binary")> Byte()
            ' The string is the message name, not the wire element name. Using
            ' "retrieveLicenseServerCommandSet2" here would select the three-parameter overload
            ' instead.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet1", New Object() {sku})
            ' results(0) is the content of retrieveLicenseServerCommandSet2Result, the return
            ' element named in the attribute on this overload.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The Begin, End and Async forms carry the "1" suffix because only the blocking method can
        ''' be overloaded under the shared name.
        ''' </summary>
        Public Function BeginretrieveLicenseServerCommandSet1(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' BeginInvoke finds the operation by the same message name as the blocking overload,
            ' so "retrieveLicenseServerCommandSet1" must match here as well. callback and
            ' asyncState are not sent to the service.
            Return Me.BeginInvoke("retrieveLicenseServerCommandSet1", New Object() {sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pass only an IAsyncResult from BeginretrieveLicenseServerCommandSet1. The cast below
        ''' expects the Byte array of that operation.
        ''' </summary>
        Public Function EndretrieveLicenseServerCommandSet1(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' A fault from the sku request is rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the response holds no value, just as with the blocking
            ' overload.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' sku is not checked anywhere in this class; it goes to the service as given.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet1Async(ByVal sku As String)
            Me.retrieveLicenseServerCommandSet1Async(sku, Nothing)
        End Sub
        
        Public Overloads Sub retrieveLicenseServerCommandSet1Async(ByVal sku As String, ByVal userState As Object)
            ' This checks the overload's own field, not the one of the parameterless operation, so
            ' the two never share a delegate.
            If (Me.retrieveLicenseServerCommandSet1OperationCompleted Is Nothing) Then
                Me.retrieveLicenseServerCommandSet1OperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSet1OperationCompleted
            End If
            ' The one-item array holds sku at index 0, the position it has in the blocking
            ' signature.
            Me.InvokeAsync("retrieveLicenseServerCommandSet1", New Object() {sku}, Me.retrieveLicenseServerCommandSet1OperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveLicenseServerCommandSet1OperationCompleted(ByVal arg As Object)
            ' This checks the hidden field VB keeps for retrieveLicenseServerCommandSet1Completed,
            ' not the field for the parameterless event.
            If (Not (Me.retrieveLicenseServerCommandSet1CompletedEvent) Is Nothing) Then
                ' The cast holds because InvokeAsync received this handler's delegate and hands it
                ' InvokeCompletedEventArgs.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This builds the args type of the sku overload from the four completion values.
                RaiseEvent retrieveLicenseServerCommandSet1Completed(Me, New retrieveLicenseServerCommandSet1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This overload is reached through the message name retrieveLicenseServerCommandSet2, but
        ''' it sends the element retrieveLicenseServerCommandSet3. The numbers on the two sides
        ''' differ by one.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet3", RequestElementName:="retrieveLicenseServerCommandSet3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="retrieveLicenseServerCommandSet3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="retrieveLicenseServerCommandSet2")>  _
        Public Overloads Function retrieveLicenseServerCommandSet(ByVal sku As String, ByVal corpCode As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("retrieveLicenseServerCommandSet3Result", DataType:="base64Binary")> Byte()
            ' The parameter order sku, corpCode, uniqueKey must match the method signature above,
            ' because the array is serialized by position.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet2", New Object() {sku, corpCode, uniqueKey})
            ' results(0) comes from retrieveLicenseServerCommandSet3Result, one number above the
            ' message name used in Invoke.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The parameters follow the blocking overload in the same order, with callback and
        ''' asyncState added at the end.
        ''' </summary>
        Public Function BeginretrieveLicenseServerCommandSet2(ByVal sku As String, ByVal corpCode As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: index 0 sku, 1 corpCode, 2 uniqueKey. Reordering them would send each
            ' value under another element name.
            Return Me.BeginInvoke("retrieveLicenseServerCommandSet2", New Object() {sku, corpCode, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Like the other End methods, this expects the IAsyncResult returned by its own Begin
        ''' method.
        ''' </summary>
        Public Function EndretrieveLicenseServerCommandSet2(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the three-argument request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing is returned when the result element carries no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' uniqueKey goes out as base64 text. A 16-byte key becomes 24 characters in the request
        ''' body.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet2Async(ByVal sku As String, ByVal corpCode As String, ByVal uniqueKey() As Byte)
            ' All three values keep their order. As a worked size, a 20-byte uniqueKey goes out as
            ' 28 base64 characters, since 20 bytes make 7 groups of three and each group becomes 4
            ' characters.
            Me.retrieveLicenseServerCommandSet2Async(sku, corpCode, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub retrieveLicenseServerCommandSet2Async(ByVal sku As String, ByVal corpCode As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            ' This field is separate from the two other retrieveLicenseServerCommandSet fields, so
            ' each overload keeps its own delegate.
            If (Me.retrieveLicenseServerCommandSet2OperationCompleted Is Nothing) Then
                Me.retrieveLicenseServerCommandSet2OperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSet2OperationCompleted
            End If
            ' This is the same three-item array as in the blocking and Begin forms. If a parameter
            ' is added, all three must change together.
            Me.InvokeAsync("retrieveLicenseServerCommandSet2", New Object() {sku, corpCode, uniqueKey}, Me.retrieveLicenseServerCommandSet2OperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveLicenseServerCommandSet2OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for retrieveLicenseServerCommandSet2Completed.
            If (Not (Me.retrieveLicenseServerCommandSet2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the three-argument overload with its own args type.
                RaiseEvent retrieveLicenseServerCommandSet2Completed(Me, New retrieveLicenseServerCommandSet2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' retrieveDemoCommandSet takes only a sku. It is the one command-set fetch in this class
        ''' that sends no account or key.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveDemoCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveDemoCommandSet(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The array has one item, sku at index 0. The method name and the wire element are
            ' both retrieveDemoCommandSet, so no MessageName attribute is needed.
            Dim results() As Object = Me.Invoke("retrieveDemoCommandSet", New Object() {sku})
            ' Nothing is returned when the response carries no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Pair this with EndretrieveDemoCommandSet on the same instance. The callback fires once
        ''' the demo request completes.
        ''' </summary>
        Public Function BeginretrieveDemoCommandSet(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("retrieveDemoCommandSet", New Object() {sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This waits if the response has not yet arrived.
        ''' </summary>
        Public Function EndretrieveDemoCommandSet(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' A fault from the demo request is rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The result layout is the same as in the blocking call: one item holding the bytes or
            ' Nothing.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveDemoCommandSetAsync(ByVal sku As String)
            Me.retrieveDemoCommandSetAsync(sku, Nothing)
        End Sub
        
        Public Overloads Sub retrieveDemoCommandSetAsync(ByVal sku As String, ByVal userState As Object)
            ' This checks only the demo operation's field.
            If (Me.retrieveDemoCommandSetOperationCompleted Is Nothing) Then
                Me.retrieveDemoCommandSetOperationCompleted = AddressOf Me.OnretrieveDemoCommandSetOperationCompleted
            End If
            ' sku sits at index 0, as in the blocking form.
            Me.InvokeAsync("retrieveDemoCommandSet", New Object() {sku}, Me.retrieveDemoCommandSetOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveDemoCommandSetOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field VB keeps for retrieveDemoCommandSetCompleted.
            If (Not (Me.retrieveDemoCommandSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the demo event with this proxy as the sender.
                RaiseEvent retrieveDemoCommandSetCompleted(Me, New retrieveDemoCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request element is RetrieveCommandSet with a capital R, while the message name used
        ''' in Invoke is retrieveCommandSet. XML names are case-sensitive, so neither spelling may
        ''' be changed alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSet", RequestElementName:="RetrieveCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveCommandSetResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function retrieveCommandSet(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveCommandSetResult", DataType:="base64Binary")> Byte()
            ' The order userName, password, uniqueKey, sku differs from UpdateLastUsedTime, where
            ' sku comes before uniqueKey. Copying an argument array between the two would send
            ' values under the wrong element names.
            Dim results() As Object = Me.Invoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku})
            ' This returns the bytes read from RetrieveCommandSetResult, the capitalised result
            ' element named on the return value, or Nothing if it holds no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The parameters repeat the order of the blocking overload. callback and asyncState come
        ''' last and are never sent.
        ''' </summary>
        Public Function BeginretrieveCommandSet(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: index 0 userName, 1 password, 2 uniqueKey, 3 sku. The message name is
            ' retrieveCommandSet, not the capitalised element name.
            Return Me.BeginInvoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This takes only the IAsyncResult from BeginretrieveCommandSet. The five-argument form
        ''' has its own End method.
        ''' </summary>
        Public Function EndretrieveCommandSet(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' A fault from the four-argument request is rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' There is one return value and no out parameters, so the single item is the decoded
            ' byte array or Nothing.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveCommandSetAsync(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.retrieveCommandSetAsync(userName, password, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub retrieveCommandSetAsync(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            ' This checks only the field of the four-argument form. The five-argument form uses
            ' retrieveCommandSet1OperationCompleted.
            If (Me.retrieveCommandSetOperationCompleted Is Nothing) Then
                Me.retrieveCommandSetOperationCompleted = AddressOf Me.OnretrieveCommandSetOperationCompleted
            End If
            ' userName and password go out as elements of the request body in the same four-item
            ' order as the blocking form.
            Me.InvokeAsync("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku}, Me.retrieveCommandSetOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveCommandSetOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for retrieveCommandSetCompleted.
            If (Not (Me.retrieveCommandSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the four-argument form, which is separate from
                ' retrieveCommandSet1Completed.
                RaiseEvent retrieveCommandSetCompleted(Me, New retrieveCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is the five-parameter form, reached through the message name retrieveCommandSet1,
        ''' and it sends the element RetrieveCommandSet2. userUniqueKey sits between uniqueKey and
        ''' sku, both on the wire and in the array.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="retrieveCommandSet1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSet2", RequestElementName:="RetrieveCommandSet2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveCommandSet2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function retrieveCommandSet(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal userUniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveCommandSet2Result", DataType:="base64Binary")> Byte()
            ' Positions: 0 userName, 1 password, 2 uniqueKey, 3 userUniqueKey, 4 sku. Compared
            ' with the four-argument form, inserting userUniqueKey at index 3 moved sku from index
            ' 3 to index 4.
            Dim results() As Object = Me.Invoke("retrieveCommandSet1", New Object() {userName, password, uniqueKey, userUniqueKey, sku})
            ' The bytes come from RetrieveCommandSet2Result.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Five request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginretrieveCommandSet1(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal userUniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The five-item array must match the blocking overload position by position.
            Return Me.BeginInvoke("retrieveCommandSet1", New Object() {userName, password, uniqueKey, userUniqueKey, sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pass only the IAsyncResult from BeginretrieveCommandSet1.
        ''' </summary>
        Public Function EndretrieveCommandSet1(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Errors from the five-argument request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Each byte array is encoded on its own. Two 16-byte keys add 24 plus 24, so 48 base64
        ''' characters, to the request.
        ''' </summary>
        Public Overloads Sub retrieveCommandSet1Async(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal userUniqueKey() As Byte, ByVal sku As String)
            Me.retrieveCommandSet1Async(userName, password, uniqueKey, userUniqueKey, sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' The completion delegate for this overload is separate from the four-parameter form's
        ''' delegate, so each raises only its own Completed event.
        ''' </summary>
        Public Overloads Sub retrieveCommandSet1Async(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal userUniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            ' This checks only the delegate field of this overload.
            If (Me.retrieveCommandSet1OperationCompleted Is Nothing) Then
                Me.retrieveCommandSet1OperationCompleted = AddressOf Me.OnretrieveCommandSet1OperationCompleted
            End If
            ' The five-item order is the same as in the blocking and Begin forms.
            Me.InvokeAsync("retrieveCommandSet1", New Object() {userName, password, uniqueKey, userUniqueKey, sku}, Me.retrieveCommandSet1OperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveCommandSet1OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for retrieveCommandSet1Completed.
            If (Not (Me.retrieveCommandSet1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the five-argument form.
                RaiseEvent retrieveCommandSet1Completed(Me, New retrieveCommandSet1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This returns a Boolean. If the response has no value, CType of Nothing gives False
        ''' rather than an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/UpdateLastUsedTime", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateLastUsedTime(ByVal username As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As Boolean
            ' The order here is username, password, sku, uniqueKey. Keep it in step with the
            ' signature, since the array is mapped by position.
            Dim results() As Object = Me.Invoke("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey})
            ' CType unboxes the Boolean that deserialization placed in results(0).
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The parameter order is username, password, sku, uniqueKey, then callback and asyncState.
        ''' </summary>
        Public Function BeginUpdateLastUsedTime(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: 0 username, 1 password, 2 sku, 3 uniqueKey.
            Return Me.BeginInvoke("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns a Boolean, unlike the byte-array operations above it.
        ''' </summary>
        Public Function EndUpdateLastUsedTime(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Faults from the update are rethrown here rather than turned into False.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A response without a value gives False here too, the same as in the blocking form.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UpdateLastUsedTimeAsync(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte)
            Me.UpdateLastUsedTimeAsync(username, password, sku, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub UpdateLastUsedTimeAsync(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            ' This checks only the update operation's field.
            If (Me.UpdateLastUsedTimeOperationCompleted Is Nothing) Then
                Me.UpdateLastUsedTimeOperationCompleted = AddressOf Me.OnUpdateLastUsedTimeOperationCompleted
            End If
            ' The order username, password, sku, uniqueKey is the same as in the blocking call.
            Me.InvokeAsync("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey}, Me.UpdateLastUsedTimeOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateLastUsedTimeOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for UpdateLastUsedTimeCompleted.
            If (Not (Me.UpdateLastUsedTimeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Boolean stays boxed inside the Results array that is handed to the event
                ' args.
                RaiseEvent UpdateLastUsedTimeCompleted(Me, New UpdateLastUsedTimeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' commandSetDateTimeCreated is passed as a string exactly as given. No date parsing or
        ''' formatting happens in this class, so the caller must supply the form the service
        ''' expects.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Positions: 0 userName, 1 password, 2 sku, 3 uniqueKey, 4 commandSetDateTimeCreated.
            Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated})
            ' This returns the decoded return element, or Nothing when it carries no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Five request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginRetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This must keep the same five positions as the blocking call.
            Return Me.BeginInvoke("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BeginRetrieveCommandSetLicenseFile.
        ''' </summary>
        Public Function EndRetrieveCommandSetLicenseFile(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the license file request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when no value was returned.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' commandSetDateTimeCreated is not parsed in this path either.
        ''' </summary>
        Public Overloads Sub RetrieveCommandSetLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String)
            Me.RetrieveCommandSetLicenseFileAsync(userName, password, sku, uniqueKey, commandSetDateTimeCreated, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveCommandSetLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal userState As Object)
            ' This is the field of the five-argument form. The forms with expirationDate and
            ' userUniqueKey use their own fields.
            If (Me.RetrieveCommandSetLicenseFileOperationCompleted Is Nothing) Then
                Me.RetrieveCommandSetLicenseFileOperationCompleted = AddressOf Me.OnRetrieveCommandSetLicenseFileOperationCompleted
            End If
            ' The five-item order is the same as in the other two forms of this operation.
            Me.InvokeAsync("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated}, Me.RetrieveCommandSetLicenseFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveCommandSetLicenseFileOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for RetrieveCommandSetLicenseFileCompleted.
            If (Not (Me.RetrieveCommandSetLicenseFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the five-argument form.
                RaiseEvent RetrieveCommandSetLicenseFileCompleted(Me, New RetrieveCommandSetLicenseFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This adds expirationDate after commandSetDateTimeCreated. It goes out under the message
        ''' name RetrieveCommandSetLicenseFile1 and the element RetrieveCommandSetLicenseFile2.
        ''' expirationDate is also an unformatted string.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="RetrieveCommandSetLicenseFile1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile2", RequestElementName:="RetrieveCommandSetLicenseFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveCommandSetLicenseFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveCommandSetLicenseFile2Result", DataType:="base64Binary")> Byte()
            ' Positions: 0 userName, 1 password, 2 sku, 3 uniqueKey, 4 commandSetDateTimeCreated,
            ' 5 expirationDate. The first five match the previous overload, so expirationDate is
            ' simply appended.
            Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate})
            ' The bytes come from RetrieveCommandSetLicenseFile2Result.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Six request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginRetrieveCommandSetLicenseFile1(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The six positions are the same as in the blocking overload.
            Return Me.BeginInvoke("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BeginRetrieveCommandSetLicenseFile1.
        ''' </summary>
        Public Function EndRetrieveCommandSetLicenseFile1(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the six-argument request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Both date strings go out exactly as they are passed.
        ''' </summary>
        Public Overloads Sub RetrieveCommandSetLicenseFile1Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String)
            Me.RetrieveCommandSetLicenseFile1Async(userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveCommandSetLicenseFile1Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal userState As Object)
            ' This checks only the field of the six-argument form.
            If (Me.RetrieveCommandSetLicenseFile1OperationCompleted Is Nothing) Then
                Me.RetrieveCommandSetLicenseFile1OperationCompleted = AddressOf Me.OnRetrieveCommandSetLicenseFile1OperationCompleted
            End If
            ' The six-item order matches the blocking and Begin forms.
            Me.InvokeAsync("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate}, Me.RetrieveCommandSetLicenseFile1OperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveCommandSetLicenseFile1OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for RetrieveCommandSetLicenseFile1Completed.
            If (Not (Me.RetrieveCommandSetLicenseFile1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the six-argument form.
                RaiseEvent RetrieveCommandSetLicenseFile1Completed(Me, New RetrieveCommandSetLicenseFile1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is the seven-parameter form, reached through the message name
        ''' RetrieveCommandSetLicenseFile2, and it sends the element RetrieveCommandSetLicenseFile3.
        ''' userUniqueKey is inserted after uniqueKey, so every later value shifts one place in the
        ''' array.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="RetrieveCommandSetLicenseFile2"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile3", RequestElementName:="RetrieveCommandSetLicenseFile3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveCommandSetLicenseFile3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal userUniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveCommandSetLicenseFile3Result", DataType:="base64Binary")> Byte()
            ' All seven values must stay in signature order. Swapping the two date strings would
            ' not fail locally, because both are String.
            Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile2", New Object() {userName, password, sku, uniqueKey, userUniqueKey, commandSetDateTimeCreated, expirationDate})
            ' The bytes come from RetrieveCommandSetLicenseFile3Result, or are Nothing.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Seven request values come first, then callback and asyncState, for nine parameters in
        ''' all.
        ''' </summary>
        Public Function BeginRetrieveCommandSetLicenseFile2(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userUniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: 0 userName, 1 password, 2 sku, 3 uniqueKey, 4 userUniqueKey, 5
            ' commandSetDateTimeCreated, 6 expirationDate.
            Return Me.BeginInvoke("RetrieveCommandSetLicenseFile2", New Object() {userName, password, sku, uniqueKey, userUniqueKey, commandSetDateTimeCreated, expirationDate}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BeginRetrieveCommandSetLicenseFile2.
        ''' </summary>
        Public Function EndRetrieveCommandSetLicenseFile2(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the seven-argument request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Both date strings stay unformatted, and the two keys are encoded independently.
        ''' </summary>
        Public Overloads Sub RetrieveCommandSetLicenseFile2Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userUniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String)
            Me.RetrieveCommandSetLicenseFile2Async(userName, password, sku, uniqueKey, userUniqueKey, commandSetDateTimeCreated, expirationDate, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveCommandSetLicenseFile2Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userUniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal userState As Object)
            ' This checks only the field of the seven-argument form.
            If (Me.RetrieveCommandSetLicenseFile2OperationCompleted Is Nothing) Then
                Me.RetrieveCommandSetLicenseFile2OperationCompleted = AddressOf Me.OnRetrieveCommandSetLicenseFile2OperationCompleted
            End If
            ' The seven-item order matches the blocking and Begin forms, so both keys sit before
            ' both dates.
            Me.InvokeAsync("RetrieveCommandSetLicenseFile2", New Object() {userName, password, sku, uniqueKey, userUniqueKey, commandSetDateTimeCreated, expirationDate}, Me.RetrieveCommandSetLicenseFile2OperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveCommandSetLicenseFile2OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for RetrieveCommandSetLicenseFile2Completed.
            If (Not (Me.RetrieveCommandSetLicenseFile2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the seven-argument form.
                RaiseEvent RetrieveCommandSetLicenseFile2Completed(Me, New RetrieveCommandSetLicenseFile2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The two-array overload sends the element RetrieveVersionXmlFile2, yet its message name
        ''' is the plain RetrieveVersionXmlFile. The account-based overload below has it the other
        ''' way round.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile2", RequestElementName:="RetrieveVersionXmlFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function RetrieveVersionXmlFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFile2Result", DataType:="base64Binary")> Byte()
            ' Positions: 0 ActivationData, 1 uniqueKey, both sent as base64 text. A 100-byte
            ' ActivationData makes 34 groups of three and so becomes 136 characters.
            Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey})
            ' The bytes come from RetrieveVersionXmlFile2Result.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Two byte arrays come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginRetrieveVersionXmlFile(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The message name here is the plain RetrieveVersionXmlFile, not the numbered wire
            ' element.
            Return Me.BeginInvoke("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BeginRetrieveVersionXmlFile.
        ''' </summary>
        Public Function EndRetrieveVersionXmlFile(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the two-array request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Neither array is checked here, and both are passed on as given.
        ''' </summary>
        Public Overloads Sub RetrieveVersionXmlFileAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte)
            Me.RetrieveVersionXmlFileAsync(ActivationData, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveVersionXmlFileAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal userState As Object)
            ' This checks only the field of the two-array form.
            If (Me.RetrieveVersionXmlFileOperationCompleted Is Nothing) Then
                Me.RetrieveVersionXmlFileOperationCompleted = AddressOf Me.OnRetrieveVersionXmlFileOperationCompleted
            End If
            ' ActivationData stays at index 0 and uniqueKey at index 1.
            Me.InvokeAsync("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey}, Me.RetrieveVersionXmlFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveVersionXmlFileOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for RetrieveVersionXmlFileCompleted.
            If (Not (Me.RetrieveVersionXmlFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the two-array form.
                RaiseEvent RetrieveVersionXmlFileCompleted(Me, New RetrieveVersionXmlFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This overload is reached through the message name RetrieveVersionXmlFile1, but it sends
        ''' the unnumbered element RetrieveVersionXmlFile and reads RetrieveVersionXmlFileResult.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="RetrieveVersionXmlFile1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile", RequestElementName:="RetrieveVersionXmlFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFileResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function RetrieveVersionXmlFile(ByVal userName As String, ByVal password As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFileResult", DataType:="base64Binary")> Byte()
            ' activationKey is a String here, while the overload above sends its data as a Byte
            ' array. The two cannot share an argument array.
            Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey})
            ' The bytes come from the unnumbered RetrieveVersionXmlFileResult element.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Four request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginRetrieveVersionXmlFile1(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: 0 userName, 1 password, 2 activationKey, 3 uniqueKey.
            Return Me.BeginInvoke("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BeginRetrieveVersionXmlFile1.
        ''' </summary>
        Public Function EndRetrieveVersionXmlFile1(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the account-based request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' activationKey is passed on as a String, untouched.
        ''' </summary>
        Public Overloads Sub RetrieveVersionXmlFile1Async(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.RetrieveVersionXmlFile1Async(userName, password, activationKey, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveVersionXmlFile1Async(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            ' This checks only the field of the account-based form.
            If (Me.RetrieveVersionXmlFile1OperationCompleted Is Nothing) Then
                Me.RetrieveVersionXmlFile1OperationCompleted = AddressOf Me.OnRetrieveVersionXmlFile1OperationCompleted
            End If
            ' The four-item order matches the blocking and Begin forms.
            Me.InvokeAsync("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey}, Me.RetrieveVersionXmlFile1OperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveVersionXmlFile1OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for RetrieveVersionXmlFile1Completed.
            If (Not (Me.RetrieveVersionXmlFile1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the account-based form.
                RaiseEvent RetrieveVersionXmlFile1Completed(Me, New RetrieveVersionXmlFile1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' activationKey comes after sku and before uniqueKey. This order is part of the request
        ''' layout.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveTimedLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveTimedLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Positions: 0 userName, 1 password, 2 sku, 3 activationKey, 4 uniqueKey. The only
            ' byte array comes last.
            Dim results() As Object = Me.Invoke("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey})
            ' This returns the decoded bytes, or Nothing.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Five request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginRetrieveTimedLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The five positions are the same as in the blocking call.
            Return Me.BeginInvoke("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BeginRetrieveTimedLicenseFile.
        ''' </summary>
        Public Function EndRetrieveTimedLicenseFile(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the timed license request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The values are passed on in the blocking order, with no checks.
        ''' </summary>
        Public Overloads Sub RetrieveTimedLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.RetrieveTimedLicenseFileAsync(userName, password, sku, activationKey, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub RetrieveTimedLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            ' This checks only the timed license operation's field.
            If (Me.RetrieveTimedLicenseFileOperationCompleted Is Nothing) Then
                Me.RetrieveTimedLicenseFileOperationCompleted = AddressOf Me.OnRetrieveTimedLicenseFileOperationCompleted
            End If
            ' The five-item order matches the blocking and Begin forms.
            Me.InvokeAsync("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey}, Me.RetrieveTimedLicenseFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveTimedLicenseFileOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for RetrieveTimedLicenseFileCompleted.
            If (Not (Me.RetrieveTimedLicenseFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the timed license event with this proxy as the sender.
                RaiseEvent RetrieveTimedLicenseFileCompleted(Me, New RetrieveTimedLicenseFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This takes the plain message name activateProductNonBEE, but it sends the element
        ''' activateProductNonBEE_3 and reads activateProductNonBEE_3Result as raw bytes, unlike the
        ''' two overloads below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_3", RequestElementName:="activateProductNonBEE_3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function activateProductNonBEE(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_3Result", DataType:="base64Binary")> Byte()
            ' Only ActivationData and uniqueKey are sent; no account name or password is passed.
            Dim results() As Object = Me.Invoke("activateProductNonBEE", New Object() {ActivationData, uniqueKey})
            ' This returns the raw bytes of activateProductNonBEE_3Result, or Nothing when it is
            ' empty.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Two byte arrays come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginactivateProductNonBEE(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: 0 ActivationData, 1 uniqueKey. A 32-byte uniqueKey makes 11 groups of
            ' three and so goes out as 44 base64 characters.
            Return Me.BeginInvoke("activateProductNonBEE", New Object() {ActivationData, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns a Byte array, unlike the End methods of the other two activation overloads.
        ''' </summary>
        Public Function EndactivateProductNonBEE(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the activation request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Neither array is checked before sending.
        ''' </summary>
        Public Overloads Sub activateProductNonBEEAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte)
            Me.activateProductNonBEEAsync(ActivationData, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub activateProductNonBEEAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal userState As Object)
            ' This checks only the field of the two-array activation form.
            If (Me.activateProductNonBEEOperationCompleted Is Nothing) Then
                Me.activateProductNonBEEOperationCompleted = AddressOf Me.OnactivateProductNonBEEOperationCompleted
            End If
            ' ActivationData stays at index 0 and uniqueKey at index 1.
            Me.InvokeAsync("activateProductNonBEE", New Object() {ActivationData, uniqueKey}, Me.activateProductNonBEEOperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductNonBEEOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for activateProductNonBEECompleted.
            If (Not (Me.activateProductNonBEECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the two-array activation form.
                RaiseEvent activateProductNonBEECompleted(Me, New activateProductNonBEECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is reached through the message name activateProductNonBEE1 and sends
        ''' activateProductNonBEE_2. Its result is deserialized into ActivationResponse instead of a
        ''' Byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_2", RequestElementName:="activateProductNonBEE_2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBEE1")>  _
        Public Overloads Function activateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_2Result")> ActivationResponse
            ' Positions: 0 userName, 1 userPass, 2 activationKey, 3 uniqueKey. The password
            ' element is named userPass here, not password.
            Dim results() As Object = Me.Invoke("activateProductNonBEE1", New Object() {userName, userPass, activationKey, uniqueKey})
            ' If the response has no value, this returns Nothing, so callers must check before
            ' reading the ActivationResponse.
            Return CType(results(0),ActivationResponse)
        End Function
        
        ''' <summary>
        ''' Four request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginactivateProductNonBEE1(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This message name selects the overload that returns ActivationResponse.
            Return Me.BeginInvoke("activateProductNonBEE1", New Object() {userName, userPass, activationKey, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns ActivationResponse, like the blocking overload.
        ''' </summary>
        Public Function EndactivateProductNonBEE1(ByVal asyncResult As System.IAsyncResult) As ActivationResponse
            ' Faults from the account-based activation are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' CType is a reference conversion here, so Nothing passes through, while an object of
            ' any other type would throw InvalidCastException.
            Return CType(results(0),ActivationResponse)
        End Function
        
        ''' <summary>
        ''' The four values are passed on unchecked.
        ''' </summary>
        Public Overloads Sub activateProductNonBEE1Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.activateProductNonBEE1Async(userName, userPass, activationKey, uniqueKey, Nothing)
        End Sub
        
        Public Overloads Sub activateProductNonBEE1Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            ' This checks only the field of this activation overload.
            If (Me.activateProductNonBEE1OperationCompleted Is Nothing) Then
                Me.activateProductNonBEE1OperationCompleted = AddressOf Me.OnactivateProductNonBEE1OperationCompleted
            End If
            ' The four-item order matches the blocking and Begin forms.
            Me.InvokeAsync("activateProductNonBEE1", New Object() {userName, userPass, activationKey, uniqueKey}, Me.activateProductNonBEE1OperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductNonBEE1OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for activateProductNonBEE1Completed.
            If (Not (Me.activateProductNonBEE1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event whose results carry an ActivationResponse.
                RaiseEvent activateProductNonBEE1Completed(Me, New activateProductNonBEE1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is the only activation overload with a sku. It goes out under the message name
        ''' activateProductNonBEE2 but uses the unnumbered element activateProductNonBEE.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBEE2"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE", RequestElementName:="activateProductNonBEE", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEEResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function activateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEEResult")> ActivationResponse
            ' Positions: 0 userName, 1 userPass, 2 activationKey, 3 uniqueKey, 4 sku. sku is
            ' appended after the four values of the previous overload.
            Dim results() As Object = Me.Invoke("activateProductNonBEE2", New Object() {userName, userPass, activationKey, uniqueKey, sku})
            ' The activateProductNonBEEResult element is read into ActivationResponse, and Nothing
            ' passes through the cast.
            Return CType(results(0),ActivationResponse)
        End Function
        
        ''' <summary>
        ''' Five request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginactivateProductNonBEE2(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The five positions are the same as in the blocking overload.
            Return Me.BeginInvoke("activateProductNonBEE2", New Object() {userName, userPass, activationKey, uniqueKey, sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BeginactivateProductNonBEE2.
        ''' </summary>
        Public Function EndactivateProductNonBEE2(ByVal asyncResult As System.IAsyncResult) As ActivationResponse
            ' Faults from the activation with sku are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),ActivationResponse)
        End Function
        
        ''' <summary>
        ''' sku is passed on last, unchecked.
        ''' </summary>
        Public Overloads Sub activateProductNonBEE2Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.activateProductNonBEE2Async(userName, userPass, activationKey, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub activateProductNonBEE2Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            ' This checks only the field of the activation form that takes sku.
            If (Me.activateProductNonBEE2OperationCompleted Is Nothing) Then
                Me.activateProductNonBEE2OperationCompleted = AddressOf Me.OnactivateProductNonBEE2OperationCompleted
            End If
            ' The five-item order matches the blocking and Begin forms.
            Me.InvokeAsync("activateProductNonBEE2", New Object() {userName, userPass, activationKey, uniqueKey, sku}, Me.activateProductNonBEE2OperationCompleted, userState)
        End Sub
        
        Private Sub OnactivateProductNonBEE2OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for activateProductNonBEE2Completed.
            If (Not (Me.activateProductNonBEE2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the activation form that takes sku.
                RaiseEvent activateProductNonBEE2Completed(Me, New activateProductNonBEE2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This returns a Boolean. A missing value reads as False, the same as a refusal from the
        ''' service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Boolean
            ' Positions: 0 username, 1 password, 2 uniqueKey, 3 sku, the same order as
            ' retrieveCommandSet.
            Dim results() As Object = Me.Invoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku})
            ' This unboxes the Boolean answer from results(0).
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Four request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginisAuthorizedForContent(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The four positions are the same as in the blocking call.
            Return Me.BeginInvoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns the same Boolean as the blocking form.
        ''' </summary>
        Public Function EndisAuthorizedForContent(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Faults from the authorization request are rethrown here, so they are not mistaken
            ' for False.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A missing value reads as False here as well.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The four values are passed on unchecked.
        ''' </summary>
        Public Overloads Sub isAuthorizedForContentAsync(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.isAuthorizedForContentAsync(username, password, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub isAuthorizedForContentAsync(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            ' This checks only the field of the Boolean authorization check.
            If (Me.isAuthorizedForContentOperationCompleted Is Nothing) Then
                Me.isAuthorizedForContentOperationCompleted = AddressOf Me.OnisAuthorizedForContentOperationCompleted
            End If
            ' The four-item order matches the blocking and Begin forms.
            Me.InvokeAsync("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku}, Me.isAuthorizedForContentOperationCompleted, userState)
        End Sub
        
        Private Sub OnisAuthorizedForContentOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for isAuthorizedForContentCompleted.
            If (Not (Me.isAuthorizedForContentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the Boolean authorization check.
                RaiseEvent isAuthorizedForContentCompleted(Me, New isAuthorizedForContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' isAuthorizedForContent2 is a separate operation, not an overload, so it needs no
        ''' MessageName. It takes the same arguments as isAuthorizedForContent but returns an
        ''' Integer, whose values are defined by the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent2(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Integer
            ' The four positions are the same as in isAuthorizedForContent; only the result type
            ' differs.
            Dim results() As Object = Me.Invoke("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku})
            ' A missing value reads as 0 after CType, so 0 cannot be told apart from an absent
            ' result here.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Four request values come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginisAuthorizedForContent2(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The operation name isAuthorizedForContent2 also serves as the message name, since
            ' this method is not overloaded.
            Return Me.BeginInvoke("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns an Integer, unlike the Boolean form above.
        ''' </summary>
        Public Function EndisAuthorizedForContent2(ByVal asyncResult As System.IAsyncResult) As Integer
            ' Faults from this request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A missing value reads as 0, exactly as in the blocking form.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The four values are passed on unchecked.
        ''' </summary>
        Public Overloads Sub isAuthorizedForContent2Async(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.isAuthorizedForContent2Async(username, password, uniqueKey, sku, Nothing)
        End Sub
        
        Public Overloads Sub isAuthorizedForContent2Async(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            ' This checks only the field of the Integer authorization check.
            If (Me.isAuthorizedForContent2OperationCompleted Is Nothing) Then
                Me.isAuthorizedForContent2OperationCompleted = AddressOf Me.OnisAuthorizedForContent2OperationCompleted
            End If
            ' The four-item order matches the blocking and Begin forms.
            Me.InvokeAsync("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku}, Me.isAuthorizedForContent2OperationCompleted, userState)
        End Sub
        
        Private Sub OnisAuthorizedForContent2OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for isAuthorizedForContent2Completed.
            If (Not (Me.isAuthorizedForContent2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the Integer authorization check.
                RaiseEvent isAuthorizedForContent2Completed(Me, New isAuthorizedForContent2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Password and ProductIdentifier are capitalised because the request elements carry those
        ''' exact names. Lower-casing them changes the XML that is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/ValidateSelneroAccount", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidateSelneroAccount(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String) As Integer
            ' The Integer result passes through unchanged, and a missing value reads as 0.
            Dim results() As Object = Me.Invoke("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier})
            ' CType unboxes the Integer that deserialization placed at results(0).
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Three strings come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginValidateSelneroAccount(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: 0 userName, 1 Password, 2 ProductIdentifier.
            Return Me.BeginInvoke("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns the same Integer as the blocking call.
        ''' </summary>
        Public Function EndValidateSelneroAccount(ByVal asyncResult As System.IAsyncResult) As Integer
            ' Faults from the account check are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A missing value reads as 0.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The three strings are passed on unchecked.
        ''' </summary>
        Public Overloads Sub ValidateSelneroAccountAsync(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String)
            Me.ValidateSelneroAccountAsync(userName, Password, ProductIdentifier, Nothing)
        End Sub
        
        Public Overloads Sub ValidateSelneroAccountAsync(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String, ByVal userState As Object)
            ' This checks only the field of the account check.
            If (Me.ValidateSelneroAccountOperationCompleted Is Nothing) Then
                Me.ValidateSelneroAccountOperationCompleted = AddressOf Me.OnValidateSelneroAccountOperationCompleted
            End If
            ' The three-item order matches the blocking and Begin forms.
            Me.InvokeAsync("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier}, Me.ValidateSelneroAccountOperationCompleted, userState)
        End Sub
        
        Private Sub OnValidateSelneroAccountOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field VB keeps for the account check's Completed event.
            If (Not (Me.ValidateSelneroAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the account check's event with this proxy as the sender.
                RaiseEvent ValidateSelneroAccountCompleted(Me, New ValidateSelneroAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The (sku, md5) overload uses the plain message name getCommandDatabaseHash but sends the
        ''' element getCommandDatabaseHash3. md5 is serialized as the XML boolean text "true" or
        ''' "false".
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash3", RequestElementName:="getCommandDatabaseHash3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHash3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function getCommandDatabaseHash(ByVal sku As String, ByVal md5 As Boolean) As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHash3Result", DataType:="base64Binary")> Byte()
            ' Positions: 0 sku, 1 md5. md5 is boxed into the Object array as a Boolean.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash", New Object() {sku, md5})
            ' The bytes come from getCommandDatabaseHash3Result.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' sku and md5 come first, then callback and asyncState.
        ''' </summary>
        Public Function BegingetCommandDatabaseHash(ByVal sku As String, ByVal md5 As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The plain message name selects this overload and not the other two.
            Return Me.BeginInvoke("getCommandDatabaseHash", New Object() {sku, md5}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BegingetCommandDatabaseHash.
        ''' </summary>
        Public Function EndgetCommandDatabaseHash(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the request with sku and md5 are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' md5 is passed on unchanged, whether True or False.
        ''' </summary>
        Public Overloads Sub getCommandDatabaseHashAsync(ByVal sku As String, ByVal md5 As Boolean)
            Me.getCommandDatabaseHashAsync(sku, md5, Nothing)
        End Sub
        
        Public Overloads Sub getCommandDatabaseHashAsync(ByVal sku As String, ByVal md5 As Boolean, ByVal userState As Object)
            ' This checks only the field of the form that takes sku and md5.
            If (Me.getCommandDatabaseHashOperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHashOperationCompleted = AddressOf Me.OngetCommandDatabaseHashOperationCompleted
            End If
            ' sku stays at index 0 and md5 at index 1.
            Me.InvokeAsync("getCommandDatabaseHash", New Object() {sku, md5}, Me.getCommandDatabaseHashOperationCompleted, userState)
        End Sub
        
        Private Sub OngetCommandDatabaseHashOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for getCommandDatabaseHashCompleted.
            If (Not (Me.getCommandDatabaseHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the form that takes sku and md5.
                RaiseEvent getCommandDatabaseHashCompleted(Me, New getCommandDatabaseHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The overload without parameters is reached through the message name
        ''' getCommandDatabaseHash1 but sends the unnumbered element getCommandDatabaseHash.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash", RequestElementName:="getCommandDatabaseHash", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHashResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function getCommandDatabaseHash() As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHashResult", DataType:="base64Binary")> Byte()
            ' This sends an empty array, as the overload takes no arguments.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash1", New Object(-1) {})
            ' The bytes come from the unnumbered getCommandDatabaseHashResult element.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Only callback and asyncState are passed, since the request carries no values.
        ''' </summary>
        Public Function BegingetCommandDatabaseHash1(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' An empty array pairs with message name getCommandDatabaseHash1.
            Return Me.BeginInvoke("getCommandDatabaseHash1", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BegingetCommandDatabaseHash1.
        ''' </summary>
        Public Function EndgetCommandDatabaseHash1(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the request without arguments are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCommandDatabaseHash1Async()
            ' Nothing is passed as userState, the only argument.
            Me.getCommandDatabaseHash1Async(Nothing)
        End Sub
        
        Public Overloads Sub getCommandDatabaseHash1Async(ByVal userState As Object)
            ' This checks only the field of the form without arguments.
            If (Me.getCommandDatabaseHash1OperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHash1OperationCompleted = AddressOf Me.OngetCommandDatabaseHash1OperationCompleted
            End If
            ' The array is empty, the same as in the blocking and Begin forms.
            Me.InvokeAsync("getCommandDatabaseHash1", New Object(-1) {}, Me.getCommandDatabaseHash1OperationCompleted, userState)
        End Sub
        
        Private Sub OngetCommandDatabaseHash1OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for getCommandDatabaseHash1Completed.
            If (Not (Me.getCommandDatabaseHash1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the form without arguments.
                RaiseEvent getCommandDatabaseHash1Completed(Me, New getCommandDatabaseHash1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' For the sku-only overload, the message name, the element and the SOAP action all read
        ''' getCommandDatabaseHash2. It is the one numbered overload here whose wire name matches
        ''' its message name.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash2"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function getCommandDatabaseHash(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The array has one item, sku at index 0.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash2", New Object() {sku})
            ' The bytes are returned, or Nothing. The return value carries no explicit element
            ' name here, unlike the other two overloads.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' sku comes first, then callback and asyncState.
        ''' </summary>
        Public Function BegingetCommandDatabaseHash2(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This message name matches the wire element getCommandDatabaseHash2.
            Return Me.BeginInvoke("getCommandDatabaseHash2", New Object() {sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BegingetCommandDatabaseHash2.
        ''' </summary>
        Public Function EndgetCommandDatabaseHash2(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the sku-only request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' sku is passed on unchecked.
        ''' </summary>
        Public Overloads Sub getCommandDatabaseHash2Async(ByVal sku As String)
            Me.getCommandDatabaseHash2Async(sku, Nothing)
        End Sub
        
        Public Overloads Sub getCommandDatabaseHash2Async(ByVal sku As String, ByVal userState As Object)
            ' This checks only the field of the sku-only form.
            If (Me.getCommandDatabaseHash2OperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHash2OperationCompleted = AddressOf Me.OngetCommandDatabaseHash2OperationCompleted
            End If
            ' sku stays at index 0.
            Me.InvokeAsync("getCommandDatabaseHash2", New Object() {sku}, Me.getCommandDatabaseHash2OperationCompleted, userState)
        End Sub
        
        Private Sub OngetCommandDatabaseHash2OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for getCommandDatabaseHash2Completed.
            If (Not (Me.getCommandDatabaseHash2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the sku-only form.
                RaiseEvent getCommandDatabaseHash2Completed(Me, New getCommandDatabaseHash2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This returns the service's version as a String. A missing value gives Nothing, not an
        ''' empty string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Function getAssemblyVersion() As String
            ' With an empty argument array, the request element has no child elements.
            Dim results() As Object = Me.Invoke("getAssemblyVersion", New Object(-1) {})
            ' CType of a String needs no conversion, so Nothing stays Nothing.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Only callback and asyncState are passed.
        ''' </summary>
        Public Function BegingetAssemblyVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The plain message name selects the overload without arguments.
            Return Me.BeginInvoke("getAssemblyVersion", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns a String, like the blocking form.
        ''' </summary>
        Public Function EndgetAssemblyVersion(ByVal asyncResult As System.IAsyncResult) As String
            ' Faults from the version request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getAssemblyVersionAsync()
            ' Nothing is passed as userState, the only argument.
            Me.getAssemblyVersionAsync(Nothing)
        End Sub
        
        Public Overloads Sub getAssemblyVersionAsync(ByVal userState As Object)
            ' This checks only the field of the version form without arguments.
            If (Me.getAssemblyVersionOperationCompleted Is Nothing) Then
                Me.getAssemblyVersionOperationCompleted = AddressOf Me.OngetAssemblyVersionOperationCompleted
            End If
            ' The array is empty, the same as in the blocking and Begin forms.
            Me.InvokeAsync("getAssemblyVersion", New Object(-1) {}, Me.getAssemblyVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OngetAssemblyVersionOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for getAssemblyVersionCompleted.
            If (Not (Me.getAssemblyVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the version form without arguments.
                RaiseEvent getAssemblyVersionCompleted(Me, New getAssemblyVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The sku overload is reached through the message name getAssemblyVersion1 but sends the
        ''' element getAssemblyVersion2 and reads getAssemblyVersion2Result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion2", RequestElementName:="getAssemblyVersion2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getAssemblyVersion2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="getAssemblyVersion1")>  _
        Public Overloads Function getAssemblyVersion(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("getAssemblyVersion2Result")> String
            ' The array has one item, sku at index 0.
            Dim results() As Object = Me.Invoke("getAssemblyVersion1", New Object() {sku})
            ' The String comes from getAssemblyVersion2Result, or is Nothing.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' sku comes first, then callback and asyncState.
        ''' </summary>
        Public Function BegingetAssemblyVersion1(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The message name is getAssemblyVersion1, while the wire element is
            ' getAssemblyVersion2.
            Return Me.BeginInvoke("getAssemblyVersion1", New Object() {sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BegingetAssemblyVersion1.
        ''' </summary>
        Public Function EndgetAssemblyVersion1(ByVal asyncResult As System.IAsyncResult) As String
            ' Faults from the version request with sku are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' sku is passed on unchecked.
        ''' </summary>
        Public Overloads Sub getAssemblyVersion1Async(ByVal sku As String)
            Me.getAssemblyVersion1Async(sku, Nothing)
        End Sub
        
        Public Overloads Sub getAssemblyVersion1Async(ByVal sku As String, ByVal userState As Object)
            ' This checks only the field of the version form that takes sku.
            If (Me.getAssemblyVersion1OperationCompleted Is Nothing) Then
                Me.getAssemblyVersion1OperationCompleted = AddressOf Me.OngetAssemblyVersion1OperationCompleted
            End If
            ' sku stays at index 0.
            Me.InvokeAsync("getAssemblyVersion1", New Object() {sku}, Me.getAssemblyVersion1OperationCompleted, userState)
        End Sub
        
        Private Sub OngetAssemblyVersion1OperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for getAssemblyVersion1Completed.
            If (Not (Me.getAssemblyVersion1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the version form that takes sku.
                RaiseEvent getAssemblyVersion1Completed(Me, New getAssemblyVersion1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' productID comes first, ahead of the account fields, unlike every other account-based
        ''' call in this class. The Integer result is returned as the service sends it, and a
        ''' missing value reads as 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/customerPurchasedProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function customerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String) As Integer
            ' Positions: 0 productID, 1 userName, 2 password.
            Dim results() As Object = Me.Invoke("customerPurchasedProduct", New Object() {productID, userName, password})
            ' This unboxes the Integer from results(0).
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Three strings come first, then callback and asyncState.
        ''' </summary>
        Public Function BegincustomerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' productID stays first here too.
            Return Me.BeginInvoke("customerPurchasedProduct", New Object() {productID, userName, password}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns the same Integer as the blocking call.
        ''' </summary>
        Public Function EndcustomerPurchasedProduct(ByVal asyncResult As System.IAsyncResult) As Integer
            ' Faults from the purchase check are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A missing value reads as 0.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The three strings are passed on unchecked.
        ''' </summary>
        Public Overloads Sub customerPurchasedProductAsync(ByVal productID As String, ByVal userName As String, ByVal password As String)
            Me.customerPurchasedProductAsync(productID, userName, password, Nothing)
        End Sub
        
        Public Overloads Sub customerPurchasedProductAsync(ByVal productID As String, ByVal userName As String, ByVal password As String, ByVal userState As Object)
            ' This checks only the field of the purchase check.
            If (Me.customerPurchasedProductOperationCompleted Is Nothing) Then
                Me.customerPurchasedProductOperationCompleted = AddressOf Me.OncustomerPurchasedProductOperationCompleted
            End If
            ' The three-item order matches the blocking and Begin forms.
            Me.InvokeAsync("customerPurchasedProduct", New Object() {productID, userName, password}, Me.customerPurchasedProductOperationCompleted, userState)
        End Sub
        
        Private Sub OncustomerPurchasedProductOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for customerPurchasedProductCompleted.
            If (Not (Me.customerPurchasedProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the purchase check's event with this proxy as the sender.
                RaiseEvent customerPurchasedProductCompleted(Me, New customerPurchasedProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' version comes before sku. Both are plain strings sent without validation, and a missing
        ''' result reads as False.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/IsValidNetsimProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsValidNetsimProduct(ByVal version As String, ByVal sku As String) As Boolean
            ' Positions: 0 version, 1 sku.
            Dim results() As Object = Me.Invoke("IsValidNetsimProduct", New Object() {version, sku})
            ' This unboxes the Boolean answer.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' version and sku come first, then callback and asyncState.
        ''' </summary>
        Public Function BeginIsValidNetsimProduct(ByVal version As String, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' version stays at index 0 and sku at index 1.
            Return Me.BeginInvoke("IsValidNetsimProduct", New Object() {version, sku}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This returns the same Boolean as the blocking call.
        ''' </summary>
        Public Function EndIsValidNetsimProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Faults from the product check are rethrown here rather than read as False.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A missing value reads as False.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both strings are passed on unchecked.
        ''' </summary>
        Public Overloads Sub IsValidNetsimProductAsync(ByVal version As String, ByVal sku As String)
            Me.IsValidNetsimProductAsync(version, sku, Nothing)
        End Sub
        
        Public Overloads Sub IsValidNetsimProductAsync(ByVal version As String, ByVal sku As String, ByVal userState As Object)
            ' This checks only the field of the product check.
            If (Me.IsValidNetsimProductOperationCompleted Is Nothing) Then
                Me.IsValidNetsimProductOperationCompleted = AddressOf Me.OnIsValidNetsimProductOperationCompleted
            End If
            ' The two-item order matches the blocking and Begin forms.
            Me.InvokeAsync("IsValidNetsimProduct", New Object() {version, sku}, Me.IsValidNetsimProductOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsValidNetsimProductOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field VB keeps for the product check's Completed event.
            If (Not (Me.IsValidNetsimProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the product check's event with this proxy as the sender.
                RaiseEvent IsValidNetsimProductCompleted(Me, New IsValidNetsimProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The password parameter is spelled passWord, and that spelling is the request element
        ''' name. netsimVersionNumber is sent as a string, not a number.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getUsersActivatedStandAloneProducts", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUsersActivatedStandAloneProducts(ByVal userName As String, ByVal passWord As String, ByVal netsimVersionNumber As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The Byte array result is returned undecoded, and it is Nothing when the response has
            ' no value.
            Dim results() As Object = Me.Invoke("getUsersActivatedStandAloneProducts", New Object() {userName, passWord, netsimVersionNumber})
            ' The bytes come from the decoded return element.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Three strings come first, then callback and asyncState.
        ''' </summary>
        Public Function BegingetUsersActivatedStandAloneProducts(ByVal userName As String, ByVal passWord As String, ByVal netsimVersionNumber As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Positions: 0 userName, 1 passWord, 2 netsimVersionNumber.
            Return Me.BeginInvoke("getUsersActivatedStandAloneProducts", New Object() {userName, passWord, netsimVersionNumber}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Use this only with an IAsyncResult from BegingetUsersActivatedStandAloneProducts.
        ''' </summary>
        Public Function EndgetUsersActivatedStandAloneProducts(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Faults from the product list request are rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Nothing comes back when the result has no value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The three strings are passed on unchecked.
        ''' </summary>
        Public Overloads Sub getUsersActivatedStandAloneProductsAsync(ByVal userName As String, ByVal passWord As String, ByVal netsimVersionNumber As String)
            Me.getUsersActivatedStandAloneProductsAsync(userName, passWord, netsimVersionNumber, Nothing)
        End Sub
        
        Public Overloads Sub getUsersActivatedStandAloneProductsAsync(ByVal userName As String, ByVal passWord As String, ByVal netsimVersionNumber As String, ByVal userState As Object)
            ' This checks only the field of the product list request.
            If (Me.getUsersActivatedStandAloneProductsOperationCompleted Is Nothing) Then
                Me.getUsersActivatedStandAloneProductsOperationCompleted = AddressOf Me.OngetUsersActivatedStandAloneProductsOperationCompleted
            End If
            ' The three-item order matches the blocking and Begin forms.
            Me.InvokeAsync("getUsersActivatedStandAloneProducts", New Object() {userName, passWord, netsimVersionNumber}, Me.getUsersActivatedStandAloneProductsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetUsersActivatedStandAloneProductsOperationCompleted(ByVal arg As Object)
            ' This tests the hidden field for getUsersActivatedStandAloneProductsCompleted.
            If (Not (Me.getUsersActivatedStandAloneProductsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises the event of the product list request with this proxy as the sender.
                RaiseEvent getUsersActivatedStandAloneProductsCompleted(Me, New getUsersActivatedStandAloneProductsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only calls started through an Async method can be cancelled, and only by passing the
        ''' same userState they were started with. A cancelled call still raises its Completed
        ''' event, with Cancelled set to True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' This forwards to the base unchanged. The same base method runs whether the caller
            ' holds this class or a base type, so the Shadows declaration changes nothing in
            ' behaviour here.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address counts as local for the credentials rule in the constructor
        ''' and the Url setter. The host must be localhost in any letter case, and the port must be
        ''' at least 1024.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing is reported as not local before it can reach the Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A Nothing address counts as not local, so an unset base Url never sets off the
                ' credentials reset in the Url setter.
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw UriFormatException. That
            ' exception then escapes from the constructor of this class or from the Url setter
            ' rather than producing False.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' True sends the constructor into the default-credentials branch. In the Url
                ' setter it marks the old or the new address as local.
                Return true
            End If
            ' Any other host, or a port below 1024, ends here.
            Return false
        End Function
    End Class
    
End Namespace
