' Collects binders under a lock and raises Changed outside the lock after each Enqueue; Flush
' appends every queued binder to the caller's list and empties the queue in one locked step.
Namespace Api
Public Class BufferedNotifier
    Inherits NotifierBase
    Private pollingQueue As New List(Of InterfaceBinderBase)
    Private listLock As New Object
    Public Overrides Sub Flush(ByVal target As List(Of InterfaceBinderBase))
        SyncLock listLock
            target.AddRange(pollingQueue)
            pollingQueue.Clear()
        End SyncLock
    End Sub
    Public Overrides Sub Enqueue(ByVal reg As InterfaceBinderBase)
        SyncLock listLock
            pollingQueue.Add(reg)
        End SyncLock
        RaiseChanged()
    End Sub
End Class
End Namespace
