Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq
Imports Selnero.Shared.WebRefs.UserAccessServices

Public Class UserAccessProxyTests

    Private Const Ns As String = "http://ws.examprep.example/StandAloneTestEngineServices/UserAccess"

    ' Answers one SOAP call on 127.0.0.1: the certifications of the vendor named in the request.
    Private Shared Function ServeOnce(listener As HttpListener) As Task
        Return Task.Run(Sub()
                            Dim ctx = listener.GetContext()
                            Dim request As XDocument
                            Using reader As New StreamReader(ctx.Request.InputStream)
                                request = XDocument.Parse(reader.ReadToEnd())
                            End Using
                            Dim vendor = request.Descendants(XName.Get("vendor", Ns)).Single().Value
                            Dim body = "<?xml version=""1.0"" encoding=""utf-8""?>" &
                                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                                "<getVendorsCertsResponse xmlns=""" & Ns & """><getVendorsCertsResult>" &
                                "<string>" & vendor & "-100</string><string>" & vendor & "-200</string>" &
                                "</getVendorsCertsResult></getVendorsCertsResponse></soap:Body></soap:Envelope>"
                            Dim bytes = Encoding.UTF8.GetBytes(body)
                            ctx.Response.ContentType = "text/xml; charset=utf-8"
                            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                            ctx.Response.Close()
                        End Sub)
    End Function

    <Fact>
    Public Sub GetVendorsCerts_GoesOutAsSoapAndReadsTheAnswer()
        Dim port = New Random().Next(20000, 40000)
        Using listener As New HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            Dim served = ServeOnce(listener)
            Dim proxy As New UserAccess()
            proxy.Url = "http://127.0.0.1:" & port & "/UserAccess.asmx"
            Dim certs = proxy.getVendorsCerts("acme")
            served.Wait(5000)
            Assert.Equal(New String() {"acme-100", "acme-200"}, certs)
        End Using
    End Sub

End Class
