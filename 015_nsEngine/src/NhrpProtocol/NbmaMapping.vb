' Pairs a destination protocol address with the NBMA address that reaches it, forming one static
' mapping that FindMappingByDestination searches by destination.
Imports System.Net.IPAddress
Imports nsEngine

Namespace NhrpProtocol

    Public Class NbmaMapping
        ''' <summary>
        ''' Both addresses are stored as given and can be replaced later through the property
        ''' setters.
        ''' </summary>
        Public Sub New(ByVal destinationAddress As IPv4Address, ByVal nbmaAddress As IPv4Address)
            Me.DestinationAddress = destinationAddress
            Me.NbmaAddress = nbmaAddress
        End Sub
        Public Property DestinationAddress() As IPv4Address 'static
            Get
                Return Me._DestinationAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._DestinationAddress = value
            End Set
        End Property
        Public Property NbmaAddress() As IPv4Address
            Get
                Return Me._NbmaAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._NbmaAddress = value
            End Set
        End Property

#Region " Private members "

        Dim _DestinationAddress As IPv4Address
        Dim _NbmaAddress As IPv4Address

#End Region

    End Class


End Namespace
