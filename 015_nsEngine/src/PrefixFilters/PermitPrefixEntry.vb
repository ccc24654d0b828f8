' Defines a prefix entry whose action is "permit"; both constructors pass their arguments
' unchanged to PrefixEntry.
Imports nsEngine

Namespace PrefixFilters
    Friend Class PermitPrefixEntry
        Inherits PrefixEntry

        Public Sub New(ByVal network As IPv4Address, ByVal prefixLength As Integer)
            MyBase.New(network, prefixLength)
        End Sub

        ''' <summary>
        ''' Nullable bounds let a caller leave the minimum or maximum prefix length unset by passing
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByVal network As IPv4Address, ByVal prefixLength As Integer, ByVal minimumPrefixLength As Nullable(Of Integer), ByVal maximumPrefixLength As Nullable(Of Integer))
            MyBase.New(network, prefixLength, minimumPrefixLength, maximumPrefixLength)
        End Sub

        Protected Overrides ReadOnly Property Action() As String
            Get
                ' Returning this fixed word is the only behavior that sets this entry apart from
                ' PrefixEntry.
                Return "permit"

            End Get
        End Property
    End Class

End Namespace
