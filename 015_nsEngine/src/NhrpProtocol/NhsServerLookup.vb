' Finds a server by a linear scan that compares the string forms of the addresses, returning the
' first match or Nothing.
Imports nsEngine

Namespace NhrpProtocol

    Public Module NhsServerLookup

        ''' <summary>
        ''' Finds the server with the given address.
        ''' </summary>
        ''' <remarks></remarks>
        Public Function FindServer(ByVal servers As IEnumerable(Of NhsServer), ByVal address As IPv4Address) As NhsAddressedServer

            ' Each element is cast to NhsAddressedServer, so any other NhsServer subtype in the
            ' sequence throws InvalidCastException.
            For Each server As NhsAddressedServer In servers
                If server.Address.ToString() = address.ToString() Then
                    Return server
                End If
            Next

            Return Nothing

        End Function

    End Module

End Namespace
