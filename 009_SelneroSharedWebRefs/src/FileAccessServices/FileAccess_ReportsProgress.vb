' Wraps the FileAccess web service client so that each of its SOAP calls can report progress
' through IProxyProgressExtension. Every overridden web method carries ProgressExtensionAttribute
' and sends its request through the inherited Invoke. The GetWebResponse override keeps the
' response that Invoke receives. The interface properties then expose that response's length, the
' caller's progressDelegate and RequestGuid to whatever reads them during the call. Callers assign
' progressDelegate, and RequestGuid if they need it, before calling a web method, and
' ResponseContentLength has a value only once a response has arrived.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Net
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace FileAccessServices

    ''' <summary>
    ''' One instance holds one response, one callback and one GUID at a time, so calls that must
    ''' report separately need separate instances or must run one after another.
    ''' </summary>
    Public Class FileAccess_ReportsProgress
        Inherits FileAccess
        Implements IProxyProgressExtension

        ''' <summary>
        ''' GetWebResponse sets this on every call and nothing clears it, so it is Nothing until the
        ''' first response and afterwards points at the latest one.
        ''' </summary>
        Private _response As WebResponse

        ''' <summary>
        ''' This class only stores and returns this value and never reads it, so any meaning it
        ''' carries comes from whoever sets and reads RequestGuid.
        ''' </summary>
        Private _requestGuid As String

        ''' <summary>
        ''' The field is public so the caller can assign the callback directly; it is Nothing until
        ''' assigned, and Callback then returns Nothing.
        ''' </summary>
        Public progressDelegate As ProgressDelegate


        ''' <summary>
        ''' The inherited Invoke calls this when it fetches the reply, and keeping the result is
        ''' what lets ResponseContentLength report the current reply's length; the base response is
        ''' returned unchanged, so deserialization is not affected.
        ''' </summary>
        Protected Overrides Function GetWebResponse(ByVal request As WebRequest) As WebResponse
                _response = MyBase.GetWebResponse(request)
                Return _response
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/updateCompre"& _ 
            "ssedTest", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped), _
         ProgressExtensionAttribute()>  _
        Public Overrides Function updateCompressedTest( ByVal userName As String,  _
                    ByVal passWord As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte,  _
                    ByVal SKU As String,  _
                    ByVal lastUpdate As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Invoke finds this method's SOAP metadata by name and serializes the arguments by
            ' position as the wrapped request, with the byte arrays as base64 text; it returns an
            ' array whose first item is the return value.
            Dim results() As Object = Me.Invoke("updateCompressedTest", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate})
            ' If results(0) is Nothing, CType gives Nothing, so the caller gets Nothing rather
            ' than an empty array.
            Return CType(results(0),Byte())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/retrieveCompress"& _ 
            "edTest", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped), _
         ProgressExtensionAttribute()>  _
        Public Overrides Function retrieveCompressedTest( ByVal userName As String,  _
                    ByVal passWord As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte,  _
                    ByVal SKU As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' This follows the same pattern as updateCompressedTest without lastUpdate, and the
            ' four values must stay in the declared parameter order because Invoke maps them by
            ' position.
            Dim results() As Object = Me.Invoke("retrieveCompressedTest", New Object() {userName, passWord, keyToEncryptWith, SKU})
            Return CType(results(0),Byte())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/retrieveSupport"& _ 
            "Files", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped), _
         ProgressExtensionAttribute()>  _
        Public Overloads Overrides Function retrieveSupportFiles( ByVal userName As String,  _
                    ByVal password As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte,  _
                    ByVal SKU As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' This overload and the next one share a VB name, so Invoke tells them apart by
            ' message name, and this one is found under its own name, retrieveSupportFiles.
            Dim results() As Object = Me.Invoke("retrieveSupportFiles", New Object() {userName, password, updateManifest, SKU})
            Return CType(results(0),Byte())
        End Function


        ''' <summary>
        ''' MessageName retrieveSupportFiles1 gives this overload its own identity for Invoke, while
        ''' the SOAP action and RequestElementName make the wire message RetrieveSupportFiles2;
        ''' these names must be kept consistent with each other and with the Invoke call below.
        ''' </summary>
        <ProgressExtensionAttribute(), _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/RetrieveSupport"& _ 
            "Files2", RequestElementName:="RetrieveSupportFiles2", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseElementName:="RetrieveSupportFiles2Response", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped), _
         System.Web.Services.WebMethodAttribute(MessageName:="retrieveSupportFiles1")>  _
        Public Overrides Overloads Function retrieveSupportFiles( ByVal uN As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte,  _
                    ByVal SKU As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveSupportFiles2Result", DataType:="base64Binary")> Byte()
            ' The string passed here must equal the MessageName above rather than the VB method
            ' name, because this overload's metadata is found under that name.
            Dim results() As Object = Me.Invoke("retrieveSupportFiles1", New Object() {uN, pH, updateManifest, SKU})
            ' The reply's result element is RetrieveSupportFiles2Result, as declared on the return
            ' type, and results(0) holds its decoded bytes.
            Return CType(results(0),Byte())
        End Function


        <ProgressExtensionAttribute(), _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/RetrieveExam", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
         Public Overrides Function RetrieveExam( ByVal uN As String, _
             <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, _
             <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte,  _
             ByVal SKU As String, ByVal EID As String, ByVal asDemo As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
         ' asDemo is sent as a boolean element after EID, and pH and keyToEncryptWith travel
         ' base64-encoded.
         Dim results() As Object = Me.Invoke("RetrieveExam", New Object() {uN, pH, keyToEncryptWith, SKU, EID, asDemo})
         Return CType(results(0),Byte())
     End Function

        <ProgressExtensionAttribute(), _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/UpdateExam", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
         Public Overrides Function UpdateExam( ByVal uN As String, _
             <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, _
             <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, _
             ByVal SKU As String, ByVal lastUpdate As String, ByVal asDemo As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
         ' This differs from RetrieveExam only in sending lastUpdate where RetrieveExam sends EID.
         Dim results() As Object = Me.Invoke("UpdateExam", New Object() {uN, pH, keyToEncryptWith, SKU, lastUpdate, asDemo})
         Return CType(results(0),Byte())
     End Function

        ''' <summary>
        ''' The getter returns whatever progressDelegate holds when it is read, so replacing the
        ''' field between calls changes the callback that later calls see.
        ''' </summary>
        Public ReadOnly Property Callback() As ProgressDelegate Implements IProxyProgressExtension.Callback
            Get
                Return progressDelegate
            End Get
        End Property

        ''' <summary>
        ''' This is plain read-write storage for the interface, and the value persists across calls
        ''' until it is set again.
        ''' </summary>
        Public Property RequestGuid() As String Implements IProxyProgressExtension.RequestGuid
            Get
                Return _requestGuid
            End Get
            Set
                _requestGuid = value
            End Set
        End Property

        ''' <summary>
        ''' The length comes from the latest response captured by GetWebResponse: before any call
        ''' _response is Nothing and reading this raises NullReferenceException, and during a call
        ''' it gives whatever length that response declares.
        ''' </summary>
        Public ReadOnly Property ResponseContentLength() As Long Implements IProxyProgressExtension.ResponseContentLength
            Get
                Return _response.ContentLength
            End Get
        End Property
    End Class


End Namespace
