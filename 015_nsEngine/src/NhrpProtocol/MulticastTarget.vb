' Holds one static multicast destination given by its NBMA address. ClientNbmaAddress reads
' through the NbmaAddress property, so it always reflects the latest value set.
Imports nsEngine

Namespace NhrpProtocol

    Partial Public Class MulticastTarget : Implements Nhrp.IRouteInfo
        Public Sub New(ByVal nbmaAddress As IPv4Address)
            Me.NbmaAddress = nbmaAddress
        End Sub
        Public Property NbmaAddress() As IPv4Address
            Get
                Return Me._NbmaAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._NbmaAddress = value
            End Set
        End Property
        Public ReadOnly Property ClientNbmaAddress() As IPv4Address  'Reference
            Get
                Return Me.NbmaAddress
            End Get
        End Property

#Region " Private members "

        Dim _NbmaAddress As IPv4Address

#End Region

    End Class

End Namespace
