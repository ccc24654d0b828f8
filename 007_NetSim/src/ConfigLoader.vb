Imports System.ComponentModel

''' <summary>
''' Loads an exported network configuration (.nwc and the device files beside it) into the running
''' engine on a worker thread, reporting one step per device.
''' </summary>
Public Class ConfigLoader
    Implements IProgressOperation

    Private WithEvents mWorker As BackgroundWorker
    Private ReadOnly mEngine As nsEngine.clsMain
    Private ReadOnly mFilePath As String

    Public Event Complete() Implements IThreadedOperation.Complete
    Public Event ProgressChanged() Implements IProgressOperation.ProgressChanged
    Public Event ProgressTotalChanged() Implements IProgressOperation.ProgressTotalChanged
    Public Event CurrentTaskChanged() Implements IProgressOperation.CurrentTaskChanged
    Public Event ErrorOccured(ByVal pError As String) Implements IProgressOperation.ErrorOccured

    Public Sub New(ByVal pEngine As nsEngine.clsMain, ByVal pFilePath As String)
        mEngine = pEngine
        mFilePath = pFilePath
        Total = pEngine.Total_Devices
    End Sub

    Public Property Current As Integer Implements IProgressOperation.Current
        Get
            Return mCurrent
        End Get
        Set(value As Integer)
            mCurrent = value
            RaiseEvent ProgressChanged()
        End Set
    End Property
    Private mCurrent As Integer

    Public Property Total As Integer Implements IProgressOperation.Total
        Get
            Return mTotal
        End Get
        Set(value As Integer)
            mTotal = value
            RaiseEvent ProgressTotalChanged()
        End Set
    End Property
    Private mTotal As Integer

    Public Property CurrentTask As String Implements IProgressOperation.CurrentTask
        Get
            Return mCurrentTask
        End Get
        Set(value As String)
            mCurrentTask = value
            RaiseEvent CurrentTaskChanged()
        End Set
    End Property
    Private mCurrentTask As String

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker()
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub

    Public Sub Cancel() Implements IThreadedOperation.Cancel
        If mWorker IsNot Nothing Then mWorker.CancelAsync()
    End Sub

    Private Sub mWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles mWorker.DoWork
        CurrentTask = "Loading configurations"
        AddHandler mEngine.LoadingProgress, AddressOf LoadProgressUpdate
        Try
            If Not mEngine.Load_Multi_Device_Configs(mFilePath) Then
                RaiseEvent ErrorOccured(String.Format("'{0}' could not be loaded.", mFilePath))
            End If
        Finally
            RemoveHandler mEngine.LoadingProgress, AddressOf LoadProgressUpdate
        End Try
        Current = Total
        CurrentTask = "Done!"
    End Sub

    Private Sub LoadProgressUpdate(ByVal pFinished As Integer)
        Current = pFinished
        CurrentTask = "Loading device configuration " & pFinished & " of " & Total
    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        If e.Error IsNot Nothing Then RaiseEvent ErrorOccured(e.Error.Message)
        RaiseEvent Complete()
    End Sub

End Class
