Imports System.ComponentModel
Imports System.Windows.Threading

''' <summary>
''' Lets code that takes a Windows Forms style ISynchronizeInvoke (timers, the engine) marshal its
''' calls onto a WPF Dispatcher thread.
''' </summary>
Public Class DispatcherWinFormsCompatAdapter
    Implements ISynchronizeInvoke

    Private ReadOnly mDispatcher As Dispatcher

    Public Sub New(pDispatcher As Dispatcher)
        mDispatcher = pDispatcher
    End Sub

    Public ReadOnly Property InvokeRequired As Boolean Implements ISynchronizeInvoke.InvokeRequired
        Get
            Return Not mDispatcher.CheckAccess()
        End Get
    End Property

    Public Function BeginInvoke(method As [Delegate], args() As Object) As IAsyncResult Implements ISynchronizeInvoke.BeginInvoke
        Return New DispatcherAsyncResult(mDispatcher.BeginInvoke(method, If(args, New Object() {})))
    End Function

    Public Function EndInvoke(result As IAsyncResult) As Object Implements ISynchronizeInvoke.EndInvoke
        Dim lOperation = DirectCast(result, DispatcherAsyncResult).Operation
        lOperation.Wait()
        Return lOperation.Result
    End Function

    Public Function Invoke(method As [Delegate], args() As Object) As Object Implements ISynchronizeInvoke.Invoke
        If mDispatcher.CheckAccess() Then
            Return method.DynamicInvoke(args)
        End If
        Return mDispatcher.Invoke(method, If(args, New Object() {}))
    End Function

    ''' <summary>
    ''' The IAsyncResult of a call queued on the dispatcher.
    ''' </summary>
    Private Class DispatcherAsyncResult
        Implements IAsyncResult

        Public ReadOnly Operation As DispatcherOperation
        Private ReadOnly mDone As New Threading.ManualResetEvent(False)

        Public Sub New(pOperation As DispatcherOperation)
            Operation = pOperation
            AddHandler pOperation.Completed, Sub() mDone.Set()
            AddHandler pOperation.Aborted, Sub() mDone.Set()
            If pOperation.Status = DispatcherOperationStatus.Completed OrElse pOperation.Status = DispatcherOperationStatus.Aborted Then mDone.Set()
        End Sub

        Public ReadOnly Property AsyncState As Object Implements IAsyncResult.AsyncState
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property AsyncWaitHandle As Threading.WaitHandle Implements IAsyncResult.AsyncWaitHandle
            Get
                Return mDone
            End Get
        End Property

        Public ReadOnly Property CompletedSynchronously As Boolean Implements IAsyncResult.CompletedSynchronously
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsCompleted As Boolean Implements IAsyncResult.IsCompleted
            Get
                Return Operation.Status = DispatcherOperationStatus.Completed OrElse Operation.Status = DispatcherOperationStatus.Aborted
            End Get
        End Property
    End Class
End Class
