' Client proxy for a remote access service. NetsimAccess turns method calls into document/literal
' SOAP requests over HTTP and turns the replies back into .NET values, with ActivationResponse as
' the one structured reply type. Each operation has a blocking call plus a Begin/End pair for the
' asynchronous pattern. Both forms pass the operation name and an ordered argument array to the
' inherited Invoke machinery and read the reply from slot 0 of the returned array. The constructor
' fixes the endpoint once, and that Url is the state every call on the instance shares.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace netsimAccessLocal
    
    ''' <summary>
    ''' The binding name and namespace here must match the service description, because together
    ''' with each method's action attribute they decide the XML names sent on the wire.
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NetsimAccessSoap", [Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimAccess")>  _
    Public Class NetsimAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The endpoint is chosen once per instance. Callers can still overwrite Url afterward, and
        ''' inherited settings such as timeout or credentials keep their defaults unless set.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Reads the endpoint from a fixed appSettings key in the application configuration; a
            ' missing key yields Nothing.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("LicenseServerInterop.netsimAccessLocal.NetsimAccess")
            ' Not binds more loosely than Is, so this tests "urlSetting is not Nothing". Only an
            ' absent key falls back; a key present with an empty value is used as is.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' This local address is used when the configuration has no entry for the key
                ' above.
                Me.Url = "http://localhost/standalonetestengineservices/netsimaccess.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The attribute sets the SOAPAction header and the request and response namespaces. With
        ''' Literal use and Wrapped style, the arguments travel as child elements of one element
        ''' named after the operation. Invoke finds this method's metadata by the name string it is
        ''' given, so renaming the method without changing that string breaks the call. The
        ''' Begin/End pair below relies on the same metadata.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveLicenseServerCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveLicenseServerCommandSet() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' New Object(-1) {} has upper bound -1, which means zero elements, because this
            ' operation takes no arguments.
            Dim results() As Object = Me.Invoke("retrieveLicenseServerCommandSet", New Object(-1) {})
            ' Invoke puts the return value at index 0. The base64 text in the reply has already
            ' been decoded to bytes by the serializer.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Sends the same request without blocking. The callback runs when the reply arrives, and
        ''' asyncState comes back through the returned IAsyncResult, which must be passed to the
        ''' matching End method.
        ''' </summary>
        Public Function BeginretrieveLicenseServerCommandSet(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("retrieveLicenseServerCommandSet", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke waits if the request is still running, and it rethrows any SOAP error or
        ''' transport failure here rather than in the Begin call.
        ''' </summary>
        Public Function EndretrieveLicenseServerCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/retrieveCommandSet", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveCommandSet(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Invoke pairs the array values with the declared parameters by position, so the order
            ' must stay userName, password, uniqueKey, sku.
            Dim results() As Object = Me.Invoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginretrieveCommandSet(ByVal userName As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("retrieveCommandSet", New Object() {userName, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        Public Function EndretrieveCommandSet(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The serializer builds an ActivationResponse from the response element, using the
        ''' namespace declared on that class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/activateProductNonBEE", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function activateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As ActivationResponse
            Dim results() As Object = Me.Invoke("activateProductNonBEE", New Object() {userName, userPass, activationKey, uniqueKey, sku})
            Return CType(results(0),ActivationResponse)
        End Function
        
        Public Function BeginactivateProductNonBEE(ByVal userName As String, ByVal userPass As String, ByVal activationKey As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("activateProductNonBEE", New Object() {userName, userPass, activationKey, uniqueKey, sku}, callback, asyncState)
        End Function
        
        Public Function EndactivateProductNonBEE(ByVal asyncResult As System.IAsyncResult) As ActivationResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),ActivationResponse)
        End Function
        
        ''' <summary>
        ''' A SOAP error response surfaces as a SoapException, not as a False result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/isAuthorizedForContent", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isAuthorizedForContent(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte, ByVal sku As String) As Boolean
            Dim results() As Object = Me.Invoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginisAuthorizedForContent(ByVal username As String, ByVal password As String, ByVal uniqueKey() As Byte, ByVal sku As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("isAuthorizedForContent", New Object() {username, password, uniqueKey, sku}, callback, asyncState)
        End Function
        
        Public Function EndisAuthorizedForContent(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getCommandDatabaseHash", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCommandDatabaseHash() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getCommandDatabaseHash", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BegingetCommandDatabaseHash(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCommandDatabaseHash", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndgetCommandDatabaseHash(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/getAssemblyVersion", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAssemblyVersion() As String
            Dim results() As Object = Me.Invoke("getAssemblyVersion", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BegingetAssemblyVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getAssemblyVersion", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndgetAssemblyVersion(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The integer reply is passed back unchanged, and this class gives its values no meaning.
        ''' Here productID comes before the credentials, unlike the other operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimAccess/customerPurchasedProduct", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function customerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String) As Integer
            Dim results() As Object = Me.Invoke("customerPurchasedProduct", New Object() {productID, userName, password})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BegincustomerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("customerPurchasedProduct", New Object() {productID, userName, password}, callback, asyncState)
        End Function
        
        Public Function EndcustomerPurchasedProduct(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
    End Class
    
    ''' <summary>
    ''' Reply type for activateProductNonBEE. XmlSerializer fills its public fields from same-named
    ''' child elements and creates the instance through the implicit parameterless constructor.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimAccess")>  _
    Public Class ActivationResponse
        
        ''' <summary>
        ''' A field stays Nothing when its element is missing from the reply, so check it before
        ''' use.
        ''' </summary>
        Public Message As String
        
        Public UnlockCode As String
    End Class
    
End Namespace
