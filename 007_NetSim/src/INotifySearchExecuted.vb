''' <summary>
''' Lets a type raise SearchExecuted with SearchExecutedEventArgs to its subscribers.
''' </summary>
Public Interface INotifySearchExecuted
    Event SearchExecuted As EventHandler(Of SearchExecutedEventArgs)
End Interface
