' Gives the retrying NhsServer an IPv4 address; NhrpClient and NhsServerLookup tell servers apart
' by the string form of that address.
Imports nsEngine

Namespace NhrpProtocol

    Public Class NhsAddressedServer
        Inherits NhsServer

        Private _Address As IPv4Address

        Public Sub New()
        End Sub

        Public Property Address() As IPv4Address
            Get
                Return _Address
            End Get
            Set(ByVal value As IPv4Address)
                _Address = value
            End Set
        End Property

    End Class

End Namespace
