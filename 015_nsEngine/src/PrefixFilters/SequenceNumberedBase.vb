Imports Api

Namespace PrefixFilters
    ''' <summary>
    ''' Abstract base that adds an optional sequence number to NegatableFlag. The constructor is
    ''' protected, so only derived classes can create instances.
    ''' </summary>
    Friend MustInherit Class SequenceNumberedBase
        Inherits NegatableFlag

        ''' <summary>
        ''' Nothing means no sequence number has been given.
        ''' </summary>
        Private _SequenceNumber As Integer?

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' The setter accepts any value, including Nothing and negative numbers, without a range
        ''' check.
        ''' </summary>
        Public Property SequenceNumber As Integer?
            Get
                Return _SequenceNumber
            End Get
            Set(ByVal value As Integer?)
                _SequenceNumber = value
            End Set
        End Property
    End Class
End Namespace
