Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace NetSimAccessServices
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NetsimAccessSoap", [Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimAccess")>  _
    Public Class NetsimAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each SendOrPostCallback field caches the completion delegate for one operation. It
        ''' starts as Nothing and is filled the first time that operation's ...Async overload runs,
        ''' so later calls reuse the same delegate instead of building a new one.
        ''' </summary>
        Private retrieveLicenseServerCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to the sku-only overload that travels under the message name
        ''' retrieveLicenseServerCommandSet1. It needs its own field because that overload completes
        ''' through its own handler and raises its own event.
        ''' </summary>
        Private retrieveLicenseServerCommandSet1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Caches the completion delegate for the three-argument overload sent as
        ''' retrieveLicenseServerCommandSet2. A new overload added under the shared name needs a
        ''' field, handler and event of its own in the same way.
        ''' </summary>
        Private retrieveLicenseServerCommandSet2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveDemoCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveCommandSetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateLastUsedTimeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveCommandSetLicenseFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveCommandSetLicenseFile1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveVersionXmlFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveVersionXmlFile1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveTimedLicenseFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The three activation overloads each keep a separate delegate, because their results
        ''' deserialize into different types: a byte array for one, and an ActivationResponse for
        ''' the other two.
        ''' </summary>
        Private activateProductNonBEEOperationCompleted As System.Threading.SendOrPostCallback
        
        Private activateProductNonBEE1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private activateProductNonBEE2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private isAuthorizedForContentOperationCompleted As System.Threading.SendOrPostCallback
        
        Private isAuthorizedForContent2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidateSelneroAccountOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Three fields serve the three hash overloads: with sku and md5 flag, with no arguments,
        ''' and with sku only.
        ''' </summary>
        Private getCommandDatabaseHashOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getCommandDatabaseHash1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private getCommandDatabaseHash2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private getAssemblyVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getAssemblyVersion1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private customerPurchasedProductOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsValidNetsimProductOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen on purpose. It is False only when the
        ''' constructor turned default credentials on by itself for a localhost endpoint. The Url
        ''' setter reads it to decide whether it may undo that choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Builds a client aimed at the address stored in application settings and sets credentials
        ''' to match that address.
        ''' </summary>
        Public Sub New()
            ' The base constructor must run before Url is assigned, so that the base property
            ' store exists when the shadowed Url setter writes to it.
            MyBase.New
            ' Goes through the shadowed Url setter. MyBase.Url is still unset at this point, so
            ' the setter's local-to-remote check cannot fire, and the value is simply stored.
            Me.Url = My.MySettings.Default.Selnero_Shared_WebRefs_NetSimAccessServices_NetsimAccess
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Uses the shadowed property, so the explicit flag becomes True here and must be
                ' reset on the next line.
                Me.UseDefaultCredentials = true
                ' Resets the flag that the setter above just set. This marks the True value as
                ' automatic, so a later Url change to a remote host can clear it.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote endpoint leaves UseDefaultCredentials at the base default. The flag is
                ' set so that a later Url change never alters credentials on its own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that endpoint changes can adjust credentials. The wrapper only
        ''' runs when the call goes through a NetsimAccess reference; a call through a base-type
        ''' reference sets the address without this logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase on purpose. Going through the shadowed property would
                    ' mark the choice as explicit and stop any later automatic switch.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The address is stored after the check, because the check compares the old value
                ' in MyBase.Url with the incoming one.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment made through this class counts as a
        ''' deliberate choice that the Url setter must respect.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The value goes to the base first. The flag below is set whether the value is
                ' True or False.
                MyBase.UseDefaultCredentials = value
                ' Once set, the flag stays True for the life of the object. From then on the Url
                ' setter never touches credentials again.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event fires once for each finished async call of its operation, with the
        ''' Completed arguments built by that operation's handler. VB gives every event a hidden
        ''' backing field named after it plus Event, and the handlers read that field.
        ''' </summary>
        Public Event retrieveLicenseServerCommandSetCompleted As retrieveLicenseServerCommandSetCompletedEventHandler
        
        Public Event retrieveLicenseServerCommandSet1Completed As retrieveLicenseServerCommandSet1CompletedEventHandler
        
        Public Event retrieveLicenseServerCommandSet2Completed As retrieveLicenseServerCommandSet2CompletedEventHandler
        
        Public Event retrieveDemoCommandSetCompleted As retrieveDemoCommandSetCompletedEventHandler
        
        Public Event retrieveCommandSetCompleted As retrieveCommandSetCompletedEventHandler
        
        Public Event UpdateLastUsedTimeCompleted As UpdateLastUsedTimeCompletedEventHandler
        
        Public Event RetrieveCommandSetLicenseFileCompleted As RetrieveCommandSetLicenseFileCompletedEventHandler
        
        Public Event RetrieveCommandSetLicenseFile1Completed As RetrieveCommandSetLicenseFile1CompletedEventHandler
        
        Public Event RetrieveVersionXmlFileCompleted As RetrieveVersionXmlFileCompletedEventHandler
        
        Public Event RetrieveVersionXmlFile1Completed As RetrieveVersionXmlFile1CompletedEventHandler
        
        Public Event RetrieveTimedLicenseFileCompleted As RetrieveTimedLicenseFileCompletedEventHandler
        
        Public Event activateProductNonBEECompleted As activateProductNonBEECompletedEventHandler
        
        Public Event activateProductNonBEE1Completed As activateProductNonBEE1CompletedEventHandler
        
        Public Event activateProductNonBEE2Completed As activateProductNonBEE2CompletedEventHandler
        
        Public Event isAuthorizedForContentCompleted As isAuthorizedForContentCompletedEventHandler
        
        Public Event isAuthorizedForContent2Completed As isAuthorizedForContent2CompletedEventHandler
        
        Public Event ValidateSelneroAccountCompleted As ValidateSelneroAccountCompletedEventHandler
        
        Public Event getCommandDatabaseHashCompleted As getCommandDatabaseHashCompletedEventHandler
        
        Public Event getCommandDatabaseHash1Completed As getCommandDatabaseHash1CompletedEventHandler
        
        Public Event getCommandDatabaseHash2Completed As getCommandDatabaseHash2CompletedEventHandler
        
        Public Event getAssemblyVersionCompleted As getAssemblyVersionCompletedEventHandler
        
        Public Event getAssemblyVersion1Completed As getAssemblyVersion1CompletedEventHandler
        
        Public Event customerPurchasedProductCompleted As customerPurchasedProductCompletedEventHandler
        
        ''' <summary>
        ''' Last of the completion events. Like the others, it is raised only from its private
        ''' handler and never from the blocking method of the same operation.
        ''' </summary>
        Public Event IsValidNetsimProductCompleted As IsValidNetsimProductCompletedEventHandler
        
        ''' <summary>
        ''' Parameterless operation. It carries no MessageName, so its message name defaults to the
        ''' method name, and the string passed to Invoke must match that name exactly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet"& _ 
            "", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveLicenseServerCommandSet() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' New Object(-1) {} is an empty argument array, which matches a method with no
            ' parameters. Invoke sends the SOAP request and blocks until the reply arrives. A SOAP
            ' fault surfaces as a SoapException and a transport failure as a WebException, both
            ' thrown to the caller.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet", New Object(-1) {})
            ' The first element of results holds the deserialized return value. With the
            ' base64Binary mapping, the XML text is decoded into bytes, so callers get raw data
            ' and never base64.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. A call started this way cannot be
        ''' singled out later by CancelAsync with a state object.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSetAsync()
            Me.retrieveLicenseServerCommandSetAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the same call without blocking. The result arrives later through
        ''' retrieveLicenseServerCommandSetCompleted, and a failure is reported in the event
        ''' arguments instead of being thrown here.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSetAsync(ByVal userState As Object)
            ' Lazy creation: the delegate is built on the first async call and kept in the field,
            ' so repeated calls reuse one instance.
            If (Me.retrieveLicenseServerCommandSetOperationCompleted Is Nothing) Then
                Me.retrieveLicenseServerCommandSetOperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSetOperationCompleted
            End If
            ' InvokeAsync captures the current synchronization context and later posts the
            ' callback to it. In a UI application the completion handler therefore runs on the
            ' thread that started the call.
            Me.InvokeAsync("retrieveLicenseServerCommandSet", New Object(-1) {}, Me.retrieveLicenseServerCommandSetOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the completion as a plain Object, as SendOrPostCallback requires, and turns it
        ''' into the typed event.
        ''' </summary>
        Private Sub OnretrieveLicenseServerCommandSetOperationCompleted(ByVal arg As Object)
            ' Tests the hidden event backing field. When nothing has subscribed, the method
            ' returns at once without building argument objects.
            If (Not (Me.retrieveLicenseServerCommandSetCompletedEvent) Is Nothing) Then
                ' The base class always posts an InvokeCompletedEventArgs to this callback, so the
                ' cast holds for every completion that InvokeAsync delivers.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes along the results array, any error, the cancelled flag and the caller's
                ' userState. The typed argument class decides how these are exposed to
                ' subscribers.
                RaiseEvent retrieveLicenseServerCommandSetCompleted(Me, New retrieveLicenseServerCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Second overload under the same .NET name. The MessageName
        ''' retrieveLicenseServerCommandSet1 names it for Invoke, while the SOAP action, request
        ''' element and result element all use the suffix 2. Both names must stay as they are, or
        ''' requests will not match the service description.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="retrieveLicenseServerCommandSet1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet2", RequestElementName:="retrieveLicenseServerCommandSet2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="retrieveLicenseServerCommandSet2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveLicenseServerCommandSet( _
                    ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("retrieveLicenseServerCommandSet2Result", DataType:="base64Binary")> Byte()
            ' Invoke is keyed by the MessageName and not by the .NET method name, which is shared.
            ' Passing retrieveLicenseServerCommandSet here would select the parameterless
            ' overload's metadata instead.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet1", New Object() {sku})
            ' The reply's result element is retrieveLicenseServerCommandSet2Result, mapped by the
            ' return attribute. It is still read from the first slot of results.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The async methods need distinct names such as ...1Async because Sub overloads must
        ''' differ in parameters, and the sku-only shape would otherwise clash with other operations
        ''' that take one string.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet1Async(ByVal sku As String)
            Me.retrieveLicenseServerCommandSet1Async(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Packs sku into a one-element array in the same position as the blocking version, so both
        ''' paths send an identical request body.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet1Async(ByVal sku As String, ByVal userState As Object)
            If (Me.retrieveLicenseServerCommandSet1OperationCompleted Is Nothing) Then
                Me.retrieveLicenseServerCommandSet1OperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSet1OperationCompleted
            End If
            Me.InvokeAsync("retrieveLicenseServerCommandSet1", New Object() {sku}, Me.retrieveLicenseServerCommandSet1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises the event that belongs to the sku-only overload. The other overloads' events are
        ''' not raised from here.
        ''' </summary>
        Private Sub OnretrieveLicenseServerCommandSet1OperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveLicenseServerCommandSet1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveLicenseServerCommandSet1Completed(Me, New retrieveLicenseServerCommandSet1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Third overload. It travels as MessageName retrieveLicenseServerCommandSet2 while its
        ''' SOAP action and element use the suffix 3: the suffixes are shifted by one between the
        ''' .NET side and the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet3", RequestElementName:="retrieveLicenseServerCommandSet3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="retrieveLicenseServerCommandSet3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="retrieveLicenseServerCommandSet2")>  _
        Public Function retrieveLicenseServerCommandSet(ByVal sku As String, ByVal corpCode As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("retrieveLicenseServerCommandSet3Result", DataType:="base64Binary")> Byte()
            ' The argument order sku, corpCode, uniqueKey must match the parameter order of the
            ' method, because the serializer maps array positions to the request's child elements.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet2", New Object() {sku, corpCode, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState. uniqueKey is passed on as the same array reference,
        ''' not a copy.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet2Async(ByVal sku As String, ByVal corpCode As String, ByVal uniqueKey() As Byte)
            Me.retrieveLicenseServerCommandSet2Async(sku, corpCode, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The uniqueKey array goes through the same base64Binary mapping as in the blocking call,
        ''' because InvokeAsync reads the attributes of the method named
        ''' retrieveLicenseServerCommandSet2.
        ''' </summary>
        Public Overloads Sub retrieveLicenseServerCommandSet2Async(ByVal sku As String, ByVal corpCode As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.retrieveLicenseServerCommandSet2OperationCompleted Is Nothing) Then
                Me.retrieveLicenseServerCommandSet2OperationCompleted = AddressOf Me.OnretrieveLicenseServerCommandSet2OperationCompleted
            End If
            Me.InvokeAsync("retrieveLicenseServerCommandSet2", New Object() {sku, corpCode, uniqueKey}, Me.retrieveLicenseServerCommandSet2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the posted completion into retrieveLicenseServerCommandSet2Completed for
        ''' subscribers of the three-argument overload.
        ''' </summary>
        Private Sub OnretrieveLicenseServerCommandSet2OperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveLicenseServerCommandSet2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveLicenseServerCommandSet2Completed(Me, New retrieveLicenseServerCommandSet2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Single-overload operation keyed by sku. Its message name is the method name, so Invoke
        ''' and InvokeAsync both use retrieveDemoCommandSet.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveDemoCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveDemoCommandSet(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' A single-element array carries the sku. If sku is Nothing, the value is passed on
            ' unchanged to the serializer.
            Dim results() As Object = Me.Invoke("retrieveDemoCommandSet", New Object() {sku})
            ' Should results(0) be Nothing, the CType to a byte array yields Nothing rather than
            ' throwing, so callers should test for it.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveDemoCommandSetAsync(ByVal sku As String)
            Me.retrieveDemoCommandSetAsync(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same pattern as the other operations. The cached delegate plus userState let several
        ''' demo requests run at once, each reported through its own event raise.
        ''' </summary>
        Public Overloads Sub retrieveDemoCommandSetAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.retrieveDemoCommandSetOperationCompleted Is Nothing) Then
                Me.retrieveDemoCommandSetOperationCompleted = AddressOf Me.OnretrieveDemoCommandSetOperationCompleted
            End If
            Me.InvokeAsync("retrieveDemoCommandSet", New Object() {sku}, Me.retrieveDemoCommandSetOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises retrieveDemoCommandSetCompleted only when someone has subscribed.
        ''' </summary>
        Private Sub OnretrieveDemoCommandSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveDemoCommandSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveDemoCommandSetCompleted(Me, New retrieveDemoCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes account credentials, a machine key and a sku, in that order. Changing the
        ''' parameter order would reorder the request elements and break the contract with the
        ''' service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveCommandSet(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The argument array follows the signature order userName, password, uniqueKey, sku.
            ' UpdateLastUsedTime below puts sku before uniqueKey, so the two must not be copied
            ' into each other blindly.
            Dim results() As Object = Me.Invoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku})
            ' The command set comes back as raw bytes decoded from base64. Nothing here interprets
            ' their contents.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveCommandSetAsync(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.retrieveCommandSetAsync(userName, password, uniqueKey, sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking form. A caller that sends several requests at once can tell them apart by
        ''' the userState echoed back in the completion.
        ''' </summary>
        Public Overloads Sub retrieveCommandSetAsync(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.retrieveCommandSetOperationCompleted Is Nothing) Then
                Me.retrieveCommandSetOperationCompleted = AddressOf Me.OnretrieveCommandSetOperationCompleted
            End If
            Me.InvokeAsync("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku}, Me.retrieveCommandSetOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises retrieveCommandSetCompleted with the four values taken from the base completion
        ''' arguments.
        ''' </summary>
        Private Sub OnretrieveCommandSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveCommandSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveCommandSetCompleted(Me, New retrieveCommandSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a Boolean rather than bytes. The order of parameters differs from
        ''' retrieveCommandSet: sku comes before uniqueKey here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/UpdateLastUsedTime", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateLastUsedTime(ByVal username As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As Boolean
            ' Builds the array as username, password, sku, uniqueKey to mirror this method's own
            ' signature.
            Dim results() As Object = Me.Invoke("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey})
            ' CType on an Object that is Nothing gives False in VB, so a missing value reads as
            ' False instead of raising an exception.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UpdateLastUsedTimeAsync(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte)
            Me.UpdateLastUsedTimeAsync(username, password, sku, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Completion is reported through UpdateLastUsedTimeCompleted. The Boolean result is
        ''' reachable only through that event's argument class.
        ''' </summary>
        Public Overloads Sub UpdateLastUsedTimeAsync(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.UpdateLastUsedTimeOperationCompleted Is Nothing) Then
                Me.UpdateLastUsedTimeOperationCompleted = AddressOf Me.OnUpdateLastUsedTimeOperationCompleted
            End If
            Me.InvokeAsync("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey}, Me.UpdateLastUsedTimeOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handler for the timestamp update. Like the others, it performs no work when no handler
        ''' is attached.
        ''' </summary>
        Private Sub OnUpdateLastUsedTimeOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateLastUsedTimeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateLastUsedTimeCompleted(Me, New UpdateLastUsedTimeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' First license-file overload. It takes five inputs, with commandSetDateTimeCreated sent
        ''' as a plain string, so any date formatting is left to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The five arguments are placed in signature order. Invoke uses the name
            ' RetrieveCommandSetLicenseFile, which is also its message name, because no
            ' MessageName is given.
            Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveCommandSetLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String)
            Me.RetrieveCommandSetLicenseFileAsync(userName, password, sku, uniqueKey, commandSetDateTimeCreated, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the five-argument request asynchronously, with its own cached delegate distinct
        ''' from the six-argument overload's.
        ''' </summary>
        Public Overloads Sub RetrieveCommandSetLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal userState As Object)
            If (Me.RetrieveCommandSetLicenseFileOperationCompleted Is Nothing) Then
                Me.RetrieveCommandSetLicenseFileOperationCompleted = AddressOf Me.OnRetrieveCommandSetLicenseFileOperationCompleted
            End If
            Me.InvokeAsync("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated}, Me.RetrieveCommandSetLicenseFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RetrieveCommandSetLicenseFileCompleted for the five-argument form only.
        ''' </summary>
        Private Sub OnRetrieveCommandSetLicenseFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveCommandSetLicenseFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveCommandSetLicenseFileCompleted(Me, New RetrieveCommandSetLicenseFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Six-argument overload that adds expirationDate. Its MessageName is
        ''' RetrieveCommandSetLicenseFile1, while its SOAP action and elements end in 2, so the two
        ''' suffixes differ by one.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="RetrieveCommandSetLicenseFile1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile2", RequestElementName:="RetrieveCommandSetLicenseFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveCommandSetLicenseFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveCommandSetLicenseFile( _
                    ByVal userName As String,  _
                    ByVal password As String,  _
                    ByVal sku As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte,  _
                    ByVal commandSetDateTimeCreated As String,  _
                    ByVal expirationDate As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveCommandSetLicenseFile2Result", DataType:="base64Binary")> Byte()
            ' The name passed here must stay RetrieveCommandSetLicenseFile1, the MessageName.
            ' expirationDate is sent as a string in the last position.
            Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveCommandSetLicenseFile1Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String)
            Me.RetrieveCommandSetLicenseFile1Async(userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate, Nothing)
        End Sub
        
        ''' <summary>
        ''' Mirrors the blocking call. Its completion is reported through
        ''' RetrieveCommandSetLicenseFile1Completed and not through the five-argument event.
        ''' </summary>
        Public Overloads Sub RetrieveCommandSetLicenseFile1Async(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal userState As Object)
            If (Me.RetrieveCommandSetLicenseFile1OperationCompleted Is Nothing) Then
                Me.RetrieveCommandSetLicenseFile1OperationCompleted = AddressOf Me.OnRetrieveCommandSetLicenseFile1OperationCompleted
            End If
            Me.InvokeAsync("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate}, Me.RetrieveCommandSetLicenseFile1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the posted InvokeCompletedEventArgs into the six-argument overload's typed
        ''' arguments.
        ''' </summary>
        Private Sub OnRetrieveCommandSetLicenseFile1OperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveCommandSetLicenseFile1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveCommandSetLicenseFile1Completed(Me, New RetrieveCommandSetLicenseFile1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload taking two byte arrays. It has no WebMethodAttribute, so its message name is
        ''' the method name RetrieveVersionXmlFile, yet on the wire it uses action and element
        ''' RetrieveVersionXmlFile2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile2", RequestElementName:="RetrieveVersionXmlFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveVersionXmlFile( _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFile2Result", DataType:="base64Binary")> Byte()
            ' Sends ActivationData then uniqueKey, both base64-encoded by the serializer because
            ' of their parameter attributes.
            Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey})
            ' The reply element RetrieveVersionXmlFile2Result is decoded into bytes. Nothing here
            ' parses those bytes as XML.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveVersionXmlFileAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte)
            Me.RetrieveVersionXmlFileAsync(ActivationData, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses the plain name RetrieveVersionXmlFile for InvokeAsync, matching the blocking call
        ''' of the same overload.
        ''' </summary>
        Public Overloads Sub RetrieveVersionXmlFileAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveVersionXmlFileOperationCompleted Is Nothing) Then
                Me.RetrieveVersionXmlFileOperationCompleted = AddressOf Me.OnRetrieveVersionXmlFileOperationCompleted
            End If
            Me.InvokeAsync("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey}, Me.RetrieveVersionXmlFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RetrieveVersionXmlFileCompleted for the byte-array overload.
        ''' </summary>
        Private Sub OnRetrieveVersionXmlFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveVersionXmlFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveVersionXmlFileCompleted(Me, New RetrieveVersionXmlFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Credential-based overload. Its MessageName is RetrieveVersionXmlFile1, but its wire
        ''' names carry no suffix (RetrieveVersionXmlFile and RetrieveVersionXmlFileResponse), the
        ''' reverse of the byte-array overload above.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile", RequestElementName:="RetrieveVersionXmlFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFileResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="RetrieveVersionXmlFile1")>  _
        Public Function RetrieveVersionXmlFile( _
                    ByVal userName As String,  _
                    ByVal password As String,  _
                    ByVal activationKey As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFileResult", DataType:="base64Binary")> Byte()
            ' Argument order userName, password, activationKey, uniqueKey. Invoke must be given
            ' RetrieveVersionXmlFile1 to pick this overload's metadata.
            Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveVersionXmlFile1Async(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.RetrieveVersionXmlFile1Async(userName, password, activationKey, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the credential overload, with its own delegate field and its own event.
        ''' </summary>
        Public Overloads Sub RetrieveVersionXmlFile1Async(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveVersionXmlFile1OperationCompleted Is Nothing) Then
                Me.RetrieveVersionXmlFile1OperationCompleted = AddressOf Me.OnRetrieveVersionXmlFile1OperationCompleted
            End If
            Me.InvokeAsync("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey}, Me.RetrieveVersionXmlFile1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RetrieveVersionXmlFile1Completed when at least one handler is attached.
        ''' </summary>
        Private Sub OnRetrieveVersionXmlFile1OperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveVersionXmlFile1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveVersionXmlFile1Completed(Me, New RetrieveVersionXmlFile1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Timed license request with five inputs. activationKey sits between sku and uniqueKey, an
        ''' order unlike the command-set license calls.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveTimedLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveTimedLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The array follows the signature exactly. Its name needs no suffix because the method
            ' has no overloads.
            Dim results() As Object = Me.Invoke("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveTimedLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.RetrieveTimedLicenseFileAsync(userName, password, sku, activationKey, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the timed-license request. The bytes come back through
        ''' RetrieveTimedLicenseFileCompleted.
        ''' </summary>
        Public Overloads Sub RetrieveTimedLicenseFileAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveTimedLicenseFileOperationCompleted Is Nothing) Then
                Me.RetrieveTimedLicenseFileOperationCompleted = AddressOf Me.OnRetrieveTimedLicenseFileOperationCompleted
            End If
            Me.InvokeAsync("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey}, Me.RetrieveTimedLicenseFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for the timed-license call.
        ''' </summary>
        Private Sub OnRetrieveTimedLicenseFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveTimedLicenseFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveTimedLicenseFileCompleted(Me, New RetrieveTimedLicenseFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Byte-array activation overload. It keeps the default message name, which is the method
        ''' name, and uses action and element activateProductNonBEE_3 on the wire. Unlike its
        ''' siblings it returns raw bytes, not an ActivationResponse.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_3", RequestElementName:="activateProductNonBEE_3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function activateProductNonBEE(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_3Result", DataType:="base64Binary")> Byte()
            ' Invoke receives the unsuffixed method name because this overload declares no
            ' MessageName.
            Dim results() As Object = Me.Invoke("activateProductNonBEE", New Object() {ActivationData, uniqueKey})
            ' The result element activateProductNonBEE_3Result is base64-decoded into the returned
            ' array.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub activateProductNonBEEAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte)
            Me.activateProductNonBEEAsync(ActivationData, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the byte-array activation. Its event arguments are built from the same
        ''' Results array.
        ''' </summary>
        Public Overloads Sub activateProductNonBEEAsync(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.activateProductNonBEEOperationCompleted Is Nothing) Then
                Me.activateProductNonBEEOperationCompleted = AddressOf Me.OnactivateProductNonBEEOperationCompleted
            End If
            Me.InvokeAsync("activateProductNonBEE", New Object() {ActivationData, uniqueKey}, Me.activateProductNonBEEOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises activateProductNonBEECompleted for the byte-array form only.
        ''' </summary>
        Private Sub OnactivateProductNonBEEOperationCompleted(ByVal arg As Object)
            If (Not (Me.activateProductNonBEECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent activateProductNonBEECompleted(Me, New activateProductNonBEECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Credential activation without a sku. It travels under MessageName activateProductNonBEE1
        ''' with wire element activateProductNonBEE_2, and the reply is deserialized into an
        ''' ActivationResponse object instead of bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_2", RequestElementName:="activateProductNonBEE_2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBEE1")>  _
        Public Function activateProductNonBEE( _
                    ByVal userName As String,  _
                    ByVal userPass As String,  _
                    ByVal activationKey As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_2Result")> ActivationResponse
            ' Sends userName, userPass, activationKey, uniqueKey. The name activateProductNonBEE1
            ' selects this overload's serialization metadata.
            Dim results() As Object = Me.Invoke("activateProductNonBEE1", New Object() {userName, userPass, activationKey, uniqueKey})
            ' The first slot of results already holds an ActivationResponse built by
            ' XmlSerializer. The CType only narrows the static type.
            Return CType(results(0),ActivationResponse)
        End Function
        
        Public Overloads Sub activateProductNonBEE1Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte)
            Me.activateProductNonBEE1Async(userName, userPass, activationKey, uniqueKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking form of the four-argument activation.
        ''' </summary>
        Public Overloads Sub activateProductNonBEE1Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.activateProductNonBEE1OperationCompleted Is Nothing) Then
                Me.activateProductNonBEE1OperationCompleted = AddressOf Me.OnactivateProductNonBEE1OperationCompleted
            End If
            Me.InvokeAsync("activateProductNonBEE1", New Object() {userName, userPass, activationKey, uniqueKey}, Me.activateProductNonBEE1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Builds activateProductNonBEE1CompletedEventArgs from the base completion data.
        ''' </summary>
        Private Sub OnactivateProductNonBEE1OperationCompleted(ByVal arg As Object)
            If (Not (Me.activateProductNonBEE1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent activateProductNonBEE1Completed(Me, New activateProductNonBEE1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Activation with a trailing sku. Its MessageName is activateProductNonBEE2, yet its wire
        ''' element is plain activateProductNonBEE, so in this family the wire suffixes run opposite
        ''' to the message names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE", RequestElementName:="activateProductNonBEE", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEEResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBEE2")>  _
        Public Function activateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEEResult")> ActivationResponse
            ' Five arguments in signature order. sku comes last here, unlike most other calls in
            ' this class.
            Dim results() As Object = Me.Invoke("activateProductNonBEE2", New Object() {userName, userPass, activationKey, uniqueKey, sku})
            ' Returns the deserialized ActivationResponse, the same type as the four-argument
            ' overload.
            Return CType(results(0),ActivationResponse)
        End Function
        
        Public Overloads Sub activateProductNonBEE2Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.activateProductNonBEE2Async(userName, userPass, activationKey, uniqueKey, sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the five-argument activation, reported through
        ''' activateProductNonBEE2Completed.
        ''' </summary>
        Public Overloads Sub activateProductNonBEE2Async(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.activateProductNonBEE2OperationCompleted Is Nothing) Then
                Me.activateProductNonBEE2OperationCompleted = AddressOf Me.OnactivateProductNonBEE2OperationCompleted
            End If
            Me.InvokeAsync("activateProductNonBEE2", New Object() {userName, userPass, activationKey, uniqueKey, sku}, Me.activateProductNonBEE2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for the five-argument activation overload.
        ''' </summary>
        Private Sub OnactivateProductNonBEE2OperationCompleted(ByVal arg As Object)
            If (Not (Me.activateProductNonBEE2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent activateProductNonBEE2Completed(Me, New activateProductNonBEE2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Authorization check that answers with a Boolean. Its parameter order is username,
        ''' password, uniqueKey, sku, the same as isAuthorizedForContent2 below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Boolean
            ' Sends the four values in signature order under the unsuffixed operation name.
            Dim results() As Object = Me.Invoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku})
            ' A missing value converts to False through CType, which callers will read as not
            ' authorized.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isAuthorizedForContentAsync(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.isAuthorizedForContentAsync(username, password, uniqueKey, sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form. The Boolean comes back through isAuthorizedForContentCompleted.
        ''' </summary>
        Public Overloads Sub isAuthorizedForContentAsync(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.isAuthorizedForContentOperationCompleted Is Nothing) Then
                Me.isAuthorizedForContentOperationCompleted = AddressOf Me.OnisAuthorizedForContentOperationCompleted
            End If
            Me.InvokeAsync("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku}, Me.isAuthorizedForContentOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises isAuthorizedForContentCompleted for subscribers.
        ''' </summary>
        Private Sub OnisAuthorizedForContentOperationCompleted(ByVal arg As Object)
            If (Not (Me.isAuthorizedForContentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent isAuthorizedForContentCompleted(Me, New isAuthorizedForContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A separate operation, not an overload, with the same inputs as isAuthorizedForContent
        ''' but an Integer result. The meaning of each integer value is defined by the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent2(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Integer
            ' Its own name needs no MessageName, since the method name is already unique.
            Dim results() As Object = Me.Invoke("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku})
            ' CType of a missing value yields 0, so callers cannot tell an empty reply from a real
            ' 0 result here.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub isAuthorizedForContent2Async(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String)
            Me.isAuthorizedForContent2Async(username, password, uniqueKey, sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the integer-returning authorization check.
        ''' </summary>
        Public Overloads Sub isAuthorizedForContent2Async(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal userState As Object)
            If (Me.isAuthorizedForContent2OperationCompleted Is Nothing) Then
                Me.isAuthorizedForContent2OperationCompleted = AddressOf Me.OnisAuthorizedForContent2OperationCompleted
            End If
            Me.InvokeAsync("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku}, Me.isAuthorizedForContent2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler raising isAuthorizedForContent2Completed.
        ''' </summary>
        Private Sub OnisAuthorizedForContent2OperationCompleted(ByVal arg As Object)
            If (Not (Me.isAuthorizedForContent2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent isAuthorizedForContent2Completed(Me, New isAuthorizedForContent2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Account validation that takes userName, Password and ProductIdentifier and returns an
        ''' Integer status whose values are defined by the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/ValidateSelneroAccount", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidateSelneroAccount(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String) As Integer
            ' Arguments are sent in signature order. The operation name equals the method name.
            Dim results() As Object = Me.Invoke("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub ValidateSelneroAccountAsync(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String)
            Me.ValidateSelneroAccountAsync(userName, Password, ProductIdentifier, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of account validation, reported through its Completed event.
        ''' </summary>
        Public Overloads Sub ValidateSelneroAccountAsync(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String, ByVal userState As Object)
            If (Me.ValidateSelneroAccountOperationCompleted Is Nothing) Then
                Me.ValidateSelneroAccountOperationCompleted = AddressOf Me.OnValidateSelneroAccountOperationCompleted
            End If
            Me.InvokeAsync("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier}, Me.ValidateSelneroAccountOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises the account-validation completion event when subscribers exist.
        ''' </summary>
        Private Sub OnValidateSelneroAccountOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidateSelneroAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidateSelneroAccountCompleted(Me, New ValidateSelneroAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Hash overload taking sku and a Boolean md5 flag. It keeps its default message name
        ''' getCommandDatabaseHash, while its wire action and element are getCommandDatabaseHash3.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash3", RequestElementName:="getCommandDatabaseHash3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHash3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCommandDatabaseHash(ByVal sku As String, ByVal md5 As Boolean) As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHash3Result", DataType:="base64Binary")> Byte()
            ' The Boolean flag is serialized as an XML boolean next to sku. How the service uses
            ' it is not visible here.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash", New Object() {sku, md5})
            ' The hash comes back as base64-decoded bytes. It is neither compared nor checked
            ' here.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCommandDatabaseHashAsync(ByVal sku As String, ByVal md5 As Boolean)
            Me.getCommandDatabaseHashAsync(sku, md5, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the two-argument hash overload, using its own delegate field.
        ''' </summary>
        Public Overloads Sub getCommandDatabaseHashAsync(ByVal sku As String, ByVal md5 As Boolean, ByVal userState As Object)
            If (Me.getCommandDatabaseHashOperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHashOperationCompleted = AddressOf Me.OngetCommandDatabaseHashOperationCompleted
            End If
            Me.InvokeAsync("getCommandDatabaseHash", New Object() {sku, md5}, Me.getCommandDatabaseHashOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises getCommandDatabaseHashCompleted for the sku-and-flag overload.
        ''' </summary>
        Private Sub OngetCommandDatabaseHashOperationCompleted(ByVal arg As Object)
            If (Not (Me.getCommandDatabaseHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCommandDatabaseHashCompleted(Me, New getCommandDatabaseHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless hash overload. Its MessageName is getCommandDatabaseHash1, while its wire
        ''' element is the unsuffixed getCommandDatabaseHash, so the name used for Invoke and the
        ''' name on the wire differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash", RequestElementName:="getCommandDatabaseHash", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHashResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash1")>  _
        Public Function getCommandDatabaseHash() As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHashResult", DataType:="base64Binary")> Byte()
            ' Empty argument array, sent under the message name getCommandDatabaseHash1.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash1", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCommandDatabaseHash1Async()
            Me.getCommandDatabaseHash1Async(Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the parameterless hash request.
        ''' </summary>
        Public Overloads Sub getCommandDatabaseHash1Async(ByVal userState As Object)
            If (Me.getCommandDatabaseHash1OperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHash1OperationCompleted = AddressOf Me.OngetCommandDatabaseHash1OperationCompleted
            End If
            Me.InvokeAsync("getCommandDatabaseHash1", New Object(-1) {}, Me.getCommandDatabaseHash1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for the parameterless hash overload.
        ''' </summary>
        Private Sub OngetCommandDatabaseHash1OperationCompleted(ByVal arg As Object)
            If (Not (Me.getCommandDatabaseHash1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCommandDatabaseHash1Completed(Me, New getCommandDatabaseHash1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sku-only hash overload. Its MessageName and SOAP action both end in 2, and no request
        ''' element name is set, so the wrapper element takes its default.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash2"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCommandDatabaseHash(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' One-element array holding sku, under the message name getCommandDatabaseHash2.
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash2", New Object() {sku})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCommandDatabaseHash2Async(ByVal sku As String)
            Me.getCommandDatabaseHash2Async(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the sku-only hash request.
        ''' </summary>
        Public Overloads Sub getCommandDatabaseHash2Async(ByVal sku As String, ByVal userState As Object)
            If (Me.getCommandDatabaseHash2OperationCompleted Is Nothing) Then
                Me.getCommandDatabaseHash2OperationCompleted = AddressOf Me.OngetCommandDatabaseHash2OperationCompleted
            End If
            Me.InvokeAsync("getCommandDatabaseHash2", New Object() {sku}, Me.getCommandDatabaseHash2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises getCommandDatabaseHash2Completed for the sku-only hash overload.
        ''' </summary>
        Private Sub OngetCommandDatabaseHash2OperationCompleted(ByVal arg As Object)
            If (Not (Me.getCommandDatabaseHash2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCommandDatabaseHash2Completed(Me, New getCommandDatabaseHash2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless version query returning a String. Its message name is the method name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAssemblyVersion() As String
            ' No arguments are sent. The empty array must still be passed, because Invoke expects
            ' one entry per parameter.
            Dim results() As Object = Me.Invoke("getAssemblyVersion", New Object(-1) {})
            ' The string from the reply is returned as is. A missing element gives Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getAssemblyVersionAsync()
            Me.getAssemblyVersionAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the parameterless version query.
        ''' </summary>
        Public Overloads Sub getAssemblyVersionAsync(ByVal userState As Object)
            If (Me.getAssemblyVersionOperationCompleted Is Nothing) Then
                Me.getAssemblyVersionOperationCompleted = AddressOf Me.OngetAssemblyVersionOperationCompleted
            End If
            Me.InvokeAsync("getAssemblyVersion", New Object(-1) {}, Me.getAssemblyVersionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises getAssemblyVersionCompleted for the parameterless form.
        ''' </summary>
        Private Sub OngetAssemblyVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.getAssemblyVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getAssemblyVersionCompleted(Me, New getAssemblyVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sku-based version query. Its MessageName is getAssemblyVersion1 while its wire names end
        ''' in 2, so the suffixes are shifted by one as in the license-server overloads.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="getAssemblyVersion1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion2", RequestElementName:="getAssemblyVersion2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getAssemblyVersion2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAssemblyVersion( _
                    ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("getAssemblyVersion2Result")> String
            ' Invoke needs getAssemblyVersion1 here to tell this overload apart from the
            ' parameterless one.
            Dim results() As Object = Me.Invoke("getAssemblyVersion1", New Object() {sku})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getAssemblyVersion1Async(ByVal sku As String)
            Me.getAssemblyVersion1Async(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the sku-based version query.
        ''' </summary>
        Public Overloads Sub getAssemblyVersion1Async(ByVal sku As String, ByVal userState As Object)
            If (Me.getAssemblyVersion1OperationCompleted Is Nothing) Then
                Me.getAssemblyVersion1OperationCompleted = AddressOf Me.OngetAssemblyVersion1OperationCompleted
            End If
            Me.InvokeAsync("getAssemblyVersion1", New Object() {sku}, Me.getAssemblyVersion1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for the sku-based version query.
        ''' </summary>
        Private Sub OngetAssemblyVersion1OperationCompleted(ByVal arg As Object)
            If (Not (Me.getAssemblyVersion1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getAssemblyVersion1Completed(Me, New getAssemblyVersion1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Purchase check returning an Integer. productID comes first, before userName and
        ''' password, unlike the credential-first order of most calls here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/customerPurchasedProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function customerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String) As Integer
            ' Keeps the productID, userName, password order of the signature when building the
            ' array.
            Dim results() As Object = Me.Invoke("customerPurchasedProduct", New Object() {productID, userName, password})
            ' A missing value becomes 0 through CType. The meaning of each integer is defined by
            ' the service.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub customerPurchasedProductAsync(ByVal productID As String, ByVal userName As String, ByVal password As String)
            Me.customerPurchasedProductAsync(productID, userName, password, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the purchase check.
        ''' </summary>
        Public Overloads Sub customerPurchasedProductAsync(ByVal productID As String, ByVal userName As String, ByVal password As String, ByVal userState As Object)
            If (Me.customerPurchasedProductOperationCompleted Is Nothing) Then
                Me.customerPurchasedProductOperationCompleted = AddressOf Me.OncustomerPurchasedProductOperationCompleted
            End If
            Me.InvokeAsync("customerPurchasedProduct", New Object() {productID, userName, password}, Me.customerPurchasedProductOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises customerPurchasedProductCompleted when handlers are attached.
        ''' </summary>
        Private Sub OncustomerPurchasedProductOperationCompleted(ByVal arg As Object)
            If (Not (Me.customerPurchasedProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent customerPurchasedProductCompleted(Me, New customerPurchasedProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Product validity check taking a version string and a sku and returning a Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/IsValidNetsimProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsValidNetsimProduct(ByVal version As String, ByVal sku As String) As Boolean
            ' Sends version before sku, in signature order.
            Dim results() As Object = Me.Invoke("IsValidNetsimProduct", New Object() {version, sku})
            ' A missing value converts to False through CType.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsValidNetsimProductAsync(ByVal version As String, ByVal sku As String)
            Me.IsValidNetsimProductAsync(version, sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async form of the product validity check.
        ''' </summary>
        Public Overloads Sub IsValidNetsimProductAsync(ByVal version As String, ByVal sku As String, ByVal userState As Object)
            If (Me.IsValidNetsimProductOperationCompleted Is Nothing) Then
                Me.IsValidNetsimProductOperationCompleted = AddressOf Me.OnIsValidNetsimProductOperationCompleted
            End If
            Me.InvokeAsync("IsValidNetsimProduct", New Object() {version, sku}, Me.IsValidNetsimProductOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for the product validity check.
        ''' </summary>
        Private Sub OnIsValidNetsimProductOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsValidNetsimProductCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsValidNetsimProductCompleted(Me, New IsValidNetsimProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Public entry point for cancellation that forwards to the base. It matches pending calls
        ''' by the userState object given when they started, so calls begun with Nothing as
        ''' userState cannot be singled out this way.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Returns False for Nothing before parsing, which happens during construction, when
            ' MyBase.Url has not been set yet.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri needs an absolute address. A relative or malformed string throws
            ' UriFormatException, which escapes to the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both conditions must hold. A localhost address on a port below 1024, or another host
            ' name on any port, counts as remote.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
