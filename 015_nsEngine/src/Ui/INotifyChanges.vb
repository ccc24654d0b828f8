' A single event that reports collection changes through the standard
' NotifyCollectionChangedEventArgs.
Namespace Ui
    Public Interface INotifyChanges
        Event CollectionChanged As EventHandler(Of System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    End Interface
End Namespace
