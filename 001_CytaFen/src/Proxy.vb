' Holds proxy settings for COM clients as plain get/set properties and offers a connection check
' that delegates to Helpers.Helpers. This class never reads the stored settings itself:
' testProxySettings works only on the IWebProxy passed in, so callers must build that proxy from
' these values themselves.
Imports System.Runtime.InteropServices
Imports log4net
Imports System.Net

''' <summary>
''' ComVisible wrapper for .Net Proxy class
''' </summary>
''' <remarks></remarks>
<ComClass(Proxy.ClassId, Proxy.InterfaceId, Proxy.EventsId)> _
Public Class Proxy
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(Proxy))
    Private _userName As String
    Private _userPass As String

    Public Const ClassId As String = "3C4F51C5-066A-41E9-BCA2-8955F710F5BB"
    Public Const InterfaceId As String = "C50A6F61-97F6-4BD4-BDC0-7045467E4CE3"
    Public Const EventsId As String = "945ECA86-CB44-4368-9E78-DFC16E8B366E"

    Private _method As Activation.ProxyMethodEnum
    ''' <summary>
    ''' Declared without a type, so these three fields are Object; the String properties below
    ''' convert on read and store the assigned string as is.
    ''' </summary>
    Private _domain
    Private _address
    Private _port

    Public Sub New()

    End Sub

    Public Property UserName() As String
        Get
            Return _userName
        End Get

        Set(ByVal Value As String)
            _userName = Value
        End Set
    End Property

    Public Property UserPass() As String
        Get
            Return _userPass
        End Get

        Set(ByVal Value As String)
            _userPass = Value
        End Set
    End Property


    Public Property Method() As Activation.ProxyMethodEnum
        Get
            Return _method
        End Get

        Set(ByVal Value As Activation.ProxyMethodEnum)
            _method = Value
        End Set
    End Property

    Public Property Domain() As String
        Get
            Return _domain
        End Get

        Set(ByVal Value As String)
            _domain = Value
        End Set
    End Property

    Public Property Address() As String
        Get
            Return _address
        End Get
        Set(ByVal Value As String)
            _address = Value
        End Set
    End Property

     Public Property Port() As String
        Get
            Return _port
        End Get
        Set(ByVal Value As String)
            _port = Value
        End Set
    End Property


    Public Function testProxySettings(ByVal proxy As System.Net.IWebProxy) As Boolean
        Dim helper As Helpers.Helpers
        helper = New Helpers.Helpers
        Try
            helper.Proxy = proxy
            ' Passes 10000 as the helper's timeout; its unit and effect are decided inside
            ' Helpers.Helpers.
            helper.Timeout = 10000
            Return helper.testProxySettings()
        Catch ex As Exception
            ' Any failure, including a bad proxy argument, is replaced by this fixed message, so
            ' callers see neither the original exception type nor its details, and nothing is
            ' logged here.
            Throw New System.Exception("There was an error connecting to the server.  Please check your Internet connection and try again.")
        End Try
    End Function
End Class
