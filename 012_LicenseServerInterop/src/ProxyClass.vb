Imports Selnero.Shared
Imports log4net

Imports System.Runtime.InteropServices



''' <summary>
''' Wraps NetworkOperation for COM callers, building, saving and testing a web proxy either from a
''' settings XML file or from explicit values. Every method catches its exceptions, logs the
''' message, and returns Nothing, False or an empty string instead of throwing.
''' </summary>
<ComClass(ProxyClass.ClassId, ProxyClass.InterfaceId, ProxyClass.EventsId)> _
Public Class ProxyClass
#Region "COM GUIDs"
    Public Const ClassId As String = "6124287A-1278-4BAC-B290-CFF91534F3AF"
    Public Const InterfaceId As String = "45DA1E58-9D1E-4698-96E4-A0D5A4410450"
    Public Const EventsId As String = "6A423E62-B738-496A-9548-06FB7B1C3C49"
#End Region

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(ProxyClass))


    Public Function setWebProxy(ByVal pathToProxySettingsXML As String) As System.Net.WebProxy
        Dim proxy As System.Net.WebProxy
        Dim credentials As System.Net.NetworkCredential
        Try
            proxy = NetworkOperation.loadProxySettings(pathToProxySettingsXML)
            ' Credentials is converted implicitly to NetworkCredential. A Nothing proxy throws
            ' here, and a missing address or missing credentials throw at the logging lines below,
            ' so each of these cases returns Nothing even when the settings loaded.
            credentials = proxy.Credentials
            log.Debug(proxy.Address.AbsoluteUri)
            log.Debug(credentials.UserName)
            log.Debug(credentials.Domain)
            Return proxy
        Catch ex As Exception
            log.Info(ex.Message)
            Return Nothing
        End Try
    End Function
    Public Function setWebProxy(ByVal serverAddress As String, ByVal username As String, ByVal password As String, ByVal domain As String, Optional ByVal pathToProxySettingsXML As String = "") As System.Net.WebProxy
        Try
            Dim proxy As System.Net.WebProxy
            proxy = NetworkOperation.loadProxySettings(serverAddress, username, password, domain)
            ' The settings are saved only when a path is given. A save failure lands in the same
            ' Catch, so the built proxy is then discarded and Nothing is returned.
            If pathToProxySettingsXML <> "" Then
                NetworkOperation.saveProxySettings(pathToProxySettingsXML, serverAddress, username, password, domain, False)
            End If
            Return proxy
        Catch ex As Exception
            log.Info(ex.Message)
            Return Nothing
        End Try
    End Function
    Public Function testWebConnection() As Boolean
        Try
            ' Passes a default WebProxy with no address or credentials, unlike testWebProxy, which
            ' loads configured settings.
            Dim proxy As New System.Net.WebProxy()
            Return NetworkOperation.testProxySettings(proxy)
        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function
    Public Function testWebProxy(ByVal pathToProxySettingsXML As String) As Boolean
        Try
            Dim proxy As System.Net.WebProxy
            proxy = NetworkOperation.loadProxySettings(pathToProxySettingsXML)
            Return NetworkOperation.testProxySettings(proxy)
        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function
    Public Function testWebProxy(ByVal serverAddress As String, ByVal userName As String, ByVal password As String, ByVal domain As String) As Boolean
        Try
            Dim proxy As System.Net.WebProxy
            proxy = NetworkOperation.loadProxySettings(serverAddress, userName, password, domain)
            ' A failed test runs once more and that second result is returned, so a single failed
            ' attempt does not by itself give False.
            If NetworkOperation.testProxySettings(proxy) = False Then
                Return NetworkOperation.testProxySettings(proxy)
            Else
                Return True
            End If
        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function

    Public Function getProxyElement(ByVal pathToProxySettingsXML As String, ByVal element As String) As String
        Try
            Dim proxy As System.Net.WebProxy
            proxy = NetworkOperation.loadProxySettings(pathToProxySettingsXML)
            ' Lower-casing makes the match case-insensitive, so "UserName" selects the username
            ' branch. Any other name, or a proxy that loaded as Nothing, falls through to the
            ' final empty string; a Nothing element throws here and also yields an empty string.
            element = element.ToLower()
            Dim credentials As System.Net.NetworkCredential
            If Not proxy Is Nothing Then
                Select Case element
                    Case "proxy"
                        Return proxy.Address.AbsoluteUri
                    Case "username"
                        credentials = proxy.Credentials
                        Return credentials.UserName
                    Case "password"
                        credentials = proxy.Credentials
                        Return credentials.Password
                    Case "domain"
                        credentials = proxy.Credentials
                        Return credentials.Domain
                End Select
            End If
        Catch ex As Exception
            log.Info(ex.Message)
            Return ""
        End Try
        Return ""
    End Function
End Class
