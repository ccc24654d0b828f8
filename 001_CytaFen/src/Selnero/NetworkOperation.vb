Imports System.IO
Imports System.Net
Imports System.Xml.Linq

Namespace Global.Selnero.Shared

    ''' <summary>
    ''' Proxy settings: built from their parts, kept in a proxy.xml
    ''' (&lt;proxy address username password domain/&gt;), and tested against the Helpers service.
    ''' </summary>
    Public Class NetworkOperation

        ''' <summary>Nothing when the file is missing or names no address.</summary>
        Public Shared Function loadProxySettings(ByVal pathToProxySettingsXML As String) As WebProxy
            If Not File.Exists(pathToProxySettingsXML) Then Return Nothing
            Dim p As XElement = XElement.Load(pathToProxySettingsXML)
            If String.IsNullOrEmpty(CStr(p.Attribute("address"))) Then Return Nothing
            Dim proxy As WebProxy = loadProxySettings(CStr(p.Attribute("address")), CStr(p.Attribute("username")), CStr(p.Attribute("password")), CStr(p.Attribute("domain")))
            If p.Attribute("usedefaultcredentials") IsNot Nothing Then proxy.UseDefaultCredentials = True
            Return proxy
        End Function

        Public Shared Function loadProxySettings(ByVal serverAddress As String, ByVal username As String, ByVal password As String, ByVal domain As String) As WebProxy
            Dim proxy As New WebProxy(serverAddress)
            proxy.Credentials = New NetworkCredential(username, password, domain)
            Return proxy
        End Function

        Public Shared Sub saveProxySettings(ByVal pathToProxySettingsXML As String, ByVal serverAddress As String, ByVal username As String, ByVal password As String, ByVal domain As String, ByVal useDefaultCredentials As Boolean)
            Dim p As New XElement("proxy", New XAttribute("address", If(serverAddress, "")), New XAttribute("username", If(username, "")), New XAttribute("password", If(password, "")), New XAttribute("domain", If(domain, "")))
            If useDefaultCredentials Then p.Add(New XAttribute("usedefaultcredentials", "true"))
            p.Save(pathToProxySettingsXML)
        End Sub

        ''' <summary>True when the Helpers service answers through this proxy (Nothing: direct).</summary>
        Public Shared Function testProxySettings(ByVal proxy As IWebProxy) As Boolean
            Try
                Return New CytaFen.Proxy().testProxySettings(proxy)
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace
