' Keeps a local SQL CE lab database in step with the LabAccess service. CreateUpdateList sends
' serialized product SKUs to the service, gets back database descriptors, and has nsDBClientSync
' turn them into a list of string lists, stored in _updateList. DownloadUpdates sends that list
' back, receives the records as bytes and has nsDBClientSync write them into the database,
' reporting progress through LabUpdateStatusChanged. The nsDBClientSync instance is created either
' by the one-argument constructor or lazily by CreateUpdateList, so one of them must run before a
' download. Setting Proxy changes the process-wide default web proxy that the service client uses.
Imports NetsimUpdaterShared
Imports System.Data.SqlServerCe
Imports CytaFen
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports System.Xml
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography
Imports System.Diagnostics
Imports System.ServiceModel
Imports NetsimUpdater.labAccessTest

Imports log4net


Public Class nsLabUpdater

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(nsLabUpdater))

#Region "Enumerations and Delegates"

    ''' <summary>
    ''' INITIALIZED is 1 and the next four members count on from it, so DOWNLOADED is 2 and
    ''' DATABASE_UPDATED is 5; ERR is -1.
    ''' </summary>
    Public Enum LabUpdateStatusEnum
        INITIALIZED = 1
        DOWNLOADED
        PREPARE_UPDATE_LIST_FOR_SERVER
        DESERIALIZED
        DATABASE_UPDATED
        ERR = -1
    End Enum
    ''' <summary>
    ''' progress is the 0 to 100 value raised by DownloadUpdatesBulk, where 0 also signals a
    ''' failure.
    ''' </summary>
    Public Delegate Sub LabUpdateStatusChangedEventHandler(ByVal progress As Integer, ByVal status As String)


#End Region


