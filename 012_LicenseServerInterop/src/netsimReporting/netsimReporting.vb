' Client proxy for a reporting service. NetsimReporting sends license-server queries, user license
' files and result reports as document/literal SOAP requests, and it returns byte arrays or
' integer codes. Each operation has a blocking form plus a Begin/End pair for the asynchronous
' pattern. Both forms give the operation name and an ordered argument array to the inherited
' Invoke machinery and take the reply from slot 0. The endpoint is set in the constructor with no
' configuration lookup.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace netsimReporting
    
    ''' <summary>
    ''' The binding name and namespace decide the XML names this client sends, and together with
    ''' each action attribute they must match what the service expects.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NetsimReportingSoap", [Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimReporting")>  _
    Public Class NetsimReporting
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Because no configuration is read here, a caller who needs another server must assign Url
        ''' after construction and before the first call, since Invoke reads it on every request.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://services.example/test/netsimreporting.asmx"
        End Sub
        
        ''' <summary>
        ''' The action string is split over two lines and joined with &amp;. The joined text must
        ''' stay identical to the SOAPAction the service expects, and Invoke finds this metadata by
        ''' the method name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/RetrieveLicenseServerAuthorized"& _ 
            "Products", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLicenseServerAuthorizedProducts(ByVal corpCode As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The values are matched to the parameters by position, so corpCode must come before
            ' uniqueKey. The key goes out as base64 text, and the reply is decoded back to bytes.
            Dim results() As Object = Me.Invoke("RetrieveLicenseServerAuthorizedProducts", New Object() {corpCode, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Returns at once. The callback fires when the reply is in, and the IAsyncResult must then
        ''' go to EndRetrieveLicenseServerAuthorizedProducts.
        ''' </summary>
        Public Function BeginRetrieveLicenseServerAuthorizedProducts(ByVal corpCode As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RetrieveLicenseServerAuthorizedProducts", New Object() {corpCode, uniqueKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke blocks until the call finishes, and any SOAP error or transport failure is
        ''' rethrown here.
        ''' </summary>
        Public Function EndRetrieveLicenseServerAuthorizedProducts(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The reply is an opaque byte array. This proxy does not parse addresses out of it, so any
        ''' decoding is up to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/RetrieveLicenseServerPublicIpAddres"& _ 
            "ses", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLicenseServerPublicIpAddresses(ByVal corpCode As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("RetrieveLicenseServerPublicIpAddresses", New Object() {corpCode, uniqueKey})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginRetrieveLicenseServerPublicIpAddresses(ByVal corpCode As String, ByVal uniqueKey() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RetrieveLicenseServerPublicIpAddresses", New Object() {corpCode, uniqueKey}, callback, asyncState)
        End Function
        
        Public Function EndRetrieveLicenseServerPublicIpAddresses(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The integer result is returned without interpretation. An error response from the
        ''' service arrives as a SoapException instead of a code.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/shutdownLicenseServer", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function shutdownLicenseServer(ByVal username As String, ByVal password As String, ByVal corpCode As String) As Integer
            ' The order username, password, corpCode must match the parameter list, because Invoke
            ' binds the values by position.
            Dim results() As Object = Me.Invoke("shutdownLicenseServer", New Object() {username, password, corpCode})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginshutdownLicenseServer(ByVal username As String, ByVal password As String, ByVal corpCode As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("shutdownLicenseServer", New Object() {username, password, corpCode}, callback, asyncState)
        End Function
        
        Public Function EndshutdownLicenseServer(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The license file comes back as base64 text that the serializer decodes into the returned
        ''' bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/retrieveUserLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retrieveUserLicenseFile(ByVal userName As String, ByVal password As String, ByVal corpCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("retrieveUserLicenseFile", New Object() {userName, password, corpCode})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginretrieveUserLicenseFile(ByVal userName As String, ByVal password As String, ByVal corpCode As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("retrieveUserLicenseFile", New Object() {userName, password, corpCode}, callback, asyncState)
        End Function
        
        Public Function EndretrieveUserLicenseFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' userLicenseFile is sent as base64, which turns every 3 bytes into 4 characters. For
        ''' example, a 300,000-byte file becomes 400,000 characters in the request body.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/submitUserLicenseFile", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function submitUserLicenseFile(ByVal userName As String, ByVal password As String, ByVal corpCode As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal userLicenseFile() As Byte) As Integer
            Dim results() As Object = Me.Invoke("submitUserLicenseFile", New Object() {userName, password, corpCode, userLicenseFile})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginsubmitUserLicenseFile(ByVal userName As String, ByVal password As String, ByVal corpCode As String, ByVal userLicenseFile() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("submitUserLicenseFile", New Object() {userName, password, corpCode, userLicenseFile}, callback, asyncState)
        End Function
        
        Public Function EndsubmitUserLicenseFile(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' This operation carries no corpCode: only the credentials and the ReportTypeToDeserialize
        ''' bytes, which are base64-encoded, are sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/submitLicenseServerResults", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function submitLicenseServerResults(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ReportTypeToDeserialize() As Byte) As Integer
            Dim results() As Object = Me.Invoke("submitLicenseServerResults", New Object() {userName, password, ReportTypeToDeserialize})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Same argument order as submitLicenseServerResults. The callback and asyncState stay on
        ''' the client and are not sent.
        ''' </summary>
        Public Function BeginsubmitLicenseServerResults(ByVal userName As String, ByVal password As String, ByVal ReportTypeToDeserialize() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("submitLicenseServerResults", New Object() {userName, password, ReportTypeToDeserialize}, callback, asyncState)
        End Function
        
        Public Function EndsubmitLicenseServerResults(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
    End Class
    
End Namespace
