' Holds an unsigned 32-bit network identifier in a NegatableFlag message, so the same value can be
' sent either as set or as negated.
Imports Api

Namespace NhrpProtocol

    Public Class NetworkIdMessage
        Inherits NegatableFlag

        Private _NetworkID As UInteger

        Public Sub New()
        End Sub

        Public Property NetworkId() As UInteger
            Get
                Return _NetworkID
            End Get
            Set(ByVal value As UInteger)
                _NetworkID = value
            End Set
        End Property

    End Class

End Namespace
