' Carries a MulticastTarget as a negatable state change; NhrpClient.ProcessStateChange adds or
' removes the target, matched by its NbmaAddress, according to Negated.
Imports Api

Namespace NhrpProtocol

    Public Class RouteEntryMessage
        Inherits NegatableFlag

        Private _Mapping As MulticastTarget

        Public Sub New()
        End Sub

        Public Property Mapping() As MulticastTarget
            Get
                Return _Mapping
            End Get
            Set(ByVal value As MulticastTarget)
                _Mapping = value
            End Set
        End Property

    End Class

End Namespace
