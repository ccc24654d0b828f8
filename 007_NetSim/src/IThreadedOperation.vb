''' <summary>
''' interface used to describe and operation that is down in a seperate thread
''' </summary>
''' <remarks></remarks>
Public Interface IThreadedOperation

    ''' <summary>
    ''' delegate for the handler called when the operation is complete
    ''' </summary>
    ''' <remarks></remarks>
    Delegate Sub CompleteEventHandler()

    ''' <summary>
    ''' raised once when the operation has finished
    ''' </summary>
    Event Complete As CompleteEventHandler

    ''' <summary>
    ''' starts the operation and creates the appropriate thread/task
    ''' </summary>
    ''' <remarks></remarks>
    Sub Start()

    ''' <summary>
    ''' Cancel the current operation (must be implemented)
    ''' </summary>
    ''' <remarks></remarks>
    Sub Cancel()
End Interface
