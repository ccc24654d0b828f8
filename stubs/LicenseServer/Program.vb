' Stand-in for the licence services, which cannot be had here: NetsimAccess (account check,
' activation, version file, timed licence, content authorisation, command set and its licence,
' purchase check), NetsimReporting (licence-server reports, shutdown, user licence files) and the
' connection test of Helpers. It listens on http://127.0.0.1:8731/ (or the port given as the first
' argument) and refuses every licence operation: it knows no account, authorises, activates and
' sells nothing, and every command set, licence or version file it returns is empty.
' Helpers.testProxySettings answers True, since the request did get through.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml.Linq

Public Module Program

    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    ' Operations (request element names) that answer a number: the refusal code of each.
    Private ReadOnly Codes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"ValidateSelneroAccount", "3"},
        {"isAuthorizedForContent2", "3"},
        {"customerPurchasedProduct", "-1"},
        {"shutdownLicenseServer", "0"},
        {"submitLicenseServerResults", "0"},
        {"submitUserLicenseFile", "0"}}

    Private ReadOnly Refused As String() = {"isAuthorizedForContent", "UpdateLastUsedTime", "IsValidNetsimProduct"}

    Private ReadOnly Unlocks As String() = {"activateProductNonBEE", "activateProductNonBEE_2"}

    ' Operations that hand out a file (command set, licence, version file, product list, hash).
    Private ReadOnly Files As String() = {"retrieveLicenseServerCommandSet", "retrieveLicenseServerCommandSet2", "retrieveLicenseServerCommandSet3",
        "retrieveDemoCommandSet", "retrieveCommandSet", "RetrieveCommandSet", "RetrieveCommandSet2", "RetrieveCommandSetLicenseFile",
        "RetrieveCommandSetLicenseFile2", "RetrieveCommandSetLicenseFile3", "RetrieveVersionXmlFile", "RetrieveVersionXmlFile2",
        "RetrieveTimedLicenseFile", "activateProductNonBEE_3", "getCommandDatabaseHash", "getCommandDatabaseHash2", "getCommandDatabaseHash3",
        "getUsersActivatedStandAloneProducts", "retrieveUserLicenseFile", "RetrieveLicenseServerAuthorizedProducts",
        "RetrieveLicenseServerPublicIpAddresses"}

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8731)
        Start(port)
        Console.WriteLine("licence stand-in on http://127.0.0.1:" & port & "/ (refuses every licence operation)")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Starts listening and serves on a background thread.</summary>
    Public Function Start(port As Integer) As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim t As New Thread(Sub()
                                Do While listener.IsListening
                                    Dim ctx = listener.GetContext()
                                    Try
                                        Serve(ctx)
                                    Catch ex As Exception
                                        Console.Error.WriteLine(ex.ToString())
                                        ctx.Response.StatusCode = 500
                                    End Try
                                    ctx.Response.Close()
                                Loop
                            End Sub)
        t.IsBackground = True
        t.Start()
        Return listener
    End Function

    Private Sub Serve(ctx As HttpListenerContext)
        Dim request As XDocument
        Using reader As New StreamReader(ctx.Request.InputStream)
            request = XDocument.Parse(reader.ReadToEnd())
        End Using
        Dim operation As XElement = request.Root.Element(Soap + "Body").Elements().First()
        Dim name As String = operation.Name.LocalName
        Dim ns As XNamespace = operation.Name.Namespace
        Dim result As New XElement(ns + (name & "Result"))
        Dim body As XElement
        If Codes.ContainsKey(name) Then
            result.Value = Codes(name)
        ElseIf Refused.Contains(name) Then
            result.Value = "false"
        ElseIf Unlocks.Contains(name) Then
            result.Add(New XElement(ns + "Message", "Activation refused: account not found."))
        ElseIf name = "testProxySettings" Then
            result.Value = "true"
        ElseIf Not Files.Contains(name) Then
            result = Nothing
        End If
        If result Is Nothing Then
            ctx.Response.StatusCode = 500
            body = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Client"), New XElement("faultstring", "Operation " & name & " is not offered."))
        Else
            body = New XElement(ns + (name & "Response"), result)
        End If
        Dim envelope As New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName), New XElement(Soap + "Body", body))
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting))
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

End Module
