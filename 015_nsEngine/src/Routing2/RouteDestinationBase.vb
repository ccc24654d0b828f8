Namespace Routing2
    ''' <summary>
    ''' Base for an entry that is keyed by its destination.
    ''' </summary>
    ''' <remarks></remarks>
    Friend MustInherit Class RouteDestinationBase(Of TAddressFamily)
        ''' <summary>
        ''' This is assigned only in the constructor, so the destination cannot be swapped later and
        ''' can serve as a key.
        ''' </summary>
        Protected ReadOnly _destination As TAddressFamily
        Public ReadOnly Property Destination As TAddressFamily
            Get
                Return _destination
            End Get
        End Property

        Public Sub New(ByVal destination As TAddressFamily)
            Me._destination = destination
        End Sub

    End Class
End Namespace
