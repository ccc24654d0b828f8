Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' Stand-in for the SocketTC telnet listener control (a Winsock-style control array) that the
' engine's clsMain uses to let telnet clients reach the device consoles. It listens on
' 127.0.0.1:LocalPort; each connection request is announced, accepted into the lowest free index
' (1, 2, ...), and its data and closing are reported by index.
Public Class SocketTC

    Public Event ConnectionRequest(ByVal requestID As Integer)
    Public Event DataArrival(ByVal index As Integer, ByVal totalBytes As Integer)
    Public Event Close(ByVal index As Integer)

    Private mListener As TcpListener
    Private ReadOnly mPending As New Dictionary(Of Integer, TcpClient)
    Private ReadOnly mConnections As New Dictionary(Of Integer, Connection)
    Private mNextRequestID As Integer

    Public Property LocalPort As Integer

    ''' <summary>The connection at an index; an unused index is a closed connection.</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Connection
        Get
            SyncLock mConnections
                If Not mConnections.ContainsKey(index) Then mConnections(index) = New Connection(Me, index)
                Return mConnections(index)
            End SyncLock
        End Get
    End Property

    Public Sub Listen()
        mListener = New TcpListener(IPAddress.Loopback, LocalPort)
        mListener.Start()
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient
            Try
                client = mListener.AcceptTcpClient()
            Catch ex As Exception
                Exit Do
            End Try
            Dim id As Integer
            SyncLock mPending
                mNextRequestID += 1
                id = mNextRequestID
                mPending(id) = client
            End SyncLock
            RaiseEvent ConnectionRequest(id)
        Loop
    End Sub

    ''' <summary>Takes a requested connection into the lowest index that is not connected.</summary>
    Public Sub Accept(ByVal requestID As Integer)
        Dim client As TcpClient = Nothing
        SyncLock mPending
            If Not mPending.TryGetValue(requestID, client) Then Return
            mPending.Remove(requestID)
        End SyncLock
        Dim index As Integer = 1
        Do While Item(index).State <> Connection.Connected
            index += 1
        Loop
        Item(index).Attach(client)
    End Sub

    Friend Sub OnData(ByVal index As Integer, ByVal count As Integer)
        RaiseEvent DataArrival(index, count)
    End Sub

    Friend Sub OnClosed(ByVal index As Integer)
        RaiseEvent Close(index)
    End Sub

    ''' <summary>One accepted telnet connection.</summary>
    Public Class Connection
        Public Const Closed As Integer = 0
        Public Const Connected As Integer = 7

        Private ReadOnly mOwner As SocketTC
        Private ReadOnly mIndex As Integer
        Private mClient As TcpClient
        Private ReadOnly mReceived As New Text.StringBuilder

        Friend Sub New(ByVal owner As SocketTC, ByVal index As Integer)
            mOwner = owner
            mIndex = index
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return If(mClient IsNot Nothing AndAlso mClient.Connected, Connected, Closed)
            End Get
        End Property

        Public ReadOnly Property RemoteHostIP As String
            Get
                If mClient Is Nothing Then Return String.Empty
                Return CType(mClient.Client.RemoteEndPoint, IPEndPoint).Address.ToString()
            End Get
        End Property

        Friend Sub Attach(ByVal client As TcpClient)
            mClient = client
            Dim t As New Thread(AddressOf ReadLoop) With {.IsBackground = True}
            t.Start(client)
        End Sub

        Private Sub ReadLoop(ByVal state As Object)
            Dim client = CType(state, TcpClient)
            Dim buffer(1023) As Byte
            Do
                Dim n As Integer
                Try
                    n = client.GetStream().Read(buffer, 0, buffer.Length)
                Catch ex As Exception
                    n = 0
                End Try
                If n <= 0 Then Exit Do
                SyncLock mReceived
                    mReceived.Append(Text.Encoding.GetEncoding(28591).GetString(buffer, 0, n))
                End SyncLock
                mOwner.OnData(mIndex, n)
            Loop
            If mClient Is client Then mOwner.OnClosed(mIndex)
        End Sub

        ''' <summary>Hands over the data received so far and clears it.</summary>
        Public Sub GetData(ByRef data As String)
            SyncLock mReceived
                data = mReceived.ToString()
                mReceived.Clear()
            End SyncLock
        End Sub

        Public Sub SendData(ByVal data As String)
            If State <> Connected Then Return
            Dim bytes = Text.Encoding.GetEncoding(28591).GetBytes(data)
            mClient.GetStream().Write(bytes, 0, bytes.Length)
        End Sub

        Public Sub Close()
            Dim client = mClient
            mClient = Nothing
            If client IsNot Nothing Then client.Close()
        End Sub
    End Class

End Class
