' Loads the news list on a background thread. Start runs GetNewsFeed for the stored user on a
' BackgroundWorker, DoWork keeps the resulting item nodes in mNewsFeed, and RunWorkerCompleted
' raises Complete. NewsList holds Nothing until the worker has finished, so it should be read only
' after Complete.
Imports System.Xml
Imports System.ComponentModel
Imports CytaFen

Public Class NewsLoader
    Implements IThreadedOperation

    Private Const IsRssWorking As Boolean = False

    Private WithEvents mWorker As BackgroundWorker
    Private mNewsFeed As XmlNodeList
    Private mUser As User

    Public Sub New(ByVal pUser As User)
        mUser = pUser
    End Sub

#Region "Events"
    Public Event Complete() Implements IThreadedOperation.Complete
#End Region

#Region "Methods"
    Public Sub Cancel() Implements IThreadedOperation.Cancel
        ' Before Start has been called there is no worker, so Cancel does nothing.
        If mWorker IsNot Nothing Then mWorker.CancelAsync()
    End Sub

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker()
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property NewsList As XmlNodeList
        Get
            Return Me.mNewsFeed
        End Get
    End Property
#End Region

    Private Sub mBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
        Me.mNewsFeed = GetNewsFeed(mUser)
    End Sub

    ''' <summary>
    ''' BackgroundWorker raises RunWorkerCompleted even when DoWork throws, so Complete is raised
    ''' once for each Start.
    ''' </summary>
    Private Sub mBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        RaiseEvent Complete()
    End Sub

    Public Shared Function GetNewsFeed(ByVal pUser As User) As XmlNodeList
        Dim mXmlDoc_RSS As New XmlDocument()
        ' With no resolver, loading does not fetch external DTDs or entities that the file refers
        ' to.
        mXmlDoc_RSS.XmlResolver = Nothing
        Dim nodes As XmlNodeList
        'read the document for the RSSFeed
        Try
            Dim BlankRssFilePath As String = My.Application.Info.DirectoryPath & "\BlankRss.txt"
            mXmlDoc_RSS.Load(BlankRssFilePath)
            ' Every <item> element anywhere in the document becomes one node. If loading throws,
            ' nodes stays Nothing and Nothing is returned.
            nodes = mXmlDoc_RSS.GetElementsByTagName("item")
        Catch ex As Exception
            Application.HandleException(New NewsLoader(pUser), ex)
        End Try

        Return nodes
    End Function

End Class
