' Event data naming the NextHop added to or removed from a NextHopTable; NhrpClient casts it to
' CacheEntry and re-raises it inside PeerEventArgs.
Namespace NhrpProtocol

    Public Class NextHopEventArgs
        Inherits EventArgs

        Private _NextHop As NextHop

        Public Property NextHop() As NextHop
            Get
                Return _NextHop
            End Get
            Set(ByVal value As NextHop)
                _NextHop = value
            End Set
        End Property

        Public Sub New(ByVal nextHop As NextHop)
            Me.NextHop = nextHop
        End Sub

    End Class

End Namespace
