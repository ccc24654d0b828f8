' Runs a lab content download on a BackgroundWorker and reports it through the IProgressOperation
' members. Start creates the worker. DoWork asks the updater for an update list for the product
' SKUs. When a list comes back, the updater's LabUpdateStatusChanged events are forwarded into
' Current and CurrentTask while DownloadUpdates runs. When the worker finishes, its result becomes
' one message and both completion events are raised. Total is fixed at 100, so progress values
' from the updater are measured against that.
Imports System.ComponentModel
Imports NetsimUpdater

Public Class LabDownloader : Implements IProgressOperation

    Private WithEvents _nsLabUpdater As nsLabUpdater
    Private _productSkus As List(Of String)

    Public Sub New(pNsLabUpdater As nsLabUpdater, pProductSkus As List(Of String))
        _nsLabUpdater = pNsLabUpdater
        _productSkus = pProductSkus
        ' Set before anyone can subscribe, so the ProgressTotalChanged raised here reaches no
        ' listener.
        Me.Total = 100
    End Sub
    Public Sub New(SqlCeConnectionString As String, pProductSkus As List(Of String))
        ' Builds its own updater from the connection string, while the other constructor keeps the
        ' caller's instance.
        _nsLabUpdater = New nsLabUpdater(SqlCeConnectionString)
        _productSkus = pProductSkus
        Me.Total = 100
    End Sub


    ''' <summary>
    ''' Carries the outcome text. The parameterless Complete_2 is what IThreadedOperation consumers
    ''' see, and both fire together.
    ''' </summary>
    Public Event Complete(message As String)

    Private Event Complete_2() Implements IThreadedOperation.Complete
    Public Event ProgressChanged() Implements IProgressOperation.ProgressChanged
    Public Event ProgressTotalChanged() Implements IProgressOperation.ProgressTotalChanged
    Public Event CurrentTaskChanged() Implements IProgressOperation.CurrentTaskChanged

    Private WithEvents mWorker As System.ComponentModel.BackgroundWorker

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

    Public Sub Start() Implements IProgressOperation.Start
        ' Each call makes a new worker. Because the field is WithEvents, assigning it moves the
        ' Handles wiring to the new worker and drops it from any earlier one.
        mWorker = New System.ComponentModel.BackgroundWorker
        ' Needed because LoadProgressUpdate calls ReportProgress, which throws unless this is
        ' True.
        mWorker.WorkerReportsProgress = True
        mWorker.RunWorkerAsync()
    End Sub

    Public Sub Cancel() Implements IProgressOperation.Cancel

    End Sub

    Public Property NsLabUpdater As nsLabUpdater
        Get
            Return _nsLabUpdater
        End Get
        Set(value As nsLabUpdater)
            _nsLabUpdater = value
        End Set
    End Property

    Public Property ProductSkus As List(Of String)
        Get
            Return _productSkus
        End Get
        Set(value As List(Of String))
            _productSkus = value
        End Set
    End Property

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        Dim message As String
        ' Cancellation is tested before errors, then success, so exactly one message is chosen.
        ' Complete is raised before Complete_2.
        If e.Cancelled Then
            message = "Operation cancelled by user."
        ElseIf e.Error IsNot Nothing Then
            message = e.Error.Message
        Else
            message = "Operation complete."
        End If
        RaiseEvent Complete(message)
        RaiseEvent Complete_2()
    End Sub

    Private Sub mWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
        ' These setters run on the worker thread, so ProgressChanged and CurrentTaskChanged are
        ' raised there, not on the thread that called Start.
        Current = 1
        CurrentTask = "Searching for product content..."

        Dim xmlData As List(Of List(Of String)) = _nsLabUpdater.CreateUpdateList(_productSkus)

        ' A Nothing list skips the download and still ends with "Operation complete.".
        If (xmlData IsNot Nothing) Then
            AddHandler _nsLabUpdater.LabUpdateStatusChanged, AddressOf Me.LoadProgressUpdate
            ' The Finally detaches the handler even when DownloadUpdates throws, so a reused
            ' updater doesn't call this instance twice per event on a later run. The exception
            ' still reaches RunWorkerCompleted as e.Error.
            Try
                _nsLabUpdater.DownloadUpdates(xmlData)
            Finally
                RemoveHandler _nsLabUpdater.LabUpdateStatusChanged, AddressOf Me.LoadProgressUpdate
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns False and changes nothing when there is no updater; otherwise sets the updater's
    ''' proxy and returns True.
    ''' </summary>
    Public Function SetProxy(pProxy As nsProxy) As Boolean
        If _nsLabUpdater IsNot Nothing Then
            _nsLabUpdater.Proxy = pProxy
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Example: an update of (40, "Downloading") gives Current 40 of Total 100, with that status as
    ''' CurrentTask.
    ''' </summary>
    Private Sub LoadProgressUpdate(progress As Integer, status As String)
        mWorker.ReportProgress(progress, status)
        Me.Current = progress
        Me.CurrentTask = status
    End Sub

    Public Event ErrorOccured(pError As String) Implements IProgressOperation.ErrorOccured
End Class
