Imports System.ComponentModel
Imports NetsimUpdater

''' <summary>
''' Asks, on a worker thread, whether the updater (UpdaterUI.exe) has anything to install: program
''' files newer than this installation's manifest, or lab content for the user's products. The
''' update itself is installed by the updater, which the main window starts when it closes for an
''' update.
''' </summary>
Public Class UpdateCheckWorker
    Implements IThreadedOperation

    Private WithEvents mWorker As BackgroundWorker
    Private ReadOnly mProductVersion As nsEngine.Activation.ProductVersionType
    Private ReadOnly mProductSkus As List(Of String)
    Private ReadOnly mUser As User
    Private mIsUpdate As Boolean

    Public Event Complete() Implements IThreadedOperation.Complete

    Public Sub New(ByVal pProductVersion As nsEngine.Activation.ProductVersionType, ByVal pProductSkus As List(Of String), ByVal pUser As User)
        mProductVersion = pProductVersion
        mProductSkus = pProductSkus
        mUser = pUser
    End Sub

    ''' <summary>
    ''' Set once Complete has been raised.
    ''' </summary>
    Public ReadOnly Property IsUpdate As Boolean
        Get
            Return mIsUpdate
        End Get
    End Property

    Public Sub Cancel() Implements IThreadedOperation.Cancel
        If mWorker IsNot Nothing Then mWorker.CancelAsync()
    End Sub

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker()
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' The program files are compared the way the updater compares them, with the same settings;
    ''' a check that fails counts as no update.
    ''' </summary>
    Private Sub mWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles mWorker.DoWork
        Application.Logger.Info(String.Format("Checking for updates; version '{0}', user '{1}'", mProductVersion, mUser.Email))
        Try
            Dim lApplicationUpdater As New nsApplicationUpdater With {
                .ManifestURL = My.Settings.ManifestURL,
                .CommonAppDataEnvironmentVariable = My.Settings.nsAppDataEnvironmentVariable,
                .BinEnvironmentVariable = My.Settings.nsProgramFilesEnvironmentVariable,
                .CommonAppDataPath = IO.Path.GetDirectoryName(Common.MyCommonApplicationDataDirectory()),
                .ApplicationPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)}
            mIsUpdate = lApplicationUpdater.CreateUpdateList().Count > 0
        Catch ex As Exception
            Application.Logger.Warn("Could not check for program updates: " & ex.Message)
        End Try
        If mIsUpdate Then Return
        Try
            Dim lLabUpdater As New nsLabUpdater(Common.MyStandardDBConnectionString())
            Dim lLabUpdates As List(Of List(Of String)) = lLabUpdater.CreateUpdateList(mProductSkus)
            mIsUpdate = lLabUpdates IsNot Nothing AndAlso lLabUpdates.Count > 0
        Catch ex As Exception
            Application.Logger.Warn("Could not check for lab updates: " & ex.Message)
        End Try
    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        RaiseEvent Complete()
    End Sub

End Class
