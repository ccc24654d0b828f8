' Loads the start-page lists on a background thread: recent labs, saved labs, recent devices and
' saved topologies, each read from its own XML file. DoWork fills all four fields and drops saved
' labs and saved topologies whose files have been deleted. RunWorkerCompleted then raises
' Complete. The four properties hold Nothing until the worker has run, so callers should read them
' after Complete.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization

Public Class RecentLoader
    Implements IThreadedOperation
    Private WithEvents mWorker As BackgroundWorker

    Private mRecentLabItems As LimitedObservableCollection(Of RecentLabItem)
    Private mSavedLabItems As LimitedObservableCollection(Of SavedFileItem)

    Private mRecentDevices As LimitedObservableCollection(Of Selnero.NetworkDesigner.Miscellaneous.RecentDevice)
    Private mSavedTopologies As LimitedObservableCollection(Of SavedFileItem)

    Public Sub New()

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

    Public ReadOnly Property RecentLabs() As LimitedObservableCollection(Of RecentLabItem)
        Get
            Return mRecentLabItems
        End Get
    End Property

    Public ReadOnly Property SavedLabs() As LimitedObservableCollection(Of SavedFileItem)
        Get
            Return mSavedLabItems
        End Get
    End Property

    Public ReadOnly Property RecentDevices() As LimitedObservableCollection(Of Selnero.NetworkDesigner.Miscellaneous.RecentDevice)
        Get
            Return mRecentDevices
        End Get
    End Property

    Public ReadOnly Property SavedTopologies() As LimitedObservableCollection(Of SavedFileItem)
        Get
            Return mSavedTopologies
        End Get
    End Property

    Private Sub mWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
        ' Recent labs and recent devices are not checked against the disk. Only the two saved-file
        ' lists are pruned.
        mRecentLabItems = RecentLabItem.ReturnRecentLabItemsFromXmlFile(Common.MyRecentLabsDirectory())
        mSavedLabItems = SavedFileItem.ReturnSavedFileItemsFromXmlFile(Common.MySavedLabsDirectory())
        RemoveFilesNoLongerExist(mSavedLabItems)

        mRecentDevices = Common.ReturnRecentDevicesFromXmlFile(Common.MyRecentDevicesDirectory())
        mSavedTopologies = SavedFileItem.ReturnSavedFileItemsFromXmlFile(Common.MySavedTopologiesDirectory())
        RemoveFilesNoLongerExist(mSavedTopologies)
    End Sub

    Private Sub RemoveFilesNoLongerExist(ByVal pFiles As LimitedObservableCollection(Of SavedFileItem))
        ' Walking backward keeps RemoveAt from shifting entries not yet visited. With [A, B, C]
        ' and B missing, i=2 keeps C, i=1 removes B and leaves [A, C], and i=0 keeps A. Going
        ' forward, the removal would move C into index 1 and the loop would skip it.
        For i As Integer = pFiles.Count - 1 To 0 Step -1
            If Not IO.File.Exists(pFiles(i).FullPath) Then
                pFiles.RemoveAt(i)
            End If
        Next
    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        RaiseEvent Complete()

    End Sub

End Class
