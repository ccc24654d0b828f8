' Runs the font lookups on a background thread so the caller is not blocked. Start launches a
' cancellable BackgroundWorker whose DoWork calls the two Common font methods. RunWorkerCompleted
' then raises Complete.
Imports System
Imports System.ComponentModel

''' <summary>
''' Asyncronously fetch monospaced fonts
''' </summary>
''' <remarks></remarks>
Public Class FontFetchWorker
    Implements IThreadedOperation

    Private WithEvents mWorker As BackgroundWorker
    Public Event Complete() Implements IThreadedOperation.Complete


    Public Sub Cancel() Implements IThreadedOperation.Cancel
        If (mWorker IsNot Nothing) Then
            mWorker.CancelAsync()
        End If
    End Sub

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub

    Private Sub mWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork

        ' The return values are ignored. The worker exists only to have these calls run before
        ' Complete fires.
        Common.UsableFixedWidthFonts()
        Common.UsableFonts()

    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        RaiseEvent Complete()
    End Sub

End Class