#Region "Private Members"
    Private _proxy As nsProxy
    Private _nsws As New labaccesswcf.LabAccessClient
    Private _nswscustom As New NetsimWebServiceCustom
    Private _updateList As List(Of List(Of String))
    Private _dbConnectionString As String
    Private _dbClientSync As nsDBClientSync
    Private _updateListCount As Long
    Private _pathToVersionXml As String


    Public Event LabUpdateStatusChanged As LabUpdateStatusChangedEventHandler

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Setting this after _dbClientSync exists does not rebuild it; the sync object keeps the
    ''' connection string it was created with.
    ''' </summary>
    Public Property SqlCeConnectionString() As String
        Get
            Return _dbConnectionString
        End Get
        Set(ByVal value As String)
            _dbConnectionString = value
        End Set
    End Property

    Public Property UpdateList As List(Of List(Of String))
        Get
            Return _updateList
        End Get
        Set(ByVal value As List(Of List(Of String)))
            _updateList = value
        End Set
    End Property

    ''' <summary>
    ''' Totals the entries of all inner lists, e.g. [[a, b], [c]] gives 3. An absent or empty outer
    ''' list gives 0, and an inner list that is Nothing makes the loop throw.
    ''' </summary>
    Public ReadOnly Property UpdateListCount As Long
        Get
            If Not _updateList Is Nothing AndAlso _updateList.Count > 0 Then
                _updateListCount = 0
                For Each Item As List(Of String) In _updateList
                    _updateListCount += Item.Count
                Next
                Return _updateListCount
            Else
                Return 0
            End If
        End Get

    End Property

    ''' <summary>
    ''' Used to set and retrieve the proxy information used to connect to the web service
    ''' </summary>
    Public Property Proxy() As nsProxy
        Get
            Return _proxy
        End Get
        Set(ByVal value As nsProxy)
            ' DefaultWebProxy is shared by the whole application domain, so this also affects
            ' other web requests. Setting Nothing leaves the earlier default in place.
            _proxy = value
            If Not _proxy Is Nothing Then
                ' The LabAccess client's binding takes the default web proxy.
                WebRequest.DefaultWebProxy = _proxy.Proxy
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the path to the version.xml that contains the description and urls of all of the lab VBLs
    ''' </summary>
    Public Property PathToVersionXml() As String
        Get
            Return _pathToVersionXml
        End Get
        Set(ByVal value As String)
            _pathToVersionXml = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal SqlCeConnectionString As String)
        _dbConnectionString = SqlCeConnectionString
        _dbClientSync = New nsDBClientSync(_dbConnectionString)
    End Sub

    Public Function CreateUpdateList() As List(Of List(Of String))
        Dim temp As New List(Of String)
        ' Sends a list holding one empty-string SKU.
        temp.Add("")
        Return CreateUpdateList(temp)
    End Function

    Public Function CreateUpdateList(ByVal Products As List(Of CytaFen.ProductInfo)) As List(Of List(Of String))
        Dim skus As New List(Of String)
        For Each p As ProductInfo In Products
            skus.Add(p.SKU)
        Next
        Return CreateUpdateList(skus)
    End Function

    ''' <summary>
    ''' Each step logs its own failure. If the description cannot be retrieved, the update list is
    ''' cleared and Nothing is returned; otherwise the next step still runs. If processing fails, the
    ''' previous _updateList is returned and a MessageBox is shown, so this must run where UI is
    ''' allowed.
    ''' </summary>
    Public Function CreateUpdateList(ByVal Products As List(Of String)) As List(Of List(Of String))
        If _dbClientSync Is Nothing Then
            ' Created lazily from the current connection string when the parameterless constructor
            ' was used.
            _dbClientSync = New nsDBClientSync(_dbConnectionString)
        End If
        Dim lstDbDescriptors As List(Of List(Of nsDBDescriptor))
        Dim remoteDbDescStr As String = ""
        Dim serializedProductSkus As String
        Dim descriptionCallTime As TimeSpan = New TimeSpan
        Dim descriptionCallStart As DateTime

        ' Products must not be Nothing, because Count is read outside any Try.
        log.Info("authorized product count = " & Products.Count)
        For Each p As String In Products
            log.Debug("auth prod = " & p)
        Next


        Try
            serializedProductSkus = _dbClientSync.SerializeObject(Products)

        Catch ex As Exception
            log.Error("unable to serialize list of product skus")
        End Try


        Try
            descriptionCallStart = Now
            ' If serialization failed above, serializedProductSkus is still Nothing and is sent as
            ' is.
            remoteDbDescStr = _nsws.GetDBDescription2(serializedProductSkus)
            descriptionCallTime = Now.Subtract(descriptionCallStart)


            lstDbDescriptors = _dbClientSync.DeserializeDbDescriptors(remoteDbDescStr)
        Catch ex As Exception
            log.Info("Could not retrieve and remote db descriptors")
            log.Debug(ex.ToString())
            _updateList = Nothing
            Return _updateList
        End Try

        Try
            _updateList = _dbClientSync.ProcessDBDescription(lstDbDescriptors)
        Catch ex As Exception
            log.Info("could not process db descriptors and compile update list")
            log.Debug(ex.ToString())
            MessageBox.Show(ex.Message)
        End Try
        Return _updateList

    End Function

    ''' <summary>
    ''' Raises status 25, 50, 75, 85, then 100. A failure while serializing, downloading or
    ''' installing raises 0. The elapsed time covers only the
    ''' server call and is logged only on success.
    ''' </summary>
    Public Sub DownloadUpdatesBulk(ByVal updateList As List(Of List(Of String)))

        Dim serializedUpdateList As String
        Try
            RaiseEvent LabUpdateStatusChanged(25, "Preparing Update List For Server")
            ' _dbClientSync must already exist; if it is Nothing, the resulting exception is
            ' caught here and reported as status 0.
            serializedUpdateList = _dbClientSync.SerializeObject(updateList)
        Catch ex As Exception
            RaiseEvent LabUpdateStatusChanged(0, "Error Downloading Labs")
            log.Info("Error serializing list of lab updates to send to server. " & ex.ToString())
            Exit Sub
        End Try


        Dim contentBytes As Byte()

        Dim serverTimer As New Stopwatch
        serverTimer.Start()
        Try
            RaiseEvent LabUpdateStatusChanged(50, "Downloading content...")
            contentBytes = _nsws.GetDBRecordsBytes(serializedUpdateList)
        Catch ex As Exception
            RaiseEvent LabUpdateStatusChanged(0, "Error Downloading Labs")
            log.Info("Error downloading lab updates. " & ex.ToString())
            Exit Sub
        End Try
        ' Stopped before unpacking, so the logged time covers only GetDBRecordsBytes.
        serverTimer.Stop()

        RaiseEvent LabUpdateStatusChanged(75, "Unpacking...")
        ' This step has no Try, so an exception while deserializing reaches the caller. A result
        ' of another type becomes Nothing through TryCast and is still passed to UpdateDatabase.
        Dim contents As List(Of List(Of Object)) = TryCast(_dbClientSync.DeserializeObjectFromBytes(contentBytes), List(Of List(Of Object)))

        Try
            RaiseEvent LabUpdateStatusChanged(85, "Installing...")
            _dbClientSync.UpdateDatabase(contents)
            RaiseEvent LabUpdateStatusChanged(100, "Lab update complete")
        Catch ex As Exception
            RaiseEvent LabUpdateStatusChanged(0, "An unexpected error occurred. See logs for more info.")
            log.Info("Error updating database: " & ex.ToString())
            Exit Sub
        End Try

        log.Debug("Elapsed time for BULK downloading and applying lab updates = " & serverTimer.Elapsed.ToString())
    End Sub

    Public Sub DownloadUpdates(ByVal updateList As List(Of List(Of String)))

        ' Both entry points take the list produced by CreateUpdateList.
        DownloadUpdatesBulk(updateList)

    End Sub

    Private Sub SyncLabsWithServer()
        ' Works from _updateList rather than the return value. When processing fails,
        ' CreateUpdateList keeps the previous list, which is then downloaded. When the description
        ' call fails, the list is Nothing and nothing is downloaded.
        CreateUpdateList()
        If Not _updateList Is Nothing Then
            DownloadUpdates(_updateList)
        End If
    End Sub


    Private Function calculateAverageElapsedTime(ByVal tsList As List(Of TimeSpan)) As TimeSpan
        Dim avgElapsed As TimeSpan
        Dim avgElapsedMSec As Double
        Dim avgElapsedTicks As Long
        ' Averages the Ticks of each TimeSpan as a Double, and Convert.ToInt64 rounds halves to
        ' even: 10 and 15 ticks average 12.5 and give 12. An empty list makes Average throw
        ' InvalidOperationException.
        avgElapsedMSec = tsList.Average(Function(x) x.Ticks)
        avgElapsedTicks = Convert.ToInt64(avgElapsedMSec)
        avgElapsed = New TimeSpan(avgElapsedTicks)
        Return avgElapsed
    End Function

#End Region

End Class

''' <summary>
''' Each request has KeepAlive turned off, so every call asks for its connection to be closed after
''' the response instead of reused. The base result is converted to HttpWebRequest, which throws
''' InvalidCastException for a non-HTTP request.
''' </summary>
Public Class NetsimWebServiceCustom
    Inherits labAccessTest.LabAccess
    Protected Overrides Function GetWebRequest(uri As System.Uri) As System.Net.WebRequest

        Dim HTTPReq As HttpWebRequest
        HTTPReq = MyBase.GetWebRequest(uri)
        HTTPReq.KeepAlive = False

        Return HTTPReq
    End Function
End Class
