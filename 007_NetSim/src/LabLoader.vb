' Loads a lab into the simulation engine on a BackgroundWorker in a fixed order: topology text,
' then the command database, then the network and router configurations. Each stage moves Current
' forward against a Total of 2 + router count + 1. The engine's LoadingProgress events advance
' Current once per device. On completion exactly one of ErrorOccured or Complete is raised.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports NetsimUpdater
Imports System.ComponentModel

Public Class LabLoader : Implements IProgressOperation

    Private mEngine As nsEngine.clsMain
    Private mLab As NetSim.Data.Sim

    Public Sub New()

    End Sub

    Public Sub New(ByRef pEngine As nsEngine.clsMain, pLab As NetSim.Data.Sim)
        mEngine = pEngine
        mLab = pLab

        ' Example: three routers give Total 6. Steps 1 and 2 are the topology and command
        ' database, device reports 1 to 3 map to 3 to 5, and 6 is set when done.
        Me.Total = 2 + mLab.Rtrs.Count + 1
    End Sub

    Public Event Complete() Implements IThreadedOperation.Complete
    Public Event ProgressChanged() Implements IProgressOperation.ProgressChanged
    Public Event ProgressTotalChanged() Implements IProgressOperation.ProgressTotalChanged
    Public Event CurrentTaskChanged() Implements IProgressOperation.CurrentTaskChanged
    Public Event ErrorOccured(pError As String) Implements IProgressOperation.ErrorOccured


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
        mWorker = New System.ComponentModel.BackgroundWorker
        ' This worker never calls ReportProgress, so WorkerReportsProgress is left at its default.
        mWorker.RunWorkerAsync()
    End Sub

    Public Sub Cancel() Implements IProgressOperation.Cancel

    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        ' A failure in any stage of DoWork arrives here as e.Error and is passed on only through
        ' ErrorOccured, so Complete is not raised for it.
        If e.Error IsNot Nothing Then
            RaiseEvent ErrorOccured(e.Error.Message)
        Else
            RaiseEvent Complete()
        End If
    End Sub

    Private Sub mWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
        Me.Current = 1
        Me.CurrentTask = "Loading topology"
        ' The lab keeps its parts as bytes and the engine takes text, decoded as ASCII, which
        ' turns any byte above 127 into "?".
        mEngine.LoadTopologyFromMemory(Encoding.ASCII.GetString(mLab.Topology.Data))
        Me.Current = 2
        Me.CurrentTask = "Initializing command database"
        mEngine.Load()

        ' With no routers this whole block is skipped, so the Nwc configuration is not loaded
        ' either.
        If mLab.Rtrs.Count > 0 Then
            ' Rtrs.Count is the upper index, so the array has Count + 1 slots. Slot 0 holds the
            ' Nwc data and slots 1 to Count hold the routers, with router i taken from Rtrs(i -
            ' 1).
            Dim labConfigs(mLab.Rtrs.Count) As String
            labConfigs(0) = Encoding.ASCII.GetString(mLab.Nwc.Data)

            'init array of router configs from lab file
            For i As Integer = 1 To mLab.Rtrs.Count
                labConfigs(i) = Encoding.ASCII.GetString(mLab.Rtrs(i - 1).Data)
            Next

            'load configurations from array
            AddHandler mEngine.LoadingProgress, AddressOf Me.LoadProgressUpdate
            ' The Finally removes the handler even if loading throws, so a later load on the same
            ' engine doesn't also drive this loader's progress.
            Try
                mEngine.LoadNetworkConfigurations2(labConfigs)
            Finally
                RemoveHandler mEngine.LoadingProgress, AddressOf Me.LoadProgressUpdate
            End Try
        End If

        ' Jumps to Total so progress ends full whatever the last device report was.
        Me.Current = Me.mTotal
        Me.CurrentTask = "Done!"
    End Sub

    Private Sub LoadProgressUpdate(pDevice As Integer)
        ' The 2 skips past the topology and command database steps. Device 1 of 3 gives Current 3
        ' and the text "Loading device configuration 1 of 3".
        Me.Current = 2 + pDevice
        Me.CurrentTask = "Loading device configuration " & pDevice & " of " & mLab.Rtrs.Count
    End Sub

End Class
