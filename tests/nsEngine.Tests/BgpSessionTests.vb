Imports nsEngine
Imports AccessLists
Imports BgpMessages

Public Class BgpSessionTests

    ''' <summary>
    ''' The router under the BGP process: router ID 1.1.1.1, every neighbor directly connected,
    ''' sent messages and log lines kept for the test.
    ''' </summary>
    Private Class Router
        Implements DeviceBase, Logging.ILogEventHandler, Logging.ILogPrefix

        Public ReadOnly Sent As New List(Of BgpMessage)
        Public ReadOnly Log As New List(Of String)
        Public Connected As Boolean = True
        Private ReadOnly mLogger As Logging.ILogger

        Public Sub New()
            mLogger = New Logging.TrapLogger(AddressOf Log.Add, Me)
        End Sub

        Public Event InterfaceAddressChanged As EventHandler(Of InterfaceAddressEventArgs) Implements DeviceBase.InterfaceAddressChanged
        Public Event InterfaceProtocolStateChanged As EventHandler(Of InterfaceProtocolStateEventArgs) Implements IInterfaceStateNotifier.InterfaceProtocolStateChanged

        Public ReadOnly Property Logger As Logging.ILogger Implements DeviceBase.Logger
            Get
                Return mLogger
            End Get
        End Property
        Public Function GetRouterID() As IPv4Address Implements DeviceBase.GetRouterID
            Return New IPv4Address("1.1.1.1")
        End Function
        Public Function GetIPv4SourceAddress(ByVal interfaceName As String) As IPv4Address Implements DeviceBase.GetIPv4SourceAddress
            Return Nothing
        End Function
        Public Function GetLocalSourceAddressForDestinationAddress(ByVal address As IPv4Address) As IPv4Address Implements DeviceBase.GetLocalSourceAddressForDestinationAddress
            Return New IPv4Address("10.0.0.1")
        End Function
        Public Function IsPeerDirectlyConnected(ByVal peer As IPv4Address) As Boolean Implements DeviceBase.IsPeerDirectlyConnected
            Return Connected
        End Function
        Public Sub SendPacket(ByVal packet As Forwarding.DataPacket) Implements DeviceBase.SendPacket
            SyncLock Sent
                Sent.Add(DirectCast(packet.Data, BgpMessage))
            End SyncLock
        End Sub
        Public Function GetInterfaceAddress(ByVal interfaceName As String) As IPv4Address Implements IInterfaceInfoProvider.GetInterfaceAddress
            Return New IPv4Address("10.0.0.1")
        End Function
        Public Function GetInterfaceMask(ByVal interfaceName As String) As IPv4Mask Implements IInterfaceInfoProvider.GetInterfaceMask
            Return New IPv4Mask(24)
        End Function
        Public Function GetInterfaceProtocolState(ByVal interfaceName As String) As InterfaceProtocolState Implements IInterfaceInfoProvider.GetInterfaceProtocolState
            Return InterfaceProtocolState.Up
        End Function
        Public Function GetProtocolUpInterfaces() As IEnumerable(Of String) Implements IInterfaceInfoProvider.GetProtocolUpInterfaces
            Return New String() {"FastEthernet0/0"}
        End Function
        Public Function GetLogFormat() As Logging.ILogPrefix Implements Logging.ILogEventHandler.GetLogFormat
            Return Me
        End Function
        Public Function GetDebugFormat() As Logging.ILogPrefix Implements Logging.ILogEventHandler.GetDebugFormat
            Return Me
        End Function
        Public Function Format() As String Implements Logging.ILogPrefix.Format
            Return ""
        End Function

        Public Function SentCount(Of T)() As Integer
            SyncLock Sent
                Return Sent.OfType(Of T)().Count()
            End SyncLock
        End Function
    End Class

    <Fact>
    Public Sub Peer_OpensConfirmsComesUpOnKeepaliveAndResetsOnClose()
        Dim device As New Router
        Dim instance As New Routing.Bgp.BgpInstance("100", device)
        Dim peer As New Routing.Bgp.BgpPeer(New IPv4Address("10.0.0.2"), instance)
        peer.SetLocalAs(200)
        instance.AddPeer(peer)
        Try
            Assert.Equal(PeerState.Idle, peer.State)

            ' The open timer (3 to 5 seconds) sends the first open and makes the peer Active.
            Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
            Do While peer.State <> PeerState.Active AndAlso DateTime.Now < deadline
                Threading.Thread.Sleep(100)
            Loop
            Assert.Equal(PeerState.Active, peer.State)
            Assert.True(device.SentCount(Of OpenMessage)() >= 1)

            ' An open from another AS is refused.
            Dim wrongAs As New OpenMessage("300", 180, New IPv4Address("2.2.2.2"), 7)
            wrongAs.ProcessMessage(peer)
            Assert.Equal(PeerState.Active, peer.State)
            Assert.Contains(device.Log, Function(line) line.Contains("peer in wrong AS"))

            ' Against the higher router ID 2.2.2.2 this side confirms and waits.
            Dim open As New OpenMessage("200", 180, New IPv4Address("2.2.2.2"), 7)
            open.ProcessMessage(peer)
            Assert.Equal(PeerState.OpenConfirm, peer.State)
            Assert.Equal(1, device.SentCount(Of OpenConfirmMessage)())

            ' The keepalive brings the session up.
            Dim keepalive As New KeepaliveMessage(1)
            keepalive.ProcessMessage(peer)
            Assert.Equal(PeerState.Established, peer.State)
            Assert.Contains(device.Log, Function(line) line.Contains("%BGP-5-ADJCHANGE: neighbor 10.0.0.2 Up"))
            Assert.True(device.SentCount(Of KeepaliveMessage)() >= 1)

            ' A close from the peer takes it back to Idle.
            Dim close As New CloseMessage()
            close.ProcessMessage(peer)
            Assert.Equal(PeerState.Idle, peer.State)
        Finally
            instance.Terminate()
        End Try
    End Sub

    <Fact>
    Public Sub RouterIdChange_ResetsTheSession_AndLeavesARemovedPeerAlone()
        Dim device As New Router
        Dim instance As New Routing.Bgp.BgpInstance("100", device)
        Dim peer As New Routing.Bgp.BgpPeer(New IPv4Address("10.0.0.2"), instance)
        peer.SetLocalAs(200)
        instance.AddPeer(peer)
        Try
            Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
            Do While peer.State <> PeerState.Active AndAlso DateTime.Now < deadline
                Threading.Thread.Sleep(100)
            Loop
            Dim open As New OpenMessage("200", 180, New IPv4Address("2.2.2.2"), 7)
            open.ProcessMessage(peer)
            Dim keepalive As New KeepaliveMessage(1)
            keepalive.ProcessMessage(peer)
            Assert.Equal(PeerState.Established, peer.State)

            ' "bgp router-id" closes the session and starts it again from Idle.
            instance.SetRouterId(New IPv4Address("3.3.3.3"))
            Assert.Equal(PeerState.Idle, peer.State)
            Assert.Equal(1, device.SentCount(Of CloseMessage)())

            ' A neighbor removed with "no neighbor" sends nothing on a later change.
            instance.RemovePeer(peer)
            peer.Terminate()
            Dim sent As Integer = device.SentCount(Of BgpMessage)()
            instance.SetRouterId(New IPv4Address("4.4.4.4"))
            Assert.Equal(sent, device.SentCount(Of BgpMessage)())
        Finally
            instance.Terminate()
        End Try
    End Sub

    <Fact>
    Public Sub ExternalPeer_WithDisableConnectedCheck_SendsItsOpenToANeighborNotDirectlyConnected()
        Dim device As New Router With {.Connected = False}
        Dim instance As New Routing.Bgp.BgpInstance("100", device)
        Dim peer As New Routing.Bgp.BgpPeer(New IPv4Address("10.0.0.2"), instance)
        peer.SetLocalAs(200)
        peer.SetConnectedCheck(AdminState.Disabled)
        instance.AddPeer(peer)
        Try
            Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
            Do While device.SentCount(Of OpenMessage)() = 0 AndAlso DateTime.Now < deadline
                Threading.Thread.Sleep(100)
            Loop
            Assert.True(device.SentCount(Of OpenMessage)() >= 1)
        Finally
            instance.Terminate()
        End Try
    End Sub

End Class
