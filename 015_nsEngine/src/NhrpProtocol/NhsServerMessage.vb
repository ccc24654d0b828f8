' Wraps an NhsServer in a negatable message; NhrpClient.UpdateNextHop requires it to be an
' NhsAddressedServer and uses Negated to choose between removal and addition.
Imports Api

Namespace NhrpProtocol

    Public Class NhsServerMessage
        Inherits NegatableFlag

        Private _Server As NhsServer

        Public Sub New(ByVal server As NhsServer)
            Me.Server = server
        End Sub

        Public Property Server() As NhsServer
            Get
                Return _Server
            End Get
            Set(ByVal value As NhsServer)
                _Server = value
            End Set
        End Property

    End Class

End Namespace
