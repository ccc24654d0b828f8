' Initializes the engine's command parser on a background thread while reporting progress for a
' splash or progress display. Start launches the worker. DoWork sets Current to 1, calls
' InitializeParser, then sets Current to Total (fixed at 2), and updates CurrentTask at each step.
' RunWorkerCompleted passes any exception on through ErrorOccured and then raises Complete.
' Because the property setters run inside DoWork, ProgressChanged and CurrentTaskChanged are
' raised on the worker thread, so their handlers must marshal to the UI themselves.
Imports System.ComponentModel

Public Class ParserLoader
    Implements IProgressOperation
    Implements IThreadedOperation

    Private WithEvents mWorker As BackgroundWorker
    Private mEngineSysCheck As nsEngine.SystemManager

    Public Sub New(ByVal pEngineSysCheck As nsEngine.SystemManager)
        mEngineSysCheck = pEngineSysCheck
    End Sub

#Region "Events"
    Public Event Complete() Implements IThreadedOperation.Complete
#End Region

#Region "Methods"
    Public Sub Cancel() Implements IThreadedOperation.Cancel
        If mWorker IsNot Nothing Then mWorker.CancelAsync()
    End Sub

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker()
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub
#End Region

    Private Sub mWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
        Me.Current = 1
        Me.CurrentTask = "Initializing command database"
        ' With no system manager this step is skipped, yet progress still reaches 2 of 2 and reads
        ' Done!.
        If mEngineSysCheck IsNot Nothing Then mEngineSysCheck.InitializeParser()
        Me.Current = Me.Total
        Me.CurrentTask = "Done!"
    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        ' BackgroundWorker catches an exception thrown in DoWork and hands it over as e.Error.
        ' Only its message is passed on, and Complete follows either way.
        If e.Error IsNot Nothing Then RaiseEvent ErrorOccured(e.Error.Message)
        RaiseEvent Complete()
    End Sub

#Region "IProgressOperation"
    Private mCurrentTaskNumber As Integer

    Public Property Current As Integer Implements IProgressOperation.Current
        Get
            Return mCurrentTaskNumber
        End Get
        Set(value As Integer)
            mCurrentTaskNumber = value
            RaiseEvent ProgressChanged()
        End Set
    End Property

    Private mCurrentTask As String
    Public Property CurrentTask As String Implements IProgressOperation.CurrentTask
        Get
            Return mCurrentTask
        End Get
        Set(value As String)
            mCurrentTask = value
            RaiseEvent CurrentTaskChanged()
        End Set
    End Property

    Public Event CurrentTaskChanged() Implements IProgressOperation.CurrentTaskChanged
    Public Event ProgressChanged() Implements IProgressOperation.ProgressChanged
    Public Event ProgressTotalChanged() Implements IProgressOperation.ProgressTotalChanged
    Public Event ErrorOccured(ByVal pError As String) Implements IProgressOperation.ErrorOccured

    ''' <summary>
    ''' Fixed at 2 so that the two progress steps read as 1 of 2 and 2 of 2. Assignments are
    ''' ignored.
    ''' </summary>
    Public Property Total As Integer Implements IProgressOperation.Total
        Get
            Return 2
        End Get
        Set(value As Integer)
        End Set
    End Property
#End Region

End Class
