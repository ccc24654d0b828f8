' Event arguments that carry one interface binder object to handlers as the packet.
Namespace NhrpProtocol

    Public Class PacketEventArgs : Inherits EventArgs

        ''' <summary>
        ''' A null packet is rejected at construction with ArgumentNullException.
        ''' </summary>
        Public Sub New(ByVal packet As Api.InterfaceBinderBase)
            If packet Is Nothing Then
                Throw New ArgumentNullException("packet")
            End If
            Me.Packet = packet
        End Sub
        Public Property Packet() As Api.InterfaceBinderBase
            Get
                Return Me._Packet
            End Get
            Set(ByVal value As Api.InterfaceBinderBase)
                Me._Packet = value
            End Set
        End Property

#Region " Private members "

        Dim _Packet As Api.InterfaceBinderBase

#End Region

    End Class

End Namespace
