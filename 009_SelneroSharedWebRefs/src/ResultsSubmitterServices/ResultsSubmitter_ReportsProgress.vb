' Adds progress reporting to the ResultsSubmitter client for its submitResults call, in the same
' way as the FileAccess wrapper. The call carries ProgressExtensionAttribute, and GetWebResponse
' keeps the response that Invoke receives. The interface properties then hand out the caller's
' delegate, the request GUID and that response's length.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Net
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ResultsSubmitterServices

    Public Class ResultsSubmitter_ReportsProgress
        Inherits ResultsSubmitter
        Implements IProxyProgressExtension

        Private _response As WebResponse

        Private _requestGuid As String

        Public progressDelegate As ProgressDelegate


        ''' <summary>
        ''' Storing the response before returning it is what gives ResponseContentLength a value,
        ''' and each call replaces the previous one.
        ''' </summary>
        Protected Overrides Function GetWebResponse(ByVal request As WebRequest) As WebResponse
            _response = MyBase.GetWebResponse(request)
            Return _response
        End Function

        <ProgressExtensionAttribute(), _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.examprovider.example/StandAloneTestEngineServices/ResultsSubmitter/submitResults", RequestNamespace:="http://services.examprovider.example/StandAloneTestEngineServices/ResultsSubmitter", ResponseNamespace:="http://services.examprovider.example/StandAloneTestEngineServices/ResultsSubmitter", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Overrides Function submitResults(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal compressedSavedTest() As Byte) As Integer
            ' The saved test travels base64-encoded, and the server's integer answer is the first
            ' item Invoke returns.
            Dim results() As Object = Me.Invoke("submitResults", New Object() {userName, password, compressedSavedTest})
            ' If results(0) is Nothing, CType converts it to 0 rather than failing.
            Return CType(results(0), Integer)
        End Function

        Public ReadOnly Property Callback() As ProgressDelegate Implements IProxyProgressExtension.Callback
            Get
                Return progressDelegate
            End Get
        End Property

        Public Property RequestGuid() As String Implements IProxyProgressExtension.RequestGuid
            Get
                Return _requestGuid
            End Get
            Set
                _requestGuid = Value
            End Set
        End Property

        Public ReadOnly Property ResponseContentLength() As Long Implements IProxyProgressExtension.ResponseContentLength
            Get
                ' This is Nothing until the first submitResults response has been received, so
                ' read it only after a call has reached the response stage.
                Return _response.ContentLength
            End Get
        End Property
    End Class


End Namespace
