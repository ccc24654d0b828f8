' Client proxy for a reporting service on a configurable endpoint. It offers license-server
' shutdown, user license file retrieval and submission, and result submission, each as a blocking
' call and a Begin/End pair. Calls give the operation name and an ordered argument array to the
' inherited Invoke machinery and take the reply from slot 0. The class has the same name and
' binding as netsimReporting.NetsimReporting, and only the enclosing namespace tells them apart,
' so callers must qualify which one they use.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace netsimReportingLocal
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NetsimReportingSoap", [Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimReporting")>  _
    Public Class NetsimReporting
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The endpoint is picked once per instance from configuration, and Url can still be
        ''' reassigned afterward.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' A missing appSettings key returns Nothing, which leads to the local fallback below.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("LicenseServerInterop.netsimReportingLocal.NetsimReporting")
            ' This tests "urlSetting is not Nothing", because Not binds more loosely than Is. An
            ' empty configured value is kept as the Url.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' This local address is used only when the configuration has no entry for the key.
                Me.Url = "http://localhost/standalonetestengineservices/netsimreporting.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' Invoke locates this metadata by the name "shutdownLicenseServer", and the Begin/End pair
        ''' below reuses it, so the method name and the string must stay in step.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/shutdownLicenseServer", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function shutdownLicenseServer(ByVal username As String, ByVal password As String, ByVal corpCode As String) As Integer
            ' The result is an integer code that this class does not interpret. An error response
            ' throws SoapException instead.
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
        ''' The license file bytes come back base64-encoded inside the response element and are
        ''' decoded by the serializer.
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
        ''' The file is sent base64-encoded, which is about 4 characters for every 3 bytes. The
        ''' integer reply is returned as is.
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
        ''' Unlike the other operations, this one sends no corpCode, only the credentials and the
        ''' base64-encoded ReportTypeToDeserialize bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Selnero.TE.Services/NetsimReporting/submitLicenseServerResults", RequestNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", ResponseNamespace:="http://tempuri.org/Selnero.TE.Services/NetsimReporting", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function submitLicenseServerResults(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ReportTypeToDeserialize() As Byte) As Integer
            ' The argument order must match the parameters, because Invoke binds the values by
            ' position.
            Dim results() As Object = Me.Invoke("submitLicenseServerResults", New Object() {userName, password, ReportTypeToDeserialize})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginsubmitLicenseServerResults(ByVal userName As String, ByVal password As String, ByVal ReportTypeToDeserialize() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("submitLicenseServerResults", New Object() {userName, password, ReportTypeToDeserialize}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pass the IAsyncResult from BeginsubmitLicenseServerResults. Errors from the request are
        ''' rethrown here.
        ''' </summary>
        Public Function EndsubmitLicenseServerResults(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
    End Class
    
End Namespace
