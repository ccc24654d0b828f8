Namespace Api
    ''' <summary>
    ''' Holds an address, a port and a transport protocol, all as strings, and defines equality on
    ''' those three strings. Neither the constructor nor the setters check their format.
    ''' </summary>
    Public Class Endpoint
        Private mIpAddress As String
        ''' <summary>
        ''' Ports are kept as text, so Equals treats "80" and "080" as different ports.
        ''' </summary>
        Private mPortNumber As String
        Private mTransportProtocol As String

        Public Property IpAddress As String
            Get
                Return mIpAddress
            End Get
            Set(ByVal value As String)
                mIpAddress = value
            End Set
        End Property

        Public Property PortNumber As String
            Get
                Return mPortNumber
            End Get
            Set(ByVal value As String)
                mPortNumber = value
            End Set
        End Property

        Public Property TransportProtocol As String
            Get
                Return mTransportProtocol
            End Get
            Set(ByVal value As String)
                ' The setter stores the value as given, so the "udp" default applied by the
                ' constructor does not apply when an empty string is assigned here later.
                mTransportProtocol = value
            End Set
        End Property

        Public Sub New(ByVal pIpAddress As String, ByVal pPortNumber As String, ByVal pTransportProtocol As String)
            mIpAddress = pIpAddress
            mPortNumber = pPortNumber
            ' A blank or whitespace-only protocol defaults to "udp". A protocol of Nothing makes
            ' Trim throw.
            If pTransportProtocol.Trim() <> "" Then
                mTransportProtocol = pTransportProtocol
            Else
                mTransportProtocol = "udp"
            End If
        End Sub

        ''' <summary>
        ''' Compares all three strings. A non-Endpoint or Nothing argument throws inside the Try and
        ''' yields False.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As Endpoint
            Dim result As Boolean
            Try
                other = CType(obj, Endpoint)
                ' And evaluates all three comparisons, and the result is True only when every pair
                ' matches. VB's = on strings treats Nothing and "" as equal, so an IpAddress of
                ' Nothing matches an IpAddress of "".
                result = other.IpAddress = IpAddress And other.PortNumber = PortNumber And other.TransportProtocol = TransportProtocol
            Catch ex As Exception
                result = False
            End Try
            Return result
        End Function
    End Class
End Namespace
