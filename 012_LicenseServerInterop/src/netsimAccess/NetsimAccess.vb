Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace netsimAccess

''' <summary>
''' Generated SOAP client proxy for the NetsimAccess service. Each operation comes as a blocking
''' call plus a Begin/End pair for asynchronous use. The binding name and namespace must match the
''' service's WSDL binding, or the SOAP request is built against the wrong contract.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NetsimAccessSoap", [Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimAccess")>  _
Public Class NetsimAccess
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Every instance starts with the address below. Assign Url after construction to target a
    ''' different endpoint.
    ''' </summary>
    Public Sub New()
        ' Calling the base constructor first prepares the shared SoapHttpClientProtocol state,
        ' such as cookies, credentials and timeout, before the address is assigned. Every Invoke
        ' and BeginInvoke call below depends on that state.
        MyBase.New
        ' Invoke and BeginInvoke read Url each time they send. Changing it between calls sends
        ' later requests elsewhere without building a new proxy, but a call already in flight
        ' keeps the address it started with.
        Me.Url = "https://services.selnero.com/test/netsimaccess.asmx"
    End Sub
    
    ''' <summary>
    ''' With literal, wrapped style the call is sent as one element named after the operation. The
    ''' arguments become child elements, named after the VB parameters and in declaration order. The
    ''' return value is read from the response element's first child.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function retrieveLicenseServerCommandSet() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' New Object(-1) {} is a zero-length array, because -1 is the upper bound. The operation
        ' has no parameters, and passing Nothing instead would not give an empty argument list.
        Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet", New Object(-1) {})
        ' A wrapped response carries a single return value, so it is always at index 0.
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' The callback runs when the response arrives, and asyncState is handed back unchanged through
    ''' IAsyncResult.AsyncState.
    ''' </summary>
    Public Function BeginretrieveLicenseServerCommandSet(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' BeginInvoke returns straight away, before any response arrives, and the request goes out
        ' on a background operation. The bytes, or any fault, are available only through
        ' EndretrieveLicenseServerCommandSet with the IAsyncResult returned here.
        Return Me.BeginInvoke("retrieveLicenseServerCommandSet", New Object(-1) {}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' EndInvoke blocks until the call completes. It rethrows any SOAP fault or transport error
    ''' raised during the asynchronous call. It must receive the IAsyncResult returned by the
    ''' matching Begin method.
    ''' </summary>
    Public Function EndretrieveLicenseServerCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' EndInvoke yields the same Object array that Invoke yields for the blocking call, so the
        ' indexing and cast below match retrieveLicenseServerCommandSet.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' The deserializer has already turned the base64 text into bytes. For example, eight
        ' characters ending in a single '=' pad become five bytes: six bytes for two full groups,
        ' less one for the pad.
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' Overloads share one VB name, so MessageName tells the overloads apart inside the proxy. The
    ''' name on the wire comes from RequestElementName and the SOAPAction instead. This overload
    ''' sends retrieveLicenseServerCommandSet2 but is registered as
    ''' retrieveLicenseServerCommandSet1.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet2", RequestElementName:="retrieveLicenseServerCommandSet2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="retrieveLicenseServerCommandSet2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="retrieveLicenseServerCommandSet1")>  _
    Public Function retrieveLicenseServerCommandSet(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("retrieveLicenseServerCommandSet2Result", DataType:="base64Binary")> Byte()
        ' The string given to Invoke must be the MessageName ("...1"), not the request element
        ' name ("...2"). A mismatch makes Invoke fail to find the method, or pick a different
        ' overload.
        Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet1", New Object() {sku})
        ' The value comes from the retrieveLicenseServerCommandSet2Result element named on the
        ' return attribute, not from the plain retrieveLicenseServerCommandSetResult that the
        ' parameterless overload reads.
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' The Begin/End suffix follows the MessageName, so that the asynchronous path uses the same
    ''' registered operation as the blocking overload.
    ''' </summary>
    Public Function BeginretrieveLicenseServerCommandSet1(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The asynchronous path uses the same "...1" key as the blocking overload, so both send
        ' the retrieveLicenseServerCommandSet2 element with one sku child.
        Return Me.BeginInvoke("retrieveLicenseServerCommandSet1", New Object() {sku}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Pair this only with BeginretrieveLicenseServerCommandSet1. The registered operation, and so
    ''' the shape of the response that is read, travels inside the IAsyncResult.
    ''' </summary>
    Public Function EndretrieveLicenseServerCommandSet1(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' EndInvoke deserializes using the operation recorded by
        ' BeginretrieveLicenseServerCommandSet1, so the result element is again
        ' retrieveLicenseServerCommandSet2Result.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' Here the names shift by one: MessageName "...2" maps to the wire element
    ''' retrieveLicenseServerCommandSet3. Keep the Invoke string, the MessageName and the Begin/End
    ''' suffix in step when editing.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet3", RequestElementName:="retrieveLicenseServerCommandSet3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="retrieveLicenseServerCommandSet3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="retrieveLicenseServerCommandSet2")>  _
    Public Function retrieveLicenseServerCommandSet(ByVal sku As String, ByVal corpCode As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("retrieveLicenseServerCommandSet3Result", DataType:="base64Binary")> Byte()
        ' The array order sku, corpCode, uniqueKey becomes three child elements in that order
        ' under retrieveLicenseServerCommandSet3. uniqueKey is written as base64: a 16-byte key
        ' takes 24 characters, because each 3 bytes need 4 characters and the final single byte is
        ' padded out to a full group.
        Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet2", New Object() {sku, corpCode, uniqueKey})
        ' The bytes come from retrieveLicenseServerCommandSet3Result inside
        ' retrieveLicenseServerCommandSet3Response, as the return and method attributes state.
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' The three data arguments come first and in the same order as the blocking overload, followed
    ''' by the callback and the caller's state object.
    ''' </summary>
    Public Function BeginretrieveLicenseServerCommandSet2(ByVal sku As String, ByVal corpCode As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The "...2" key selects the same registered operation as the blocking call, so this
        ' request also goes out as the retrieveLicenseServerCommandSet3 element.
        Return Me.BeginInvoke("retrieveLicenseServerCommandSet2", New Object() {sku, corpCode, uniqueKey}, callback, asyncState)
    End Function
    
    Public Function EndretrieveLicenseServerCommandSet2(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' The deserialization rules come from the operation stored in the IAsyncResult, so the
        ' response must be retrieveLicenseServerCommandSet3Response.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' This attribute sets neither RequestElementName nor MessageName. The request element, the
    ''' retrieveDemoCommandSetResponse element, the retrieveDemoCommandSetResult element and the
    ''' Invoke key therefore all come from the plain method name.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveDemoCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function retrieveDemoCommandSet(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' The single sku string becomes the only child element of retrieveDemoCommandSet. Because
        ' it is the one argument, the array holds exactly one entry.
        Dim results() As Object = Me.Invoke("retrieveDemoCommandSet", New Object() {sku})
        ' The value is read from retrieveDemoCommandSetResult, the default result element name
        ' formed from the method name plus "Result".
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginretrieveDemoCommandSet(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The key and argument array are the same as in the blocking call, so the same SOAPAction
        ' and body are sent.
        Return Me.BeginInvoke("retrieveDemoCommandSet", New Object() {sku}, callback, asyncState)
    End Function
    
    Public Function EndretrieveDemoCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' EndInvoke also completes the underlying web request, so call it once for each Begin call
        ' even when the result is not needed.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' The parameters run userName, password, uniqueKey, sku, and the serializer keeps this order
    ''' for the child elements. Reordering the VB parameters changes the order on the wire.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function retrieveCommandSet(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' Credentials are sent as plain string elements in the SOAP body, alongside the uniqueKey
        ' bytes.
        Dim results() As Object = Me.Invoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku})
        ' The return element is retrieveCommandSetResult by default, decoded from base64 before
        ' the cast.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginretrieveCommandSet(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The array repeats the blocking order, with uniqueKey before sku. A caller building this
        ' call by hand must not swap the two strings and the byte array.
        Return Me.BeginInvoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku}, callback, asyncState)
    End Function
    
    Public Function EndretrieveCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' Fault details raised by the asynchronous call come out of this EndInvoke call, not out
        ' of the Begin method.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' The result is an XML boolean, deserialized straight to Boolean.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/UpdateLastUsedTime", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function UpdateLastUsedTime(ByVal username As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As Boolean
        ' Here sku comes before uniqueKey, the reverse of retrieveCommandSet. The first element is
        ' also spelled username in lower case. XML element names are case-sensitive, so both the
        ' order and the spelling go on the wire exactly as declared.
        Dim results() As Object = Me.Invoke("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey})
        ' The response text is an xs:boolean, so "true" or "1" becomes True and "false" or "0"
        ' becomes False. CType then unboxes the stored Boolean.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginUpdateLastUsedTime(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The argument order matches the blocking call: username, password, sku, uniqueKey.
        Return Me.BeginInvoke("UpdateLastUsedTime", New Object() {username, password, sku, uniqueKey}, callback, asyncState)
    End Function
    
    Public Function EndUpdateLastUsedTime(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' EndInvoke yields the boxed Boolean that the blocking path would have returned, in slot
        ' 0.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' commandSetDateTimeCreated is sent as a string exactly as given. No date formatting happens
    ''' in this proxy.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' Five child elements are written: three strings, the base64 uniqueKey, then
        ' commandSetDateTimeCreated last. The registered key and the wire element are both
        ' RetrieveCommandSetLicenseFile.
        Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated})
        ' This overload reads RetrieveCommandSetLicenseFileResult, while the six-argument overload
        ' reads RetrieveCommandSetLicenseFile2Result.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginRetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The plain key keeps this asynchronous call on the five-argument operation. The "...1"
        ' key would route to the six-argument one.
        Return Me.BeginInvoke("RetrieveCommandSetLicenseFile", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated}, callback, asyncState)
    End Function
    
    Public Function EndRetrieveCommandSetLicenseFile(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' EndInvoke applies the deserializer of the operation stored in the IAsyncResult, so this
        ' reads RetrieveCommandSetLicenseFileResult.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' This overload is registered as RetrieveCommandSetLicenseFile1 and sends
    ''' RetrieveCommandSetLicenseFile2. It differs from the previous overload only by the trailing
    ''' expirationDate string.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveCommandSetLicenseFile2", RequestElementName:="RetrieveCommandSetLicenseFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveCommandSetLicenseFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="RetrieveCommandSetLicenseFile1")>  _
    Public Function RetrieveCommandSetLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveCommandSetLicenseFile2Result", DataType:="base64Binary")> Byte()
        ' The "...1" key selects this overload's registration, and the body goes out as
        ' RetrieveCommandSetLicenseFile2 with six children, ending in expirationDate. Both date
        ' values are plain strings, so whatever text the caller supplies is sent exactly as given.
        Dim results() As Object = Me.Invoke("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate})
        ' The bytes come from RetrieveCommandSetLicenseFile2Result, decoded from base64 before
        ' this cast.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginRetrieveCommandSetLicenseFile1(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal commandSetDateTimeCreated As String, ByVal expirationDate As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same six-value order as the blocking overload, with expirationDate as the last data
        ' argument before the callback.
        Return Me.BeginInvoke("RetrieveCommandSetLicenseFile1", New Object() {userName, password, sku, uniqueKey, commandSetDateTimeCreated, expirationDate}, callback, asyncState)
    End Function
    
    Public Function EndRetrieveCommandSetLicenseFile1(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' This completes the RetrieveCommandSetLicenseFile2 request started by
        ' BeginRetrieveCommandSetLicenseFile1.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' This overload has no MessageName, so it is registered under the plain method name. On the
    ''' wire it sends RetrieveVersionXmlFile2, and it expects the result in
    ''' RetrieveVersionXmlFile2Result.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile2", RequestElementName:="RetrieveVersionXmlFile2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFile2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function RetrieveVersionXmlFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFile2Result", DataType:="base64Binary")> Byte()
        ' The plain method name is the registered name for this overload, even though the request
        ' element is RetrieveVersionXmlFile2.
        Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey})
        ' The bytes come from RetrieveVersionXmlFile2Result in RetrieveVersionXmlFile2Response, as
        ' the attributes state.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginRetrieveVersionXmlFile(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The async key is also the plain name and has no suffix, unlike other Begin methods. So
        ' BeginRetrieveVersionXmlFile pairs with the two-byte-array overload, not the credential
        ' one.
        Return Me.BeginInvoke("RetrieveVersionXmlFile", New Object() {ActivationData, uniqueKey}, callback, asyncState)
    End Function
    
    Public Function EndRetrieveVersionXmlFile(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' The operation stored in the IAsyncResult is the plain-key one, so this reads
        ' RetrieveVersionXmlFile2Result.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' This overload is registered as RetrieveVersionXmlFile1, but it sends the unsuffixed
    ''' RetrieveVersionXmlFile element. So the suffix on the wire is the reverse of the suffix used
    ''' in code.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveVersionXmlFile", RequestElementName:="RetrieveVersionXmlFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="RetrieveVersionXmlFileResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="RetrieveVersionXmlFile1")>  _
    Public Function RetrieveVersionXmlFile(ByVal userName As String, ByVal password As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("RetrieveVersionXmlFileResult", DataType:="base64Binary")> Byte()
        ' The "...1" key routes to this credential overload, and the request body is the
        ' unsuffixed RetrieveVersionXmlFile element with four children: userName, password,
        ' activationKey, uniqueKey.
        Dim results() As Object = Me.Invoke("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey})
        ' The value comes from RetrieveVersionXmlFileResult, the unsuffixed result element this
        ' overload declares.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginRetrieveVersionXmlFile1(ByVal userName As String, ByVal password As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The key is suffixed "1" while the wire element has no suffix. Keep this string equal to
        ' the MessageName, not to the element name.
        Return Me.BeginInvoke("RetrieveVersionXmlFile1", New Object() {userName, password, activationKey, uniqueKey}, callback, asyncState)
    End Function
    
    Public Function EndRetrieveVersionXmlFile1(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' Only an IAsyncResult from BeginRetrieveVersionXmlFile1 carries the
        ' RetrieveVersionXmlFile response shape expected here.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' activationKey sits between sku and uniqueKey. Invoke sends the values in the order given in
    ''' the array below.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/RetrieveTimedLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function RetrieveTimedLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' Five children in the order userName, password, sku, activationKey, uniqueKey. Swapping
        ' sku and activationKey would still compile because both are strings, yet the server would
        ' receive each value under the other's element name.
        Dim results() As Object = Me.Invoke("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey})
        ' The value is read from the default RetrieveTimedLicenseFileResult element.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginRetrieveTimedLicenseFile(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The argument array must keep the blocking order, since nothing here checks which string
        ' is which.
        Return Me.BeginInvoke("RetrieveTimedLicenseFile", New Object() {userName, password, sku, activationKey, uniqueKey}, callback, asyncState)
    End Function
    
    Public Function EndRetrieveTimedLicenseFile(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' EndInvoke completes the RetrieveTimedLicenseFile request and yields its single decoded
        ' byte array.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' This is the byte-array overload. It is registered as activateProductNonBEE but sends
    ''' activateProductNonBEE_3 and reads activateProductNonBEE_3Result.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_3", RequestElementName:="activateProductNonBEE_3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function activateProductNonBEE(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ActivationData() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_3Result", DataType:="base64Binary")> Byte()
        ' The registered key is the plain method name, but the body is the activateProductNonBEE_3
        ' element with two base64 children, ActivationData then uniqueKey.
        Dim results() As Object = Me.Invoke("activateProductNonBEE", New Object() {ActivationData, uniqueKey})
        ' Bytes come from activateProductNonBEE_3Result, decoded from base64 by the serializer.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BeginactivateProductNonBEE(ByVal ActivationData() As Byte, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The plain key routes asynchronous calls to this byte-array overload, and so to
        ' activateProductNonBEE_3 on the wire.
        Return Me.BeginInvoke("activateProductNonBEE", New Object() {ActivationData, uniqueKey}, callback, asyncState)
    End Function
    
    Public Function EndactivateProductNonBEE(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' The response read here is activateProductNonBEE_3Response, as stored with the
        ' asynchronous call.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' This overload returns a deserialized ActivationResponse object rather than raw bytes. Its
    ''' password parameter is named userPass. With wrapped literal style, parameter names become
    ''' child element names, so renaming a parameter changes the XML that is sent.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE_2", RequestElementName:="activateProductNonBEE_2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEE_2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBEE1")>  _
    Public Function activateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEE_2Result")> ActivationResponse
        ' The "...1" key routes to this overload, which sends activateProductNonBEE_2 with
        ' userName, userPass, activationKey and uniqueKey in that order.
        Dim results() As Object = Me.Invoke("activateProductNonBEE1", New Object() {userName, userPass, activationKey, uniqueKey})
        ' XmlSerializer has already built an ActivationResponse from the children of
        ' activateProductNonBEE_2Result. CType only changes the static type from Object and does
        ' not copy or check fields.
        Return CType(results(0),ActivationResponse)
    End Function
    
    Public Function BeginactivateProductNonBEE1(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The argument order matches the blocking overload. The element for the second value is
        ' userPass, unlike password in most other operations.
        Return Me.BeginInvoke("activateProductNonBEE1", New Object() {userName, userPass, activationKey, uniqueKey}, callback, asyncState)
    End Function
    
    Public Function EndactivateProductNonBEE1(ByVal asyncResult As System.IAsyncResult) As ActivationResponse
        ' The returned slot holds the ActivationResponse object built by XmlSerializer, not raw
        ' bytes, so the cast below targets that type.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),ActivationResponse)
    End Function
    
    ''' <summary>
    ''' This overload is registered as activateProductNonBEE2 and sends the unsuffixed
    ''' activateProductNonBEE element. It adds sku as the last child element, after uniqueKey.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE", RequestElementName:="activateProductNonBEE", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="activateProductNonBEEResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="activateProductNonBEE2")>  _
    Public Function activateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("activateProductNonBEEResult")> ActivationResponse
        ' The "...2" key selects this five-argument overload, and the body is the plain
        ' activateProductNonBEE element with sku as its fifth child.
        Dim results() As Object = Me.Invoke("activateProductNonBEE2", New Object() {userName, userPass, activationKey, uniqueKey, sku})
        ' The object is built from activateProductNonBEEResult, the unsuffixed result element.
        Return CType(results(0),ActivationResponse)
    End Function
    
    Public Function BeginactivateProductNonBEE2(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The three activateProductNonBEE overloads use the keys plain, "1" and "2". Each Begin
        ' method must keep the key of its own blocking overload.
        Return Me.BeginInvoke("activateProductNonBEE2", New Object() {userName, userPass, activationKey, uniqueKey, sku}, callback, asyncState)
    End Function
    
    Public Function EndactivateProductNonBEE2(ByVal asyncResult As System.IAsyncResult) As ActivationResponse
        ' Completes the unsuffixed activateProductNonBEE request and yields its
        ' ActivationResponse.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),ActivationResponse)
    End Function
    
    ''' <summary>
    ''' This returns a Boolean, while isAuthorizedForContent2 returns an Integer for the same
    ''' inputs. The two are separate operations with separate SOAPActions.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function isAuthorizedForContent(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Boolean
        ' Four children in the order username, password, uniqueKey, sku, with a lower-case
        ' username element.
        Dim results() As Object = Me.Invoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku})
        ' The xs:boolean result is unboxed to Boolean. Its meaning comes from the service, not
        ' from this proxy.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginisAuthorizedForContent(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same argument order and key as the blocking call, so the same isAuthorizedForContent
        ' body is sent.
        Return Me.BeginInvoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku}, callback, asyncState)
    End Function
    
    Public Function EndisAuthorizedForContent(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Yields the boxed Boolean for the asynchronous isAuthorizedForContent call.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' The Integer result is passed through untouched. This proxy gives its values no meaning.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function isAuthorizedForContent2(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Integer
        ' The arguments are the same as for isAuthorizedForContent, but the key and SOAPAction
        ' carry the "2", so this is a separate operation rather than an overload.
        Dim results() As Object = Me.Invoke("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku})
        ' The response holds an xs:int, which CType unboxes to Integer. No values are mapped to
        ' named outcomes here.
        Return CType(results(0),Integer)
    End Function
    
    Public Function BeginisAuthorizedForContent2(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The "2" here is part of the method name, not a MessageName suffix.
        Return Me.BeginInvoke("isAuthorizedForContent2", New Object() {username, password, uniqueKey, sku}, callback, asyncState)
    End Function
    
    Public Function EndisAuthorizedForContent2(ByVal asyncResult As System.IAsyncResult) As Integer
        ' Yields the boxed Integer from isAuthorizedForContent2Result.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
    
    ''' <summary>
    ''' ProductIdentifier is capitalised differently from the other parameters. Because parameter
    ''' names become element names, the capitalisation must stay as it is.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/ValidateSelneroAccount", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function ValidateSelneroAccount(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String) As Integer
        ' Three child elements, in the order userName, Password, ProductIdentifier, each spelled
        ' with the capitalisation of its VB parameter.
        Dim results() As Object = Me.Invoke("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier})
        ' Unboxes the xs:int result. Every non-fault response yields some Integer, and nothing
        ' here interprets it.
        Return CType(results(0),Integer)
    End Function
    
    Public Function BeginValidateSelneroAccount(ByVal userName As String, ByVal Password As String, ByVal ProductIdentifier As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same three strings in the same order as the blocking call.
        Return Me.BeginInvoke("ValidateSelneroAccount", New Object() {userName, Password, ProductIdentifier}, callback, asyncState)
    End Function
    
    Public Function EndValidateSelneroAccount(ByVal asyncResult As System.IAsyncResult) As Integer
        ' EndInvoke surfaces any fault from the asynchronous call before this cast runs.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
    
    ''' <summary>
    ''' This overload is registered as getCommandDatabaseHash and sends getCommandDatabaseHash3. The
    ''' md5 Boolean travels as an XML boolean element next to sku.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash3", RequestElementName:="getCommandDatabaseHash3", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHash3Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function getCommandDatabaseHash(ByVal sku As String, ByVal md5 As Boolean) As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHash3Result", DataType:="base64Binary")> Byte()
        ' This overload has no MessageName, so its key is the plain method name. The boxed md5
        ' Boolean is written as the text "true" or "false" after the sku element.
        Dim results() As Object = Me.Invoke("getCommandDatabaseHash", New Object() {sku, md5})
        ' Bytes come from getCommandDatabaseHash3Result, as named on the return attribute.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BegingetCommandDatabaseHash(ByVal sku As String, ByVal md5 As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The plain key routes asynchronous calls to this two-argument overload, which sends the
        ' getCommandDatabaseHash3 element.
        Return Me.BeginInvoke("getCommandDatabaseHash", New Object() {sku, md5}, callback, asyncState)
    End Function
    
    Public Function EndgetCommandDatabaseHash(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' Completes the getCommandDatabaseHash3 request and yields its decoded bytes.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' The parameterless overload is registered as getCommandDatabaseHash1 and sends the unsuffixed
    ''' getCommandDatabaseHash element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash", RequestElementName:="getCommandDatabaseHash", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getCommandDatabaseHashResponse", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash1")>  _
    Public Function getCommandDatabaseHash() As <System.Xml.Serialization.XmlElementAttribute("getCommandDatabaseHashResult", DataType:="base64Binary")> Byte()
        ' The empty array matches the lack of parameters. The "...1" key keeps this overload apart
        ' from the plain-key sku-and-md5 overload, although it sends the unsuffixed
        ' getCommandDatabaseHash element.
        Dim results() As Object = Me.Invoke("getCommandDatabaseHash1", New Object(-1) {})
        ' The value comes from getCommandDatabaseHashResult, the unsuffixed result element.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BegingetCommandDatabaseHash1(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same empty argument array and "...1" key as the blocking parameterless overload.
        Return Me.BeginInvoke("getCommandDatabaseHash1", New Object(-1) {}, callback, asyncState)
    End Function
    
    Public Function EndgetCommandDatabaseHash1(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' This reads getCommandDatabaseHashResponse, as recorded with the asynchronous call.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' In this overload the MessageName, the request element and the Invoke string are all
    ''' getCommandDatabaseHash2.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="getCommandDatabaseHash2")>  _
    Public Function getCommandDatabaseHash(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' One sku child under getCommandDatabaseHash2. The three getCommandDatabaseHash overloads
        ' use the distinct keys plain, "1" and "2", and each key must stay unique for Invoke to
        ' find the right one.
        Dim results() As Object = Me.Invoke("getCommandDatabaseHash2", New Object() {sku})
        ' With no name on the return attribute, the result element defaults to
        ' getCommandDatabaseHash2Result.
        Return CType(results(0),Byte())
    End Function
    
    Public Function BegingetCommandDatabaseHash2(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The "2" key keeps the asynchronous call on the sku-only overload.
        Return Me.BeginInvoke("getCommandDatabaseHash2", New Object() {sku}, callback, asyncState)
    End Function
    
    Public Function EndgetCommandDatabaseHash2(ByVal asyncResult As System.IAsyncResult) As Byte()
        ' Completes the getCommandDatabaseHash2 request.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Byte())
    End Function
    
    ''' <summary>
    ''' Returns the string from the response with no parsing.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function getAssemblyVersion() As String
        ' No arguments are sent, and the plain key selects this parameterless overload rather than
        ' the sku overload registered as getAssemblyVersion1.
        Dim results() As Object = Me.Invoke("getAssemblyVersion", New Object(-1) {})
        ' The xs:string result is cast to String as is.
        Return CType(results(0),String)
    End Function
    
    Public Function BegingetAssemblyVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Uses the plain key with an empty argument array, as in the blocking parameterless call.
        Return Me.BeginInvoke("getAssemblyVersion", New Object(-1) {}, callback, asyncState)
    End Function
    
    Public Function EndgetAssemblyVersion(ByVal asyncResult As System.IAsyncResult) As String
        ' Yields the string read from getAssemblyVersionResult.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' This overload is registered as getAssemblyVersion1 but sends getAssemblyVersion2 and reads
    ''' getAssemblyVersion2Result.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion2", RequestElementName:="getAssemblyVersion2", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseElementName:="getAssemblyVersion2Response", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.WebMethodAttribute(MessageName:="getAssemblyVersion1")>  _
    Public Function getAssemblyVersion(ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute("getAssemblyVersion2Result")> String
        ' The "...1" key routes to the sku overload, whose request element is getAssemblyVersion2
        ' with one sku child.
        Dim results() As Object = Me.Invoke("getAssemblyVersion1", New Object() {sku})
        ' The string comes from getAssemblyVersion2Result, as named on the return attribute.
        Return CType(results(0),String)
    End Function
    
    Public Function BegingetAssemblyVersion1(ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The asynchronous key matches the MessageName, so the getAssemblyVersion2 element is sent
        ' here as well.
        Return Me.BeginInvoke("getAssemblyVersion1", New Object() {sku}, callback, asyncState)
    End Function
    
    Public Function EndgetAssemblyVersion1(ByVal asyncResult As System.IAsyncResult) As String
        ' Completes the getAssemblyVersion2 request and yields its string.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' productID comes first here, ahead of the credentials, unlike most other operations. The
    ''' order must match the service's schema.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/customerPurchasedProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function customerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String) As Integer
        ' The three strings are written as productID, userName, password, in the order of the
        ' array.
        Dim results() As Object = Me.Invoke("customerPurchasedProduct", New Object() {productID, userName, password})
        ' Unboxes the xs:int result without mapping it to any outcome.
        Return CType(results(0),Integer)
    End Function
    
    Public Function BegincustomerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The argument order must match the blocking call, with productID first.
        Return Me.BeginInvoke("customerPurchasedProduct", New Object() {productID, userName, password}, callback, asyncState)
    End Function
    
    Public Function EndcustomerPurchasedProduct(ByVal asyncResult As System.IAsyncResult) As Integer
        ' Yields the boxed Integer from customerPurchasedProductResult.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
    
    ''' <summary>
    ''' version is sent before sku, and both are sent as strings.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/IsValidNetsimProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function IsValidNetsimProduct(ByVal version As String, ByVal sku As String) As Boolean
        ' The two strings go out as the version element, then the sku element, under
        ' IsValidNetsimProduct.
        Dim results() As Object = Me.Invoke("IsValidNetsimProduct", New Object() {version, sku})
        ' The xs:boolean result is unboxed. "1" and "true" both give True.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginIsValidNetsimProduct(ByVal version As String, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The order is version then sku, as in the blocking call. Both are strings, so a swap
        ' would not be caught when compiling.
        Return Me.BeginInvoke("IsValidNetsimProduct", New Object() {version, sku}, callback, asyncState)
    End Function
    
    Public Function EndIsValidNetsimProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Yields the boxed Boolean from IsValidNetsimProductResult.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
End Class ' NetsimAccess

End Namespace
