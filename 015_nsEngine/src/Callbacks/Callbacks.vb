' Three single-method generic contracts: one tests an item, one handles it, and one consumes it.
Namespace Callbacks
    Friend Interface IFilter(Of T)
        Function Matches(ByVal item As T) As Boolean
    End Interface

    Friend Interface IHandler(Of T)
        Sub Handle(ByVal item As T)
    End Interface

    Friend Interface IConsumer(Of T)
        Sub Consume(ByVal item As T)
    End Interface
End Namespace
