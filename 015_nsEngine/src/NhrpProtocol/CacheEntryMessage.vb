' Carries one NBMA mapping as a negatable configuration change; NhrpClient.ProcessConfigChange
' adds, updates or deletes the mapping by destination address according to Negated.
Imports Api

Namespace NhrpProtocol

    Public Class CacheEntryMessage
        Inherits NegatableFlag

        Private _Mapping As NbmaMapping

        Public Sub New()
        End Sub

        Public Property Mapping() As NbmaMapping
            Get
                Return _Mapping
            End Get
            Set(ByVal value As NbmaMapping)
                _Mapping = value
            End Set
        End Property

    End Class

End Namespace
