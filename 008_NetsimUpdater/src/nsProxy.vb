' Holds proxy settings as strings and mirrors each one into a WebProxy and its NetworkCredential
' as it is set, so Proxy returns a WebProxy carrying the latest host and credentials.
Imports System.Net

Imports log4net

Public Class nsProxy

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(nsProxy))

#Region "Private Members"
    Private _proxy As New WebProxy
    Private _proxyCredentials As New NetworkCredential
    Private _proxyHost As String
    Private _proxyUsername As String
    Private _proxyPassword As String
    Private _proxyDomain As String
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Leaves the credential with empty user name, password and domain.
    ''' </summary>
    Public Sub New(ByVal hostAddress As String)
        ProxyHost = hostAddress
    End Sub

    Public Sub New(ByVal hostAddress As String, ByVal userName As String, ByVal password As String, domain As String)
        ProxyHost = hostAddress
        ProxyUsername = userName
        ProxyPassword = password
        ProxyDomain = domain
    End Sub

    Public ReadOnly Property Proxy As WebProxy
        Get
            ' Reattached on every read, so the returned proxy carries this instance's credential
            ' object.
            _proxy.Credentials = _proxyCredentials
            Return _proxy
        End Get
    End Property

    Public ReadOnly Property ProxyCredentials As NetworkCredential
        Get
            Return _proxyCredentials
        End Get
    End Property

    Public Property ProxyHost() As String
        Get
            Return _proxyHost
        End Get
        Set(ByVal value As String)
            _proxyHost = value
            ' The host must be an absolute URI with a scheme; Nothing or a relative string makes
            ' New Uri throw, which also fails both constructors.
            _proxy.Address = New Uri(value)
        End Set
    End Property

    Public Property ProxyUsername() As String
        Get
            Return _proxyUsername
        End Get
        Set(ByVal value As String)
            _proxyUsername = value
            _proxyCredentials.UserName = value
        End Set
    End Property

    Public Property ProxyPassword() As String
        Get
            Return _proxyPassword
        End Get
        Set(ByVal value As String)
            _proxyPassword = value
            _proxyCredentials.Password = value
        End Set
    End Property

    Public Property ProxyDomain() As String
        Get
            Return _proxyDomain
        End Get
        Set(ByVal value As String)
            _proxyDomain = value
            _proxyCredentials.Domain = value
        End Set
    End Property

#End Region
End Class
