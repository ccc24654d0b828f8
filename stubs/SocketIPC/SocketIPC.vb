Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' Stand-in for the SocketIPC library: the message channel between the engine and the SDM program.
' A Server listens on 127.0.0.1:portNumber and raises MessageReceived for each message; a Client
' sends one message per connection to a server's port. A message is the UTF-8 text written before
' the sender closes the connection.

Public Class Server
    Public Event MessageReceived(ByVal Message As String)

    Public portNumber As Integer
    Private mListener As TcpListener

    Public Sub StartServer()
        mListener = New TcpListener(IPAddress.Loopback, portNumber)
        mListener.Start()
        portNumber = CType(mListener.LocalEndpoint, IPEndPoint).Port
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Try
                Using client = mListener.AcceptTcpClient()
                    Using reader As New IO.StreamReader(client.GetStream(), Text.Encoding.UTF8)
                        RaiseEvent MessageReceived(reader.ReadToEnd())
                    End Using
                End Using
            Catch ex As SocketException
                Exit Do
            Catch ex As ObjectDisposedException
                Exit Do
            Catch ex As IO.IOException
            End Try
        Loop
    End Sub
End Class

Public Class Client
    ''' <summary>Sends one message to the server on 127.0.0.1:port; False when none answers.</summary>
    Public Function SendMessageToServer(ByVal message As String, ByVal port As Long) As Boolean
        Try
            Using client As New TcpClient()
                client.Connect(IPAddress.Loopback, CInt(port))
                Dim bytes = Text.Encoding.UTF8.GetBytes(message)
                client.GetStream().Write(bytes, 0, bytes.Length)
            End Using
            Return True
        Catch ex As SocketException
            Return False
        End Try
    End Function
End Class
